Imports System.Xml

Public Class BOMLayouts

    'Is this class necessary?  It's just used (I think) for tracking which fields are visible and in what order.  We could read that directly out of the layout files.
    '... also, which bands map to which layout? (but that is all still kind of tied to the old form itself I think)

    Enum Layouts
        DualDetailBOM
        DualDetailWO
        NotSet
    End Enum

    Enum RowVis
        BOM
        WO
        Both
    End Enum

    ''' <summary>
    ''' A name/value pair written as one XML attribute. AppendProperty writes them in the order
    ''' passed.
    ''' </summary>
    Private Class AttributeObject
        Public Property Name As String
        Public Property Value As String

        Public Sub New(AttributeName As String, AttributeValue As String)
            Name = AttributeName
            Value = AttributeValue
        End Sub
    End Class

    ''' <summary>
    ''' Keyed by layout. NotSet never gets an entry in any of these three dictionaries.
    ''' </summary>
    Property RowVisibility As New Dictionary(Of Layouts, RowVis)
    Property LayoutFiles As New Dictionary(Of Layouts, String)
    ''' <summary>
    ''' Each layout gets two entries: the last VisibleIndex after the BOM columns, then the last
    ''' after the WO columns.
    ''' </summary>
    Property RightColumn As New Dictionary(Of Layouts, List(Of Integer))

    ''' <summary>
    ''' Only the two dual-detail layouts are registered. Any new Layouts value other than NotSet
    ''' needs an entry here before GenerateLayouts runs.
    ''' </summary>
    Sub New()
        RowVisibility.Add(Layouts.DualDetailBOM, RowVis.BOM)
        RowVisibility.Add(Layouts.DualDetailWO, RowVis.WO)
    End Sub

    ''' <summary>
    ''' Writes one XML layout file per layout except NotSet. Records each path in LayoutFiles and
    ''' each layout's visible index boundaries in RightColumn.
    ''' </summary>
    Sub GenerateLayouts()
        For Each iLayout As Integer In [Enum].GetValues(GetType(Layouts))
            ' A new document is built for each layout because AddColumn appends into it. Reusing
            ' one document would stack both layouts' columns into the second file.
            Dim XMLTemplate As XMLTemplate = GetXMLTemplate()
            Dim LayoutFilePath As String

            ' The layout name is the enum member name plus "BOM2WO", for example
            ' "DualDetailWOBOM2WO". It is also the file name.
            Dim LayoutName As String = [Enum].GetName(GetType(Layouts), iLayout) & "BOM2WO"
            ' NotSet has no RowVisibility entry. This skip must stay ahead of any RowVisibility(iLayout)
            ' lookup, or the lookup throws KeyNotFoundException.
            If iLayout = Layouts.NotSet Then
                Continue For
            End If

            'Sort fields in desired order
            Dim bom_fields = BOMFields.Fields.Values.ToList
            bom_fields.Sort(New FieldComparer)
            ' Both lists come from the same fields with the same comparer, so BOM and WO columns
            ' appear in the same field order.
            Dim wo_fields = BOMFields.Fields.Values.ToList
            wo_fields.Sort(New FieldComparer)

            ' Dictionary.Add throws on a duplicate key, so GenerateLayouts can run only once per
            ' instance. A second call fails here before any file is written.
            RightColumn.Add(iLayout, New List(Of Integer))

            Dim visible_idx As Integer = 0
            Dim idx As Integer = 1
            For Each field In bom_fields
                ' A column is shown only when the field allows the BOM side and the layout shows
                ' BOM rows. Otherwise it is still written, hidden with VisibleIndex -1, so every
                ' layout lists the same set of columns.
                If (field.Visibility = BOMField.VisibilityOption.Both OrElse field.Visibility = BOMField.VisibilityOption.BOM) AndAlso (RowVisibility(iLayout) = RowVis.Both OrElse RowVisibility(iLayout) = RowVis.BOM) Then
                    ' FieldName and Name are the field code plus "BOM". The grid binds this column
                    ' by that name.
                    AddColumn(XMLTemplate.ColumnsNode, XMLTemplate.Band1ColumnsNode, idx, 0, True, field.Caption, field.FieldCode.ToString & "BOM", field.FieldCode.ToString & "BOM", Nothing, visible_idx, field.FormatType, field.FormatString)
                    visible_idx += 1
                Else
                    AddColumn(XMLTemplate.ColumnsNode, XMLTemplate.Band1ColumnsNode, idx, 0, False, field.Caption, field.FieldCode.ToString & "BOM", field.FieldCode.ToString & "BOM", Nothing, -1, field.FormatType, field.FormatString)
                End If
                idx += 1
            Next

            ' Records the last VisibleIndex used so far, or -1 if nothing has been shown. visible_idx
            ' is not reset between the BOM and WO loops, so visible indexes run on without gaps.
            ' For example, DualDetailBOM with 5 BOM-visible fields stores 4 here and 4 again after
            ' the WO loop. DualDetailWO stores -1 here and, with 3 WO-visible fields, 2 after.
            RightColumn(iLayout).Add(visible_idx - 1)

            For Each field In wo_fields
                If (field.Visibility = BOMField.VisibilityOption.Both OrElse field.Visibility = BOMField.VisibilityOption.WO) AndAlso (RowVisibility(iLayout) = RowVis.Both OrElse RowVisibility(iLayout) = RowVis.WO) Then
                    AddColumn(XMLTemplate.ColumnsNode, XMLTemplate.Band1ColumnsNode, idx, 0, True, field.Caption, field.FieldCode.ToString & "WO", field.FieldCode.ToString & "WO", Nothing, visible_idx, field.FormatType, field.FormatString)
                    visible_idx += 1
                Else
                    AddColumn(XMLTemplate.ColumnsNode, XMLTemplate.Band1ColumnsNode, idx, 0, False, field.Caption, field.FieldCode.ToString & "WO", field.FieldCode.ToString & "WO", Nothing, -1, field.FormatType, field.FormatString)
                End If
                idx += 1
            Next

            RightColumn(iLayout).Add(visible_idx - 1)

            ' The blank column sits on RowIndex 1, below the field columns. It is visible at the
            ' next free VisibleIndex. The hidden key columns use RowIndex 2. More than one row per
            ' band depends on AllowBandColumnsMultiRow being set in GetXMLTemplate.
            AddColumn(XMLTemplate.ColumnsNode, XMLTemplate.Band1ColumnsNode, idx, 1, True, "", "colBlank", "colBlank", Nothing, visible_idx, DevExpress.Utils.FormatType.None, Nothing)

            ' "ID" and "PARENTID" must match KeyFieldName and ParentFieldName set in
            ' GetXMLTemplate, because the tree builds its hierarchy from them.
            AddColumn(XMLTemplate.ColumnsNode, XMLTemplate.Band1ColumnsNode, idx + 1, 2, False, "ID", "ID", "ID", Nothing, -1, DevExpress.Utils.FormatType.None, Nothing)

            ' Item numbers jump here. With N fields, BOM columns are Item1 to ItemN, WO columns
            ' are ItemN+1 to Item2N, the blank column is Item2N+1 and ID is Item2N+2. Then come
            ' PARENTID at Item2N+5, PartNum at Item2N+6 and NodeID at Item2N+7. Every number must
            ' stay within the 8 + 2N count declared on the Columns nodes. For example, 10 fields
            ' declare 28, and the highest item used is 27.
            AddColumn(XMLTemplate.ColumnsNode, XMLTemplate.Band1ColumnsNode, idx + 4, 2, False, "Parent ID", "PARENTID", "PARENTID", Nothing, -1, DevExpress.Utils.FormatType.None, Nothing)

            AddColumn(XMLTemplate.ColumnsNode, XMLTemplate.Band1ColumnsNode, idx + 5, 2, False, "Part Number", "PartNum", "PartNum", Nothing, -1, DevExpress.Utils.FormatType.None, Nothing)

            AddColumn(XMLTemplate.ColumnsNode, XMLTemplate.Band1ColumnsNode, idx + 6, 2, False, "Node ID", "NodeID", "NodeID", Nothing, -1, DevExpress.Utils.FormatType.None, Nothing)

            'Save Layout file
            LayoutFilePath = IO.Path.Combine(M_FILEIO.GetDebugDir, LayoutName & ".xml")
            ' XmlDocument.Save overwrites an existing file of the same name.
            XMLTemplate.XMLFile.Save(LayoutFilePath)
            LayoutFiles.Add(iLayout, LayoutFilePath)
        Next

    End Sub

    ''' <summary>
    ''' Builds a layout with the grid settings, one band and empty Columns nodes sized for every
    ''' column. GenerateLayouts adds the columns afterwards.
    ''' </summary>
    Private Function GetXMLTemplate() As XMLTemplate

        Dim TemplateXMLDoc As New XmlDocument

        'Create root Node
        Dim RootXMLNode As XmlElement = TemplateXMLDoc.CreateElement("XtraSerializer")

        'Create attributes
        Dim VersionAttr As XmlAttribute = TemplateXMLDoc.CreateAttribute("version")
        VersionAttr.Value = "1.0"
        Dim AppAttr As XmlAttribute = TemplateXMLDoc.CreateAttribute("application")
        AppAttr.Value = "gssTreeList"

        'Append Attributes
        RootXMLNode.Attributes.Append(VersionAttr)
        RootXMLNode.Attributes.Append(AppAttr)

        'Append to root node
        TemplateXMLDoc.AppendChild(RootXMLNode)

        'Add Layout version node
        AppendProperty(RootXMLNode, Nothing, New AttributeObject("name", "#LayoutVersion"))

        'Add ActiveFilterEnabled property node
        AppendProperty(RootXMLNode, "true", New AttributeObject("name", "ActiveFilterEnabled"))

        'Add BandPanelRowHeight
        AppendProperty(RootXMLNode, "-1", New AttributeObject("name", "BandPanelRowHeight"))

        AppendProperty(RootXMLNode, "-1", New AttributeObject("name", "FooterPanelHeight"))

        AppendProperty(RootXMLNode, "1000", New AttributeObject("name", "DragExpandDelay"))

        AppendProperty(RootXMLNode, "18", New AttributeObject("name", "TreeLevelWidth"))

        AppendProperty(RootXMLNode, "false", New AttributeObject("name", "FindPanelVisible"))

        AppendProperty(RootXMLNode, "false", New AttributeObject("name", "BestFitVisibleOnly"))

        AppendProperty(RootXMLNode, "Never", New AttributeObject("name", "HorzScrollVisibility"))

        AppendProperty(RootXMLNode, "3", New AttributeObject("name", "HorzScrollStep"))

        AppendProperty(RootXMLNode, "Never", New AttributeObject("name", "VertScrollVisibility"))

        AppendProperty(RootXMLNode, Nothing, New AttributeObject("name", "ActiveFilterString"))

        AppendProperty(RootXMLNode, "@2,X=75@3,Y=443@3,Width=218@3,Height=242", New AttributeObject("name", "CustomizationFormBounds"))

        AppendProperty(RootXMLNode, "2", New AttributeObject("name", "FixedLineWidth"))

        '8 define non-field column
        Dim column_count As Integer = 8
        For Each field In BOMFields.Fields.Values
            column_count += 2
        Next
        Dim ColsNode As XmlElement = AppendProperty(RootXMLNode, Nothing, New AttributeObject("name", "Columns"), New AttributeObject("iskey", "true"), New AttributeObject("value", column_count.ToString))
        'Cols example:
        'how many columns?
        '<property name="Columns" iskey="true" value="36">
        'what mapping to treelistcolumns (by branch) 
        '  <property name="Item1" isnull="true" iskey="true">
        'sort info? nah
        '    <property name="FilterMode" value="Value" />
        'width in pixels
        '    <property name="Width">50</property>
        'sort info?
        '    <property name="SortOrder">None</property>
        '    <property name="SortIndex">-1</property>
        '    <property name="SortMode">Default</property>
        'unbound expression
        '    <property name="UnboundExpression" />
        '    <property name="ShowUnboundExpressionMenu">false</property>
        'unbound type
        '    <property name="UnboundType">Bound</property>
        'tag value
        '    <property name="Tag" isnull="true" />
        'format -- This is for the summary
        '    <property name="SummaryFooterStrFormat">{0}</property>
        '    <property name="Format" isnull="true" iskey="true">
        '      <property name="FormatString" />
        '      <property name="FormatType">None</property>
        '    </property>
        'format -- This is for the summary for each node
        '    <property name="RowFooterSummaryStrFormat">{0}</property>
        'width
        '    <property name="MinWidth">10</property>
        'totals
        '    <property name="AllNodesSummary">false</property>
        '    <property name="RowIndex">0</property>
        '    <property name="RowFooterSummary">None</property>
        '    <property name="ImageAlignment">Near</property>
        'Hide/show
        '    <property name="Visible">true</property>
        'caption value
        '    <property name="Caption">Item1</property>
        'I think this is supposed to be tooltip
        '    <property name="ToolTip" />
        'I think this is supposed to be the name when customizing
        '    <property name="CustomizationCaption" />
        'field name in datasource
        '    <property name="FieldName">Item1</property>
        'image index
        '    <property name="ImageIndex">-1</property>
        'name besides item1?
        '    <property name="Name">treeListColumn1</property>
        'freeze left or right
        '    <property name="Fixed">None</property>
        'name of RepositoryItem
        '    <property name="ColumnEditName">RepositoryItemDateEdit1</property>
        'search dropdown
        '    <property name="ShowButtonMode">Default</property>
        '    <property name="VisibleIndex">0</property>
        '    <property name="AllowIncrementalSearch">true</property>
        '    <property name="SummaryFooter">None</property>
        '  </property>

        'Add container nodes
        AppendProperty(RootXMLNode, Nothing, New AttributeObject("name", "Caption"))
        AppendProperty(RootXMLNode, "-1", New AttributeObject("name", "CaptionHeight"))
        AppendProperty(RootXMLNode, "Percent50", New AttributeObject("name", "TreeLineStyle"))
        AppendProperty(RootXMLNode, "-1", New AttributeObject("name", "ColumnPanelRowHeight"))
        AppendProperty(RootXMLNode, "-1", New AttributeObject("name", "RowHeight"))
        AppendProperty(RootXMLNode, Nothing, New AttributeObject("name", "FindFilterText"))

        Dim OptionsView As XmlElement = AppendProperty(RootXMLNode, Nothing, New AttributeObject("name", "OptionsView"), New AttributeObject("isnull", "true"), New AttributeObject("iskey", "true"))
        AppendProperty(OptionsView, "false", New AttributeObject("name", "AutoWidth"))
        AppendProperty(OptionsView, "false", New AttributeObject("name", "ShowBandsMode"))
        AppendProperty(OptionsView, "false", New AttributeObject("name", "ExpandButtonCentered"))
        AppendProperty(OptionsView, "true", New AttributeObject("name", "AllowBandColumnsMultiRow"))
        AppendProperty(OptionsView, "None", New AttributeObject("name", "FocusRectStyle"))
        AppendProperty(OptionsView, "false", New AttributeObject("name", "ShowIndicator"))
        AppendProperty(OptionsView, "false", New AttributeObject("name", "ShowVertLines"))
        AppendProperty(OptionsView, "false", New AttributeObject("name", "ShowHorzLines"))

        ' GetType(Integer).ToString writes "System.Int32" as the type of RootValue.
        AppendProperty(RootXMLNode, "0", New AttributeObject("name", "RootValue"), New AttributeObject("type", GetType(Integer).ToString))
        AppendProperty(RootXMLNode, "ImageIndex", New AttributeObject("name", "ImageIndexFieldName"))
        AppendProperty(RootXMLNode, "ID", New AttributeObject("name", "KeyFieldName"))
        AppendProperty(RootXMLNode, "PARENTID", New AttributeObject("name", "ParentFieldName"))
        AppendProperty(RootXMLNode, Nothing, New AttributeObject("name", "PreviewFieldName"))
        AppendProperty(RootXMLNode, "1", New AttributeObject("name", "PreviewLineCount"))

        'OptionsSelection
        Dim SelectOp As XmlElement = AppendProperty(RootXMLNode, Nothing, New AttributeObject("name", "OptionsSelection"), New AttributeObject("isnull", "true"), New AttributeObject("iskey", "true"))
        'Don't show focused row
        AppendProperty(SelectOp, "false", New AttributeObject("name", "EnableAppearanceFocusedRow"))
        AppendProperty(SelectOp, "false", New AttributeObject("name", "EnableAppearanceFocusedCell"))

        'OptionsBehavior
        Dim BehaviorOp As XmlElement = AppendProperty(RootXMLNode, Nothing, New AttributeObject("name", "OptionsBehavior"), New AttributeObject("isnull", "true"), New AttributeObject("iskey", "true"))
        AppendProperty(BehaviorOp, "true", New AttributeObject("name", "PopulateServiceColumns"))
        AppendProperty(BehaviorOp, "false", New AttributeObject("name", "AutoNodeHeight"))

        'Add the rest of the container nodes
        'Default button mode
        AppendProperty(RootXMLNode, "ShowForFocusedCell", New AttributeObject("name", "ShowButtonMode"))

        'border width?
        AppendProperty(RootXMLNode, "NoBorder", New AttributeObject("name", "BorderStyle"))

        AppendProperty(RootXMLNode, "-1", New AttributeObject("name", "IndicatorWidth"))

        'Create Bands node and create sub band node
        Dim bandsNode As XmlElement = AppendProperty(RootXMLNode, Nothing, New AttributeObject("name", "Bands"), New AttributeObject("iskey", "true"), New AttributeObject("value", "1"))


        Dim band1Node As XmlElement = AppendProperty(bandsNode, Nothing, New AttributeObject("name", "Item1"), New AttributeObject("isnull", "true"), New AttributeObject("iskey", "true"))
        ' A child band count of zero, so the columns belong directly to this band.
        Dim band1BandsNode As XmlElement = AppendProperty(band1Node, Nothing, New AttributeObject("name", "Bands"), New AttributeObject("iskey", "true"), New AttributeObject("value", "0"))
        AppendProperty(band1Node, "1040", New AttributeObject("name", "Width"))
        AppendProperty(band1Node, "TreeListBand1", New AttributeObject("name", "Name"))
        AppendProperty(band1Node, "One Band to Rule Them All", New AttributeObject("name", "Caption"))
        ' Same count as the top-level Columns node, since the band lists every column item.
        Dim band1Cols As XmlElement = AppendProperty(band1Node, Nothing, New AttributeObject("name", "Columns"), New AttributeObject("iskey", "true"), New AttributeObject("value", column_count.ToString))


        AppendProperty(RootXMLNode, Nothing, New AttributeObject("name", "FormatConditions"), New AttributeObject("iskey", "true"), New AttributeObject("value", "0"))
        AppendProperty(RootXMLNode, Nothing, New AttributeObject("name", "FilterConditions"), New AttributeObject("iskey", "true"), New AttributeObject("value", "0"))
        AppendProperty(RootXMLNode, Nothing, New AttributeObject("name", "FormatRules"), New AttributeObject("iskey", "true"), New AttributeObject("value", "0"))

        'Resulting file contains one band named TreeListBand1 which has an empty columns tag
        'There are no rules or conditions

        Dim XMLTemplate As New XMLTemplate
        XMLTemplate.XMLFile = TemplateXMLDoc
        XMLTemplate.ColumnsNode = ColsNode
        XMLTemplate.Band1ColumnsNode = band1Cols

        Return XMLTemplate

    End Function

    Private Sub AddColumn(ColumnNode As XmlElement, BandNode As XmlElement, ItemNumber As Integer, RowIndex As Integer, Visible As Boolean, Caption As String, FieldName As String, Name As String, ColumnEditName As String, VisibleIndex As Integer, FormatType As DevExpress.Utils.FormatType, FormatString As String)
        Dim PropertyNode1 As XmlElement
        PropertyNode1 = AppendProperty(ColumnNode, Nothing, New AttributeObject("name", "Item" & ItemNumber.ToString), New AttributeObject("isnull", "true"), New AttributeObject("iskey", "true"))
        AppendProperty(PropertyNode1, "Value", New AttributeObject("name", "FilterMode"))
        AppendProperty(PropertyNode1, "100", New AttributeObject("name", "Width"))
        AppendProperty(PropertyNode1, "None", New AttributeObject("name", "SortOrder")) 'Default sort
        AppendProperty(PropertyNode1, "-1", New AttributeObject("name", "SortIndex"))
        AppendProperty(PropertyNode1, "Default", New AttributeObject("name", "SortMode"))
        AppendProperty(PropertyNode1, Nothing, New AttributeObject("name", "UnboundExpression"))
        AppendProperty(PropertyNode1, "false", New AttributeObject("name", "ShowUnboundExpressionMenu"))
        AppendProperty(PropertyNode1, "Bound", New AttributeObject("name", "UnboundType"))
        AppendProperty(PropertyNode1, Nothing, New AttributeObject("name", "Tag"), New AttributeObject("isnull", "true"))
        AppendProperty(PropertyNode1, "{0}", New AttributeObject("name", "SummaryFooterStrFormat")) 'has to be something
        Dim FormatNode As XmlElement = AppendProperty(PropertyNode1, Nothing, New AttributeObject("name", "Format"), New AttributeObject("isnull", "true"), New AttributeObject("iskey", "true"))
        ' FormatString may be Nothing, and is then written as an empty element.
        AppendProperty(FormatNode, FormatString, New AttributeObject("name", "FormatString")) 'has to be something
        AppendProperty(FormatNode, FormatType.ToString, New AttributeObject("name", "FormatType"))
        AppendProperty(PropertyNode1, "{0}", New AttributeObject("name", "RowFooterSummaryStrFormat"))
        AppendProperty(PropertyNode1, "20", New AttributeObject("name", "MinWidth"))
        AppendProperty(PropertyNode1, "false", New AttributeObject("name", "AllNodesSummary"))
        AppendProperty(PropertyNode1, RowIndex.ToString, New AttributeObject("name", "RowIndex"))
        AppendProperty(PropertyNode1, "None", New AttributeObject("name", "RowFooterSummary"))
        AppendProperty(PropertyNode1, "Near", New AttributeObject("name", "ImageAlignment"))
        ' Boolean.ToString gives "True" or "False". It is lowered to match the other booleans
        ' written in the file.
        AppendProperty(PropertyNode1, Visible.ToString.ToLower, New AttributeObject("name", "Visible"))
        AppendProperty(PropertyNode1, Caption, New AttributeObject("name", "Caption"))
        AppendProperty(PropertyNode1, Nothing, New AttributeObject("name", "ToolTip"))
        AppendProperty(PropertyNode1, Nothing, New AttributeObject("name", "CustomizationCaption"))
        AppendProperty(PropertyNode1, FieldName, New AttributeObject("name", "FieldName"))
        AppendProperty(PropertyNode1, "-1", New AttributeObject("name", "ImageIndex"))
        AppendProperty(PropertyNode1, Name, New AttributeObject("name", "Name"))
        AppendProperty(PropertyNode1, "None", New AttributeObject("name", "Fixed"))
        AppendProperty(PropertyNode1, ColumnEditName, New AttributeObject("name", "ColumnEditName"))
        AppendProperty(PropertyNode1, "Default", New AttributeObject("name", "ShowButtonMode"))
        AppendProperty(PropertyNode1, VisibleIndex.ToString, New AttributeObject("name", "VisibleIndex"))
        AppendProperty(PropertyNode1, "true", New AttributeObject("name", "AllowIncrementalSearch"))
        AppendProperty(PropertyNode1, "None", New AttributeObject("name", "SummaryFooter"))

        'Add TreelistColumn to band
        AppendProperty(BandNode, FieldName, New AttributeObject("name", "Item" & ItemNumber.ToString))

    End Sub


    ''' <summary>
    ''' Every node is a "property" element. Attributes come from AttrPairs in order, followed by the
    ''' optional text value. The new element is returned so callers can nest children under it.
    ''' </summary>
    Private Function AppendProperty(ByRef NodeToAppend As XmlElement, PropertyValue As String, ParamArray AttrPairs() As AttributeObject) As XmlElement
        Dim PropertyNode As XmlElement = NodeToAppend.OwnerDocument.CreateElement("property")

        'Create name attributes passed in
        For Each Attr In AttrPairs
            Dim NewAttr As XmlAttribute = NodeToAppend.OwnerDocument.CreateAttribute(Attr.Name)
            NewAttr.Value = Attr.Value
            PropertyNode.Attributes.Append(NewAttr)
        Next

        'Set the property value
        If PropertyValue <> Nothing Then
            PropertyNode.AppendChild(NodeToAppend.OwnerDocument.CreateTextNode(PropertyValue))
        End If

        NodeToAppend.AppendChild(PropertyNode)

        Return PropertyNode

    End Function


End Class

''' <summary>
''' Carries the document plus the two nodes AddColumn appends into: the top-level Columns node and
''' the band's Columns node.
''' </summary>
Class XMLTemplate
    Public Property XMLFile As XmlDocument
    Public Property ColumnsNode As XmlElement
    Public Property Band1ColumnsNode As XmlElement

End Class
