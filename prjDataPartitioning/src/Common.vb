''' <summary>
''' Holds the module-wide state and helpers for a data partitioning component: counts, names and
''' rename flags for its input and output tables, marker strings, and the cancel flag. IOInfoSetup
''' fills in default names only for arrays that are still Nothing, so names set beforehand survive,
''' and then hands everything to the host object through setIOInfo. SplitTargetList and
''' IsGoodFileName parse and check user text. On an exception, each Try block shows the method name
''' and message in a box titled strMessageboxTitle and returns False.
''' </summary>
Module Common

	Public debugMessageFlag As Boolean = False '' デバッグメッセージ出力フラグ
	Public strMessageboxTitle As String = "データ分割" '' メッセージボックスのタイトル

	Public returnDelimiter As String = "$$|@+%^-^|$$"

	'' AllStructure表示の拡張
	Public KeywordPrefix As String = "||$%^@+-%^$||"
	''' <summary>
	''' Field initializers run in declaration order, so KeywordPrefix is already set when these
	''' three values are built.
	''' </summary>
	Public KeywordGroup As String = KeywordPrefix & "Group"
	Public KeywordCondition As String = KeywordPrefix & "Condition"
	Public KeywordDetail As String = KeywordPrefix & "Detail"

	Public delimiter As String = "," ''区切り文字

	Public m_paramFormCancelIsPushed As Boolean '' キャンセルボタンの状況

	Public m_nInput As Int32 '' 入力テーブル数
	Public m_nOutput As Int32 '' 出力テーブル数

	Public m_inputName() As String  '' 入力名配列
	Public m_outputName() As String '' 出力名配列

	Public m_inputChangeable As Boolean '' 入力名の変更可否
	Public m_outputChangeable As Boolean '' 出力名の変更可否

	Public IFOInputTableNames As String = "InputTableNames"
	Public IFOOutputTableNames As String = "OutputTableNames"
	Public IFOScriptText As String = "ScriptText"
	Public IFOUltraGrid As String = "UltraGrid"


	Public Function IOInfoSetup(ByRef m_vmsObj As Object) As Boolean
		Try
			Dim m_imageFile As String = "operate_normalize.ico"

			' 以下、VMS向けの標準I/O情報を設定
			'File 入力は１　あらかじめ名前を決定しておく
			If (m_inputName Is Nothing) Then
				m_nInput = 1
				' The upper bound in ReDim is inclusive, so this gives slots 0 and 1, and only
				' slot 0 is filled.
				ReDim m_inputName(m_nInput)
				m_inputName(0) = "table"
				m_inputChangeable = False
			End If

			'File 出力は１  あらかじめ名前を決定しておく
			If (m_outputName Is Nothing) Then
				m_nOutput = 1
				ReDim m_outputName(m_nOutput)
				m_outputName(0) = "result"
				m_outputChangeable = True
			End If

			' Cleared on every setup so that an earlier cancel does not carry over.
			m_paramFormCancelIsPushed = False

			Dim m_sheight As String = "540"

			If debugMessageFlag Then
				m_vmsObj.printMsgToVMS("First output file name: " & m_outputName(0))
			End If

			'' VMS に設定
			m_vmsObj.setIOInfo(m_nInput, m_inputName, m_inputChangeable, _
			    m_nOutput, m_outputName, m_outputChangeable, _
					m_imageFile, m_sheight)

			Return True

		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.ToString() & vbCr & ex.Message, strMessageboxTitle, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
			Return False
		End Try
	End Function

	''' <summary>
	''' Splits a 対象 list at the commas that ultGrid_CellChange writes between values and turns
	''' each "\," inside a value back into a comma: "A\,B,C," gives "A,B", "C" and "".
	''' </summary>
	Public Function SplitTargetList(ByVal list As String) As String()
		Return Array.ConvertAll(System.Text.RegularExpressions.Regex.Split(list, "(?<!\\),"), Function(s) s.Replace("\,", ","))
	End Function

	Public Function IsGoodFileName(ByVal strFileName As String) As Boolean
		'目的	:ファイル名として使える文字列かどうか判定する
		'入力	:strFileName : 対象の文字列
		Dim NGstr As String
		Dim i As Int32
		Dim CHRstr As String
		Dim NUMstr As String

		NGstr = ".+-*/"" ;　,"                       '使用不可文字
		NUMstr = "0123456789"                        '先頭使用不可文字

		Try
			For i = 0 To NGstr.Length - 1             '文字列の数だけ繰り返し
				' Mid is 1-based, hence i + 1, and any single listed character, including the
				' full-width space, rejects the name, so "a.b" fails.
				If InStr(strFileName, Mid(NGstr, i + 1, 1)) > 0 Then  '文字が含まれているかどうか
					Return False
				End If
			Next
			CHRstr = Mid(strFileName, 1, 1)           '1文字目
			' For an empty name Mid gives "", and InStr with an empty search string returns 1, so
			' "" is rejected just like "9abc".
			If InStr(NUMstr, CHRstr) > 0 Then         '1文字目に数字が含まれるか
				'ファイル名として使えない
				Return False
			Else
				'ファイル名として使える
				Return True
			End If

		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.ToString() & vbCr & ex.Message, strMessageboxTitle, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
			Return False
		End Try
	End Function
End Module
