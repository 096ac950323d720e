/*
 * Small modal form that offers date-format patterns and an automatic-detection entry in a combo
 * box; the caller preloads the combo text, shows the form and reads formatStr afterwards.
 */
using System.Windows.Forms;

namespace prjRFMApp
{
	// Picks the date format of the purchase-date column; formatStr is the chosen text after OK, "" after Cancel.
	public class Dialog1 : Form
	{
		internal ComboBox ComboBox1;
		public string formatStr = "";

		public Dialog1()
		{
			Text = "日付形式";
			ClientSize = new System.Drawing.Size(280, 90);
			FormBorderStyle = FormBorderStyle.FixedDialog;
			StartPosition = FormStartPosition.CenterParent;
			ComboBox1 = new ComboBox { Location = new System.Drawing.Point(10, 12), Width = 260 };
			// The combo keeps the default editable style, so typed text that is not in this list
			// also reaches formatStr.
			ComboBox1.Items.AddRange(new object[] { "自動検出", "yyyy/MM/dd", "yyyy-MM-dd", "yyyyMMdd", "yyyy/MM/dd HH:mm:ss" });
			Button ok = new Button { Text = "OK", Location = new System.Drawing.Point(110, 50), DialogResult = DialogResult.OK };
			Button cancel = new Button { Text = "キャンセル", Location = new System.Drawing.Point(190, 50), DialogResult = DialogResult.Cancel };
			ok.Click += (s, e) => formatStr = ComboBox1.Text;
			Controls.AddRange(new Control[] { ComboBox1, ok, cancel });
			AcceptButton = ok;
			CancelButton = cancel;
		}
	}
}
