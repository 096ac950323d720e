' Shows the parameter dialog for the parameter file given on the command line and prints its
' return code (0 OK, 1 error, 2 cancel). The answers are kept in the file's ".ans" twin.
Module Program
    Function Main(ByVal args() As String) As Integer
        Using gui As New GUIInput.ScriptGUI
            Dim code As Short = gui.showScriptDialog(args(0))
            System.Console.WriteLine(code)
            Return code
        End Using
    End Function
End Module
