<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmImgView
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

    'Windows フォーム デザイナーに必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーに必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New ComponentModel.Container()
        Timer1 = New Timer(components)
        ToolStripContainer1 = New ToolStripContainer()
        Panel2 = New Panel()
        chkPicture_SizeMode_Flg = New CheckBox()
        Label2 = New Label()
        Label1 = New Label()
        TrackBar1 = New TrackBar()
        Button3 = New Button()
        btnLeftTurn = New Button()
        Button1 = New Button()
        Button2 = New Button()
        Panel1 = New Panel()
        PictureBox1 = New PictureBox()
        MenuStrip1 = New MenuStrip()
        ファイルToolStripMenuItem = New ToolStripMenuItem()
        終了ToolStripMenuItem = New ToolStripMenuItem()
        設定ToolStripMenuItem = New ToolStripMenuItem()
        動作設定ToolStripMenuItem = New ToolStripMenuItem()
        optOutput_Sort_Flg0 = New ToolStripMenuItem()
        optOutput_Sort_Flg1 = New ToolStripMenuItem()
        optOutput_Sort_Flg2 = New ToolStripMenuItem()
        optOutput_Sort_Flg3 = New ToolStripMenuItem()
        Timer2 = New Timer(components)
        名前を付けて保存ToolStripMenuItem = New ToolStripMenuItem()
        ToolStripMenuItem1 = New ToolStripSeparator()
        ToolStripContainer1.ContentPanel.SuspendLayout()
        ToolStripContainer1.TopToolStripPanel.SuspendLayout()
        ToolStripContainer1.SuspendLayout()
        Panel2.SuspendLayout()
        CType(TrackBar1, ComponentModel.ISupportInitialize).BeginInit()
        Panel1.SuspendLayout()
        CType(PictureBox1, ComponentModel.ISupportInitialize).BeginInit()
        MenuStrip1.SuspendLayout()
        SuspendLayout()
        ' Timer1
        ' ToolStripContainer1
        ' ToolStripContainer1.ContentPanel
        ToolStripContainer1.ContentPanel.Controls.Add(Panel2)
        ToolStripContainer1.ContentPanel.Controls.Add(Panel1)
        ToolStripContainer1.ContentPanel.Size = New Size(582, 388)
        ToolStripContainer1.Dock = DockStyle.Fill
        ToolStripContainer1.Location = New Point(0, 0)
        ToolStripContainer1.Name = "ToolStripContainer1"
        ToolStripContainer1.Size = New Size(582, 412)
        ToolStripContainer1.TabIndex = 5
        ToolStripContainer1.Text = "ToolStripContainer1"
        ' ToolStripContainer1.TopToolStripPanel
        ToolStripContainer1.TopToolStripPanel.Controls.Add(MenuStrip1)
        ' Panel2
        Panel2.Controls.Add(chkPicture_SizeMode_Flg)
        Panel2.Controls.Add(Label2)
        Panel2.Controls.Add(Label1)
        Panel2.Controls.Add(TrackBar1)
        Panel2.Controls.Add(Button3)
        Panel2.Controls.Add(btnLeftTurn)
        Panel2.Controls.Add(Button1)
        Panel2.Controls.Add(Button2)
        Panel2.Location = New Point(50, 317)
        Panel2.Name = "Panel2"
        Panel2.Size = New Size(413, 40)
        Panel2.TabIndex = 5
        ' chkPicture_SizeMode_Flg
        chkPicture_SizeMode_Flg.Appearance = Appearance.Button
        chkPicture_SizeMode_Flg.Location = New Point(130, 10)
        chkPicture_SizeMode_Flg.Name = "chkPicture_SizeMode_Flg"
        chkPicture_SizeMode_Flg.Size = New Size(23, 23)
        chkPicture_SizeMode_Flg.TabIndex = 5
        chkPicture_SizeMode_Flg.Text = "□"
        chkPicture_SizeMode_Flg.UseVisualStyleBackColor = True
        ' Label2
        Label2.Font = New Font("MS UI Gothic", 14.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(128))
        Label2.Location = New Point(172, 10)
        Label2.Name = "Label2"
        Label2.Size = New Size(20, 20)
        Label2.TabIndex = 4
        Label2.Text = "-"
        ' Label1
        Label1.Font = New Font("MS UI Gothic", 14.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(128))
        Label1.Location = New Point(299, 10)
        Label1.Name = "Label1"
        Label1.Size = New Size(20, 20)
        Label1.TabIndex = 4
        Label1.Text = "+"
        ' TrackBar1
        TrackBar1.Location = New Point(189, 10)
        TrackBar1.Maximum = 400
        TrackBar1.Minimum = 25
        TrackBar1.Name = "TrackBar1"
        TrackBar1.Size = New Size(104, 45)
        TrackBar1.TabIndex = 3
        TrackBar1.TickFrequency = 25
        TrackBar1.Value = 100
        ' Button3
        Button3.BackColor = SystemColors.Control
        Button3.Location = New Point(101, 10)
        Button3.Name = "Button3"
        Button3.Size = New Size(23, 23)
        Button3.TabIndex = 2
        Button3.TabStop = False
        Button3.Text = "┓"
        Button3.UseVisualStyleBackColor = False
        ' btnLeftTurn
        btnLeftTurn.BackColor = SystemColors.Control
        btnLeftTurn.Location = New Point(72, 10)
        btnLeftTurn.Name = "btnLeftTurn"
        btnLeftTurn.Size = New Size(23, 23)
        btnLeftTurn.TabIndex = 2
        btnLeftTurn.TabStop = False
        btnLeftTurn.Text = "┏"
        btnLeftTurn.UseVisualStyleBackColor = False
        ' Button1
        Button1.Enabled = False
        Button1.Location = New Point(43, 10)
        Button1.Name = "Button1"
        Button1.Size = New Size(23, 23)
        Button1.TabIndex = 1
        Button1.TabStop = False
        Button1.Text = "→"
        Button1.UseVisualStyleBackColor = True
        ' Button2
        Button2.Enabled = False
        Button2.Location = New Point(14, 10)
        Button2.Name = "Button2"
        Button2.Size = New Size(23, 23)
        Button2.TabIndex = 1
        Button2.TabStop = False
        Button2.Text = "←"
        Button2.UseVisualStyleBackColor = True
        ' Panel1
        Panel1.AutoScroll = True
        Panel1.Controls.Add(PictureBox1)
        Panel1.Location = New Point(0, 0)
        Panel1.Name = "Panel1"
        Panel1.Size = New Size(391, 294)
        Panel1.TabIndex = 4
        ' PictureBox1
        PictureBox1.Location = New Point(0, 0)
        PictureBox1.Name = "PictureBox1"
        PictureBox1.Size = New Size(321, 241)
        PictureBox1.SizeMode = PictureBoxSizeMode.Zoom
        PictureBox1.TabIndex = 0
        PictureBox1.TabStop = False
        ' MenuStrip1
        MenuStrip1.Dock = DockStyle.None
        MenuStrip1.Items.AddRange(New ToolStripItem() {ファイルToolStripMenuItem, 設定ToolStripMenuItem})
        MenuStrip1.Location = New Point(0, 0)
        MenuStrip1.Name = "MenuStrip1"
        MenuStrip1.Size = New Size(582, 24)
        MenuStrip1.TabIndex = 6
        MenuStrip1.Text = "MenuStrip1"
        ' ファイルToolStripMenuItem
        ファイルToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {名前を付けて保存ToolStripMenuItem, ToolStripMenuItem1, 終了ToolStripMenuItem})
        ファイルToolStripMenuItem.Name = "ファイルToolStripMenuItem"
        ファイルToolStripMenuItem.Size = New Size(52, 20)
        ファイルToolStripMenuItem.Text = "ファイル"
        ' 終了ToolStripMenuItem
        終了ToolStripMenuItem.Name = "終了ToolStripMenuItem"
        終了ToolStripMenuItem.Size = New Size(161, 22)
        終了ToolStripMenuItem.Text = "終了"
        ' 設定ToolStripMenuItem
        設定ToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {動作設定ToolStripMenuItem})
        設定ToolStripMenuItem.Name = "設定ToolStripMenuItem"
        設定ToolStripMenuItem.Size = New Size(43, 20)
        設定ToolStripMenuItem.Text = "設定"
        ' 動作設定ToolStripMenuItem
        動作設定ToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {optOutput_Sort_Flg0, optOutput_Sort_Flg1, optOutput_Sort_Flg2, optOutput_Sort_Flg3})
        動作設定ToolStripMenuItem.Name = "動作設定ToolStripMenuItem"
        動作設定ToolStripMenuItem.Size = New Size(151, 22)
        動作設定ToolStripMenuItem.Text = "表示の並べ替え"
        ' optOutput_Sort_Flg0
        optOutput_Sort_Flg0.Name = "optOutput_Sort_Flg0"
        optOutput_Sort_Flg0.Size = New Size(134, 22)
        optOutput_Sort_Flg0.Text = "なし"
        ' optOutput_Sort_Flg1
        optOutput_Sort_Flg1.Name = "optOutput_Sort_Flg1"
        optOutput_Sort_Flg1.Size = New Size(134, 22)
        optOutput_Sort_Flg1.Text = "昇順"
        ' optOutput_Sort_Flg2
        optOutput_Sort_Flg2.Name = "optOutput_Sort_Flg2"
        optOutput_Sort_Flg2.Size = New Size(134, 22)
        optOutput_Sort_Flg2.Text = "降順"
        ' optOutput_Sort_Flg3
        optOutput_Sort_Flg3.Name = "optOutput_Sort_Flg3"
        optOutput_Sort_Flg3.Size = New Size(134, 22)
        optOutput_Sort_Flg3.Text = "更新日時順"
        ' Timer2
        Timer2.Interval = 10
        ' 名前を付けて保存ToolStripMenuItem
        名前を付けて保存ToolStripMenuItem.Name = "名前を付けて保存ToolStripMenuItem"
        名前を付けて保存ToolStripMenuItem.Size = New Size(161, 22)
        名前を付けて保存ToolStripMenuItem.Text = "名前を付けて保存"
        ' ToolStripMenuItem1
        ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        ToolStripMenuItem1.Size = New Size(158, 6)
        ' frmImgView
        AllowDrop = True
        AutoScaleDimensions = New SizeF(6F, 12F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(582, 412)
        Controls.Add(ToolStripContainer1)
        KeyPreview = True
        Name = "frmImgView"
        StartPosition = FormStartPosition.CenterScreen
        Text = "Form1"
        ToolStripContainer1.ContentPanel.ResumeLayout(False)
        ToolStripContainer1.TopToolStripPanel.ResumeLayout(False)
        ToolStripContainer1.TopToolStripPanel.PerformLayout()
        ToolStripContainer1.ResumeLayout(False)
        ToolStripContainer1.PerformLayout()
        Panel2.ResumeLayout(False)
        Panel2.PerformLayout()
        CType(TrackBar1, ComponentModel.ISupportInitialize).EndInit()
        Panel1.ResumeLayout(False)
        CType(PictureBox1, ComponentModel.ISupportInitialize).EndInit()
        MenuStrip1.ResumeLayout(False)
        MenuStrip1.PerformLayout()
        ResumeLayout(False)
    End Sub
    Friend WithEvents Timer1 As Timer
    Friend WithEvents ToolStripContainer1 As ToolStripContainer
    Friend WithEvents Panel1 As Panel
    Friend WithEvents btnLeftTurn As Button
    Friend WithEvents Button2 As Button
    Friend WithEvents Button1 As Button
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents MenuStrip1 As MenuStrip
    Friend WithEvents ファイルToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents 終了ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents 設定ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents 動作設定ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Timer2 As Timer
    Friend WithEvents Panel2 As Panel
    Friend WithEvents Button3 As Button
    Friend WithEvents TrackBar1 As TrackBar
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents chkPicture_SizeMode_Flg As CheckBox
    Friend WithEvents optOutput_Sort_Flg0 As ToolStripMenuItem
    Friend WithEvents optOutput_Sort_Flg1 As ToolStripMenuItem
    Friend WithEvents optOutput_Sort_Flg2 As ToolStripMenuItem
    Friend WithEvents optOutput_Sort_Flg3 As ToolStripMenuItem
    Friend WithEvents 名前を付けて保存ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As ToolStripSeparator
End Class
