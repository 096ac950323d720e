/*
 * makeInfo passes each setting on the form to the host as a key and value pair through
 * writeInfoMsg, in a fixed order. The order is: columns and date format, then end and start date,
 * then weights, then group counts, split method and split points for R, F and M, and last the
 * result-column suffix. For the column names, the date format and the group counts, the host may
 * hand back a value, which then replaces the control's content.
 */
using Microsoft.VisualBasic;
using System;
using Microsoft.VisualBasic.CompilerServices;
using System.Windows.Forms;

namespace prjRFMApp
{
	public partial class frmRFM : System.Windows.Forms.Form
	{
		private void writeVmsInfo(string key, object value)
		{
			NewLateBinding.LateCall(m_vmsObj, null, "writeInfoMsg", new object[] { key, value }, null, null, null, true);
		}

		/// <summary>
		/// copyBack marks args[1] as by-reference. After the call, value takes whatever args[1]
		/// then holds, and the method returns copyBack[1] as the binder leaves it; callers use that
		/// flag to decide whether to overwrite the control.
		/// </summary>
		private bool writeVmsInfoByRef(string key, ref object value)
		{
			object[] args = new object[] { key, value };
			bool[] copyBack = new bool[] { false, true };
			NewLateBinding.LateCall(m_vmsObj, null, "writeInfoMsg", args, null, null, copyBack, true);
			value = args[1];
			return copyBack[1];
		}

		public bool makeInfo()
		{

			ComboBox cboTarget;
			object arg;

//RFMの設定情報を作る

//'--
cboTarget = ComboBox2;
arg = cboTarget.Text;
if (writeVmsInfoByRef("顧客ID", ref arg))
{
	cboTarget.Text = Conversions.ToString(arg);
}

//'--
cboTarget = ComboBox7;
arg = cboTarget.Text;
if (writeVmsInfoByRef("購買額", ref arg))
{
	cboTarget.Text = Conversions.ToString(arg);
}

//'--
cboTarget = ComboBox6;
arg = cboTarget.Text;
if (writeVmsInfoByRef("購買日", ref arg))
{
	cboTarget.Text = Conversions.ToString(arg);
}
arg = this.dateFormat;
if (writeVmsInfoByRef("購買日.Format", ref arg))
{
	this.dateFormat = Conversions.ToString(arg);
}

//'--
if ((RadioButton12.Checked))
{
	writeVmsInfo("終了日", "指定しない");
}
else if ((RadioButton8.Checked))
{
	writeVmsInfo("終了日", "固定," + Conversions.ToString(DateTimePicker3.Value));

}
//'--

//'--
if ((RadioButton11.Checked))
{
	writeVmsInfo("開始日", "指定しない");
}
else if ((RadioButton9.Checked))
{
	writeVmsInfo("開始日", "固定," + Conversions.ToString(DateTimePicker1.Value));

}
else if ((RadioButton10.Checked))
{
	// A relative start is written as three comma-separated parts, for example 終了日より,3,月前.
	writeVmsInfo("開始日", "終了日より," + Conversions.ToString(NumericUpDown8.Value) + "," + ComboBox5.Text);
}
//'--

writeVmsInfo("スコア計算用重み", Conversions.ToString(NumericUpDown1.Value) + "," + Conversions.ToString(NumericUpDown2.Value) + "," + Conversions.ToString(NumericUpDown3.Value));

//'--
NumericUpDown nmcTarget;
nmcTarget = NumericUpDown4;

// Writing a returned value back to the spinner raises ValueChanged when it differs, which rebuilds
// the R grid if fixed split points is selected. A value outside the spinner's Minimum and Maximum
// throws.
arg = nmcTarget.Value;
if (writeVmsInfoByRef("R.グループ数", ref arg))
{
	nmcTarget.Value = Conversions.ToDecimal(arg);
}

//'--
nmcTarget = NumericUpDown5;

arg = nmcTarget.Value;
if (writeVmsInfoByRef("R.取得件数", ref arg))
{
	nmcTarget.Value = Conversions.ToDecimal(arg);
}

//'--
string strPts = "";
if ((RadioButton13.Checked))
{
	writeVmsInfo("R.分割方法", "等間隔分割");
}
else if ((RadioButton2.Checked))
{
	writeVmsInfo("R.分割方法", "等数分割");
}
else if ((RadioButton1.Checked))
{
	writeVmsInfo("R.分割方法", "固定分割点");

strPts = "";
	// The split points are each row's lower edge followed by the last row's upper edge: rows
	// starting at 0, 10 and 20, with a last upper edge of 35, give 0,10,20,35.
	for (var I = 0; I <= DataGridView1.Rows.Count - 1; I++)
	{
		if (strPts == "")
		{
			strPts = Conversions.ToString((DataGridView1.Rows[I].Cells[1].Value));
		}
		else
		{
			strPts = strPts + "," + DataGridView1.Rows[I].Cells[1].Value;
		}
	}
	strPts = strPts + "," + DataGridView1.Rows[DataGridView1.Rows.Count - 1].Cells[2].Value;
	writeVmsInfo("R.分割点", strPts);
}

//'--
nmcTarget = NumericUpDown6;

arg = nmcTarget.Value;
if (writeVmsInfoByRef("F.グループ数", ref arg))
{
	nmcTarget.Value = Conversions.ToDecimal(arg);
}

//'--
if ((RadioButton3.Checked))
{
	writeVmsInfo("F.分割方法", "等間隔分割");
}
else if ((RadioButton7.Checked))
{
	writeVmsInfo("F.分割方法", "等数分割");
}
else if ((RadioButton4.Checked))
{
	writeVmsInfo("F.分割方法", "固定分割点");

	strPts = "";
	for (var I = 0; I <= DataGridView2.Rows.Count - 1; I++)
	{
		if (strPts == "")
		{
			strPts = Conversions.ToString((DataGridView2.Rows[I].Cells[1].Value));
		}
		else
		{
			strPts = strPts + "," + DataGridView2.Rows[I].Cells[1].Value;
		}
	}
	strPts = strPts + "," + DataGridView2.Rows[DataGridView2.Rows.Count - 1].Cells[2].Value;
	writeVmsInfo("F.分割点", strPts);
}
//'--
nmcTarget = NumericUpDown7;

arg = nmcTarget.Value;
if (writeVmsInfoByRef("M.グループ数", ref arg))
{
	nmcTarget.Value = Conversions.ToDecimal(arg);
}

//'--
if ((RadioButton5.Checked))
{
	writeVmsInfo("M.分割方法", "等間隔分割");
}
else if ((RadioButton14.Checked))
{
	writeVmsInfo("M.分割方法", "等数分割");
}
else if ((RadioButton6.Checked))
{
	writeVmsInfo("M.分割方法", "固定分割点");

	strPts = "";
	for (var I = 0; I <= DataGridView3.Rows.Count - 1; I++)
	{
		if (strPts == "")
		{
			strPts = Conversions.ToString((DataGridView3.Rows[I].Cells[1].Value));
		}
		else
		{
			strPts = strPts + "," + DataGridView3.Rows[I].Cells[1].Value;
		}
	}
	strPts = strPts + "," + DataGridView3.Rows[DataGridView3.Rows.Count - 1].Cells[2].Value;
	writeVmsInfo("M.分割点", strPts);
}
//'--
writeVmsInfo("結果列名の拡張子", (TextBox1.Text).Trim());

//'--
			return true;
		}
	}
}
