/*
 * Loads a project's report title, description and per-icon output settings into text boxes and the
 * gridIcon grid, lets the user edit them, and writes them back through VMSWriterOfFiles. A caller
 * builds the form and then uses the Set methods to supply paths, environment values and the log
 * file before showing it. Load reads from m_rootPath, and the report button passes those same
 * values to VMSWriterOfHTML. Each icon row pairs a visible display column with a base column for
 * options, graphs, tables and data, and the same pairing holds for memo and memo base.
 * StandardColumnDisplay hides the base columns after loading. Save runs first for both OK and
 * report output, and the report path also reads and rewrites a file under m_systemTemp that
 * remembers the last output folder.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.IO;
using Microsoft.VisualBasic;


namespace VMSReport
{
	public class frmReportingOption : System.Windows.Forms.Form
	{
		/// <summary>
		/// 必要なデザイナ変数です。
		/// </summary>
        private System.ComponentModel.IContainer components;

		/// <summary>
		/// Project folder handed to VMSWriterOfHTML as its first argument; Load and Save do not
		/// read it, they work on m_rootPath.
		/// </summary>
		private string m_originalProjectPath;

		/// <summary>
		/// Folder that VMSReader reads in Load and VMSWriterOfFiles writes in Save; Save stops with
		/// an error when it does not exist.
		/// </summary>
		private string m_rootPath;
		/// <summary>
		/// Folder of shared HTML files passed to VMSWriterOfHTML before the report runs.
		/// </summary>
		private string m_HTMLCommonFilesPath;
		/// <summary>
		/// Passed unchanged to every writer call in Save.
		/// </summary>
		private bool m_backupFlag;
		/// <summary>
		/// When true, Load fills the grid with built-in sample rows instead of reading the project.
		/// </summary>
		private bool m_testFlag;
		private MessageLog myLogMessage;
		/// <summary>
		/// Also passed to VMSWriterOfHTML.SetLogFileName when a report is produced.
		/// </summary>
		private string logFileName;

		//環境設定ファイルから受け取った情報
		private string m_systemRoot;
		/// <summary>
		/// Also the folder in which btnHelp_Click looks for the help file.
		/// </summary>
		private string m_systemCmd;
		private string m_systemIcon;
		/// <summary>
		/// Folder holding the last-output file that the report button reads and rewrites;
		/// SetEnvList also restarts myLogMessage with it.
		/// </summary>
		private string m_systemTemp;
		/// <summary>
		/// Forwarded to VMSWriterOfHTML; holds 60000000 until SetEnvList replaces it.
		/// </summary>
		private int m_maxWorkMemory;

		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.TextBox txtReportDetail;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.TextBox txtReportTitle;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnRowDown;
		private System.Windows.Forms.Button btnRowUp;
		/// <summary>
		/// Public, unlike the other controls; the detail popup is given this form together with a
		/// row and column index.
		/// </summary>
		public System.Windows.Forms.DataGridView gridIcon;
		private System.Windows.Forms.Button btnReportOutput;
		private System.Windows.Forms.FolderBrowserDialog myFolderBrowserDialog;
        /// <summary>
        /// Seven columns stay visible: name, memo, the four display columns and the row limit. Key,
        /// the four base columns, memo base and last order are hidden by
        /// StandardColumnDisplay(false) at the end of Load.
        /// </summary>
        private DataGridViewTextBoxColumn clnKey;
        private DataGridViewTextBoxColumn clnName;
        private DataGridViewTextBoxColumn clnMemo;
        private DataGridViewTextBoxColumn clnOptionDisplay;
        private DataGridViewTextBoxColumn clnGraphDisplay;
        private DataGridViewTextBoxColumn clnTableDisplay;
        private DataGridViewTextBoxColumn clnInputDataDisplay;
        private DataGridViewTextBoxColumn clnMaxRows;
        private DataGridViewTextBoxColumn clnOptionBase;
        private DataGridViewTextBoxColumn clnGraphBase;
        private DataGridViewTextBoxColumn clnTableBase;
        private DataGridViewTextBoxColumn clnInputDataBase;
        private DataGridViewTextBoxColumn clnMemoBase;
        private DataGridViewTextBoxColumn clnLastOrder;
        /// <summary>
        /// Hidden box holding the title as read from the project; the edited title lives in
        /// txtReportTitle.
        /// </summary>
        private TextBox txtReportTitleBase;
        /// <summary>
        /// Hidden copy of the project's detail text, put back into txtReportDetail by
        /// btnShift_Click.
        /// </summary>
        private TextBox txtReportDetailBase;
        private Button btnShiftDetail;
        private SplitContainer splitContainer1;
        private Button btnHelp;
		/// <summary>
		/// Anchor row for the shift-click range fill in gridIcon_CellMouseClick; -1 means no click
		/// has been recorded yet.
		/// </summary>
		private int rowIndexBeforeMouseClick;


        /// <summary>
        /// 使用されているリソースに後処理を実行します。
        /// </summary>
        protected override void Dispose(bool disposing) {
            // Designer components are disposed only on an explicit dispose, not when called from a
            // finalizer.
            if (disposing) {
                if (components != null) {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
            // Runs after the base dispose on each call, whatever disposing is; OK, Cancel and the
            // report button all arrive here through Dispose(true).
            ErrorLog.ErrorLogEnd();
        }

        #region Windows フォーム デザイナで生成されたコード

        /// <summary>
        /// デザイナ サポートに必要なメソッドです。
        /// このメソッドの内容をコード エディタで変更しないでください。
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmReportingOption));
            this.label4 = new System.Windows.Forms.Label();
            this.txtReportDetail = new System.Windows.Forms.TextBox();
            this.label3 = new System.Windows.Forms.Label();
            this.txtReportTitle = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnRowDown = new System.Windows.Forms.Button();
            this.btnRowUp = new System.Windows.Forms.Button();
            this.gridIcon = new System.Windows.Forms.DataGridView();
            this.clnKey = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.clnName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.clnMemo = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.clnOptionDisplay = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.clnGraphDisplay = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.clnTableDisplay = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.clnInputDataDisplay = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.clnMaxRows = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.clnOptionBase = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.clnGraphBase = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.clnTableBase = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.clnInputDataBase = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.clnMemoBase = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.clnLastOrder = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.btnReportOutput = new System.Windows.Forms.Button();
            this.myFolderBrowserDialog = new System.Windows.Forms.FolderBrowserDialog();
            this.txtReportTitleBase = new System.Windows.Forms.TextBox();
            this.txtReportDetailBase = new System.Windows.Forms.TextBox();
            this.btnShiftDetail = new System.Windows.Forms.Button();
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            this.btnHelp = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.gridIcon)).BeginInit();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            this.SuspendLayout();
            // label4
            this.label4.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(676, 14);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(71, 12);
            this.label4.TabIndex = 22;
            this.label4.Text = "出力順調整：";
            // txtReportDetail
            this.txtReportDetail.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtReportDetail.Location = new System.Drawing.Point(6, 86);
            this.txtReportDetail.Multiline = true;
            this.txtReportDetail.Name = "txtReportDetail";
            this.txtReportDetail.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtReportDetail.Size = new System.Drawing.Size(806, 79);
            this.txtReportDetail.TabIndex = 21;
            // label3
            this.label3.AutoSize = true;
            this.label3.Font = new System.Drawing.Font("MS UI Gothic", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.label3.Location = new System.Drawing.Point(3, 58);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(76, 16);
            this.label3.TabIndex = 20;
            this.label3.Text = "詳細記述";
            // txtReportTitle
            this.txtReportTitle.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtReportTitle.Location = new System.Drawing.Point(6, 27);
            this.txtReportTitle.Name = "txtReportTitle";
            this.txtReportTitle.Size = new System.Drawing.Size(806, 19);
            this.txtReportTitle.TabIndex = 19;
            // label2
            this.label2.AutoSize = true;
            this.label2.Font = new System.Drawing.Font("MS UI Gothic", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.label2.Location = new System.Drawing.Point(3, 8);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(59, 16);
            this.label2.TabIndex = 18;
            this.label2.Text = "タイトル";
            // label1
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("MS UI Gothic", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.label1.Location = new System.Drawing.Point(3, 10);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(158, 16);
            this.label1.TabIndex = 17;
            this.label1.Text = "アイコン毎の出力設定";
            // btnCancel
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.Location = new System.Drawing.Point(736, 316);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(76, 23);
            this.btnCancel.TabIndex = 16;
            this.btnCancel.Text = "キャンセル";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // btnOK
            this.btnOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnOK.Location = new System.Drawing.Point(572, 316);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(76, 23);
            this.btnOK.TabIndex = 15;
            this.btnOK.Text = "OK";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // btnRowDown
            this.btnRowDown.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnRowDown.Location = new System.Drawing.Point(783, 7);
            this.btnRowDown.Name = "btnRowDown";
            this.btnRowDown.Size = new System.Drawing.Size(29, 26);
            this.btnRowDown.TabIndex = 14;
            this.btnRowDown.Text = "▼";
            this.btnRowDown.UseVisualStyleBackColor = true;
            this.btnRowDown.Click += new System.EventHandler(this.btnRowDown_Click);
            // btnRowUp
            this.btnRowUp.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnRowUp.Location = new System.Drawing.Point(753, 7);
            this.btnRowUp.Name = "btnRowUp";
            this.btnRowUp.Size = new System.Drawing.Size(29, 26);
            this.btnRowUp.TabIndex = 13;
            this.btnRowUp.Text = "▲";
            this.btnRowUp.UseVisualStyleBackColor = true;
            this.btnRowUp.Click += new System.EventHandler(this.btnRowUp_Click);
            // gridIcon
            this.gridIcon.AllowUserToAddRows = false;
            this.gridIcon.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.gridIcon.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.gridIcon.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.clnKey,
            this.clnName,
            this.clnMemo,
            this.clnOptionDisplay,
            this.clnGraphDisplay,
            this.clnTableDisplay,
            this.clnInputDataDisplay,
            this.clnMaxRows,
            this.clnOptionBase,
            this.clnGraphBase,
            this.clnTableBase,
            this.clnInputDataBase,
            this.clnMemoBase,
            this.clnLastOrder});
            this.gridIcon.Location = new System.Drawing.Point(6, 39);
            this.gridIcon.MultiSelect = false;
            this.gridIcon.Name = "gridIcon";
            this.gridIcon.RowTemplate.Height = 21;
            this.gridIcon.Size = new System.Drawing.Size(806, 271);
            this.gridIcon.TabIndex = 12;
            this.gridIcon.CellBeginEdit += new System.Windows.Forms.DataGridViewCellCancelEventHandler(this.gridIcon_CellBeginEdit);
            this.gridIcon.CellDoubleClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.gridIcon_CellDoubleClick);
            this.gridIcon.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.gridIcon_CellEndEdit);
            this.gridIcon.CellMouseDoubleClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.gridIcon_CellMouseDoubleClick);
            this.gridIcon.EditingControlShowing += new System.Windows.Forms.DataGridViewEditingControlShowingEventHandler(this.gridIcon_EditingControlShowing);
            this.gridIcon.CellMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.gridIcon_CellMouseClick);
            this.gridIcon.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.gridIcon_KeyPress);
            // clnKey
            this.clnKey.HeaderText = "key";
            this.clnKey.Name = "clnKey";
            this.clnKey.ReadOnly = true;
            this.clnKey.ToolTipText = "icon key";
            // clnName
            this.clnName.HeaderText = "アイコン名";
            this.clnName.Name = "clnName";
            this.clnName.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.clnName.ToolTipText = "double click when edit";
            this.clnName.Width = 150;
            // clnMemo
            this.clnMemo.HeaderText = "記述";
            this.clnMemo.Name = "clnMemo";
            this.clnMemo.Width = 150;
            // clnOptionDisplay
            this.clnOptionDisplay.HeaderText = "オプション定義出力";
            this.clnOptionDisplay.Name = "clnOptionDisplay";
            this.clnOptionDisplay.ReadOnly = true;
            this.clnOptionDisplay.Width = 150;
            // clnGraphDisplay
            this.clnGraphDisplay.HeaderText = "グラフ";
            this.clnGraphDisplay.Name = "clnGraphDisplay";
            this.clnGraphDisplay.ReadOnly = true;
            this.clnGraphDisplay.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.clnGraphDisplay.Width = 150;
            // clnTableDisplay
            this.clnTableDisplay.HeaderText = "出力テーブル";
            this.clnTableDisplay.Name = "clnTableDisplay";
            this.clnTableDisplay.ReadOnly = true;
            this.clnTableDisplay.Width = 150;
            // clnInputDataDisplay
            this.clnInputDataDisplay.HeaderText = "データ";
            this.clnInputDataDisplay.Name = "clnInputDataDisplay";
            this.clnInputDataDisplay.ReadOnly = true;
            this.clnInputDataDisplay.Width = 150;
            // clnMaxRows
            this.clnMaxRows.HeaderText = "最大出力行数";
            this.clnMaxRows.Name = "clnMaxRows";
            this.clnMaxRows.Width = 150;
            // clnOptionBase
            this.clnOptionBase.HeaderText = "オプション基本情報";
            this.clnOptionBase.Name = "clnOptionBase";
            this.clnOptionBase.Width = 200;
            // clnGraphBase
            this.clnGraphBase.HeaderText = "グラフ基本情報";
            this.clnGraphBase.Name = "clnGraphBase";
            this.clnGraphBase.Width = 200;
            // clnTableBase
            this.clnTableBase.HeaderText = "出力テーブル基本情報";
            this.clnTableBase.Name = "clnTableBase";
            this.clnTableBase.Width = 200;
            // clnInputDataBase
            this.clnInputDataBase.HeaderText = "データ基本情報";
            this.clnInputDataBase.Name = "clnInputDataBase";
            this.clnInputDataBase.Width = 200;
            // clnMemoBase
            this.clnMemoBase.HeaderText = "記述2";
            this.clnMemoBase.Name = "clnMemoBase";
            // clnLastOrder
            this.clnLastOrder.HeaderText = "前回順";
            this.clnLastOrder.Name = "clnLastOrder";
            // btnReportOutput
            this.btnReportOutput.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnReportOutput.Location = new System.Drawing.Point(654, 316);
            this.btnReportOutput.Name = "btnReportOutput";
            this.btnReportOutput.Size = new System.Drawing.Size(76, 23);
            this.btnReportOutput.TabIndex = 23;
            this.btnReportOutput.Text = "レポート出力";
            this.btnReportOutput.UseVisualStyleBackColor = true;
            this.btnReportOutput.Click += new System.EventHandler(this.btnReportOutput_Click);
            // myFolderBrowserDialog
            this.myFolderBrowserDialog.Description = "レポート出力先フォルダ指定";
            // txtReportTitleBase
            this.txtReportTitleBase.Location = new System.Drawing.Point(292, 9);
            this.txtReportTitleBase.Name = "txtReportTitleBase";
            this.txtReportTitleBase.Size = new System.Drawing.Size(189, 19);
            this.txtReportTitleBase.TabIndex = 24;
            this.txtReportTitleBase.Visible = false;
            // txtReportDetailBase
            this.txtReportDetailBase.Location = new System.Drawing.Point(518, 58);
            this.txtReportDetailBase.Multiline = true;
            this.txtReportDetailBase.Name = "txtReportDetailBase";
            this.txtReportDetailBase.Size = new System.Drawing.Size(172, 139);
            this.txtReportDetailBase.TabIndex = 25;
            this.txtReportDetailBase.Visible = false;
            // btnShiftDetail
            this.btnShiftDetail.Location = new System.Drawing.Point(85, 56);
            this.btnShiftDetail.Name = "btnShiftDetail";
            this.btnShiftDetail.Size = new System.Drawing.Size(129, 23);
            this.btnShiftDetail.TabIndex = 26;
            this.btnShiftDetail.Text = "プロジェクト内容へ戻る";
            this.btnShiftDetail.UseVisualStyleBackColor = true;
            this.btnShiftDetail.Click += new System.EventHandler(this.btnShift_Click);
            // splitContainer1
            this.splitContainer1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.splitContainer1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.splitContainer1.Location = new System.Drawing.Point(-1, -1);
            this.splitContainer1.Name = "splitContainer1";
            this.splitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // splitContainer1.Panel1
            this.splitContainer1.Panel1.Controls.Add(this.btnHelp);
            this.splitContainer1.Panel1.Controls.Add(this.txtReportTitle);
            this.splitContainer1.Panel1.Controls.Add(this.btnShiftDetail);
            this.splitContainer1.Panel1.Controls.Add(this.label2);
            this.splitContainer1.Panel1.Controls.Add(this.txtReportDetailBase);
            this.splitContainer1.Panel1.Controls.Add(this.label3);
            this.splitContainer1.Panel1.Controls.Add(this.txtReportTitleBase);
            this.splitContainer1.Panel1.Controls.Add(this.txtReportDetail);
            this.splitContainer1.Panel1.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.splitContainer1_Panel1_MouseDoubleClick);
            // splitContainer1.Panel2
            this.splitContainer1.Panel2.Controls.Add(this.btnReportOutput);
            this.splitContainer1.Panel2.Controls.Add(this.label1);
            this.splitContainer1.Panel2.Controls.Add(this.label4);
            this.splitContainer1.Panel2.Controls.Add(this.gridIcon);
            this.splitContainer1.Panel2.Controls.Add(this.btnRowUp);
            this.splitContainer1.Panel2.Controls.Add(this.btnCancel);
            this.splitContainer1.Panel2.Controls.Add(this.btnRowDown);
            this.splitContainer1.Panel2.Controls.Add(this.btnOK);
            this.splitContainer1.Size = new System.Drawing.Size(826, 527);
            this.splitContainer1.SplitterDistance = 172;
            this.splitContainer1.TabIndex = 27;
            // btnHelp
            this.btnHelp.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnHelp.Location = new System.Drawing.Point(737, 3);
            this.btnHelp.Name = "btnHelp";
            this.btnHelp.Size = new System.Drawing.Size(75, 23);
            this.btnHelp.TabIndex = 27;
            this.btnHelp.Text = "ヘルプ";
            this.btnHelp.UseVisualStyleBackColor = true;
            this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);
            // frmReportingOption
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(821, 522);
            this.Controls.Add(this.splitContainer1);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "frmReportingOption";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "レポート出力設定";
            this.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.frmReportingOption_MouseDoubleClick);
            this.Load += new System.EventHandler(this.frmReportingOption_Load);
            ((System.ComponentModel.ISupportInitialize)(this.gridIcon)).EndInit();
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel1.PerformLayout();
            this.splitContainer1.Panel2.ResumeLayout(false);
            this.splitContainer1.Panel2.PerformLayout();
            this.splitContainer1.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion

		/// <summary>
		/// Static, so the last bulk choice is shared by all instances of this form in the process.
		/// It starts as "○", so the first header double-click on the option column sets all rows to
		/// "×".
		/// </summary>
		private static string strLastDisplay = "○";


    /// <summary>
    /// Used without a project path: m_rootPath stays empty until SetRootPath is called, and
    /// rowIndexBeforeMouseClick starts at -1.
    /// </summary>
    public frmReportingOption()
		{
			// Windows フォーム デザイナ サポートに必要です。
			InitializeComponent();

			//すべてのカラムはユーザー指定によるソートの対象外とする
			for(int i=0;i<this.gridIcon.ColumnCount;i++){
				// Header clicks cannot sort any column except last order, which is re-enabled just
				// below; Load sorts by that column in code.
				this.gridIcon.Columns[i].SortMode = DataGridViewColumnSortMode.NotSortable;
			}
			//アイコン登録順はリロード時にソートする
			//ヘッダクリック時にソートしたカラムは、ユーザー指定と考える
			this.gridIcon.Columns[clnLastOrder.Index].SortMode = DataGridViewColumnSortMode.Automatic;

			this.m_rootPath = "";
			this.m_originalProjectPath = "";
			// Default location of the shared HTML files, next to the executing assembly;
			// SetHTMLCommonFilesPath replaces it.
			this.m_HTMLCommonFilesPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) +Path.DirectorySeparatorChar+ Constants.HTMLCommonFilesPath;
			this.m_backupFlag = false;
			this.m_testFlag = false;
			this.m_systemRoot = "";
			this.m_systemCmd = "";
			this.m_systemIcon = "";
			this.m_systemTemp = "";
			// Default passed to VMSWriterOfHTML until SetEnvList supplies a value.
			this.m_maxWorkMemory = 60000000;
			this.logFileName = @"C:\vmsreport_log.txt";
			// Logger opened on a fixed file until SetLogFileName or SetEnvList restarts it.
			this.myLogMessage = new MessageLog(logFileName);
			rowIndexBeforeMouseClick = -1;
		}

		
		/// <summary>
		/// Takes the work root and backup flag directly. Unlike the parameterless constructor, it
		/// leaves the last-order column unsortable and does not assign m_originalProjectPath,
		/// m_HTMLCommonFilesPath or rowIndexBeforeMouseClick. Those fields either need the Set
		/// methods or keep their field defaults.
		/// </summary>
		public frmReportingOption( string strRootPath, bool backupFlag)
		{
			// Windows フォーム デザイナ サポートに必要です。
			InitializeComponent();

			//すべてのカラムはユーザー指定によるソートの対象外とする
			for(int i=0;i<this.gridIcon.ColumnCount;i++){
				this.gridIcon.Columns[i].SortMode = DataGridViewColumnSortMode.NotSortable;
			}

			this.m_rootPath = strRootPath;
			this.m_backupFlag = backupFlag;
			this.m_testFlag = false;
			this.m_systemRoot = "";
			this.m_systemCmd = "";
			this.m_systemIcon = "";
			this.m_systemTemp = "";
			this.m_maxWorkMemory = 60000000;
			this.logFileName = @"C:\vmsreport_log.txt";
			this.myLogMessage = new MessageLog(logFileName);
		}

		/// <summary>
		/// Call before the form loads, since Load reads the work path; the original path only goes
		/// to the HTML report writer. Both paths pass through Constants.DeleteSlashMark first.
		/// </summary>
		public void SetRootPath( string strOriginalRootPath, string strWorkRootPath)
		{
			this.m_originalProjectPath = Constants.DeleteSlashMark(strOriginalRootPath);
			this.m_rootPath = Constants.DeleteSlashMark(strWorkRootPath);

		}

		/// <summary>
		/// Replaces the file name kept for VMSWriterOfHTML and restarts myLogMessage on it.
		/// </summary>
		public void SetLogFileName( string fileName )
		{
			logFileName = fileName;
			myLogMessage.MessageLogStart(logFileName);
		}

		/// <summary>
		/// Overrides the assembly-relative default set by the parameterless constructor, after
		/// Constants.DeleteSlashMark.
		/// </summary>
		public void SetHTMLCommonFilesPath(string strHTMLCommonFilesPath)
		{
			this.m_HTMLCommonFilesPath = Constants.DeleteSlashMark(strHTMLCommonFilesPath);

		}


		/// <summary>
		/// Stores five environment values, and the report button passes all of them to
		/// VMSWriterOfHTML. m_systemTemp also locates the last-output file, and m_systemCmd is the
		/// folder of the help file.
		/// </summary>
		public void SetEnvList(string systemRoot, string systemCmd, string systemIcon, string systemTemp, int max_work_memory)
		{
			this.m_systemRoot = systemRoot;
			this.m_systemCmd = systemCmd;
			this.m_systemIcon = systemIcon;
			this.m_systemTemp = systemTemp;
			this.m_maxWorkMemory = max_work_memory;
			myLogMessage.MessageLogStart(systemTemp);
		}


		public void SetBackupFlag(bool backupFlag)
		{
			this.m_backupFlag = backupFlag;
		}
	
		/// <summary>
		/// Must be called before the form loads for Load to take the sample-data branch.
		/// </summary>
		public void SetTest()
		{
			this.m_testFlag = true;
		}

		/// <summary>
		/// Fills the title, detail and grid from sample data or from VMSReader on m_rootPath. It
		/// then applies wrapping, alignment, the saved order sort and auto sizing, and hides the
		/// bookkeeping columns.
		/// </summary>
		private void frmReportingOption_Load( object sender, System.EventArgs e)
		{
			if( m_testFlag==true ){
				
				//テスト用
				gridIcon.Rows.Add(100);
				gridIcon.DefaultCellStyle.DataSourceNullValue = "";
				int row;
				row=0;
				// Six sample rows are filled below; keys and names carry the row number padded to
				// three digits, e.g. row 1 gives "vdmNode001".
				gridIcon[this.clnKey.Index,row].Value="vdmNode"+string.Format("{0:000}",row);
				gridIcon[this.clnName.Index,row].Value="顧客データ"+string.Format("{0:000}",row);
				gridIcon[this.clnMemo.Index,row].Value="デフォルト値はメモ、書き換えは可能。\nthis is memo";
				gridIcon[this.clnOptionDisplay.Index,row].Value="○";
				gridIcon[this.clnOptionBase.Index,row].Value="vdmNode"+string.Format("{0:000}",row)+".script";
				gridIcon[this.clnGraphDisplay.Index,row].Value="graph_file_name_1.bmp\ngraph_file_name_2.png";
				gridIcon[this.clnGraphBase.Index,row].Value="graph_file_name_1.bmp\ngraph_file_name_2.png\ngraph_file_name_3.png\ngraph_file_name_4.png";
				gridIcon[this.clnTableDisplay.Index,row].Value="result_file_name_1.csv\nresult_file_name_2.csv\nresult_file_name_3.csv";
				gridIcon[this.clnTableBase.Index,row].Value="result_file_name_1.csv\nresult_file_name_2.csv\nresult_file_name_3.csv\nresult_file_name_4.csv\nresult_file_name_5.csv";
				gridIcon[this.clnInputDataDisplay.Index,row].Value="data_file_name_1.csv\ndata_file_name_2.csv\ndata_file_name_3.csv";
				gridIcon[this.clnInputDataBase.Index,row].Value="data_file_name_1.csv\ndata_file_name_2.csv\ndata_file_name_3.csv\ndata_file_name_4.csv\ndata_file_name_5.csv\ndata_file_name_6.csv\ndata_file_name_7.csv";
				gridIcon[this.clnMaxRows.Index,row].Value="1000";
				
				row++;
				gridIcon[this.clnKey.Index,row].Value="vdmNode"+string.Format("{0:000}",row);
				gridIcon[this.clnName.Index,row].Value="顧客データ"+string.Format("{0:000}",row);
				gridIcon[this.clnMemo.Index,row].Value="デフォルト値はメモ、書き換えは可能。\nthis is memo";
				gridIcon[this.clnOptionDisplay.Index,row].Value="×";
				gridIcon[this.clnOptionBase.Index,row].Value="vdmNode"+string.Format("{0:000}",row)+".info";
				gridIcon[this.clnGraphDisplay.Index,row].Value="graph_file_name_1.bmp\ngraph_file_name_2.png";
				gridIcon[this.clnGraphBase.Index,row].Value="graph_file_name_1.bmp\ngraph_file_name_2.png\ngraph_file_name_3.png\ngraph_file_name_4.png";
				gridIcon[this.clnTableDisplay.Index,row].Value="result_file_name_1.csv\nresult_file_name_2.csv\nresult_file_name_3.csv";
				gridIcon[this.clnTableBase.Index,row].Value="result_file_name_1.csv\nresult_file_name_2.csv\nresult_file_name_3.csv\nresult_file_name_4.csv\nresult_file_name_5.csv";
				gridIcon[this.clnInputDataDisplay.Index,row].Value="data_file_name_1.csv\ndata_file_name_2.csv\ndata_file_name_3.csv";
				gridIcon[this.clnInputDataBase.Index,row].Value="data_file_name_1.csv\ndata_file_name_2.csv\ndata_file_name_3.csv\ndata_file_name_4.csv\ndata_file_name_5.csv\ndata_file_name_6.csv\ndata_file_name_7.csv";
				gridIcon[this.clnMaxRows.Index,row].Value="2000";
				
				row++;
				gridIcon[this.clnKey.Index,row].Value="vdmNode"+string.Format("{0:000}",row);
				gridIcon[this.clnName.Index,row].Value="顧客データ"+string.Format("{0:000}",row);
				gridIcon[this.clnMemo.Index,row].Value="デフォルト値はメモ、書き換えは可能。\nthis is memo";
				gridIcon[this.clnOptionDisplay.Index,row].Value="×";
				gridIcon[this.clnOptionBase.Index,row].Value="vdmNode"+string.Format("{0:000}",row)+".info";
				gridIcon[this.clnGraphDisplay.Index,row].Value="graph_file_name_1.bmp\ngraph_file_name_2.png";
				gridIcon[this.clnGraphBase.Index,row].Value="graph_file_name_1.bmp\ngraph_file_name_2.png\ngraph_file_name_3.png\ngraph_file_name_4.png";
				gridIcon[this.clnTableDisplay.Index,row].Value="result_file_name_1.csv\nresult_file_name_2.csv\nresult_file_name_3.csv";
				gridIcon[this.clnTableBase.Index,row].Value="result_file_name_1.csv\nresult_file_name_2.csv\nresult_file_name_3.csv\nresult_file_name_4.csv\nresult_file_name_5.csv";
				gridIcon[this.clnInputDataDisplay.Index,row].Value="data_file_name_1.csv\ndata_file_name_2.csv\ndata_file_name_3.csv";
				gridIcon[this.clnInputDataBase.Index,row].Value="data_file_name_1.csv\ndata_file_name_2.csv\ndata_file_name_3.csv\ndata_file_name_4.csv\ndata_file_name_5.csv\ndata_file_name_6.csv\ndata_file_name_7.csv";
				gridIcon[this.clnMaxRows.Index,row].Value="1000";

				row++;
				// Rows 3 and 4 put their key and file names under a SubModule folder.
				gridIcon[this.clnKey.Index,row].Value="SubModule"+@"\"+"vdmNode"+string.Format("{0:000}",row);
				gridIcon[this.clnName.Index,row].Value="顧客データ"+string.Format("{0:000}",row);
				gridIcon[this.clnMemo.Index,row].Value="デフォルト値はメモ、書き換えは可能。\nthis is memo";
				gridIcon[this.clnOptionDisplay.Index,row].Value="○";
				gridIcon[this.clnOptionBase.Index,row].Value="SubModule"+@"\"+"vdmNode"+string.Format("{0:000}",row)+".info";
				gridIcon[this.clnGraphDisplay.Index,row].Value="SubModule"+@"\"+"graph_file_name_1.bmp\nSubModule"+@"\"+"graph_file_name_2.png";
				gridIcon[this.clnGraphBase.Index,row].Value="SubModule"+@"\"+"graph_file_name_1.bmp\nSubModule"+@"\"+"graph_file_name_2.png\nSubModule"+@"\"+"graph_file_name_3.png\nSubModule"+@"\"+"graph_file_name_4.png";
				gridIcon[this.clnTableDisplay.Index,row].Value="SubModule"+@"\"+"result_file_name_1.csv\nSubModule"+@"\"+"result_file_name_2.csv\nSubModule"+@"\"+"result_file_name_3.csv";
				gridIcon[this.clnTableBase.Index,row].Value="SubModule"+@"\"+"result_file_name_1.csv\nSubModule"+@"\"+"result_file_name_2.csv\nSubModule"+@"\"+"result_file_name_3.csv\nSubModule"+@"\"+"result_file_name_4.csv\nSubModule"+@"\"+"result_file_name_5.csv";
				gridIcon[this.clnInputDataDisplay.Index,row].Value="SubModule"+@"\"+"data_file_name_1.csv\nSubModule"+@"\"+"data_file_name_2.csv\nSubModule"+@"\"+"data_file_name_3.csv";
				gridIcon[this.clnInputDataBase.Index,row].Value="SubModule"+@"\"+"data_file_name_1.csv\nSubModule"+@"\"+"data_file_name_2.csv\nSubModule"+@"\"+"data_file_name_3.csv\nSubModule"+@"\"+"data_file_name_4.csv\nSubModule"+@"\"+"data_file_name_5.csv\nSubModule"+@"\"+"data_file_name_6.csv\nSubModule"+@"\"+"data_file_name_7.csv";
				gridIcon[this.clnMaxRows.Index,row].Value="1000";
				
				row++;
				gridIcon[this.clnKey.Index,row].Value="SubModule"+@"\"+"vdmNode"+string.Format("{0:000}",row);
				gridIcon[this.clnName.Index,row].Value="顧客データ"+string.Format("{0:000}",row);
				gridIcon[this.clnMemo.Index,row].Value="デフォルト値はメモ、書き換えは可能。\nthis is memo";
				gridIcon[this.clnOptionDisplay.Index,row].Value="×";
				gridIcon[this.clnOptionBase.Index,row].Value="SubModule"+@"\"+"vdmNode"+string.Format("{0:000}",row)+".info";
				gridIcon[this.clnGraphDisplay.Index,row].Value="SubModule"+@"\"+"graph_file_name_1.bmp\nSubModule"+@"\"+"graph_file_name_2.png";
				gridIcon[this.clnGraphBase.Index,row].Value="SubModule"+@"\"+"graph_file_name_1.bmp\nSubModule"+@"\"+"graph_file_name_2.png\nSubModule"+@"\"+"graph_file_name_3.png\nSubModule"+@"\"+"graph_file_name_4.png";
				gridIcon[this.clnTableDisplay.Index,row].Value="SubModule"+@"\"+"result_file_name_1.csv\nSubModule"+@"\"+"result_file_name_2.csv\nSubModule"+@"\"+"result_file_name_3.csv";
				gridIcon[this.clnTableBase.Index,row].Value="SubModule"+@"\"+"result_file_name_1.csv\nSubModule"+@"\"+"result_file_name_2.csv\nSubModule"+@"\"+"result_file_name_3.csv\nSubModule"+@"\"+"result_file_name_4.csv\nSubModule"+@"\"+"result_file_name_5.csv";
				gridIcon[this.clnInputDataDisplay.Index,row].Value="SubModule"+@"\"+"data_file_name_1.csv\nSubModule"+@"\"+"data_file_name_2.csv\nSubModule"+@"\"+"data_file_name_3.csv";
				gridIcon[this.clnInputDataBase.Index,row].Value="SubModule"+@"\"+"data_file_name_1.csv\nSubModule"+@"\"+"data_file_name_2.csv\nSubModule"+@"\"+"data_file_name_3.csv\nSubModule"+@"\"+"data_file_name_4.csv\nSubModule"+@"\"+"data_file_name_5.csv\nSubModule"+@"\"+"data_file_name_6.csv\nSubModule"+@"\"+"data_file_name_7.csv";
				gridIcon[this.clnMaxRows.Index,row].Value="3000";
				
				row++;
				gridIcon[this.clnKey.Index,row].Value="vdmNode"+string.Format("{0:000}",row);
				gridIcon[this.clnName.Index,row].Value="VMS~もらえる、キーは表示しない、後ろに持つ";
				gridIcon[this.clnMemo.Index,row].Value="デフォルト値はメモ、書き換えは可能";
				gridIcon[this.clnOptionDisplay.Index,row].Value="Info内容、\n又は\nScript、\nスイッチ形式: ○、×";

				// Cuts the 100 rows added above down to the six filled, since row ends at 5.
				this.gridIcon.RowCount = row+1;
			} else {
				// Clears any rows before reloading from the project folder.
				this.gridIcon.Rows.Clear();
				VMSReader aReader = new VMSReader(m_rootPath);

				this.txtReportTitleBase.Text = aReader.ReportTitle;
				this.txtReportTitle.Text = aReader.ReportTitleDisplay;
				// Normalizes line breaks for the multiline text box. Turning CR LF into LF first
				// keeps the second replace from doubling them, e.g. "a\r\nb\nc" becomes "a\nb\nc"
				// and then "a\r\nb\r\nc".
				string strWork = aReader.ReportDetail.Replace("\r\n","\n");
				strWork = strWork.Replace("\n","\r\n");
				this.txtReportDetailBase.Text = strWork;
				strWork = aReader.ReportDetailDisplay.Replace("\r\n","\n");
				strWork = strWork.Replace("\n","\r\n");
				this.txtReportDetail.Text = strWork;

				// Adds one row per icon holding only its trimmed key; the next loop fills the
				// other cells by that key.
				if( aReader.IconInfoList.Length>0){
					this.gridIcon.Rows.Add(aReader.IconInfoList.Length);
					for( int i=0; i<aReader.IconInfoList.Length;i++){
						gridIcon[this.clnKey.Index,i].Value = aReader.IconInfoList[i].Trim();
					}
				}
				// One buffer is reused for all rows and sized to the column count of 14, which
				// covers the indexes 1 to 13 read below.
				string[] aContents = new string[gridIcon.ColumnCount];
				for( int row=0; row<gridIcon.RowCount; row++){
					// Each row was given a key in the loop above, so its key cell has a value
					// here.
					string strKey = gridIcon[this.clnKey.Index,row].Value.ToString().Trim();

					// A row for which GetIconInfo does not return true keeps only its key and
					// stays blank otherwise.
					if( aReader.GetIconInfo(strKey, ref aContents) == true){

						gridIcon[this.clnName.Index,row].Value = aContents[(int)VMSColumn.Name];
						gridIcon[this.clnMemo.Index,row].Value = aContents[(int)VMSColumn.Memo];
						gridIcon[this.clnMemoBase.Index,row].Value = aContents[(int)VMSColumn.MemoBase];
						// An empty option setting is shown as "×", the same mark the double-click
						// toggles use for off.
						if( aContents[(int)VMSColumn.OptionDisplay].Trim()=="" ){
							gridIcon[this.clnOptionDisplay.Index,row].Value = "×";
						} else {
							gridIcon[this.clnOptionDisplay.Index,row].Value = aContents[(int)VMSColumn.OptionDisplay];
						}
						// Each display column is paired with a base column: index 4 with 9, 5 with
						// 10, 6 with 11 and 7 with 12.
						gridIcon[this.clnOptionBase.Index,row].Value = aContents[(int)VMSColumn.OptionBase];
						gridIcon[this.clnGraphDisplay.Index,row].Value = aContents[(int)VMSColumn.GraphDisplay];
						gridIcon[this.clnGraphBase.Index,row].Value = aContents[(int)VMSColumn.GraphBase];
						gridIcon[this.clnTableDisplay.Index,row].Value = aContents[(int)VMSColumn.TableDisplay];
						gridIcon[this.clnTableBase.Index,row].Value = aContents[(int)VMSColumn.TableBase];
						gridIcon[this.clnInputDataDisplay.Index,row].Value = aContents[(int)VMSColumn.InputDataDisplay];
						gridIcon[this.clnInputDataBase.Index,row].Value = aContents[(int)VMSColumn.InputDataBase];
						// A missing row limit becomes 1000 before formatting, the same default
						// used by CellEndEdit and the header double-click.
						if( aContents[(int)VMSColumn.MaxRows]=="" ){
							aContents[(int)VMSColumn.MaxRows]="1000";
						}
						gridIcon[this.clnMaxRows.Index,row].Value = Constants.NumberFormat(aContents[(int)VMSColumn.MaxRows]);

						// Order value that drives the ascending sort after loading.
						gridIcon[this.clnLastOrder.Index,row].Value = aContents[(int)VMSColumn.LastOrder];
					}
				}
			}
			// Wrapping lets the newline-separated file lists show one entry per line once the rows
			// are auto sized.
			gridIcon.Columns[this.clnMemo.Index].DefaultCellStyle.WrapMode = DataGridViewTriState.True;
			gridIcon.Columns[this.clnOptionDisplay.Index].DefaultCellStyle.WrapMode = DataGridViewTriState.True;
			gridIcon.Columns[this.clnGraphDisplay.Index].DefaultCellStyle.WrapMode = DataGridViewTriState.True;
			gridIcon.Columns[this.clnTableDisplay.Index].DefaultCellStyle.WrapMode = DataGridViewTriState.True;
			gridIcon.Columns[this.clnInputDataDisplay.Index].DefaultCellStyle.WrapMode = DataGridViewTriState.True;
			gridIcon.Columns[this.clnGraphBase.Index].DefaultCellStyle.WrapMode = DataGridViewTriState.True;
			gridIcon.Columns[this.clnTableBase.Index].DefaultCellStyle.WrapMode = DataGridViewTriState.True;
			gridIcon.Columns[this.clnInputDataBase.Index].DefaultCellStyle.WrapMode = DataGridViewTriState.True;

			for( int i=0;i<gridIcon.ColumnCount;i++){
				gridIcon.Columns[i].HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
			}
			// Per-cell styles override the row default: option marks are centred and limits right
			// aligned.
			for( int i=0;i<gridIcon.RowCount;i++){
				gridIcon.Rows[i].DefaultCellStyle.Alignment = DataGridViewContentAlignment.TopLeft;
				gridIcon[this.clnOptionDisplay.Index, i].Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
				gridIcon[this.clnMaxRows.Index, i].Style.Alignment = DataGridViewContentAlignment.MiddleRight;
			}
			//アイコン登録順でソート
			gridIcon.Columns[clnLastOrder.Index].HeaderCell.SortGlyphDirection = SortOrder.Ascending;
			// Sorts rows by the saved order text. Save writes that order as the row index padded
			// to six digits, e.g. row 12 as "000012", so text order matches row order.
			gridIcon.Sort(gridIcon.Columns[clnLastOrder.Index], System.ComponentModel.ListSortDirection.Ascending);
			gridIcon.Columns[this.clnMaxRows.Index].DefaultCellStyle.Format = "#,###,###,###";

			// The hidden columns can be shown again with the Shift+Ctrl middle double-click
			// handled in frmReportingOption_MouseDoubleClick.
			StandardColumnDisplay(false);
			for( int i=0;i<gridIcon.ColumnCount;i++){
				gridIcon.AutoResizeColumn(i, DataGridViewAutoSizeColumnMode.AllCells);
			}
			
			// Rows grow to fit the wrapped multi-line lists.
			for( int i=0;i<gridIcon.RowCount;i++){
				gridIcon.AutoResizeRow(i, DataGridViewAutoSizeRowMode.AllCells );
			}
		}

		//通常利用されないカラムの制御
		private void StandardColumnDisplay(bool flag){
			// true shows and false hides the seven bookkeeping columns together.
			gridIcon.Columns[clnKey.Index].Visible = flag;
			gridIcon.Columns[clnOptionBase.Index].Visible = flag;
			gridIcon.Columns[clnGraphBase.Index].Visible = flag;
			gridIcon.Columns[clnTableBase.Index].Visible = flag;
			gridIcon.Columns[clnInputDataBase.Index].Visible = flag;
			gridIcon.Columns[clnMemoBase.Index].Visible = flag;
			gridIcon.Columns[clnLastOrder.Index].Visible = flag;
		}

		//ﾀﾞﾌﾞﾙｸﾘｯｸ時のﾒｲﾝｼｰﾄの処理
		private void gridIcon_CellDoubleClick(object sender, System.Windows.Forms.DataGridViewCellEventArgs e)
		{
			// Clicks on the row header report column -1.
			if(e.ColumnIndex<0){
				return;
			}
			//最大出力行のヘッダー部分ダブルクリック時の処理
			if( e.RowIndex==-1 && e.ColumnIndex == clnMaxRows.Index ){
				string strWork;
				try{
					// Copies row 0's limit to all rows, e.g. a first row of "2,000" sets every row
					// to "2,000". When the grid is empty or row 0 has no value, the catch supplies
					// "1000", and an empty grid makes the loop run zero times.
					strWork = gridIcon[clnMaxRows.Index, 0].Value.ToString().Trim();	//1行目
				} catch {
					strWork = "1000";
				}
				for( int i=0;i<gridIcon.RowCount;i++){
					gridIcon[clnMaxRows.Index, i].Value = strWork;
				}
			}
			//オプション定義出力のヘッダー部分ダブルクリック時の処理
			if( e.RowIndex==-1 && e.ColumnIndex == clnOptionDisplay.Index ){
				//ヘッダー部分のDOUBLECLICKは6カラムのオプション定義表示を○、×を交互に動かす。
				//6行目の1つ前が押された時に何をしたかを基準に動く

				//1つ前が押されていない時はセルを○へ、　押された時は×へ変更する
				string strWorkDisplay;
				// Alternates against strLastDisplay rather than the cells, so rows with mixed
				// marks all end up with one mark.
				if(strLastDisplay.Trim()=="○"){
					strWorkDisplay = "×";
				} else {
					strWorkDisplay = "○";
				}
				for( int i=0;i<gridIcon.RowCount;i++){
					//○の時、各行の内容があれば
					if( strWorkDisplay=="○"){
						string strWorkPath;
						try{
							// A row whose option base has no value, caught here, counts as empty
							// and gets "×" even when turning on.
							strWorkPath = gridIcon[clnOptionBase.Index, i].Value.ToString().Trim();
						} catch {
							strWorkPath = "";
						}
						if( strWorkPath.Trim()=="" ){
							gridIcon[clnOptionDisplay.Index, i].Value = "×";			//変更しない
						} else {
							gridIcon[clnOptionDisplay.Index, i].Value = strWorkDisplay;			//変更する
						}
					} else {
						gridIcon[clnOptionDisplay.Index, i].Value = strWorkDisplay;
					}
				}
				// Remembered for the next header double-click, in any instance of the form.
				strLastDisplay = strWorkDisplay;
				return;
			}
			//ヘッダー部分のDOUBLECLICK以外はメンバー単位の処理
			if(e.RowIndex<0){
				return;
			}
			//リスト対象列、最大行数、データ基本情報の場合、ダブルクリックでは何もしない
			//リスト作成時のリスト元の情報が空白だと不都合、これで作業を防ぐ
			if( e.ColumnIndex == clnKey.Index
				|| e.ColumnIndex == clnName.Index
				|| e.ColumnIndex == clnMemo.Index
				|| e.ColumnIndex == clnMaxRows.Index
				|| e.ColumnIndex == clnOptionBase.Index
				|| e.ColumnIndex == clnGraphBase.Index
				|| e.ColumnIndex == clnTableBase.Index
				|| e.ColumnIndex == clnInputDataBase.Index
				){
				// These columns get no toggle and no popup from a double-click.
				return;
			}
			// Toggles one row's mark: "○" becomes "×", and "×" becomes "○". Anything else, or a
			// null value, becomes "×", and an empty option base forces "×".
			if( e.ColumnIndex == clnOptionDisplay.Index ){
				string strWorkDisplay;
				try{
					string strTemp = gridIcon[e.ColumnIndex, e.RowIndex].Value.ToString().Trim();
					if( strTemp=="○"){
						strWorkDisplay = "×";
					} else if( strTemp=="×"){
						strWorkDisplay = "○";
					} else {
						strWorkDisplay = "×";
					}
				} catch {
					strWorkDisplay = "×";
				}
				try{
					string strWorkPath = gridIcon[clnOptionBase.Index, e.RowIndex].Value.ToString().Trim();
					if( strWorkPath.Trim()=="" ){
						strWorkDisplay = "×";			//変更しない
					}
				} catch {
					strWorkDisplay = "×";
				}
				gridIcon[e.ColumnIndex, e.RowIndex].Value = strWorkDisplay;
			} else {
				string strBaseItem = "";
				string strListItem;
				// Each list column is read together with its base column, which supplies the full
				// set of entries for the popup.
				if( e.ColumnIndex == clnGraphDisplay.Index ){
					strBaseItem = Convert.ToString(gridIcon[clnGraphBase.Index, e.RowIndex].Value).Trim();
					strListItem = Convert.ToString(gridIcon[clnGraphDisplay.Index, e.RowIndex].Value).Trim();
				} else if( e.ColumnIndex == clnTableDisplay.Index ){
					strBaseItem = Convert.ToString(gridIcon[clnTableBase.Index, e.RowIndex].Value).Trim();
					strListItem = Convert.ToString(gridIcon[clnTableDisplay.Index, e.RowIndex].Value).Trim();
				} else if( e.ColumnIndex == clnInputDataDisplay.Index ){
					strBaseItem = Convert.ToString(gridIcon[clnInputDataBase.Index, e.RowIndex].Value).Trim();
					strListItem = Convert.ToString(gridIcon[clnInputDataDisplay.Index, e.RowIndex].Value).Trim();
				} else{
					gridIcon[clnOptionDisplay.Index, e.RowIndex].Value = "";
					return;
				}
				//一覧画面に表示
				bool cutOverflow=false;
				// Cell rectangle in grid coordinates; false asks for the whole cell even where it
				// is scrolled partly out of view.
				Rectangle r = this.gridIcon.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, cutOverflow);

				// The popup gets this form plus the current cell's row and column.
				frmReportingDetail frm = new frmReportingDetail(this, gridIcon.CurrentCell.RowIndex, gridIcon.CurrentCell.ColumnIndex);
				// When SetListItem returns false there is nothing to offer, so a message is shown
				// instead of the popup.
				if( frm.SetListItem(strListItem, strBaseItem) == false ){
					MessageBox.Show("出力可能な内容はありません。", Constants.MessageTitle, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
					return;
				}

				frm.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
		//セルの下にポップアップ画面を表示
				frm.Location = new Point( Location.X  + splitContainer1.Panel2.Location.X + gridIcon.Location.X + r.X + 6 , Location.Y + splitContainer1.Panel2.Location.Y + gridIcon.Location.Y + r.Y + 30 + r.Height);
				// Popup is 20 pixels wider than the cell.
				frm.Width = r.Width + 20;
				// Show rather than ShowDialog, so this form stays usable while the popup is open.
				frm.Show();
			}
		}

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			// The form closes only when Save returns true; on failure Save has already shown its
			// message and the dialog stays open.
			if( Save() ) {
				this.myLogMessage.WriteLine("レポート出力オプションが保存されました");
				Dispose( true );
			}
		}

		/// <summary>
		/// Writes the title and detail, then one record per keyed row with its display, base, limit
		/// and position, then the key order. It stops at the first writer call that fails and
		/// returns false, and earlier writes stay in place.
		/// </summary>
		private bool Save()
		{
			// Checked first, so no writer is created for a missing folder.
			if( !Directory.Exists(m_rootPath)){
				MessageBox.Show("指定したパスは存在しません。", Constants.MessageTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
				return false;
			}
			bool backupFlag=this.m_backupFlag;
			VMSWriterOfFiles aWriter;
			aWriter = new VMSWriterOfFiles(m_rootPath);
			string strOptionTitle, strOptionDetail;

			// Trimmed text is saved, so leading and trailing blank lines of the detail are
			// dropped.
			strOptionTitle = this.txtReportTitle.Text.Trim();
			strOptionDetail = this.txtReportDetail.Text.Trim();
			if( !aWriter.OutputCommonOption( strOptionTitle, strOptionDetail, backupFlag, true )){
				MessageBox.Show("設定内容は保存できませんでした。", Constants.MessageTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
				return false;
			}

			String strKey;
			string strName;
			string strMemo;
			string strMemoBase;
			string strOptionPath;
			string strGraphPath;
			string strResultPath;
			string strInputDataPath;
			string strMaxRows;
			string strOptionDisplay;
			string strGraphDisplay;
			string strResultDisplay;
			string strInputDataDisplay;
			// Each cell read is wrapped because a cell with no value throws on ToString; the catch
			// turns it into an empty string.
			for( int row=0; row<gridIcon.Rows.Count; row++){
				try{
					strKey = gridIcon[clnKey.Index,row].Value.ToString().Trim();
				} catch {
					strKey = "";
				}
				try{
					strName = gridIcon[clnName.Index,row].Value.ToString().Trim();
				} catch {
					strName = "";
				}
				try{
					strMemo = gridIcon[clnMemo.Index,row].Value.ToString().Trim();
				} catch {
					strMemo = "";
				}
				try{
					strMemoBase = gridIcon[clnMemoBase.Index,row].Value.ToString().Trim();
				} catch {
					strMemoBase = "";
				}
				try{
					strOptionPath  = gridIcon[clnOptionBase.Index,row].Value.ToString().Trim();
				} catch {
					strOptionPath  = "";
				}
				try{
					strGraphPath  = gridIcon[clnGraphBase.Index,row].Value.ToString().Trim();
				} catch {
					strGraphPath  = "";
				}
				try{
					strResultPath  = gridIcon[clnTableBase.Index,row].Value.ToString().Trim();
				} catch {
					strResultPath  = "";
				}
				try{
					strInputDataPath = gridIcon[clnInputDataBase.Index,row].Value.ToString().Trim();
				} catch {
					strInputDataPath = "";
				}
				try{
					strMaxRows = gridIcon[clnMaxRows.Index,row].Value.ToString().Trim();
				} catch {
					strMaxRows = "";
				}
				try{
					strOptionDisplay  = gridIcon[clnOptionDisplay.Index,row].Value.ToString().Trim();
				} catch {
					strOptionDisplay = "";
				}
				try{
					strGraphDisplay = gridIcon[clnGraphDisplay.Index,row].Value.ToString().Trim();
				} catch {
					strGraphDisplay  = "";
				}
				try{
					strResultDisplay  = gridIcon[clnTableDisplay.Index,row].Value.ToString().Trim();
				} catch {
					strResultDisplay  = "";
				}
				try{
					strInputDataDisplay = gridIcon[clnInputDataDisplay.Index,row].Value.ToString().Trim();
				} catch {
					strInputDataDisplay = "";
				}
				// Rows without a key are skipped, but their positions still count toward the order
				// numbers of later rows.
				if( strKey.Trim() != "" ) {
					// Row position padded to six digits, e.g. row 7 becomes "000007", so the text
					// sorts in numeric order when Load reloads it.
					string strOrder = row.ToString("0#####");
					if( !aWriter.OutputIconOption( strKey, strName, strMemo, strMemoBase, strOptionPath, strGraphPath, strResultPath, strInputDataPath, strMaxRows, strOptionDisplay, strGraphDisplay, strResultDisplay, strInputDataDisplay, strOrder, backupFlag )){
						MessageBox.Show("アイコンの設定内容は保存できませんでした。", Constants.MessageTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
						return false;
					}
				}
			}
			// Keys in the grid's current order, as set by the load sort and the arrow buttons.
			string[] aKeys = new string[gridIcon.RowCount];

			//アイコン順の保管が必要
			for( int row=0; row<gridIcon.RowCount; row++){
				aKeys[row] = gridIcon[clnKey.Index,row].Value.ToString().Trim();
			}
			if( !aWriter.OutputIconOrder( aKeys, backupFlag )){
				MessageBox.Show("アイコン出力順情報は保存できませんでした。", Constants.MessageTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
				return false;
			}
			return true;
		}

		/// <summary>
		/// Closes without saving, so grid and text edits are discarded.
		/// </summary>
		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			myLogMessage.WriteLine("レポートオプション指定がキャンセルされました");
			Dispose( true );
		}

		//テキストボックスコントロールの場合はここに入ってくる。コンボボックスコントロールの場合は入ってこない
		private void gridIcon_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			// Reached from the grid and from the editing text box, which is hooked up for the
			// limit column; it filters only when the current cell is in that column.
			if( this.gridIcon.CurrentCell != null && this.gridIcon.CurrentCell.OwningColumn.Index == this.clnMaxRows.Index ){
				// Backspace passes, and any other character outside '0' to '9' is dropped, so
				// commas and minus signs cannot be typed.
				if( e.KeyChar==(char)Keys.Back ){
					//バックスペース(8)
					e.Handled = false;
				} else if( e.KeyChar<'0' || e.KeyChar>'9' ){
					//数字以外は無視する
					e.Handled = true;
				}
			}
		}

		private void gridIcon_EditingControlShowing(object sender, System.Windows.Forms.DataGridViewEditingControlShowingEventArgs e)
		{
			//テキストボックスコントロールの時だけ実行する（それ以外の時はエラーする）
			if (e.Control is DataGridViewTextBoxEditingControl)
			{
				DataGridView dgv = (DataGridView)sender;
				//いったんイベントハンドラを削除する
				DataGridViewTextBoxEditingControl tb = (DataGridViewTextBoxEditingControl)e.Control;
				// The grid can hand the same editing text box to several cells, so the handler is
				// removed before being added back; without the removal each edit would add another
				// subscription.
				tb.KeyPress -= new KeyPressEventHandler(gridIcon_KeyPress);
				//最大行数の場合意だけイベントを発生させ、数値のみ入力できるようにする
				if (dgv.CurrentCell.OwningColumn.Index == clnMaxRows.Index)
				{
					tb.KeyPress += new KeyPressEventHandler(gridIcon_KeyPress);
				}
			}
		}

		/// <summary>
		/// Strips the commas before the limit is edited, e.g. "1,000" becomes "1000", so the user
		/// edits plain digits.
		/// </summary>
		private void gridIcon_CellBeginEdit(object sender, System.Windows.Forms.DataGridViewCellCancelEventArgs e)
		{
			//最大出力行数の場合のみ、カンマを外す
			if( e.ColumnIndex == clnMaxRows.Index && gridIcon[e.ColumnIndex, e.RowIndex].Value != null ){
				string strWork = gridIcon[e.ColumnIndex, e.RowIndex].Value.ToString().Trim();
				gridIcon[e.ColumnIndex, e.RowIndex].Value = strWork.Replace(",","");
			}
		}

		/// <summary>
		/// After the limit is edited, the text goes back through Constants.NumberFormat; a cell
		/// left with no value gets 1000 instead.
		/// </summary>
		private void gridIcon_CellEndEdit(object sender, System.Windows.Forms.DataGridViewCellEventArgs e)
		{
			//最大出力行数の場合のみ、カンマをつける
			if( e.ColumnIndex == clnMaxRows.Index){
				if( gridIcon[e.ColumnIndex, e.RowIndex].Value != null ){
					string strWork = gridIcon[e.ColumnIndex, e.RowIndex].Value.ToString().Trim();
					gridIcon[e.ColumnIndex, e.RowIndex].Value = Constants.NumberFormat(strWork);
				} else {
					gridIcon[e.ColumnIndex, e.RowIndex].Value = Constants.NumberFormat("1000");
				}
			}
		}

		private void btnRowUp_Click(object sender, System.EventArgs e)
		{
			RowsExchange(true);
		}

		private void btnRowDown_Click(object sender, System.EventArgs e)
		{
			RowsExchange(false);
		}
		//isUp = true		上へ
		//isUp = false		下へ
		private void RowsExchange(bool isUp)
		{
			// Up swaps the current row with the one above it, and down swaps it with the one
			// below, e.g. up on row 2 swaps rows 1 and 2.
			int row1, row2;
			// With no current row, CurrentRow is null and the catch ends the move.
			try {
				if (isUp == true) {
					row1 = this.gridIcon.CurrentRow.Index -1;
					row2 = this.gridIcon.CurrentRow.Index;
				} else {
					row1 = this.gridIcon.CurrentRow.Index;
					row2 = this.gridIcon.CurrentRow.Index +1;
				}
			} catch {
				//選択行がない場合、終了
				return;
			}
			// Stops at the top and bottom edges, e.g. up on row 0 gives row1 = -1.
			if (row1 <0 || row2 >(this.gridIcon.RowCount - 1)) {
				//対象行がない場合、終了
				return;
			}
			try {
				// All columns are swapped, hidden ones included, so key, base lists and last order
				// travel with the row; null values become empty strings.
				for (int col = 0; col < this.gridIcon.ColumnCount; col++) {
					//交換対象の内容を保存しておく
					string buf;
					if( this.gridIcon[col, row1].Value != null ) {
						buf = this.gridIcon[col, row1].Value.ToString();
					} else {
						buf = "";
					}
					string buf2;
					if( this.gridIcon[col, row2].Value != null ) {
						buf2 = this.gridIcon[col, row2].Value.ToString();
					} else {
						buf2 = "";
					}
					//交換する
					this.gridIcon[col, row1].Value = buf2;
					this.gridIcon[col, row2].Value = buf;
				}
				this.gridIcon.AutoResizeRow(row1);
				this.gridIcon.AutoResizeRow(row2);
				//選択する行に移動する
				if (isUp == true) {
					// The current cell follows the moved row so repeated clicks keep moving the
					// same icon. A visible column is needed here, since DataGridView rejects an
					// invisible cell as the current cell.
					this.gridIcon.CurrentCell = this.gridIcon.Rows[row1].Cells[clnName.Index];
				} else {
					this.gridIcon.CurrentCell = this.gridIcon.Rows[row2].Cells[clnName.Index];
				}
			} catch (Exception exc) {
				// Any failure while swapping is shown with the class name ahead of the exception
				// text.
				MessageBox.Show("Class frmReportingOption\n\n" + exc.Message, Constants.MessageTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
		}

		/// <summary>
		/// Mouse events on the panel do not reach the form, so the panel forwards its double-click;
		/// the coordinates stay relative to the panel's own top-left.
		/// </summary>
		private void splitContainer1_Panel1_MouseDoubleClick(object sender, MouseEventArgs e)
		{
			this.frmReportingOption_MouseDoubleClick(sender,e);
		}

		private void frmReportingOption_MouseDoubleClick(object sender, MouseEventArgs e)
		{
			// Hidden gesture: a middle-button double-click with Shift and Ctrl both held.
			if( e.Button != MouseButtons.Middle ){
				return;
			}
			if( (Control.ModifierKeys & Keys.Shift) != Keys.Shift ){
				return;
			}
			if( (Control.ModifierKeys & Keys.Control) != Keys.Control ){
				return;
			}
			// Within 3 pixels of the top-left corner it shows the bookkeeping columns; anywhere
			// else it hides them.
			if( e.X<=3 && e.Y<=3 ){
				//画面左上部分だ～～
				StandardColumnDisplay(true);
			} else {
				StandardColumnDisplay(false);
			}
		}

		/// <summary>
		/// Right-button double-click on a data row: the graph column adds image files, and the memo
		/// column swaps the memo with its alternate text.
		/// </summary>
		private void gridIcon_CellMouseDoubleClick(object sender, System.Windows.Forms.DataGridViewCellMouseEventArgs e)
		{
			if( e.Button!=MouseButtons.Right ){
				return;
			}
			if( e.Clicks!=2){
				return;
			}
			if( e.RowIndex<0){
				return;
			}

			if( e.ColumnIndex==clnGraphDisplay.Index){
				int fileIndex;
				string strGraphBase;
				string strGraphDisplay;
				
				gridIcon[e.ColumnIndex, e.RowIndex].Selected = true;
				
				// Several images can be picked at once; RestoreDirectory puts the process's
				// current directory back after the dialog closes.
				OpenFileDialog aDialog = new OpenFileDialog();
				aDialog.Filter = "Image Files(*.BMP;*.JPG;*.GIF;*.PNG;*.WMF)|*.BMP;*.JPG;*.GIF;*.PNG;*.WMF|All files (*.*)|*.*";
				aDialog.FilterIndex = 1;
				aDialog.Multiselect = true;
				aDialog.RestoreDirectory = true;

				if( aDialog.ShowDialog() != DialogResult.OK ){
					return;
				}

				strGraphBase = Convert.ToString(gridIcon[clnGraphBase.Index,e.RowIndex].Value).Trim();
				strGraphDisplay = Convert.ToString(gridIcon[e.ColumnIndex,e.RowIndex].Value).Trim();

				for( fileIndex=0;fileIndex<aDialog.FileNames.Length;fileIndex++){

					// Each file is added to the display list and also to the base list, where it
					// is joined to itself by Constants.KeywordPrefix, one entry per line.
					strGraphBase = strGraphBase + "\n" + aDialog.FileNames[fileIndex] + Constants.KeywordPrefix + aDialog.FileNames[fileIndex];
					strGraphDisplay = strGraphDisplay + "\n" + aDialog.FileNames[fileIndex];

				}
				// Trim drops the leading newline when a list started empty, e.g. "" plus
				// "\nC:\a.png" leaves "C:\a.png".
				gridIcon[clnGraphBase.Index,e.RowIndex].Value = strGraphBase.Trim();
				gridIcon[e.ColumnIndex,e.RowIndex].Value = strGraphDisplay.Trim();
				
				//セル幅の自動調整
				gridIcon.AutoResizeColumn(e.ColumnIndex);						//列の幅を自動調整する
				gridIcon.AutoResizeRow(e.RowIndex);								//行の高さを自動調整する

				return;
			}
			// Swaps memo and memo base, so a second right double-click brings the first text back;
			// a null in either cell becomes an empty string.
			if( e.ColumnIndex==clnMemo.Index ){
				gridIcon.EndEdit();
				string strWork;
				gridIcon[e.ColumnIndex, e.RowIndex].Selected = true;
				try{
					strWork  = gridIcon[clnMemo.Index,e.RowIndex].Value.ToString();
				} catch {
					strWork = "";
				}
				string strWork2;
				try{
					strWork2 = gridIcon[clnMemoBase.Index,e.RowIndex].Value.ToString();
				} catch {
					strWork2 = "";
				}
				gridIcon[clnMemo.Index,e.RowIndex].Value = strWork2;
				gridIcon[clnMemoBase.Index,e.RowIndex].Value = strWork;
				return;
			}
		}

		/// <summary>
		/// Saves first and stops if that fails, then asks for an output folder and runs
		/// VMSWriterOfHTML on it. It then remembers the folder and closes the form.
		/// </summary>
		private void btnReportOutput_Click(object sender, System.EventArgs e)
		{
			if(Save()==false){
				return;
			}
			
			//レポート作成
			VMSWriterOfHTML aHTMLWriter;
			string strReportDir;
			string strLastOutputFile;
			string strFolderPath;

			// File remembering the last output folder; while m_systemTemp is still empty the path
			// becomes "\vmsreport_lastoutput.txt" at the root of the current drive.
			strLastOutputFile = m_systemTemp + Path.DirectorySeparatorChar + "vmsreport_lastoutput.txt";

			// Fallback start folder, used when the file is missing or unreadable or names a folder
			// that no longer exists.
			strFolderPath = System.IO.Directory.GetCurrentDirectory();

			try {
				// 前回の出力先ファイル読み込み
				System.IO.FileStream aFileStream = new System.IO.FileStream(strLastOutputFile, System.IO.FileMode.Open, System.IO.FileAccess.Read);
				// ストリーム読み込み
				System.IO.StreamReader aStreamReader = new System.IO.StreamReader(aFileStream, Constants.Enc);

				// Only the first line is used; an empty file gives null, which Directory.Exists
				// rejects, so the fallback applies.
				strFolderPath = aStreamReader.ReadLine();

				if( !Directory.Exists(strFolderPath) ){
					strFolderPath = System.IO.Directory.GetCurrentDirectory();
				}

				aStreamReader.Close();
				aFileStream.Close();

			} catch {
				strFolderPath = System.IO.Directory.GetCurrentDirectory();
			}

			//レポート出力先を指定するダイアログを開く
			
			this.myFolderBrowserDialog.SelectedPath = strFolderPath;

			// Cancel ends here with the settings already saved and the dialog still open.
			if(this.myFolderBrowserDialog.ShowDialog()==DialogResult.Cancel){
				return;
			}

			strReportDir = this.myFolderBrowserDialog.SelectedPath;

			try {
				// The writer gets the original and work project paths plus the chosen folder, and
				// the common-files path, environment values and log file are set on it before Run.
				aHTMLWriter = new VMSWriterOfHTML(m_originalProjectPath, m_rootPath, strReportDir);
				aHTMLWriter.SetHTMLCommonFilesPath(m_HTMLCommonFilesPath);
				aHTMLWriter.SetEnvList(m_systemRoot, m_systemCmd, m_systemIcon, m_systemTemp, m_maxWorkMemory);
				aHTMLWriter.SetLogFileName(logFileName);
				this.myLogMessage.WriteLine("レポート作成開始");
				aHTMLWriter.Run();

				string strMessage;
				strMessage = "レポートは" + strReportDir + "へ出力しました";

				// Both branches log the same output message, so it is written whether or not the
				// log recorded errors.
				if (this.myLogMessage.HasError() == false) {
					//メッセージ出力
					this.myLogMessage.WriteLine( strMessage );
				} else {
					//「******に作成しました」という情報を出力
					//失敗しても出力させる
					this.myLogMessage.WriteLine( strMessage );
				}
			} catch( Exception exc ){
				// A failing report run is shown and logged, but the folder is still remembered and
				// the form still closes below.
				MessageBox.Show(exc.Message);
				myLogMessage.WriteLine( exc.Message );
				myLogMessage.WriteLine( "終了しました。\n" );
			}

			try {

				// FileMode.Create replaces the file, so it holds just the latest folder; write
				// failures are ignored.
				System.IO.FileStream aFileStream = new System.IO.FileStream(strLastOutputFile, FileMode.Create, FileAccess.Write);
				// ストリーム書き込み
				System.IO.StreamWriter aStreamWriter = new System.IO.StreamWriter(aFileStream, Constants.Enc);

				aStreamWriter.WriteLine(strReportDir);

				aStreamWriter.Close();
				aFileStream.Close();

			} catch {
				//とりあえずなにもしない
			}
			// Closes the dialog after the report attempt, whether it succeeded or not.
			Dispose( true );
		}

		/// <summary>
		/// Puts the detail text read from the project back into the edit box, discarding edits to
		/// it.
		/// </summary>
		private void btnShift_Click(object sender, System.EventArgs e)
		{
			//レポート内容をリセットする
			this.txtReportDetail.Text = this.txtReportDetailBase.Text;
		}

		/// <summary>
		/// Shift+left-click fill for the limit and option columns: the value at the anchor row is
		/// copied to each row between the anchor and the clicked row.
		/// </summary>
		private void gridIcon_CellMouseClick(object sender, System.Windows.Forms.DataGridViewCellMouseEventArgs e)
		{
			// The first click only records an anchor.
			if( rowIndexBeforeMouseClick == -1 ){
				rowIndexBeforeMouseClick = e.RowIndex;
				return;
			}
			// Header clicks neither fill nor move the anchor.
			if( e.RowIndex == -1 ){
				return;
			}
			try{
				// A click outside the current cell's column returns without updating the anchor,
				// and so does the case of no current cell.
				if( gridIcon.CurrentCell.ColumnIndex != e.ColumnIndex ){
					return;
				}
			} catch {
				return;
			}
			// Plain clicks and other buttons just move the anchor.
			if( (Control.ModifierKeys & Keys.Shift) != Keys.Shift || e.Button != MouseButtons.Left ) {
				rowIndexBeforeMouseClick = e.RowIndex;
				return;
			}

			int i;
			int iPos = rowIndexBeforeMouseClick;

			string strValue;
			// Only these two columns fill; a shift-click in another column leaves the anchor
			// unchanged.
			if( e.ColumnIndex == clnMaxRows.Index || e.ColumnIndex == clnOptionDisplay.Index){
				strValue = Convert.ToString(gridIcon[e.ColumnIndex, iPos].Value);
			} else {
				return;
			}

			// Walks from the anchor toward the clicked row in either direction, e.g. anchor 5 and
			// a shift-click on row 2 set rows 5, 4, 3 and 2 to row 5's value.
			if( iPos <= e.RowIndex ){
				for( i=iPos; i<=e.RowIndex; i++ ){
					gridIcon[e.ColumnIndex, i].Value = strValue;
				}
			} else {
				for( i=iPos; i>=e.RowIndex; i-- ){
					gridIcon[e.ColumnIndex, i].Value = strValue;
				}
			}
			// The clicked row becomes the anchor for chained shift-clicks.
			rowIndexBeforeMouseClick = e.RowIndex;
		}

        /// <summary>
        /// Opens the compiled help file in the folder held by m_systemCmd at topic id "1510"; any
        /// exception is shown in a message box.
        /// </summary>
        private void btnHelp_Click(object sender, EventArgs e)
        {
	        try{

				string CHMFilePath;
				CHMFilePath = this.m_systemCmd + @"\" + "vmstudioHELP.chm";

				Help.ShowHelp( this, CHMFilePath, HelpNavigator.TopicId, "1510" );
	        }
	        catch( Exception exc ) {
		        MessageBox.Show( exc.Message );
	        }

        }
	}
}
