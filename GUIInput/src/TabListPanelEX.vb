Imports System.Windows.Forms
Imports System.Drawing

''' <summary>
''' Input panel for the "カテゴリ" type: a checked list. Attribute fields are: 0 type, 1 up to the
''' last but one the categories ("|"-separated), and last the checked ones ("|"-separated). A first
''' last-field entry holding ":" is "min:max", the number of categories that may be checked.
''' </summary>
Friend Class TabListPanelEX
    Inherits TabPageItem

    Dim list As New CheckedListBox
    Dim mini As Integer = 0
    Dim max As Integer = Integer.MaxValue

    Public Sub New(ByVal ele() As String)
        ErrorMessage = "選択されたカテゴリの数が範囲外です"
        For i As Integer = 1 To ele.Length - 2
            For Each item As String In ele(i).Split("|"c)
                If item.Trim <> "" Then list.Items.Add(item.Trim)
            Next
        Next
        If ele.Length > 2 Then
            For Each item As String In ele(ele.Length - 1).Split("|"c)
                If item.IndexOf(":") >= 0 Then
                    Dim range() As String = item.Split(":"c)
                    If range(0).Trim <> "" Then mini = CInt(range(0))
                    If range(1).Trim <> "" Then max = CInt(range(1))
                ElseIf list.Items.IndexOf(item.Trim) >= 0 Then
                    list.SetItemChecked(list.Items.IndexOf(item.Trim), True)
                End If
            Next
        End If
        list.CheckOnClick = True
        list.Location = New Point(CType(panelMargin.left, Integer), CType(panelMargin.top, Integer))
        list.Size = New Size(200, Math.Min(list.ItemHeight * Math.Max(list.Items.Count, 1) + 6, 150))
        AddHandler list.ItemCheck, AddressOf list_ItemCheck
        Me.Controls.Add(list)
        Me.Size = New Size(list.Right + 5, list.Bottom + CType(panelMargin.bottom, Integer))
    End Sub

    Private Sub list_ItemCheck(ByVal sender As Object, ByVal e As ItemCheckEventArgs)
        ' ItemCheck comes before the check changes, so the message waits until it has.
        Me.BeginInvoke(New MethodInvoker(AddressOf ErrorMessageSender.ShowErrorMessage))
    End Sub

    Public Overrides Function getParameter() As String
        Dim rVal As String = "カテゴリ"
        For Each item As Object In list.CheckedItems
            rVal &= "," & item.ToString
        Next
        Return rVal
    End Function

    Friend Overrides Function checkTextStyle() As Boolean
        Return list.CheckedItems.Count >= mini AndAlso list.CheckedItems.Count <= max
    End Function

    Public Overrides Function getFormat() As String
        Return "カテゴリを選択"
    End Function

End Class
