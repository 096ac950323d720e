using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace prjRFMApp
{
	public partial class frmRFM : System.Windows.Forms.Form
	{
		// Entry from the host: keeps the host object and restores the settings saved last time.
		public bool loadObject(object vmsObj)
		{
			m_vmsObj = vmsObj;
			loadInfo();
			return true;
		}

		// Saves the settings, writes the RFM script to a host temp file and has the host run it.
		public bool run()
		{
			if (!infoGetAndErrorCheck() || !makeInfo())
			{
				return false;
			}
			string scriptFile = Conversions.ToString(NewLateBinding.LateGet(m_vmsObj, null, "getOneTempFile", new object[0], null, null, null));
			makeScriptFile(scriptFile);
			object ok = NewLateBinding.LateGet(m_vmsObj, null, "runMyScript", new object[] { scriptFile, "RFM分析" }, null, null, null);
			if (Operators.ConditionalCompareObjectEqual(ok, false, false))
			{
				Interaction.CallByName(m_vmsObj, "printMsgToVMS", CallType.Method, Operators.ConcatenateObject(Interaction.CallByName(m_vmsObj, "myCaptionName", CallType.Get), ": 実行に失敗しました"));
				return false;
			}
			return true;
		}
	}
}
