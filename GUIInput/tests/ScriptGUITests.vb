' NUnit tests that run showScriptDialog on a temporary Shift-JIS parameter file and act on the
' dialog from timer ticks. They check the return codes 0, 1 and 2, the contents of the ".ans"
' file, the range message, and which tab each item lands on. SetUp gives each test a fresh file,
' and TearDown removes that file and its ".ans" twin.
Imports System.IO
Imports System.Text
Imports NUnit.Framework
Imports GUIInput

' Drives the modal dialog as a user would: a timer acts on the open forms while showScriptDialog waits.
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class ScriptGUITests
    Private Shared ReadOnly sjis As Encoding = Encoding.GetEncoding("Shift-JIS")
    Private paramFile As String

    <SetUp>
    Public Sub SetUp()
        ' The "N" format gives 32 hex digits with no hyphens, so no two runs share a file.
        paramFile = Path.Combine(Path.GetTempPath(), "guiinput_" & Guid.NewGuid().ToString("N") & ".txt")
        ' The first line is a header, followed by two items. Other tests rely on the 整数 item
        ' showing its default "10" and accepting only values in 1:100.
        File.WriteAllText(paramFile, "テスト" & vbCrLf & "回数=基本, 繰り返し回数, 整数, 1:100, 10" & vbCrLf & "名前=基本, 結果の名前, 文字列, result" & vbCrLf, sjis)
    End Sub

    <TearDown>
    Public Sub TearDown()
        ' File.Delete does not throw when the file is absent. This covers tests that never write
        ' ".ans" and the test that deletes the parameter file.
        File.Delete(paramFile)
        File.Delete(paramFile & ".ans")
    End Sub

    ' Runs the dialog, calling stepAction(dialog, n) on the n-th timer tick while a form (the dialog or a message box) is shown.
    Private Function RunDialog(ByVal stepAction As Action(Of ScriptGUI, Integer)) As Short
        ' The Windows Forms timer's ticks are handled by the modal dialog's own message loop. That
        ' lets stepAction run on the UI thread while showScriptDialog has not returned.
        Using gui As New ScriptGUI, timer As New Timer With {.Interval = 200}
            Dim n As Integer = 0
            AddHandler timer.Tick, Sub()
                                       ' Ticks before a form appears do not advance n. So step 0
                                       ' is always the first tick that has a form on screen.
                                       If Application.OpenForms.Count = 0 Then Return
                                       n += 1
                                       stepAction(gui, n - 1)
                                   End Sub
            timer.Start()
            ' Returning from inside Using disposes the timer and the dialog once the dialog has
            ' closed.
            Return gui.showScriptDialog(paramFile)
        End Using
    End Function

    ''' <summary>
    ''' Searches depth-first, so text boxes nested in panels and tab pages are found.
    ''' </summary>
    Private Shared Function TextBoxes(ByVal parent As Control) As List(Of TextBox)
        Dim found As New List(Of TextBox)
        For Each c As Control In parent.Controls
            If TypeOf c Is TextBox Then found.Add(CType(c, TextBox))
            found.AddRange(TextBoxes(c))
        Next
        Return found
    End Function

    <Test>
    Public Sub OkRestoresLastAnswersAndWritesAnswerFile()
        ' The saved answer 42 must replace the default 10. The line for "他", an item that is not
        ' in the parameter file, must survive the rewrite.
        File.WriteAllText(paramFile & ".ans", "回数,整数,42" & vbCrLf & "他,整数,7" & vbCrLf, sjis)
        Dim shown As New List(Of String)
        Dim code = RunDialog(Sub(gui, n)
                                 ' The texts are read before OK, while the restored value is still
                                 ' on screen.
                                 shown.AddRange(TextBoxes(gui).Select(Function(t) t.Text))
                                 gui.OKBt.PerformClick()
                             End Sub)
        Assert.AreEqual(0, code)
        CollectionAssert.Contains(shown, "42")
        ' AreEquivalent ignores line order, so only the set of answer lines is checked.
        CollectionAssert.AreEquivalent({"他,整数,7", "回数,整数,42", "名前,文字列,result"}, File.ReadAllLines(paramFile & ".ans", sjis))
    End Sub

    <Test>
    Public Sub OutOfRangeValueIsRefusedAndClosingReturnsError()
        Dim message As String = Nothing
        Dim code = RunDialog(Sub(gui, n)
                                 Select Case n
                                     Case 0
                                         ' Setting the text raises TextChanged, which rechecks the
                                         ' value against 1:100. The error label is read straight
                                         ' after that.
                                         TextBoxes(gui).First(Function(t) t.Text = "10").Text = "500"
                                         message = gui.ErrorLabel.Text
                                         ' Clicked after this tick returns, since the timer does not tick again inside its own handler.
                                         gui.BeginInvoke(New MethodInvoker(AddressOf gui.OKBt.PerformClick))
                                     Case 1
                                         ' The refusal's message box is the other open form.
                                         Application.OpenForms.Cast(Of Form).First(Function(f) f IsNot gui).Close()
                                     ' Later ticks close the dialog itself. Closing it this way
                                     ' yields 1 and writes no ".ans" file.
                                     Case Else
                                         gui.Close()
                                 End Select
                             End Sub)
        Assert.AreEqual("入力された数値が範囲外です", message)
        Assert.AreEqual(1, code)
        Assert.IsFalse(File.Exists(paramFile & ".ans"))
    End Sub

    <Test>
    Public Sub MissingParameterFileReturnsError()
        File.Delete(paramFile)
        ' The open error's message box is the only form shown.
        Assert.AreEqual(1, RunDialog(Sub(gui, n) Application.OpenForms(0).Close()))
    End Sub

    <Test>
    Public Sub ItemsOfInterleavedTabLinesLandOnTheirOwnTabs()
        ' Tab 甲 appears on lines a and c with 乙 in between. Both a and c must end up on 甲, and
        ' tabs must keep the order in which they first appear.
        File.WriteAllText(paramFile, "テスト" & vbCrLf & "a=甲, A, 文字列, a1" & vbCrLf & "b=乙, B, 文字列, b1" & vbCrLf & "c=甲, C, 文字列, c1" & vbCrLf, sjis)
        Dim tabs As New List(Of String)
        RunDialog(Sub(gui, n)
                      For Each t As Infragistics.Win.UltraWinTabControl.UltraTab In gui.TabControl1.Tabs
                          ' The texts are sorted within each tab, so only their placement is
                          ' checked, not their order.
                          tabs.Add(t.Text & ":" & String.Join("|", TextBoxes(t.TabPage).Select(Function(b) b.Text).OrderBy(Function(s) s)))
                      Next
                      gui.CancelBt.PerformClick()
                  End Sub)
        Assert.AreEqual({"甲:a1|c1", "乙:b1"}, tabs)
    End Sub

    <Test>
    Public Sub CancelReturnsTwo()
        ' Cancel is clicked on the first tick, before anything is changed.
        Assert.AreEqual(2, RunDialog(Sub(gui, n) gui.CancelBt.PerformClick()))
    End Sub
End Class
