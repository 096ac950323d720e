' Wraps one parameter in a captioned group box. The constructor parses a definition string, and
' initPanel picks the input panel type from its attribute part. The group then forwards validation
' and size changes to that inner panel. TabItem stacks these groups on a page and reads
' elementLabel and tabpanel to build its output lines.
Imports System.Windows.Forms
Imports System.Drawing

Friend Class TabPagePanel
    Inherits GroupBox

    Dim tolerance As Size
    Friend elementLabel As New Label
    Dim commentLabel As New Label
    Dim formatLabel As New Label
    Friend tabpanel As TabPageItem
    Friend tabTitle As String
    Friend FormatErrorMsg As String
    Friend FormatCheckState As Boolean = True

    Public Enum MyMargin
        top = 2
        bottom = 1
        right = 1
        left = 2
    End Enum


    Public Function getTabTitle() As String
        Return tabTitle
    End Function

    '========================================================================================
    '　機能    : コンストラクタ							
    '　返り値  : なし							
    '　機能説明:   							
    '========================================================================================	
    Public Sub New(ByVal element As String)

        'メイン項目　：　コメント/説明文,属性設定
        Dim trimmedEle() As String = element.Split(CType(",", Char()), 3)

        'メイン項目でさらに分割　　 Label名,フォーマット  (Label名は複数行表記可)
        Dim titleParts() As String = trimmedEle(0).Split(CType("=", Char()), 2)

        ' The definition is split at its first two commas and its head at the first '='; e.g.
        ' "Speed=Motion, Caption, 整数, 0:100" gives label Speed, title Motion, caption Caption and
        ' attribute text "整数, 0:100". The head must contain '=' for titleParts(1) to exist.
        tabTitle = titleParts(1).Trim

        Me.Name = trimmedEle(0)
        ' Starts far off-screen; TabItem.initPage later docks and repositions the group.
        Me.Location = New Point(-10000, -10000)

        trimmedEle(1) = trimmedEle(1).Trim()      'Labelテキスト
        trimmedEle(2) = trimmedEle(2).Trim()      '入力するパラメータの属性（説明文）
        ' The inner panel must exist before its format text and size are read below.
        initPanel(trimmedEle(2))
        elementLabel.Text = titleParts(0)          'メイン項目labelのタイトル（名前）
        Me.Text = trimmedEle(1)                  'Labelテキスト
        Me.Font = New Font(Me.Font.Name, Me.Font.Size, FontStyle.Bold)

        'タブページパネル内にLabel矯正
        commentLabel.AutoSize = True
        commentLabel.Location = New Point(2, 2)
        commentLabel.Font = New Font("MS UI Gothic", 9, FontStyle.Bold, GraphicsUnit.Point, CType(128, Byte))

        formatLabel.Text = tabpanel.getFormat
        formatLabel.AutoSize = True
        formatLabel.Location = New Point(2, 2)
        tabpanel.Location = New Point(2, formatLabel.Location.Y + formatLabel.Height - 10)

        If commentLabel.Text = "" Then
            commentLabel.Visible = False
        End If

        FormatErrorMsg = tabpanel.ErrorMessage
        Me.Controls.Add(commentLabel)
        Me.Controls.Add(tabpanel)
        ' The group box is sized to the inner panel's right edge and to 5 pixels below its bottom
        ' edge.
        Me.Size = New Size(tabpanel.Location.X + tabpanel.Width, tabpanel.Location.Y + tabpanel.Height + 5)

    End Sub

    '========================================================================================
    '　機能    : unknouwn							
    '　機能説明:   							
    '========================================================================================	
    Private Sub initPanel(ByVal element As String)
        Dim strElement As String = element
        Dim trimmedElement() As String, delim(0) As Char
        Dim i As Integer

        '入力されたパラメータを解析するためにカンマでセパレート
        ' 適当に文字列に対するトリミングをかける
        ' なお，character 配列の 先頭の区切り文字は対象にならない
        delim(0) = ","c
        ' Splits the attribute text at every comma and trims each part; the first part is the type
        ' key, and the whole array goes to the chosen panel, e.g. "整数, 0:100, 5" becomes [整数,
        ' 0:100, 5].
        trimmedElement = strElement.Split(delim)

        'Form生成のための属性の解析
        For i = 0 To trimmedElement.Length - 1
            trimmedElement(i) = trimmedElement(i).Trim()
        Next
        ' Integer and real keys build a number panel; string, file and combo keys build a path
        ' panel; category and list-box keys build list panels. Any other key leaves tabpanel as
        ' Nothing.
        Select Case trimmedElement(0)
            Case "整数"
                tabpanel = New TabNumberPanel(trimmedElement, trimmedElement(0))
            Case "実数"
                tabpanel = New TabNumberPanel(trimmedElement, trimmedElement(0))
            Case "文字列"
                tabpanel = New TabPathPanel(trimmedElement, trimmedElement(0))
            Case "ファイル"
                tabpanel = New TabPathPanel(trimmedElement, trimmedElement(0))
            Case "カテゴリ"
                tabpanel = New TabListPanelEX(trimmedElement)
            Case "リストボックス"
                tabpanel = New TabListBoxPanelEX(trimmedElement)
            Case "コンボ"
                tabpanel = New TabPathPanel(trimmedElement, trimmedElement(0))
        End Select

    End Sub

    '========================================================================================
    '　機能    : dispose							
    '　返り値  : なし							
    '　機能説明:   							
    '========================================================================================	
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Each disposed child leaves Controls, so the loop ends once all are disposed.
        While Me.Controls.Count > 0
            Me.Controls(0).Dispose()
        End While
        MyBase.Dispose(disposing)
    End Sub

    '========================================================================================
    '　機能    : 							
    '　機能説明:   							
    '========================================================================================	
    Public Sub setTabPageSize(ByVal ctlSize As Size)
        ' The passed size is not used; the inner panel gets this group's width less 10, with the
        ' tolerance height left unchanged.
        tolerance.Width = Me.Size.Width - 10
        tabpanel.resizePanel(tolerance)
    End Sub

    Public Function FormatErrorCheck() As Boolean
        ' A failing inner check turns the caption crimson and copies the inner error message;
        ' success restores the normal colour and clears the message, so a recheck undoes an
        ' earlier mark.
        If tabpanel.checkTextStyle() = False Then
            FormatCheckState = False
            Me.ForeColor = Color.Crimson
            FormatErrorMsg = tabpanel.ErrorMessage
        Else
            FormatCheckState = True
            Me.ForeColor = SystemColors.ControlText
            FormatErrorMsg = ""
        End If
        Return FormatCheckState

    End Function
    '========================================================================================
    '　機能    : 							
    '　機能説明:   							
    '========================================================================================	
    Public Function getParameter() As String
        Dim rVal As String
        ' Produces e.g. "Speed,整数,5,10": the element label followed by the inner panel's value
        ' string.
        rVal = elementLabel.Text & "," & tabpanel.getParameter()
        Return rVal
    End Function

End Class

' End
