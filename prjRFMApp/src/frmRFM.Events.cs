/*
 * Event handlers for the RFM analysis dialog: radio buttons enable or disable date and count
 * controls and the three R, F and M grids, and selecting a grid option or changing its division
 * count rebuilds that grid through makeGridList. makeGridList reads the division count from the
 * matching NumericUpDown, picks equal-interval or equal-count splitting by the "1" suffix of
 * markStr, asks blocking for the borders and hands them to setDataGrid. When no borders can be
 * made, each caller shows a "no target data" message, switches back to the grid's off option and
 * clears the grid. OK runs the analysis, Cancel sets the shared cancel flag, and grid edits are
 * checked to be numeric.
 */
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.VisualBasic;
using System;
using System.Windows.Forms;

namespace prjRFMApp
{
	public partial class frmRFM : Form
	{
		public frmRFM()
		{
			// "自動検出" (auto-detect) is the date format shown in Dialog1 until the user picks
			// another one with Button7.
			dateFormat = "自動検出";
			// While isLoadingInfo is true, the R, F and M radio handlers enable their controls but
			// skip rebuilding the grid.
			isLoadingInfo = false;
			InitializeComponent();
		}

		public bool makeGridList(string markStr, ref DataGridView dgV)
		{
			// Re-entrancy guard: a call made while a grid is already being built returns success
			// at once and leaves the grid untouched.
			if (isMakingGridList)
			{
				return true;
			}
			isMakingGridList = true;

			long divCount = 0;
			// Plain names ("R") split at equal intervals and "1" names ("R1") split into equal
			// counts; any other markStr leaves divCount at 0.
			if (markStr == "R" | markStr == "R1")
			{
				divCount = System.Convert.ToInt64(NumericUpDown4.Value);
			}
			else if (markStr == "F" | markStr == "F1")
			{
				divCount = System.Convert.ToInt64(NumericUpDown6.Value);
			}
			else if (markStr == "M" | markStr == "M1")
			{
				divCount = System.Convert.ToInt64(NumericUpDown7.Value);
			}

			string method;
			if (markStr == "R1" | markStr == "F1" | markStr == "M1")
			{
				method = "等数";
			}
			else
			{
				method = "等間隔";
			}

			// One more border than divisions, e.g. 4 divisions give 5 border strings; the checked
			// cast throws if the count does not fit in an int.
			string[] borders = new string[checked((int)divCount + 1)];
			if (!blocking(markStr, method, divCount, ref borders))
			{
				// The guard flag is cleared on both return paths, or every later call would return
				// true without building anything.
				isMakingGridList = false;
				return false;
			}
			setDataGrid(ref dgV, divCount, borders);
			isMakingGridList = false;
			return true;
		}

		/// <summary>
		/// RadioButton12 and RadioButton8 decide whether DateTimePicker3 can be edited.
		/// </summary>
		private void RadioButton12_CheckedChanged(object sender, System.EventArgs e)
		{
			if (RadioButton12.Checked)
			{
				DateTimePicker3.Enabled = false;
			}
		}

		private void RadioButton8_CheckedChanged(object sender, System.EventArgs e)
		{
			if (RadioButton8.Checked)
			{
				DateTimePicker3.Enabled = true;
			}
		}

		/// <summary>
		/// RadioButton11, RadioButton9 and RadioButton10 choose which input is active: none,
		/// DateTimePicker1 alone, or NumericUpDown8 together with ComboBox5.
		/// </summary>
		private void RadioButton11_CheckedChanged(object sender, System.EventArgs e)
		{
			if (RadioButton11.Checked)
			{
				DateTimePicker1.Enabled = false;
				NumericUpDown8.Enabled = false;
				ComboBox5.Enabled = false;
			}
		}

		private void RadioButton9_CheckedChanged(object sender, System.EventArgs e)
		{
			if (RadioButton9.Checked)
			{
				DateTimePicker1.Enabled = true;
				NumericUpDown8.Enabled = false;
				ComboBox5.Enabled = false;
			}
		}

		private void RadioButton10_CheckedChanged(object sender, System.EventArgs e)
		{
			if (RadioButton10.Checked)
			{
				DateTimePicker1.Enabled = false;
				NumericUpDown8.Enabled = true;
				ComboBox5.Enabled = true;
			}
		}

