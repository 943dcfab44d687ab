''' <summary>
''' Orders BOM nodes by their Sequence value, read from the BOM dictionary when present and
''' otherwise from the work order dictionary. A node with no Sequence on either side counts as
''' Integer.MaxValue, so it sorts last. Nodes with equal values compare as equal.
''' </summary>
Public Class BomLineComparer
    Implements IComparer(Of BOMNode)

    Public Function Compare(x As BOMNode, y As BOMNode) As Integer Implements IComparer(Of BOMNode).Compare
        Dim xSequence As Integer = Integer.MaxValue
        Dim ySequence As Integer = Integer.MaxValue

        If Not x.PropertiesBOM Is Nothing AndAlso x.PropertiesBOM.ContainsKey(BOMHelper.FieldCols.Sequence) Then
            xSequence = x.PropertiesBOM(BOMHelper.FieldCols.Sequence)
        ElseIf Not x.PropertiesWO Is Nothing AndAlso x.PropertiesWO.ContainsKey(BOMHelper.FieldCols.Sequence) Then
            xSequence = x.PropertiesWO(BOMHelper.FieldCols.Sequence)
        End If

        If Not y.PropertiesBOM Is Nothing AndAlso y.PropertiesBOM.ContainsKey(BOMHelper.FieldCols.Sequence) Then
            ySequence = y.PropertiesBOM(BOMHelper.FieldCols.Sequence)
        ElseIf Not y.PropertiesWO Is Nothing AndAlso y.PropertiesWO.ContainsKey(BOMHelper.FieldCols.Sequence) Then
            ySequence = y.PropertiesWO(BOMHelper.FieldCols.Sequence)
        End If

        Return xSequence.CompareTo(ySequence)
    End Function
End Class
