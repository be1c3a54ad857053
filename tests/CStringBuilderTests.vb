''' <summary>
''' Checks that appends join in order, that an empty builder yields Nothing rather than an empty
''' string, and that Reset empties it.
''' </summary>
Public Class CStringBuilderTests
    <Fact>
    Public Sub AppendJoinsInOrderAndEmptyGivesNothing()
        Dim sb As New CStringBuilder
        Assert.Null(sb.toString1)
        sb.Append("a")
        sb.Append("b")
        Assert.Equal("ab", sb.toString1)
        sb.Reset()
        Assert.Null(sb.toString1)
        sb.Append("c")
        Assert.Equal("c", sb.toString1)
    End Sub
End Class