		/// <summary>
		/// RadioButton13 and RadioButton2 turn the R grid off: its rows are cleared and its button
		/// and grid are disabled.
		/// </summary>
		private void RadioButton13_CheckedChanged(object sender, System.EventArgs e)
		{
			if (RadioButton13.Checked)
			{
				Button4.Enabled = false;
				DataGridView1.Rows.Clear();
				DataGridView1.Enabled = false;
			}
		}

		private void RadioButton2_CheckedChanged(object sender, System.EventArgs e)
		{
			if (RadioButton2.Checked)
			{
				Button4.Enabled = false;
				DataGridView1.Rows.Clear();
				DataGridView1.Enabled = false;
			}
		}

		private void RadioButton1_CheckedChanged(object sender, System.EventArgs e)
		{
			if (RadioButton1.Checked)
			{
				Button4.Enabled = true;
				DataGridView1.Enabled = true;
				if (!isLoadingInfo)
				{
					// A false result is reported as no target data, and the selection is moved
					// back to RadioButton13.
					bool found = makeGridList("R", ref DataGridView1);
					if (found == false)
					{
						Interaction.MsgBox("対象データが一件もありませんでした", MsgBoxStyle.OkOnly, "RFM分析");
						RadioButton13.Checked = true;
						RadioButton1.Checked = false;
						DataGridView1.Rows.Clear();
					}
				}
			}
		}

		private void RadioButton4_CheckedChanged(object sender, System.EventArgs e)
		{
			if (RadioButton4.Checked)
			{
				Button5.Enabled = true;
				DataGridView2.Enabled = true;
				if (!isLoadingInfo)
				{
					bool found = makeGridList("F", ref DataGridView2);
					if (found == false)
					{
						Interaction.MsgBox("対象データが一件もありませんでした", MsgBoxStyle.OkOnly, "RFM分析");
						RadioButton3.Checked = true;
						RadioButton4.Checked = false;
						DataGridView2.Rows.Clear();
						Button5.Enabled = false;
					}
				}
			}
		}

		private void RadioButton6_CheckedChanged(object sender, System.EventArgs e)
		{
			if (RadioButton6.Checked)
			{
				Button6.Enabled = true;
				DataGridView3.Enabled = true;
				if (!isLoadingInfo)
				{
					bool found = makeGridList("M", ref DataGridView3);
					if (found == false)
					{
						Interaction.MsgBox("対象データが一件もありませんでした", MsgBoxStyle.OkOnly, "RFM分析");
						RadioButton5.Checked = true;
						RadioButton6.Checked = false;
						DataGridView3.Rows.Clear();
						Button6.Enabled = false;
					}
				}
			}
		}

		/// <summary>
		/// Button4 rebuilds the R grid with equal-count borders ("R1"). Changing NumericUpDown4
		/// goes back to equal intervals.
		/// </summary>
		private void Button4_Click(object sender, System.EventArgs e)
		{
			if (RadioButton1.Checked)
			{
				DataGridView1.Enabled = true;
				bool found = makeGridList("R1", ref DataGridView1);
				if (found == false)
				{
					Interaction.MsgBox("対象データが一件もありませんでした", MsgBoxStyle.OkOnly, "RFM分析");
					RadioButton13.Checked = true;
					RadioButton1.Checked = false;
					DataGridView1.Rows.Clear();
					Button4.Enabled = false;
				}
			}
		}

		private void Button5_Click(object sender, System.EventArgs e)
		{
			if (RadioButton4.Checked)
			{
				DataGridView2.Enabled = true;
				bool found = makeGridList("F1", ref DataGridView2);
				if (found == false)
				{
					Interaction.MsgBox("対象データが一件もありませんでした", MsgBoxStyle.OkOnly, "RFM分析");
					RadioButton3.Checked = true;
					RadioButton4.Checked = false;
					DataGridView2.Rows.Clear();
					Button5.Enabled = false;
				}
			}
		}

