' Stand-in for the S-PLUS statistics application, which is not rebuilt here. CreateObject
' ("S-PLUS.Application") finds it by its ProgId. It evaluates nothing: it keeps every command it is
' sent, and for a command "name <- expression" it keeps the expression under that name, which
' GetObject hands back.
Imports System.Collections.Generic
Imports System.Runtime.InteropServices

<ProgId("S-PLUS.Application")>
Public Class SPlusApplication
    Public Shared ReadOnly Received As New List(Of String)
    Private ReadOnly objects As New Dictionary(Of String, String)

    Public Sub executeString(ByVal command As String)
        Received.Add(command)
        Dim parts() As String = command.Split(New String() {"<-"}, 2, StringSplitOptions.None)
        If parts.Length = 2 Then objects(parts(0).Trim()) = parts(1).Trim().TrimEnd(";"c)
    End Sub

    Public Function GetObject(ByVal className As String, ByVal name As String) As Object
        Dim value As String = Nothing
        objects.TryGetValue(name, value)
        Return value
    End Function
End Class
