' Base panel for one parameter's input area. Subclasses override getParameter, resizePanel,
' checkTextStyle and getFormat, whose versions here return an empty string, do nothing or report
' success. It also measures label text so subclasses can size a label to the widest of several
' pipe-separated captions.
Imports System.Windows.Forms
Imports System.Drawing

Friend Class TabPageItem
Inherits Panel
Friend ErrorMessage As String
Dim MouseFlag As Boolean

''' <summary>
''' Pixel offsets that subclasses use to place controls inside the panel.
''' </summary>
Public Enum panelMargin
    top = 5
    bottom = 5
    left = 5
    right = 0
    labelWidth = 20
End Enum

'========================================================================================
'　機能    : コンストラクタ							
'　返り値  : なし							
'　機能説明: 各プロパティの初期化を行う。								
'　備考    : なし							
'========================================================================================	
Public Sub New()
    MyBase.New()
    MyBase.BorderStyle = BorderStyle.None
End Sub

'========================================================================================
'　機能    : getparameter							
'　返り値  : なし							
'　機能説明: 							
'========================================================================================	
Public Overridable Function getParameter() As String
    Return ""
End Function

'========================================================================================
'　機能    : パネルのサイズ変更							
'　機能説明:   							
'========================================================================================	
Public Overridable Sub resizePanel(ByVal parentCtrSize As Size)
End Sub


Friend Overridable Function checkTextStyle() As Boolean
    Return True
End Function

Public Overridable Function getFormat() As String
    Return ""
End Function

Public Function GetLabelWidth(ByVal strLabelArray As String) As Integer
    Dim intLabelWidth As Integer
    Dim labelFont As Font
    Dim g As Graphics

    ' A temporary label supplies a Graphics and a bold 9-point font for measuring; all three are
    ' disposed after use.
    Dim temp As New Label
    temp.Width = 0
    temp.Font = New Font("MS UI Gothic", 9, FontStyle.Bold, GraphicsUnit.Point, CType(128, Byte))
    labelFont = temp.Font
    g = temp.CreateGraphics
    intLabelWidth = GetLabelWidth(strLabelArray, labelFont, g)
    g.Dispose()
    labelFont.Dispose()
    temp.Dispose()

    Return intLabelWidth
End Function

''' <summary>
''' Measures each trimmed pipe-separated text and returns the widest width, rounded to an integer,
''' plus 1 pixel; e.g. captions measuring 30.2 and 40.6 give 41 + 1 = 42.
''' </summary>
Public Function GetLabelWidth(ByVal strLabelArray As String, ByVal stringFont As Font, ByVal g As Graphics) As Integer
    Dim marginPixel As Integer = 1
    Dim intLabelWidth As Integer
    Dim strTemp As String
    Dim sizeTemp As New SizeF
    Dim strLabels As String() = strLabelArray.Split(CType("|", Char))
    Dim intIndex As Integer
    Dim intWidth As Integer = 0
    Dim trimmedLabel As String = ""

    For intIndex = 0 To strLabels.Length - 1
        strTemp = strLabels(intIndex).Trim()
        sizeTemp = g.MeasureString(strTemp, stringFont)
        If intWidth < sizeTemp.Width Then
            intWidth = CType(sizeTemp.Width, Integer)
            trimmedLabel = strTemp
        End If
    Next
    intLabelWidth = intWidth + marginPixel

    Return intLabelWidth
End Function

End Class
