<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form は dispose をオーバーライドして、コンポーネントの一覧をクリーンアップします。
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        PictureBox1 = New PictureBox()
        dgvNodes = New DataGridView()
        dgvElements = New DataGridView()
        dgvMaterials = New DataGridView()
        dgvSupports = New DataGridView()
        dgvLoads = New DataGridView()
        TabControl1 = New TabControl()
        TabPage1 = New TabPage()
        TabPage2 = New TabPage()
        TabPage3 = New TabPage()
        TabPage4 = New TabPage()
        TabPage5 = New TabPage()
        MenuStrip1 = New MenuStrip()
        ファイルToolStripMenuItem = New ToolStripMenuItem()
        読み込みToolStripMenuItem = New ToolStripMenuItem()
        書き出しToolStripMenuItem = New ToolStripMenuItem()
        終了ToolStripMenuItem = New ToolStripMenuItem()
        FEMファイルToolStripMenuItem = New ToolStripMenuItem()
        出力ToolStripMenuItem = New ToolStripMenuItem()
        再描画ToolStripMenuItem = New ToolStripMenuItem()
        再描画ToolStripMenuItem1 = New ToolStripMenuItem()
        VersionToolStripMenuItem = New ToolStripMenuItem()
        VersionToolStripMenuItem1 = New ToolStripMenuItem()
        SaveFileDialog1 = New SaveFileDialog()
        新規作成ToolStripMenuItem = New ToolStripMenuItem()
        CType(PictureBox1, ComponentModel.ISupportInitialize).BeginInit()
        CType(dgvNodes, ComponentModel.ISupportInitialize).BeginInit()
        CType(dgvElements, ComponentModel.ISupportInitialize).BeginInit()
        CType(dgvMaterials, ComponentModel.ISupportInitialize).BeginInit()
        CType(dgvSupports, ComponentModel.ISupportInitialize).BeginInit()
        CType(dgvLoads, ComponentModel.ISupportInitialize).BeginInit()
        TabControl1.SuspendLayout()
        TabPage1.SuspendLayout()
        TabPage2.SuspendLayout()
        TabPage3.SuspendLayout()
        TabPage4.SuspendLayout()
        TabPage5.SuspendLayout()
        MenuStrip1.SuspendLayout()
        SuspendLayout()
        ' 
        ' PictureBox1
        ' 
        PictureBox1.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        PictureBox1.BackColor = SystemColors.ButtonHighlight
        PictureBox1.Location = New Point(529, 82)
        PictureBox1.Name = "PictureBox1"
        PictureBox1.Size = New Size(578, 539)
        PictureBox1.TabIndex = 0
        PictureBox1.TabStop = False
        ' 
        ' dgvNodes
        ' 
        dgvNodes.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        dgvNodes.Location = New Point(0, 0)
        dgvNodes.Name = "dgvNodes"
        dgvNodes.Size = New Size(346, 272)
        dgvNodes.TabIndex = 1
        ' 
        ' dgvElements
        ' 
        dgvElements.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        dgvElements.Location = New Point(3, 0)
        dgvElements.Name = "dgvElements"
        dgvElements.Size = New Size(452, 150)
        dgvElements.TabIndex = 2
        ' 
        ' dgvMaterials
        ' 
        dgvMaterials.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        dgvMaterials.Location = New Point(3, 3)
        dgvMaterials.Name = "dgvMaterials"
        dgvMaterials.Size = New Size(516, 146)
        dgvMaterials.TabIndex = 3
        ' 
        ' dgvSupports
        ' 
        dgvSupports.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        dgvSupports.Location = New Point(0, 0)
        dgvSupports.Name = "dgvSupports"
        dgvSupports.Size = New Size(536, 212)
        dgvSupports.TabIndex = 4
        ' 
        ' dgvLoads
        ' 
        dgvLoads.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        dgvLoads.Dock = DockStyle.Fill
        dgvLoads.Location = New Point(3, 3)
        dgvLoads.Name = "dgvLoads"
        dgvLoads.Size = New Size(455, 272)
        dgvLoads.TabIndex = 5
        ' 
        ' TabControl1
        ' 
        TabControl1.Controls.Add(TabPage1)
        TabControl1.Controls.Add(TabPage2)
        TabControl1.Controls.Add(TabPage3)
        TabControl1.Controls.Add(TabPage4)
        TabControl1.Controls.Add(TabPage5)
        TabControl1.Location = New Point(12, 58)
        TabControl1.Name = "TabControl1"
        TabControl1.SelectedIndex = 0
        TabControl1.Size = New Size(469, 306)
        TabControl1.TabIndex = 6
        ' 
        ' TabPage1
        ' 
        TabPage1.Controls.Add(dgvNodes)
        TabPage1.Location = New Point(4, 24)
        TabPage1.Name = "TabPage1"
        TabPage1.Padding = New Padding(3)
        TabPage1.Size = New Size(461, 278)
        TabPage1.TabIndex = 0
        TabPage1.Text = "節点データ"
        TabPage1.UseVisualStyleBackColor = True
        ' 
        ' TabPage2
        ' 
        TabPage2.Controls.Add(dgvElements)
        TabPage2.Location = New Point(4, 24)
        TabPage2.Name = "TabPage2"
        TabPage2.Padding = New Padding(3)
        TabPage2.Size = New Size(461, 278)
        TabPage2.TabIndex = 1
        TabPage2.Text = "要素データ"
        TabPage2.UseVisualStyleBackColor = True
        ' 
        ' TabPage3
        ' 
        TabPage3.Controls.Add(dgvMaterials)
        TabPage3.Location = New Point(4, 24)
        TabPage3.Name = "TabPage3"
        TabPage3.Padding = New Padding(3)
        TabPage3.Size = New Size(461, 278)
        TabPage3.TabIndex = 2
        TabPage3.Text = "材料データ"
        TabPage3.UseVisualStyleBackColor = True
        ' 
        ' TabPage4
        ' 
        TabPage4.Controls.Add(dgvSupports)
        TabPage4.Location = New Point(4, 24)
        TabPage4.Name = "TabPage4"
        TabPage4.Padding = New Padding(3)
        TabPage4.Size = New Size(461, 278)
        TabPage4.TabIndex = 3
        TabPage4.Text = "拘束データ"
        TabPage4.UseVisualStyleBackColor = True
        ' 
        ' TabPage5
        ' 
        TabPage5.Controls.Add(dgvLoads)
        TabPage5.Location = New Point(4, 24)
        TabPage5.Name = "TabPage5"
        TabPage5.Padding = New Padding(3)
        TabPage5.Size = New Size(461, 278)
        TabPage5.TabIndex = 4
        TabPage5.Text = "荷重データ"
        TabPage5.UseVisualStyleBackColor = True
        ' 
        ' MenuStrip1
        ' 
        MenuStrip1.Items.AddRange(New ToolStripItem() {ファイルToolStripMenuItem, FEMファイルToolStripMenuItem, 再描画ToolStripMenuItem, VersionToolStripMenuItem})
        MenuStrip1.Location = New Point(0, 0)
        MenuStrip1.Name = "MenuStrip1"
        MenuStrip1.Size = New Size(1161, 24)
        MenuStrip1.TabIndex = 7
        MenuStrip1.Text = "MenuStrip1"
        ' 
        ' ファイルToolStripMenuItem
        ' 
        ファイルToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {新規作成ToolStripMenuItem, 読み込みToolStripMenuItem, 書き出しToolStripMenuItem, 終了ToolStripMenuItem})
        ファイルToolStripMenuItem.Name = "ファイルToolStripMenuItem"
        ファイルToolStripMenuItem.Size = New Size(53, 20)
        ファイルToolStripMenuItem.Text = "ファイル"
        ' 
        ' 読み込みToolStripMenuItem
        ' 
        読み込みToolStripMenuItem.Name = "読み込みToolStripMenuItem"
        読み込みToolStripMenuItem.Size = New Size(180, 22)
        読み込みToolStripMenuItem.Text = "読み込み"
        ' 
        ' 書き出しToolStripMenuItem
        ' 
        書き出しToolStripMenuItem.Name = "書き出しToolStripMenuItem"
        書き出しToolStripMenuItem.Size = New Size(180, 22)
        書き出しToolStripMenuItem.Text = "書き出し"
        ' 
        ' 終了ToolStripMenuItem
        ' 
        終了ToolStripMenuItem.Name = "終了ToolStripMenuItem"
        終了ToolStripMenuItem.Size = New Size(180, 22)
        終了ToolStripMenuItem.Text = "終了"
        ' 
        ' FEMファイルToolStripMenuItem
        ' 
        FEMファイルToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {出力ToolStripMenuItem})
        FEMファイルToolStripMenuItem.Name = "FEMファイルToolStripMenuItem"
        FEMファイルToolStripMenuItem.Size = New Size(76, 20)
        FEMファイルToolStripMenuItem.Text = "FEMファイル"
        ' 
        ' 出力ToolStripMenuItem
        ' 
        出力ToolStripMenuItem.Name = "出力ToolStripMenuItem"
        出力ToolStripMenuItem.Size = New Size(98, 22)
        出力ToolStripMenuItem.Text = "出力"
        ' 
        ' 再描画ToolStripMenuItem
        ' 
        再描画ToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {再描画ToolStripMenuItem1})
        再描画ToolStripMenuItem.Name = "再描画ToolStripMenuItem"
        再描画ToolStripMenuItem.Size = New Size(55, 20)
        再描画ToolStripMenuItem.Text = "再描画"
        ' 
        ' 再描画ToolStripMenuItem1
        ' 
        再描画ToolStripMenuItem1.Name = "再描画ToolStripMenuItem1"
        再描画ToolStripMenuItem1.Size = New Size(110, 22)
        再描画ToolStripMenuItem1.Text = "再描画"
        ' 
        ' VersionToolStripMenuItem
        ' 
        VersionToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {VersionToolStripMenuItem1})
        VersionToolStripMenuItem.Name = "VersionToolStripMenuItem"
        VersionToolStripMenuItem.Size = New Size(57, 20)
        VersionToolStripMenuItem.Text = "Version"
        ' 
        ' VersionToolStripMenuItem1
        ' 
        VersionToolStripMenuItem1.Name = "VersionToolStripMenuItem1"
        VersionToolStripMenuItem1.Size = New Size(112, 22)
        VersionToolStripMenuItem1.Text = "Version"
        ' 
        ' 新規作成ToolStripMenuItem
        ' 
        新規作成ToolStripMenuItem.Name = "新規作成ToolStripMenuItem"
        新規作成ToolStripMenuItem.Size = New Size(180, 22)
        新規作成ToolStripMenuItem.Text = "新規作成"
        ' 
        ' Form1
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(1161, 686)
        Controls.Add(TabControl1)
        Controls.Add(PictureBox1)
        Controls.Add(MenuStrip1)
        MainMenuStrip = MenuStrip1
        Name = "Form1"
        StartPosition = FormStartPosition.CenterScreen
        Text = "Rm2DEditor100"
        CType(PictureBox1, ComponentModel.ISupportInitialize).EndInit()
        CType(dgvNodes, ComponentModel.ISupportInitialize).EndInit()
        CType(dgvElements, ComponentModel.ISupportInitialize).EndInit()
        CType(dgvMaterials, ComponentModel.ISupportInitialize).EndInit()
        CType(dgvSupports, ComponentModel.ISupportInitialize).EndInit()
        CType(dgvLoads, ComponentModel.ISupportInitialize).EndInit()
        TabControl1.ResumeLayout(False)
        TabPage1.ResumeLayout(False)
        TabPage2.ResumeLayout(False)
        TabPage3.ResumeLayout(False)
        TabPage4.ResumeLayout(False)
        TabPage5.ResumeLayout(False)
        MenuStrip1.ResumeLayout(False)
        MenuStrip1.PerformLayout()
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents dgvNodes As DataGridView
    Friend WithEvents dgvElements As DataGridView
    Friend WithEvents dgvMaterials As DataGridView
    Friend WithEvents dgvSupports As DataGridView
    Friend WithEvents dgvLoads As DataGridView
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents TabPage3 As TabPage
    Friend WithEvents TabPage4 As TabPage
    Friend WithEvents TabPage5 As TabPage
    Friend WithEvents MenuStrip1 As MenuStrip
    Friend WithEvents ファイルToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents 読み込みToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents 書き出しToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents 終了ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents FEMファイルToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents VersionToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents VersionToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents 出力ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SaveFileDialog1 As SaveFileDialog
    Friend WithEvents 再描画ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents 再描画ToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents 新規作成ToolStripMenuItem As ToolStripMenuItem
End Class
