' Stand-in for the DevExpress WinForms controls: the TreeList's layout restore from XML.
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports DevExpress.XtraTreeList.Columns

Namespace DevExpress.XtraTreeList

    ' Restores a layout saved as DevExpress XtraSerializer XML: a root element whose children are
    ' <property name="..."> elements, nested objects and collections having children of their own.
    ' Read are the tree settings below, the option objects and the columns, which are the direct
    ' children of the root-level Columns property (the band section repeats the column names and
    ' is ignored). Everything else in the file is skipped.
    Partial Public Class TreeList

        Public Sub RestoreLayoutFromXml(xmlFile As String)
            If String.IsNullOrEmpty(xmlFile) Then Return
            Dim doc As New XmlDocument()
            doc.Load(xmlFile)
            RestoreLayout(doc.DocumentElement)
        End Sub

        Public Sub RestoreLayoutFromStream(stream As Stream)
            Dim doc As New XmlDocument()
            doc.Load(stream)
            RestoreLayout(doc.DocumentElement)
        End Sub

        Private Sub RestoreLayout(root As XmlElement)
            For Each p As XmlElement In PropertyElements(root)
                Dim text As String = p.InnerText
                Select Case p.GetAttribute("name")
                    Case "Columns" : RestoreColumns(p)
                    Case "OptionsView" : ApplyProperties(OptionsView, p)
                    Case "OptionsSelection" : ApplyProperties(OptionsSelection, p)
                    Case "OptionsBehavior" : ApplyProperties(OptionsBehavior, p)
                    Case "RootValue"
                        Dim t As Type = If(p.HasAttribute("type"), Type.GetType(p.GetAttribute("type"), False), Nothing)
                        RootValue = If(If(t Is Nothing, Nothing, ConvertText(text, t)), text)
                    Case "KeyFieldName", "ParentFieldName", "ImageIndexFieldName", "PreviewFieldName", "TreeLevelWidth",
                         "RowHeight", "IndicatorWidth", "BestFitVisibleOnly", "VertScrollVisibility", "HorzScrollVisibility", "BorderStyle"
                        ApplyProperty(Me, GetType(TreeList).GetProperty(p.GetAttribute("name")), p)
                End Select
            Next
            OnColumnChanged()
        End Sub

        ''' <summary>One column per Item; a column of the same Name is updated, any other is added.</summary>
        Private Sub RestoreColumns(columnsElement As XmlElement)
            For Each item As XmlElement In PropertyElements(columnsElement)
                Dim nameElement As XmlElement = PropertyElements(item).FirstOrDefault(Function(p) p.GetAttribute("name") = "Name")
                Dim col As TreeListColumn = If(nameElement Is Nothing, Nothing, Columns.ColumnByName(nameElement.InnerText))
                If col Is Nothing Then col = New TreeListColumn()
                ApplyProperties(col, item)
                Columns.Add(col)
            Next
        End Sub

        Private Shared Function PropertyElements(parent As XmlElement) As List(Of XmlElement)
            Return parent.ChildNodes.OfType(Of XmlElement)().Where(Function(e) e.Name = "property" AndAlso e.HasAttribute("name")).ToList()
        End Function

        ''' <summary>Sets the target's public properties named by the child elements.</summary>
        Private Shared Sub ApplyProperties(target As Object, element As XmlElement)
            For Each p As XmlElement In PropertyElements(element)
                ApplyProperty(target, target.GetType().GetProperty(p.GetAttribute("name"), BindingFlags.Public Or BindingFlags.Instance), p)
            Next
        End Sub

        ''' <summary>A nested object is filled in recursively; a simple value is parsed from the text. Null or unparsable values are skipped.</summary>
        Private Shared Sub ApplyProperty(target As Object, pi As PropertyInfo, p As XmlElement)
            If pi Is Nothing OrElse pi.GetIndexParameters().Length > 0 Then Return
            If PropertyElements(p).Count > 0 Then
                Dim inner As Object = pi.GetValue(target, Nothing)
                If inner IsNot Nothing Then ApplyProperties(inner, p)
                Return
            End If
            If pi.GetSetMethod() Is Nothing OrElse (p.GetAttribute("isnull") = "true" AndAlso Not p.HasChildNodes) Then Return
            Dim value As Object = ConvertText(p.InnerText, pi.PropertyType)
            If value IsNot Nothing OrElse pi.PropertyType Is GetType(String) Then pi.SetValue(target, value, Nothing)
        End Sub

        Private Shared Function ConvertText(text As String, type As Type) As Object
            Try
                If type Is GetType(String) OrElse type Is GetType(Object) Then Return text
                If String.IsNullOrEmpty(text) Then Return Nothing
                If type.IsEnum Then Return [Enum].Parse(type, text, True)
                If type Is GetType(Boolean) Then Return String.Equals(text, "true", StringComparison.OrdinalIgnoreCase)
                If GetType(IConvertible).IsAssignableFrom(type) Then Return Convert.ChangeType(text, type, CultureInfo.InvariantCulture)
            Catch ex As Exception
                ' Unparsable: leave the property as it is.
            End Try
            Return Nothing
        End Function

    End Class

End Namespace
