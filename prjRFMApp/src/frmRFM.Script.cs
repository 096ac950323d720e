/*
 * Builds a text script for an external engine reached through the late-bound m_vmsObj object,
 * writing it line by line with FileSystem.PrintLine to an already open file number. The script
 * reads the input table, filters rows by date, derives per-key rValue, fValue and mValue columns,
 * then bins each into groups and combines the groups into a weighted score. blocking writes the
 * filter and value steps, then the border calculation for one measure, runs the script, and reads
 * the borders back; setDataGrid loads those borders into a grid. makeScriptForAllTogether reads
 * the grids back as manual borders.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.CodeDom.Compiler;
using System.IO;
using System.Windows.Forms;

namespace prjRFMApp
{
	public partial class frmRFM : System.Windows.Forms.Form
	{

		/// <summary>
		/// Defines three script procedures that each write an integer group label into ans under
		/// colName. Any script that calls eB1, eB2 or eB3 must contain these lines first.
		/// </summary>
		public void makeScriptForGroupingFunctions(int fn)
		{
			string tmpOut;
			tmpOut = "eB1=procedure(table,nItem,colName,&ans){";

			FileSystem.PrintLine(fn, tmpOut);
			// Equal-width bins. For example, min 0, max 100 and nItem 4 give rStep 25, lower
			// borders {0,25,50,75}, and an upper border of 100.000001.
			tmpOut = "rStep=(max(table)-min(table))/nItem;";

			FileSystem.PrintLine(fn, tmpOut);
			tmpOut = "tmp=min(table)+rStep*{0:nItem-1};";

			FileSystem.PrintLine(fn, tmpOut);
			// Raising the top border slightly above the maximum keeps the largest value inside the
			// last bin.
			tmpOut = "a=rbind(tmp, max(table)+0.000001);";

			FileSystem.PrintLine(fn, tmpOut);
			tmpOut = "ans(colName)=grouping(table,a,{1:nItem});";

			FileSystem.PrintLine(fn, tmpOut);
			tmpOut = "}";

			FileSystem.PrintLine(fn, tmpOut);
			tmpOut = "eB2=procedure(table,nItem,colName,&ans){";

			FileSystem.PrintLine(fn, tmpOut);
			// Equal-count bins: the lower borders are the quantiles 0, 1/nItem, up to
			// (nItem-1)/nItem of the table.
			tmpOut = "ratioA={ 0:nItem-1 }/nItem;";

			FileSystem.PrintLine(fn, tmpOut);
			tmpOut = "tmp=quantile(table,ratioA);";

			FileSystem.PrintLine(fn, tmpOut);
			tmpOut = "a=rbind(tmp, max(table)+0.000001);";

			FileSystem.PrintLine(fn, tmpOut);
			tmpOut = "ans(colName)=grouping(table,a,{1:nItem});";

			FileSystem.PrintLine(fn, tmpOut);
			tmpOut = "}";

			FileSystem.PrintLine(fn, tmpOut);
			// Takes caller-supplied borders a, which must hold nItem+1 values, and only labels the
			// values.
			tmpOut = "eB3=procedure(table,nItem,a,colName,&ans){";

			FileSystem.PrintLine(fn, tmpOut);
			tmpOut = "ans(colName)=grouping(table,a,{1:nItem});";

			FileSystem.PrintLine(fn, tmpOut);
			tmpOut = "}";

			FileSystem.PrintLine(fn, tmpOut);
		}

		/// <summary>
		/// Needs rfmValue to be defined earlier in the script, which makeScriptForRFMValue writes,
		/// and needs the eB procedures, which it writes itself. If no radio button in a measure's
		/// group is checked, that measure's score line is not written.
		/// </summary>
		public void makeScriptForAllTogether(int fn)
		{
			long nGroup;

			makeScriptForGroupingFunctions(fn);

			string tmpOut;
			tmpOut = "a=rfmValue(\"rValue\");";

			FileSystem.PrintLine(fn, tmpOut);
			nGroup = Convert.ToInt64(NumericUpDown4.Value);
			if (RadioButton13.Checked) {
				tmpOut = "eB1(a," + Conversions.ToString(nGroup) + ",\"rScore\",?rScore);";

				FileSystem.PrintLine(fn, tmpOut);
				// Reverses the recency labels so that the lowest group becomes the highest score.
				// With 4 groups, label 1 becomes 4 and label 4 becomes 1. Any negative label
				// becomes -1.
				tmpOut = "foo=as.integer(max(rScore)-rScore+1);";

				FileSystem.PrintLine(fn, tmpOut);
				tmpOut = "rScore(\"rScore\")=sel(rScore<0,-1,foo);";

				FileSystem.PrintLine(fn, tmpOut);
			} else if (RadioButton2.Checked) {
				tmpOut = "eB2(a," + Conversions.ToString(nGroup) + ",\"rScore\",?rScore);";

				FileSystem.PrintLine(fn, tmpOut);
				tmpOut = "foo=as.integer(max(rScore)-rScore+1);";

				FileSystem.PrintLine(fn, tmpOut);
				tmpOut = "rScore(\"rScore\")=sel(rScore<0,-1,foo);";

				FileSystem.PrintLine(fn, tmpOut);
			} else if (RadioButton1.Checked) {
				// Builds the manual borders from the grid: the Cells[1] value of rows 0 to
				// nGroup-1, plus the last row's Cells[2]. The grid must have at least nGroup rows,
				// and nGroup must be at least 1.
				tmpOut = "";

				for (long k = 0L; k <= nGroup - 1L; k++) {
					if (tmpOut == "") {
						tmpOut = "b={ " + Conversions.ToString(DataGridView1.Rows[(int)k].Cells[1].Value);
					} else {
						tmpOut = tmpOut + "," + Conversions.ToString(DataGridView1.Rows[(int)k].Cells[1].Value);
					}
				}

				// For example, lower borders 1, 5 and 10 with a last upper border of 20 give "b={
				// 1,5,10,20.001 };". The extra 0.001 keeps the upper limit inside the last group.
				tmpOut = tmpOut + "," + Conversions.ToString(Conversions.ToDouble(DataGridView1.Rows[(int)nGroup - 1].Cells[2].Value) + 0.001) + " };";

				FileSystem.PrintLine(fn, tmpOut);
				tmpOut = "eB3(a," + Conversions.ToString(nGroup) + ",b,\"rScore\",?rScore);";

				FileSystem.PrintLine(fn, tmpOut);
				tmpOut = "foo=as.integer(max(rScore)-rScore+1);";

				FileSystem.PrintLine(fn, tmpOut);
				tmpOut = "rScore(\"rScore\")=sel(rScore<0,-1,foo);";

				FileSystem.PrintLine(fn, tmpOut);
			}

			// Frequency and monetary labels are used as they are, without the reversal applied to
			// recency.
			nGroup = Convert.ToInt64(NumericUpDown6.Value);
			tmpOut = "a=rfmValue(\"fValue\");";

			FileSystem.PrintLine(fn, tmpOut);
			if (RadioButton3.Checked) {
				tmpOut = "eB1(a," + Conversions.ToString(nGroup) + ",\"fScore\",?fScore);";

				FileSystem.PrintLine(fn, tmpOut);
			} else if (RadioButton7.Checked) {
				tmpOut = "eB2(a," + Conversions.ToString(nGroup) + ",\"fScore\",?fScore);";

				FileSystem.PrintLine(fn, tmpOut);

			} else if (RadioButton4.Checked) {
				tmpOut = "";

				for (long k = 0L; k <= nGroup - 1L; k++) {
					if (tmpOut == "") {
						tmpOut = "b={ " + Conversions.ToString(DataGridView2.Rows[(int)k].Cells[1].Value);
					} else {
						tmpOut = tmpOut + "," + Conversions.ToString(DataGridView2.Rows[(int)k].Cells[1].Value);
					}
				}

				tmpOut = tmpOut + "," + Conversions.ToString(Conversions.ToDouble(DataGridView2.Rows[(int)nGroup - 1].Cells[2].Value) + 0.001) + " };";

				FileSystem.PrintLine(fn, tmpOut);
				tmpOut = "eB3(a," + Conversions.ToString(nGroup) + ",b,\"fScore\",?fScore);";

				FileSystem.PrintLine(fn, tmpOut);
			}

			nGroup = Convert.ToInt64(NumericUpDown7.Value);
			tmpOut = "a=rfmValue(\"mValue\");";

			FileSystem.PrintLine(fn, tmpOut);
			if (RadioButton5.Checked) {
				tmpOut = "eB1(a," + Conversions.ToString(nGroup) + ",\"mScore\",?mScore);";

				FileSystem.PrintLine(fn, tmpOut);
			} else if (RadioButton14.Checked) {
				tmpOut = "eB2(a," + Conversions.ToString(nGroup) + ",\"mScore\",?mScore);";

				FileSystem.PrintLine(fn, tmpOut);

			} else if (RadioButton6.Checked) {
				tmpOut = "";

				for (long k = 0L; k <= nGroup - 1L; k++) {
					if (tmpOut == "") {
						tmpOut = "b={ " + Conversions.ToString(DataGridView3.Rows[(int)k].Cells[1].Value);
					} else {
						tmpOut = tmpOut + "," + Conversions.ToString(DataGridView3.Rows[(int)k].Cells[1].Value);
					}
				}

				tmpOut = tmpOut + "," + Conversions.ToString(Conversions.ToDouble(DataGridView3.Rows[(int)nGroup - 1].Cells[2].Value) + 0.001) + " };";

				FileSystem.PrintLine(fn, tmpOut);
				tmpOut = "eB3(a," + Conversions.ToString(nGroup) + ",b,\"mScore\",?mScore);";

				FileSystem.PrintLine(fn, tmpOut);
			}

			// The total score is a weighted sum; the three weights are copied from NumericUpDown1
			// to NumericUpDown3 into the script text.
			tmpOut = "score(\"Score\")=rScore*" + Conversions.ToString(NumericUpDown1.Value) + "+fScore*" + Conversions.ToString(NumericUpDown2.Value) + "+mScore*" + Conversions.ToString(NumericUpDown3.Value) + ";";

			FileSystem.PrintLine(fn, tmpOut);
			// Puts the three group columns and the total side by side in one result table.
			tmpOut = "score=cbind(rScore,fScore,mScore,score);";

			FileSystem.PrintLine(fn, tmpOut);
		}

		/// <summary>
		/// Writes the toDate variable that makeScriptForRFMValue needs and, unless both
		/// RadioButton12 and RadioButton11 are checked, narrows the table. The narrowing keeps the
		/// key column (ComboBox2), the value column (ComboBox7) and the date column (ComboBox6),
		/// then drops rows outside the chosen date range.
		/// </summary>
		public void makeScriptForDataFilter(int fn)
		{
			string tmpOut;
			DateTime wrkDate = default(DateTime);

			// When both buttons are checked, only toDate is written, set to today, and the table
			// keeps every column and row read from the input.
			if ((RadioButton12.Checked & RadioButton11.Checked)) {
				tmpOut = "toDate=\"" + Conversions.ToString(DateAndTime.Now.Date) + "\";";

				FileSystem.PrintLine(fn, tmpOut);

			} else {
				tmpOut = "table=table(\"" + ComboBox2.Text + "\",\"" + ComboBox7.Text + "\",\"" + ComboBox6.Text + "\");";

				FileSystem.PrintLine(fn, tmpOut);

				// With an explicit end date, rows are kept only where the day period from the
				// row's date to toDate is zero or more.
				if (RadioButton8.Checked) {
					tmpOut = "toDate=\"" + Conversions.ToString(DateTimePicker3.Value) + "\";";

					FileSystem.PrintLine(fn, tmpOut);
					tmpOut = "fmtSpec={ \"" + dateFormat + "\",\"自動検出\" };";

					FileSystem.PrintLine(fn, tmpOut);
					tmpOut = "tmpA=date_proc_period(table(\"" + ComboBox6.Text + "\"),toDate,fmtSpec,\"日数\");";

					FileSystem.PrintLine(fn, tmpOut);
					tmpOut = "table=sel(tmpA>=0, table);";

					FileSystem.PrintLine(fn, tmpOut);
				} else {
					tmpOut = "toDate=\"" + Conversions.ToString(DateAndTime.Now.Date) + "\";";

					FileSystem.PrintLine(fn, tmpOut);
				}

				// An explicit start date keeps rows where the period from frmDate to the row's
				// date is zero or more.
				if (RadioButton9.Checked) {
					tmpOut = "frmDate=\"" + Conversions.ToString(DateTimePicker1.Value) + "\";";

					FileSystem.PrintLine(fn, tmpOut);
					tmpOut = "fmtSpec={ \"自動検出\",\"" + dateFormat + "\"};";

					FileSystem.PrintLine(fn, tmpOut);
					tmpOut = "tmpA=date_proc_period(frmDate, table(\"" + ComboBox6.Text + "\"),fmtSpec,\"日数\");";

					FileSystem.PrintLine(fn, tmpOut);
					tmpOut = "table=sel(tmpA>=0, table);";

					FileSystem.PrintLine(fn, tmpOut);
				}

				// A relative start date counts back NumericUpDown8 units from a base date. The
				// unit is chosen by matching ComboBox5.Text against three literals.
				if (RadioButton10.Checked) {
					// The base date is the explicit end date when one is set, otherwise today. For
					// example, 3 with the month unit moves the base back three months.
					if (RadioButton8.Checked) {
						wrkDate = DateTimePicker3.Value;
						if (Operators.CompareString(ComboBox5.Text, "年前", false) == 0) {
							wrkDate = wrkDate.AddYears(Convert.ToInt32(decimal.Negate(NumericUpDown8.Value)));
						} else if (Operators.CompareString(ComboBox5.Text, "月前", false) == 0) {
							wrkDate = wrkDate.AddMonths(Convert.ToInt32(decimal.Negate(NumericUpDown8.Value)));
						} else if (Operators.CompareString(ComboBox5.Text, "日前", false) == 0) {
							wrkDate = wrkDate.AddDays(Convert.ToDouble(decimal.Negate(NumericUpDown8.Value)));
						}
					} else {
						// If ComboBox5.Text matches none of the three units, wrkDate keeps its
						// default value here.
						if (Operators.CompareString(ComboBox5.Text, "年前", false) == 0) {
							wrkDate = DateAndTime.Now.Date.AddYears(Convert.ToInt32(decimal.Negate(NumericUpDown8.Value)));
						} else if (Operators.CompareString(ComboBox5.Text, "月前", false) == 0) {
							wrkDate = DateAndTime.Now.Date.AddMonths(Convert.ToInt32(decimal.Negate(NumericUpDown8.Value)));
						} else if (Operators.CompareString(ComboBox5.Text, "日前", false) == 0) {
							wrkDate = DateAndTime.Now.Date.AddDays(Convert.ToDouble(decimal.Negate(NumericUpDown8.Value)));
						}
					}

					tmpOut = "frmDate=\"" + Conversions.ToString(wrkDate.Date) + "\";";

					FileSystem.PrintLine(fn, tmpOut);
					tmpOut = "fmtSpec={ \"自動検出\",\"" + dateFormat + "\"};";

					FileSystem.PrintLine(fn, tmpOut);
					tmpOut = "tmpA=date_proc_period(frmDate, table(\"" + ComboBox6.Text + "\"),fmtSpec,\"日数\");";

					FileSystem.PrintLine(fn, tmpOut);
					tmpOut = "table=sel(tmpA>=0, table);";

					FileSystem.PrintLine(fn, tmpOut);
				}
			}
		}

		/// <summary>
		/// Turns the filtered table into one row per key. rValue holds day counts to toDate for up
		/// to NumericUpDown5 rows per key. fValue and mValue hold the two aggregates of the value
		/// column. Everything is merged into rfmValue on the key column.
		/// </summary>
		public void makeScriptForRFMValue(int fn)
		{
			string tmpOut;
			// cntName names the day-count column so that later steps can refer to it after cbind.
			tmpOut = "cntName=\"xxRFM.R日数\";";

			FileSystem.PrintLine(fn, tmpOut);
			tmpOut = "fmtSpec={ \"" + dateFormat + "\",\"自動検出\" };";

			FileSystem.PrintLine(fn, tmpOut);
			tmpOut = "dayCnt(cntName)=date_proc_period(table(\"" + ComboBox6.Text + "\"),toDate,fmtSpec,\"日数\");";

			FileSystem.PrintLine(fn, tmpOut);
			tmpOut = "a=cbind(table,dayCnt);";

			FileSystem.PrintLine(fn, tmpOut);
			// Sorting by key and then by day count, with the order flags {0,0}, decides which rows
			// numbering ranks first within each key.
			tmpOut = "a=sort(a, \"" + ComboBox2.Text + "\",cntName,{0,0});";

			FileSystem.PrintLine(fn, tmpOut);
			// numbering appends a rank column as the last column. Later lines read it as
			// a(ncol(a)).
			tmpOut = "a=numbering(a,\"" + ComboBox2.Text + "\");";

			FileSystem.PrintLine(fn, tmpOut);
			// Keeps only ranks up to NumericUpDown5, which limits how many rValue columns
			// list2matrix produces.
			tmpOut = "a=sel(a(ncol(a))<=" + Conversions.ToString(NumericUpDown5.Value) + ",a);";

			FileSystem.PrintLine(fn, tmpOut);
			tmpOut = "key1Table=a(\"" + ComboBox2.Text + "\");";

			FileSystem.PrintLine(fn, tmpOut);
			tmpOut = "key2Table=a(ncol(a));";

			FileSystem.PrintLine(fn, tmpOut);
			tmpOut = "cntTable=a(cntName);";

			FileSystem.PrintLine(fn, tmpOut);
			// Pivots into a key-by-rank matrix, filling missing cells with "0".
			tmpOut = "rValue=list2matrix(key1Table,key2Table,cntTable,\"0\");";

			FileSystem.PrintLine(fn, tmpOut);
			// Renames the columns to the key, rValue, then rValue2, rValue3 and so on. For
			// example, four columns give key, rValue, rValue2, rValue3. Only the first rank is
			// named plain rValue, and that is the column the later steps read.
			tmpOut = "if( ncol(rValue) > 2 ){";

			FileSystem.PrintLine(fn, tmpOut);
			tmpOut = "rValue(\"" + ComboBox2.Text + "\",\"rValue\",paste(\"rValue\",{2:ncol(rValue)-1}))=rValue;";

			FileSystem.PrintLine(fn, tmpOut);
			tmpOut = "}else{";

			FileSystem.PrintLine(fn, tmpOut);
			tmpOut = "rValue(\"" + ComboBox2.Text + "\",\"rValue\")=rValue;";

			FileSystem.PrintLine(fn, tmpOut);
			tmpOut = "}";

			FileSystem.PrintLine(fn, tmpOut);
			// fValue and mValue take the two aggregate results in the order the list gives them,
			// both grouped by the key.
			tmpOut = "fmValue(\"" + ComboBox2.Text + "\",\"fValue\",\"mValue\")=aggregate(table,\"" + ComboBox7.Text + "\",{\"合計\",\"件数\"},\"" + ComboBox2.Text + "\");";

			FileSystem.PrintLine(fn, tmpOut);
			tmpOut = "rfmValue=merge(rValue,fmValue,\"00\",\"" + ComboBox2.Text + "\",\"" + ComboBox2.Text + "\");";

			FileSystem.PrintLine(fn, tmpOut);
		}

		/// <summary>
		/// Computes nGroup+1 group borders for one measure by running a generated script, and
		/// stores them in ans as strings formatted "0.000". ans must hold at least nGroup+1
		/// entries. Returns false when the script leaves no output file.
		/// </summary>
		public bool blocking(string markStr, string method, long nGroup, ref string[] ans)
		{
			string inputFile;
			bool retVal;
			string tScript;
			long k;
			string tmpOutRFM = "";

			int fn = FileSystem.FreeFile();
			inputFile = Conversions.ToString(NewLateBinding.LateGet(m_vmsObj, null, "getInputVdtFile", new object[] { 0 }, null, null, null));
			string scriptFile = Conversions.ToString(NewLateBinding.LateGet(m_vmsObj, null, "getOneTempFile", new object[0], null, null, null));
			// The output path is deleted before the run, so its existence afterwards shows that
			// this run wrote it.
			tmpOutRFM = Conversions.ToString(Operators.ConcatenateObject(NewLateBinding.LateGet(m_vmsObj, null, "getOneTempFile", new object[0], null, null, null), ".txt"));
			System.IO.File.Delete(tmpOutRFM);
			FileSystem.FileOpen(fn, scriptFile, OpenMode.Output, OpenAccess.Default, OpenShare.Default, -1);
			tScript = "table=read_binary(\"" + inputFile + "\");";

			FileSystem.PrintLine(fn, tScript);
			makeScriptForDataFilter(fn);
			makeScriptForRFMValue(fn);
			// markStr selects which rfmValue column to bin. A suffix of 1 is treated the same as
			// the plain letter.
			if (Operators.CompareString(markStr, "R", false) == 0 | Operators.CompareString(markStr, "R1", false) == 0) {
				tScript = "a=rfmValue(\"rValue\");";

				FileSystem.PrintLine(fn, tScript);
			} else if (Operators.CompareString(markStr, "F", false) == 0 | Operators.CompareString(markStr, "F1", false) == 0) {
				tScript = "a=rfmValue(\"fValue\");";

				FileSystem.PrintLine(fn, tScript);
			} else if (Operators.CompareString(markStr, "M", false) == 0 | Operators.CompareString(markStr, "M1", false) == 0) {
				tScript = "a=rfmValue(\"mValue\");";

				FileSystem.PrintLine(fn, tScript);
			}

			// If method matches neither literal, no dump_to_file line is written. No output then
			// appears, and the method returns false.
			if (Operators.CompareString(method, "等間隔", false) == 0) {
				tScript = "nItem=" + Conversions.ToString(nGroup) + ";";

				FileSystem.PrintLine(fn, tScript);

				tScript = "rStep=(max(a)-min(a))/nItem;";

				FileSystem.PrintLine(fn, tScript);

				tScript = "tmp=min(a)+rStep*{0:nItem-1};";

				FileSystem.PrintLine(fn, tScript);

				// Unlike the eB procedures, this top border adds 0.001 to the maximum.
				tScript = "a=rbind(tmp, max(a)+0.001);";

				FileSystem.PrintLine(fn, tScript);

				tScript = "dump_to_file(a,\"" + tmpOutRFM + "\");";

				FileSystem.PrintLine(fn, tScript);
			} else if (Operators.CompareString(method, "等数", false) == 0) {
				tScript = "nItem=" + Conversions.ToString(nGroup) + ";";

				FileSystem.PrintLine(fn, tScript);


				tScript = "ratioA={ 0:nItem-1 }/nItem;";

				FileSystem.PrintLine(fn, tScript);

				tScript = "tmp=quantile(a,ratioA);";

				FileSystem.PrintLine(fn, tScript);

				tScript = "a=rbind(tmp, max(a)+0.001);";

				FileSystem.PrintLine(fn, tScript);

				tScript = "dump_to_file(a,\"" + tmpOutRFM + "\");";

				FileSystem.PrintLine(fn, tScript);
			}

			// The file must be closed before runMyScript reads it. The same file number is reused
			// later to read the output.
			FileSystem.FileClose(fn);

			// copyBack lets runMyScript replace the script path, and the replaced path is the one
			// deleted later.
			object[] args = new object[] { scriptFile, "FRM分析.Grouping" };
			bool[] copyBack = new bool[] { true, false };
			NewLateBinding.LateCall(m_vmsObj, null, "runMyScript", args, null, null, copyBack, true);
			if (copyBack[0]) {
				scriptFile = Conversions.ToString(args[0]);
			}

			if (!System.IO.File.Exists(tmpOutRFM)) {
				retVal = false;
			} else {
				FileSystem.FileOpen(fn, tmpOutRFM, OpenMode.Input, OpenAccess.Default, OpenShare.Default, -1);
				// The first line of the dump is read and discarded; the border values start on the
				// second line.
				tmpOutRFM = FileSystem.LineInput(fn);
				// Reads nGroup+1 lines: nGroup lower borders plus the top border.
				for (k = 0; k <= nGroup; k++) {
					ans[(int)k] = Strings.Format(Conversions.ToDouble(FileSystem.LineInput(fn)), "0.000");
				}

				FileSystem.FileClose(fn);
				// The script file is deleted only on success; the output file is not deleted here.
				System.IO.File.Delete(scriptFile);
				retVal = true;
			}

			return retVal;
		}

		/// <summary>
		/// Fills the grid with one row per group: the group number from 1, its lower border
		/// borders[k], and its upper border borders[k+1]. borders needs nGroup+1 entries, matching
		/// what blocking returns. makeScriptForAllTogether reads Cells[1] and the last Cells[2]
		/// back from these rows.
		/// </summary>
		public void setDataGrid(ref System.Windows.Forms.DataGridView dgV, long nGroup, string[] borders)
		{
			long k;
			System.Windows.Forms.DataGridViewRow newRow;

			// Clearing first keeps rows from an earlier, larger nGroup from remaining in the grid.
			dgV.Rows.Clear();
			for (k = 0; k <= nGroup - 1; k++) {
				newRow = new System.Windows.Forms.DataGridViewRow();
				newRow.CreateCells(dgV);
				newRow.Cells[0].Value = k + 1;
				newRow.Cells[1].Value = borders[(int)k];
				newRow.Cells[2].Value = borders[(int)k + 1];
				dgV.Rows.Add(newRow);
			}
		}
	}
}
