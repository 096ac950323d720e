' Wraps a frmMain dialog behind a small call interface that is driven through a host object passed
' in by the caller. The expected order is initSet, which records the host object and fills the
' shared input/output name tables through IOInfoSetup, then loadObject, which creates the form,
' then show and run. The counts, names, cancel flag and debugMessageFlag live outside this class
' and are read or reset here. Each method traps its own exceptions, shows them in a message box
' and then returns the type's default value.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Public Class clsStart

	Dim theForm As frmMain
	Dim m_vmsObj As Object
	
	''' <summary>
	''' Resets the shared state so that no stale names, counts or cancel flag remain from an earlier
	''' use.
	''' </summary>
	Sub New()
		m_paramFormCancelIsPushed = False
		m_nInput = 0
		m_nOutput = 0
		m_inputName = Nothing
		m_outputName = Nothing
		m_inputChangeable = False
		m_outputChangeable = False
		debugMessageFlag = False
	End Sub

    'initSet
    Sub initSet(ByVal vmsObj As Object)
        Try

            m_vmsObj = vmsObj

            debugMessageFlag = False

            ' Debug messages are switched on only when a dev_test.txt file exists in the process's
            ' current directory.
            If System.IO.File.Exists(VB.CurDir() & "\dev_test.txt") = True Then
                debugMessageFlag = True
            End If

            'IOINFOの設定
            IOInfoSetup(m_vmsObj)


        Catch ex As Exception
            MessageBox.Show(Me.GetType.FullName.ToString & "/" & Reflection.MethodBase.GetCurrentMethod.ToString & vbCr & ex.Message, strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Function getOutputInfo(ByRef outputName() As String) As Integer
        Try

            ' ReDim takes an upper bound, so m_nOutput = 3 yields indexes 0 to 3. Slots 0 to 2 are
            ' copied and slot 3 stays Nothing.
            ReDim outputName(m_nOutput)
            For i As Integer = 0 To m_nOutput - 1
                outputName(i) = m_outputName(i)
            Next i
            getOutputInfo = m_nOutput

        Catch ex As Exception
            MessageBox.Show(Me.GetType.FullName.ToString & "/" & Reflection.MethodBase.GetCurrentMethod.ToString & vbCr & ex.Message, strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    Function getInputInfo(ByRef inputName() As String) As Integer
        Try

            ' The same upper-bound sizing applies here: the array gets m_nInput + 1 slots, and
            ' only the first m_nInput are filled.
            ReDim inputName(m_nInput)
            For i As Integer = 0 To m_nInput - 1
                inputName(i) = m_inputName(i)
            Next i

            getInputInfo = m_nInput

        Catch ex As Exception
            MessageBox.Show(Me.GetType.FullName.ToString & "/" & Reflection.MethodBase.GetCurrentMethod.ToString & vbCr & ex.Message, strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

	Function loadObject(ByRef vmsObj As Object) As Boolean
        Try
            ' A new form is created on every call. show and run both act on whichever form was
            ' made last.
            theForm = New frmMain
            loadObject = theForm.loadObject(vmsObj)

        Catch ex As Exception
            MessageBox.Show(Me.GetType.FullName.ToString & "/" & Reflection.MethodBase.GetCurrentMethod.ToString & vbCr & ex.Message, strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

	' show
	Function show() As Boolean
        Try
            ' If loadObject has not been called, theForm is Nothing, so the exception is caught
            ' here and show returns False.
            theForm.TopMost = True
            theForm.ShowDialog()
            show = True
        Catch ex As Exception
            MessageBox.Show(Me.GetType.FullName.ToString & "/" & Reflection.MethodBase.GetCurrentMethod.ToString & vbCr & ex.Message, strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

	Function run() As Boolean
        Try
            run = theForm.run()
        Catch ex As Exception
            MessageBox.Show(Me.GetType.FullName.ToString & "/" & Reflection.MethodBase.GetCurrentMethod.ToString & vbCr & ex.Message, strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

	Function paramFormCancelIsPushed() As Boolean
        Try
            ' Returns the shared cancel flag, which the constructor resets to False.
            paramFormCancelIsPushed = m_paramFormCancelIsPushed
        Catch ex As Exception
            MessageBox.Show(Me.GetType.FullName.ToString & "/" & Reflection.MethodBase.GetCurrentMethod.ToString & vbCr & ex.Message, strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
End Class
