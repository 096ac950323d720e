' Builds data-partitioning rules on a three-level grid and turns them into a script that the host
' object runs. The levels are groups (a result name and an optional NOT-result name), conditions
' per group (join word, column, column kind, operator, target), and detail rows that list the
' distinct strings of a string column with their counts. loadObject takes the late-bound host,
' reads the sheet's column names and types, and rebuilds the grid from saved info messages through
' loadInfo. run calls makeInfo, which validates and writes the script text through ScriptMaker and
' saves the settings back to the host; run then writes the script to a temp file and calls
' runScript. Range check-marking is shared state: MouseDown sets lastCell and currentCell, and
' CellChange reads them.
Imports System
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinDataSource
Imports Infragistics.Win.ValueList
Imports VB = Microsoft.VisualBasic

Public Class frmMain

    Private Const SYNCHRONIZE As Integer = 1048576
    Private Const INFINITE As Short = -1
    ''' <summary>
    ''' Each of these lists is built lazily by its getter on first request and then reused, so every
    ''' caller gets the same ValueList instance.
    ''' </summary>
    Private ronliEnzanList As Infragistics.Win.ValueList = Nothing
    Private kankeiEnzanList As Infragistics.Win.ValueList = Nothing
    ''' <summary>
    ''' Filled only once colNames is set. After it is built, the getter returns it unchanged, so a
    ''' later reload of colNames does not refresh it.
    ''' </summary>
    Private dataItemsList As Infragistics.Win.ValueList = Nothing
    Private systemInfoForActiveXFile As String

    ''' <summary>
    ''' mInput, mInputFile, colTypes and colNames are per-form arrays and counts. colTypes is
    ''' parallel to colNames: code 1 is handled as a string column with value-count detail rows, 2
    ''' and 3 as numeric columns with range statistics, and anything else is treated as unknown.
    ''' </summary>
    Private mInput As Integer
    Private mInputFile() As String

    Private colTypes() As Short
    ''' <summary>
    ''' nCol and nRow are filled by getDataSheetSize. nCol sizes colNames and colTypes, and makeInfo
    ''' treats index nCol - 1 as the last column, which it always appends.
    ''' </summary>
    Private nRow, nCol As Integer
    Private colNames() As String
    ''' <summary>
    ''' Sheet index passed to every host call that reads sheet data. loadObject resets it to 0.
    ''' </summary>
    Private idx As Integer = 0

    ''' <summary>
    ''' Host object with late-bound calls. Sheet size and info, info messages, temp file names,
    ''' script execution, logging and help all go through it, so nothing here works before
    ''' loadObject has stored it.
    ''' </summary>
    Private m_vmsObj As Object

    ''' <summary>
    ''' lastCell is the anchor and currentCell the shift-click target of a check-mark range in the
    ''' detail band. MouseDown sets them, and CellChange applies the range, moves the anchor and
    ''' clears currentCell.
    ''' </summary>
    Private lastCell As UltraGridCell
    Private currentCell As UltraGridCell
    Private popMenuCell As UltraGridCell

    Public Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)
    Private Declare Function OpenProcess Lib "kernel32" (ByVal dwDesiredAccess As Integer, ByVal bInheritHandle As Integer, ByVal dwProcessId As Integer) As Integer
    Private Declare Function WaitForSingleObject Lib "kernel32" (ByVal hHandle As Integer, ByVal dwMilliseconds As Integer) As Integer
    Private Declare Function CloseHandle Lib "kernel32" (ByVal hObject As Integer) As Integer

    Public Sub New()
        MyBase.New()

        ' The fields are cleared before InitializeComponent because grid layout events raised
        ' while the form is built can read colNames through the value-list getters.
        Try
            colNames = Nothing
            colTypes = Nothing
            m_vmsObj = Nothing
            lastCell = Nothing
            currentCell = Nothing

            InitializeComponent()
        Catch ex As Exception

            ' Every method reports errors in this format: the form type name, a slash, the method
            ' signature, then the exception message on a new line. The error is shown instead of
            ' thrown, so callers see only a False or empty return.
            MessageBox.Show(Me.GetType.FullName.ToString + "/" + System.Reflection.MethodBase.GetCurrentMethod.ToString + vbCr + ex.Message, Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub


    'vmsObj: 集約機能のクラスオブジェクト
    Public Function loadObject(ByVal vmsObj As Object) As Boolean

        ' The order matters. The host is stored and the sheet index reset before loadInfo reads
        ' anything. On a successful restore, the output-name table is rebuilt and handed to
        ' Common.IOInfoSetup. Otherwise one default group is created. Then the rows are expanded
        ' and the column dropdown is attached.
        Try
            m_vmsObj = vmsObj
            idx = 0

            ' loadInfo returns False when the sheet size cannot be read, when an exception escapes
            ' it, or when the sheet has a header but no saved "結果1" entry. In each of those cases
            ' a fresh group with one default condition is added.
            If Not loadInfo() Then
                AddGroup()
            Else
                SetupOutputTableInfo()
                Call Common.IOInfoSetup(m_vmsObj)
            End If

            ' The expand-button handler is called directly; it ignores sender and e, so Nothing is
            ' acceptable.
            btnTenkai_Click(Nothing, Nothing)

            GetDataItemsValueList()
            ' The first call above builds and caches the list, and this call returns that same
            ' instance. The assignment is repeated here because InitializeLayout may have run
            ' while colNames was still Nothing; in that case the getter returned Nothing and
            ' cached nothing.
            Me.ultGrid.DisplayLayout.Bands(1).Columns("列名").ValueList = GetDataItemsValueList()
            Me.ultGrid.DisplayLayout.Bands(1).Columns("列名").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList
            With Me.ultGrid.DisplayLayout.Bands(1).Columns("列名")
            End With

            loadObject = True

        Catch ex As Exception

            MessageBox.Show(Me.GetType.FullName.ToString + "/" + System.Reflection.MethodBase.GetCurrentMethod.ToString + vbCr + ex.Message, Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
            loadObject = False

        End Try
    End Function
    ''' <summary>
    ''' Sequence: makeInfo validates the grid, rebuilds the script text and saves the settings. The
    ''' trimmed script is written to a temp file. A debug launch stops here. Otherwise the output
    ''' table is refreshed and the host runs the script. Both temp files are deleted only after a
    ''' successful run. The early returns leave them on disk.
    ''' </summary>
    Public Function run() As Boolean
        Dim strScriptFileName As String
        Dim strScript As String
        Dim myArr() As String

        Try
            If Not makeInfo() Then
                run = False
                Exit Function
            End If

            strScript = Me.txtScript.Text.Trim '大事：Trim()を忘れないように！！
            ' MakeScriptFile returns an empty string when the script is blank or the file cannot
            ' be written, and otherwise returns the host-supplied temp path.
            strScriptFileName = MakeScriptFile(strScript)

            ' Element 0 of GetCommandLineArgs is the program itself, so element 1 is the first
            ' real argument. When it names the shared ActiveX project file, the method returns
            ' True without running, and btnRun closes the form as it does on success.
            myArr = System.Environment.GetCommandLineArgs
            If 1 < myArr.Length Then
                If InStr(myArr(1), "共通インターフェース\prjCommonActiveX.vbp") > 0 Then
                    m_vmsObj.printMsgToVMS(m_vmsObj.myCaptionName & ": デバッグの状態ですので、Scriptは実行しません。")

                    run = True
                    Exit Function
                End If
            End If

            'Call runScript の前に Common.m_nOutput、Common.m_outputName の設定が必要。
            SetupOutputTableInfo()
            Call Common.IOInfoSetup(m_vmsObj)

            ' runScript is given the temp file path. The host writes nothing back here; success or
            ' failure is only logged through printMsgToVMS.
            If m_vmsObj.runScript(strScriptFileName) = False Then
                m_vmsObj.printMsgToVMS(m_vmsObj.myCaptionName & ": 実行に失敗しました")
                run = False
                Exit Function
            End If

            m_vmsObj.printMsgToVMS(m_vmsObj.myCaptionName & ": データは分割されました。")

            If System.IO.File.Exists(strScriptFileName) Then
                System.IO.File.Delete(strScriptFileName)
            End If

            ' The host may produce a companion file with the same path plus ".ans"; it is removed
            ' together with the script.
            If System.IO.File.Exists(strScriptFileName & ".ans") Then
                System.IO.File.Delete(strScriptFileName & ".ans")
            End If

            Return True

        Catch ex As Exception

            ' Unlike the other methods, an exception here goes to the host log rather than a
            ' message box.
            m_vmsObj.printMsgToVMS(m_vmsObj.myCaptionName & ": 異常終了")
            run = False
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds the grid from info messages keyed "結果N" and "結果N.CondM", where N and M count from
    ''' 1. Reading stops at the first key the host cannot read or whose value is empty. A group
    ''' value is "name, delimiter, NOT name". A condition value holds five delimiter-separated
    ''' fields in the order makeInfo writes them.
    ''' </summary>
    Public Function loadInfo() As Boolean
        Dim dataColItem As String
        Dim sonItemNo As Integer

        Dim condItemsStr As String
        Dim arr() As String
        Dim groupIdx As Integer
        Dim arrIdx As Integer

        Dim detailIdx As Integer = 0
        Dim targetIdx As Integer

        Dim ultRow1 As UltraDataRow
        Dim ultSonRow1 As UltraDataRow
        Dim ultSonRow2 As UltraDataRow
        Dim myCondRows As UltraDataRowsCollection
        Dim condValue As String

        Dim result As Object

        Try
            If Common.debugMessageFlag Then
                m_vmsObj.printMsgToVMS("画面の復元:" + m_vmsObj.m_ifoFile)
            End If

            ' getDataSheetSize fills nCol and nRow by reference. A False result stops the restore
            ' before colNames exists.
            result = m_vmsObj.getDataSheetSize(idx, nCol, nRow)

            If result = False Then
                MessageBox.Show("loadObject getDataSheetSize error", Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                loadInfo = False
                Exit Function
            End If

            ' ReDim to nCol gives nCol + 1 slots, indexes 0 through nCol, before the host fills
            ' names and types.
            ReDim colNames(nCol)
            ReDim colTypes(nCol)

            result = m_vmsObj.getDataSheetInfo(idx, nRow, nCol, colNames, colTypes)

            ' A False here is treated as a sheet without a header row. The grid is only committed
            ' and resized, and True is returned, so loadObject takes the restore path and does not
            ' add a default group.
            If result = False Then
                '-----ヘッダー無し
                Me.ultGrid.UpdateData()
                Me.ultGrid.DisplayLayout.Bands("BandCondition").Columns("列名").PerformAutoResize(PerformAutoSizeType.None)
                Me.ultGrid.DisplayLayout.Bands("BandDetail").Columns("内容").PerformAutoResize(PerformAutoSizeType.None)
                Me.ultGrid.Update()
                loadInfo = True
                Exit Function
            Else
                groupIdx = 0
                condValue = ""
                While True
                    dataColItem = "結果" + (groupIdx + 1).ToString
                    result = m_vmsObj.readInfoMsg(dataColItem, condValue)
                    If Not result Then Exit While
                    If condValue = "" Then Exit While

                    ' AddGroup(False) appends a bare group row with no default condition, so the
                    ' restored conditions are the only ones. The new row is last, which is why
                    ' Rows.Count - 1 finds it.
                    Call AddGroup(False)

                    ultRow1 = ultDataSource.Rows(ultDataSource.Rows.Count - 1)

                    ' A saved group value must contain the delimiter. Without it, arr(1) throws,
                    ' the outer Catch reports the error, and the restore ends with False.
                    arr = Split(condValue, Common.delimiter)
                    ultRow1.Item("結果名") = arr(0)
                    ultRow1.Item("NOT結果名") = arr(1)

                    'グループの処理
                    sonItemNo = 0
                    While True
                        dataColItem = "結果" + (groupIdx + 1).ToString + ".Cond" + (sonItemNo + 1).ToString
                        result = m_vmsObj.readInfoMsg(dataColItem, condValue)
                        If Not result Then Exit While
                        If condValue = "" Then Exit While

                        ' AddCondition works on the grid's active row, so the group just added is
                        ' activated first to make the new condition land under it.
                        Me.ultGrid.Rows.Item(Me.ultGrid.Rows.Count - 1).Activate()

                        Call AddCondition()

                        '子DataRow1
                        myCondRows = ultRow1.GetChildRows(0)
                        ' AddCondition appended the condition and gave it a default column, so the
                        ' newest child row is the last one in the collection.
                        ultSonRow1 = myCondRows(myCondRows.Count - 1)

                        ' The limit of 5 keeps any extra delimiters inside the fifth field, the
                        ' target list. With delimiter d, "p d q d r d s d t d u" yields p, q, r, s
                        ' and "t d u".
                        arr = Split(condValue, Common.delimiter, 5, CompareMethod.Binary)

                        condItemsStr = ""
                        Try
                            arrIdx = 0
                            ultSonRow1.Item("条件結合") = arr(arrIdx)
                            arrIdx += 1
                            '
                            Call RestoreColumnName(arr(arrIdx), ultSonRow1)
                            '
                            arrIdx += 1
                            ultSonRow1.Item("列属性") = arr(arrIdx)
                            arrIdx += 1
                            ultSonRow1.Item("条件演算") = arr(arrIdx)
                            arrIdx += 1
                            ultSonRow1.Item("対象") = arr(arrIdx)
                            condItemsStr = arr(arrIdx)

                        Catch ex As Exception

                            MessageBox.Show(Me.GetType.FullName.ToString + "/" + System.Reflection.MethodBase.GetCurrentMethod.ToString + vbCr + ex.Message & vbCr & "(抽出条件行)", Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)

                        End Try

                        '子DataRow2
                        Dim myChildRows As UltraDataRowsCollection = ultSonRow1.GetChildRows(0)

                        '項目の指定がある場合
                        If myChildRows.Count <> 0 AndAlso condItemsStr.Length <> 0 Then

                            arr = Common.SplitTargetList(condItemsStr)

                            ' Each detail row is checked when its 内容 equals one of the saved
                            ' targets. The compare runs to Length - 2, so the final element of the
                            ' split list is never matched, the same bound
                            ' GetScriptStatement4Condition uses.
                            For detailIdx = 0 To myChildRows.Count - 1
                                Try
                                    ultSonRow2 = myChildRows(detailIdx)
                                    condValue = ultSonRow2.Item("内容").ToString
                                    For targetIdx = 0 To arr.Length - 2
                                        If condValue = arr(targetIdx) Then
                                            ultSonRow2.Item("選択") = True

                                            Exit For
                                        End If
                                    Next targetIdx

                                Catch ex As Exception

                                    MessageBox.Show(Me.GetType.FullName.ToString + "/" + System.Reflection.MethodBase.GetCurrentMethod.ToString + vbCr + ex.Message & vbCr & "(文字列項目行)", Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)

                                End Try

                            Next

                            '
                            '---Sort
                            Me.ultGrid.DisplayLayout.Bands(2).Columns("選択").SortIndicator = SortIndicator.None
                            Me.ultGrid.DisplayLayout.Bands(2).Columns("内容").SortIndicator = SortIndicator.None
                            Me.ultGrid.DisplayLayout.Bands(2).Columns("パーセンテージ").SortIndicator = SortIndicator.None
                            ' After the check marks are restored, the count column is shown as
                            ' sorted descending, matching the layout set in frmMain_Load.
                            Me.ultGrid.DisplayLayout.Bands(2).Columns("件数").SortIndicator = SortIndicator.Descending
                            '---

                        End If
                        ' The condition number advances even when a condition failed to load, so
                        ' later keys are still read in order.
                        sonItemNo += 1
                    End While
                    groupIdx += 1
                End While

                ' A header existed but no "結果1" value was found. False makes loadObject create a
                ' default group instead.
                If groupIdx = 0 Then
                    loadInfo = False
                    Exit Function
                End If
            End If

            ' UpdateData commits pending cell edits before the columns are auto-sized to their
            ' content.
            Me.ultGrid.UpdateData()
            Me.ultGrid.DisplayLayout.Bands("BandCondition").Columns("列名").PerformAutoResize(PerformAutoSizeType.None)
            Me.ultGrid.DisplayLayout.Bands("BandDetail").Columns("内容").PerformAutoResize(PerformAutoSizeType.VisibleRows)
            Me.ultGrid.Update()
            loadInfo = True

        Catch ex As Exception
            MessageBox.Show(Me.GetType.FullName.ToString + "/" + System.Reflection.MethodBase.GetCurrentMethod.ToString + vbCr + ex.Message, Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)

            loadInfo = False

        End Try
    End Function
    ''' <summary>
    ''' ScriptMaker runs first, so invalid names or conditions stop the save before anything is
    ''' written. Each group is then saved as "結果N" and each condition as "結果N.CondM", in the formats
    ''' loadInfo reads back. Finally one "input=" line listing the used columns is passed to
    ''' writeInfoMsgClose.
    ''' </summary>
    Public Function makeInfo() As Boolean
        Dim bRes As Boolean
        Dim i, j As Integer

        Dim colName As String = ""

        Dim infoMsg As String

        Dim ultDataRowParent As UltraDataRow
        Dim ultDataRowCond As UltraDataRow

        Dim ultChildRows As Infragistics.Win.UltraWinDataSource.UltraDataRowsCollection

        Dim colSearch As String

        Dim sonDataRow As Infragistics.Win.UltraWinDataSource.UltraDataRowsCollection

        Dim nScriptLine As Integer
        Dim condMsg As String

        Try
            If Not ScriptMaker() Then
                makeInfo = False
                Exit Function
            End If

            ' The output-name table is refreshed here so that the host sees the current result
            ' names while the info messages are written.
            Call SetupOutputTableInfo()
            Call Common.IOInfoSetup(m_vmsObj)

            For i = 0 To ultDataSource.Rows.Count - 1

                ultDataRowParent = ultDataSource.Rows(i)

                condMsg = "結果" + (i + 1).ToString

                '「結果１」のデータ項目の取得
                infoMsg = ultDataRowParent("結果名").ToString.Trim & Common.delimiter

                If ultDataRowParent("NOT結果名") IsNot Nothing Then
                    infoMsg = infoMsg & ultDataRowParent("NOT結果名").ToString.Trim
                End If

                Call m_vmsObj.writeInfoMsg(condMsg, infoMsg)

                ultChildRows = ultDataRowParent.GetChildRows(0)

                For j = 0 To ultChildRows.Count - 1
                    '「結果１」の子項目の取得
                    condMsg = "結果" & (i + 1).ToString & ".Cond" & (j + 1).ToString
                    ultDataRowCond = ultChildRows(j)

                    infoMsg = ultDataRowCond("条件結合").ToString.Trim
                    infoMsg = infoMsg & Common.delimiter & ultDataRowCond("列名").ToString.Trim
                    infoMsg = infoMsg & Common.delimiter & ultDataRowCond("列属性").ToString.Trim
                    infoMsg = infoMsg & Common.delimiter & ultDataRowCond("条件演算").ToString.Trim
                    ' 対象 is written without Trim, unlike the other fields, so the comma-separated
                    ' target list, including its trailing comma, is stored exactly as CellChange
                    ' or the user left it.
                    infoMsg = infoMsg & Common.delimiter & ultDataRowCond("対象").ToString

                    Call m_vmsObj.writeInfoMsg(condMsg, infoMsg)

                    sonDataRow = ultChildRows(j).GetChildRows(0)
                Next
            Next

            nScriptLine = 1

            Dim strScriptARR(nScriptLine) As String
            Dim j1 As Integer

            ' The input line lists each column from 0 to nCol - 2 that at least one condition in
            ' any group uses, as "name,type," pairs, and then always appends the last column.
            ' Example: columns A, B, ID where only B is used gives "input=B,<type of B>,ID,<type
            ' of ID>".
            infoMsg = "input="
            For j = 0 To nCol - 2 'ColetからIDカラムを差し引いて

                colSearch = colNames(j).ToString.Trim
                bRes = False

                '選択しているグループから
                For i = 0 To Me.ultGrid.Rows.Count - 1

                    For j1 = 0 To Me.ultGrid.Rows(i).ChildBands(0).Rows.Count - 1

                        colName = Me.ultGrid.Rows(i).ChildBands(0).Rows(j1).Cells("列名").Value.ToString.Trim

                        '項目列が結果に含まれているうちに
                        If colSearch = colName Then
                            bRes = True
                            ' The GoTo leaves both nested loops at the first match; Exit For would
                            ' leave only the inner one.
                            GoTo Exit_ColSearch
                        End If

                    Next j1
                Next

Exit_ColSearch:

                If bRes Then
                    infoMsg = infoMsg & colNames(j) & "," & colTypes(j).ToString & ","
                End If
            Next j
            '      
            infoMsg = infoMsg & colNames(nCol - 1) & "," & colTypes(nCol - 1).ToString
            strScriptARR(0) = infoMsg

            ' In debug mode the time and the host's info file path are logged before the info file
            ' is closed.
            If Common.debugMessageFlag Then
                m_vmsObj.printMsgToVMS(System.DateTime.Now.ToString + "  writeInfoMsgClose:" & vbCr + m_vmsObj.m_ifoFile)
            End If

            ' strScriptARR has two slots (0 to nScriptLine), but only slot 0 is filled.
            Call m_vmsObj.writeInfoMsgClose(nScriptLine, strScriptARR)

            makeInfo = True

        Catch ex As Exception

            MessageBox.Show(Me.GetType.FullName.ToString + "/" + System.Reflection.MethodBase.GetCurrentMethod.ToString + vbCr + ex.Message, Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)

            makeInfo = False

        End Try
    End Function
    ''' <summary>
    ''' Writes the script in Shift-JIS to a temp file name supplied by the host, with a trailing
    ''' newline from WriteLine. Any stale file with that name or with the ".ans" suffix is deleted
    ''' first, so the run cannot pick up old output.
    ''' </summary>
    Private Function MakeScriptFile(ByVal strScript As String) As String
        Dim strOutFile, strAnsFile As String

        Try
            If Trim(strScript) = "" Then
                MakeScriptFile = ""
                Exit Function
            End If

            Dim systemTemp As String = m_vmsObj.systemTemp
            systemTemp = separatorFullPath(systemTemp, "/")

            If systemTemp.Substring(systemTemp.Length - 1, 1) <> "/" Then
                systemTemp = systemTemp & "/"
            End If
            strOutFile = m_vmsObj.getATempFileName()
            strAnsFile = strOutFile & ".ans"

            If System.IO.File.Exists(strOutFile) Then
                System.IO.File.Delete(strOutFile)
            End If

            If System.IO.File.Exists(strAnsFile) Then
                System.IO.File.Delete(strAnsFile)
            End If

            ' FileMode.Create truncates an existing file, and closing the StreamWriter flushes the
            ' text before the stream is closed.
            Dim fs As New System.IO.FileStream(strOutFile, System.IO.FileMode.Create)

            With New System.IO.StreamWriter(fs, System.Text.Encoding.GetEncoding("shift-jis"))
                .WriteLine(strScript)
                .Close()
            End With

            fs.Close()

            'Call runScript の前に Common.m_nOutput、Common.m_outputName の設定が必要。
            SetupOutputTableInfo()
            Call Common.IOInfoSetup(m_vmsObj)

            MakeScriptFile = strOutFile

        Catch ex As Exception

            MessageBox.Show(Me.GetType.FullName.ToString + "/" + System.Reflection.MethodBase.GetCurrentMethod.ToString + vbCr + ex.Message, Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)

            MakeScriptFile = ""

        End Try
    End Function

    ''' <summary>
    ''' Fills Common.m_nOutput and Common.m_outputName from the grid's group rows. Each result name
    ''' is followed directly by its NOT name when that is non-empty. Example: groups (A, notA) and
    ''' (B, empty) give m_nOutput 3 and names A, notA, B. ReDim to m_nOutput leaves one spare slot
    ''' at the end.
    ''' </summary>
    Public Sub SetupOutputTableInfo()
        Dim nRowOutput As Integer
        Dim i As Integer
        Dim tempStr As String

        Try
            nRowOutput = 0
            ' First pass only counts non-empty NOT names so the array can be sized before the
            ' second pass fills it.
            For i = 0 To Me.ultGrid.Rows.Count - 1
                tempStr = Me.ultGrid.Rows(i).Cells("NOT結果名").Value.ToString.Trim
                If (tempStr <> "") Then
                    nRowOutput = nRowOutput + 1
                End If
            Next i

            Common.m_nOutput = Me.ultGrid.Rows.Count + nRowOutput
            ReDim Common.m_outputName(Common.m_nOutput)
            nRowOutput = 0

            For i = 0 To Me.ultGrid.Rows.Count - 1
                Common.m_outputName(nRowOutput) = Me.ultGrid.Rows(i).Cells("結果名").Value.ToString.Trim
                '
                nRowOutput = nRowOutput + 1
                '
                tempStr = Me.ultGrid.Rows(i).Cells("NOT結果名").Value.ToString.Trim
                If (tempStr <> "") Then
                    Common.m_outputName(nRowOutput) = Me.ultGrid.Rows(i).Cells("NOT結果名").Value.ToString.Trim
                    nRowOutput = nRowOutput + 1
                End If
            Next i

        Catch ex As Exception

            MessageBox.Show(Me.GetType.FullName.ToString + "/" + System.Reflection.MethodBase.GetCurrentMethod.ToString + vbCr + ex.Message, Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub
    ''' <summary>
    ''' Returns the directory part of a path with a trailing backslash, after turning slashes into
    ''' backslashes. Example: "C:/data/in.csv" becomes "C:\data\in.csv"; the last piece "in.csv" has
    ''' 6 characters, which are cut off, giving "C:\data\". A path without separators yields an
    ''' empty string.
    ''' </summary>
    Private Function GetOutputPath(ByVal strInputFile As String) As String
        Dim separator() As String
        Dim strTmpPath As String
        Dim strOutPath As String

        Try
            strTmpPath = strInputFile.Replace("/", "\")

            separator = strTmpPath.Split("\"c)
            strOutPath = strTmpPath.Substring(0, strTmpPath.Length - separator(separator.Length - 1).Length)

            GetOutputPath = strOutPath

        Catch ex As Exception

            MessageBox.Show(Me.GetType.FullName.ToString + "/" + System.Reflection.MethodBase.GetCurrentMethod.ToString + vbCr + ex.Message, Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)

            GetOutputPath = ""

        End Try
    End Function
    ''' <summary>
    ''' Replaces every backslash with sep, so "a\b\c" with "/" gives "a/b/c". Returns ""
    ''' on error.
    ''' </summary>
    Public Function separatorFullPath(ByRef fPath As String, ByVal sep As String) As String
        Dim tmpPath As String
        Dim i As Int16

        Try
            tmpPath = ""
            ' Mid and Len are 1-based. Because i is Int16, a path longer than 32767 characters
            ' overflows the loop bound, and the Catch returns an empty string.
            For i = 1 To Len(fPath)
                If Asc(Mid(fPath, i, 1)) = Asc("\") Then
                    tmpPath = tmpPath + sep
                Else
                    tmpPath = tmpPath + Mid(fPath, i, 1)
                End If
            Next i

            separatorFullPath = tmpPath

        Catch ex As Exception

            MessageBox.Show(Me.GetType.FullName.ToString + "/" + System.Reflection.MethodBase.GetCurrentMethod.ToString + vbCr + ex.Message, Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)

            separatorFullPath = ""

        End Try
    End Function

    Private Sub ultGrid_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles ultGrid.InitializeLayout
        Dim colKey As String
        Try

            ' Binds the operator and column-name dropdowns on the condition band. The column list
            ' is Nothing until colNames is loaded, which is why loadObject assigns it again.
            colKey = "条件演算"
            e.Layout.Bands(1).Columns(colKey).ValueList = Me.GetKankeiEnzanValueList
            e.Layout.Bands(1).Columns(colKey).Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList

            colKey = "列名"
            e.Layout.Bands(1).Columns(colKey).ValueList = Me.GetDataItemsValueList
            e.Layout.Bands(1).Columns(colKey).Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList

        Catch ex As Exception
            MessageBox.Show(Me.GetType.FullName.ToString + "/" + System.Reflection.MethodBase.GetCurrentMethod.ToString + vbCr + ex.Message, Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub
    ''' <summary>
    ''' Join-word list: the first argument is the stored data value, the second the displayed text.
    ''' The empty entry matches the empty join that the first condition of every group must carry.
    ''' </summary>
    Private Function GetRonliEnzanValueList() As Infragistics.Win.ValueList


        If ronliEnzanList IsNot Nothing Then
            GetRonliEnzanValueList = Me.ronliEnzanList
            Exit Function
        End If

        Try

            ronliEnzanList = New Infragistics.Win.ValueList

            ronliEnzanList.ValueListItems.Add("and", "かつ")
            ronliEnzanList.ValueListItems.Add("or", "または")
            ronliEnzanList.ValueListItems.Add("", "")

            GetRonliEnzanValueList = ronliEnzanList

        Catch ex As Exception
            MessageBox.Show(Me.GetType.FullName.ToString + "/" + System.Reflection.MethodBase.GetCurrentMethod.ToString + vbCr + ex.Message, Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)

            GetRonliEnzanValueList = Nothing

        End Try
    End Function
    ''' <summary>
    ''' The data values are the script's comparison operators. GetScriptStatement4Condition copies
    ''' the selected one verbatim between the column reference and the number, for example " table(
    ''' "x" ) &gt;= 5".
    ''' </summary>
    Private Function GetKankeiEnzanValueList() As Infragistics.Win.ValueList

        If kankeiEnzanList IsNot Nothing Then
            GetKankeiEnzanValueList = Me.kankeiEnzanList
            Exit Function
        End If

        Try

            kankeiEnzanList = New Infragistics.Win.ValueList

            With Me.kankeiEnzanList

                .ValueListItems.Add(">", "＞")
                .ValueListItems.Add(">=", "≧")
                .ValueListItems.Add("==", "＝")
                .ValueListItems.Add("<", "＜")
                .ValueListItems.Add("<=", "≦")
                .ValueListItems.Add("!=", "≠")

            End With


            GetKankeiEnzanValueList = kankeiEnzanList

        Catch ex As Exception
            MessageBox.Show(Me.GetType.FullName.ToString + "/" + System.Reflection.MethodBase.GetCurrentMethod.ToString + vbCr + ex.Message, Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)

            GetKankeiEnzanValueList = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing and caches nothing while colNames is unset, so a call after the sheet is
    ''' loaded still builds the list. Once built, it lists colNames entries 0 through Length - 2,
    ''' leaving out the last slot.
    ''' </summary>
    Private Function GetDataItemsValueList() As Infragistics.Win.ValueList
        Dim i As Integer

        If dataItemsList IsNot Nothing Then
            Return Me.dataItemsList
        End If

        Try
            If colNames IsNot Nothing Then
                dataItemsList = Nothing
            Else
                GetDataItemsValueList = Nothing
                Exit Function
            End If

            dataItemsList = New Infragistics.Win.ValueList

            For i = 0 To colNames.Length - 2
                dataItemsList.ValueListItems.Add(colNames(i))
            Next i

            GetDataItemsValueList = dataItemsList

        Catch ex As Exception
            MessageBox.Show(Me.GetType.FullName.ToString + "/" + System.Reflection.MethodBase.GetCurrentMethod.ToString + vbCr + ex.Message, Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)

            GetDataItemsValueList = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Puts the first column name into the cell and runs the close-up handler as if the user had
    ''' picked it. A new condition therefore gets its column kind, operator, statistics and detail
    ''' rows at once.
    ''' </summary>
    Private Sub ColNameSimulation(ByRef myCell As UltraGridCell)
        Try
            myCell.Value = colNames(0)

            Dim myEventArgs As CellEventArgs = New CellEventArgs(myCell)

            Call ultGrid_AfterCellListCloseUp(Nothing, myEventArgs)

        Catch ex As Exception

            MessageBox.Show(Me.GetType.FullName.ToString + "/" + System.Reflection.MethodBase.GetCurrentMethod.ToString + vbCr + ex.Message, Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub

    ''' <summary>
    ''' Grows the data source by one group, relying on the grid's top-level rows mirroring its rows
    ''' by index. With conditionFlag, the group gets one condition on the first column, its first
    ''' cell is set to "result", and the group is expanded. loadInfo passes False because it adds
    ''' the saved conditions itself.
    ''' </summary>
    Public Sub AddGroup(Optional ByVal conditionFlag As Boolean = True)
        Dim myDataRows As Infragistics.Win.UltraWinDataSource.UltraDataRowsCollection
        Dim ultRowsCount As Integer
        Dim selRowId As Integer

        Try
            ultRowsCount = Me.ultGrid.Rows.Count + 1

            Me.ultDataSource.Rows.SetCount(ultRowsCount)

            If conditionFlag Then
                selRowId = ultRowsCount - 1

                myDataRows = Me.ultDataSource.Rows.Item(selRowId).GetChildRows(0)

                myDataRows.SetCount(1)

                ColNameSimulation(Me.ultGrid.Rows.Item(selRowId).ChildBands.Item(0).Rows.Item(0).Cells("列名"))

                Me.ultGrid.Rows.Item(selRowId).Cells.Item(0).Value = "result"

                Me.ultGrid.Rows.Item(selRowId).ExpandAll()

            End If

        Catch ex As Exception
            MessageBox.Show(Me.GetType.FullName.ToString + "/" + System.Reflection.MethodBase.GetCurrentMethod.ToString + vbCr + ex.Message, Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Resolves the active row to its group: a detail row goes up two levels and a condition up
    ''' one. The group is then removed from the data source by index after confirmation.
    ''' </summary>
    Public Sub SubtractGroup()
        Dim dataRowIndex As Integer
        Dim dataRow As UltraGridRow

        Try

            If Me.ultGrid.ActiveRow Is Nothing Then
                MessageBox.Show("削除対象を選択してください。", Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            dataRow = Me.ultGrid.ActiveRow
            If dataRow.Band.Key = "BandDetail" Then
                dataRow = Me.ultGrid.ActiveRow.ParentRow.ParentRow
            ElseIf dataRow.Band.Key = "BandCondition" Then
                dataRow = Me.ultGrid.ActiveRow.ParentRow
            ElseIf dataRow.Band.Key = "BandGroup" Then
                dataRow = Me.ultGrid.ActiveRow
            Else
                MessageBox.Show("削除対象を選択してください。", Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            dataRowIndex = dataRow.Index

            If MessageBox.Show("削除してよろしいですか？", Common.strMessageboxTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                Me.ultDataSource.Rows.RemoveAt(dataRowIndex)
            End If

        Catch ex As Exception
            MessageBox.Show(Me.GetType.FullName.ToString + "/" + System.Reflection.MethodBase.GetCurrentMethod.ToString + vbCr + ex.Message, Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Public Sub AddCondition()
        Dim myDataRows As Infragistics.Win.UltraWinDataSource.UltraDataRowsCollection
        Dim conditionOld As Integer
        Dim dataRow As UltraGridRow
        Dim dataRowIndex As Integer
        Dim cellItem As UltraGridCell
        Try
            ' With no active row, the target group is picked only when it is unambiguous: a single
            ' group is activated, several groups ask the user to choose, and an empty grid does
            ' nothing.
            If Me.ultGrid.ActiveRow Is Nothing Then
                If Me.ultGrid.Rows.Count > 1 Then
                    MessageBox.Show("グループを選択してください。", Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                ElseIf Me.ultGrid.Rows.Count = 1 Then
                    Me.ultGrid.Rows(0).Activate()
                Else
                    Exit Sub
                End If
            End If

            dataRow = Me.ultGrid.ActiveRow

            If dataRow.Band.Key = "BandDetail" Then
                dataRow = Me.ultGrid.ActiveRow.ParentRow.ParentRow
            ElseIf dataRow.Band.Key = "BandCondition" Then
                dataRow = Me.ultGrid.ActiveRow.ParentRow
            ElseIf dataRow.Band.Key = "BandGroup" Then
                dataRow = Me.ultGrid.ActiveRow
            Else
                MessageBox.Show("グループを選択してください。", Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' The group's grid index is used to find the matching data-source row, on the same
            ' index-mirroring assumption as AddGroup.
            dataRowIndex = dataRow.Index

            myDataRows = Me.ultDataSource.Rows(dataRowIndex).GetChildRows(0)

            conditionOld = myDataRows.Count
            myDataRows.SetCount(conditionOld + 1)

            ' The first condition of a group must carry an empty join and every later one a join
            ' word, which GetScriptStatement4Group checks. New later conditions therefore start
            ' with "かつ".
            If conditionOld = 0 Then
                myDataRows(conditionOld).Item(0) = ""
            Else
                myDataRows(conditionOld).Item(0) = "かつ"
            End If

            cellItem = Me.ultGrid.Rows.Item(dataRowIndex).ChildBands.Item(0).Rows.Item(conditionOld).Cells("列名")

            ColNameSimulation(cellItem)

        Catch ex As Exception
            MessageBox.Show(Me.GetType.FullName.ToString + "/" + System.Reflection.MethodBase.GetCurrentMethod.ToString + vbCr + ex.Message, Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Removes one condition. When a detail row is active, its parent condition is removed; a group
    ''' row is refused. The indexes come from the grid and are applied to the data source.
    ''' </summary>
    Public Sub SubtractCondition()
        Dim myDataRows As UltraDataRowsCollection
        Dim currentRowIndex As Integer, ultRowParent As UltraGridRow, ultRowCurrent As UltraGridRow
        Try
            If Me.ultGrid.ActiveRow Is Nothing Then
                MessageBox.Show("削除対象を選択してください。", Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ultRowParent = Me.ultGrid.ActiveRow

            If ultRowParent.Band.Key = "BandDetail" Then
                ultRowParent = Me.ultGrid.ActiveRow.ParentRow.ParentRow
                currentRowIndex = Me.ultGrid.ActiveRow.ParentRow.Index
            ElseIf ultRowParent.Band.Key = "BandCondition" Then
                ultRowParent = Me.ultGrid.ActiveRow.ParentRow
                currentRowIndex = Me.ultGrid.ActiveRow.Index
            Else
                MessageBox.Show("削除対象を選択してください。", Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            Dim selRowIndex As Integer = ultRowParent.Index

            If MessageBox.Show("削除してよろしいですか？", Common.strMessageboxTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                myDataRows = Me.ultDataSource.Rows(selRowIndex).GetChildRows(0)
                myDataRows.RemoveAt(currentRowIndex)
            End If

        Catch ex As Exception
            MessageBox.Show(Me.GetType.FullName.ToString + "/" + System.Reflection.MethodBase.GetCurrentMethod.ToString + vbCr + ex.Message, Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ultGrid_BeforeRowsDeleted(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BeforeRowsDeletedEventArgs) Handles ultGrid.BeforeRowsDeleted
        Dim result As DialogResult

        Try
            ' The built-in prompt is turned off and replaced by the checks and the dialog below.
            ' Detail rows can never be deleted this way because the close-up handler owns them.
            e.DisplayPromptMsg = False

            '＊表示している行のみ削除できます
            If e.Rows(0).Band.Key = "BandDetail" Then
                e.Cancel = True
                Exit Sub
            End If

            ' Deleting every sibling is refused so that each level keeps at least one row.
            ' Example: a group with two conditions, both selected, gives 2 = 2, and the delete is
            ' cancelled.
            If e.Rows.Length = e.Rows(0).ParentCollection.Count Then
                MessageBox.Show("結果または条件は、少なくでも一つ以上を残してください。", Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                e.Cancel = True

                Exit Sub

            End If

            result = MessageBox.Show("削除してもよろしいでしょうか？", Common.strMessageboxTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Question)

            If result = DialogResult.No Then
                e.Cancel = True
            End If

            Exit Sub

        Catch ex As Exception
            MessageBox.Show(Me.GetType.FullName.ToString + "/" + System.Reflection.MethodBase.GetCurrentMethod.ToString + vbCr + ex.Message, Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    '展開
    Private Sub btnTenkai_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTenkai.Click
        ' Expands every group together with all its descendant bands. loadObject also calls this
        ' after building the grid.
        Dim Rows As Infragistics.Win.UltraWinGrid.RowsCollection
        Dim Ci As Integer

        Dim row As UltraGridRow

        Rows = Me.ultGrid.Rows

        Try
            For Ci = 0 To Rows.Count - 1

                row = Rows.Item(Ci)
                row.ExpandAll()

            Next

        Catch ex As Exception
            MessageBox.Show(Me.GetType.FullName.ToString + "/" + System.Reflection.MethodBase.GetCurrentMethod.ToString + vbCr + ex.Message, Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    'たたむ
    Private Sub btnTatamu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTatamu.Click
        Dim Rows As Infragistics.Win.UltraWinGrid.RowsCollection
        Dim Ci As Integer
        Dim row As UltraGridRow

        Rows = Me.ultGrid.Rows

        Try
            For Ci = 0 To Rows.Count - 1
                row = Rows.Item(Ci)
                row.CollapseAll()
            Next
        Catch ex As Exception

            MessageBox.Show(Me.GetType.FullName.ToString + "/" + System.Reflection.MethodBase.GetCurrentMethod.ToString + vbCr + ex.Message, Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub

    ''' <summary>
    ''' The menu items and the buttons route to the same four add and remove methods, so their
    ''' behaviour is identical.
    ''' </summary>
    Private Sub menuItemGroupAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuItemGroupAdd.Click
        Call AddGroup()
    End Sub
    Private Sub menuItemGroupSubtract_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuItemGroupSubtract.Click
        Call SubtractGroup()
    End Sub

    Private Sub menuItemConditionAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuItemConditionAdd.Click
        Call AddCondition()
    End Sub
    Private Sub menuItemConditionSubtract_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuItemConditionSubtract.Click
        Call SubtractCondition()
    End Sub

    Private Sub btnGroupAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGroupAdd.Click
        AddGroup()
    End Sub
    Private Sub btnGroupSubtract_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGroupSubtract.Click
        SubtractGroup()
    End Sub
    Private Sub btnConditionAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConditionAdd.Click
        AddCondition()
    End Sub
    Private Sub btnConditionSubtract_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConditionSubtract.Click
        SubtractCondition()
    End Sub

    ''' <summary>
    ''' Runs when the user closes a cell dropdown, and also directly from ColNameSimulation and
    ''' RestoreColumnName with sender Nothing. For the 列名 column it clears the target and the
    ''' statistics and looks up the column's type code. A string column gets detail rows of distinct
    ''' values with counts; a numeric column gets the host's range statistics.
    ''' </summary>
    Private Sub ultGrid_AfterCellListCloseUp(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles ultGrid.AfterCellListCloseUp
        Dim ultChildRows As Infragistics.Win.UltraWinDataSource.UltraDataRowsCollection
        Dim rangeInfo() As Double
        Dim counts() As Integer
        Dim result() As String

        Dim A0 As Double
        Dim dblQ1 As Double
        Dim dblQ3 As Double
        Dim dblMax As Double
        Dim dblAve As Double
        Dim iIdx As Integer
        Dim ColIdx As Integer
        Dim ColType As Integer
        Dim aDouble As Double
        Dim formatter As String = "#0.0"
        Dim ultRow As UltraGridRow

        Try
            ReDim result(0)
            ReDim counts(0)
            ReDim rangeInfo(6)

            If e.Cell.Row.Index < 0 Then Exit Sub

            ' A join picked on the first condition is reset to empty, keeping the rule that the
            ' first condition has no join.
            If e.Cell.Column.Key = "条件結合" And e.Cell.Row.Index = 0 Then

                e.Cell.Value = ""
                Exit Sub
            End If

            If e.Cell.Column.Key <> "列名" Then Exit Sub

            ultRow = e.Cell.Row

            ' Clearing first keeps a previous column's target or statistics from surviving a
            ' column change.
            ultRow.Cells("対象").Value = ""

            ultRow.Cells("最小").Value = ""
            ultRow.Cells("0.25Q").Value = ""
            ultRow.Cells("中央値").Value = ""
            ultRow.Cells("0.75Q").Value = ""
            ultRow.Cells("最大").Value = ""
            ultRow.Cells("平均").Value = ""

            ' colNameIndex returns -1 when the name is not found and -2 on an exception. The
            ' result indexes colTypes directly.
            ColIdx = colNameIndex(e.Cell.Text.Trim)

            ColType = colTypes(ColIdx)

            ' For string columns the operator is fixed text and both it and 対象 are read-only. 対象
            ' is filled by CellChange from the checked detail rows instead of being typed.
            If ColType = 1 Then

                ultRow.Cells("列属性").Value = "文字列"

                ultRow.Cells("条件演算").ValueList = Nothing

                ultRow.Cells("条件演算").Style = ColumnStyle.Edit

                ultRow.Cells("条件演算").Value = "次のいずれか"

                ultRow.Cells("条件演算").TabStop = Infragistics.Win.DefaultableBoolean.False
                ultRow.Cells("条件演算").Activation = Infragistics.Win.UltraWinGrid.Activation.NoEdit

                ultRow.Cells("対象").TabStop = Infragistics.Win.DefaultableBoolean.False
                ultRow.Cells("対象").Activation = Infragistics.Win.UltraWinGrid.Activation.NoEdit

                ' result receives the distinct strings and counts how often each occurs, index
                ' for index.
                m_vmsObj.getColStringsAndCount(idx, ColIdx, result, counts)

                '取得されたのは、ユニークな文字列とその出現数

                ultChildRows = ultDataSource.Rows(ultRow.ParentRow.Index).GetChildRows(0)(ultRow.Index).GetChildRows(0)

                '最後の一件は対象行でなから、-2のデータ行の件数が必要
                ultChildRows.SetCount(result.Length - 1)

                '１．件数の合計
                A0 = 0
                ' The total is the sum of every count except the last element's, the same range
                ' that becomes detail rows.
                For iIdx = 0 To result.Length - 2
                    Try

                        aDouble = Double.Parse(counts(iIdx).ToString)
                    Catch ex As Exception
                        aDouble = 0
                    End Try
                    A0 = A0 + aDouble

                Next

                ' A zero total is replaced by 1 so the percentage division below cannot divide by
                ' zero.
                If A0 = 0 Then A0 = 1

                '   ２．統計の文字列と件数を行に設定する処理
                '
                For iIdx = 0 To result.Length - 2


                    ultChildRows(iIdx).Item("選択") = False

                    ultChildRows(iIdx).Item("内容") = result(iIdx)
                    ultChildRows(iIdx).Item("件数") = counts(iIdx).ToString
                    Try
                        aDouble = Double.Parse(counts(iIdx).ToString)
                    Catch ex As Exception
                        aDouble = 0
                    End Try

                    ' Example: counts 3 and 1 give a total of 4 and percentages 75 and 25,
                    ' formatted by "###.#0" as "75.00" and "25.00". Because the integer part uses
                    ' only #, 1 out of 200 shows as ".50".
                    aDouble = (aDouble / A0) * 100

                    ultChildRows(iIdx).Item("パーセンテージ") = aDouble.ToString("###.#0")

                Next

                ultRow.ExpandAll()

                '---Sort
                Me.ultGrid.DisplayLayout.Bands(2).Columns("件数").SortIndicator = SortIndicator.Descending
                Me.ultGrid.DisplayLayout.Override.ColumnAutoSizeMode = ColumnAutoSizeMode.VisibleRows
                Me.ultGrid.DisplayLayout.Bands(2).Columns("内容").PerformAutoResize(PerformAutoSizeType.VisibleRows)


            ElseIf ColType = 2 Or ColType = 3 Then

                ' rangeInfo is read in the order minimum, lower quartile, median, upper quartile,
                ' maximum, mean from slots 0 to 5. A0 holds the minimum and aDouble the median. On
                ' failure the locals keep their initial 0, so every statistic cell shows "0.0".
                If m_vmsObj.getRangeInfo(idx, ColIdx, rangeInfo) = False Then
                    MessageBox.Show("vmsObj.getRangeInfoの呼び出しは失敗でした。", Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    For iIdx = 0 To rangeInfo.Length - 1
                        rangeInfo(iIdx) = 0
                    Next
                Else
                    iIdx = 0
                    A0 = rangeInfo(iIdx)
                    iIdx = iIdx + 1
                    dblQ1 = rangeInfo(iIdx)
                    iIdx = iIdx + 1
                    aDouble = rangeInfo(iIdx)
                    iIdx = iIdx + 1
                    dblQ3 = rangeInfo(iIdx)
                    iIdx = iIdx + 1
                    dblMax = rangeInfo(iIdx)
                    iIdx = iIdx + 1
                    dblAve = rangeInfo(iIdx)

                End If


                If ColType = 2 Then
                    ultRow.Cells("列属性").Value = "整数"
                Else
                    ultRow.Cells("列属性").Value = "実数"
                End If

                ' Numeric columns re-enable operator and target editing, undoing the read-only
                ' state a previous string column may have set.
                ultRow.Cells("条件演算").ValueList = Me.GetKankeiEnzanValueList

                ultRow.Cells("条件演算").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList
                ultRow.Cells("条件演算").TabStop = Infragistics.Win.DefaultableBoolean.True
                ultRow.Cells("条件演算").Activation = Infragistics.Win.UltraWinGrid.Activation.AllowEdit

                ultRow.Cells("対象").TabStop = Infragistics.Win.DefaultableBoolean.True
                ultRow.Cells("対象").Activation = Infragistics.Win.UltraWinGrid.Activation.AllowEdit

                ' "#0.0" shows one decimal with at least one integer digit, for example 12.345 as
                ' "12.3".
                ultRow.Cells("最小").Value = A0.ToString(formatter)
                ultRow.Cells("0.25Q").Value = dblQ1.ToString(formatter)
                ultRow.Cells("中央値").Value = aDouble.ToString(formatter)
                ultRow.Cells("0.75Q").Value = dblQ3.ToString(formatter)
                ultRow.Cells("最大").Value = dblMax.ToString(formatter)
                ultRow.Cells("平均").Value = dblAve.ToString(formatter)

                ' An operator left over from a string column, or an empty one, is replaced by ">"
                ' and the target is cleared. An operator the user already chose for a numeric
                ' column is kept.
                If (ultRow.Cells("条件演算").Value.ToString() = "次のいずれか") Or (ultRow.Cells("条件演算").Value.ToString().Trim() = "") Then
                    ultRow.Cells("条件演算").Value = ">"
                    ultRow.Cells("対象").Value = ""

                End If

                ' Numeric columns have no detail rows. SetCount(0) removes those a previous string
                ' column created.
                ultChildRows = ultDataSource.Rows(ultRow.ParentRow.Index).GetChildRows(0)(ultRow.Index).GetChildRows(0)
                ultChildRows.SetCount(0)
            Else
                ' For an unknown type code only the kind label and the detail rows change; the
                ' operator and target cells keep their state.
                ultRow.Cells("列属性").Value = "不明"
                ultChildRows = ultDataSource.Rows(ultRow.ParentRow.Index).GetChildRows(0)(ultRow.Index).GetChildRows(0)
                ultChildRows.SetCount(0)
            End If

        Catch ex As Exception
            MessageBox.Show(Me.GetType.FullName.ToString + "/" + System.Reflection.MethodBase.GetCurrentMethod.ToString + vbCr + ex.Message, Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ultGrid_CellChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles ultGrid.CellChange
        ' Only check-mark edits in the detail band are handled. Each one either applies a
        ' shift-click range or toggles one row, and then rewrites the parent condition's 対象 from
        ' all rows.
        If e.Cell.Column.Key = "選択" Then
            Dim msgInfo As String
            Dim startIndex, endIndex As Integer
            Dim i As Integer

            Dim ultChildBand As UltraGridChildBand
            Dim ultRow As UltraGridRow

            Dim lastCellChecked As Boolean

            Dim cellSelected As Boolean

            msgInfo = ""

            ultRow = e.Cell.Row


            If Common.debugMessageFlag Then
                m_vmsObj.printMsgToVMS("ultGrid_CellChang:")
                If Not lastCell Is Nothing Then
                    m_vmsObj.printMsgToVMS("Last cell row No. = " + lastCell.Row.Index.ToString)
                Else
                    m_vmsObj.printMsgToVMS("Last cell is nothing")
                End If

                If Not currentCell Is Nothing Then
                    m_vmsObj.printMsgToVMS("Current cell row No. = " + currentCell.Row.Index.ToString)
                Else
                    m_vmsObj.printMsgToVMS("Current cell is nothing")
                End If
            End If

            Try
                If Common.debugMessageFlag Then
                    m_vmsObj.printMsgToVMS("ultGrid_CellChang: 1")
                End If

                ' Both cells are set only after a shift-left-click that MouseDown has confirmed is
                ' in the same condition as the anchor. Example: anchor row 2 checked and
                ' shift-click on row 5 sets rows 2 to 5 to checked.
                If (Not lastCell Is Nothing) And (Not currentCell Is Nothing) Then

                    If lastCell.Row.Index > currentCell.Row.Index Then
                        startIndex = currentCell.Row.Index
                        endIndex = lastCell.Row.Index
                    Else
                        startIndex = lastCell.Row.Index
                        endIndex = currentCell.Row.Index
                    End If

                    If Common.debugMessageFlag Then
                        m_vmsObj.printMsgToVMS("ultGrid_CellChang: 2")
                    End If

                    '---
                    ultChildBand = currentCell.Row.ParentRow.ChildBands.Item(0)
                    lastCellChecked = CBool(lastCell.Value)

                    For i = startIndex To endIndex

                        ultChildBand.Rows.Item(i).Cells("選択").Value = lastCellChecked
                    Next

                    ' After the range is applied, the anchor moves to the clicked row so a further
                    ' shift-click extends from there.
                    lastCell = currentCell
                    currentCell = Nothing
                    '---
                    cellSelected = True

                Else

                    cellSelected = False

                End If

                If Common.debugMessageFlag Then
                    m_vmsObj.printMsgToVMS("ultGrid_CellChang: 3")
                End If

                '調整
                '
                ultChildBand = e.Cell.Row.ParentRow.ChildBands.Item(0)

                For i = 0 To ultChildBand.Rows.Count - 1
                    ' In CellChange the edited row's Value still holds its state from before the
                    ' click. So for a single toggle, False here means the row is now checked.
                    ' After a range, every row's Value was already set, so all rows use the plain
                    ' test.
                    If (i = e.Cell.Row.Index) And (cellSelected = False) Then
                        If ultChildBand.Rows.Item(i).Cells("選択").Value = False Then
                            msgInfo = msgInfo & ultChildBand.Rows.Item(i).Cells("内容").Value.ToString.Replace(",", "\,") & ","
                        End If
                    Else
                        If ultChildBand.Rows.Item(i).Cells("選択").Value = True Then
                            msgInfo = msgInfo & ultChildBand.Rows.Item(i).Cells("内容").Value.ToString.Replace(",", "\,") & ","
                        End If
                    End If
                Next i

                ' 対象 receives the checked values joined by commas, with a trailing comma, e.g.
                ' "A,B,"; a comma inside a value is written "\,". GetScriptStatement4Condition and
                ' loadInfo both rely on that trailing comma.
                e.Cell.Row.ParentRow.Cells("対象").Value = msgInfo

                ' Reactivating the row and cell keeps focus on the check column after the parent
                ' row's value was rewritten.
                e.Cell.Row.Activate()
                e.Cell.Activate()

                If Common.debugMessageFlag Then
                    m_vmsObj.printMsgToVMS("ultGrid_CellChang: 4")
                End If

            Catch ex As Exception

                MessageBox.Show(Me.GetType.FullName.ToString + "/" + System.Reflection.MethodBase.GetCurrentMethod.ToString + vbCr + ex.Message, Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)

            End Try

        End If

    End Sub

    Private Sub ultGrid_DoubleClickCell(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.DoubleClickCellEventArgs) Handles ultGrid.DoubleClickCell
        Try
            ' Double-click toggles the join of a later condition between "かつ" and anything else,
            ' and keeps the first condition's join empty. Double-clicking a statistic copies its
            ' text into the target. MouseDown performs the same actions on each press.
            If e.Cell.Row.Band.Key = "BandCondition" Then
                If e.Cell.Column.Key = "条件結合" Then
                    If (e.Cell.Row.Index = 0) Then
                        e.Cell.Value = ""


                    ElseIf e.Cell.Value.ToString.Trim() = "かつ" Then
                        e.Cell.Value = "または"
                    Else
                        e.Cell.Value = "かつ"

                    End If

                ElseIf e.Cell.Column.Key = "最小" Or e.Cell.Column.Key = "0.25Q" Or e.Cell.Column.Key = "中央値" Or e.Cell.Column.Key = "平均" Or e.Cell.Column.Key = "0.75Q" Or e.Cell.Column.Key = "最大" Then
                    Dim valX As String
                    valX = e.Cell.Value.ToString.Trim

                    If (valX <> "") Then
                        e.Cell.Row.Cells("対象").Value = valX
                    End If

                End If
            End If
        Catch ex As Exception

            MessageBox.Show(Me.GetType.FullName.ToString + "/" + System.Reflection.MethodBase.GetCurrentMethod.ToString + vbCr + ex.Message, Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub

    ''' <summary>
    ''' The form closes only when run returns True. A failed run leaves the grid open for
    ''' correction.
    ''' </summary>
    Private Sub btnRun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRun.Click
        Dim ret As Boolean
        Try
            ret = run()
            If Not ret Then
                Exit Sub

            End If

            Me.Close()

        Catch ex As Exception
            MessageBox.Show(Me.GetType.FullName.ToString + "/" + System.Reflection.MethodBase.GetCurrentMethod.ToString + vbCr + ex.Message, Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    '求めた列名を検出する
    Public Function colNameIndex(ByVal cName As String) As Integer
        Dim i As Integer
        Try
            ' Only the argument is trimmed; colNames entries are compared as stored, with the =
            ' operator.
            For i = 0 To colNames.Length - 1
                If Trim(cName) = colNames(i) Then colNameIndex = i : Exit Function
            Next i
            colNameIndex = -1

        Catch ex As Exception

            MessageBox.Show(Me.GetType.FullName.ToString + "/" + System.Reflection.MethodBase.GetCurrentMethod.ToString + vbCr + ex.Message, Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
            colNameIndex = -2

        End Try
    End Function

    ''' <summary>
    ''' The flag is set on every close, whether from Cancel, the window frame, or after a successful
    ''' run.
    ''' </summary>
    Private Sub frmMain_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            Common.m_paramFormCancelIsPushed = True

        Catch ex As Exception
            MessageBox.Show(Me.GetType.FullName.ToString + "/" + System.Reflection.MethodBase.GetCurrentMethod.ToString + vbCr + ex.Message, Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Try
            Me.Close()

        Catch ex As Exception
            MessageBox.Show(Me.GetType.FullName.ToString + "/" + System.Reflection.MethodBase.GetCurrentMethod.ToString + vbCr + ex.Message, Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub

    Private Sub frmMain_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Try
        Catch ex As Exception
            MessageBox.Show(Me.GetType.FullName.ToString + "/" + System.Reflection.MethodBase.GetCurrentMethod.ToString + vbCr + ex.Message, Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Maps the data row to its grid row through the parent's index and its own index, sets the
    ''' column name, and runs the close-up handler so the condition's kind, statistics and detail
    ''' rows match the restored column.
    ''' </summary>
    Private Sub RestoreColumnName(ByVal colName As String, ByRef dataRowSon As UltraDataRow)
        Try
            Dim sonRow As UltraGridRow = Me.ultGrid.Rows(dataRowSon.ParentRow.Index).ChildBands(0).Rows(dataRowSon.Index)

            Dim cellItem As UltraGridCell = sonRow.Cells("列名")

            cellItem.Value = colName

            Dim args As CellEventArgs = New CellEventArgs(cellItem)
            Call ultGrid_AfterCellListCloseUp(Nothing, args)

        Catch ex As Exception
            MessageBox.Show(Me.GetType.FullName.ToString + "/" + System.Reflection.MethodBase.GetCurrentMethod.ToString + vbCr + ex.Message, Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' This button is made visible only when Common.debugMessageFlag is set. It shows the generated
    ''' script, and double-clicking the text box hides it again.
    ''' </summary>
    Private Sub btnScriptMaker_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnScriptMaker.Click
        Call ScriptMaker()

        Me.txtScript.Show()

        Call SetWidth()

    End Sub
    Private Sub txtScript_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtScript.MouseDoubleClick
        Call Me.txtScript.Hide()

    End Sub

    ''' <summary>
    ''' Clears the script text, appends each group's statements through GetScriptStatement4Group,
    ''' and then checks the names. Because the script is built first, txtScript can hold text even
    ''' when False is returned. Any failure activates the offending cell and shows a message.
    ''' </summary>
    Private Function ScriptMaker() As Boolean
        Dim i, j As Integer
        Dim mainDataRow, sonDataRow As UltraDataRow
        Dim otherNotName As String
        Dim resultName, notResultName As String
        Dim otherName As String

        Try
            Me.txtScript.Text = ""

            If (ultDataSource.Rows.Count <= 0) Then
                MessageBox.Show("分割結果はありません。", Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If

            For i = 0 To ultDataSource.Rows.Count - 1

                '中間データ項目
                mainDataRow = ultDataSource.Rows(i)

                If Not (GetScriptStatement4Group(mainDataRow)) Then
                    Return False
                End If
            Next

            For i = 0 To ultDataSource.Rows.Count - 1

                '中間データ項目
                mainDataRow = ultDataSource.Rows(i)

                resultName = mainDataRow("結果名").ToString.Trim
                notResultName = mainDataRow("NOT結果名").ToString.Trim

                ' A group's result name may not equal its own non-empty NOT name.
                If ((resultName = notResultName) And (notResultName <> "")) Then
                    Me.ultGrid.Rows(mainDataRow.Index).Cells("結果名").Activate()
                    MessageBox.Show("結果名「" & resultName & "」は重複しています。", Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)

                    ScriptMaker = False
                    Exit Function
                End If

                '---チェック　重複
                For j = i + 1 To ultDataSource.Rows.Count - 1

                    '中間データ項目
                    sonDataRow = ultDataSource.Rows(j)

                    otherName = sonDataRow("結果名").ToString.Trim
                    otherNotName = sonDataRow("NOT結果名").ToString.Trim

                    If ((resultName = otherName) Or ((resultName = otherNotName) And (otherNotName <> ""))) Then

                        Me.ultGrid.Rows(mainDataRow.Index).Cells("結果名").Activate()

                        MessageBox.Show("結果名「" & resultName & "」は重複しています。", Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)


                        ScriptMaker = False
                        Exit Function
                    ElseIf (notResultName = otherName And notResultName <> "") Or ((notResultName = otherNotName) And (otherNotName <> "")) Then

                        Me.ultGrid.Rows(mainDataRow.Index).Cells("NOT結果名").Activate()

                        MessageBox.Show("結果名「" & notResultName & "」は重複しています。", Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)


                        ScriptMaker = False
                        Exit Function

                    End If
                Next
                '---チェック　重複

                If Not Common.IsGoodFileName(resultName) Then
                    Me.ultGrid.Rows(mainDataRow.Index).Cells("結果名").Activate()
                    ' IsGoodFileName is applied to every result name. An empty one gets the
                    ' "please enter" message instead of the "invalid" one.
                    If (resultName.Length > 0) Then
                        MessageBox.Show("結果名「" & resultName & "」は正しくないです。", Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Else
                        MessageBox.Show("結果名を入力してください。", Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                    ScriptMaker = False
                    Exit Function
                End If
                ' A NOT name is optional; its validity is checked only when it is non-empty.
                If (notResultName.Length > 0) Then
                    If Not Common.IsGoodFileName(notResultName) Then

                        Me.ultGrid.Rows(mainDataRow.Index).Cells("NOT結果名").Activate()
                        MessageBox.Show("NOT結果名「" & notResultName & "」は正しくないです。", Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        ScriptMaker = False
                        Exit Function
                    End If
                End If
            Next i

            ScriptMaker = True

        Catch ex As Exception
            MessageBox.Show(Me.GetType.FullName.ToString + "/" + System.Reflection.MethodBase.GetCurrentMethod.ToString + vbCr + ex.Message, Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)

            ScriptMaker = False
        End Try
    End Function

    ''' <summary>
    ''' Needs at least one condition. Every condition must yield statements, and every condition
    ''' after the first needs a join. Pattern definitions come first, then "name = sel ( pattern,
    ''' table );" and, when a NOT name exists, "notname = sel ( not ( pattern ), table );". Spaces
    ''' are removed from both names, and the cleaned names are written back to the row.
    ''' </summary>
    Public Function GetScriptStatement4Group(ByVal dataRowParent As UltraDataRow) As Boolean
        Dim myDataRows As UltraDataRowsCollection
        Dim mainScriptPattern As String
        Dim i As Integer
        Dim sonDataRow As UltraDataRow
        Dim andOr(), condStr() As String, condDefine4Str() As String
        Dim groupScript As String
        Dim tmpStr01 As String

        Try

            'cond
            myDataRows = dataRowParent.GetChildRows(0)

            If (myDataRows.Count < 1) Then
                Me.ultGrid.Rows(dataRowParent.Index).Cells("結果名").Activate()
                MessageBox.Show(CStr("「" + dataRowParent("結果名") + "」には、抽出条件はありません。"), Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                GetScriptStatement4Group = False
                Exit Function
            End If

            ' ReDim to Count gives one more slot than conditions; only slots 0 to Count - 1 are
            ' filled.
            ReDim condStr(myDataRows.Count)
            ReDim andOr(myDataRows.Count)
            ReDim condDefine4Str(myDataRows.Count)

            ' The first condition's join is forced to empty here as well, so an edited or restored
            ' value cannot lead the expression.
            myDataRows(0).Item("条件結合") = ""

            For i = 0 To myDataRows.Count - 1
                sonDataRow = myDataRows(i)

                If GetScriptStatement4Condition(sonDataRow, condDefine4Str(i), condStr(i), andOr(i)) = False Then
                    Me.ultGrid.Rows(sonDataRow.ParentRow.Index).ChildBands(0).Rows(sonDataRow.Index).Cells("対象").Activate()

                    MessageBox.Show(CStr("「" + dataRowParent("結果名") + "」では、抽出条件の設定は正しくありません。"), Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)

                    GetScriptStatement4Group = False
                    Exit Function
                End If

                If (i >= 1) And Trim(andOr(i)) = "" Then
                    Me.ultGrid.Rows(sonDataRow.ParentRow.Index).ChildBands(0).Rows(sonDataRow.Index).Cells("条件結合").Activate()

                    MessageBox.Show(CStr("「" + dataRowParent("結果名") + "」では、抽出条件の設定は正しくありません。"), Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)

                    GetScriptStatement4Group = False
                    Exit Function
                End If

            Next

            groupScript = ""

            For i = 0 To myDataRows.Count - 1
                If condDefine4Str(i) <> "" Then
                    groupScript = groupScript & condDefine4Str(i) & vbCrLf
                End If
            Next

            mainScriptPattern = ""
            ' Conditions are chained in grid order with their own join words and no grouping.
            ' Example: "c" in pat1 followed by "and x > 5" gives "belong( table( "c" ), pat1 ) and
            ' table( "x" ) > 5".
            For i = 0 To myDataRows.Count - 1
                If (Trim(condStr(i)) <> "") Then
                    If (mainScriptPattern = "") Then
                        mainScriptPattern = condStr(i)
                    Else
                        mainScriptPattern = mainScriptPattern & andOr(i) & condStr(i)
                    End If
                End If
            Next

            If (mainScriptPattern <> "") Then

                tmpStr01 = dataRowParent("結果名").ToString.Trim.Replace(" ", "")

                dataRowParent("結果名") = tmpStr01

                groupScript = groupScript & dataRowParent("結果名").ToString.Trim & " = sel ( " & mainScriptPattern & ", table );" + vbCrLf

                ' Any error while cleaning the NOT name leaves tmpStr01 empty, so the NOT
                ' statement is omitted.
                Try

                    tmpStr01 = dataRowParent("NOT結果名").ToString.Trim.Replace(" ", "")

                    dataRowParent("NOT結果名") = tmpStr01
                Catch ex As Exception

                    tmpStr01 = ""
                End Try

                If (tmpStr01 <> "") Then

                    groupScript = groupScript & dataRowParent("NOT結果名").ToString.Trim & " = sel ( not ( " & mainScriptPattern & " ), table );" & vbCrLf

                End If


            Else
                GetScriptStatement4Group = False
                Exit Function
            End If

            ' Appended, not assigned, so the statements of all groups accumulate in grid order
            ' after ScriptMaker's initial clear.
            Me.txtScript.Text = Me.txtScript.Text & groupScript

            GetScriptStatement4Group = True

        Catch ex As Exception
            MessageBox.Show(Me.GetType.FullName.ToString + "/" + System.Reflection.MethodBase.GetCurrentMethod.ToString + vbCr + ex.Message, Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)


            GetScriptStatement4Group = False

        End Try
    End Function
    Public Function GetScriptStatement4Condition(ByVal dataRowParent As UltraDataRow, ByRef strCondDef As String, ByRef strCond As String, ByRef strAndOr As String) As Boolean
        Dim tmpStr As String
        Dim strTmp() As String, patName As String
        Dim typeStr As String, myValue As String, colName As String

        Dim myEnzan As String

        Dim j As Integer

        Try
            ' The stored join maps to script text: empty stays empty, "または" becomes " or ", and
            ' any other value, "かつ" included, becomes " and ".
            tmpStr = dataRowParent("条件結合").ToString.Trim
            If tmpStr = "" Then
                strAndOr = ""
            ElseIf tmpStr = "または" Then
                strAndOr = " or "
            Else
                strAndOr = " and "
            End If

            '列名の項目,方法、項目,条件用
            colName = dataRowParent("列名").ToString.Trim
            typeStr = dataRowParent("列属性").ToString.Trim
            myValue = dataRowParent("対象").ToString
            myEnzan = dataRowParent("条件演算").ToString.Trim

            ' An empty column or target fails the condition. Non-string kinds also need a target
            ' that IsNumeric accepts, because the target is inserted into the script unquoted.
            If (colName = "" Or myValue = "") Then
                GetScriptStatement4Condition = False
                Exit Function
            End If

            If (Not (typeStr = "文字列")) AndAlso Not IsNumeric(myValue) Then
                GetScriptStatement4Condition = False
                Exit Function
            End If

            If typeStr = "文字列" Then
                '文字属性：
                patName = "pat" & dataRowParent.Index + 1

                ' The pattern name is "pat" plus the condition's index within its group plus 1,
                ' since + binds before &, so index 0 gives "pat1" and numbering restarts in each
                ' group. For strTmp = {"A", "B", ""} the loop stops at Length - 2 and yields pat1
                ' = { "A", "B" };.
                strTmp = Common.SplitTargetList(myValue)


                strCondDef = """" & strTmp(0) & """"
                strCond = ""

                For j = 1 To strTmp.Length - 2
                    strCondDef = strCondDef & ", """ & strTmp(j) & """"
                Next

                strCondDef = patName & " = { " & strCondDef & " };"

                strCond = "belong( table( """ & colName & """ ), " & patName & " )"
            Else
                strCondDef = ""

                ' Numeric conditions need no definition line. The operator and number follow the
                ' column reference, for example " table( "x" ) > 5".
                strCond = " table( """ & colName & """ ) " & myEnzan & " " & myValue
            End If

            GetScriptStatement4Condition = True

        Catch ex As Exception
            MessageBox.Show(Me.GetType.FullName.ToString + "/" + System.Reflection.MethodBase.GetCurrentMethod.ToString + vbCr + ex.Message, Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)


            GetScriptStatement4Condition = False

        End Try
    End Function

    Public Sub GetOutputFiles(ByRef outputPath As String, ByRef outputFiles() As String, ByRef n As Integer)

    End Sub
    Private Sub ultGrid_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ultGrid.MouseDown
        Dim mouseElement As Infragistics.Win.UIElement
        Dim ultCell As UltraGridCell
        Dim ultGridColumn As UltraGridColumn
        Dim shiftState As Int16
        Dim strValue As String

        Try
            ' Hit-tests the press point. A condition-row cell clears the range state and acts at
            ' once (join toggle or statistic copy). A check cell in the detail band sets the range
            ' anchor or target. Any other band clears the range state. With no cell or column
            ' under the pointer, the context menu is removed.
            mouseElement = Me.ultGrid.DisplayLayout.UIElement.ElementFromPoint(New System.Drawing.Point(e.X, e.Y))

            If mouseElement Is Nothing Then
                Me.ultGrid.ContextMenuStrip = Nothing
                Me.ultGrid.Update()
                Exit Sub
            End If

            'セルの取得
            ultCell = CType(mouseElement.GetContext(GetType(Infragistics.Win.UltraWinGrid.UltraGridCell)), Infragistics.Win.UltraWinGrid.UltraGridCell)
            If ultCell Is Nothing = False Then
                If ultCell.Row.Band.Key = "BandCondition" Then
                    currentCell = Nothing
                    lastCell = Nothing

                    If ultCell.Column.Key = "条件結合" Then
                        If (ultCell.Row.Index = 0) Then
                            ultCell.Value = ""
                        ElseIf ultCell.Value.ToString.Trim() = "かつ" Then
                            ultCell.Value = "または"
                        Else
                            ultCell.Value = "かつ"
                        End If
                    ElseIf ultCell.Column.Key = "最小" Or ultCell.Column.Key = "0.25Q" Or ultCell.Column.Key = "中央値" Or ultCell.Column.Key = "平均" Or ultCell.Column.Key = "0.75Q" Or ultCell.Column.Key = "最大" Then
                        strValue = ultCell.Value.ToString().Trim

                        If (strValue <> "") Then
                            ultCell.Row.Cells("対象").Value = strValue
                        End If
                    End If
                ElseIf (ultCell.Row.Band.Key = "BandDetail") Then
                    If (ultCell.Column.Key = "選択") Then
                        If Common.debugMessageFlag Then
                            m_vmsObj.printMsgToVMS("ultGrid_MouseDown: 1")
                        End If

                        ' Integer division by Keys.Shift (65536) gives 1 for Shift alone. Shift
                        ' with Control adds 131072, giving 3, so that press is treated as a plain
                        ' click that only sets the anchor.
                        shiftState = Control.ModifierKeys \ Keys.Shift

                        If shiftState <> 1 Then
                            lastCell = ultCell
                        Else
                            If Common.debugMessageFlag Then
                                m_vmsObj.printMsgToVMS("ultGrid_MouseDown: 2")
                            End If
                            If lastCell Is Nothing Then
                                lastCell = ultCell
                            Else
                                If Common.debugMessageFlag Then
                                    m_vmsObj.printMsgToVMS("ultGrid_MouseDown: 3")
                                End If

                                If (e.Button <> System.Windows.Forms.MouseButtons.Left) Then
                                    lastCell = ultCell
                                Else

                                    If Common.debugMessageFlag Then
                                        m_vmsObj.printMsgToVMS("ultGrid_MouseDown: 4")
                                    End If

                                    ' A range is armed only when the anchor is in the same group
                                    ' and the same condition as the clicked cell. Otherwise the
                                    ' clicked cell becomes the new anchor.
                                    If (lastCell.Row.ParentRow.ParentRow.Index <> ultCell.Row.ParentRow.ParentRow.Index) Then
                                        lastCell = ultCell
                                    Else

                                        If Common.debugMessageFlag Then
                                            m_vmsObj.printMsgToVMS("ultGrid_MouseDown: 5")
                                        End If

                                        If (lastCell.Row.ParentRow.Index <> ultCell.Row.ParentRow.Index) Then
                                            lastCell = ultCell
                                        Else
                                            If Common.debugMessageFlag Then
                                                m_vmsObj.printMsgToVMS("ultGrid_MouseDown: 6")
                                            End If

                                            If Common.debugMessageFlag Then
                                                m_vmsObj.printMsgToVMS("ultGrid_MouseDown: 7")
                                            End If
                                            currentCell = ultCell

                                            If Common.debugMessageFlag Then
                                                m_vmsObj.printMsgToVMS("Mouse down:" & vbCr & "Last cell row No. = " & lastCell.Row.Index.ToString & vbCr & "Current cell row No. = " & currentCell.Row.Index.ToString)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Else
                    lastCell = Nothing
                    currentCell = Nothing
                End If
            Else
                Me.ultGrid.ContextMenuStrip = Nothing
            End If

            '列の取得
            ultGridColumn = CType(mouseElement.GetContext(GetType(Infragistics.Win.UltraWinGrid.UltraGridColumn)), Infragistics.Win.UltraWinGrid.UltraGridColumn)
            If ultGridColumn Is Nothing = True Then
                Me.ultGrid.ContextMenuStrip = Nothing
            End If

            Me.ultGrid.Update()

        Catch ex As Exception

            MessageBox.Show(Me.GetType.FullName.ToString + "/" + System.Reflection.MethodBase.GetCurrentMethod.ToString + vbCr + ex.Message, Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub

    ''' <summary>
    ''' Sets captions, widths, alignment and the descending count sort, and makes the code-filled
    ''' columns read-only: the join is toggled by clicks, the kind and statistics come from the
    ''' close-up handler, and the detail band's value, count and percentage come from the host's
    ''' counts.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim iw As Integer
        Try
            If Common.debugMessageFlag Then
                btnScriptMaker.Visible = True
            End If

            Me.ultGrid.ContextMenuStrip = Nothing

            Me.ultGrid.DisplayLayout.Bands(0).Columns("結果名").Header.Caption = "結果名"
            Me.ultGrid.DisplayLayout.Bands(0).Columns("NOT結果名").Header.Caption = "Notの結果名"

            iw = 200

            Me.ultGrid.DisplayLayout.Bands(0).Columns("結果名").Width = iw
            Me.ultGrid.DisplayLayout.Bands(0).Columns("NOT結果名").Width = iw

            Me.ultGrid.DisplayLayout.Bands(1).Columns("列属性").RowLayoutColumnInfo.PreferredCellSize = New System.Drawing.Size(58, 0)
            Me.ultGrid.DisplayLayout.Bands(1).Columns("条件演算").RowLayoutColumnInfo.PreferredCellSize = New System.Drawing.Size(93, 0)
            Me.ultGrid.DisplayLayout.Bands(1).Columns("対象").RowLayoutColumnInfo.PreferredCellSize = New System.Drawing.Size(120, 0)

            iw = 66

            Me.ultGrid.DisplayLayout.Bands(1).Columns("最小").RowLayoutColumnInfo.PreferredCellSize = New System.Drawing.Size(iw, 0)
            Me.ultGrid.DisplayLayout.Bands(1).Columns("0.25Q").RowLayoutColumnInfo.PreferredCellSize = New System.Drawing.Size(iw, 0)
            Me.ultGrid.DisplayLayout.Bands(1).Columns("中央値").RowLayoutColumnInfo.PreferredCellSize = New System.Drawing.Size(iw, 0)
            Me.ultGrid.DisplayLayout.Bands(1).Columns("平均").RowLayoutColumnInfo.PreferredCellSize = New System.Drawing.Size(iw, 0)
            Me.ultGrid.DisplayLayout.Bands(1).Columns("0.75Q").RowLayoutColumnInfo.PreferredCellSize = New System.Drawing.Size(iw, 0)
            Me.ultGrid.DisplayLayout.Bands(1).Columns("最大").RowLayoutColumnInfo.PreferredCellSize = New System.Drawing.Size(iw, 0)

            Me.ultGrid.DisplayLayout.Bands(1).Columns("条件演算").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Center
            Me.ultGrid.DisplayLayout.Bands(1).Columns("対象").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right

            Me.ultGrid.DisplayLayout.Bands(1).Columns("最小").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right
            Me.ultGrid.DisplayLayout.Bands(1).Columns("0.25Q").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right
            Me.ultGrid.DisplayLayout.Bands(1).Columns("中央値").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right
            Me.ultGrid.DisplayLayout.Bands(1).Columns("平均").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right
            Me.ultGrid.DisplayLayout.Bands(1).Columns("0.75Q").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right
            Me.ultGrid.DisplayLayout.Bands(1).Columns("最大").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right

            '---Sort
            Me.ultGrid.DisplayLayout.Bands(2).Columns("選択").SortIndicator = SortIndicator.None
            Me.ultGrid.DisplayLayout.Bands(2).Columns("内容").SortIndicator = SortIndicator.None
            Me.ultGrid.DisplayLayout.Bands(2).Columns("パーセンテージ").SortIndicator = SortIndicator.None
            Me.ultGrid.DisplayLayout.Bands(2).Columns("件数").SortIndicator = SortIndicator.Descending
            '---

            Me.ultGrid.DisplayLayout.Bands(2).Columns("件数").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right
            Me.ultGrid.DisplayLayout.Bands(2).Columns("パーセンテージ").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right

            Me.ultGrid.DisplayLayout.Bands(1).Columns("条件結合").CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
            Me.ultGrid.DisplayLayout.Bands(1).Columns("列属性").CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
            Me.ultGrid.DisplayLayout.Bands(1).Columns("最小").CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
            Me.ultGrid.DisplayLayout.Bands(1).Columns("0.25Q").CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
            Me.ultGrid.DisplayLayout.Bands(1).Columns("中央値").CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
            Me.ultGrid.DisplayLayout.Bands(1).Columns("平均").CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
            Me.ultGrid.DisplayLayout.Bands(1).Columns("0.75Q").CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
            Me.ultGrid.DisplayLayout.Bands(1).Columns("最大").CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit

            Me.ultGrid.DisplayLayout.Bands(2).Columns("内容").CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
            Me.ultGrid.DisplayLayout.Bands(2).Columns("件数").CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
            Me.ultGrid.DisplayLayout.Bands(2).Columns("パーセンテージ").CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit


        Catch ex As Exception
            MessageBox.Show(Me.GetType.FullName.ToString + "/" + System.Reflection.MethodBase.GetCurrentMethod.ToString + vbCr + ex.Message, Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub

    ''' <summary>
    ''' Narrows the six statistic columns to 40 so the grid stays usable while the script text box
    ''' is shown.
    ''' </summary>
    Private Sub SetWidth()
        Try

            Dim iw As Integer
            iw = 40
            Me.ultGrid.DisplayLayout.Bands(1).Columns("最小").Width = iw
            Me.ultGrid.DisplayLayout.Bands(1).Columns("0.25Q").Width = iw
            Me.ultGrid.DisplayLayout.Bands(1).Columns("中央値").Width = iw
            Me.ultGrid.DisplayLayout.Bands(1).Columns("平均").Width = iw
            Me.ultGrid.DisplayLayout.Bands(1).Columns("0.75Q").Width = iw
            Me.ultGrid.DisplayLayout.Bands(1).Columns("最大").Width = iw

        Catch ex As Exception
            MessageBox.Show(Me.GetType.FullName.ToString + "/" + System.Reflection.MethodBase.GetCurrentMethod.ToString + vbCr + ex.Message, Common.strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub


    ''' <summary>
    ''' The form's window handle is passed so the host can place its help window relative to this
    ''' form.
    ''' </summary>
    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        m_vmsObj.showHelp(Me.Handle)

    End Sub
End Class
