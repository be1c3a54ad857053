''' <summary>
''' Keeps a 1-based list of colours that is searched by position, and turns colours into hex text or
''' source-like lines. The constructor starts count at 2 before adding White and Black, so they sit
''' at positions 3 and 4, and slots 1 and 2 hold default colours.
''' </summary>
Public Class CColor
    Private cols() As System.Drawing.Color
    Private count As Integer

    Sub AddColor(ByRef color As System.Drawing.Color)
        count = count + 1
        ' Upper bound equals count, so slot 0 is never filled.
        ReDim Preserve cols(count)
        cols(count) = color
    End Sub
    Function getColorPos(ByRef color As System.Drawing.Color) As Integer
        ' The first match wins, and -1 means not found.
        For i As Integer = 1 To count
            If cols(i) = color Then
                Return i
            End If
        Next i
        Return -1
    End Function

    ''' <summary>
    ''' Digits come out red, green, blue, as HTML and UBB colours take them: pure red (255, 0, 0)
    ''' gives "FF0000".
    ''' </summary>
    Function getColorHex(ByRef color As System.Drawing.Color) As String
        Dim str As String = Hex(r(color))
        ' Pads to two digits: green 10 gives Hex "A", then "0A".
        str = getmunberstr(2 - Len(str), "0") & str
        getColorHex = str
        str = Hex(g(color))
        str = getmunberstr(2 - Len(str), "0") & str
        getColorHex += str
        str = Hex(b(color))
        str = getmunberstr(2 - Len(str), "0") & str
        getColorHex += str
    End Function
    Function getmunberstr(ByVal mun As Long, ByVal str As String) As String
        ' A zero or negative count gives an empty string.
        If mun > 0 Then
            For t As Long = 1 To mun
                getmunberstr = getmunberstr & str
            Next t
        Else
            getmunberstr = ""
        End If


    End Function
    Function ComStr() As String
        For i As Integer = 1 To count
            ' Every entry starts with a line feed, and its parts are written in decimal as blue,
            ' green, red.
            ComStr = ComStr & vbLf & _
                     "Color." & " = System.Drawing.Color.FromArgb(&HFF" & b(cols(i)) & _
                     ", " & g(cols(i)) & ", " & r(cols(i)) & "&);"
        Next i
    End Function
    Private Function b(ByRef e As System.Drawing.Color) As Long
        Return e.ToArgb And &HFF
    End Function
    Private Function g(ByRef e As System.Drawing.Color) As Long
        ' Masking leaves alpha out: for &HFF8040, r is 255, g is 128 and b is 64.
        Return (e.ToArgb And &HFF00) / &H100
    End Function
    Private Function r(ByRef e As System.Drawing.Color) As Long
        Return (e.ToArgb And &HFF0000) / &H10000
    End Function
	
	Public Sub New()
		MyBase.New()
		count = 2
		
		AddColor(System.Drawing.Color.White)
		AddColor(System.Drawing.Color.Black)
		
	End Sub
	
End Class
