Imports System.Windows.Forms
Imports System.Drawing

''' <summary>
''' Input panel for the "リストボックス" type: a list where several items may be selected. Attribute
''' fields are: 0 type, 1 the selected items ("|"-separated), 2 onward the items, each field holding
''' one or more "|"-separated items.
''' </summary>
Friend Class TabListBoxPanelEX
    Inherits TabPageItem

    Dim list As New ListBox

    Public Sub New(ByVal ele() As String)
        list.SelectionMode = SelectionMode.MultiExtended
        For i As Integer = 2 To ele.Length - 1
            For Each item As String In ele(i).Split("|"c)
                If item.Trim <> "" Then list.Items.Add(item.Trim)
            Next
        Next
        If ele.Length > 1 Then
            For Each item As String In ele(1).Split("|"c)
                If list.Items.IndexOf(item.Trim) >= 0 Then list.SetSelected(list.Items.IndexOf(item.Trim), True)
            Next
        End If
        list.Location = New Point(CType(panelMargin.left, Integer), CType(panelMargin.top, Integer))
        list.Size = New Size(200, Math.Min(list.ItemHeight * Math.Max(list.Items.Count, 1) + 6, 150))
        Me.Controls.Add(list)
        Me.Size = New Size(list.Right + 5, list.Bottom + CType(panelMargin.bottom, Integer))
    End Sub

    Public Overrides Function getParameter() As String
        Dim rVal As String = "リストボックス"
        For Each item As Object In list.SelectedItems
            rVal &= "," & item.ToString
        Next
        Return rVal
    End Function

    Public Overrides Function getFormat() As String
        Return "一覧から選択（複数可）"
    End Function

End Class
