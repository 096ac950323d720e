using Microsoft.VisualBasic.CompilerServices;

namespace prjRFMApp
{
	// The class the host creates: initSet, loadObject, then show or run, as for the other plug-ins.
	public class clsStart
	{
		private frmRFM theForm;
		private object m_vmsObj;

		public void initSet(object vmsObj)
		{
			m_vmsObj = vmsObj;
			modCommon.m_paramFormCancelIsPushed = false;
			IOInfoSetup();
		}

		public bool loadObject(object vmsObj)
		{
			theForm = new frmRFM();
			return theForm.loadObject(vmsObj);
		}

		public bool show()
		{
			theForm.TopMost = true;
			theForm.ShowDialog();
			return true;
		}

		public bool run() { return theForm.run(); }

		public int getInputInfo(ref string[] inputName)
		{
			inputName = modCommon.m_inputName;
			return modCommon.m_nInput;
		}

		public int getOutputInfo(ref string[] outputName)
		{
			outputName = modCommon.m_outputName;
			return modCommon.m_nOutput;
		}

		public bool paramFormCancelIsPushed() { return modCommon.m_paramFormCancelIsPushed; }

		// One input table "table" and one output table "result", registered with the host.
		private void IOInfoSetup()
		{
			modCommon.m_nInput = 1;
			modCommon.m_inputName = new string[] { "table" };
			modCommon.m_inputChangeable = false;
			modCommon.m_nOutput = 1;
			modCommon.m_outputName = new string[] { "result" };
			modCommon.m_outputChangeable = true;
			NewLateBinding.LateCall(m_vmsObj, null, "setIOInfoS", new object[] { modCommon.m_nInput, modCommon.m_inputName, modCommon.m_inputChangeable, modCommon.m_nOutput, modCommon.m_outputName, modCommon.m_outputChangeable }, null, null, null, true);
		}
	}
}
