Namespace Animation.Material
    ''' <summary>
    ''' How progress is eased on its way from 0 to 1.
    ''' </summary>
    Public Enum AnimationType
        Linear
        EaseInOut
        EaseOut
    End Enum

    ''' <summary>
    ''' In moves progress toward 1, Out toward 0.
    ''' </summary>
    Public Enum AnimationDirection
        [In]
        Out
    End Enum

    ''' <summary>
    ''' Drives the controls' animations from a WinForms Timer on the UI thread. A singular manager
    ''' holds one value (the hover fade) that In moves toward 1 and Out toward 0 from where it is.
    ''' Otherwise it holds a list of animations (the click ripples), each with its own source point,
    ''' rising from 0 to 1 and removed when it gets there. OnAnimationProgress is raised on every
    ''' step and once more when the last one ends, so the final state is painted.
    ''' </summary>
    Public Class AnimationManager
        Private ReadOnly _singular As Boolean
        Private ReadOnly _timer As New Timer With {.Interval = 15}
        Private _value As Double
        Private _direction As AnimationDirection = AnimationDirection.Out
        Private ReadOnly _progress As New List(Of Double)
        Private ReadOnly _sources As New List(Of Point)

        ''' <summary>
        ''' The progress added on each step (a step every 15 ms).
        ''' </summary>
        Public Property Increment As Double = 0.03

        Public Property AnimationType As AnimationType = AnimationType.Linear

        ''' <summary>
        ''' In the list mode: whether a new animation ends those still running.
        ''' </summary>
        Public Property InterruptAnimation As Boolean

        Public Event OnAnimationProgress(ByVal sender As Object)

        Public Sub New(ByVal singular As Boolean)
            _singular = singular
            AddHandler _timer.Tick, AddressOf StepAnimations
        End Sub

        Public Sub StartNewAnimation(ByVal direction As AnimationDirection, Optional ByVal source As Point = Nothing, Optional ByVal data As Object() = Nothing)
            If _singular Then
                _direction = direction
            Else
                If InterruptAnimation Then
                    _progress.Clear()
                    _sources.Clear()
                End If
                _progress.Add(0)
                _sources.Add(source)
            End If
            If IsAnimating() Then _timer.Start()
        End Sub

        Public Function IsAnimating() As Boolean
            If _singular Then Return _value <> If(_direction = AnimationDirection.In, 1.0, 0.0)
            Return _progress.Count > 0
        End Function

        Public Function GetAnimationCount() As Integer
            Return _progress.Count
        End Function

        Public Function GetProgress() As Double
            Return Ease(_value)
        End Function

        Public Function GetProgress(ByVal index As Integer) As Double
            Return Ease(_progress(index))
        End Function

        Public Function GetSource(ByVal index As Integer) As Point
            Return _sources(index)
        End Function

        Private Function Ease(ByVal t As Double) As Double
            Select Case AnimationType
                Case AnimationType.EaseOut
                    Return 1 - (1 - t) * (1 - t)
                Case AnimationType.EaseInOut
                    Return t * t * (3 - 2 * t)
                Case Else
                    Return t
            End Select
        End Function

        Private Sub StepAnimations(ByVal sender As Object, ByVal e As EventArgs)
            If _singular Then
                Dim target As Double = If(_direction = AnimationDirection.In, 1.0, 0.0)
                _value = If(target > _value, Math.Min(target, _value + Increment), Math.Max(target, _value - Increment))
            Else
                For i As Integer = _progress.Count - 1 To 0 Step -1
                    _progress(i) = Math.Min(1.0, _progress(i) + Increment)
                    If _progress(i) >= 1.0 Then
                        _progress.RemoveAt(i)
                        _sources.RemoveAt(i)
                    End If
                Next
            End If
            If Not IsAnimating() Then _timer.Stop()
            RaiseEvent OnAnimationProgress(Me)
        End Sub
    End Class
End Namespace
