''' <summary>
''' Orders BOMField instances by ascending OrderIndex for sorting field lists.
''' </summary>
Public Class FieldComparer
    Implements IComparer(Of BOMField)

    Public Function Compare(ByVal x As BOMField, ByVal y As BOMField) As Integer Implements IComparer(Of BOMField).Compare
        Return x.OrderIndex.CompareTo(y.OrderIndex)
    End Function
End Class
