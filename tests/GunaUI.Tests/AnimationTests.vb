Imports Guna.UI.Animation.Material

Public Class AnimationTests
    <Fact>
    Public Sub Singular_InRisesToOneAndStops_OutFallsFromWhereItIs()
        ' True selects the single-progress mode whose one value is read with GetProgress(). Each
        ' step adds the Increment of 0.1.
        Dim m As New AnimationManager(True) With {.Increment = 0.1}
        Dim steps As Integer = 0
        ' Steps are counted so the test can show that progress events stop once the animation
        ' ends.
        AddHandler m.OnAnimationProgress, Sub() steps += 1
        Assert.Equal(0.0, m.GetProgress())
        m.StartNewAnimation(AnimationDirection.In)
        Assert.True(UI.WaitFor(Function() m.GetProgress() >= 0.3))
        Dim before As Double = m.GetProgress()
        ' Starting In again while it runs must not send the progress back below where it was.
        m.StartNewAnimation(AnimationDirection.In)
        Assert.True(m.GetProgress() >= before)
        Assert.True(UI.WaitFor(Function() Not m.IsAnimating()))
        Assert.Equal(1.0, m.GetProgress(), 6)
        Dim stepsAtEnd As Integer = steps
        ' Messages are pumped for a while after the end, and no further progress event may arrive.
        UI.Pump(60)
        Assert.Equal(stepsAtEnd, steps)
        m.StartNewAnimation(AnimationDirection.Out)
        ' The Out run starts from 1.0, so its first readings stay above 0.5 rather than restarting
        ' from 0.
        UI.WaitFor(Function() m.GetProgress() < 1.0)
        Assert.True(m.GetProgress() > 0.5)
        Assert.True(UI.WaitFor(Function() Not m.IsAnimating()))
        Assert.Equal(0.0, m.GetProgress(), 6)
    End Sub

    <Fact>
    Public Sub List_RipplesRiseEasedWithinRangeAndAreRemovedWhenFinished()
        ' False selects the list mode, where each start adds its own ripple with a source point.
        Dim m As New AnimationManager(False) With {.Increment = 0.07, .AnimationType = AnimationType.EaseOut}
        Dim lastCount As Integer = -1
        Dim seen As New List(Of Double)
        AddHandler m.OnAnimationProgress, Sub()
                                              lastCount = m.GetAnimationCount()
                                              For i = 0 To m.GetAnimationCount() - 1
                                                  seen.Add(m.GetProgress(i))
                                              Next
                                          End Sub
        m.StartNewAnimation(AnimationDirection.In, New Point(3, 4))
        ' The overload with a third argument of Nothing also adds a ripple, and its point is the
        ' second source, index 1.
        m.StartNewAnimation(AnimationDirection.In, New Point(7, 8), Nothing)
        Assert.Equal(2, m.GetAnimationCount())
        Assert.Equal(New Point(7, 8), m.GetSource(1))
        Assert.True(UI.WaitFor(Function() Not m.IsAnimating()))
        Assert.Equal(0, m.GetAnimationCount())
        ' The last progress event already saw an empty list, so the finished ripples are removed
        ' before that event is raised.
        Assert.Equal(0, lastCount)
        Assert.All(seen, Sub(p) Assert.InRange(p, 0.0, 1.0))
        ' Eased out: the first step goes further than the linear increment.
        Assert.True(seen(0) > 0.07)
    End Sub
End Class
