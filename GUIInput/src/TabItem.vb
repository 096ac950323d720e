' Holds one tab page of stacked input group boxes and acts on them as a set. AddPanel registers
' each group, initPage lays them out once all are added, FormatErrorCheck validates them all, and
' getParameter gathers their values into CRLF-separated lines. myPanels keeps insertion order,
' which sets the vertical stacking, the tab order and the order of output lines. AutoScroll lets
' the page scroll when the stacked groups outgrow it.
Imports Infragistics.Win.UltraWinTabControl
Imports System.Windows.Forms
Friend Class TabItem
    Inherits UltraTabPageControl

    Dim tolerance As Size       '親クラスの表示範囲とのいい塩梅

    Friend myPanels As ArrayList
    Friend FormatErrorMsg As String
    ''' <summary>
    ''' Stays True until a FormatErrorCheck finds a failing group, so an unchecked page reports no
    ''' error.
    ''' </summary>
    Friend FormatCheckState As Boolean
    Friend PageTitle As String

    Public Function getTabTitle() As String
        Return PageTitle
    End Function

    '========================================================================================
    '　機能    : コンストラクタ							
    '　返り値  : なし							
    '　機能説明: 各プロパティの初期化を行う。								
    '　備考    : なし							
    '========================================================================================	
    Public Sub New()
        MyBase.AutoScroll = True
        FormatCheckState = True
        myPanels = New ArrayList
    End Sub

    '========================================================================================
    '　機能    : パネルの追加							
    '　返り値  : なし							
    '　機能説明: 各プロパティの初期化を行う。								
    '　備考    : なし							
    '========================================================================================	
    Public Sub AddPanel(ByVal tp As TabPagePanel)
        ' Each added group overwrites the title, so the page title ends up as the last group's
        ' tabTitle.
        PageTitle = tp.tabTitle
        Me.Controls.Add(tp)
        myPanels.Add(tp)
    End Sub


    '========================================================================================
    '　機能    : unknouwn							
    '　機能説明:   							
    '========================================================================================	
    Public Sub initPage()
        Dim i As Integer
        Dim panel As TabPagePanel
        Dim panelLocationX() As Integer = New Integer(myPanels.Count) {}
        Dim panelLocationY() As Integer = New Integer(myPanels.Count) {}
        Dim panelWidth() As Integer = New Integer(myPanels.Count) {}
        Dim panelHeight() As Integer = New Integer(myPanels.Count) {}

        ' Docking every group to Top while bringing each to the front in turn makes the layout
        ' engine stack them top-down in list order; the positions and sizes this produces are
        ' recorded here.
        For i = 0 To (myPanels.Count) - 1

            panel = CType(myPanels(i), TabPagePanel)
            panel.BringToFront()
            panel.TabIndex = i
            panel.Dock = DockStyle.Top

            panelLocationX(i) = panel.Location.X
            panelLocationY(i) = panel.Location.Y
            panelWidth(i) = panel.Width
            panelHeight(i) = panel.Height
        Next i

        ' Undocks each group and places it absolutely at its recorded spot, pushed down 10 pixels
        ' times its position plus one; e.g. group 0 at Y=0 moves to 10 and group 1 at Y=h0 moves
        ' to h0+20, leaving a 10-pixel gap between them.
        For i = 0 To (myPanels.Count) - 1
            panel = CType(myPanels(i), TabPagePanel)
            panel.Dock = DockStyle.None
            ' Anchoring left and right keeps each group stretching with the page width after
            ' undocking.
            panel.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
            panel.Location = New Point(panelLocationX(i), panelLocationY(i) + ((i + 1) * 10))
            panel.Width = panelWidth(i)
            panel.Height = panelHeight(i)

        Next i
    End Sub

    '========================================================================================
    '　機能    : dispose							
    '　返り値  : なし							
    '　機能説明:   							
    '========================================================================================	
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Disposing a child removes it from Controls, so repeatedly disposing index 0 empties the
        ' collection.
        While Me.Controls.Count > 0
            Me.Controls(0).Dispose()
        End While
        MyBase.Dispose(disposing)
    End Sub

    '========================================================================================
    '　機能    : 							
    '　機能説明:   							
    '========================================================================================	
    Public Sub FormatErrorCheck()
        Dim panel As TabPagePanel
        Dim i As Integer
        FormatCheckState = True
        FormatErrorMsg = ""
        ' Every group is checked with no early exit, so each one refreshes its own colour; only
        ' the first failing group's message is kept.
        For i = 0 To (myPanels.Count) - 1
            panel = CType(myPanels(i), TabPagePanel)
            If panel.FormatErrorCheck = False Then
                FormatCheckState = False
                If FormatErrorMsg = "" Then
                    FormatErrorMsg = panel.tabpanel.ErrorMessage
                End If
            End If
        Next i
    End Sub
    '========================================================================================
    '　機能    : 							
    '　機能説明:   							
    '========================================================================================	
    Public Function getParameter() As String
        Dim i As Integer
        Dim rVal As String = ""
        Dim panel As TabPagePanel
        For i = 0 To (myPanels.Count) - 1
            panel = CType(myPanels(i), TabPagePanel)
            ' One line per group: its element label, a comma, then the inner panel's value string,
            ' e.g. Speed,整数,5,10.
            rVal = rVal & panel.elementLabel.Text & "," & panel.tabpanel.getParameter() & vbCrLf
        Next
        Return rVal
    End Function

    '========================================================================================
    '　機能    : 							
    '　機能説明:   							
    '========================================================================================	
    Public Sub setSize()
        Dim i As Integer
        Dim panel As TabPagePanel
        For i = 0 To (myPanels.Count) - 1
            panel = CType(myPanels(i), TabPagePanel)
            ' Each group resizes its inner panel from its own width rather than from the size
            ' passed here.
            panel.setTabPageSize(Me.Size)
        Next i
    End Sub
End Class

' End
