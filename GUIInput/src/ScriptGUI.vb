' Shows a modal tabbed dialog for editing script parameters read from a Shift-JIS text file, and
' saves the accepted values to a file named after it with ".ans" appended. showScriptDialog reads
' the title line and the parameter lines into lineData. showScriptGUI then merges each line with
' any value saved in the .ans file (GetLastValue and its SetLastValue helpers), builds one
' TabPagePanel per line and groups the panels into TabItem pages by tab title. On OK, each panel's
' parameter string flows back through the shared processedData array into lineData, and
' outputToFile rewrites the .ans file. The result field carries the outcome back to
' showScriptDialog, which turns it into its return code.
Imports System.IO
Imports System.Text

Partial Public Class ScriptGUI

    ''' <summary>
    ''' Pixel margins used as integers in the layout: the tab width loses left plus right (10) and
    ''' the tab height loses top plus bottom (10).
    ''' </summary>
    Public Enum FormMargin
        top = 0
        bottom = 10
        left = 0
        right = 10
    End Enum

    Private windowTitle As String               'window title of GUI
    ''' <summary>
    ''' Holds the same array showScriptGUItoFile passes in, so OKBt_Click writing processedData(i)
    ''' changes the caller's array in place.
    ''' </summary>
    Private processedData() As String           'data of load from text file
    Private dataSize As String                  'count of data
    ''' <summary>
    ''' Path of the parameter file given to showScriptDialog.
    ''' </summary>
    Private iFile As String                     'script parameter file
    ''' <summary>
    ''' Path of the saved-values file, the input path with ".ans" appended; GetLastValue reads it
    ''' and outputToFile rewrites it.
    ''' </summary>
    Private oFile As String                     'script parameter file
    ''' <summary>
    ''' Non-blank parameter lines after the title line, in file order; outputToFile empties it while
    ''' writing.
    ''' </summary>
    Private lineData As ArrayList               'the list of script parameter
    ''' <summary>
    ''' Outcome read by showScriptDialog; it starts as None and is set only by the OK and Cancel
    ''' handlers and the format-error path in showScriptGUI.
    ''' </summary>
    Private result As Windows.Forms.DialogResult    'result of dialog
    ''' <summary>
    ''' One TabPagePanel per parameter line, added in line order, so index i matches
    ''' processedData(i) when OK copies values back.
    ''' </summary>
    Private PanelData As ArrayList              'Contain TabPagePanel class

    ''' <summary>
    ''' Maps a tab title to its TabItem so panels sharing a title land on the same page.
    ''' </summary>
    Private Pages As Hashtable                  'save TabItem class

    Public Sub New()
        MyBase.New()

        'Windows フォーム デザイナでのサポートに必要です。
        InitializeComponent()

        '初期化処理をInitialize()の後で追加します。
        classInitialize()

        ' Runs after the designer controls exist; no tab is selected yet, so no TabItem is resized
        ' here.
        scriptGUISetSize()

    End Sub

    '******************************************************************************
    '　機能： クラス初期化
    '　入力： なし
    '　戻値： なし
    '******************************************************************************
    Private Sub classInitialize()

        ' showScriptDialog fills lineData, and showScriptGUI fills PanelData and Pages.
        lineData = New ArrayList
        PanelData = New ArrayList
        Pages = New Hashtable

        'エラー通知するオブジェクトのsetMessageメソッドで文字をセットできるようにする
        ErrorMessageSender.ErrorMessageSenderInit(Me)

    End Sub

    '******************************************************************************
    '　機能： スクリプト設定ダイアログを表示する
    '　入力： inputFile：パラメータファイルパス.
    '　戻値： 0:OK 1:エラー 2:キャンセル
    '******************************************************************************
    Public Function showScriptDialog(ByVal inputFile As String) As Short
        Dim retError, retCancel As Short
        Dim retOK As Short = 0
        retError = 1
        retCancel = 2

        Try
            iFile = inputFile
            ' For example "params.txt" gives "params.txt.ans".
            oFile = inputFile & ".ans"

            '最前面化
            Me.TopMost = True

            'RDファイルからデータ読込
            Dim sr As StreamReader
            Try
                ' If the file cannot be opened, the message is shown and the error code is
                ' returned before any window appears.
                sr = New System.IO.StreamReader(inputFile, Encoding.GetEncoding("Shift-JIS"))
            Catch e As Exception
                MsgBox(e.Message, MsgBoxStyle.Critical)
                Return retError
            End Try

            'ウィンドウタイトル設定
            Me.Text = sr.ReadLine

            'パラメータ取得
            Dim line As String = Nothing
            ' Reads to end of file; blank or whitespace-only lines are dropped and so get no
            ' panel.
            Do
                line = sr.ReadLine
                If IsNothing(line) Then Exit Do
                If line.Trim.Length > 0 Then
                    lineData.Add(line)
                End If
            Loop

            sr.Close()

            'スクリプト設定GUI表示
            showScriptGUItoFile(Nothing)
            ' The result field decides the code, not the form's DialogResult. OK saves the .ans
            ' file. Abort comes from a format error while building tabs or from a failed OK.
            ' Cancel, or None when the window is closed some other way or ShowDialog throws, gives
            ' the cancel code.
            If Me.result = Windows.Forms.DialogResult.OK Then
                outputToFile()
                Return retOK
            ElseIf Me.result = Windows.Forms.DialogResult.Abort Then
                Return retError
            Else
                Return retCancel
            End If
        Catch ex As Exception
            MessageBox.Show("関数showScriptDialog：" & vbCr & ex.Message)
            Return retError
        End Try

    End Function

    '******************************************************************************
    '　機能： スクリプト設定ダイアログを表示する
    '　入力： sender:AviUtlウィンドウハンドル.
    '　戻値： なし
    '******************************************************************************
    Private Sub showScriptGUItoFile(ByVal sender As Object)

        'LineDataを配列に写す
        ' With no parameter lines this is an empty array, and the dialog opens with no tabs.
        Dim lineArray(Me.lineData.Count - 1) As String
        Dim i As Integer
        For i = 0 To Me.lineData.Count - 1
            lineArray(i) = CStr(Me.lineData(i))
        Next
        ' Clears any earlier DialogResult so the form enters its modal loop with no result
        ' pending.
        Me.DialogResult = Windows.Forms.DialogResult.None

        'GUI表示
        showScriptGUI(sender, lineArray, lineArray.Length)

        '配列をLineDataに戻す
        For i = 0 To Me.lineData.Count - 1
            ' lineArray is the same array as processedData, so values written by OKBt_Click come
            ' back here; after Cancel or an error the lines are copied back as read.
            Me.lineData(i) = lineArray(i)
        Next

    End Sub

    '******************************************************************************
    '　機能：スクリプト設定ダイアログ用のタブ、パネルを作成.
    '　入力：sender:AviUtlウィンドウハンドル.
    '　　　：data:スクリプト設定値.
    '　　　：dataLength:スクリプト設定数.
    '　戻値：なし
    '******************************************************************************
    Private Sub showScriptGUI(ByVal sender As Object, ByRef data() As String, ByVal dataLength As Integer)
        Dim i As Integer
        ' A reference to the caller's array, not a copy, so OK's writes reach lineData.
        Me.processedData = data
        Me.dataSize = CStr(dataLength)
        Dim tabItems As New TabItem
        Dim panel As TabPagePanel
        Me.TabControl1.Location = New Point(0, 0)

        '**** スクリプト設定ダイアログのタブを作成 ****
        Try
            'タイトル、パラメータからタブ、パネル作成
            For i = 0 To dataLength - 1

                'パラメータからタイトルを取得
                Dim strElement As String
                ' The line comes back rebuilt with its saved value when the .ans file has a
                ' matching entry, otherwise unchanged.
                strElement = GetLastValue(data(i))

                ' A malformed line that makes panel construction throw is caught below and
                ' reported with its text.
                panel = New TabPagePanel(strElement)
                PanelData.Add(panel)
                ' The form widens to the widest panel but never narrows; each widening also fires
                ' SizeChanged.
                If Me.Width < panel.Width Then
                    Me.Width = panel.Width
                End If

                '作成されているタブであれば追加する
                If Pages.ContainsKey(panel.tabTitle) Then
                    ' An existing page gets the panel appended.
                    CType(Pages(panel.tabTitle), TabItem).AddPanel(panel)
                Else
                    '作成されていないタブだった時は新規作成
                    Dim addTab As New Infragistics.Win.UltraWinTabControl.UltraTab
                    tabItems = New TabItem
                    tabItems.AddPanel(panel)
                    ' Registered under the new page's title so later panels with the same tab
                    ' title reuse it; tabs appear in the order their titles first occur.
                    Pages.Add(tabItems.PageTitle, tabItems)
                    addTab.TabPage = tabItems
                    addTab.Text = tabItems.getTabTitle
                    Me.TabControl1.Controls.Add(tabItems)
                    Me.TabControl1.Tabs.Add(addTab)
                End If

            Next

            ' Pages are initialised only after every panel is added, walking the Hashtable values
            ' in no defined order.
            For Each pageItem As TabItem In Me.Pages.Values
                pageItem.initPage()
            Next
        Catch ex As Exception
            ' If the loop stopped early, i still points at the failing line, which is shown. If i
            ' reached dataLength, the failure came from initPage and the exception text is shown
            ' instead; with no lines at all, 0 < 0 is false and the exception text is shown.
            MessageBox.Show(If(i < dataLength, data(i), ex.Message), "スクリプト書式エラー", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
            ' Setting both makes showScriptDialog return the error code without the dialog ever
            ' being shown.
            Me.DialogResult = Windows.Forms.DialogResult.Abort
            Me.result = Windows.Forms.DialogResult.Abort
            Exit Sub
        End Try

        'サイズ初期化
        scriptGUISizeInit()

        Try
            'ダイアログ表示
            Me.WindowState = System.Windows.Forms.FormWindowState.Normal
            ' sender is Nothing when called from showScriptGUItoFile, so the cast passes no owner.
            Me.ShowDialog(CType(sender, IWin32Window))

        Catch ex As Exception
            ' result is still None here, so showScriptDialog returns the cancel code.
            MessageBox.Show("入力要素数が多いためにウィンドウを表示できません。要素を分けて実行してください")
        End Try

    End Sub

    '******************************************************************************
    '　機能： 現在の設定値を読込、AviUtl使用終了後の最終パラメータを読み込む
    '　入力： strData:最初のパラメータ
    '******************************************************************************
    Private Function GetLastValue(ByVal strData As String) As String
        ' Takes the name (text before the first "=" in field 0) and the type (field 2), then scans
        ' the .ans file for the first non-blank line whose first two fields equal that name and
        ' type. It rebuilds the line by type. A line with fewer than three fields, a missing file,
        ' or no matching entry returns the line unchanged.
        Dim sr As StreamReader = Nothing
        Dim sline As String
        Dim sArray() As String

        '*** カンマ区切りで情報を取得 ***
        Dim name As String
        Dim type As String

        Try
            Dim delimiter() As Char = ",".ToCharArray()
            ' The limit of 4 keeps fields 0 to 2 separate and leaves everything after the third
            ' comma in one piece; only fields 0 and 2 are used.
            sArray = strData.Split(delimiter, 4)

            Dim delStr() As Char = "=".ToCharArray()
            Dim nameType() As String = sArray(0).Split(delStr, 2)
            name = nameType(0).Trim
            ' For example "a=b,c,整数,d,50" gives name "a" and type "整数".
            type = sArray(2).Trim

        Catch e As Exception
            Return strData
        End Try


        '*** 設定に応じて取得する ***

        Try
            'ファイルがない場合、最初の設定を返す
            If Not File.Exists(oFile) Then
                Return strData
            End If

            sr = New StreamReader(oFile, Encoding.GetEncoding("Shift-JIS"))

            Dim delimiter() As Char = ",".ToCharArray()
            Do
                '最終行だったら、最初の設定を返す
                sline = sr.ReadLine
                If IsNothing(sline) Then
                    sr.Close()
                    Return strData
                End If

                '空行でなければデータ取得
                If sline.Trim.Length > 0 Then
                    ' Split without a limit; a saved line needs at least two fields, otherwise the
                    ' index error ends the scan through the catch and the line is returned
                    ' unchanged.
                    sArray = sline.Split(delimiter)

                    Dim isMatch As Boolean = (sArray(0).Trim = name) And (sArray(1).Trim = type)
                    If isMatch Then
                        sr.Close()

                        'タイトルを基にパラメータを取得
                        If type = "整数" Or type = "実数" Then
                            Return SetLastValueInteger(strData, sline)
                        ElseIf type = "文字列" Or type = "ファイル" Then
                            Return SetLastValueString(strData, sline)
                        ElseIf type = "カテゴリ" Then
                            Return SetLastValueCategory(strData, sline)
                        ElseIf type = "リストボックス" Or type = "コンボ" Then
                            Return SetLastValueList(strData, sline)
                        End If

                    End If
                End If
            Loop
        Catch e As Exception
            If sr IsNot Nothing Then sr.Close()
            Return strData
        End Try

    End Function
    ''' <summary>
    ''' Everything after the saved line's second comma becomes one value, with its commas turned
    ''' into "|" so it stays a single field. That value replaces field 4 of the parameter line,
    ''' while fields 1 to 3 and 5 onward are kept, trimmed. For example "a=b,c,整数,d,50" with saved
    ''' "a,整数,75" gives "a=b,c,整数,d,75". A parameter line with fewer than four fields throws and is
    ''' returned unchanged.
    ''' </summary>
    Private Function SetLastValueInteger(ByVal strData As String, ByVal sline As String) As String
        Try
            Dim delimiter() As Char = ",".ToCharArray()
            Dim sArray() As String
            sArray = sline.Split(delimiter, 3)


            Dim strRet As String

            Dim lastData As String = sArray(2).Replace(",", "|").Trim

            sArray = strData.Split(delimiter)
            strRet = sArray(0)
            Dim i As Integer
            For i = 1 To 3
                strRet &= (delimiter & sArray(i).Trim)
            Next
            strRet &= (delimiter & lastData.Trim)
            For i = 5 To sArray.Length - 1
                strRet &= (delimiter & sArray(i).Trim)
            Next

            Return strRet

        Catch e As Exception
            Return strData
        End Try
    End Function
    ''' <summary>
    ''' Same merge as SetLastValueInteger but replacing field 3, keeping fields 1 and 2 and field 4
    ''' onward. For example "a=b,c,文字列,old,x" with saved "a,文字列,new" gives "a=b,c,文字列,new,x".
    ''' </summary>
    Private Function SetLastValueString(ByVal strData As String, ByVal sline As String) As String
        Try
            Dim delimiter() As Char = ",".ToCharArray()
            Dim sArray() As String
            sArray = sline.Split(delimiter, 3)


            Dim strRet As String

            Dim lastData As String = sArray(2).Replace(",", "|").Trim

            sArray = strData.Split(delimiter)
            strRet = sArray(0)
            Dim i As Integer
            For i = 1 To 2
                strRet &= (delimiter & sArray(i).Trim)
            Next
            strRet &= (delimiter & lastData.Trim)
            For i = 4 To sArray.Length - 1
                strRet &= (delimiter & sArray(i).Trim)
            Next

            Return strRet
        Catch e As Exception
            Return strData
        End Try
    End Function
    ''' <summary>
    ''' Replaces the last field of the parameter line with the saved value plus a trailing "|",
    ''' keeping every earlier field trimmed. If the old last field's first "|" item contains ":",
    ''' that item stays in front. For example old last field "k:v|p|q" with saved "a,カテゴリ,r,s" gives
    ''' "k:v|r|s|"; without the colon it would become "r|s|".
    ''' </summary>
    Private Function SetLastValueCategory(ByVal strData As String, ByVal sline As String) As String
        Try
            Dim strRet As String
            Dim delimiter() As Char = ",".ToCharArray()
            Dim sArray() As String
            sArray = sline.Split(delimiter, 3)

            'lastDataが空白ならそのまま返す
            Dim lastData As String = sArray(2).Replace(",", "|").Trim
            ' An empty saved value leaves the line as it was rather than clearing the choices.
            If lastData.Length = 0 Then Return strData
            lastData &= "|"

            sArray = strData.Split(delimiter)
            strRet = sArray(0).Trim
            Dim i As Integer
            For i = 1 To sArray.Length - 2
                strRet &= (delimiter & sArray(i).Trim)
            Next

            Dim itemDelimiter() As Char = "|".ToCharArray()
            Dim itemArray() As String = sArray(sArray.Length - 1).Split(itemDelimiter)

            If itemArray(0).IndexOf(":") >= 0 Then
                strRet &= (delimiter & itemArray(0).Trim & "|" & lastData.Trim)
            Else
                strRet &= (delimiter & lastData.Trim)
            End If

            Return strRet
        Catch e As Exception
            Return strData
        End Try
    End Function
    ''' <summary>
    ''' Replaces field 3 like SetLastValueString. A saved line with no value field, such as "a,コンボ",
    ''' gives an empty field 3 instead of failing. Fields 4 onward are kept.
    ''' </summary>
    Private Function SetLastValueList(ByVal strData As String, ByVal sline As String) As String
        Try
            Dim strRet As String
            Dim delimiter() As Char = ",".ToCharArray()

            '最後のパラメータ以外を書き込み
            Dim dataFields() As String = strData.Split(delimiter)
            strRet = dataFields(0).Trim
            Dim i As Integer
            For i = 1 To 2
                strRet &= (delimiter & dataFields(i).Trim)
            Next

            '最後のパラメータを取得
            Dim lineFields() As String = sline.Split(delimiter, 3)
            If lineFields.Length >= 3 Then
                Dim lastData As String = lineFields(2).Replace(",", "|").Trim
                strRet &= (delimiter & lastData.Trim)

            Else
                strRet &= delimiter
            End If

            '残りのパラメータを繋げる
            For i = 4 To dataFields.Length - 1
                strRet &= (delimiter & dataFields(i).Trim)
            Next

            Return strRet

        Catch e As Exception
            Return strData
        End Try
    End Function
    ''' <summary>
    ''' Lays out for the form's current size after panels may have widened it. For example, a
    ''' 400×300 form with 23-pixel buttons gives a 390×244 tab area, Cancel 5 pixels below it and 30
    ''' in from the right edge, OK 5 pixels left of Cancel, and the error label on the button row 10
    ''' pixels in.
    ''' </summary>
    Private Sub scriptGUISizeInit()
        Dim ctrW As Integer = (MyBase.Size.Width - FormMargin.left - FormMargin.right)
        Dim ctrH As Integer = (MyBase.Size.Height)
        Dim tabHeight As Integer

        tabHeight = ctrH - OKBt.Size.Height * 2 - FormMargin.top - FormMargin.bottom
        TabControl1.Size = New Size(ctrW, tabHeight)
        ' Docking to the top keeps the computed height while the width follows the form.
        TabControl1.Dock = DockStyle.Top
        CancelBt.Location = New System.Drawing.Point(Me.Width - CancelBt.Width - 30, TabControl1.Location.Y + TabControl1.Height + 5)
        OKBt.Location = New System.Drawing.Point(CancelBt.Location.X - OKBt.Width - 5, CancelBt.Location.Y)
        ErrorLabel.Location = New System.Drawing.Point(TabControl1.Location.X + 10, OKBt.Location.Y)

    End Sub

    '******************************************************************************
    '　機能： スクリプト設定をファイル出力する
    '　入力：なし
    '　戻値：なし
    '******************************************************************************
    Private Sub outputToFile()

        ' Keeps saved entries for other parameters and replaces those for the current ones. Old
        ' lines are read in full, each is written back trimmed unless IsWrited drops it, and then
        ' every current line is appended. The file is rewritten from the start, so old survivors
        ' come before the new lines.
        Try
            Dim ansList As New ArrayList


            '*****  前回の書き込みを取得 *****
            If File.Exists(oFile) Then

                'ファイルからデータ読込
                Dim sr As StreamReader
                ' Read fully and closed before the writer reopens the same path for overwriting.
                sr = New System.IO.StreamReader(oFile, Encoding.GetEncoding("Shift-JIS"))

                'データ取得
                Dim line As String = Nothing
                While sr.EndOfStream = False
                    line = sr.ReadLine()
                    ansList.Add(line)
                End While
                sr.Close()
            End If

            '*****  前回書き込みを今回分で上書き、リストに書き込み *****
            Dim sw = New StreamWriter(oFile, False, Encoding.GetEncoding("Shift-JIS"))

            Dim data As String
            While ansList.Count > 0

                data = ansList.Item(0).ToString.Trim

                '書き込み済みでなければファイル書込
                If Not IsWrited(data) Then
                    sw.WriteLine(data)
                End If

                'リストの先頭を削除
                ansList.RemoveAt(0)
            End While

            'GUIのoutputスクリプト行をファイル書込
            While Me.lineData.Count > 0
                ' Must run after the old-line loop, because IsWrited compares against lineData,
                ' which this loop empties.
                data = CStr(lineData(0))
                sw.WriteLine(data)
                lineData.RemoveAt(0)
            End While


            sw.Close()

        Catch ex As Exception
            MessageBox.Show("関数outputToFile：" & vbCr & ex.Message)
        End Try
    End Sub

    '******************************************************************************
    '　機能： 前回の出力行が今回の書き込みで上書きされるかどうかを返す
    '　入力： oldData:outputファイルの行
    '　戻値：True：書込済み　False：未書込
    '******************************************************************************
    Private Function IsWrited(ByVal oldData As String) As Boolean

        ' Blank lines count as written, so they are dropped. Otherwise an old line is dropped when
        ' its first two comma fields, trimmed, equal those of any non-blank current line. A line
        ' lacking a second field raises an index error, shows the message and returns False, so
        ' the old line is kept.
        Try
            If oldData.Trim = "" Then
                Return True
            End If

            'ファイル書込済みかどうかを返す
            Dim oldDataArray() As String = oldData.Split(","c)
            Dim oldName As String = oldDataArray(0).Trim
            Dim oldType As String = oldDataArray(1).Trim

            For i As Integer = 0 To Me.lineData.Count - 1

                Dim lineText As String = Me.lineData(i).ToString.Trim
                If lineText <> "" Then

                    Dim lineTextArray() As String = lineText.Split(","c)
                    Dim lineName As String = lineTextArray(0).Trim
                    Dim lineType As String = lineTextArray(1).Trim

                    '前回の書き込みを今回の書き込みで上書き可能（元のデータを削除）
                    If oldName = lineName And oldType = lineType Then
                        Return True
                    End If

                End If

            Next

            Return False

        Catch ex As Exception
            MessageBox.Show("関数IsWrited：" & vbCr & ex.Message)
            Return False
        End Try
    End Function

    '******************************************************************************
    '　機能： スクリプト設定ダイアログのサイズ指定
    '　入力：なし
    '　戻値：なし
    '******************************************************************************
    Private Sub scriptGUISetSize()

        ' Same layout as scriptGUISizeInit, but it also resizes the selected page's contents and
        ' puts the error label flush with the tab's left edge. It runs from the constructor, on
        ' Load and on every SizeChanged.
        Dim ctrW As Integer = (MyBase.Size.Width - FormMargin.left - FormMargin.right)
        Dim ctrH As Integer = (MyBase.Size.Height)
        Dim tabHeight As Integer

        tabHeight = ctrH - OKBt.Size.Height * 2 - FormMargin.top - FormMargin.bottom
        TabControl1.Size = New Size(ctrW, tabHeight)
        ' Nothing is selected before tabs exist, as during construction.
        If Not IsNothing(TabControl1.SelectedTab) Then
            Dim TabItems As TabItem = CType(TabControl1.SelectedTab.TabPage, TabItem)
            TabItems.setSize()
        End If
        CancelBt.Location = New System.Drawing.Point(Me.Width - CancelBt.Width - 30, TabControl1.Location.Y + TabControl1.Height + 5)
        OKBt.Location = New System.Drawing.Point(CancelBt.Location.X - OKBt.Width - 5, CancelBt.Location.Y)
        ErrorLabel.Location = New System.Drawing.Point(TabControl1.Location.X, OKBt.Location.Y)

    End Sub

    '******************************************************************************
    '　機能： タブがエラーであればエラータブに移動する
    '　戻値：True：エラータブなし　False：エラータブに移動
    '******************************************************************************
    Private Function CheckAllTabPageFormat() As Boolean

        ' Tabs are checked in display order; the first that fails its format check is made active
        ' and selected.
        For Each tab As Infragistics.Win.UltraWinTabControl.UltraTab In Me.TabControl1.Tabs

            Dim TabItems As TabItem = CType(tab.TabPage, TabItem)
            If Not TabItems.FormatCheckState Then

                Me.TabControl1.ActiveTab = tab
                Me.TabControl1.SelectedTab = tab

                Return False
            End If

        Next

        Return True
    End Function

    '******************************************************************************
    '　機能： OKボタン押下
    '　入力：sender:押下されたオブジェクト　e:イベントオブジェクト
    '　戻値：なし
    '******************************************************************************
    Private Sub OKBt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKBt.Click

        ' Values are copied back only when every page passes.
        If CheckAllTabPageFormat() = True Then
            Me.result = Windows.Forms.DialogResult.OK
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Dim i As Integer
            For i = 0 To Me.PanelData.Count - 1
                Dim Panel As TabPagePanel = CType(Me.PanelData(i), TabPagePanel)
                ' PanelData(i) was built from line i, so each edited parameter lands on its own
                ' line.
                Me.processedData(i) = Panel.getParameter
            Next

            Me.Close()
        Else
            ' The dialog stays open. result keeps Abort until OK succeeds or Cancel is pressed, so
            ' closing the window by other means now gives the error code.
            Me.result = Windows.Forms.DialogResult.Abort
            MessageBox.Show("入力エラーがあります。")
        End If

    End Sub

    '******************************************************************************
    '　機能： CANCELボタン押下
    '　入力：sender:押下されたオブジェクト　e:イベントオブジェクト
    '　戻値：なし
    '******************************************************************************
    Private Sub CancelBt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelBt.Click
        Me.result = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    '******************************************************************************
    '　機能： スクリプト設定ダイアログがサイズ変更された時に呼ばれる
    '　入力：sender:イベント発生元　e：イベントデータを格納しているオブジェクト
    '　戻値：なし
    '******************************************************************************
    Private Sub ScriptGUI_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        ' Also fires when showScriptGUI widens the form for a panel, so the layout follows each
        ' widening.
        scriptGUISetSize()
    End Sub

    ' Mono scales the controls for AutoScaleBaseSize after the form's own resize has placed them,
    ' which pushes the buttons off the form; placing them again once loaded undoes that.
    Private Sub ScriptGUI_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        scriptGUISetSize()
    End Sub

    '******************************************************************************
    '　機能： スクリプト設定ダイアログがCloseされる時
    '　入力：sender:イベント発生元　e:イベントデータを格納しているオブジェクト
    '　戻値：なし
    '******************************************************************************
    Private Sub ScriptGUI_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed

    End Sub

    '******************************************************************************
    '　機能： SelectedTabが変化した時に呼ばれる
    '　入力：sender:イベント発生元　e：イベントデータを格納しているオブジェクト
    '　戻値：なし
    '******************************************************************************
    Private Sub TabControl1_SelectedTabChanged(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTabControl.SelectedTabChangedEventArgs) Handles TabControl1.SelectedTabChanged
        ' Only the newly selected page is resized here.
        Dim TabItems As TabItem = CType(TabControl1.SelectedTab.TabPage, TabItem)
        TabItems.setSize()
    End Sub

    '******************************************************************************
    '　機能：ActiveTabが変化した時に呼ばれる
    '　入力：sender:イベント発生元　e：イベントデータを格納しているオブジェクト
    '　戻値：なし
    '******************************************************************************
    Private Sub TabControl1_ActiveTabChanged(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTabControl.ActiveTabChangedEventArgs) Handles TabControl1.ActiveTabChanged
        Dim TabItems As TabItem = CType(TabControl1.ActiveTab.TabPage, TabItem)

        ' The error label follows the active tab: its message when its format check fails, empty
        ' otherwise.
        If TabItems.FormatCheckState = False Then
            Me.ErrorLabel.Text = TabItems.FormatErrorMsg
        Else
            Me.ErrorLabel.Text = ""
        End If

    End Sub

End Class