		private void Button6_Click(object sender, System.EventArgs e)
		{
			if (RadioButton6.Checked)
			{
				DataGridView3.Enabled = true;
				bool found = makeGridList("M1", ref DataGridView3);
				if (found == false)
				{
					Interaction.MsgBox("対象データが一件もありませんでした", MsgBoxStyle.OkOnly, "RFM分析");
					RadioButton5.Checked = true;
					RadioButton6.Checked = false;
					DataGridView3.Rows.Clear();
					Button6.Enabled = false;
				}
			}
		}

		/// <summary>
		/// RadioButton3 and RadioButton7 turn the F grid off, as RadioButton5 and RadioButton14 do
		/// for the M grid.
		/// </summary>
		private void RadioButton3_CheckedChanged(object sender, System.EventArgs e)
		{
			if (RadioButton3.Checked)
			{
				Button5.Enabled = false;
				DataGridView2.Enabled = false;
				DataGridView2.Rows.Clear();
			}
		}

		private void RadioButton7_CheckedChanged(object sender, System.EventArgs e)
		{
			if (RadioButton7.Checked)
			{
				Button5.Enabled = false;
				DataGridView2.Enabled = false;
				DataGridView2.Rows.Clear();
			}
		}

		private void RadioButton5_CheckedChanged(object sender, System.EventArgs e)
		{
			if (RadioButton5.Checked)
			{
				Button6.Enabled = false;
				DataGridView3.Enabled = false;
				DataGridView3.Rows.Clear();
			}
		}

		private void RadioButton14_CheckedChanged(object sender, System.EventArgs e)
		{
			if (RadioButton14.Checked)
			{
				Button6.Enabled = false;
				DataGridView3.Enabled = false;
				DataGridView3.Rows.Clear();
			}
		}

		private void Button2_Click(object sender, System.EventArgs e)
		{
			// Shared static flag that tells the caller of the form that it was closed by
			// cancelling rather than by running.
			modCommon.m_paramFormCancelIsPushed = true;
			Close();
		}

		private void Button7_Click(object sender, System.EventArgs e)
		{
			// Dialog1 opens pre-filled with the current format, and its formatStr is read after
			// the modal dialog returns.
			Dialog1 f = new Dialog1();
			f.ComboBox1.Text = dateFormat;
			f.TopMost = true;
			f.ShowDialog();

			// A blank or whitespace-only result keeps the previous format. The untrimmed text is
			// stored and only the label shows it trimmed.
			if (Operators.CompareString(Strings.Trim(f.formatStr), "", false) != 0)
			{
				dateFormat = f.formatStr;
				Label11.Text = "（日付形式＝" + Strings.Trim(dateFormat) + "）";
			}
			f.Dispose();
		}

		private void Button1_Click(object sender, System.EventArgs e)
		{
			// If run reports failure the form stays open so the user can correct the settings.
			if (run() == false)
			{
				return;
			}
			Close();
		}

		private void DataGridView1_CellValidating(object sender, System.Windows.Forms.DataGridViewCellValidatingEventArgs e)
		{
			// Only column 1 is validated. A non-numeric entry sets the row error, sends a message
			// through the late-bound m_vmsObj, and cancels so the cell keeps focus.
			if (e.ColumnIndex == 1)
			{
				if (Versioned.IsNumeric(e.FormattedValue) == false)
				{
					DataGridView1.Rows[e.RowIndex].ErrorText = "数値を入力して下さい.";
					Interaction.CallByName(m_vmsObj, "printMsgToVMS", CallType.Method, Operators.ConcatenateObject(Interaction.CallByName(m_vmsObj, "myCaptionName", CallType.Get), ": セルに数値を入力して下さい"));
					e.Cancel = true;
				}
				else if (e.RowIndex > 0)
				{
					// A valid entry is copied into column 2 of the previous row, so adjacent rows
					// stay linked; e.g. typing 30 in row 2 sets row 1 column 2 to 30. Row 0 has no
					// predecessor.
					DataGridView1.Rows[e.RowIndex - 1].Cells[2].Value = e.FormattedValue;
				}
			}
		}

		private void DataGridView1_CellEndEdit(object sender, System.Windows.Forms.DataGridViewCellEventArgs e)
		{
			// Clears the row error text set during validation once editing ends.
			DataGridView1.Rows[e.RowIndex].ErrorText = string.Empty;
		}

