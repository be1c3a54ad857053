''' <summary>
''' Loads the file named by the first argument, highlights it, prints each progress value, then
''' prints the resulting RTF.
''' </summary>
Module Program
    Sub Main(ByVal args As String())
        Dim box As New RichTextBox With {.Text = File.ReadAllText(args(0))}
        Dim syntax As New CSyntax
        AddHandler syntax.Progress, Sub(value) Console.WriteLine(value)
        syntax.HighLightRichEdit(box)
        Console.WriteLine(box.Rtf)
    End Sub
End Module
