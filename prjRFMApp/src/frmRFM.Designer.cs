using System.Windows.Forms;

namespace prjRFMApp
{
	public partial class frmRFM : System.Windows.Forms.Form
	{
		// The host object that loadObject hands in; every host call goes through it late-bound.
		private object m_vmsObj;
		// Date format of the purchase-date column, chosen in Dialog1.
		private string dateFormat;
		// True while loadInfo restores settings, so the radio buttons do not rebuild the grids.
		private bool isLoadingInfo;
		// True while makeGridList runs, so the value changes it causes do not call it again.
		private bool isMakingGridList;

		internal ComboBox ComboBox2, ComboBox5, ComboBox6, ComboBox7;
		internal Label Label11;
		internal TextBox TextBox1;
		internal NumericUpDown NumericUpDown1, NumericUpDown2, NumericUpDown3, NumericUpDown4, NumericUpDown5, NumericUpDown6, NumericUpDown7, NumericUpDown8;
		internal RadioButton RadioButton1, RadioButton2, RadioButton3, RadioButton4, RadioButton5, RadioButton6, RadioButton7, RadioButton8, RadioButton9, RadioButton10, RadioButton11, RadioButton12, RadioButton13, RadioButton14;
		internal DateTimePicker DateTimePicker1, DateTimePicker3;
		internal Button Button1, Button2, Button3, Button4, Button5, Button6, Button7;
		internal DataGridView DataGridView1, DataGridView2, DataGridView3;

