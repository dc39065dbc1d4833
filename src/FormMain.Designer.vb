<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormMain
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

        '注意: 以下のプロシージャは Windows フォーム デザイナで必要です。
        'Windows フォーム デザイナを使用して変更できます。  
        'コード エディタを使って変更しないでください。
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormMain))
        Me.btnClose = New System.Windows.Forms.Button
        Me.picScreen = New System.Windows.Forms.PictureBox
        Me.btnSmall = New System.Windows.Forms.Button
        Me.btnMenu = New System.Windows.Forms.Button
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmScreenShot = New System.Windows.Forms.ToolStripMenuItem
        Me.tsmSShotForm = New System.Windows.Forms.ToolStripMenuItem
        Me.tsmSShotMainScreen = New System.Windows.Forms.ToolStripMenuItem
        Me.tsmGrpCopy = New System.Windows.Forms.ToolStripMenuItem
        Me.tsmCopyTree = New System.Windows.Forms.ToolStripMenuItem
        Me.tsmCopyPollen = New System.Windows.Forms.ToolStripMenuItem
        Me.tsmCopyNose = New System.Windows.Forms.ToolStripMenuItem
        Me.tsmCopyNet = New System.Windows.Forms.ToolStripMenuItem
        Me.tsmCopyBattery = New System.Windows.Forms.ToolStripMenuItem
        Me.tsmCopySpark = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.tsmQuit = New System.Windows.Forms.ToolStripMenuItem
        Me.picTitleBar = New System.Windows.Forms.PictureBox
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.tmrStarter = New System.Windows.Forms.Timer(Me.components)
        CType(Me.picScreen, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip1.SuspendLayout()
        CType(Me.picTitleBar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.BackColor = System.Drawing.Color.Red
        Me.btnClose.FlatAppearance.BorderSize = 2
        Me.btnClose.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.btnClose.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.btnClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnClose.Font = New System.Drawing.Font("Marlett", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.btnClose.ForeColor = System.Drawing.Color.White
        Me.btnClose.Location = New System.Drawing.Point(267, 241)
        Me.btnClose.Margin = New System.Windows.Forms.Padding(1)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(23, 23)
        Me.btnClose.TabIndex = 0
        Me.btnClose.TabStop = False
        Me.btnClose.Text = "r"
        Me.ToolTip1.SetToolTip(Me.btnClose, "閉じる")
        Me.btnClose.UseVisualStyleBackColor = False
        '
        'picScreen
        '
        Me.picScreen.BackColor = System.Drawing.Color.Black
        Me.picScreen.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picScreen.Location = New System.Drawing.Point(0, 0)
        Me.picScreen.Name = "picScreen"
        Me.picScreen.Size = New System.Drawing.Size(265, 266)
        Me.picScreen.TabIndex = 2
        Me.picScreen.TabStop = False
        '
        'btnSmall
        '
        Me.btnSmall.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSmall.BackColor = System.Drawing.Color.Red
        Me.btnSmall.FlatAppearance.BorderSize = 2
        Me.btnSmall.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.btnSmall.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.btnSmall.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSmall.Font = New System.Drawing.Font("Marlett", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.btnSmall.ForeColor = System.Drawing.Color.White
        Me.btnSmall.Location = New System.Drawing.Point(267, 216)
        Me.btnSmall.Margin = New System.Windows.Forms.Padding(1)
        Me.btnSmall.Name = "btnSmall"
        Me.btnSmall.Size = New System.Drawing.Size(23, 23)
        Me.btnSmall.TabIndex = 1
        Me.btnSmall.TabStop = False
        Me.btnSmall.Text = "0"
        Me.ToolTip1.SetToolTip(Me.btnSmall, "最小化")
        Me.btnSmall.UseVisualStyleBackColor = False
        '
        'btnMenu
        '
        Me.btnMenu.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnMenu.BackColor = System.Drawing.Color.Orange
        Me.btnMenu.FlatAppearance.BorderSize = 2
        Me.btnMenu.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.btnMenu.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.btnMenu.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnMenu.Font = New System.Drawing.Font("Marlett", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.btnMenu.ForeColor = System.Drawing.Color.White
        Me.btnMenu.Location = New System.Drawing.Point(267, 189)
        Me.btnMenu.Margin = New System.Windows.Forms.Padding(1, 1, 1, 3)
        Me.btnMenu.Name = "btnMenu"
        Me.btnMenu.Size = New System.Drawing.Size(23, 23)
        Me.btnMenu.TabIndex = 2
        Me.btnMenu.TabStop = False
        Me.btnMenu.Text = "6"
        Me.ToolTip1.SetToolTip(Me.btnMenu, "メニュー")
        Me.btnMenu.UseVisualStyleBackColor = False
        Me.btnMenu.Visible = False
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmScreenShot, Me.tsmGrpCopy, Me.ToolStripSeparator1, Me.tsmQuit})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.ShowImageMargin = False
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(124, 76)
        '
        'tsmScreenShot
        '
        Me.tsmScreenShot.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmSShotForm, Me.tsmSShotMainScreen})
        Me.tsmScreenShot.Name = "tsmScreenShot"
        Me.tsmScreenShot.Size = New System.Drawing.Size(123, 22)
        Me.tsmScreenShot.Text = "スクリーン ショット"
        '
        'tsmSShotForm
        '
        Me.tsmSShotForm.Name = "tsmSShotForm"
        Me.tsmSShotForm.Size = New System.Drawing.Size(153, 22)
        Me.tsmSShotForm.Text = "フォーム"
        '
        'tsmSShotMainScreen
        '
        Me.tsmSShotMainScreen.Name = "tsmSShotMainScreen"
        Me.tsmSShotMainScreen.Size = New System.Drawing.Size(153, 22)
        Me.tsmSShotMainScreen.Text = "PicScreen.Image"
        '
        'tsmGrpCopy
        '
        Me.tsmGrpCopy.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmCopyTree, Me.tsmCopyPollen, Me.tsmCopyNose, Me.tsmCopyNet, Me.tsmCopyBattery, Me.tsmCopySpark})
        Me.tsmGrpCopy.Name = "tsmGrpCopy"
        Me.tsmGrpCopy.Size = New System.Drawing.Size(123, 22)
        Me.tsmGrpCopy.Text = "グラフィック"
        '
        'tsmCopyTree
        '
        Me.tsmCopyTree.Name = "tsmCopyTree"
        Me.tsmCopyTree.Size = New System.Drawing.Size(128, 22)
        Me.tsmCopyTree.Text = "木"
        '
        'tsmCopyPollen
        '
        Me.tsmCopyPollen.Name = "tsmCopyPollen"
        Me.tsmCopyPollen.Size = New System.Drawing.Size(128, 22)
        Me.tsmCopyPollen.Text = "花粉"
        '
        'tsmCopyNose
        '
        Me.tsmCopyNose.Name = "tsmCopyNose"
        Me.tsmCopyNose.Size = New System.Drawing.Size(128, 22)
        Me.tsmCopyNose.Text = "鼻"
        '
        'tsmCopyNet
        '
        Me.tsmCopyNet.Name = "tsmCopyNet"
        Me.tsmCopyNet.Size = New System.Drawing.Size(128, 22)
        Me.tsmCopyNet.Text = "網"
        '
        'tsmCopyBattery
        '
        Me.tsmCopyBattery.Name = "tsmCopyBattery"
        Me.tsmCopyBattery.Size = New System.Drawing.Size(128, 22)
        Me.tsmCopyBattery.Text = "バッテリー"
        '
        'tsmCopySpark
        '
        Me.tsmCopySpark.Name = "tsmCopySpark"
        Me.tsmCopySpark.Size = New System.Drawing.Size(128, 22)
        Me.tsmCopySpark.Text = "放電の火花"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(120, 6)
        '
        'tsmQuit
        '
        Me.tsmQuit.Name = "tsmQuit"
        Me.tsmQuit.Size = New System.Drawing.Size(123, 22)
        Me.tsmQuit.Text = "終了"
        '
        'picTitleBar
        '
        Me.picTitleBar.Dock = System.Windows.Forms.DockStyle.Right
        Me.picTitleBar.Location = New System.Drawing.Point(265, 0)
        Me.picTitleBar.Name = "picTitleBar"
        Me.picTitleBar.Size = New System.Drawing.Size(27, 266)
        Me.picTitleBar.TabIndex = 5
        Me.picTitleBar.TabStop = False
        '
        'tmrStarter
        '
        Me.tmrStarter.Interval = 1500
        '
        'FormMain
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(292, 266)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnSmall)
        Me.Controls.Add(Me.btnMenu)
        Me.Controls.Add(Me.picScreen)
        Me.Controls.Add(Me.picTitleBar)
        Me.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "FormMain"
        Me.Text = "(有)鼻腔防衛網元組合"
        CType(Me.picScreen, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip1.ResumeLayout(False)
        CType(Me.picTitleBar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents picScreen As System.Windows.Forms.PictureBox
    Friend WithEvents btnSmall As System.Windows.Forms.Button
    Friend WithEvents btnMenu As System.Windows.Forms.Button
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmScreenShot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmSShotForm As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmSShotMainScreen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmQuit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmGrpCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmCopyTree As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmCopyPollen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmCopyNose As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmCopyNet As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents picTitleBar As System.Windows.Forms.PictureBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents tsmCopyBattery As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmCopySpark As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tmrStarter As System.Windows.Forms.Timer

End Class
