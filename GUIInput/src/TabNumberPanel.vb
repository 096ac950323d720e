' Builds one or more numeric input boxes for an integer (整数) or real (実数) parameter from a split
' attribute array. In that array, ele(1) gives the min:max range, ele(2) pipe-separated defaults,
' ele(3) the box count, and ele(4) and ele(5) label texts. The constructor clamps each default
' into the range and stacks the boxes vertically; getParameter, checkTextStyle and getFormat later
' read those same boxes and fields. Those later methods cast every child control to InputBox.
Imports System.Windows.Forms
Imports System.Drawing
Friend Class TabNumberPanel
    Inherits TabPageItem


    '文字列は math等表示否

    Dim mini, max As Double
    ''' <summary>
    ''' Shown by getFormat; after a multi-box build it holds the last box's default.
    ''' </summary>
    Dim defaultValue As String
    Dim textType As String
    '========================================================================================
    '　機能    : コンストラクタ							
    '　返り値  : なし							
    '　機能説明: 							
    '========================================================================================	
    Public Sub New(ByVal ele() As String, ByVal typ As String)

        Dim marginTop As Integer = TabPageItem.panelMargin.top
        Dim marginLeft As Integer = TabPageItem.panelMargin.left
        Dim cnt As Integer

        Dim minIsOpen As Boolean = False

        textType = typ

        'Erroｒ
        ErrorMessage = "入力された数値が範囲外です"

        'ラベルの横幅取得
        Dim intLabelWidth As Integer
        Dim intTextboxWidth As Integer
        Dim intControlCount As Integer
        ' The box count comes from ele(3), forced into 1..1000; a missing or unparsable entry
        ' gives 1, and e.g. 0 becomes 1 while 5000 becomes 1000.
        If ele.Length > 3 Then
            Try
                intControlCount = Integer.Parse(ele(3))

                If intControlCount < 1 Then
                    intControlCount = 1
                ElseIf intControlCount > 1000 Then
                    intControlCount = 1000
                End If
            Catch ex As Exception
                intControlCount = 1
            End Try
        Else
            intControlCount = 1
        End If

        ' Width grows 8 pixels per digit of the box count, with a floor of 20: a count of 2 gives
        ' 8, raised to 20, while 1000 gives 32.
        Dim textBoxWidth As Integer = intControlCount.ToString.Length * 8
        If textBoxWidth < 20 Then
            textBoxWidth = 20
        End If

        'min,max 設定
        Dim maxmin() As String = ele(1).Split(CType(":", Char()), 2)
        If maxmin(0) <> "" Then
            mini = CType(maxmin(0), Double)
        Else
            mini = Double.MinValue
            minIsOpen = True
        End If

        If maxmin(1) <> "" Then
            max = CType(maxmin(1), Double)
        Else
            max = Double.MaxValue
        End If

        ' The fallback default is the lower bound, or the upper bound when the lower one is open;
        ' with ":100" it is "100".
        If minIsOpen = True Then
            defaultValue = CStr(max)
        Else
            defaultValue = CStr(mini)
        End If

        'defalut値設定
        Dim mltDefaultValue As String = ""
        ' A non-empty ele(2) such as "5|10" sets the single default to 5 and keeps the whole list
        ' for per-box defaults; if its first entry is not a number, the fallback default stays and
        ' only the list is kept.
        If ele.Length > 2 Then
            Try
                If ele(2) <> "" Then
                    Dim defaultValues As String() = ele(2).Split(CType("|", Char()))
                    defaultValue = Double.Parse(defaultValues(0)).ToString
                    mltDefaultValue = ele(2).Trim
                End If
            Catch oEX As Exception
                mltDefaultValue = ele(2).Trim
            End Try
        End If

        '入力項目のコントロール初期化
        Dim cTextInput As InputBox = Nothing
        Dim cNumInput As NumInputBox = Nothing
        Dim cTxtInput As TextInputBox = Nothing

        'ラベルのパラメータ取得
        If ele.Length > 4 Then
            intLabelWidth = GetLabelWidth(ele(4))
            If ele.Length = 6 Then
                intTextboxWidth = GetLabelWidth(ele(5)) + 100
            Else
                intTextboxWidth = 100
            End If
        Else
            intLabelWidth = 0
            intTextboxWidth = 0
        End If

        'コントロール生成
        If intControlCount = 1 Then
            '数値入力項目の処理
            If textType = "整数" Then
                If CType(defaultValue, Double) > max Then
                    defaultValue = CStr(max)
                End If
                If CType(defaultValue, Double) < mini Then
                    defaultValue = CStr(mini)
                End If
                cTextInput = New NumInputBox(textBoxWidth, mini, max, defaultValue)
                If ele.Length > 4 Then
                    cNumInput = CType(cTextInput, NumInputBox)
                    If ele.Length = 6 Then
                        cNumInput.SetSpec(intLabelWidth, ele(4), intTextboxWidth, ele(5))
                    Else
                        cNumInput.SetSpec(intLabelWidth, ele(4), intTextboxWidth, "")
                    End If
                End If
            ElseIf textType = "実数" Then
                If CType(defaultValue, Double) > max Then
                    defaultValue = CStr(max)
                End If
                If CType(defaultValue, Double) < mini Then
                    defaultValue = CStr(mini)
                End If
                cTextInput = New TextInputBox(textBoxWidth, textType, mini, max, defaultValue)
                If ele.Length > 4 Then
                    cTxtInput = CType(cTextInput, TextInputBox)
                    If ele.Length = 6 Then
                        cTxtInput.SetSpec(intLabelWidth, ele(4), intTextboxWidth, ele(5))
                    Else
                        cTxtInput.SetSpec(intLabelWidth, ele(4), intTextboxWidth, "")
                    End If
                End If
            End If

            ' cnt is not assigned on this single-box path, so it is 0 here: no extra offset is
            ' added and setIndex receives 0.
            If cnt > 1 Then
                marginTop = marginTop + (cTextInput.Height + 5)
            End If
            cTextInput.setIndex(cnt)
            cTextInput.eleBox.Text = defaultValue
            cTextInput.eleBox.TextAlign = HorizontalAlignment.Right
            ' Only the single-box path hides the index label.
            cTextInput.indexLabel.Visible = False
            cTextInput.Location = New Point(marginLeft, marginTop)
            Me.Controls.Add(cTextInput)
        Else

            ' Each box takes its default from the list by position through SetMultiDefaultValue;
            ' because defaultValue is reassigned on each pass, a blank list entry falls back to
            ' the previous box's clamped value.
            For cnt = 1 To intControlCount

                If textType = "整数" Then
                    '数値入力項目の処理
                    defaultValue = SetMultiDefaultValue(defaultValue, mltDefaultValue, cnt)
                    If CType(defaultValue, Double) > max Then
                        defaultValue = CStr(max)
                    End If
                    If CType(defaultValue, Double) < mini Then
                        defaultValue = CStr(mini)
                    End If
                    cTextInput = New NumInputBox(textBoxWidth, mini, max, defaultValue)
                    If ele.Length > 4 Then
                        cNumInput = CType(cTextInput, NumInputBox)
                        If ele.Length = 6 Then
                            cNumInput.SetSpec(intLabelWidth, ele(4), intTextboxWidth, ele(5), cnt)
                        Else
                            cNumInput.SetSpec(intLabelWidth, ele(4), intTextboxWidth, "", cnt)
                        End If
                    End If
                ElseIf textType = "実数" Then
                    defaultValue = SetMultiDefaultValue(defaultValue, mltDefaultValue, cnt)
                    If CType(defaultValue, Double) > max Then
                        defaultValue = CStr(max)
                    End If
                    If CType(defaultValue, Double) < mini Then
                        defaultValue = CStr(mini)
                    End If
                    cTextInput = New TextInputBox(textBoxWidth, textType, mini, max, defaultValue)
                    If ele.Length > 4 Then
                        cTxtInput = CType(cTextInput, TextInputBox)
                        If ele.Length = 6 Then
                            cTxtInput.SetSpec(intLabelWidth, ele(4), intTextboxWidth, ele(5), cnt)
                        Else
                            cTxtInput.SetSpec(intLabelWidth, ele(4), intTextboxWidth, "", cnt)
                        End If
                    End If
                End If

                ' Boxes after the first move down by one box height plus 5 pixels, starting from
                ' the top margin of 5.
                If cnt > 1 Then
                    marginTop = marginTop + (cTextInput.Height + 5)
                End If
                cTextInput.setIndex(cnt)
                cTextInput.eleBox.Text = defaultValue
                cTextInput.eleBox.TextAlign = HorizontalAlignment.Right
                cTextInput.Location = New Point(marginLeft, marginTop)
                Me.Controls.Add(cTextInput)
            Next
        End If

        ' The panel is sized to reach the right and bottom edges of the last-added box.
        Me.Size = New Size(marginLeft + Me.Controls(Me.Controls.Count - 1).Width, marginTop + Me.Controls(Me.Controls.Count - 1).Height)
    End Sub

    '========================================================================================
    '　機能    : dispose							
    '　返り値  : なし							
    '　機能説明:   							
    '========================================================================================	
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Each disposed child leaves Controls, which ends the loop.
        While Me.Controls.Count > 0
            Me.Controls(0).Dispose()
        End While
        MyBase.Dispose(disposing)
    End Sub

    '========================================================================================
    '　機能    : getparameter							
    '　返り値  : なし							
    '　機能説明: このタブページのパラメータの値取得						
    '　備考    : なし							
    '========================================================================================	
    Public Overrides Function getParameter() As String
        Dim rVal As String = ""
        Dim tb As InputBox
        Dim cnt As Integer

        ' Output begins with the type tag, then each box's text in control order, e.g. "整数,5,10";
        ' index 0 is read unconditionally, so at least one control must exist.
        cnt = 0
        tb = CType(Me.Controls(cnt), InputBox)
        rVal = rVal & textType & "," & tb.getText()
        For cnt = 1 To Me.Controls.Count - 1
            tb = CType(Me.Controls(cnt), InputBox)
            rVal = rVal & "," & tb.getText()
        Next

        Return rVal
    End Function


    '========================================================================================
    '　機能    : パネルのサイズ変更							
    '　機能説明:   							
    '========================================================================================	
    Public Overrides Sub resizePanel(ByVal parentCtrSize As Size)
        ' Only the panel width follows the given size.
        Me.Width = parentCtrSize.Width
        Dim cnt As Integer
        Dim a As InputBox

        Dim useWidth As Integer = Me.Size.Width() - TabPageItem.panelMargin.left - TabPageItem.panelMargin.right

        For cnt = 0 To Me.Controls.Count - 1
            a = CType(Me.Controls(cnt), InputBox)
        Next
    End Sub

    Private Sub TabTextPanel_Leave(ByVal sender As Object, ByVal e As EventArgs)
        Dim cnt As Integer
        Dim a As TextInputBox
        For cnt = 0 To Me.Controls.Count - 1
            a = CType(Me.Controls(cnt), TextInputBox)
        Next

    End Sub

    ''' <summary>
    ''' Returns False at the first box whose own check failed; every control is cast to InputBox.
    ''' </summary>
    Friend Overrides Function checkTextStyle() As Boolean
        Dim tb As InputBox
        For Each tb In Me.Controls
            If tb.FormatCheckState = False Then
                Return False
            End If
        Next
        Return True
    End Function

    Public Overrides Function getFormat() As String
        Dim classFormat As String = "整数値"
        Select Case Me.textType
            Case "実数"
                classFormat = "実数値"
            Case "整数"
                classFormat = "整数値"
        End Select

        ' Builds the hint text, e.g. "0～100の整数値  デフォルト値： 5"; any type other than 実数 is labelled
        ' 整数値.
        Return mini.ToString & "～" & max.ToString & "の" & classFormat & "  デフォルト値： " & Me.defaultValue
    End Function

    ''' <summary>
    ''' The Integer and Double overloads only convert the default to text and defer to the String
    ''' overload.
    ''' </summary>
    Public Function SetMultiDefaultValue(ByVal intDefault As Integer, ByVal strMultiValue As String, ByVal intIndex As Integer) As String
        Return SetMultiDefaultValue(intDefault.ToString, strMultiValue, intIndex)
    End Function

    Public Function SetMultiDefaultValue(ByVal dblDefault As Double, ByVal strMultiValue As String, ByVal intIndex As Integer) As String
        Return SetMultiDefaultValue(dblDefault.ToString, strMultiValue, intIndex)
    End Function

    ''' <summary>
    ''' Picks entry intIndex (1-based) from the pipe list, or the last entry when the list is
    ''' shorter: with "5|10", index 1 gives 5 and index 3 gives 10. A blank pick returns strDefault
    ''' unchanged; an exception while picking falls back to strDefault trimmed.
    ''' </summary>
    Public Function SetMultiDefaultValue(ByVal strDefault As String, ByVal strMultiValue As String, ByVal intIndex As Integer) As String
        Dim strReturn As String = strDefault
        Dim strNewDefaultArray As String()

        Dim strNewDefault As String

        Try
            strNewDefault = ""
            strNewDefaultArray = strMultiValue.Split(CType("|", Char()))

            If strNewDefaultArray.Length >= intIndex Then
                strNewDefault = strNewDefaultArray(intIndex - 1).Trim
            Else
                strNewDefault = strNewDefaultArray(strNewDefaultArray.Length - 1).Trim
            End If

        Catch ex As Exception
            strNewDefault = strDefault.Trim
        End Try

        If strNewDefault.Trim = "" Then
            strReturn = strDefault
        Else
            strReturn = strNewDefault
        End If

        Return strReturn
    End Function

End Class

' End
