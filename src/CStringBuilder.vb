''' <summary>
''' Collects strings into an array that grows by one slot on each Append, and joins them without a
''' separator when toString1 is read. Reset empties it for reuse.
''' </summary>
Public Class CStringBuilder
    Private aBuf As String()
    Private index As Long

    Public Sub Append(ByVal newStr As String)
        ' Resizes to index+1 elements, keeping earlier entries.
        ReDim Preserve Me.aBuf(CInt(Me.index))
        Me.aBuf(CInt(Me.index)) = newStr
        Me.index += 1
    End Sub

    Public Property toString1() As String
        Get
            Dim builder As String = Nothing
            ' Yields Nothing, not an empty string, until something is appended.
            If (Me.index > 0) Then
                builder = Join(Me.aBuf, "")
            End If
            Return builder
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Public Sub Reset()
        Me.index = 0
        Me.aBuf = Nothing
    End Sub

    Public Sub New()
        If (Me.index > 0) Then
            Me.Reset()
        End If
    End Sub
End Class
