' Builds the value control for one parameter: a drop-down list filled from the choice fields for
' "コンボ", or otherwise a text box holding field 1, with a browse button added for "ファイル".
' getParameter gives the type and the trimmed control text joined by a comma, and getFormat gives
' the format label for the type.
Imports System.Windows.Forms
Imports System.Drawing

''' <summary>
''' Input panel for the "文字列", "ファイル" and "コンボ" types. Attribute fields are: 0 type, 1 value,
''' and for "コンボ" 2 onward the choices, each field holding one or more "|"-separated choices.
''' "ファイル" adds a button that picks the file.
''' </summary>
Friend Class TabPathPanel
    Inherits TabPageItem

    Dim textType As String
    Dim valueBox As Control

    Public Sub New(ByVal ele() As String, ByVal typ As String)
        textType = typ
        ' A line that has only the type field still builds, with an empty value.
        Dim value As String = If(ele.Length > 1, ele(1), "")
        If typ = "コンボ" Then
            Dim combo As New ComboBox
            combo.DropDownStyle = ComboBoxStyle.DropDownList
            For i As Integer = 2 To ele.Length - 1
                For Each item As String In ele(i).Split("|"c)
                    If item.Trim <> "" Then combo.Items.Add(item.Trim)
                Next
            Next
            ' A value that is not among the choices leaves SelectedIndex at -1. For example, value
            ' "x" with choices "a|b" ends on "a" through the next line. With no choices at all,
            ' the list stays empty.
            combo.SelectedItem = value
            If combo.SelectedIndex < 0 AndAlso combo.Items.Count > 0 Then combo.SelectedIndex = 0
            valueBox = combo
        Else
            valueBox = New TextBox
            valueBox.Text = value
        End If
        valueBox.Location = New Point(CType(panelMargin.left, Integer), CType(panelMargin.top, Integer))
        valueBox.Width = 200
        Me.Controls.Add(valueBox)
        If typ = "ファイル" Then
            Dim browse As New Button
            browse.Text = "参照..."
            browse.Location = New Point(valueBox.Right + 5, valueBox.Top - 1)
            AddHandler browse.Click, AddressOf browse_Click
            Me.Controls.Add(browse)
        End If
        ' The last control added is the browse button when there is one, and the value box
        ' otherwise. The panel's width reaches 5 pixels past whichever of these is rightmost.
        Me.Size = New Size(Me.Controls(Me.Controls.Count - 1).Right + 5, valueBox.Bottom + CType(panelMargin.bottom, Integer))
    End Sub

    Private Sub browse_Click(ByVal sender As Object, ByVal e As EventArgs)
        Using dialog As New OpenFileDialog
            ' The current text seeds the dialog. A cancelled dialog leaves the box unchanged.
            dialog.FileName = valueBox.Text
            If dialog.ShowDialog() = DialogResult.OK Then valueBox.Text = dialog.FileName
        End Using
    End Sub

    Public Overrides Function getParameter() As String
        ' For example, type "ファイル" with the text " a.txt " gives "ファイル,a.txt".
        Return textType & "," & valueBox.Text.Trim
    End Function

    Public Overrides Function getFormat() As String
        Select Case textType
            Case "ファイル"
                Return "ファイルパス"
            Case "コンボ"
                Return "一覧から選択"
        End Select
        ' Every other type, "文字列" included, falls through to this label.
        Return "文字列"
    End Function

End Class
