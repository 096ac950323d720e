Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Win.Misc


Module ErrorMessageSender
    Dim ParentWindow As ScriptGUI
    Public Sub ErrorMessageSenderInit(ByRef pa As ScriptGUI)
        ParentWindow = pa
    End Sub

    ''' <summary>
    ''' Rechecks only the active tab; the label shows that page's first panel error, or is cleared
    ''' when every panel passes.
    ''' </summary>
    Public Sub ShowErrorMessage()
        Dim a As TabItem = CType(ParentWindow.TabControl1.ActiveTab.TabPage, TabItem)
        a.FormatErrorCheck()
        If a.FormatCheckState = True Then
            ParentWindow.ErrorLabel.Text = ""
        Else
            ParentWindow.ErrorLabel.Text = a.FormatErrorMsg
        End If
    End Sub
End Module
