' Runs Module1.Main with the console redirected. It checks the two progress lines and that
' SPlusApplication.Received holds exactly the two commands sent, in order.
Imports System.IO
Imports NUnit.Framework

<TestFixture>
Public Class Module1Tests
    <Test>
    Public Sub MainSendsCommandsAndClosesTheApplication()
        Dim out As New StringWriter()
        Dim saved As TextWriter = Console.Out
        Console.SetOut(out)
        Try
            vmsToSplusForVista.Module1.Main()
        Finally
            Console.SetOut(saved)
        End Try
        ' Carriage returns are removed, so the check holds whatever newline the console writes.
        Assert.AreEqual("SPLUS登録中......" & vbLf & "SPLUS 終了処理中......" & vbLf, out.ToString().Replace(vbCr, ""))
        CollectionAssert.AreEqual(New String() {"foo <- data.frame(a=1:5, b=sin(1:5));", "guiRemove(""Report"",name=""Report1"")"}, SPlusApplication.Received)
    End Sub
End Class
