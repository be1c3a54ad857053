' The codes come out as the stand-in's markers, one "{slot}" a code, so these tests check which
' slot each flag writes, in which order, and where the colour position or hex text goes.
Public Class CFontTests
    Private ReadOnly colors As New CColor

    Private Function FontWithAllFlags() As CFont
        colors.AddColor(Color.Red)
        Return New CFont With {.ForeColor = Color.Red, .bForecolor = True, .bBackcolor = True,
                               .bold = True, .italic = True, .underline = True, .strike = True}
    End Function

    <Fact>
    Public Sub NoFlagGivesNothingInEveryFormat()
        Dim font As New CFont
        Assert.Null(font.getRtfHead(colors))
        Assert.Null(font.getRtfTail())
        Assert.Null(font.getHtmlHead(colors))
        Assert.Null(font.getHtmlTail())
        Assert.Null(font.getUBBHead(colors))
        Assert.Null(font.getUBBTail())
    End Sub

    <Fact>
    Public Sub RtfHeadWritesColourPositionsAndTailClosesInReverse()
        Dim font = FontWithAllFlags()
        Assert.Equal("{54}3{78}5{88}{96}{104}{114}{132}", font.getRtfHead(colors))
        Assert.Equal("{138}{158}{176}{186}{196}{208}{132}", font.getRtfTail())
    End Sub

    <Fact>
    Public Sub HtmlHeadWritesColourHexAndTailClosesInReverse()
        Dim font = FontWithAllFlags()
        Assert.Equal("{234}{254}{264}{274}{284}FF0000{320}{328}FFFFFF{320}", font.getHtmlHead(colors))
        Assert.Equal("{472}{454}{442}{430}{418}{396}", font.getHtmlTail())
    End Sub

    <Fact>
    Public Sub UbbNeverWritesStrikeOrBackground()
        Dim font = FontWithAllFlags()
        Assert.Equal("{490}FF0000{510}{516}{526}{536}", font.getUBBHead(colors))
        Assert.Equal("{546}{558}{570}{582}", font.getUBBTail())
    End Sub
End Class