		private void InitializeComponent()
		{
			SuspendLayout();
			Text = "RFM分析";
			ClientSize = new System.Drawing.Size(760, 560);
			FormBorderStyle = FormBorderStyle.FixedDialog;
			StartPosition = FormStartPosition.CenterScreen;

			GroupBox gbCol = addGroup(this, "列の指定", 8, 8, 360, 150);
			ComboBox2 = addCombo(gbCol, "顧客ID", 20);
			ComboBox7 = addCombo(gbCol, "購買額", 50);
			ComboBox6 = addCombo(gbCol, "購買日", 80);
			Button7 = addButton(gbCol, "日付形式...", 100, 110, 90);
			Label11 = new Label { Text = "（日付形式＝自動検出）", Location = new System.Drawing.Point(195, 114), AutoSize = true };
			gbCol.Controls.Add(Label11);

			GroupBox gbTo = addGroup(this, "終了日", 8, 164, 360, 80);
			RadioButton12 = addRadio(gbTo, "指定しない（今日）", 10, 20, true);
			RadioButton8 = addRadio(gbTo, "固定", 10, 48, false);
			DateTimePicker3 = new DateTimePicker { Location = new System.Drawing.Point(100, 46), Width = 150, Enabled = false };
			gbTo.Controls.Add(DateTimePicker3);

			GroupBox gbFrom = addGroup(this, "開始日", 8, 250, 360, 108);
			RadioButton11 = addRadio(gbFrom, "指定しない", 10, 20, true);
			RadioButton9 = addRadio(gbFrom, "固定", 10, 48, false);
			DateTimePicker1 = new DateTimePicker { Location = new System.Drawing.Point(100, 46), Width = 150, Enabled = false };
			RadioButton10 = addRadio(gbFrom, "終了日より", 10, 76, false);
			NumericUpDown8 = addNumeric(gbFrom, 100, 74, 0, 1000, 1);
			NumericUpDown8.Enabled = false;
			ComboBox5 = new ComboBox { Location = new System.Drawing.Point(170, 74), Width = 70, DropDownStyle = ComboBoxStyle.DropDownList, Enabled = false };
			ComboBox5.Items.AddRange(new object[] { "年前", "月前", "日前" });
			ComboBox5.SelectedIndex = 0;
			gbFrom.Controls.Add(DateTimePicker1);
			gbFrom.Controls.Add(ComboBox5);

			GroupBox gbScore = addGroup(this, "スコア計算用重み (R, F, M)", 8, 364, 360, 56);
			NumericUpDown1 = addNumeric(gbScore, 10, 22, 0, 100, 1);
			NumericUpDown2 = addNumeric(gbScore, 80, 22, 0, 100, 1);
			NumericUpDown3 = addNumeric(gbScore, 150, 22, 0, 100, 1);

			GroupBox gbOut = addGroup(this, "結果列名の拡張子", 8, 426, 360, 56);
			TextBox1 = new TextBox { Location = new System.Drawing.Point(10, 22), Width = 200 };
			gbOut.Controls.Add(TextBox1);

			GroupBox gbR = addGroup(this, "R（最新購買日からの日数）", 376, 8, 376, 180);
			NumericUpDown4 = addNumeric(gbR, 60, 20, 1, 20, 5);
			gbR.Controls.Add(new Label { Text = "グループ数", Location = new System.Drawing.Point(6, 22), AutoSize = true });
			NumericUpDown5 = addNumeric(gbR, 200, 20, 1, 100, 1);
			gbR.Controls.Add(new Label { Text = "取得件数", Location = new System.Drawing.Point(140, 22), AutoSize = true });
			RadioButton13 = addRadio(gbR, "等間隔分割", 6, 46, true);
			RadioButton2 = addRadio(gbR, "等数分割", 120, 46, false);
			RadioButton1 = addRadio(gbR, "固定分割点", 228, 46, false);
			Button4 = addButton(gbR, "等数", 322, 44, 46);
			DataGridView1 = addGrid(gbR);

			GroupBox gbF = addGroup(this, "F（購買回数）", 376, 192, 376, 180);
			NumericUpDown6 = addNumeric(gbF, 60, 20, 1, 20, 5);
			gbF.Controls.Add(new Label { Text = "グループ数", Location = new System.Drawing.Point(6, 22), AutoSize = true });
			RadioButton3 = addRadio(gbF, "等間隔分割", 6, 46, true);
			RadioButton7 = addRadio(gbF, "等数分割", 120, 46, false);
			RadioButton4 = addRadio(gbF, "固定分割点", 228, 46, false);
			Button5 = addButton(gbF, "等数", 322, 44, 46);
			DataGridView2 = addGrid(gbF);

			GroupBox gbM = addGroup(this, "M（購買額合計）", 376, 376, 376, 180);
			NumericUpDown7 = addNumeric(gbM, 60, 20, 1, 20, 5);
			gbM.Controls.Add(new Label { Text = "グループ数", Location = new System.Drawing.Point(6, 22), AutoSize = true });
			RadioButton5 = addRadio(gbM, "等間隔分割", 6, 46, true);
			RadioButton14 = addRadio(gbM, "等数分割", 120, 46, false);
			RadioButton6 = addRadio(gbM, "固定分割点", 228, 46, false);
			Button6 = addButton(gbM, "等数", 322, 44, 46);
			DataGridView3 = addGrid(gbM);

			Button1 = addButton(this, "OK", 8, 500, 80);
			Button2 = addButton(this, "キャンセル", 96, 500, 80);
			Button3 = addButton(this, "ヘルプ", 184, 500, 80);
			Button4.Enabled = false;
			Button5.Enabled = false;
			Button6.Enabled = false;

			RadioButton1.CheckedChanged += RadioButton1_CheckedChanged;
			RadioButton2.CheckedChanged += RadioButton2_CheckedChanged;
			RadioButton3.CheckedChanged += RadioButton3_CheckedChanged;
			RadioButton4.CheckedChanged += RadioButton4_CheckedChanged;
			RadioButton5.CheckedChanged += RadioButton5_CheckedChanged;
			RadioButton6.CheckedChanged += RadioButton6_CheckedChanged;
			RadioButton7.CheckedChanged += RadioButton7_CheckedChanged;
			RadioButton8.CheckedChanged += RadioButton8_CheckedChanged;
			RadioButton9.CheckedChanged += RadioButton9_CheckedChanged;
			RadioButton10.CheckedChanged += RadioButton10_CheckedChanged;
			RadioButton11.CheckedChanged += RadioButton11_CheckedChanged;
			RadioButton12.CheckedChanged += RadioButton12_CheckedChanged;
			RadioButton13.CheckedChanged += RadioButton13_CheckedChanged;
			RadioButton14.CheckedChanged += RadioButton14_CheckedChanged;
			Button1.Click += Button1_Click;
			Button2.Click += Button2_Click;
			Button3.Click += Button3_Click;
			Button4.Click += Button4_Click;
			Button5.Click += Button5_Click;
			Button6.Click += Button6_Click;
			Button7.Click += Button7_Click;
			NumericUpDown4.ValueChanged += NumericUpDown4_ValueChanged;
			NumericUpDown6.ValueChanged += NumericUpDown6_ValueChanged;
			NumericUpDown7.ValueChanged += NumericUpDown7_ValueChanged;
			DateTimePicker1.ValueChanged += DateTimePicker1_ValueChanged;
			DataGridView1.CellValidating += DataGridView1_CellValidating;
			DataGridView2.CellValidating += DataGridView2_CellValidating;
			DataGridView3.CellValidating += DataGridView3_CellValidating;
			DataGridView1.CellEndEdit += DataGridView1_CellEndEdit;
			DataGridView2.CellEndEdit += DataGridView2_CellEndEdit;
			DataGridView3.CellEndEdit += DataGridView3_CellEndEdit;
			ResumeLayout(false);
		}