		private void DataGridView2_CellValidating(object sender, System.Windows.Forms.DataGridViewCellValidatingEventArgs e)
		{
			if (e.ColumnIndex == 1)
			{
				if (Versioned.IsNumeric(e.FormattedValue) == false)
				{
					DataGridView2.Rows[e.RowIndex].ErrorText = "数値を入力して下さい.";
					Interaction.CallByName(m_vmsObj, "printMsgToVMS", CallType.Method, Operators.ConcatenateObject(Interaction.CallByName(m_vmsObj, "myCaptionName", CallType.Get), ": セルに数値を入力して下さい"));
					e.Cancel = true;
				}
				else if (e.RowIndex > 0)
				{
					DataGridView2.Rows[e.RowIndex - 1].Cells[2].Value = e.FormattedValue;
				}
			}
		}

		private void DataGridView2_CellEndEdit(object sender, System.Windows.Forms.DataGridViewCellEventArgs e)
		{
			DataGridView2.Rows[e.RowIndex].ErrorText = string.Empty;
		}

		private void DataGridView3_CellValidating(object sender, System.Windows.Forms.DataGridViewCellValidatingEventArgs e)
		{
			if (e.ColumnIndex == 1)
			{
				if (Versioned.IsNumeric(e.FormattedValue) == false)
				{
					DataGridView3.Rows[e.RowIndex].ErrorText = "数値を入力して下さい.";
					Interaction.CallByName(m_vmsObj, "printMsgToVMS", CallType.Method, Operators.ConcatenateObject(Interaction.CallByName(m_vmsObj, "myCaptionName", CallType.Get), ": セルに数値を入力して下さい"));
					e.Cancel = true;
				}
				else if (e.RowIndex > 0)
				{
					DataGridView3.Rows[e.RowIndex - 1].Cells[2].Value = e.FormattedValue;
				}
			}
		}

		private void DataGridView3_CellEndEdit(object sender, System.Windows.Forms.DataGridViewCellEventArgs e)
		{
			DataGridView3.Rows[e.RowIndex].ErrorText = string.Empty;
		}

		private void NumericUpDown4_ValueChanged(object sender, System.EventArgs e)
		{
			if (RadioButton1.Checked)
			{
				Button4.Enabled = true;
				DataGridView1.Enabled = true;

				// A new division count rebuilds the R grid with equal intervals, but only while
				// RadioButton1 is selected.
				bool found = makeGridList("R", ref DataGridView1);
				if (found == false)
				{
					Interaction.MsgBox("対象データが一件もありませんでした", MsgBoxStyle.OkOnly, "RFM分析");
					RadioButton13.Checked = true;
					RadioButton1.Checked = false;
					DataGridView1.Rows.Clear();
					Button4.Enabled = false;
				}
			}
		}

		private void NumericUpDown6_ValueChanged(object sender, System.EventArgs e)
		{
			if (RadioButton4.Checked)
			{
				Button5.Enabled = true;
				DataGridView2.Enabled = true;

				bool found = makeGridList("F", ref DataGridView2);
				if (found == false)
				{
					Interaction.MsgBox("対象データが一件もありませんでした", MsgBoxStyle.OkOnly, "RFM分析");
					RadioButton3.Checked = true;
					RadioButton4.Checked = false;
					DataGridView2.Rows.Clear();
					Button5.Enabled = false;
				}
			}
		}

		private void NumericUpDown7_ValueChanged(object sender, System.EventArgs e)
		{
			if (RadioButton6.Checked)
			{
				Button6.Enabled = true;
				DataGridView3.Enabled = true;

				bool found = makeGridList("M", ref DataGridView3);
				if (found == false)
				{
					Interaction.MsgBox("対象データが一件もありませんでした", MsgBoxStyle.OkOnly, "RFM分析");
					RadioButton5.Checked = true;
					RadioButton6.Checked = false;
					DataGridView3.Rows.Clear();
					Button6.Enabled = false;
				}
			}
		}

		private void DateTimePicker1_ValueChanged(object sender, System.EventArgs e)
		{
		}

		private void Button3_Click(object sender, System.EventArgs e)
		{
			// The form's window handle is passed to the late-bound showHelp method.
			Interaction.CallByName(m_vmsObj, "showHelp", CallType.Method, Handle);
		}
	}
}
