''' <summary>
''' Sorts ListView rows by one column, comparing column 2 numerically as dotted IP addresses and
''' other columns as text, with the SortDirection setting deciding the order.
''' </summary>
Class ListViewItemComparer
    Implements IComparer
    Private ReadOnly _column As Integer

    Public Sub New()
        _column = 0
    End Sub

    Public Sub New(column As Integer)
        _column = column
    End Sub

    Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
        ' A setting of 1 keeps ascending order; any other value reverses it.
        Dim direction As Short = IIf(My.Settings.SortDirection = 1, 1, -1)
        If _column <> 2 Then Return String.Compare(CType(x, ListViewItem).SubItems(_column).Text, CType(y, ListViewItem).SubItems(_column).Text) * direction
        Try
            Return Math.Sign(ConvDotIP2Long(CType(x, ListViewItem).SubItems(_column).Text) - ConvDotIP2Long(CType(y, ListViewItem).SubItems(_column).Text)) * direction
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Private Function ConvDotIP2Long(dotIp As String) As Long
        Dim num As Long = 0
        Try
            Dim numParts = Split(dotIp, ".")
            For power As Short = 0 To UBound(numParts)
                ' Part 0 weighs 256^4, so earlier parts dominate; a non-numeric part stops with
                ' the partial sum.
                num += (CDbl(numParts(power)) Mod 256) * Math.Pow(256, 4 - power)
            Next
        Catch ex As Exception
        End Try
        Return num
    End Function

End Class
