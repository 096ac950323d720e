/*
 * Restores saved RFM analysis settings into the form's controls, commits grid edits, and writes an
 * analysis script file. loadInfo reads each named setting in a fixed order through
 * callReadInfoMsg. That method late-binds to readInfoMsg on m_vmsObj and fills combo boxes, date
 * pickers, radio buttons, numeric up-downs, split-point grids and the suffix text box.
 * makeScriptFile writes the filter, RFM value and score sections through three helpers in that
 * order, then appends the output lines and closes the file. Finally it passes the modCommon input
 * and output settings to setIOInfoS on m_vmsObj and copies back any values returned by reference.
 */
using System;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace prjRFMApp
{
	public partial class frmRFM : System.Windows.Forms.Form
	{
		/// <summary>
		/// Stops at the first read whose result equals false and returns false, leaving the
		/// controls already set as they are; any other result counts as success, and true is
		/// returned only after all settings have been applied.
		/// </summary>
		public bool loadInfo()
		{
			string paramValue;
			string[] valueParts;
			string infoValue;
			object ret_val;

			// 各パラメータの意味や設定方法は、定型外問い合わせメイン（exe）を参照してください。
			infoValue = "";
			paramValue = "";
			// Raised while controls are filled and cleared on every return path, so each early
			// exit must reset it before returning.
			isLoadingInfo = true;
			// Short format is set before any saved date is assigned to either picker.
			DateTimePicker1.Format = DateTimePickerFormat.Short;
			DateTimePicker3.Format = DateTimePickerFormat.Short;

			paramValue = "顧客ID";
			// The same paramValue and infoValue variables are reused for every read, so each read
			// overwrites infoValue.
			ret_val = callReadInfoMsg(ref paramValue, ref infoValue);

			// 顧客ＩＤ
			if (Operators.ConditionalCompareObjectEqual(ret_val, false, false))
			{
				isLoadingInfo = false;
				return false;
			}
			ComboBox2.Text = infoValue;


			paramValue = "購買額";
			ret_val = callReadInfoMsg(ref paramValue, ref infoValue);

			// 購買額
			if (Operators.ConditionalCompareObjectEqual(ret_val, false, false))
			{
				isLoadingInfo = false;
				return false;
			}
			ComboBox7.Text = infoValue;


			paramValue = "購買日";
			ret_val = callReadInfoMsg(ref paramValue, ref infoValue);

			// 購買日
			if (Operators.ConditionalCompareObjectEqual(ret_val, false, false))
			{
				isLoadingInfo = false;
				return false;
			}
			ComboBox6.Text = infoValue;


			paramValue = "購買日.Format";
			ret_val = callReadInfoMsg(ref paramValue, ref infoValue);

			// 購買日フォーマット
			if (Operators.ConditionalCompareObjectEqual(ret_val, false, false))
			{
				isLoadingInfo = false;
				return false;
			}

			dateFormat = infoValue;
			Label11.Text = "（日付形式＝" + Strings.Trim(dateFormat) + "）";
			paramValue = "終了日";
			ret_val = callReadInfoMsg(ref paramValue, ref infoValue);

			// 終了日
			if (Operators.ConditionalCompareObjectEqual(ret_val, false, false))
			{
				isLoadingInfo = false;
				return false;
			}
			// The value is either "指定しない" or a comma-separated list; only a first part of "固定"
			// selects RadioButton8 and parses the second part as a date, and any other first part
			// leaves the end-date radio buttons untouched.
			if (Operators.CompareString(infoValue, "指定しない", false) == 0)
			{
				RadioButton12.Checked = true;
			}
			else
			{
				valueParts = Strings.Split(infoValue, ",", -1, Microsoft.VisualBasic.CompareMethod.Binary);
				if (Operators.CompareString(valueParts[0], "固定", false) == 0)
				{
					RadioButton8.Checked = true;
					DateTimePicker3.Value = Conversions.ToDate(valueParts[1]);
				}
			}

			paramValue = "開始日";
			ret_val = callReadInfoMsg(ref paramValue, ref infoValue);

			// 開始日
			if (Operators.ConditionalCompareObjectEqual(ret_val, false, false))
			{
				isLoadingInfo = false;
				return false;
			}

			if (Operators.CompareString(infoValue, "指定しない", false) == 0)
			{
				RadioButton11.Checked = true;
			}
			else
			{
				// Besides "固定", the start date may be "終了日より,n,unit": n goes to NumericUpDown8 and
				// the third part becomes ComboBox5's text before RadioButton10 is checked.
				valueParts = Strings.Split(infoValue, ",", -1, Microsoft.VisualBasic.CompareMethod.Binary);
				if (Operators.CompareString(valueParts[0], "固定", false) == 0)
				{
					RadioButton9.Checked = true;
					DateTimePicker1.Value = Conversions.ToDate(valueParts[1]);
				}
				else if (Operators.CompareString(valueParts[0], "終了日より", false) == 0)
				{
					NumericUpDown8.Value = Conversions.ToLong(valueParts[1]);
					ComboBox5.Text = valueParts[2];
					RadioButton10.Checked = true;
				}
			}

			paramValue = "スコア計算用重み";

			ret_val = callReadInfoMsg(ref paramValue, ref infoValue);
			if (Operators.ConditionalCompareObjectEqual(ret_val, false, false))
			{
				isLoadingInfo = false;
				return false;
			}

			// スコア計算用重み
			valueParts = Strings.Split(infoValue, ",", -1, Microsoft.VisualBasic.CompareMethod.Binary);
			// The weights are three comma-separated integers, so "1,2,3" sets the three up-downs
			// to 1, 2 and 3; fewer than three parts raise an index exception.
			NumericUpDown1.Value = Conversions.ToLong(valueParts[0]);
			NumericUpDown2.Value = Conversions.ToLong(valueParts[1]);
			NumericUpDown3.Value = Conversions.ToLong(valueParts[2]);

			paramValue = "R.グループ数";
			ret_val = callReadInfoMsg(ref paramValue, ref infoValue);

			// 分割数（Ｒ）
			if (Operators.ConditionalCompareObjectEqual(ret_val, false, false))
			{
				isLoadingInfo = false;
				return false;
			}
			NumericUpDown4.Value = Conversions.ToLong(infoValue);


			paramValue = "R.取得件数";
			ret_val = callReadInfoMsg(ref paramValue, ref infoValue);

			// 出力件数（Ｒ）
			if (Operators.ConditionalCompareObjectEqual(ret_val, false, false))
			{
				isLoadingInfo = false;
				return false;
			}
			NumericUpDown5.Value = Conversions.ToLong(infoValue);


			paramValue = "R.分割方法";
			ret_val = callReadInfoMsg(ref paramValue, ref infoValue);

			// 分割方法１の指定（Ｒ）
			if (Operators.ConditionalCompareObjectEqual(ret_val, false, false))
			{
				isLoadingInfo = false;
				return false;
			}
			// An unrecognised method string checks none of the three R radio buttons, and the
			// split points are read only for "固定分割点".
			if (Operators.CompareString(infoValue, "等間隔分割", false) == 0)
			{
				RadioButton13.Checked = true;
			}
			else if (Operators.CompareString(infoValue, "等数分割", false) == 0)
			{
				RadioButton2.Checked = true;
			}
			else if (Operators.CompareString(infoValue, "固定分割点", false) == 0)
			{
				RadioButton1.Checked = true;

				paramValue = "R.分割点";
				ret_val = callReadInfoMsg(ref paramValue, ref infoValue);

				// 固定分割点
				if (Operators.ConditionalCompareObjectEqual(ret_val, false, false))
				{
					isLoadingInfo = false;
					return false;
				}

				valueParts = Strings.Split(infoValue, ",", -1, Microsoft.VisualBasic.CompareMethod.Binary);
				// The grid uses the R group count already loaded into NumericUpDown4, so the group
				// count must be read before the split points.
				setDataGrid(ref DataGridView1, Convert.ToInt64(NumericUpDown4.Value), valueParts);
			}


			paramValue = "F.グループ数";
			ret_val = callReadInfoMsg(ref paramValue, ref infoValue);

			// 分割数（Ｆ）
			if (Operators.ConditionalCompareObjectEqual(ret_val, false, false))
			{
				isLoadingInfo = false;
				return false;
			}
			NumericUpDown6.Value = Conversions.ToLong(infoValue);


			paramValue = "F.分割方法";
			ret_val = callReadInfoMsg(ref paramValue, ref infoValue);

			// 分割方法１の指定（Ｆ）
			if (Operators.ConditionalCompareObjectEqual(ret_val, false, false))
			{
				isLoadingInfo = false;
				return false;
			}
			if (Operators.CompareString(infoValue, "等間隔分割", false) == 0)
			{
				RadioButton3.Checked = true;
			}
			else if (Operators.CompareString(infoValue, "等数分割", false) == 0)
			{
				RadioButton7.Checked = true;
			}
			else if (Operators.CompareString(infoValue, "固定分割点", false) == 0)
			{
				RadioButton4.Checked = true;

				paramValue = "F.分割点";
				ret_val = callReadInfoMsg(ref paramValue, ref infoValue);

				// 固定分割点
				if (Operators.ConditionalCompareObjectEqual(ret_val, false, false))
				{
					isLoadingInfo = false;
					return false;
				}

				valueParts = Strings.Split(infoValue, ",", -1, Microsoft.VisualBasic.CompareMethod.Binary);
				// Same pattern as R, with the F group count from NumericUpDown6.
				setDataGrid(ref DataGridView2, Convert.ToInt64(NumericUpDown6.Value), valueParts);
			}


			paramValue = "M.グループ数";
			ret_val = callReadInfoMsg(ref paramValue, ref infoValue);

			// 分割数（Ｍ）
			if (Operators.ConditionalCompareObjectEqual(ret_val, false, false))
			{
				isLoadingInfo = false;
				return false;
			}
			NumericUpDown7.Value = Conversions.ToLong(infoValue);


			paramValue = "M.分割方法";
			ret_val = callReadInfoMsg(ref paramValue, ref infoValue);

			// 分割方法１の指定（Ｍ）
			if (Operators.ConditionalCompareObjectEqual(ret_val, false, false))
			{
				isLoadingInfo = false;
				return false;
			}
			if (Operators.CompareString(infoValue, "等間隔分割", false) == 0)
			{
				RadioButton5.Checked = true;
			}
			else if (Operators.CompareString(infoValue, "等数分割", false) == 0)
			{
				RadioButton14.Checked = true;
			}
			else if (Operators.CompareString(infoValue, "固定分割点", false) == 0)
			{
				RadioButton6.Checked = true;

				paramValue = "M.分割点";
				ret_val = callReadInfoMsg(ref paramValue, ref infoValue);

				// 固定分割点
				if (Operators.ConditionalCompareObjectEqual(ret_val, false, false))
				{
					isLoadingInfo = false;
					return false;
				}

				valueParts = Strings.Split(infoValue, ",", -1, Microsoft.VisualBasic.CompareMethod.Binary);
				// Same pattern again, with the M group count from NumericUpDown7.
				setDataGrid(ref DataGridView3, Convert.ToInt64(NumericUpDown7.Value), valueParts);
			}


			paramValue = "結果列名の拡張子";
			ret_val = callReadInfoMsg(ref paramValue, ref infoValue);

			// 結果列名の拡張子
			if (Operators.ConditionalCompareObjectEqual(ret_val, false, false))
			{
				isLoadingInfo = false;
				return false;
			}
			// The suffix shown here decides how makeScriptFile names the result columns.
			TextBox1.Text = infoValue;

			isLoadingInfo = false;
			return true;
		}

		/// <summary>
		/// Wraps the late-bound readInfoMsg call so that its by-reference arguments flow back into
		/// the caller's variables; the call's return value is passed through unchanged.
		/// </summary>
		private object callReadInfoMsg(ref string paramValue, ref string infoValue)
		{
			object[] args = new object[] { paramValue, infoValue };
			bool[] copyBack = new bool[] { true, true };
			// After the call, each copyBack entry tells whether that argument was passed by
			// reference and so holds a value to copy back.
			object ret_val = NewLateBinding.LateGet(m_vmsObj, null, "readInfoMsg", args, null, null, copyBack);
			if (copyBack[0])
			{
				paramValue = Conversions.ToString(args[0]);
			}
			if (copyBack[1])
			{
				infoValue = Conversions.ToString(args[1]);
			}
			return ret_val;
		}

		/// <summary>
		/// The &amp;&amp; short-circuits, so if one grid refuses to commit its edit, the grids
		/// after it are not committed.
		/// </summary>
		public bool infoGetAndErrorCheck()
		{
			// 各パラメータの意味や設定方法は、定型外問い合わせメイン（exe）を参照してください。

			// 編集中のセルを確定する。数値でないセルは CellValidating が拒否し、false を返す
			return DataGridView1.EndEdit() && DataGridView2.EndEdit() && DataGridView3.EndEdit();
		}

		public void makeScriptFile(string scriptFile)
		{
			// この関数は、スクリプトファイルを作る。
			// 各パラメータの意味や設定方法は、定型外問い合わせメイン（exe）を参照してください。

			string lineTxt;
			// FreeFile returns an unused file number; Output mode replaces any existing file of
			// that name.
			int chNum = FileSystem.FreeFile();
			FileSystem.FileOpen(chNum, scriptFile, OpenMode.Output, OpenAccess.Default, OpenShare.Default, -1);


			// データ抽出
			makeScriptForDataFilter(chNum);


			// ＲＦＭ値の計算
			makeScriptForRFMValue(chNum);


			// スコア計算
			makeScriptForAllTogether(chNum);
			// Must follow the three helper sections, since the line refers to rfmValue and score,
			// which are not set anywhere in this method.
			lineTxt = "rfmValue=cbind(rfmValue,score);";
			FileSystem.PrintLine(chNum, lineTxt);


			// 出力
			if (Operators.CompareString(Strings.Trim(TextBox1.Text), "", false) != 0)
			{
				// With a non-blank suffix, the first title is kept and every other title gets "."
				// plus the trimmed suffix, so with suffix "x" a title "R" becomes "R.x".
				lineTxt = "tit=titles(rfmValue);";
				FileSystem.PrintLine(chNum, lineTxt);

				lineTxt = "atit=cell(tit,1,1);";
				FileSystem.PrintLine(chNum, lineTxt);

				lineTxt = "btit=sel(row={2:nrow(tit)},tit);";
				FileSystem.PrintLine(chNum, lineTxt);

				lineTxt = "btit=paste(btit,\"." + Strings.Trim(TextBox1.Text) + "\");";
				FileSystem.PrintLine(chNum, lineTxt);

				lineTxt = "result(atit,btit)=rfmValue;";
				FileSystem.PrintLine(chNum, lineTxt);
			}
			else
			{
				// A blank or whitespace-only suffix leaves the column titles unchanged.
				lineTxt = "result=rfmValue;";
				FileSystem.PrintLine(chNum, lineTxt);
			}

			// The script file is closed before the input and output names are registered.
			FileSystem.FileClose(chNum);


			// 入出力ファイル名を登録
			object[] ioArgs = new object[] { modCommon.m_nInput, modCommon.m_inputName, modCommon.m_inputChangeable, modCommon.m_nOutput, modCommon.m_outputName, modCommon.m_outputChangeable };
			bool[] ioCopyBack = new bool[] { true, true, true, true, true, true };
			// setIOInfoS may update any of the six arguments, and only those flagged in ioCopyBack
			// are written back to the modCommon fields.
			NewLateBinding.LateCall(m_vmsObj, null, "setIOInfoS", ioArgs, null, null, ioCopyBack, true);
			if (ioCopyBack[0])
			{
				modCommon.m_nInput = Conversions.ToInteger(ioArgs[0]);
			}
			if (ioCopyBack[1])
			{
				// The returned name lists are converted back to string arrays before being stored.
				modCommon.m_inputName = (string[])Conversions.ChangeType(ioArgs[1], typeof(string[]));
			}
			if (ioCopyBack[2])
			{
				modCommon.m_inputChangeable = Conversions.ToBoolean(ioArgs[2]);
			}
			if (ioCopyBack[3])
			{
				modCommon.m_nOutput = Conversions.ToInteger(ioArgs[3]);
			}
			if (ioCopyBack[4])
			{
				modCommon.m_outputName = (string[])Conversions.ChangeType(ioArgs[4], typeof(string[]));
			}
			if (ioCopyBack[5])
			{
				modCommon.m_outputChangeable = Conversions.ToBoolean(ioArgs[5]);
			}
		}
	}
}
