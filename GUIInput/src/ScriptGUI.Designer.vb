Partial Public Class ScriptGUI
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更してください。  
    'コード エディタを使って変更しないでください。
    Friend WithEvents OKBt As Infragistics.Win.Misc.UltraButton
    Friend WithEvents CancelBt As Infragistics.Win.Misc.UltraButton
    Friend WithEvents TabControl1 As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Friend WithEvents UltraTabSharedControlsPage1 As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
    Friend WithEvents ErrorLabel As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ScriptGUI))
        Me.OKBt = New Infragistics.Win.Misc.UltraButton
        Me.CancelBt = New Infragistics.Win.Misc.UltraButton
        Me.TabControl1 = New Infragistics.Win.UltraWinTabControl.UltraTabControl
        Me.UltraTabSharedControlsPage1 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
        Me.ErrorLabel = New System.Windows.Forms.Label
        CType(Me.TabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.SuspendLayout()
        '
        'OKBt
        '
        Me.OKBt.Location = New System.Drawing.Point(144, 240)
        Me.OKBt.Name = "OKBt"
        Me.OKBt.Size = New System.Drawing.Size(64, 32)
        Me.OKBt.TabIndex = 4
        Me.OKBt.Text = "OK"
        '
        'CancelBt
        '
        Me.CancelBt.Location = New System.Drawing.Point(224, 240)
        Me.CancelBt.Name = "CancelBt"
        Me.CancelBt.Size = New System.Drawing.Size(64, 32)
        Me.CancelBt.TabIndex = 5
        Me.CancelBt.Text = "Cancel"
        '
        'TabControl1
        '
        Appearance2.AlphaLevel = CType(168, Short)
        Appearance2.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Appearance2.BackColorAlpha = Infragistics.Win.Alpha.Opaque
        Appearance2.BackColorDisabled = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Appearance2.BackColorDisabled2 = System.Drawing.SystemColors.Control
        Appearance2.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Appearance2.BackHatchStyle = Infragistics.Win.BackHatchStyle.Vertical
        Me.TabControl1.ActiveTabAppearance = Appearance2
        Appearance1.BackColor = System.Drawing.SystemColors.Control
        Appearance1.BackColor2 = System.Drawing.SystemColors.Control
        Me.TabControl1.Appearance = Appearance1
        Me.TabControl1.BackColor = System.Drawing.SystemColors.Control
        Me.TabControl1.Controls.Add(Me.UltraTabSharedControlsPage1)
        Me.TabControl1.Location = New System.Drawing.Point(74, 68)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SharedControlsPage = Me.UltraTabSharedControlsPage1
        Me.TabControl1.Size = New System.Drawing.Size(200, 100)
        Me.TabControl1.TabIndex = 6
        Me.TabControl1.TabsPerRow = 4
        Me.TabControl1.ViewStyle = Infragistics.Win.UltraWinTabControl.ViewStyle.Standard
        '
        'UltraTabSharedControlsPage1
        '
        Me.UltraTabSharedControlsPage1.Location = New System.Drawing.Point(2, 21)
        Me.UltraTabSharedControlsPage1.Name = "UltraTabSharedControlsPage1"
        Me.UltraTabSharedControlsPage1.Size = New System.Drawing.Size(196, 77)
        '
        'ErrorLabel
        '
        Me.ErrorLabel.AutoSize = True
        Me.ErrorLabel.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ErrorLabel.ForeColor = System.Drawing.Color.Crimson
        Me.ErrorLabel.Location = New System.Drawing.Point(16, 248)
        Me.ErrorLabel.Name = "ErrorLabel"
        Me.ErrorLabel.Size = New System.Drawing.Size(0, 13)
        Me.ErrorLabel.TabIndex = 7
        '
        'ScriptGUI
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(382, 356)
        Me.Controls.Add(Me.ErrorLabel)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.CancelBt)
        Me.Controls.Add(Me.OKBt)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(350, 250)
        Me.Name = "ScriptGUI"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "スクリプト  -パラメータ設定-"
        Me.TopMost = True
        CType(Me.TabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
