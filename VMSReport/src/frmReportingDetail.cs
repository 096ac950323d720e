/*
 * Popup opened by a double-click on a graph, table or input-data cell of frmReportingOption. It
 * lists every entry of the row's base column with a check box, checked when the display column
 * already holds it, and writes the checked entries, "\n"-separated, back into that gridIcon cell
 * as they change. It closes when it loses focus.
 */
using System;
using System.Windows.Forms;

namespace VMSReport
{
	public class frmReportingDetail : System.Windows.Forms.Form
	{
		private frmReportingOption m_parent;
		private int m_row;
		private int m_column;
		private System.Windows.Forms.CheckedListBox lstItem;

		public frmReportingDetail(frmReportingOption parent, int row, int column)
		{
			m_parent = parent;
			m_row = row;
			m_column = column;
			this.lstItem = new System.Windows.Forms.CheckedListBox();
			this.lstItem.CheckOnClick = true;
			this.lstItem.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lstItem.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.lstItem_ItemCheck);
			this.Controls.Add(this.lstItem);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
			this.ShowInTaskbar = false;
			this.Text = Constants.MessageTitle;
			this.Deactivate += new System.EventHandler(this.frmReportingDetail_Deactivate);
		}

		/// <summary>
		/// Fills the list from the base entries (the part before Constants.KeywordPrefix), checking
		/// those found in listItem; returns false when the base offers nothing.
		/// </summary>
		public bool SetListItem(string listItem, string baseItem)
		{
			string[] aList = listItem.Split('\n');
			foreach (string line in baseItem.Split('\n'))
			{
				string[] aPart = line.Split(new string[] { Constants.KeywordPrefix }, StringSplitOptions.RemoveEmptyEntries);
				if (aPart.Length == 0 || aPart[0].Trim() == "")
				{
					continue;
				}
				lstItem.Items.Add(aPart[0].Trim(), Constants.IsIn(aPart[0], aList));
			}
			this.Height = Math.Min(lstItem.Items.Count, 10) * lstItem.ItemHeight + 40;
			return lstItem.Items.Count > 0;
		}

		private void lstItem_ItemCheck(object sender, ItemCheckEventArgs e)
		{
			string strWork = "";
			for (int i = 0; i < lstItem.Items.Count; i++)
			{
				bool isChecked = (i == e.Index) ? e.NewValue == CheckState.Checked : lstItem.GetItemChecked(i);
				if (isChecked)
				{
					strWork = strWork + lstItem.Items[i].ToString() + "\n";
				}
			}
			m_parent.gridIcon[m_column, m_row].Value = strWork.Trim();
			m_parent.gridIcon.AutoResizeRow(m_row);
		}

		private void frmReportingDetail_Deactivate(object sender, EventArgs e)
		{
			this.Close();
		}
	}
}
