<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim Appearance1 As Infragistics.Win.Appearance
        Dim Appearance2 As Infragistics.Win.Appearance
        Dim Appearance3 As Infragistics.Win.Appearance
        Dim Appearance4 As Infragistics.Win.Appearance
        Dim Appearance5 As Infragistics.Win.Appearance
        Dim ComponentResourceManager As System.ComponentModel.ComponentResourceManager
        Dim BandDetail As Infragistics.Win.UltraWinDataSource.UltraDataBand = New Infragistics.Win.UltraWinDataSource.UltraDataBand("BandDetail")
        Dim BandCondition As Infragistics.Win.UltraWinDataSource.UltraDataBand = New Infragistics.Win.UltraWinDataSource.UltraDataBand("BandCondition")
        Dim 選択 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("選択")
        Dim 内容 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("内容")
        Dim 件数 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("件数")
        Dim パーセンテージ As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("パーセンテージ")
        Dim 条件結合 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("条件結合")
        Dim 列名 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("列名")
        Dim 列属性 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("列属性")
        Dim 条件演算 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("条件演算")
        Dim 対象 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("対象")
        Dim 最小 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("最小")
        Dim _0_25Q As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("0.25Q")
        Dim 中央値 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("中央値")
        Dim 平均 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("平均")
        Dim _0_75Q As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("0.75Q")
        Dim 最大 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("最大")
        Dim 結果名 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("結果名")
        Dim NOT結果名 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("NOT結果名")
        Dim Band1 As Infragistics.Win.UltraWinGrid.UltraGridBand = New Infragistics.Win.UltraWinGrid.UltraGridBand("BandGroup", -1)
        Dim UltraGridColumn1 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("結果名")
        Dim UltraGridColumn2 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("NOT結果名")
        Dim UltraGridColumn3 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("BandCondition")
        Dim Band2 As Infragistics.Win.UltraWinGrid.UltraGridBand = New Infragistics.Win.UltraWinGrid.UltraGridBand("BandCondition", 0)
        Dim UltraGridColumn5 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("条件結合")
        Dim UltraGridColumn6 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("列名")
        Dim UltraGridColumn7 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("列属性")
        Dim UltraGridColumn8 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("条件演算")
        Dim UltraGridColumn9 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("対象")
        Dim UltraGridColumn10 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("最小")
        Dim UltraGridColumn11 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("0.25Q")
        Dim UltraGridColumn13 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("中央値")
        Dim UltraGridColumn15 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("平均")
        Dim UltraGridColumn16 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("0.75Q")
        Dim UltraGridColumn18 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("最大")
        Dim UltraGridColumn19 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("BandDetail")
        Dim Band3 As Infragistics.Win.UltraWinGrid.UltraGridBand = New Infragistics.Win.UltraWinGrid.UltraGridBand("BandDetail", 1)
        Dim UltraGridColumn20 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("選択")
        Dim UltraGridColumn21 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("内容")
        Dim UltraGridColumn22 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("件数")
        Dim UltraGridColumn23 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("パーセンテージ")
        Appearance1 = New Infragistics.Win.Appearance
        Appearance2 = New Infragistics.Win.Appearance
        Appearance3 = New Infragistics.Win.Appearance
        Appearance4 = New Infragistics.Win.Appearance
        Appearance5 = New Infragistics.Win.Appearance
        ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.btnRun = New System.Windows.Forms.Button
        Me.btnGroupSubtract = New System.Windows.Forms.Button
        Me.txtScript = New System.Windows.Forms.TextBox
        Me.btnScriptMaker = New System.Windows.Forms.Button
        Me.btnTatamu = New System.Windows.Forms.Button
        Me.btnGroupAdd = New System.Windows.Forms.Button
        Me.btnConditionAdd = New System.Windows.Forms.Button
        Me.btnConditionSubtract = New System.Windows.Forms.Button
        Me.myPopMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.menuItemGroupAdd = New System.Windows.Forms.ToolStripMenuItem
        Me.menuItemGroupSubtract = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.menuItemConditionAdd = New System.Windows.Forms.ToolStripMenuItem
        Me.menuItemConditionSubtract = New System.Windows.Forms.ToolStripMenuItem
        Me.btnTenkai = New System.Windows.Forms.Button
        Me.ultDataSource = New Infragistics.Win.UltraWinDataSource.UltraDataSource
        Me.ultGrid = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.btnCancel = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnHelp = New System.Windows.Forms.Button
        Me.myPopMenu.SuspendLayout()
        CType(Me.ultDataSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ultGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnRun
        '
        Me.btnRun.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRun.Location = New System.Drawing.Point(811, 389)
        Me.btnRun.Name = "btnRun"
        Me.btnRun.Size = New System.Drawing.Size(52, 23)
        Me.btnRun.TabIndex = 21
        Me.btnRun.Text = "OK"
        Me.btnRun.UseVisualStyleBackColor = True
        '
        'btnGroupSubtract
        '
        Me.btnGroupSubtract.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnGroupSubtract.Location = New System.Drawing.Point(644, 6)
        Me.btnGroupSubtract.Name = "btnGroupSubtract"
        Me.btnGroupSubtract.Size = New System.Drawing.Size(62, 23)
        Me.btnGroupSubtract.TabIndex = 17
        Me.btnGroupSubtract.Text = "結果削除"
        Me.btnGroupSubtract.UseVisualStyleBackColor = True
        Me.btnGroupSubtract.Visible = False
        '
        'txtScript
        '
        Me.txtScript.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtScript.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtScript.Location = New System.Drawing.Point(671, 362)
        Me.txtScript.Multiline = True
        Me.txtScript.Name = "txtScript"
        Me.txtScript.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtScript.Size = New System.Drawing.Size(250, 39)
        Me.txtScript.TabIndex = 23
        Me.txtScript.Visible = False
        Me.txtScript.WordWrap = False
        '
        'btnScriptMaker
        '
        Me.btnScriptMaker.Location = New System.Drawing.Point(536, 6)
        Me.btnScriptMaker.Name = "btnScriptMaker"
        Me.btnScriptMaker.Size = New System.Drawing.Size(86, 23)
        Me.btnScriptMaker.TabIndex = 22
        Me.btnScriptMaker.Text = "スクリプト作成"
        Me.btnScriptMaker.UseVisualStyleBackColor = True
        Me.btnScriptMaker.Visible = False
        '
        'btnTatamu
        '
        Me.btnTatamu.Location = New System.Drawing.Point(64, 6)
        Me.btnTatamu.Name = "btnTatamu"
        Me.btnTatamu.Size = New System.Drawing.Size(45, 23)
        Me.btnTatamu.TabIndex = 15
        Me.btnTatamu.Text = "たたむ"
        Me.btnTatamu.UseVisualStyleBackColor = True
        '
        'btnGroupAdd
        '
        Me.btnGroupAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnGroupAdd.Location = New System.Drawing.Point(12, 389)
        Me.btnGroupAdd.Name = "btnGroupAdd"
        Me.btnGroupAdd.Size = New System.Drawing.Size(62, 23)
        Me.btnGroupAdd.TabIndex = 16
        Me.btnGroupAdd.Text = "結果追加"
        Me.btnGroupAdd.UseVisualStyleBackColor = True
        '
        'btnConditionAdd
        '
        Me.btnConditionAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnConditionAdd.Location = New System.Drawing.Point(80, 389)
        Me.btnConditionAdd.Name = "btnConditionAdd"
        Me.btnConditionAdd.Size = New System.Drawing.Size(62, 23)
        Me.btnConditionAdd.TabIndex = 18
        Me.btnConditionAdd.Text = "条件追加"
        Me.btnConditionAdd.UseVisualStyleBackColor = True
        '
        'btnConditionSubtract
        '
        Me.btnConditionSubtract.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnConditionSubtract.Location = New System.Drawing.Point(712, 6)
        Me.btnConditionSubtract.Name = "btnConditionSubtract"
        Me.btnConditionSubtract.Size = New System.Drawing.Size(62, 23)
        Me.btnConditionSubtract.TabIndex = 19
        Me.btnConditionSubtract.Text = "条件削除"
        Me.btnConditionSubtract.UseVisualStyleBackColor = True
        Me.btnConditionSubtract.Visible = False
        '
        'myPopMenu
        '
        Me.myPopMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuItemGroupAdd, Me.menuItemGroupSubtract, Me.ToolStripSeparator1, Me.menuItemConditionAdd, Me.menuItemConditionSubtract})
        Me.myPopMenu.Name = "myPopMenu"
        Me.myPopMenu.Size = New System.Drawing.Size(125, 98)
        '
        'menuItemGroupAdd
        '
        Me.menuItemGroupAdd.Name = "menuItemGroupAdd"
        Me.menuItemGroupAdd.Size = New System.Drawing.Size(124, 22)
        Me.menuItemGroupAdd.Text = "結果追加"
        '
        'menuItemGroupSubtract
        '
        Me.menuItemGroupSubtract.Name = "menuItemGroupSubtract"
        Me.menuItemGroupSubtract.Size = New System.Drawing.Size(124, 22)
        Me.menuItemGroupSubtract.Text = "結果削除"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(121, 6)
        '
        'menuItemConditionAdd
        '
        Me.menuItemConditionAdd.Name = "menuItemConditionAdd"
        Me.menuItemConditionAdd.Size = New System.Drawing.Size(124, 22)
        Me.menuItemConditionAdd.Text = "条件追加"
        '
        'menuItemConditionSubtract
        '
        Me.menuItemConditionSubtract.Name = "menuItemConditionSubtract"
        Me.menuItemConditionSubtract.Size = New System.Drawing.Size(124, 22)
        Me.menuItemConditionSubtract.Text = "条件削除"
        '
        'btnTenkai
        '
        Me.btnTenkai.Location = New System.Drawing.Point(12, 6)
        Me.btnTenkai.Name = "btnTenkai"
        Me.btnTenkai.Size = New System.Drawing.Size(45, 23)
        Me.btnTenkai.TabIndex = 14
        Me.btnTenkai.Text = "展開"
        Me.btnTenkai.UseVisualStyleBackColor = True
        '
        'ultDataSource
        '
        選択.DataType = GetType(Boolean)
        件数.DataType = GetType(Decimal)
        パーセンテージ.DataType = GetType(Double)
        BandDetail.Columns.AddRange(New Infragistics.Win.UltraWinDataSource.UltraDataColumn() {選択, 内容, 件数, パーセンテージ})
        BandCondition.ChildBands.AddRange(New Infragistics.Win.UltraWinDataSource.UltraDataBand() {BandDetail})
        BandCondition.Columns.AddRange(New Infragistics.Win.UltraWinDataSource.UltraDataColumn() {条件結合, 列名, 列属性, 条件演算, 対象, 最小, _0_25Q, 中央値, 平均, _0_75Q, 最大})
        Me.ultDataSource.Band.ChildBands.AddRange(New Infragistics.Win.UltraWinDataSource.UltraDataBand() {BandCondition})
        Me.ultDataSource.Band.Columns.AddRange(New Infragistics.Win.UltraWinDataSource.UltraDataColumn() {結果名, NOT結果名})
        Me.ultDataSource.Band.Key = "BandGroup"
        '
        'ultGrid
        '
        Me.ultGrid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ultGrid.DataSource = Me.ultDataSource
        Appearance1.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Appearance1.BackColor2 = System.Drawing.Color.Cornsilk
        Appearance1.BackGradientStyle = Infragistics.Win.GradientStyle.BackwardDiagonal
        Appearance1.BorderColor = System.Drawing.Color.Blue
        Me.ultGrid.DisplayLayout.Appearance = Appearance1
        UltraGridColumn1.Header.VisiblePosition = 0
        UltraGridColumn1.Width = 179
        UltraGridColumn2.Header.VisiblePosition = 1
        UltraGridColumn2.Width = 189
        UltraGridColumn3.Header.VisiblePosition = 2
        Band1.Columns.AddRange(New Infragistics.Win.UltraWinGrid.UltraGridColumn() {UltraGridColumn1, UltraGridColumn2, UltraGridColumn3})
        UltraGridColumn5.Header.VisiblePosition = 0
        UltraGridColumn5.RowLayoutColumnInfo.PreferredCellSize = New System.Drawing.Size(51, 0)
        UltraGridColumn6.Header.VisiblePosition = 1
        UltraGridColumn6.RowLayoutColumnInfo.PreferredCellSize = New System.Drawing.Size(113, 0)
        UltraGridColumn7.Header.VisiblePosition = 2
        UltraGridColumn7.RowLayoutColumnInfo.PreferredCellSize = New System.Drawing.Size(69, 0)
        UltraGridColumn8.Header.VisiblePosition = 3
        UltraGridColumn8.RowLayoutColumnInfo.PreferredCellSize = New System.Drawing.Size(94, 0)
        UltraGridColumn9.Header.VisiblePosition = 4
        UltraGridColumn9.RowLayoutColumnInfo.PreferredCellSize = New System.Drawing.Size(115, 0)
        UltraGridColumn10.Header.VisiblePosition = 5
        UltraGridColumn10.RowLayoutColumnInfo.PreferredCellSize = New System.Drawing.Size(60, 0)
        UltraGridColumn11.Header.Caption = "1Q"
        UltraGridColumn11.Header.VisiblePosition = 6
        UltraGridColumn11.RowLayoutColumnInfo.PreferredCellSize = New System.Drawing.Size(60, 0)
        UltraGridColumn13.Header.VisiblePosition = 7
        UltraGridColumn13.RowLayoutColumnInfo.PreferredCellSize = New System.Drawing.Size(60, 0)
        UltraGridColumn15.Header.VisiblePosition = 8
        UltraGridColumn15.RowLayoutColumnInfo.PreferredCellSize = New System.Drawing.Size(60, 0)
        UltraGridColumn16.Header.Caption = "3Q"
        UltraGridColumn16.Header.VisiblePosition = 9
        UltraGridColumn16.RowLayoutColumnInfo.PreferredCellSize = New System.Drawing.Size(60, 0)
        UltraGridColumn18.Header.VisiblePosition = 10
        UltraGridColumn18.RowLayoutColumnInfo.PreferredCellSize = New System.Drawing.Size(60, 0)
        UltraGridColumn19.Header.VisiblePosition = 11
        Band2.Columns.AddRange(New Infragistics.Win.UltraWinGrid.UltraGridColumn() {UltraGridColumn5, UltraGridColumn6, UltraGridColumn7, UltraGridColumn8, UltraGridColumn9, UltraGridColumn10, UltraGridColumn11, UltraGridColumn13, UltraGridColumn15, UltraGridColumn16, UltraGridColumn18, UltraGridColumn19})
        Band2.UseRowLayout = True
        UltraGridColumn20.Header.VisiblePosition = 0
        UltraGridColumn20.RowLayoutColumnInfo.PreferredCellSize = New System.Drawing.Size(31, 0)
        UltraGridColumn21.Header.VisiblePosition = 1
        UltraGridColumn21.RowLayoutColumnInfo.PreferredCellSize = New System.Drawing.Size(104, 0)
        UltraGridColumn22.Header.VisiblePosition = 2
        UltraGridColumn22.RowLayoutColumnInfo.PreferredCellSize = New System.Drawing.Size(48, 0)
        UltraGridColumn23.Header.VisiblePosition = 3
        UltraGridColumn23.RowLayoutColumnInfo.PreferredCellSize = New System.Drawing.Size(98, 0)
        Band3.Columns.AddRange(New Infragistics.Win.UltraWinGrid.UltraGridColumn() {UltraGridColumn20, UltraGridColumn21, UltraGridColumn22, UltraGridColumn23})
        Band3.UseRowLayout = True
        Me.ultGrid.DisplayLayout.BandsSerializer.Add(Band1)
        Me.ultGrid.DisplayLayout.BandsSerializer.Add(Band2)
        Me.ultGrid.DisplayLayout.BandsSerializer.Add(Band3)
        Appearance2.BackColor = System.Drawing.SystemColors.Info
        Appearance2.ForeColor = System.Drawing.Color.Blue
        Me.ultGrid.DisplayLayout.Override.ActiveCellAppearance = Appearance2
        Appearance3.ForeColor = System.Drawing.Color.Blue
        Me.ultGrid.DisplayLayout.Override.EditCellAppearance = Appearance3
        Appearance4.BackColor = System.Drawing.Color.FromArgb(CType(CType(80, Byte), Integer), CType(CType(110, Byte), Integer), CType(CType(150, Byte), Integer))
        Appearance4.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(7, Byte), Integer), CType(CType(59, Byte), Integer), CType(CType(150, Byte), Integer))
        Appearance4.BackGradientStyle = Infragistics.Win.GradientStyle.Rectangular
        Appearance4.ForeColor = System.Drawing.Color.White
        Appearance4.ThemedElementAlpha = Infragistics.Win.Alpha.Transparent
        Me.ultGrid.DisplayLayout.Override.HeaderAppearance = Appearance4
        Appearance5.BackColor = System.Drawing.Color.FromArgb(CType(CType(80, Byte), Integer), CType(CType(110, Byte), Integer), CType(CType(150, Byte), Integer))
        Appearance5.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(7, Byte), Integer), CType(CType(59, Byte), Integer), CType(CType(150, Byte), Integer))
        Appearance5.BackGradientStyle = Infragistics.Win.GradientStyle.VerticalBump
        Me.ultGrid.DisplayLayout.Override.RowSelectorAppearance = Appearance5
        Me.ultGrid.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ultGrid.Location = New System.Drawing.Point(12, 35)
        Me.ultGrid.Name = "ultGrid"
        Me.ultGrid.Size = New System.Drawing.Size(909, 348)
        Me.ultGrid.TabIndex = 13
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.Location = New System.Drawing.Point(869, 389)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(52, 23)
        Me.btnCancel.TabIndex = 24
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.Location = New System.Drawing.Point(202, 19)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(152, 12)
        Me.Label1.TabIndex = 25
        Me.Label1.Text = "（削除＝行選択＋Delキー）"
        '
        'btnHelp
        '
        Me.btnHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnHelp.Location = New System.Drawing.Point(850, 5)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(71, 24)
        Me.btnHelp.TabIndex = 104
        Me.btnHelp.Text = "Help"
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(933, 424)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnRun)
        Me.Controls.Add(Me.btnTatamu)
        Me.Controls.Add(Me.btnGroupAdd)
        Me.Controls.Add(Me.btnScriptMaker)
        Me.Controls.Add(Me.txtScript)
        Me.Controls.Add(Me.btnConditionAdd)
        Me.Controls.Add(Me.btnGroupSubtract)
        Me.Controls.Add(Me.btnTenkai)
        Me.Controls.Add(Me.btnConditionSubtract)
        Me.Controls.Add(Me.ultGrid)
        Me.Icon = CType(ComponentResourceManager.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "行選択"
        Me.myPopMenu.ResumeLayout(False)
        CType(Me.ultDataSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ultGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnRun As System.Windows.Forms.Button
    Friend WithEvents btnGroupSubtract As System.Windows.Forms.Button
    Friend WithEvents txtScript As System.Windows.Forms.TextBox
    Friend WithEvents btnScriptMaker As System.Windows.Forms.Button
    Friend WithEvents btnTatamu As System.Windows.Forms.Button
    Friend WithEvents btnGroupAdd As System.Windows.Forms.Button
    Friend WithEvents btnConditionAdd As System.Windows.Forms.Button
    Friend WithEvents btnConditionSubtract As System.Windows.Forms.Button
    Friend WithEvents myPopMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents menuItemGroupAdd As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuItemGroupSubtract As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuItemConditionAdd As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuItemConditionSubtract As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnTenkai As System.Windows.Forms.Button
    Friend WithEvents ultDataSource As Infragistics.Win.UltraWinDataSource.UltraDataSource
    Friend WithEvents ultGrid As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnHelp As System.Windows.Forms.Button
End Class
