Imports System.Windows.Forms
Imports System.Drawing

''' <summary>
''' One input box of a TabNumberPanel: an optional name label, the index label, the text box and an
''' optional unit label, in that order from the left. Each text change rechecks the value.
''' </summary>
Friend Class InputBox
    Inherits Panel

    Friend eleBox As New TextBox
    Friend indexLabel As New Label
    Friend FormatCheckState As Boolean = True
    Dim nameLabel As New Label
    Dim unitLabel As New Label

    Public Sub New(ByVal width As Integer)
        nameLabel.Visible = False
        nameLabel.Width = 0
        indexLabel.Width = TabPageItem.panelMargin.labelWidth
        indexLabel.TextAlign = ContentAlignment.MiddleRight
        unitLabel.AutoSize = True
        eleBox.Width = width
        AddHandler eleBox.TextChanged, AddressOf eleBox_TextChanged
        Me.Controls.AddRange(New Control() {nameLabel, indexLabel, eleBox, unitLabel})
        layoutBox()
    End Sub

    Public Sub setIndex(ByVal index As Integer)
        indexLabel.Text = index.ToString
    End Sub

    Public Function getText() As String
        Return eleBox.Text.Trim
    End Function

    ''' <summary>
    ''' Puts the index-th "|" entry of labels before the box and of units after it (the last entry
    ''' when the list is shorter). The box takes textboxWidth less the unit label's width.
    ''' </summary>
    Public Sub SetSpec(ByVal labelWidth As Integer, ByVal labels As String, ByVal textboxWidth As Integer, ByVal units As String, Optional ByVal index As Integer = 1)
        nameLabel.Text = pickEntry(labels, index)
        nameLabel.Width = labelWidth
        nameLabel.Visible = True
        unitLabel.Text = pickEntry(units, index)
        eleBox.Width = Math.Max(20, textboxWidth - unitLabel.PreferredWidth)
        layoutBox()
    End Sub

    Private Function pickEntry(ByVal list As String, ByVal index As Integer) As String
        Dim entries() As String = list.Split("|"c)
        Return entries(Math.Min(index, entries.Length) - 1).Trim
    End Function

    Private Sub layoutBox()
        nameLabel.SetBounds(0, 3, nameLabel.Width, eleBox.Height)
        indexLabel.SetBounds(nameLabel.Right, 3, indexLabel.Width, eleBox.Height)
        eleBox.Location = New Point(indexLabel.Right, 0)
        unitLabel.Location = New Point(eleBox.Right + 2, 3)
        Me.Size = New Size(unitLabel.Right, eleBox.Height + 2)
    End Sub

    ''' <summary>The value check; every value passes here.</summary>
    Protected Overridable Function checkText(ByVal text As String) As Boolean
        Return True
    End Function

    Private Sub eleBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        FormatCheckState = checkText(getText())
        eleBox.BackColor = If(FormatCheckState, SystemColors.Window, Color.MistyRose)
        ' While the panels are being built no tab is active yet, so only a shown box reports.
        If Me.Created Then ErrorMessageSender.ShowErrorMessage()
    End Sub

End Class

''' <summary>An integer box: the value must parse as an integer within min..max.</summary>
Friend Class NumInputBox
    Inherits InputBox

    Dim mini, max As Double

    Public Sub New(ByVal width As Integer, ByVal mini As Double, ByVal max As Double, ByVal defaultValue As String)
        MyBase.New(width)
        Me.mini = mini
        Me.max = max
        eleBox.Text = defaultValue
    End Sub

    Protected Overrides Function checkText(ByVal text As String) As Boolean
        Dim value As Long
        Return Long.TryParse(text, value) AndAlso value >= mini AndAlso value <= max
    End Function
End Class

''' <summary>A text box for the given type; a "実数" value must parse as a number within min..max.</summary>
Friend Class TextInputBox
    Inherits InputBox

    Dim textType As String
    Dim mini, max As Double

    Public Sub New(ByVal width As Integer, ByVal typ As String, ByVal mini As Double, ByVal max As Double, ByVal defaultValue As String)
        MyBase.New(width)
        textType = typ
        Me.mini = mini
        Me.max = max
        eleBox.Text = defaultValue
    End Sub

    Protected Overrides Function checkText(ByVal text As String) As Boolean
        If textType <> "実数" Then Return True
        Dim value As Double
        Return Double.TryParse(text, value) AndAlso value >= mini AndAlso value <= max
    End Function
End Class
