' NUnit tests of the partitioning tool, run against a VMSHost over a temporary directory that
' holds data.csv and partition.ifo. They drive clsStart and frmMain, then check the generated
' script, the output names in ioInfo, conditions saved from and restored into the grid, and the
' messages reported. A timer started in SetUp closes each message box as it appears and keeps its
' text. Tests that expect no errors then assert that messages is empty.
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports Infragistics.Win.UltraWinGrid
Imports NUnit.Framework
Imports prjDataPartitioning

<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class PartitioningTests
    Private dir As String
    Private ReadOnly messages As New List(Of String)
    Private closer As Timer

    <SetUp>
    Public Sub SetUp()
        ' A random name gives each test its own directory, and TearDown deletes it recursively.
        dir = Path.Combine(Path.GetTempPath(), "partition_" & Path.GetRandomFileName())
        Directory.CreateDirectory(dir)
        File.WriteAllText(Path.Combine(dir, "data.csv"), "gender,age,ID" & vbLf & "F,34,1" & vbLf & "M,51,2" & vbLf & "F,62,3" & vbLf)
        ' Message boxes are closed as they open, and their texts kept.
        messages.Clear()
        closer = New Timer With {.Interval = 100}
        AddHandler closer.Tick, Sub()
                                    ' ToList takes a snapshot first, because closing a form
                                    ' changes OpenForms while it is being enumerated. Each box's
                                    ' text is read by reflection from its non-public field
                                    ' "msgbox_text".
                                    For Each box In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType.Name = "MessageBoxForm").ToList()
                                        messages.Add(CStr(box.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                                        box.Close()
                                    Next
                                End Sub
        closer.Start()
    End Sub

    <TearDown>
    Public Sub TearDown()
        closer.Dispose()
        Directory.Delete(dir, True)
    End Sub

    Private Function Host() As VMSHost.VMSHost
        ' Each call builds a new host, so lastScript, scriptRan and ioInfo reflect only the run
        ' made through that host.
        Return New VMSHost.VMSHost("partition", Path.Combine(dir, "data.csv"), Path.Combine(dir, "partition.ifo"))
    End Function

    <Test>
    Public Sub RunThroughStartClassWritesScriptForSavedConditions()
        ' The lines are tab-separated key and value. "結果1" names the two outputs. Cond1 keeps
        ' gender values in F, which becomes pat1 and belong(). Cond2 is joined by "かつ", which
        ' gives "and", with age >= 35. The second output gets the negation of the whole condition.
        File.WriteAllLines(Path.Combine(dir, "partition.ifo"), {"結果1" & vbTab & "women,others", "結果1.Cond1" & vbTab & ",gender,文字列,次のいずれか,F,", "結果1.Cond2" & vbTab & "かつ,age,整数,>=,35"})
        Dim vms = Host()
        Dim start As New clsStart
        start.initSet(vms)
        Assert.IsTrue(start.loadObject(vms))
        Assert.IsTrue(start.run())
        Assert.AreEqual({"pat1 = { ""F"" };",
                         "women = sel ( belong( table( ""gender"" ), pat1 ) and  table( ""age"" ) >= 35, table );",
                         "others = sel ( not ( belong( table( ""gender"" ), pat1 ) and  table( ""age"" ) >= 35 ), table );"},
                        File.ReadAllLines(vms.lastScript, Encoding.GetEncoding("shift-jis")))
        ' The output names come back in order, followed by an empty entry.
        Assert.AreEqual({"women", "others", Nothing}, vms.ioInfo(4))

        ' A condition deleted before OK stays deleted on the next start.
        vms = Host()
        start = New clsStart
        start.initSet(vms)
        start.loadObject(vms)
        ' The timer stops itself, so it acts only once. It deletes the group's second condition
        ' (the age test) and clicks run, which saves the edited conditions.
        Dim user As New Timer With {.Interval = 200}
        AddHandler user.Tick, Sub()
                                  Dim form = Application.OpenForms.OfType(Of frmMain).FirstOrDefault()
                                  If form Is Nothing Then Return
                                  user.Stop()
                                  form.ultDataSource.Rows(0).GetChildRows(0).RemoveAt(1)
                                  form.btnRun.PerformClick()
                              End Sub
        user.Start()
        start.show()
        user.Dispose()
        ' A new form loaded from the same .ifo file must show only the gender condition left.
        Using form As New frmMain
            form.loadObject(Host())
            Assert.AreEqual(1, form.ultGrid.Rows(0).ChildBands(0).Rows.Count)
        End Using
        CollectionAssert.IsEmpty(messages)
    End Sub

    <Test>
    Public Sub ConditionsEnteredInGridAreSavedAndRestored()
        ' A quoted field holds a comma. "F,M" must stay one value through the grid, the .ifo file
        ' and the script.
        File.WriteAllText(Path.Combine(dir, "data.csv"), "gender,age,ID" & vbLf & "F,34,1" & vbLf & """F,M"",51,2" & vbLf)
        Using form As New frmMain
            form.loadObject(Host())
            ' The default group has one condition on the first column, whose values are "F,M" and F.
            Dim group = form.ultGrid.Rows(0)
            group.Cells("結果名").Value = "men"
            Dim condition = group.ChildBands(0).Rows(0)
            Dim both = condition.ChildBands(0).Rows.First(Function(r) CStr(r.Cells("内容").Value) = "F,M").Cells("選択")
            ' Ticked as a click does: CellChange is raised before the value is stored.
            Dim cellChange = CType(GetType(UltraGrid).GetField("CellChange", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form.ultGrid), EventHandler(Of CellEventArgs))
            cellChange(form.ultGrid, New CellEventArgs(both))
            both.Value = True
            ' makeInfo writes partition.ifo, which the second form below reads back.
            Assert.IsTrue(form.makeInfo())
        End Using
        Dim vms = Host()
        Using form As New frmMain
            form.loadObject(vms)
            Dim group = form.ultGrid.Rows(0)
            Assert.AreEqual(1, form.ultGrid.Rows.Count)
            Assert.AreEqual("men", group.Cells("結果名").Value)
            Dim condition = group.ChildBands(0).Rows(0)
            Assert.AreEqual("gender", condition.Cells("列名").Value)
            ' Sorting removes any dependence on row order. Only "F,M" stays ticked.
            Assert.AreEqual({"F,M:True", "F:False"}, condition.ChildBands(0).Rows.Select(Function(r) r.Cells("内容").Value & ":" & r.Cells("選択").Value).OrderBy(Function(s) s).ToArray())
            Assert.IsTrue(form.run())
        End Using
        ' The comma value appears as a single element of pat1.
        Assert.AreEqual("pat1 = { ""F,M"" };", File.ReadAllLines(vms.lastScript, Encoding.GetEncoding("shift-jis"))(0))
        CollectionAssert.IsEmpty(messages)
    End Sub

    <Test>
    Public Sub ConditionWithoutTargetAndMissingDataSheetAreReported()
        Dim vms = Host()
        Using form As New frmMain
            ' Without a saved .ifo file the form starts with the default group "result", whose
            ' condition has no target. run then refuses, reports it once, and no script runs.
            form.loadObject(vms)
            Assert.IsFalse(form.run())
        End Using
        Assert.AreEqual("「result」では、抽出条件の設定は正しくありません。", messages.Single())
        Assert.IsFalse(vms.scriptRan)

        messages.Clear()
        Using form As New frmMain
            ' The host returns False for the sheet size, so loadObject reports that failure first.
            ' Any later messages are ignored.
            form.loadObject(New NoSheetHost)
        End Using
        Assert.AreEqual("loadObject getDataSheetSize error", messages.First())
    End Sub

    ' A host that has no data sheet to give.
    Public Class NoSheetHost
        Public m_ifoFile As String = ""
        Public Function getDataSheetSize(ByVal idx As Integer, ByRef nCol As Integer, ByRef nRow As Integer) As Boolean
            Return False
        End Function
        Public Sub printMsgToVMS(ByVal msg As String)
        End Sub
    End Class
End Class