		private static GroupBox addGroup(Control parent, string text, int x, int y, int w, int h)
		{
			GroupBox gb = new GroupBox { Text = text, Location = new System.Drawing.Point(x, y), Size = new System.Drawing.Size(w, h) };
			parent.Controls.Add(gb);
			return gb;
		}

		private static ComboBox addCombo(Control parent, string label, int y)
		{
			parent.Controls.Add(new Label { Text = label, Location = new System.Drawing.Point(10, y + 3), AutoSize = true });
			ComboBox cb = new ComboBox { Location = new System.Drawing.Point(100, y), Width = 240 };
			parent.Controls.Add(cb);
			return cb;
		}

		private static RadioButton addRadio(Control parent, string text, int x, int y, bool check)
		{
			RadioButton rb = new RadioButton { Text = text, Location = new System.Drawing.Point(x, y), AutoSize = true, Checked = check };
			parent.Controls.Add(rb);
			return rb;
		}

		private static NumericUpDown addNumeric(Control parent, int x, int y, int min, int max, int value)
		{
			NumericUpDown nud = new NumericUpDown { Location = new System.Drawing.Point(x, y), Width = 60, Minimum = min, Maximum = max, Value = value };
			parent.Controls.Add(nud);
			return nud;
		}

		private static Button addButton(Control parent, string text, int x, int y, int w)
		{
			Button bt = new Button { Text = text, Location = new System.Drawing.Point(x, y), Width = w };
			parent.Controls.Add(bt);
			return bt;
		}

		// Three columns: group number, lower split point (editable) and upper split point.
		private static DataGridView addGrid(Control parent)
		{
			DataGridView dg = new DataGridView { Location = new System.Drawing.Point(6, 74), Size = new System.Drawing.Size(362, 100), AllowUserToAddRows = false, Enabled = false, RowHeadersVisible = false };
			dg.Columns.Add(new DataGridViewTextBoxColumn { HeaderText = "グループ", ReadOnly = true, Width = 70 });
			dg.Columns.Add(new DataGridViewTextBoxColumn { HeaderText = "から", Width = 140 });
			dg.Columns.Add(new DataGridViewTextBoxColumn { HeaderText = "まで", ReadOnly = true, Width = 140 });
			parent.Controls.Add(dg);
			return dg;
		}
	}
}
