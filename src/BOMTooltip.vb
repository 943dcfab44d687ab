' Fills a tooltip with a title and up to two columns of label lines, coloured from the current
' application theme, then sizes the tooltip to its panel. SetTooltip clears old lines, builds one
' label per gssTooltipItem and calls SetUI last for sizing. gssTooltipItem carries each line's
' text, font and grayed-out flag.
Imports gssComponents
Imports gssComponents.Colors

Public Class BOMTooltip

    Public Sub SetTooltip(ByVal Title As String, Optional ByVal ItemsLeft As List(Of gssTooltipItem) = Nothing, Optional ByVal ItemsRight As List(Of gssTooltipItem) = Nothing)
        lblPartNo.Text = Title
        ' Removes and releases the designer sample labels and any lines from an earlier call, so
        ' lines never pile up.
        For Each oldLabel In FlowLeft.Controls.Cast(Of Control).Concat(FlowRight.Controls.Cast(Of Control)).ToList : oldLabel.Dispose() : Next
        FlowLeft.Controls.Clear() : FlowRight.Controls.Clear()
        Dim wFlows As New List(Of FlowLayoutPanel) : wFlows.Add(FlowLeft) : wFlows.Add(FlowRight)


        BackColor = M_Defs.uApp.MenuTheme.BackColor.Color : PanelControl1.BackColor = M_Defs.uApp.MenuTheme.BackColor.Color
        Dim foreLiteColor As System.Drawing.Color = If(M_Defs.uApp.ThemeIsDark, gssComponents.Colors.Colors.TextLight, gssComponents.Colors.Colors.TextDark)
        Dim foreGrayColor As System.Drawing.Color = gssComponents.Colors.Colors.GetColorByDifference(foreLiteColor, 60, gssComponents.Colors.Colors.ColorModes.Normal, &H80)

        ' Only non-null lists are queued, so passing Nothing for ItemsLeft with a right list puts
        ' that list in the left column.
        Dim wQueue As New Queue(Of List(Of gssTooltipItem))
        If ItemsLeft IsNot Nothing Then wQueue.Enqueue(ItemsLeft)
        If ItemsRight IsNot Nothing Then wQueue.Enqueue(ItemsRight)

        Dim i As Integer = 0
        While wQueue.Count > 0 : Dim wItems = wQueue.Dequeue
            Dim wLbs As New List(Of DevExpress.XtraEditors.LabelControl)
            For Each ttItem In wItems
                Dim wL As New DevExpress.XtraEditors.LabelControl : wL.Text = ttItem.Text
                wL.ForeColor = If(ttItem.GrayedOut, foreGrayColor, foreLiteColor) : wL.BackColor = System.Drawing.Color.Transparent : wL.Font = ttItem.Font
                wLbs.Add(wL)
            Next
            ' i Mod 2 alternates columns: the first dequeued list goes to FlowLeft (i=0), the
            ' second to FlowRight (i=1).
            wFlows(i Mod 2).Controls.AddRange(wLbs.ToArray) : i += 1

        End While
        SetUI()
    End Sub

    Private Sub SetUI()
        ' Re-runs itself on the control's owning thread when called from another thread.
        If InvokeRequired Then Invoke(New SetUI_Del(AddressOf SetUI)) : Exit Sub


        Size = PanelControl1.Size
    End Sub
    Private Delegate Sub SetUI_Del()
End Class


Public Class gssTooltipItem
    Public Property Text As String
    Public Property Font As Drawing.Font
    Public Property GrayedOut As Boolean
    Public Property LeftIndent As Integer
End Class
