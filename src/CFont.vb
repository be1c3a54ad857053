''' <summary>
''' Turns a set of style flags and two colours into matching opening and closing text fragments for
''' three output styles, which the methods name Rtf, Html and UBB. Each head method takes a CColor,
''' which renders the enabled colours. Each tail method needs no colour and emits its closing pieces
''' in the reverse order of its head. A caller should therefore wrap text as head, text, tail, all
''' from the same unchanged object. Every fragment comes from ResourceStrings by index, and a method
''' with no enabled flag returns Nothing.
''' </summary>
Public Class CFont
    ''' <summary>
    ''' The colours are only written when the matching bForecolor or bBackcolor flag is set, so
    ''' these black and white defaults have no effect on output by themselves.
    ''' </summary>
    Public ForeColor As Color = Drawing.Color.Black
    Public BackColor As Color = Drawing.Color.White
    Public bForecolor As Boolean
    Public bBackcolor As Boolean
    Public bold As Boolean
    Public italic As Boolean
    Public underline As Boolean
    Public strike As Boolean

    ''' <summary>
    ''' Enabled parts are written in the order background, foreground, bold, italic, underline,
    ''' strike, and each colour is written as whatever getColorPos returns for it.
    ''' </summary>
    Public Function getRtfHead(ByRef color As CColor) As String
        ' Starts as Nothing, which VB concatenation treats as empty; if no flag is set the method
        ' returns Nothing rather than an empty string.
        Dim builder As String = Nothing
        If Me.bBackcolor Then
            builder = (builder & ResourceStrings.GetString(54) & color.getColorPos(Me.BackColor))
        End If
        If Me.bForecolor Then
            builder = (builder & ResourceStrings.GetString(78) & color.getColorPos(Me.ForeColor))
        End If
        If Me.bold Then
            builder = builder & ResourceStrings.GetString(88)
        End If
        If Me.italic Then
            builder = builder & ResourceStrings.GetString(96)
        End If
        If Me.underline Then
            builder = builder & ResourceStrings.GetString(104)
        End If
        If Me.strike Then
            builder = builder & ResourceStrings.GetString(114)
        End If
        ' The terminating fragment 132 is added only when something was written, so a font with no
        ' flags adds no stray text; VB's = treats Nothing as equal to "" here.
        If Not (builder = "") Then
            builder = builder & ResourceStrings.GetString(132)
        End If
        Return builder
    End Function

    ''' <summary>
    ''' Mirrors getRtfHead in reverse, strike first and background last, and ends with the same
    ''' terminating fragment 132.
    ''' </summary>
    Public Function getRtfTail() As String
        Dim builder As String = Nothing
        If Me.strike Then
            builder = builder & ResourceStrings.GetString(138)
        End If
        If Me.underline Then
            builder = builder & ResourceStrings.GetString(158)
        End If
        If Me.italic Then
            builder = builder & ResourceStrings.GetString(176)
        End If
        If Me.bold Then
            builder = builder & ResourceStrings.GetString(186)
        End If
        If Me.bForecolor Then
            builder = builder & ResourceStrings.GetString(196)
        End If
        If Me.bBackcolor Then
            builder = builder & ResourceStrings.GetString(208)
        End If
        If Not (builder = "") Then
            builder = builder & ResourceStrings.GetString(132)
        End If
        Return builder
    End Function

    ''' <summary>
    ''' The order here is strike, underline, italic, bold, foreground, background, and unlike the
    ''' Rtf pair no terminator is added.
    ''' </summary>
    Public Function getHtmlHead(ByRef color As CColor) As String
        Dim builder As String = Nothing
        If Me.strike Then
            builder = builder & ResourceStrings.GetString(234)
        End If
        If Me.underline Then
            builder = builder & ResourceStrings.GetString(254)
        End If
        If Me.italic Then
            builder = builder & ResourceStrings.GetString(264)
        End If
        If Me.bold Then
            builder = builder & ResourceStrings.GetString(274)
        End If
        If Me.bForecolor Then
            ' Each colour sits between its own opening fragment and the shared fragment 320, with
            ' getColorHex supplying the value in between.
            builder = (builder & ResourceStrings.GetString(284) & color.getColorHex(Me.ForeColor) & ResourceStrings.GetString(320))
        End If
        If Me.bBackcolor Then
            builder = (builder & ResourceStrings.GetString(328) & color.getColorHex(Me.BackColor) & ResourceStrings.GetString(320))
        End If
        Return builder
    End Function

    ''' <summary>
    ''' Closes in the reverse of getHtmlHead's order (background first, strike last), so the tags
    ''' nest.
    ''' </summary>
    Public Function getHtmlTail() As String
        ' With no flags set this stays Nothing and is returned as is.
        Dim builder As String = Nothing
        If Me.bBackcolor Then
            builder = builder & ResourceStrings.GetString(472)
        End If
        If Me.bForecolor Then
            builder = builder & ResourceStrings.GetString(454)
        End If
        If Me.bold Then
            builder = builder & ResourceStrings.GetString(442)
        End If
        If Me.italic Then
            builder = builder & ResourceStrings.GetString(430)
        End If
        If Me.underline Then
            builder = builder & ResourceStrings.GetString(418)
        End If
        If Me.strike Then
            builder = builder & ResourceStrings.GetString(396)
        End If
        Return builder
    End Function

    ''' <summary>
    ''' Only foreground colour, underline, italic and bold are handled; bBackcolor and strike are
    ''' ignored here and in getUBBTail.
    ''' </summary>
    Public Function getUBBHead(ByRef color As CColor) As String
        Dim builder As String = Nothing
        If Me.bForecolor Then
            ' Fragment 510 closes the colour value, as 320 does in the Html head.
            builder = (builder & ResourceStrings.GetString(490) & color.getColorHex(Me.ForeColor) & ResourceStrings.GetString(510))
        End If
        If Me.underline Then
            builder = builder & ResourceStrings.GetString(516)
        End If
        If Me.italic Then
            builder = builder & ResourceStrings.GetString(526)
        End If
        If Me.bold Then
            builder = builder & ResourceStrings.GetString(536)
        End If
        Return builder
    End Function

    ''' <summary>
    ''' Closes bold, italic, underline, then foreground, the reverse of getUBBHead.
    ''' </summary>
    Public Function getUBBTail() As String
        Dim builder As String = Nothing
        If Me.bold Then
            builder = builder & ResourceStrings.GetString(546)
        End If
        If Me.italic Then
            builder = builder & ResourceStrings.GetString(558)
        End If
        If Me.underline Then
            builder = builder & ResourceStrings.GetString(570)
        End If
        If Me.bForecolor Then
            builder = builder & ResourceStrings.GetString(582)
        End If
        Return builder
    End Function
End Class
