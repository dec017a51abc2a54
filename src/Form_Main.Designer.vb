<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_Main
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form_Main))
        Me.PicScreen = New System.Windows.Forms.PictureBox()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.TestToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ScreenShotToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MainToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GraphicToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BackToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.CupToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LidToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.SteamToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.PotToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PushButtonToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HandleToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HotWaterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.TimerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RailToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GearLToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GearSToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.LipToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToothToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TongueToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.NoodleToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.NarutoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.ThermometerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.FloorclothToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StainToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Drop1ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Drop2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.HasiToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.KaminariMonPieceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.KaminariMonRingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator()
        Me.MouseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MouseGrindToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MouseLPushToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MouseRPushToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MouseRoolToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.PicScreen, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PicScreen
        '
        Me.PicScreen.BackColor = System.Drawing.SystemColors.Control
        Me.PicScreen.Location = New System.Drawing.Point(12, 27)
        Me.PicScreen.Name = "PicScreen"
        Me.PicScreen.Size = New System.Drawing.Size(100, 50)
        Me.PicScreen.TabIndex = 0
        Me.PicScreen.TabStop = False
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TestToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(294, 24)
        Me.MenuStrip1.TabIndex = 1
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'TestToolStripMenuItem
        '
        Me.TestToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ScreenShotToolStripMenuItem})
        Me.TestToolStripMenuItem.Name = "TestToolStripMenuItem"
        Me.TestToolStripMenuItem.Size = New System.Drawing.Size(40, 20)
        Me.TestToolStripMenuItem.Text = "Test"
        '
        'ScreenShotToolStripMenuItem
        '
        Me.ScreenShotToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MainToolStripMenuItem, Me.GraphicToolStripMenuItem})
        Me.ScreenShotToolStripMenuItem.Name = "ScreenShotToolStripMenuItem"
        Me.ScreenShotToolStripMenuItem.Size = New System.Drawing.Size(129, 22)
        Me.ScreenShotToolStripMenuItem.Text = "ScreenShot"
        '
        'MainToolStripMenuItem
        '
        Me.MainToolStripMenuItem.Name = "MainToolStripMenuItem"
        Me.MainToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.MainToolStripMenuItem.Size = New System.Drawing.Size(159, 22)
        Me.MainToolStripMenuItem.Text = "PicScreen"
        '
        'GraphicToolStripMenuItem
        '
        Me.GraphicToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BackToolStripMenuItem, Me.ToolStripSeparator1, Me.CupToolStripMenuItem, Me.LidToolStripMenuItem, Me.ToolStripSeparator2, Me.SteamToolStripMenuItem, Me.ToolStripSeparator3, Me.PotToolStripMenuItem, Me.PushButtonToolStripMenuItem, Me.HandleToolStripMenuItem, Me.HotWaterToolStripMenuItem, Me.ToolStripSeparator4, Me.TimerToolStripMenuItem, Me.RailToolStripMenuItem, Me.RingToolStripMenuItem, Me.GearLToolStripMenuItem, Me.GearSToolStripMenuItem, Me.ToolStripSeparator5, Me.LipToolStripMenuItem, Me.ToothToolStripMenuItem, Me.TongueToolStripMenuItem, Me.ToolStripSeparator6, Me.NoodleToolStripMenuItem, Me.ToolStripSeparator7, Me.NarutoToolStripMenuItem, Me.ToolStripSeparator8, Me.ThermometerToolStripMenuItem, Me.ToolStripSeparator9, Me.FloorclothToolStripMenuItem, Me.StainToolStripMenuItem, Me.Drop1ToolStripMenuItem, Me.Drop2ToolStripMenuItem, Me.ToolStripSeparator10, Me.HasiToolStripMenuItem, Me.ToolStripSeparator11, Me.KaminariMonPieceToolStripMenuItem, Me.KaminariMonRingToolStripMenuItem, Me.ToolStripSeparator12, Me.MouseToolStripMenuItem, Me.MouseGrindToolStripMenuItem, Me.MouseLPushToolStripMenuItem, Me.MouseRPushToolStripMenuItem, Me.MouseRoolToolStripMenuItem})
        Me.GraphicToolStripMenuItem.Name = "GraphicToolStripMenuItem"
        Me.GraphicToolStripMenuItem.Size = New System.Drawing.Size(159, 22)
        Me.GraphicToolStripMenuItem.Text = "BackPage"
        '
        'BackToolStripMenuItem
        '
        Me.BackToolStripMenuItem.Name = "BackToolStripMenuItem"
        Me.BackToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.BackToolStripMenuItem.Tag = "Back/0"
        Me.BackToolStripMenuItem.Text = "背景"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(134, 6)
        '
        'CupToolStripMenuItem
        '
        Me.CupToolStripMenuItem.Name = "CupToolStripMenuItem"
        Me.CupToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.CupToolStripMenuItem.Tag = "Cup/0"
        Me.CupToolStripMenuItem.Text = "カップ"
        '
        'LidToolStripMenuItem
        '
        Me.LidToolStripMenuItem.Name = "LidToolStripMenuItem"
        Me.LidToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.LidToolStripMenuItem.Tag = "Cup/1"
        Me.LidToolStripMenuItem.Text = "蓋"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(134, 6)
        '
        'SteamToolStripMenuItem
        '
        Me.SteamToolStripMenuItem.Name = "SteamToolStripMenuItem"
        Me.SteamToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.SteamToolStripMenuItem.Tag = "Steam/0"
        Me.SteamToolStripMenuItem.Text = "湯気"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(134, 6)
        '
        'PotToolStripMenuItem
        '
        Me.PotToolStripMenuItem.Name = "PotToolStripMenuItem"
        Me.PotToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.PotToolStripMenuItem.Tag = "Pot/0"
        Me.PotToolStripMenuItem.Text = "ポット"
        '
        'PushButtonToolStripMenuItem
        '
        Me.PushButtonToolStripMenuItem.Name = "PushButtonToolStripMenuItem"
        Me.PushButtonToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.PushButtonToolStripMenuItem.Tag = "Pot/1"
        Me.PushButtonToolStripMenuItem.Text = "加圧ボタン"
        '
        'HandleToolStripMenuItem
        '
        Me.HandleToolStripMenuItem.Name = "HandleToolStripMenuItem"
        Me.HandleToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.HandleToolStripMenuItem.Tag = "Pot/2"
        Me.HandleToolStripMenuItem.Text = "取っ手"
        '
        'HotWaterToolStripMenuItem
        '
        Me.HotWaterToolStripMenuItem.Name = "HotWaterToolStripMenuItem"
        Me.HotWaterToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.HotWaterToolStripMenuItem.Tag = "Pot/3"
        Me.HotWaterToolStripMenuItem.Text = "お湯"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(134, 6)
        '
        'TimerToolStripMenuItem
        '
        Me.TimerToolStripMenuItem.Name = "TimerToolStripMenuItem"
        Me.TimerToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.TimerToolStripMenuItem.Tag = "Timer/0"
        Me.TimerToolStripMenuItem.Text = "タイマー"
        '
        'RailToolStripMenuItem
        '
        Me.RailToolStripMenuItem.Name = "RailToolStripMenuItem"
        Me.RailToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.RailToolStripMenuItem.Tag = "Timer/1"
        Me.RailToolStripMenuItem.Text = "レール"
        '
        'RingToolStripMenuItem
        '
        Me.RingToolStripMenuItem.Name = "RingToolStripMenuItem"
        Me.RingToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.RingToolStripMenuItem.Tag = "Timer/2"
        Me.RingToolStripMenuItem.Text = "輪"
        '
        'GearLToolStripMenuItem
        '
        Me.GearLToolStripMenuItem.Name = "GearLToolStripMenuItem"
        Me.GearLToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.GearLToolStripMenuItem.Tag = "Timer/3"
        Me.GearLToolStripMenuItem.Text = "歯車(大)"
        '
        'GearSToolStripMenuItem
        '
        Me.GearSToolStripMenuItem.Name = "GearSToolStripMenuItem"
        Me.GearSToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.GearSToolStripMenuItem.Tag = "Timer/4"
        Me.GearSToolStripMenuItem.Text = "歯車(小)"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(134, 6)
        '
        'LipToolStripMenuItem
        '
        Me.LipToolStripMenuItem.Name = "LipToolStripMenuItem"
        Me.LipToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.LipToolStripMenuItem.Tag = "Mouth/0"
        Me.LipToolStripMenuItem.Text = "唇"
        '
        'ToothToolStripMenuItem
        '
        Me.ToothToolStripMenuItem.Name = "ToothToolStripMenuItem"
        Me.ToothToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.ToothToolStripMenuItem.Tag = "Mouth/1"
        Me.ToothToolStripMenuItem.Text = "歯"
        '
        'TongueToolStripMenuItem
        '
        Me.TongueToolStripMenuItem.Name = "TongueToolStripMenuItem"
        Me.TongueToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.TongueToolStripMenuItem.Tag = "Mouth/2"
        Me.TongueToolStripMenuItem.Text = "舌"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(134, 6)
        '
        'NoodleToolStripMenuItem
        '
        Me.NoodleToolStripMenuItem.Name = "NoodleToolStripMenuItem"
        Me.NoodleToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.NoodleToolStripMenuItem.Tag = "Noodle/0"
        Me.NoodleToolStripMenuItem.Text = "麺（一括）"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(134, 6)
        '
        'NarutoToolStripMenuItem
        '
        Me.NarutoToolStripMenuItem.Name = "NarutoToolStripMenuItem"
        Me.NarutoToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.NarutoToolStripMenuItem.Tag = "Naruto/0"
        Me.NarutoToolStripMenuItem.Text = "なると"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(134, 6)
        '
        'ThermometerToolStripMenuItem
        '
        Me.ThermometerToolStripMenuItem.Name = "ThermometerToolStripMenuItem"
        Me.ThermometerToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.ThermometerToolStripMenuItem.Tag = "Thermometer/0"
        Me.ThermometerToolStripMenuItem.Text = "温度計"
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(134, 6)
        '
        'FloorclothToolStripMenuItem
        '
        Me.FloorclothToolStripMenuItem.Name = "FloorclothToolStripMenuItem"
        Me.FloorclothToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.FloorclothToolStripMenuItem.Tag = "Floorcloth/0"
        Me.FloorclothToolStripMenuItem.Text = "雑巾"
        '
        'StainToolStripMenuItem
        '
        Me.StainToolStripMenuItem.Name = "StainToolStripMenuItem"
        Me.StainToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.StainToolStripMenuItem.Tag = "Floorcloth/1"
        Me.StainToolStripMenuItem.Text = "染み込み"
        '
        'Drop1ToolStripMenuItem
        '
        Me.Drop1ToolStripMenuItem.Name = "Drop1ToolStripMenuItem"
        Me.Drop1ToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.Drop1ToolStripMenuItem.Tag = "Floorcloth/2"
        Me.Drop1ToolStripMenuItem.Text = "雫"
        '
        'Drop2ToolStripMenuItem
        '
        Me.Drop2ToolStripMenuItem.Name = "Drop2ToolStripMenuItem"
        Me.Drop2ToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.Drop2ToolStripMenuItem.Tag = "Floorcloth/3"
        Me.Drop2ToolStripMenuItem.Text = "雫（丸）"
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(134, 6)
        '
        'HasiToolStripMenuItem
        '
        Me.HasiToolStripMenuItem.Name = "HasiToolStripMenuItem"
        Me.HasiToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.HasiToolStripMenuItem.Tag = "Hasi/0"
        Me.HasiToolStripMenuItem.Text = "お箸"
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ToolStripSeparator11.Size = New System.Drawing.Size(134, 6)
        '
        'KaminariMonPieceToolStripMenuItem
        '
        Me.KaminariMonPieceToolStripMenuItem.Name = "KaminariMonPieceToolStripMenuItem"
        Me.KaminariMonPieceToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.KaminariMonPieceToolStripMenuItem.Tag = "KaminariMon/0"
        Me.KaminariMonPieceToolStripMenuItem.Text = "雷門（一片）"
        '
        'KaminariMonRingToolStripMenuItem
        '
        Me.KaminariMonRingToolStripMenuItem.Name = "KaminariMonRingToolStripMenuItem"
        Me.KaminariMonRingToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.KaminariMonRingToolStripMenuItem.Tag = "KaminariMon/1"
        Me.KaminariMonRingToolStripMenuItem.Text = "雷門（輪）"
        '
        'ToolStripSeparator12
        '
        Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
        Me.ToolStripSeparator12.Size = New System.Drawing.Size(134, 6)
        '
        'MouseToolStripMenuItem
        '
        Me.MouseToolStripMenuItem.Name = "MouseToolStripMenuItem"
        Me.MouseToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.MouseToolStripMenuItem.Tag = "Hint/0"
        Me.MouseToolStripMenuItem.Text = "マウス"
        '
        'MouseGrindToolStripMenuItem
        '
        Me.MouseGrindToolStripMenuItem.Name = "MouseGrindToolStripMenuItem"
        Me.MouseGrindToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.MouseGrindToolStripMenuItem.Tag = "Hint/1"
        Me.MouseGrindToolStripMenuItem.Text = "ぐるぐる"
        '
        'MouseLPushToolStripMenuItem
        '
        Me.MouseLPushToolStripMenuItem.Name = "MouseLPushToolStripMenuItem"
        Me.MouseLPushToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.MouseLPushToolStripMenuItem.Tag = "Hint/2"
        Me.MouseLPushToolStripMenuItem.Text = "左プッシュ"
        '
        'MouseRPushToolStripMenuItem
        '
        Me.MouseRPushToolStripMenuItem.Name = "MouseRPushToolStripMenuItem"
        Me.MouseRPushToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.MouseRPushToolStripMenuItem.Tag = "Hint/3"
        Me.MouseRPushToolStripMenuItem.Text = "右プッシュ"
        '
        'MouseRoolToolStripMenuItem
        '
        Me.MouseRoolToolStripMenuItem.Name = "MouseRoolToolStripMenuItem"
        Me.MouseRoolToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.MouseRoolToolStripMenuItem.Tag = "Hint/4"
        Me.MouseRoolToolStripMenuItem.Text = "ホイール回転"
        '
        'Form_Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(294, 268)
        Me.Controls.Add(Me.PicScreen)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "Form_Main"
        Me.Text = "Form_Main"
        CType(Me.PicScreen, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PicScreen As System.Windows.Forms.PictureBox
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents TestToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ScreenShotToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MainToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GraphicToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BackToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PotToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TimerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LipToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToothToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NoodleToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CupToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LidToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SteamToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NarutoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HandleToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HasiToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HotWaterToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PushButtonToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RailToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents KaminariMonPieceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents KaminariMonRingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Drop1ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Drop2ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FloorclothToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StainToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ThermometerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TongueToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GearLToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GearSToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator12 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MouseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MouseGrindToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MouseLPushToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MouseRPushToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MouseRoolToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
