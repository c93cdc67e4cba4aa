Imports System.Runtime.InteropServices 'DllImport

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Main
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Main))
        Me.p_Datalogger = New System.Windows.Forms.Panel
        Me.p_Settings = New System.Windows.Forms.Panel
        Me.lv_Record = New System.Windows.Forms.ListView
        Me.rtb_info2 = New System.Windows.Forms.RichTextBox
        Me.rtb_Info = New System.Windows.Forms.RichTextBox
        Me.ms_Menu = New System.Windows.Forms.MenuStrip
        Me.tsm_Function = New System.Windows.Forms.ToolStripMenuItem
        Me.tscb_Folder = New System.Windows.Forms.ToolStripComboBox
        Me.lv_FAT = New System.Windows.Forms.ListView
        Me.StatusStrip = New System.Windows.Forms.StatusStrip
        Me.tssl_ActionInfo = New System.Windows.Forms.ToolStripStatusLabel
        Me.tspb_ProgressBar = New System.Windows.Forms.ToolStripProgressBar
        Me.tssl_ProgressBar = New System.Windows.Forms.ToolStripStatusLabel
        Me.tspb_Middlespace = New System.Windows.Forms.ToolStripStatusLabel
        Me.tssl_MemoryUsage = New System.Windows.Forms.ToolStripStatusLabel
        Me.tssl_NumberOfRecords = New System.Windows.Forms.ToolStripStatusLabel
        Me.Connect_timer = New System.Windows.Forms.Timer(Me.components)
        Me.Disconnect_Timer = New System.Windows.Forms.Timer(Me.components)
        Me.Help_timer = New System.Windows.Forms.Timer(Me.components)
        Me.il_FAT = New System.Windows.Forms.ImageList(Me.components)
        Me.fbd_Data = New System.Windows.Forms.FolderBrowserDialog
        Me.sfd_File = New System.Windows.Forms.SaveFileDialog
        Me.fbd_WSD = New System.Windows.Forms.FolderBrowserDialog
        Me.cm_Record = New System.Windows.Forms.ContextMenu
        Me.cm_Load = New System.Windows.Forms.MenuItem
        Me.cm_Save = New System.Windows.Forms.MenuItem
        Me.cm_SaveAs = New System.Windows.Forms.MenuItem
        Me.mm_Menu = New System.Windows.Forms.MainMenu(Me.components)
        Me.mmi_Device = New System.Windows.Forms.MenuItem
        Me.mmi_Refresh = New System.Windows.Forms.MenuItem
        Me.mmi_EraseMemory = New System.Windows.Forms.MenuItem
        Me.mmi_0 = New System.Windows.Forms.MenuItem
        Me.mmi_Exit = New System.Windows.Forms.MenuItem
        Me.mmi_Record = New System.Windows.Forms.MenuItem
        Me.mmi_Load = New System.Windows.Forms.MenuItem
        Me.mmi_Save = New System.Windows.Forms.MenuItem
        Me.mmi_SaveAs = New System.Windows.Forms.MenuItem
        Me.mmi_Settings = New System.Windows.Forms.MenuItem
        Me.mmi_DataView = New System.Windows.Forms.MenuItem
        Me.mmi_Simple = New System.Windows.Forms.MenuItem
        Me.mmi_Detailed = New System.Windows.Forms.MenuItem
        Me.mmi_Language = New System.Windows.Forms.MenuItem
        Me.mmi_English = New System.Windows.Forms.MenuItem
        Me.mmi_German = New System.Windows.Forms.MenuItem
        Me.mmi_Czech = New System.Windows.Forms.MenuItem
        Me.mmi_1 = New System.Windows.Forms.MenuItem
        Me.mmi_AboutApplication = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.BW = New System.ComponentModel.BackgroundWorker
        Me.p_Datalogger.SuspendLayout()
        Me.p_Settings.SuspendLayout()
        Me.ms_Menu.SuspendLayout()
        Me.StatusStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'p_Datalogger
        '
        Me.p_Datalogger.Controls.Add(Me.p_Settings)
        Me.p_Datalogger.Controls.Add(Me.ms_Menu)
        Me.p_Datalogger.Controls.Add(Me.lv_FAT)
        Me.p_Datalogger.Controls.Add(Me.StatusStrip)
        Me.p_Datalogger.Dock = System.Windows.Forms.DockStyle.Fill
        Me.p_Datalogger.Location = New System.Drawing.Point(0, 0)
        Me.p_Datalogger.Name = "p_Datalogger"
        Me.p_Datalogger.Size = New System.Drawing.Size(1032, 589)
        Me.p_Datalogger.TabIndex = 0
        '
        'p_Settings
        '
        Me.p_Settings.BackColor = System.Drawing.SystemColors.Window
        Me.p_Settings.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.p_Settings.Controls.Add(Me.lv_Record)
        Me.p_Settings.Controls.Add(Me.rtb_info2)
        Me.p_Settings.Controls.Add(Me.rtb_Info)
        Me.p_Settings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.p_Settings.Location = New System.Drawing.Point(189, 27)
        Me.p_Settings.Name = "p_Settings"
        Me.p_Settings.Size = New System.Drawing.Size(843, 531)
        Me.p_Settings.TabIndex = 1
        '
        'lv_Record
        '
        Me.lv_Record.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lv_Record.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lv_Record.HideSelection = False
        Me.lv_Record.Location = New System.Drawing.Point(0, 0)
        Me.lv_Record.Name = "lv_Record"
        Me.lv_Record.OwnerDraw = True
        Me.lv_Record.Size = New System.Drawing.Size(841, 529)
        Me.lv_Record.TabIndex = 0
        Me.lv_Record.UseCompatibleStateImageBehavior = False
        '
        'rtb_info2
        '
        Me.rtb_info2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rtb_info2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtb_info2.Location = New System.Drawing.Point(150, 0)
        Me.rtb_info2.Name = "rtb_info2"
        Me.rtb_info2.ReadOnly = True
        Me.rtb_info2.Size = New System.Drawing.Size(691, 100)
        Me.rtb_info2.TabIndex = 1
        Me.rtb_info2.Text = resources.GetString("rtb_info2.Text")
        '
        'rtb_Info
        '
        Me.rtb_Info.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtb_Info.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtb_Info.Location = New System.Drawing.Point(0, 0)
        Me.rtb_Info.Name = "rtb_Info"
        Me.rtb_Info.ReadOnly = True
        Me.rtb_Info.Size = New System.Drawing.Size(841, 529)
        Me.rtb_Info.TabIndex = 0
        Me.rtb_Info.Text = resources.GetString("rtb_Info.Text")
        '
        'ms_Menu
        '
        Me.ms_Menu.BackColor = System.Drawing.Color.SkyBlue
        Me.ms_Menu.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ms_Menu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsm_Function, Me.tscb_Folder})
        Me.ms_Menu.Location = New System.Drawing.Point(189, 0)
        Me.ms_Menu.Name = "ms_Menu"
        Me.ms_Menu.Padding = New System.Windows.Forms.Padding(5, 2, 0, 2)
        Me.ms_Menu.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.ms_Menu.ShowItemToolTips = True
        Me.ms_Menu.Size = New System.Drawing.Size(843, 27)
        Me.ms_Menu.TabIndex = 2
        Me.ms_Menu.Text = "MenuStrip1"
        '
        'tsm_Function
        '
        Me.tsm_Function.Name = "tsm_Function"
        Me.tsm_Function.Size = New System.Drawing.Size(12, 23)
        '
        'tscb_Folder
        '
        Me.tscb_Folder.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tscb_Folder.AutoSize = False
        Me.tscb_Folder.DropDownHeight = 1
        Me.tscb_Folder.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.tscb_Folder.DropDownWidth = 200
        Me.tscb_Folder.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.tscb_Folder.IntegralHeight = False
        Me.tscb_Folder.Name = "tscb_Folder"
        Me.tscb_Folder.Size = New System.Drawing.Size(300, 23)
        '
        'lv_FAT
        '
        Me.lv_FAT.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lv_FAT.Dock = System.Windows.Forms.DockStyle.Left
        Me.lv_FAT.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lv_FAT.HideSelection = False
        Me.lv_FAT.Location = New System.Drawing.Point(0, 0)
        Me.lv_FAT.Margin = New System.Windows.Forms.Padding(10, 10, 10, 10)
        Me.lv_FAT.Name = "lv_FAT"
        Me.lv_FAT.OwnerDraw = True
        Me.lv_FAT.Size = New System.Drawing.Size(189, 558)
        Me.lv_FAT.TabIndex = 2
        Me.lv_FAT.UseCompatibleStateImageBehavior = False
        '
        'StatusStrip
        '
        Me.StatusStrip.BackColor = System.Drawing.Color.SkyBlue
        Me.StatusStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tssl_ActionInfo, Me.tspb_ProgressBar, Me.tssl_ProgressBar, Me.tspb_Middlespace, Me.tssl_MemoryUsage, Me.tssl_NumberOfRecords})
        Me.StatusStrip.Location = New System.Drawing.Point(0, 558)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.ShowItemToolTips = True
        Me.StatusStrip.Size = New System.Drawing.Size(1032, 31)
        Me.StatusStrip.TabIndex = 5
        '
        'tssl_ActionInfo
        '
        Me.tssl_ActionInfo.AutoSize = False
        Me.tssl_ActionInfo.BackColor = System.Drawing.Color.SkyBlue
        Me.tssl_ActionInfo.Name = "tssl_ActionInfo"
        Me.tssl_ActionInfo.Size = New System.Drawing.Size(200, 26)
        '
        'tspb_ProgressBar
        '
        Me.tspb_ProgressBar.Margin = New System.Windows.Forms.Padding(0, 3, 0, 2)
        Me.tspb_ProgressBar.Name = "tspb_ProgressBar"
        Me.tspb_ProgressBar.Size = New System.Drawing.Size(200, 26)
        '
        'tssl_ProgressBar
        '
        Me.tssl_ProgressBar.AutoSize = False
        Me.tssl_ProgressBar.Name = "tssl_ProgressBar"
        Me.tssl_ProgressBar.Size = New System.Drawing.Size(200, 26)
        '
        'tspb_Middlespace
        '
        Me.tspb_Middlespace.AutoSize = False
        Me.tspb_Middlespace.Name = "tspb_Middlespace"
        Me.tspb_Middlespace.Size = New System.Drawing.Size(200, 26)
        '
        'tssl_MemoryUsage
        '
        Me.tssl_MemoryUsage.AutoSize = False
        Me.tssl_MemoryUsage.Name = "tssl_MemoryUsage"
        Me.tssl_MemoryUsage.Size = New System.Drawing.Size(200, 26)
        '
        'tssl_NumberOfRecords
        '
        Me.tssl_NumberOfRecords.AutoSize = False
        Me.tssl_NumberOfRecords.Name = "tssl_NumberOfRecords"
        Me.tssl_NumberOfRecords.Size = New System.Drawing.Size(200, 26)
        '
        'Connect_timer
        '
        Me.Connect_timer.Enabled = True
        Me.Connect_timer.Interval = 1000
        '
        'Disconnect_Timer
        '
        Me.Disconnect_Timer.Interval = 1000
        '
        'Help_timer
        '
        Me.Help_timer.Interval = 5
        '
        'il_FAT
        '
        Me.il_FAT.ImageStream = CType(resources.GetObject("il_FAT.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.il_FAT.TransparentColor = System.Drawing.Color.White
        Me.il_FAT.Images.SetKeyName(0, "imageedit_5_6849602397.png")
        Me.il_FAT.Images.SetKeyName(1, "ikona-dms.png")
        Me.il_FAT.Images.SetKeyName(2, "imageedit_1_6752918392.png")
        Me.il_FAT.Images.SetKeyName(3, "ikona-dms.png")
        Me.il_FAT.Images.SetKeyName(4, "thumb_Yellow_Folder3.png")
        Me.il_FAT.Images.SetKeyName(5, "thumb_Yellow_Folder.png")
        Me.il_FAT.Images.SetKeyName(6, "imageedit_1_4805708672.png")
        Me.il_FAT.Images.SetKeyName(7, "ICO_1_unselected.png")
        '
        'cm_Record
        '
        Me.cm_Record.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.cm_Load, Me.cm_Save, Me.cm_SaveAs})
        '
        'cm_Load
        '
        Me.cm_Load.Index = 0
        Me.cm_Load.Text = "Load"
        '
        'cm_Save
        '
        Me.cm_Save.Index = 1
        Me.cm_Save.Text = "Save"
        '
        'cm_SaveAs
        '
        Me.cm_SaveAs.Index = 2
        Me.cm_SaveAs.Text = "Save as..."
        '
        'mm_Menu
        '
        Me.mm_Menu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mmi_Device, Me.mmi_Record, Me.mmi_Settings})
        Me.mm_Menu.RightToLeft = System.Windows.Forms.RightToLeft.No
        '
        'mmi_Device
        '
        Me.mmi_Device.Index = 0
        Me.mmi_Device.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mmi_Refresh, Me.mmi_EraseMemory, Me.mmi_0, Me.mmi_Exit})
        Me.mmi_Device.Text = "Device"
        '
        'mmi_Refresh
        '
        Me.mmi_Refresh.Index = 0
        Me.mmi_Refresh.Shortcut = System.Windows.Forms.Shortcut.F5
        Me.mmi_Refresh.Text = "Refresh records"
        '
        'mmi_EraseMemory
        '
        Me.mmi_EraseMemory.Index = 1
        Me.mmi_EraseMemory.Shortcut = System.Windows.Forms.Shortcut.Del
        Me.mmi_EraseMemory.Text = "Erase memory"
        '
        'mmi_0
        '
        Me.mmi_0.Index = 2
        Me.mmi_0.Text = "-"
        '
        'mmi_Exit
        '
        Me.mmi_Exit.Index = 3
        Me.mmi_Exit.Text = "Exit"
        '
        'mmi_Record
        '
        Me.mmi_Record.Index = 1
        Me.mmi_Record.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mmi_Load, Me.mmi_Save, Me.mmi_SaveAs})
        Me.mmi_Record.Text = "Record"
        '
        'mmi_Load
        '
        Me.mmi_Load.Index = 0
        Me.mmi_Load.Shortcut = System.Windows.Forms.Shortcut.F2
        Me.mmi_Load.Text = "Load"
        '
        'mmi_Save
        '
        Me.mmi_Save.Index = 1
        Me.mmi_Save.Shortcut = System.Windows.Forms.Shortcut.F3
        Me.mmi_Save.Text = "Save"
        '
        'mmi_SaveAs
        '
        Me.mmi_SaveAs.Index = 2
        Me.mmi_SaveAs.Shortcut = System.Windows.Forms.Shortcut.F4
        Me.mmi_SaveAs.Text = "Save as.."
        '
        'mmi_Settings
        '
        Me.mmi_Settings.Index = 2
        Me.mmi_Settings.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mmi_DataView, Me.mmi_Language, Me.mmi_1, Me.mmi_AboutApplication})
        Me.mmi_Settings.Text = "Settings"
        '
        'mmi_DataView
        '
        Me.mmi_DataView.Index = 0
        Me.mmi_DataView.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mmi_Simple, Me.mmi_Detailed})
        Me.mmi_DataView.Text = "Data view"
        '
        'mmi_Simple
        '
        Me.mmi_Simple.Index = 0
        Me.mmi_Simple.Text = "Simple"
        '
        'mmi_Detailed
        '
        Me.mmi_Detailed.Index = 1
        Me.mmi_Detailed.Text = "Detailed"
        '
        'mmi_Language
        '
        Me.mmi_Language.Index = 1
        Me.mmi_Language.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mmi_English, Me.mmi_German, Me.mmi_Czech})
        Me.mmi_Language.Text = "Language"
        '
        'mmi_English
        '
        Me.mmi_English.Index = 0
        Me.mmi_English.Text = "English"
        '
        'mmi_German
        '
        Me.mmi_German.Index = 1
        Me.mmi_German.Text = "German"
        '
        'mmi_Czech
        '
        Me.mmi_Czech.Index = 2
        Me.mmi_Czech.Text = "Czech"
        '
        'mmi_1
        '
        Me.mmi_1.Index = 2
        Me.mmi_1.Text = "-"
        '
        'mmi_AboutApplication
        '
        Me.mmi_AboutApplication.Index = 3
        Me.mmi_AboutApplication.Shortcut = System.Windows.Forms.Shortcut.F6
        Me.mmi_AboutApplication.Text = "About application"
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = -1
        Me.MenuItem1.Text = "Exit"
        '
        'BW
        '
        Me.BW.WorkerReportsProgress = True
        '
        'Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.SkyBlue
        Me.ClientSize = New System.Drawing.Size(1032, 589)
        Me.Controls.Add(Me.p_Datalogger)
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.ms_Menu
        Me.Menu = Me.mm_Menu
        Me.MinimumSize = New System.Drawing.Size(1046, 625)
        Me.Name = "Main"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Datalogger downloader"
        Me.p_Datalogger.ResumeLayout(False)
        Me.p_Datalogger.PerformLayout()
        Me.p_Settings.ResumeLayout(False)
        Me.ms_Menu.ResumeLayout(False)
        Me.ms_Menu.PerformLayout()
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents p_Datalogger As System.Windows.Forms.Panel
    Friend WithEvents lv_Record As System.Windows.Forms.ListView
    Friend WithEvents p_Settings As System.Windows.Forms.Panel
    Friend WithEvents Disconnect_Timer As System.Windows.Forms.Timer
    Friend WithEvents Help_timer As System.Windows.Forms.Timer
    Friend WithEvents il_FAT As System.Windows.Forms.ImageList
    Friend WithEvents ms_Menu As System.Windows.Forms.MenuStrip
    Friend WithEvents fbd_Data As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents sfd_File As System.Windows.Forms.SaveFileDialog
    Friend WithEvents tsm_Function As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents fbd_WSD As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents tspb_ProgressBar As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents tssl_ActionInfo As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tssl_MemoryUsage As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tssl_NumberOfRecords As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lv_FAT As System.Windows.Forms.ListView
    Friend WithEvents tssl_ProgressBar As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tspb_Middlespace As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents cm_Record As System.Windows.Forms.ContextMenu
    Friend WithEvents cm_Load As System.Windows.Forms.MenuItem
    Friend WithEvents cm_Save As System.Windows.Forms.MenuItem
    Friend WithEvents cm_SaveAs As System.Windows.Forms.MenuItem
    Friend WithEvents mm_Menu As System.Windows.Forms.MainMenu
    Friend WithEvents mmi_Device As System.Windows.Forms.MenuItem
    Friend WithEvents mmi_Refresh As System.Windows.Forms.MenuItem
    Friend WithEvents mmi_EraseMemory As System.Windows.Forms.MenuItem
    Friend WithEvents mmi_Record As System.Windows.Forms.MenuItem
    Friend WithEvents mmi_Load As System.Windows.Forms.MenuItem
    Friend WithEvents mmi_Save As System.Windows.Forms.MenuItem
    Friend WithEvents mmi_SaveAs As System.Windows.Forms.MenuItem
    Friend WithEvents mmi_Settings As System.Windows.Forms.MenuItem
    Friend WithEvents mmi_DataView As System.Windows.Forms.MenuItem
    Friend WithEvents mmi_AboutApplication As System.Windows.Forms.MenuItem
    Friend WithEvents mmi_0 As System.Windows.Forms.MenuItem
    Friend WithEvents mmi_Exit As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents mmi_Simple As System.Windows.Forms.MenuItem
    Friend WithEvents mmi_Detailed As System.Windows.Forms.MenuItem
    Friend WithEvents tscb_Folder As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents mmi_1 As System.Windows.Forms.MenuItem
    Friend WithEvents rtb_Info As System.Windows.Forms.RichTextBox
    Friend WithEvents BW As System.ComponentModel.BackgroundWorker
    Friend WithEvents Connect_timer As System.Windows.Forms.Timer
    Friend WithEvents mmi_Language As System.Windows.Forms.MenuItem
    Friend WithEvents mmi_English As System.Windows.Forms.MenuItem
    Friend WithEvents mmi_German As System.Windows.Forms.MenuItem
    Friend WithEvents mmi_Czech As System.Windows.Forms.MenuItem
    Friend WithEvents rtb_info2 As System.Windows.Forms.RichTextBox

End Class
