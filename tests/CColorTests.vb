''' <summary>
''' Checks colour positions: white and black sit at 3 and 4 without being added, added Red takes 5,
''' and absent Blue gives -1.
''' </summary>
Public Class CColorTests
    <Fact>
    Public Sub AddColorTakesTheNextSlotAndUnknownColoursGiveMinusOne()
        Dim colors As New CColor
        colors.AddColor(Color.Red)
        Assert.Equal(3, colors.getColorPos(Color.White))
        Assert.Equal(4, colors.getColorPos(Color.Black))
        Assert.Equal(5, colors.getColorPos(Color.Red))
        Assert.Equal(-1, colors.getColorPos(Color.Blue))
    End Sub

    <Fact>
    Public Sub ColorHexWritesRedGreenBlueInTwoDigitsEach()
        ' Red 5 gives 05 and green 171 gives AB, so each channel is zero-padded to two uppercase
        ' hex digits.
        Assert.Equal("05ABFF", New CColor().getColorHex(Color.FromArgb(5, &HAB, 255)))
    End Sub
End Class
