' Shows the active tab's format-check result in the parent window's error label;
' ErrorMessageSenderInit must store that window before ShowErrorMessage runs, because both use it.
Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Win.Misc


Module ErrorMessageSender
    Dim ParentWindow As ScriptGUI
    Public Sub ErrorMessageSenderInit(ByRef parent As ScriptGUI)
        ParentWindow = parent
    End Sub

    Public Sub ShowErrorMessage()
        Dim page As TabItem = CType(ParentWindow.TabControl1.ActiveTab.TabPage, TabItem)
        page.FormatErrorCheck()
        If page.FormatCheckState = True Then
            ParentWindow.ErrorLabel.Text = ""
        Else
            ParentWindow.ErrorLabel.Text = page.FormatErrorMsg
        End If
    End Sub
End Module
