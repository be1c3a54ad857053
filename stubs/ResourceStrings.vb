' Stand-in for the library's hidden string table. It decodes nothing: each slot comes back as a
' marker, "{" & offset & "}", and never as the text the slot holds.
Friend Class ResourceStrings
    Public Shared Function GetString(ByVal offset As Integer) As String
        Return "{" & offset & "}"
    End Function
End Class
