Public Class ButtonTests
    ''' <summary>
    ''' Hovering fades the sampled pixel from the base colour to the hover colour and leaving fades
    ''' it back; a press shows a ripple at the pressed point that ends by itself.
    ''' </summary>
    Friend Shared Sub HoverFadesAndRippleEnds(c As Control, sample As Point, baseColor As Color, hoverColor As Color, Optional rippleCount As Func(Of Integer) = Nothing)
        Using f = UI.Show(c)
            Dim px = Function() UI.Snap(c).GetPixel(sample.X, sample.Y)
            Assert.True(UI.Near(px(), baseColor), "base " & px().ToString())
            UI.Enter(c)
            Assert.True(UI.WaitFor(Function() UI.Near(px(), hoverColor)), "hover " & px().ToString())
            UI.Leave(c)
            Assert.True(UI.WaitFor(Function() UI.Near(px(), baseColor)), "back " & px().ToString())
            UI.Down(c, sample.X, sample.Y)
            UI.Up(c, sample.X, sample.Y)
            UI.Leave(c)
            If rippleCount IsNot Nothing Then Assert.Equal(1, rippleCount())
            Assert.True(UI.WaitFor(Function() Not UI.Near(px(), baseColor, 3)), "ripple " & px().ToString())
            Assert.True(UI.WaitFor(Function() UI.Near(px(), baseColor, 3)), "ripple ends " & px().ToString())
            If rippleCount IsNot Nothing Then Assert.Equal(0, rippleCount())
        End Using
    End Sub

    <Fact>
    Public Sub GunaCircleButton_HoverFadesAndRippleEnds()
        HoverFadesAndRippleEnds(New GunaCircleButton With {.Animated = True, .Text = "", .Image = Nothing, .BaseColor = Color.Blue, .OnHoverBaseColor = Color.Red},
                                New Point(60, 30), Color.Blue, Color.Red)
    End Sub

    <Fact>
    Public Sub GunaGradientCircleButton_HoverFadesAndRippleEnds()
        HoverFadesAndRippleEnds(New GunaGradientCircleButton With {.Animated = True, .Text = "", .Image = Nothing, .BaseColor1 = Color.Blue, .BaseColor2 = Color.Blue, .OnHoverBaseColor1 = Color.Red, .OnHoverBaseColor2 = Color.Red},
                                New Point(60, 30), Color.Blue, Color.Red)
    End Sub
End Class
