' Runs the main window for downloading records from a connected device: timers find and watch the
' device, ReadFat fills lv_FAT from the device's FAT, the background worker BW downloads entries,
' and lv_Record shows one record or Create_string turns it into a file. A row's index in lv_FAT is
' also its index in RecordSet, and ReadFat keeps this true by inserting new records at the top and
' shifting DisplayedRecord. The value 1603 serves as "no row" for DisplayedRecord and MouseIndex.
' Menu actions fill the Bw fields and call StatusDownloadingInit before BW.RunWorkerAsync.
' BW_RunWorkerCompleted unlocks the window and, through Help_timer, has TablesDataLoad redraw the
' shown record. View, language index and data path are kept in a three-line settings file that
' FoldersInit reads and ConfigSave rewrites.
Imports System.Runtime.InteropServices 'DllImport
Imports System.IO 'path, files
Imports System.Text 'encoding
Imports System.ComponentModel

Partial Public Class Main

#Region "Global Variable and Initialisation"


    ''' <summary> Variable for position control of mouse (selection by mouse). </summary>
    Dim MouseDownSign As Boolean = False
    ''' <summary> Variable for preventing selection window when program is loading. </summary>
    Dim ProgramSelect As Boolean = False
    ''' <summary> Variable for re-drawing of actual displayed record. </summary>
    Dim ReDrawRecord As Boolean = False
    ''' <summary> Variable for storing index of actual displayed record. </summary>
    Dim DisplayedRecord As Integer = 1603
    ''' <summary> Variable for selecting process (use of shift button). </summary>
    Dim LastClickedItem As Integer = 0
    ''' <summary> Variable for possition of mouse indexing. </summary>
    Dim MouseIndex As Integer = 1603
    ''' <summary> Variable for DPI scaling factor. </summary>
    Dim DPI As Double = 1

    'columns of lv_Record
    Dim NotUsed As ColumnHeader
    ''' <summary>
    ''' Columns of lv_Record in display order. TablesInit adds them after the zero-width NotUsed
    ''' column, so sub-item k of a row lines up with the k-th header: Number is 1 and Unit2 is 10.
    ''' </summary>
    Dim Number As ColumnHeader
    Dim Indication As ColumnHeader
    Dim DateAndTime As ColumnHeader
    Dim Temperature As ColumnHeader
    Dim Pressure As ColumnHeader
    Dim Unit As ColumnHeader
    Dim Secondary1 As ColumnHeader
    Dim Unit1 As ColumnHeader
    Dim Secondary2 As ColumnHeader
    Dim Unit2 As ColumnHeader
    'column of lv_FAT
    Dim h_Device As ColumnHeader

    Const SB_HORZ As Integer = 0
    Const SB_VERT As Integer = 1

    ''' <summary> Folder for saving records. </summary>
    Dim DataPath As String

    'background worker variables
    Dim BwCurrentRecord As Integer
    ''' <summary>
    ''' Set by BW_DoWork on the worker thread just before ReportProgress(0, True).
    ''' BW_ProgressChanged reads it as the progress bar's maximum.
    ''' </summary>
    Dim BwItemsToLoad As Integer
    ''' <summary>
    ''' Number of valid slots in BwIndex. It is set on the UI thread before RunWorkerAsync and read
    ''' by the worker and the progress handlers.
    ''' </summary>
    Dim BwRecordsToLoad As Integer
    ''' <summary>
    ''' When True, BW_DoWork writes each downloaded record to DataPath under the record's own name.
    ''' BwSaveAs writes to BwPath instead. Each caller sets both flags before it starts BW.
    ''' </summary>
    Dim BwSave As Boolean
    Dim BwSaveAs As Boolean
    ''' <summary>
    ''' Row indices to download, filled from slot 0. Callers size it one slot larger than the number
    ''' of records, which keeps BW_RunWorkerCompleted's loop up to BwRecordsToLoad inside the array.
    ''' </summary>
    Dim BwIndex() As Integer
    ''' <summary>
    ''' The Save As target, chosen before the download starts. When BwSave is set, BW_DoWork
    ''' overwrites it with each record's own file path.
    ''' </summary>
    Dim BwPath As String

    ''' <summary> Initialisation of tables (FAT and FDT). </summary>
    Private Sub TablesInit()
        'remove flickering in tables
        Dim propertyInfo As System.Reflection.PropertyInfo = GetType(ListView).GetProperty("DoubleBuffered", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic)
        ' DoubleBuffered is a protected property, so it is set through reflection. Painting then
        ' goes to an off-screen buffer first, which avoids flicker when rows are redrawn.
        propertyInfo.SetValue(lv_FAT, True, Nothing)
        propertyInfo.SetValue(lv_Record, True, Nothing)

        'remove flickering in menu
        Dim menuInfo As System.Reflection.PropertyInfo = GetType(MenuStrip).GetProperty("DoubleBuffered", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic)
        menuInfo.SetValue(ms_Menu, True, Nothing)

        'initialisation of lv_Record
        'columns
        NotUsed = New ColumnHeader
        ' A ListView in Details view always left-aligns its first column. A zero-width first
        ' column is therefore added, so the centred Number column comes second.
        NotUsed.Text = ""
        NotUsed.Width = 0
        Number = New ColumnHeader
        Number.Text = ""
        Number.TextAlign = HorizontalAlignment.Center
        ' Widths are multiplied by DPI from ProgramStart: at 144 dpi DPI is 1.5 and this column is
        ' 75 pixels wide. Widths of the Indication, Pressure, Unit and secondary columns are set
        ' later by TablesDataInit.
        Number.Width = 50 * DPI
        Indication = New ColumnHeader
        Indication.Text = Language.H_Indication
        Indication.TextAlign = HorizontalAlignment.Center
        DateAndTime = New ColumnHeader
        DateAndTime.Text = Language.H_Date
        DateAndTime.TextAlign = HorizontalAlignment.Center
        DateAndTime.Width = 120 * DPI
        Temperature = New ColumnHeader
        Temperature.Text = Language.H_Temperature
        Temperature.TextAlign = HorizontalAlignment.Center
        Temperature.Width = 100 * DPI
        Pressure = New ColumnHeader
        ' The Pressure, Secondary1 and Secondary2 header texts set here are replaced by
        ' TablesDataInit before the table is first shown.
        Pressure.Text = "4"
        Pressure.TextAlign = HorizontalAlignment.Center
        Unit = New ColumnHeader
        Unit.Text = Language.H_Unit
        Unit.TextAlign = HorizontalAlignment.Center
        Secondary1 = New ColumnHeader
        Secondary1.Text = "6"
        Secondary1.TextAlign = HorizontalAlignment.Center
        Unit1 = New ColumnHeader
        Unit1.Text = Language.H_Unit
        Unit1.TextAlign = HorizontalAlignment.Center
        Secondary2 = New ColumnHeader
        Secondary2.Text = "8"
        Secondary2.TextAlign = HorizontalAlignment.Center
        Unit2 = New ColumnHeader
        Unit2.Text = Language.H_Unit
        Unit2.TextAlign = HorizontalAlignment.Center
        'options
        lv_Record.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {NotUsed, Number, Indication, DateAndTime, Temperature, Pressure, Unit, Secondary1, Unit1, Secondary2, Unit2})
        lv_Record.FullRowSelect = False
        lv_Record.MultiSelect = False
        lv_Record.GridLines = True
        lv_Record.HeaderStyle = ColumnHeaderStyle.Nonclickable
        lv_Record.HideSelection = False
        lv_Record.UseCompatibleStateImageBehavior = False
        lv_Record.View = View.Details
        ' lv_Record stays hidden until TablesDataLoad first shows a record.
        ' Settings_AboutApplication hides it again.
        lv_Record.Visible = False

        'initialisation of lv_FAT
        'columns
        h_Device = New ColumnHeader
        h_Device.Text = ""
        h_Device.Width = lv_FAT.Width - 19
        h_Device.ImageIndex = 1
        h_Device.TextAlign = HorizontalAlignment.Left
        'options
        lv_FAT.FullRowSelect = True
        lv_FAT.GridLines = False
        lv_FAT.HeaderStyle = ColumnHeaderStyle.Clickable
        lv_FAT.HideSelection = True
        lv_FAT.UseCompatibleStateImageBehavior = False
        lv_FAT.View = View.Details
        ' Several records can be chosen for Record_Load and Record_Save. lv_FAT_MouseMove also
        ' builds range selections while the mouse is dragged.
        lv_FAT.MultiSelect = True
        lv_FAT.SmallImageList = il_FAT
        ' cm_Record offers the same Load, Save and Save As actions as the main menu.
        ' EnableControls switches both sets of items together.
        lv_FAT.ContextMenu = cm_Record
        lv_FAT.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {h_Device})
    End Sub

    ''' <summary> Initialisation of table columns (name of columns change language). </summary>
    ''' <param name="Index">Index of actual record in FDT.</param>
    Private Sub TablesDataInit(ByVal Index As Integer)
        'info table
        'columns
        Indication.Text = Language.H_Indication
        ' Header texts are reapplied on every call, so a language change shows at once.
        ' ChangeLanguage calls this method for the displayed record.
        DateAndTime.Text = Language.H_Date
        Temperature.Text = Language.H_Temperature
        Unit.Text = Language.H_Unit
        Unit1.Text = Language.H_Unit
        Unit2.Text = Language.H_Unit
        ' For a record not yet downloaded, the function label is cleared and the secondary and
        ' secondary-unit columns are hidden. Only the Pressure and Unit columns follow the chosen
        ' view.
        If Not RecordSet(Index).IsLoaded Then
            tsm_Function.Text = ""
            tsm_Function.ToolTipText = ""
            Secondary1.Width = 0
            Unit1.Width = 0
            Secondary2.Width = 0
            Unit2.Width = 0

            ' Simple view puts the unit into the header text and hides the Indication and Unit
            ' columns. Detailed view shows them as separate columns. If neither view item is
            ' checked, widths stay as they were.
            If mmi_Simple.Checked Then
                Indication.Width = 0
                Pressure.Width = 120 * DPI
                Pressure.Text = Language.H_Pressure & " [-]"
                Unit.Width = 0
                Exit Sub
            End If

            If mmi_Detailed.Checked Then
                Indication.Width = 60 * DPI
                Pressure.Width = 80 * DPI
                Pressure.Text = Language.H_Pressure
                Unit.Width = 75 * DPI
                Exit Sub
            End If
        Else
            tsm_Function.Text = Language.S_SelectedFunction
            ' ChosenFunction values 0 to 3 name a function in the label. Any other value shows the
            ' "none" text.
            Select Case RecordSet(Index).ChosenFunction
                Case 0
                    tsm_Function.Text += Language.S_Temperature
                Case 1
                    tsm_Function.Text += Language.S_MinMax
                Case 2
                    tsm_Function.Text += Language.S_LeakageTest
                Case 3
                    tsm_Function.Text += Language.S_SpeedFlow
                Case Else
                    tsm_Function.Text += Language.S_None
            End Select
            tsm_Function.ToolTipText = Language.T_Function

            If mmi_Simple.Checked Then
                Indication.Width = 0
                Pressure.Width = 120 * DPI
                Pressure.Text = Language.H_Pressure & " [" & RecordSet(Index).Unit & "]"
                Unit.Width = 0
                Unit1.Width = 0
                Unit2.Width = 0
                ' Example in simple view: with ChosenFunction 1 and all units "bar", the headers
                ' read Pressure [bar], Max [bar] and Min [bar], each 120 pixels wide at DPI 1. The
                ' values 0 and 4 to 6 hide both secondary columns, the same as the default case.
                Select Case RecordSet(Index).ChosenFunction
                    Case 0, 4, 5, 6
                        Secondary1.Width = 0
                        Secondary2.Width = 0
                    Case 1
                        Secondary1.Text = Language.H_Max & " [" & RecordSet(Index).Unit1 & "]"
                        Secondary1.Width = 120 * DPI
                        Secondary2.Text = Language.H_Min & " [" & RecordSet(Index).Unit2 & "]"
                        Secondary2.Width = 120 * DPI
                    Case 2
                        Secondary1.Text = Language.H_Leakage & " [" & RecordSet(Index).Unit1 & "]"
                        Secondary1.Width = 120 * DPI
                        Secondary2.Width = 0
                    Case 3
                        Secondary1.Text = Language.H_Speed & " [" & RecordSet(Index).Unit1 & "]"
                        Secondary1.Width = 120 * DPI
                        Secondary2.Text = Language.H_Flow & " [" & RecordSet(Index).Unit2 & "]"
                        Secondary2.Width = 120 * DPI
                    Case Else
                        Secondary1.Width = 0
                        Secondary2.Width = 0
                End Select
                Exit Sub
            End If

            If mmi_Detailed.Checked Then
                Indication.Width = 60 * DPI
                Pressure.Width = 80 * DPI
                Pressure.Text = Language.H_Pressure
                Unit.Width = 75 * DPI
                ' Detailed view keeps units in their own columns, so each secondary column that is
                ' shown brings its Unit1 or Unit2 column. ChosenFunction 3 gets a wider Speed
                ' column (95 instead of 80).
                Select Case RecordSet(Index).ChosenFunction
                    Case 0, 4, 5, 6
                        Secondary1.Width = 0
                        Unit1.Width = 0
                        Secondary2.Width = 0
                        Unit2.Width = 0
                    Case 1
                        Secondary1.Text = Language.H_Max
                        Secondary1.Width = 80 * DPI
                        Unit1.Width = 75 * DPI
                        Secondary2.Text = Language.H_Min
                        Secondary2.Width = 80 * DPI
                        Unit2.Width = 75 * DPI
                    Case 2
                        Secondary1.Text = Language.H_Leakage
                        Secondary1.Width = 80 * DPI
                        Unit1.Width = 75 * DPI
                        Secondary2.Width = 0
                        Unit2.Width = 0
                    Case 3
                        Secondary1.Text = Language.H_Speed
                        Secondary1.Width = 95 * DPI
                        Unit1.Width = 75 * DPI
                        Secondary2.Text = Language.H_Flow
                        Secondary2.Width = 80 * DPI
                        Unit2.Width = 75 * DPI
                    Case Else
                        Secondary1.Width = 0
                        Unit1.Width = 0
                        Secondary2.Width = 0
                        Unit2.Width = 0
                End Select
                Exit Sub
            End If
        End If
    End Sub

    ''' <summary> Load information table from FDT to lv_Record. </summary>
    Private Sub TablesDataLoad() Handles Help_timer.Tick
        ' Runs on each Help_timer tick and switches the timer off first. Enabling the timer from
        ' anywhere (mouse release, view change, finished download) therefore asks for one redraw
        ' of DisplayedRecord.
        Dim ActualRecord As Record
        Dim i As Integer
        Dim Color As Drawing.Color

        ' DisplayedRecord must be a valid RecordSet index here. Each place that enables Help_timer
        ' either checks that it is not 1603 or has just set it to a clicked row.
        ActualRecord = RecordSet(DisplayedRecord)

        Try
            Help_timer.Enabled = False
            lv_Record.Visible = True
            lv_Record.BeginUpdate()
            lv_Record.Items.Clear()
            ' Headers are set before the early exit, so a record that is not downloaded still
            ' shows an empty table with the right columns.
            TablesDataInit(DisplayedRecord)
            If Not ActualRecord.IsLoaded Then
                Exit Try
            End If

            ' Large records report progress in steps of 1000 rows and lock the window while they
            ' fill. With 2500 entries the bar maximum is 2, and rows 1000 and 2000 report steps 1
            ' and 2. Row 0 reports 0, which StatusLoadingStep ignores.
            If ActualRecord.EntrySet.Count > 900 Then
                StatusDisplayingInit()
                StatusLoadingInit(ActualRecord.EntrySet.Count \ 1000)
                For i = 0 To ActualRecord.EntrySet.Count - 1
                    lv_Record.Items.Add(ActualRecord.EntryItem(i))
                    If i Mod 1000 = 0 Then
                        StatusLoadingStep(i / 1000)
                    End If
                Next
                StatusDisplayingEnd()
            Else
                For i = 0 To ActualRecord.EntrySet.Count - 1
                    lv_Record.Items.Add(ActualRecord.EntryItem(i))
                Next
            End If


            ' Integer division by 64 gives 1 only for values 64 to 127. An indication of 70
            ' colours the first row light blue, while 130 (which gives 2) or 10 (which gives 0)
            ' colour it red. The end test below likewise needs a value from 128 to 255.
            If ActualRecord.EntrySet.First.Indication \ 64 = 1 Then
                'write start indication
                Color = Drawing.Color.LightSkyBlue
            Else
                'write error indication
                Color = Drawing.Color.Red
            End If

            'set background on actual row array
            For i = 2 To 10
                ' Sub-items 2 to 10 are the Indication through Unit2 columns. NotUsed and Number
                ' keep their normal colours.
                lv_Record.Items.Item(0).SubItems(i).BackColor = Color
            Next

            If ActualRecord.EntrySet.Last.Indication \ 128 = 1 Then
                'write end indication
                For i = 2 To 10
                    lv_Record.Items.Item(lv_Record.Items.Count - 1).SubItems(i).BackColor = Drawing.Color.LightGreen
                Next
            End If
        Catch ex As Exception
            ExceptionHandle(ex)
        Finally
            ' EndUpdate is in Finally, so it runs on every exit from the Try, including the Exit
            ' Try for records that are not downloaded. A BeginUpdate is therefore always matched.
            lv_Record.EndUpdate()
        End Try
    End Sub

    ''' <summary> Turn active state of Enable properties of main window. </summary>
    ''' <param name="X">Active state of properties.</param>
    Private Sub EnableWindow(ByVal X As Boolean)
        ' Used together with EnableControls to lock the UI while BW runs. StatusDisplayingInit
        ' uses it alone while a long table fills.
        ms_Menu.Enabled = X
        lv_Record.Enabled = X
        lv_FAT.Enabled = X
    End Sub

    ''' <summary> Turn active state of Enable properties in menu. </summary>
    ''' <param name="X">Active state of properties</param>
    Private Sub EnableControls(ByVal X As Boolean)
        ' Switches both the main menu items and the lv_FAT context menu items. Connect turns them
        ' on once a device answers. StatusDownloadingInit and StatusDownloadingEnd wrap each
        ' download with them.
        mmi_Refresh.Enabled = X
        mmi_EraseMemory.Enabled = X

        mmi_Load.Enabled = X
        mmi_Save.Enabled = X
        mmi_SaveAs.Enabled = X
        mmi_AboutApplication.Enabled = X
        mmi_Detailed.Enabled = X
        mmi_Simple.Enabled = X

        cm_Load.Enabled = X
        cm_Save.Enabled = X
        cm_SaveAs.Enabled = X
    End Sub

    Protected Overrides Sub OnEnter(ByVal e As System.EventArgs)
        MyBase.OnEnter(e)
        ' Sends window message 295 with the same arguments used by lv_FAT_MouseEnter and
        ' tscb_Folder_Click, whenever the form is entered.
        SendMessage(Me.Handle, 295, &H10001, 0)
    End Sub

    ''' <summary> Initialisation of user and configuration Folders.
    ''' Creation of configuration file if not exist.
    ''' Load data from configuration file.
    ''' Creation of log file.
    ''' </summary>
    Private Sub FoldersInit()
        ' The settings file and the log live under the user's local application data folder. The
        ' settings file has three lines: "1" for detailed view (any other value means simple), the
        ' language index, and the data path. ConfigSave writes the same layout.
        Dim ConfigFolder As String
        Dim ConfigFolderTemp As String
        Dim SR As StreamReader
        Dim SW As StreamWriter


        ConfigFolder = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Datalogger downloader"
        ' tscb_Folder holds a single item at index 0. UpdatePath and FoldersPathUpdate replace its
        ' text with the current path.
        tscb_Folder.Items.Add("")
        tscb_Folder.SelectedIndex = 0
        sfd_File.DefaultExt = "csv"

        If Not Directory.Exists(ConfigFolder) Then
            Directory.CreateDirectory(ConfigFolder)
        End If

        ConfigFolderTemp = ConfigFolder
        ConfigFolder &= "\Settings.txt"
        If Not File.Exists(ConfigFolder) Then
            ' File.Create returns an open stream. It is disposed at once so the StreamWriter below
            ' can open the file.
            File.Create(ConfigFolder).Dispose()
            SetLocalLanguage()
            SW = New StreamWriter(ConfigFolder, False, Encoding.Unicode)
            ' A new file gets defaults: simple view, the language chosen by SetLocalLanguage, and
            ' an empty data path.
            SW.Write("0" & vbNewLine & LanguageIndex & vbNewLine & "")
            SW.Close()
        End If

        SR = New StreamReader(ConfigFolder, Encoding.Unicode)
        ' While the file is being applied, ProgramSelect makes ConfigSave do nothing.
        ' ChangeLanguage calls ConfigSave, and DataPath has not been read yet at that point, so a
        ' save here would write an empty path over the stored one.
        ProgramSelect = True
        If SR.ReadLine = "1" Then
            mmi_Detailed.Checked = True
        Else
            mmi_Simple.Checked = True
        End If

        ' Val gives 0 for an empty or non-numeric line, which selects language index 0.
        LanguageIndex = Val(SR.ReadLine)
        ChangeLanguage()
        ProgramSelect = False

        DataPath = SR.ReadLine
        UpdatePath()
        SR.Close()

        ConfigFolder = ConfigFolderTemp & "\Log.txt"
        If Not File.Exists(ConfigFolder) Then
            File.Create(ConfigFolder).Dispose()
        End If
        ' The log writer opens in append mode and stays open for the program's life; ProgramEnd
        ' closes it. Before this line the writer is Nothing, and ExceptionHandle's empty Catch
        ' absorbs the failed write.
        LogWriter = New StreamWriter(ConfigFolder, True, Encoding.Unicode)
    End Sub

    ''' <summary> Update FolderComboBox by actual path. </summary>
    ''' <remarks>If no path is set, show '*no path*'.</remarks>
    Private Sub UpdatePath()
        ' Called after the language or the path changes, so the no-path text follows the current
        ' language. Long paths are shortened by FormatPath, while the tooltip keeps the full path.
        If DataPath = "" Then
            tscb_Folder.Items(0) = Language.E_NoPath
            tscb_Folder.ToolTipText = ""
        Else
            tscb_Folder.Items(0) = FormatPath(DataPath)
            tscb_Folder.ToolTipText = DataPath & vbCrLf & vbCrLf & Language.T_Folder
        End If
    End Sub

    ''' <summary> Get new data path </summary>
    Private Sub FoldersPathUpdate()
        'Data folder
        If DataPath <> "" Then
            ' The dialog starts at the current folder. Cancelling therefore leaves SelectedPath
            ' equal to DataPath, so the path and the settings file keep the same value.
            fbd_Data.SelectedPath = DataPath
        End If

        fbd_Data.ShowDialog()
        If fbd_Data.SelectedPath <> "" Then
            DataPath = fbd_Data.SelectedPath
            tscb_Folder.Items(0) = FormatPath(DataPath)
            tscb_Folder.ToolTipText = DataPath & vbCrLf & vbCrLf & Language.T_Folder
            ConfigSave()
        End If
    End Sub


    ''' <summary> Format path to string 47 character. </summary>
    ''' <param name="path">Path to format.</param>
    ''' <returns>Formated path.</returns>
    Private Function FormatPath(ByVal path As String) As String
        ' Longer paths keep the start up to a separator and the last two folder names. For
        ' example, "C:\aaaaaaaaaa\bbbbbbbbbb\cccccccccc\dddddddddd\eeee" (51 characters) becomes
        ' "C:\aaaaaaaaaa\bbbbbbbbbb\...\dddddddddd\eeee" (44).
        If path.Length <= 47 Then
            Return path
        Else
            Dim TotalBackslashes As Integer = CountCharacter(path, IO.Path.DirectorySeparatorChar)
            ' GetNthIndex counts from 1, so TotalBackslashes - 1 finds the second-to-last
            ' separator, and LastWord holds the last two segments.
            Dim LastIndex As Integer = GetNthIndex(path, IO.Path.DirectorySeparatorChar, TotalBackslashes - 1)
            Dim LastWord As String = path.Substring(LastIndex, path.Length - LastIndex)
            Dim ClosestIndex As Integer
            ' The loop walks the separators from the left and keeps the last one where its
            ' position plus LastWord's length stays within 46. The result is then at most 50
            ' characters, including the "...". If even the first separator fails the test,
            ' ClosestIndex stays 0 and only the first character is kept before the "...".
            For i As Integer = 1 To TotalBackslashes
                Dim CurrentIndex As Integer = GetNthIndex(path, IO.Path.DirectorySeparatorChar, i)
                If CurrentIndex + LastWord.Length > 46 Then
                    Exit For
                Else
                    ClosestIndex = CurrentIndex
                End If
            Next
            Return path.Substring(0, ClosestIndex + 1) & "..." & LastWord
        End If
    End Function


    Private Function Create_string(ByVal Index As Integer) As String
        ' Builds the file text for one record: one header line, then one line per entry. Columns
        ' are separated by tabs and follow the view chosen in the menu, as TablesDataInit does.
        ' Numbers use the current culture, so the decimal separator matches the user's locale.
        Dim Csv As New StringBuilder
        Dim rec As Record = RecordSet(Index)

        'header
        If mmi_Simple.Checked Then
            ' Simple view puts units into the header, taken from the first entry, and writes only
            ' values on each row. ChosenFunction 1 to 3 adds one or two secondary columns; any
            ' other value ends the header line after Pressure.
            Csv.Append(Language.H_Date & vbTab & Language.H_Temperature & vbTab & Language.H_Pressure & " [" & rec.Unit & "]")
            Select Case rec.ChosenFunction
                Case 1
                    Csv.AppendLine(vbTab & Language.H_Max & " [" & rec.EntrySet(0).Unit1 & "]" & vbTab & Language.H_Min & " [" & rec.EntrySet(0).Unit2 & "]")
                Case 2
                    Csv.AppendLine(vbTab & Language.H_Leakage & " [" & rec.EntrySet(0).Unit1 & "]")
                Case 3
                    Csv.AppendLine(vbTab & Language.H_Speed & " [" & rec.EntrySet(0).Unit1 & "]" & vbTab & Language.H_Flow & " [" & rec.EntrySet(0).Unit2 & "]")
                Case Else
                    Csv.AppendLine()
            End Select

            'data
            For Each ent As Entry In rec.EntrySet
                ' "F" & rec.Format builds a fixed-point format. With Format 2, a pressure of 1.5
                ' prints as 1.50 (1,50 in a culture that uses a decimal comma). Temperature always
                ' has one decimal, and so does the speed value of function 3.
                Csv.Append(ent.DateTime & vbTab & ent.Temperature.ToString("F1", System.Globalization.CultureInfo.CurrentCulture.NumberFormat) & vbTab & ent.Pressure.ToString("F" & rec.Format, System.Globalization.CultureInfo.CurrentCulture.NumberFormat))
                Select Case rec.ChosenFunction
                    Case 1
                        Csv.AppendLine(vbTab & ent.Secondary1.ToString("F" & rec.Format1, System.Globalization.CultureInfo.CurrentCulture.NumberFormat) & vbTab & ent.Secondary2.ToString("F" & rec.Format2, System.Globalization.CultureInfo.CurrentCulture.NumberFormat))
                    Case 2
                        Csv.AppendLine(vbTab & ent.Secondary1.ToString("F" & rec.Format1, System.Globalization.CultureInfo.CurrentCulture.NumberFormat))
                    Case 3
                        Csv.AppendLine(vbTab & ent.Secondary1.ToString("F1", System.Globalization.CultureInfo.CurrentCulture.NumberFormat) & vbTab & ent.Secondary2.ToString("F" & rec.Format2, System.Globalization.CultureInfo.CurrentCulture.NumberFormat))
                    Case Else
                        Csv.AppendLine()
                End Select
            Next
        Else
            ' Detailed view writes the indication and each unit as their own columns on every row.
            Csv.Append(Language.H_Indication & vbTab & Language.H_Date & vbTab & Language.H_Temperature & vbTab & Language.H_Pressure & vbTab & Language.H_Unit)
            Select Case rec.ChosenFunction
                Case 1
                    Csv.AppendLine(vbTab & Language.H_Max & vbTab & Language.H_Unit & vbTab & Language.H_Min & vbTab & Language.H_Unit)
                Case 2
                    Csv.AppendLine(vbTab & Language.H_Leakage & vbTab & Language.H_Unit)
                Case 3
                    Csv.AppendLine(vbTab & Language.H_Speed & vbTab & Language.H_Unit & vbTab & Language.H_Flow & vbTab & Language.H_Unit)
                Case Else
                    Csv.AppendLine()
            End Select

            'data
            For Each ent As Entry In rec.EntrySet
                Csv.Append(ent.Indication & vbTab & ent.DateTime & vbTab & ent.Temperature.ToString("F1", System.Globalization.CultureInfo.CurrentCulture.NumberFormat) & vbTab & ent.Pressure.ToString("F" & rec.Format, System.Globalization.CultureInfo.CurrentCulture.NumberFormat) & vbTab & ent.Unit)
                Select Case rec.ChosenFunction
                    Case 1
                        Csv.AppendLine(vbTab & ent.Secondary1.ToString("F" & rec.Format1, System.Globalization.CultureInfo.CurrentCulture.NumberFormat) & vbTab & ent.Unit1 & vbTab & ent.Secondary2.ToString("F" & rec.Format2, System.Globalization.CultureInfo.CurrentCulture.NumberFormat) & vbTab & ent.Unit2)
                    Case 2
                        Csv.AppendLine(vbTab & ent.Secondary1.ToString("F" & rec.Format1, System.Globalization.CultureInfo.CurrentCulture.NumberFormat) & vbTab & ent.Unit1)
                    Case 3
                        Csv.AppendLine(vbTab & ent.Secondary1.ToString("F1", System.Globalization.CultureInfo.CurrentCulture.NumberFormat) & vbTab & ent.Unit1 & vbTab & ent.Secondary2.ToString("F" & rec.Format2, System.Globalization.CultureInfo.CurrentCulture.NumberFormat) & vbTab & ent.Unit2)
                    Case Else
                        Csv.AppendLine()
                End Select
            Next
        End If

        Return Csv.ToString
    End Function
#End Region


#Region "Status"

    ''' <summary> Set widths of status bar items. </summary>
    Private Sub StatusInit()
        ' Each item is 220 pixels wide at DPI 1. The spacer gets the strip width minus 893 scaled
        ' pixels, for example 307 on a 1200-pixel strip. DMS_Config_SizeChanged repeats this sum
        ' on resize.
        tssl_ActionInfo.Width = 220 * DPI
        tssl_ProgressBar.Width = 220 * DPI
        tspb_ProgressBar.Width = 220 * DPI
        tssl_MemoryUsage.Width = 220 * DPI
        tssl_NumberOfRecords.Width = 220 * DPI
        tspb_Middlespace.Width = StatusStrip.Width - 893 * DPI
        ' Application.DoEvents lets the status strip repaint at once while the caller keeps the UI
        ' thread busy. The other status methods end the same way.
        Application.DoEvents()
    End Sub

    ''' <summary> Show scanning for device. </summary>
    Private Sub StatusScanning()
        ' The marquee style shows a continuous animation while no device answers.
        tspb_ProgressBar.Style = ProgressBarStyle.Marquee
        tspb_ProgressBar.Value = 0
        tspb_ProgressBar.Maximum = 10
        tspb_ProgressBar.Step = 1
        tspb_ProgressBar.Visible = True
        tssl_ProgressBar.Visible = False
        tssl_ActionInfo.Text = Language.S_Scanning
        Application.DoEvents()
    End Sub

    ''' <summary> Show connecting to device. </summary>
    Private Sub StatusConnecting()
        tssl_ActionInfo.Text = Language.S_Connecting
        Application.DoEvents()
    End Sub

    ''' <summary> Show device connected. </summary>
    Private Sub StatusConnected()
        tspb_ProgressBar.Visible = False
        tssl_ProgressBar.Visible = True
        tssl_ActionInfo.Text = ""
        Application.DoEvents()
    End Sub

    ''' <summary> Show memory usage and number of records. </summary>
    Private Sub StatusInfo()
        ' Memory use is the device's data address, parsed from hex, divided by 8323072 and shown
        ' as a percentage with one decimal; an address worth 1040384 shows 12.5%. The record count
        ' is (FAT address − 8372208) / 16, so 8372288 shows 5/1024.
        tssl_MemoryUsage.Text = Language.S_MemoryUsage & (Convert.ToInt32(Device.DataAddress, 16) / 8323072 * 100).ToString("F1", System.Globalization.CultureInfo.CurrentCulture.NumberFormat) & "%"
        tssl_NumberOfRecords.Text = Language.S_NumberOfRecords & ((Convert.ToInt32(Device.FatAddress, 16) - 8372208) / 16).ToString("F0", System.Globalization.CultureInfo.CurrentCulture.NumberFormat) & "/1024"
        tssl_MemoryUsage.ToolTipText = Language.T_MemoryUsage
        tssl_NumberOfRecords.ToolTipText = Language.T_NumberOfRecords
        Application.DoEvents()
    End Sub

    ''' <summary> Start of downloading records. </summary>
    Private Sub StatusDownloadingInit(ByVal NumberOfRecords As Integer, ByVal CurrentRecord As Integer)
        ' Shows "(current/total)", switches the bar to continuous style, and locks the window and
        ' menus until StatusDownloadingEnd.
        tssl_ActionInfo.Text = Language.S_Downloading & " (" & CurrentRecord & "/" & NumberOfRecords & ")"
        tspb_ProgressBar.Style = ProgressBarStyle.Continuous
        tspb_ProgressBar.Value = 0
        tspb_ProgressBar.Visible = True
        tssl_ProgressBar.Visible = False
        EnableWindow(False)
        EnableControls(False)
        Application.DoEvents()
    End Sub

    ''' <summary> Next record is downloading. </summary>
    Private Sub StatusDownloadingStep(ByVal NumberOfRecords As Integer, ByRef CurrentRecord As Integer)
        tssl_ActionInfo.Text = Language.S_Downloading & " (" & CurrentRecord & "/" & NumberOfRecords & ")"
        Application.DoEvents()
    End Sub

    ''' <summary> End of downloading records. </summary>
    Private Sub StatusDownloadingEnd()
        EnableWindow(True)
        EnableControls(True)
        tspb_ProgressBar.Visible = False
        tssl_ProgressBar.Visible = True
        tssl_ActionInfo.Text = ""
        Application.DoEvents()
    End Sub

    ''' <summary> Start of displaying record. </summary>
    Private Sub StatusDisplayingInit()
        ' TablesDataLoad uses this for tables over 900 rows. It disables the window but not the
        ' menu items, and StatusDisplayingEnd enables the window again.
        tssl_ActionInfo.Text = Language.S_Displaying
        tspb_ProgressBar.Style = ProgressBarStyle.Continuous
        tspb_ProgressBar.Value = 0
        tspb_ProgressBar.Visible = True
        tssl_ProgressBar.Visible = False
        EnableWindow(False)
        Application.DoEvents()
    End Sub

    ''' <summary> End of displaying record. </summary>
    Private Sub StatusDisplayingEnd()
        EnableWindow(True)
        tspb_ProgressBar.Visible = False
        tssl_ProgressBar.Visible = True
        tssl_ActionInfo.Text = ""
        Application.DoEvents()
    End Sub

    ''' <summary> Set maximum of progress bar. </summary>
    Private Sub StatusLoadingInit(ByVal x As Integer)
        tspb_ProgressBar.Value = 0
        ' Maximum is the number of steps the caller will report: the entries to download for BW,
        ' or thousands of rows for TablesDataLoad.
        tspb_ProgressBar.Maximum = x
        tspb_ProgressBar.Step = 1
        Application.DoEvents()
    End Sub

    ''' <summary> Set value of progress bar. </summary>
    Private Sub StatusLoadingStep(ByVal x As Integer)
        ' A value of 0 is ignored, and a value above Maximum is clamped to it. The bar is set to
        ' x, then x−1, then x again: themed Windows progress bars paint a lowered value at once,
        ' so the bar shows x without its catch-up animation.
        If x <> 0 Then
            If x > tspb_ProgressBar.Maximum Then
                tspb_ProgressBar.Value = tspb_ProgressBar.Maximum
                tspb_ProgressBar.Value = tspb_ProgressBar.Maximum - 1
                tspb_ProgressBar.Value = tspb_ProgressBar.Maximum
                Application.DoEvents()
                Exit Sub
            End If
            tspb_ProgressBar.Value = x
            tspb_ProgressBar.Value = x - 1
            tspb_ProgressBar.Value = x
            Application.DoEvents()
        End If
    End Sub

#End Region


#Region "Owner Drawing"

    Private Sub lv_FAT_DrawColumnHeader(ByVal sender As Object, ByVal e As DrawListViewColumnHeaderEventArgs) Handles lv_FAT.DrawColumnHeader
        Try
            ' Column headers of lv_FAT keep the default look; only the items are drawn by hand.
            e.DrawDefault = True
        Catch ex As Exception
            ExceptionHandle(ex)
        End Try
    End Sub

    ''' <summary> Draw item of lv_FAT with highlight. </summary>
    Private Sub lv_FAT_DrawItem(ByVal sender As Object, ByVal e As DrawListViewItemEventArgs) Handles lv_FAT.DrawItem
        Try
            ' Three rectangles are taken from the item bounds: the gradient, inset 2 pixels on
            ' each side; the rounded border, inset 1 pixel; and the text area, starting 40 pixels
            ' in, after the icon drawn at +25.
            Dim GradientRect As New Rectangle(e.Item.Bounds.X + 2, e.Item.Bounds.Y, e.Item.Bounds.Width - 4, e.Item.Bounds.Height - 2)
            Dim BorderRect As New Rectangle(e.Item.Bounds.X + 1, e.Item.Bounds.Y, e.Item.Bounds.Width - 2, e.Item.Bounds.Height - 2)
            Dim TextRect As New Rectangle(e.Item.Bounds.X + 40, e.Item.Bounds.Y, e.Item.Bounds.Width - 48, e.Item.Bounds.Height - 2)
            Dim Alpha As Byte = 0
            Dim TextFormat As StringFormat

            e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
            e.DrawBackground()
            If e.Item.Selected Then
                ' Alpha adds 170 for a selected row and 85 for the row under the mouse, so both
                ' together give 255, which fits in a Byte. The gradient runs from Alpha/5 to
                ' Alpha*2/3: 34 to 113 when selected, 17 to 57 when hovered, and 51 to 170 for
                ' both.
                Alpha += 170
            End If
            If MouseIndex = e.Item.Index Then
                Alpha += 85
            End If

            ' While the list is disabled (during downloads and large table fills), rows are
            ' painted in the control colour instead of the window background.
            If lv_FAT.Enabled Then
                e.DrawBackground()
            Else
                e.Graphics.FillRectangle(SystemBrushes.Control, e.Item.Bounds)
            End If

            If Alpha <> 0 Then
                ' The pen and the brush created here are disposed once drawn.
                Dim BorderPen As New Pen(Color.FromArgb(Alpha, Color.SkyBlue.R, Color.SkyBlue.G, Color.SkyBlue.B))
                Dim GradientBrush As New Drawing2D.LinearGradientBrush(GradientRect, Color.FromArgb(CByte(Alpha / 5), Color.SkyBlue.R, Color.SkyBlue.G, Color.SkyBlue.B), Color.FromArgb(CByte(Alpha / 3 * 2), Color.SkyBlue.R, Color.SkyBlue.G, Color.SkyBlue.B), Drawing2D.LinearGradientMode.Vertical)
                GradientBrush.WrapMode = Drawing2D.WrapMode.Tile
                e.Graphics.FillRectangle(GradientBrush, GradientRect)
                DrawRoundRect(e.Graphics, BorderPen, BorderRect, 3)
                BorderPen.Dispose()
                GradientBrush.Dispose()
            End If

            e.Graphics.DrawImage(il_FAT.Images(e.Item.ImageIndex), e.Item.Bounds.X + 25, e.Item.Bounds.Y)
            TextFormat = New StringFormat
            TextFormat.Alignment = StringAlignment.Near
            TextFormat.LineAlignment = StringAlignment.Center
            ' RecordSet(e.Item.Index) relies on row indices matching RecordSet indices. Rows not
            ' yet downloaded are drawn in gray.
            If RecordSet(e.Item.Index).IsLoaded Then
                e.Graphics.DrawString(e.Item.Text, e.Item.Font, Brushes.Black, TextRect, TextFormat)
            Else
                e.Graphics.DrawString(e.Item.Text, e.Item.Font, Brushes.Gray, TextRect, TextFormat)
            End If
            TextFormat.Dispose()
        Catch ex As Exception
            ExceptionHandle(ex)
        End Try
    End Sub

    Private Sub lv_Record_DrawColumnHeader(ByVal sender As Object, ByVal e As DrawListViewColumnHeaderEventArgs) Handles lv_Record.DrawColumnHeader
        Try
            e.DrawDefault = True
        Catch ex As Exception
            ExceptionHandle(ex)
        End Try
    End Sub

    Private Sub lv_Record_DrawItem(ByVal sender As Object, ByVal e As DrawListViewItemEventArgs) Handles lv_Record.DrawItem
        Try
            e.DrawDefault = True
        Catch ex As Exception
            ExceptionHandle(ex)
        End Try
    End Sub

    Private Sub lv_Record_DrawSubItem(ByVal sender As Object, ByVal e As DrawListViewSubItemEventArgs) Handles lv_Record.DrawSubItem
        Try
            If e.ColumnIndex = 5 Then
                e.Graphics.FillRectangle(SystemBrushes.Control, e.Bounds)
                e.DrawText()
            Else
                e.DrawDefault = True
            End If
            e.DrawDefault = True
        Catch ex As Exception
            ExceptionHandle(ex)
        End Try
    End Sub

    ''' <summary> Draw text of selected function in menu. </summary>
    Private Sub tsm_Function_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles tsm_Function.Paint
        Try
            ' The tsm_Function label is painted by hand: the clip area is filled with the menu's
            ' background colour, and the text is drawn one pixel right of and one pixel above the
            ' item's bounds.
            e.Graphics.FillRectangle(New SolidBrush(ms_Menu.BackColor), e.ClipRectangle)
            e.Graphics.DrawString(tsm_Function.Text, tsm_Function.Font, New SolidBrush(tsm_Function.ForeColor), tsm_Function.Bounds.X + 1, tsm_Function.Bounds.Y - 1)
        Catch ex As Exception
            ExceptionHandle(ex)
        End Try
    End Sub

    ''' <summary> Draw rectangle with rounded corners. </summary>
    Private Sub DrawRoundRect(ByVal g As Graphics, ByVal p As Pen, ByVal rect As Rectangle, ByVal radius As Single)
        ' Traces the outline clockwise from the top edge. Each straight edge is followed by a
        ' quarter arc inside a square of side 2 × radius at the next corner, starting at 270
        ' degrees for the top-right corner. Segments added to one figure are joined by straight
        ' lines, and CloseFigure joins the end back to the start. lv_FAT_DrawItem uses radius 3.
        Dim RoundPath As New Drawing2D.GraphicsPath
        RoundPath.AddLine(rect.X + radius, rect.Y, rect.X + rect.Width - radius * 2, rect.Y)
        RoundPath.AddArc(rect.X + rect.Width - radius * 2, rect.Y, radius * 2, radius * 2, 270, 90)
        RoundPath.AddLine(rect.X + rect.Width, rect.Y + radius, rect.X + rect.Width, rect.Y + rect.Height - radius * 2)
        RoundPath.AddArc(rect.X + rect.Width - radius * 2, rect.Y + rect.Height - radius * 2, radius * 2, radius * 2, 0, 90)
        RoundPath.AddLine(rect.X + rect.Width - radius * 2, rect.Y + rect.Height, rect.X + radius, rect.Y + rect.Height)
        RoundPath.AddArc(rect.X, rect.Y + rect.Height - radius * 2, radius * 2, radius * 2, 90, 90)
        RoundPath.AddLine(rect.X, rect.Y + rect.Height - radius * 2, rect.X, rect.Y + radius)
        RoundPath.AddArc(rect.X, rect.Y, radius * 2, radius * 2, 180, 90)
        RoundPath.CloseFigure()
        g.DrawPath(p, RoundPath)
        RoundPath.Dispose()
    End Sub

#End Region


#Region "Program Initialitation, Control and Termination"
    ''' <summary> Initialitation of Panels, Menu, Tables, Status, Connection, Folders and Communication. </summary>
    Private Sub ProgramStart(ByVal sender As System.Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim g As Graphics = CreateGraphics()
        Dim font As Drawing.Font

        ' DPI is the horizontal dpi divided by 96, so 96 dpi gives 1 and 144 dpi gives 1.5. Column
        ' and status widths are multiplied by it.
        DPI = g.DpiX / 96
        font = New Drawing.Font("Microsoft Sans Serif", 8.25, FontStyle.Regular)

        Try
            'initialisations
            Communication.InitializeCommunication()
            TablesInit()
            ' FoldersInit loads the saved view, language and data path. The status texts set below
            ' come from the language it selects.
            FoldersInit()

            Me.Text = "Datalogger downloader - " & Language.Version
            Me.Menu = mm_Menu
            lv_FAT.Font = font
            lv_Record.Font = font
            rtb_Info.Font = font
            rtb_info2.Font = font

            'status
            StatusInit()
            StatusScanning()

            ' The window stays disabled until Connect finds a device and enables it.
            EnableWindow(False)
            EnableControls(False)

            Application.DoEvents()
        Catch ex As Exception
            ExceptionHandle(ex)
        End Try
    End Sub

    ''' <summary>Clean up on closing.</summary>
    Private Sub ProgramEnd(ByVal sender As System.Object, ByVal e As CancelEventArgs) Handles Me.Closing
        ' Closing the log flushes its buffered entries to the file. The device connection is
        ' closed afterwards.
        Try
            'close log
            LogWriter.Close()
            'disconnect device
            Communication.Disconnect()
        Catch ex As Exception
            ExceptionHandle(ex)
        End Try
    End Sub

    ''' <summary> Open company homepage. </summary>
    Private Sub LinkClicked(ByVal sender As System.Object, ByVal e As LinkClickedEventArgs) Handles rtb_Info.LinkClicked
        ' Opens one of three homepages, chosen by Language.CompanyName. Process.Start passes the
        ' address to the shell, which opens it in the default browser.
        Try
            Select Case Language.CompanyName
                Case "CALRALIA"
                    System.Diagnostics.Process.Start("www.vendor-one.example")
                Case "MITEZA"
                    System.Diagnostics.Process.Start("www.vendor-two.example")
                Case Else
                    System.Diagnostics.Process.Start("www.vendor-three.example")
            End Select
        Catch ex As Exception
            ExceptionHandle(ex)
        End Try
    End Sub
#End Region


#Region "Menu Procedures"
    'Device
    ''' <summary>Controlled refresh of FAT and FDT. </summary>
    Private Sub Device_RefreshRecords() Handles mmi_Refresh.Click
        Dim DisplayedEntries As Integer = 0
        Dim WasSelected() As Boolean
        Dim SelectedRecordOrder As System.Collections.IEnumerator
        Dim SelectedRecord As ListViewItem
        Dim AddedRecords As Integer

        ' The Refresh item is disabled while this runs. It is enabled again at the end, also after
        ' errors, because the Catch falls through to the last line.
        mmi_Refresh.Enabled = False
        Try
            ' With no records yet, only the FAT is read, since there is no selection or displayed
            ' record to carry over.
            If RecordSet.Count = 0 Then
                If Not ReadFat() Then
                    ErrorHandle(FAT_READ_FAIL) 'Reading of FAT error
                End If
                Exit Try
            End If

            ' DisplayedEntries is non-zero only when record 0 is shown and downloaded. It keeps
            ' that record's entry count for comparison after the FAT is read again.
            If DisplayedRecord = 0 And RecordSet(0).IsLoaded Then
                DisplayedEntries = RecordSet(0).NumberOfEntries
            End If

            ' WasSelected keeps each row's selection by index, because ReadFat inserts rows at the
            ' top and the old indices shift.
            ReDim WasSelected(lv_FAT.Items.Count - 1)
            SelectedRecordOrder = lv_FAT.Items.GetEnumerator()
            While SelectedRecordOrder.MoveNext
                SelectedRecord = CType(SelectedRecordOrder.Current, ListViewItem)
                WasSelected(SelectedRecord.Index) = SelectedRecord.Selected
            End While

            ' AddedRecords ends as the number of records added by ReadFat. The old selection flags
            ' are then moved down by that many rows. With 3 items before and 5 after, flags
            ' WasSelected(0..2) go to items 2..4.
            AddedRecords = -lv_FAT.Items.Count
            If Not ReadFat() Then
                ErrorHandle(FAT_READ_FAIL) 'Reading of FAT error
                Exit Try
            End If
            AddedRecords += lv_FAT.Items.Count

            For i As Integer = AddedRecords To lv_FAT.Items.Count - 1
                lv_FAT.Items.Item(i).Selected = WasSelected(i - AddedRecords)
            Next

            If (DisplayedEntries <> 0) Then
                ' The record that was at index 0 now sits at index AddedRecords. It is downloaded
                ' again only when a displayed, loaded record 0 had its entry count change after the
                ' FAT was re-read.
                If Not RecordSet(AddedRecords).NumberOfEntries = DisplayedEntries Then
                    ' With no new rows, AddedRecords is 0 and BW_DoWork appends only the missing
                    ' entries of record 0. Otherwise the record sits at a non-zero index, and
                    ' BW_DoWork clears it and reads it in full.
                    ReDim BwIndex(1)
                    BwIndex(0) = AddedRecords
                    BwRecordsToLoad = 1
                    StatusDownloadingInit(BwRecordsToLoad, 1)
                    BwSave = False
                    BwSaveAs = False
                    BW.RunWorkerAsync()
                End If
            End If
        Catch ex As Exception
            ExceptionHandle(ex)
        End Try
        mmi_Refresh.Enabled = True
    End Sub

    ''' <summary> Erase device memory. </summary>
    Private Sub Device_EraseMemory() Handles mmi_EraseMemory.Click
        Try
            ' DefaultButton2 makes No the default answer, so pressing Enter does not erase.
            If MsgBox(Language.N_EraseData, MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes Then
                Exit Sub
            End If

            If Not Communication.Delete() Then
                ErrorHandle(UNKNOWN) '***Unexpected error has occured.
                Exit Sub
            End If

            ' After a successful erase, the lists are emptied and DisplayedRecord is set to 1603,
            ' so no record counts as displayed. The Record menu stays disabled until ReadFat finds
            ' records again.
            DisplayedRecord = 1603
            lv_FAT.Items.Clear()
            lv_Record.Items.Clear()
            RecordSet.Clear()
            mmi_Record.Enabled = False
        Catch ex As Exception
            ExceptionHandle(ex)
        End Try
    End Sub

    ''' <summary> Teminate program. </summary>
    Private Sub Device_exit() Handles mmi_Exit.Click
        Try
            Me.Close()
        Catch ex As Exception
            ExceptionHandle(ex)
        End Try
    End Sub


    'Record
    ''' <summary> Load selected records to FDT (show in info table). </summary>
    Private Sub Record_Load() Handles mmi_Load.Click, cm_Load.Click
        Dim ItemIndex As Integer

        Dim FatReread As Boolean = False
        Dim AddedRecords As Integer
        Dim WasSelected() As Boolean
        Dim SelectedRecordOrder As System.Collections.IEnumerator
        Dim SelectedRecord As ListViewItem

        Try
            ' Preconditions are at least one selected row and a connected device. Each failure
            ' shows an error and starts nothing.
            If lv_FAT.SelectedItems.Count = 0 Then
                ErrorHandle(NO_RECORDS_LOAD) 'Any record is selected
                Exit Sub
            End If
            If Not IsConnected Then
                ErrorHandle(NO_DEVICE) 'Device is not connected
                Exit Sub
            End If
            ' When the first record's stop address reads FFFFFF, the FAT is read again first. The
            ' record that was first, now at AddedRecords, is then downloaded again even if it is
            ' already loaded.
            If lv_FAT.Items(0).Selected And RecordSet(0).StopAddress = "FFFFFF" Then
                ' The selection is saved by index before ReadFat, as in Device_RefreshRecords.
                ReDim WasSelected(lv_FAT.Items.Count - 1)
                SelectedRecordOrder = lv_FAT.Items.GetEnumerator()
                While SelectedRecordOrder.MoveNext
                    SelectedRecord = CType(SelectedRecordOrder.Current, ListViewItem)
                    WasSelected(SelectedRecord.Index) = SelectedRecord.Selected
                End While

                If Not ReadFat() Then
                    ErrorHandle(FAT_READ_FAIL) 'Reading of FAT error
                    Exit Sub
                End If

                ' AddedRecords is the number of rows inserted by ReadFat. The old selection in
                ' WasSelected is moved down by that many rows.
                AddedRecords = lv_FAT.Items.Count - WasSelected.Length
                For ItemIndex = AddedRecords To lv_FAT.Items.Count - 1
                    lv_FAT.Items(ItemIndex).Selected = WasSelected(ItemIndex - AddedRecords)
                Next
                FatReread = True
            End If

            ' One slot more than the selection, as BwIndex requires. Only rows not yet downloaded,
            ' plus the first record after a FAT re-read, are queued; rows already loaded are only
            ' deselected.
            ReDim BwIndex(lv_FAT.SelectedItems.Count)
            BwRecordsToLoad = 0

            SelectedRecordOrder = lv_FAT.SelectedItems.GetEnumerator()
            While SelectedRecordOrder.MoveNext
                SelectedRecord = CType(SelectedRecordOrder.Current, ListViewItem)
                If Not RecordSet(SelectedRecord.Index).IsLoaded Or ((SelectedRecord.Index = AddedRecords) And (FatReread = True)) Then
                    ' Record is not yet loaded
                    BwIndex.SetValue(SelectedRecord.Index, BwRecordsToLoad)
                    BwRecordsToLoad += 1
                Else
                    'Record is already loaded
                    lv_FAT.Items(SelectedRecord.Index).Selected = False
                End If
            End While

            ' If every selected record was already loaded, nothing starts and the window stays
            ' enabled.
            If BwRecordsToLoad = 0 Then
                Exit Sub
            End If

            ' StatusDownloadingInit locks the window and menus before BW starts. RunWorkerAsync
            ' throws if it is called again while the worker is busy.
            StatusDownloadingInit(BwRecordsToLoad, 1)

            BwSave = False
            BwSaveAs = False
            BW.RunWorkerAsync()
        Catch ex As Exception
            ErrorHandle(UNKNOWN) 'Unexpected error has occured!
            ExceptionHandle(ex)
        End Try
    End Sub

    ''' <summary> Saves selected records. </summary>
    Private Sub Record_Save() Handles mmi_Save.Click, cm_Save.Click
        Dim ItemIndex As Integer
        Dim Rec_Path As String

        Dim FatReread As Boolean = False
        Dim AddedRecords As Integer
        Dim WasSelected() As Boolean
        Dim SelectedRecordOrder As System.Collections.IEnumerator
        Dim SelectedRecord As ListViewItem

        Try
            If lv_FAT.SelectedItems.Count = 0 Then
                ErrorHandle(NO_RECORDS_SAVE) ' Any record is selected
                Exit Sub
            End If
            If Not IsConnected Then
                ErrorHandle(NO_DEVICE) 'Device is not connected
                Exit Sub
            End If
            ' Without a data path, the folder dialog asks for one. The choice is stored at once
            ' with ConfigSave and shown with UpdatePath; Cancel ends the save.
            If DataPath = "" Then
                If fbd_Data.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    If fbd_Data.SelectedPath = "" Then
                        ErrorHandle(NO_PATH) 'No directory was selected. Operation aborted!
                        Exit Sub
                    Else
                        DataPath = fbd_Data.SelectedPath
                        ConfigSave()
                        UpdatePath()
                    End If
                Else
                    Exit Sub
                End If
            End If
            ' The FAT is re-read for an unfinished first record, the same way as in Record_Load.
            If lv_FAT.Items(0).Selected And RecordSet(0).StopAddress = "FFFFFF" Then
                ReDim WasSelected(lv_FAT.Items.Count - 1)

                SelectedRecordOrder = lv_FAT.Items.GetEnumerator()
                While SelectedRecordOrder.MoveNext
                    SelectedRecord = CType(SelectedRecordOrder.Current, ListViewItem)
                    WasSelected(SelectedRecord.Index) = SelectedRecord.Selected
                End While
                If Not ReadFat() Then
                    ErrorHandle(FAT_READ_FAIL) 'Reading of FAT error
                    Exit Sub
                End If

                AddedRecords = lv_FAT.Items.Count - WasSelected.Length
                For ItemIndex = AddedRecords To lv_FAT.Items.Count - 1
                    lv_FAT.Items(ItemIndex).Selected = WasSelected(ItemIndex - AddedRecords)
                Next
                FatReread = True
            End If

            ReDim BwIndex(lv_FAT.SelectedItems.Count)
            BwRecordsToLoad = 0

            SelectedRecordOrder = lv_FAT.SelectedItems.GetEnumerator()
            While SelectedRecordOrder.MoveNext
                SelectedRecord = CType(SelectedRecordOrder.Current, ListViewItem)
                ' Records already downloaded are written here, on the UI thread. The rest are
                ' queued for BW_DoWork, which writes them because BwSave is set.
                If Not RecordSet(SelectedRecord.Index).IsLoaded Or (SelectedRecord.Index = AddedRecords And FatReread = True) Then
                    ' Record is not yet loaded
                    BwIndex.SetValue(SelectedRecord.Index, BwRecordsToLoad)
                    BwRecordsToLoad += 1
                Else
                    'Record is already loaded
                    Rec_Path = Replace(DataPath & "\" & RecordSet(SelectedRecord.Index).Name & ".CSV", ":", "-")
                    'only a drive letter keeps its ':' (network paths don't support it)
                    If DataPath.Substring(1, 1) = ":" Then
                        ' Example: DataPath "D:\logs" and name "12:30" give "D-\logs\12-30.CSV"
                        ' after the first Replace. The drive's colon has become the first "-", and
                        ' it is turned back, giving "D:\logs\12-30.CSV".
                        Rec_Path = Replace(Rec_Path, "-", ":", 1, 1)
                    End If
                    If Not File.Exists(Rec_Path) Then
                        File.Create(Rec_Path).Dispose()
                    End If
                    ' Encoding.Unicode writes UTF-16 with a byte-order mark. With append set to
                    ' False, any earlier content of the file is replaced.
                    Using SW As New StreamWriter(Rec_Path, False, Encoding.Unicode)
                        SW.Write(Create_string(SelectedRecord.Index))
                    End Using

                    lv_FAT.Items(SelectedRecord.Index).Selected = False
                End If
            End While


            If BwRecordsToLoad = 0 Then
                Exit Sub
            End If

            StatusDownloadingInit(BwRecordsToLoad, 1)

            BwSave = True
            BwSaveAs = False
            BW.RunWorkerAsync()
        Catch ex As Exception
            ErrorHandle(UNKNOWN) ' Unexpected error has occured. Operation aborted!
            ExceptionHandle(ex)
        End Try
    End Sub

    ''' <summary>Save single record as. </summary>
    Private Sub Record_SaveAs() Handles mmi_SaveAs.Click, cm_SaveAs.Click
        Dim RecordIndex As Integer

        Try
            ' Save As needs exactly one selected record and a connected device.
            If lv_FAT.SelectedItems.Count = 0 Then
                ErrorHandle(NO_RECORD_SAVEAS) 'None records are selected
                Exit Sub
            End If
            If lv_FAT.SelectedItems.Count > 1 Then
                ErrorHandle(TOO_MANY_RECORDS) 'More than one record is selected
                Exit Sub
            End If
            If Not IsConnected Then
                ErrorHandle(NO_DEVICE) 'Device is not connected
                Exit Sub
            End If

            'select file
            sfd_File.InitialDirectory = DataPath
            sfd_File.Filter = "CSV files (*.csv)|*.CSV|All Files (*.*)|*.*"
            ' The proposed file name is the record name with ":" replaced by "-". The file picked
            ' in the dialog is kept in BwPath for BW_DoWork.
            sfd_File.FileName = Replace(RecordSet(lv_FAT.SelectedItems(0).Index).Name & ".CSV", ":", "-")
            If sfd_File.ShowDialog() <> Windows.Forms.DialogResult.OK Then
                Exit Sub
            End If
            BwPath = sfd_File.FileName

            Dim AddedRecords As Integer
            Dim FatReread As Boolean = False

            If lv_FAT.Items(0).Selected And RecordSet(0).StopAddress = "FFFFFF" Then
                ' AddedRecords counts the rows that ReadFat inserted. It stays 0 when no re-read
                ' happens.
                AddedRecords = -lv_FAT.Items.Count
                If Not ReadFat() Then
                    ErrorHandle(FAT_READ_FAIL) 'Reading of FAT error
                    Exit Sub
                End If
                AddedRecords += lv_FAT.Items.Count
                ' After a FAT re-read, the record that was first is at AddedRecords, which gets
                ' selected so SelectedItems(0) refers to it.
                If AddedRecords > 0 Then
                    lv_FAT.Items(AddedRecords).Selected = True
                End If
                FatReread = True
            End If

            BwRecordsToLoad = 0
            RecordIndex = lv_FAT.SelectedItems(0).Index
            'check if record was import from device
            If Not RecordSet(RecordIndex).IsLoaded Or (RecordIndex = AddedRecords And FatReread = True) Then
                ReDim BwIndex(1)
                BwIndex.SetValue(RecordIndex, BwRecordsToLoad)
                BwRecordsToLoad += 1
            Else
                If Not File.Exists(BwPath) Then
                    File.Create(BwPath).Dispose()
                End If

                Using SW As New StreamWriter(BwPath, False, Encoding.Unicode)
                    SW.Write(Create_string(RecordIndex))
                End Using

                lv_FAT.Items(RecordIndex).Selected = False
            End If

            If BwRecordsToLoad = 0 Then
                Exit Sub
            End If

            StatusDownloadingInit(BwRecordsToLoad, 1)

            BwSave = False
            BwSaveAs = True
            BW.RunWorkerAsync()
        Catch ex As Exception
            ErrorHandle(UNKNOWN) 'Unexpected error has occured!
            ExceptionHandle(ex)
        End Try
    End Sub

    'Settings
    'Data View
    ''' <summary>Select simple view for record.</summary>
    Private Sub Settings_Simple() Handles mmi_Simple.Click
        Try
            ' Clicking the view that is already checked does nothing. A change is saved and, if a
            ' record is shown, Help_timer redraws it with the new columns.
            If mmi_Simple.Checked Then
                Exit Sub
            End If

            mmi_Simple.Checked = True
            mmi_Detailed.Checked = False
            ConfigSave()
            If DisplayedRecord <> 1603 Then
                Help_timer.Enabled = True
            End If
        Catch ex As Exception
            ExceptionHandle(ex)
        End Try
    End Sub

    ''' <summary>Select detailed view for record.</summary>
    Private Sub Settings_Detailed() Handles mmi_Detailed.Click
        Try
            If mmi_Detailed.Checked Then
                Exit Sub
            End If

            mmi_Detailed.Checked = True
            mmi_Simple.Checked = False
            ConfigSave()
            If DisplayedRecord <> 1603 Then
                Help_timer.Enabled = True
            End If
        Catch ex As Exception
            ExceptionHandle(ex)
        End Try
    End Sub

    'Language selection
    ''' <summary>Change language to Czech.</summary>
    Private Sub Language_Czech() Handles mmi_Czech.Click
        ' The indices 0, 1 and 2 match the check-mark order in ChangeLanguage.
        ChangeLanguage(0)
    End Sub

    ''' <summary>Change language to English.</summary>
    Private Sub Language_English() Handles mmi_English.Click
        ChangeLanguage(1)
    End Sub

    ''' <summary>Change language to German.</summary>
    Private Sub Language_German() Handles mmi_German.Click
        ChangeLanguage(2)
    End Sub

    'Other
    ''' <summary>Fill info screen, hide record table and selected record in lv_FAT.</summary>
    Private Sub Settings_AboutApplication() Handles mmi_AboutApplication.Click
        Try
            'hide table
            lv_Record.Visible = False

            'display help
            tsm_Function.Text = ""
            tsm_Function.ToolTipText = ""

            ' The shown row is unbolded and DisplayedRecord set to 1603. View and language changes
            ' then redraw no record until another row is clicked.
            If DisplayedRecord <> 1603 Then
                lv_FAT.Items(DisplayedRecord).Font = New Drawing.Font(lv_FAT.Items(DisplayedRecord).Font, FontStyle.Regular)
                DisplayedRecord = 1603
            End If

            Dim SelectedRecord As ListViewItem
            Dim SelectedRecordOrder As System.Collections.IEnumerator
            SelectedRecordOrder = lv_FAT.SelectedItems.GetEnumerator()
            While SelectedRecordOrder.MoveNext
                SelectedRecord = CType(SelectedRecordOrder.Current, ListViewItem)
                SelectedRecord.Selected = False
            End While
        Catch ex As Exception
            ExceptionHandle(ex)
        End Try
    End Sub

#End Region


#Region "Selecting Data Path"

    ''' <summary>Change data path.</summary>
    Private Sub tscb_Folder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tscb_Folder.Click
        Try
            ' After the dialog closes, the same message as in OnEnter is sent to the form.
            FoldersPathUpdate()
            SendMessage(Me.Handle, 295, &H10001, 0)
        Catch ex As Exception
            ExceptionHandle(ex)
        End Try
    End Sub

#End Region


#Region "Table View"
    ''' <summary> Prevent user to change width of row in lv_record. </summary>
    Private Sub lv_Record_ColumnWidthChanging(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnWidthChangingEventArgs) Handles lv_Record.ColumnWidthChanging
        Try
            ' Cancelling and restoring the old width locks the columns. This keeps the zero widths
            ' that TablesDataInit gives to hidden columns.
            e.Cancel = True
            e.NewWidth = lv_Record.Columns(e.ColumnIndex).Width
        Catch ex As Exception
            ExceptionHandle(ex)
        End Try
    End Sub

    ''' <summary> Prevent user to change width of row in lv_FAT. </summary>
    Private Sub lv_FAT_ColumnWidthChanging(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnWidthChangingEventArgs) Handles lv_FAT.ColumnWidthChanging
        Try
            ' Column widths in lv_FAT are locked the same way.
            e.Cancel = True
            e.NewWidth = lv_FAT.Columns(e.ColumnIndex).Width
        Catch ex As Exception
            ExceptionHandle(ex)
        End Try
    End Sub

    ''' <summary> Resize function. </summary>
    Private Sub DMS_Config_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        Try
            tspb_Middlespace.Width = StatusStrip.Width - 893 * DPI
            Application.DoEvents()
        Catch ex As Exception
            ExceptionHandle(ex)
        End Try
    End Sub

    ''' <summary> Toggle selection of records in lv_FAT. </summary>
    Private Sub lv_FAT_ColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lv_FAT.ColumnClick
        Dim i As Integer = 0
        Dim SelectedRecord As ListViewItem
        Dim SelectedRecordOrder As System.Collections.IEnumerator

        Try
            ' Clicking the header toggles the selection: with no row selected every row is
            ' selected, otherwise every row is cleared. For example, two of five rows selected
            ' leads to none selected.
            SelectedRecordOrder = lv_FAT.Items.GetEnumerator()
            While SelectedRecordOrder.MoveNext
                SelectedRecord = SelectedRecordOrder.Current
                If SelectedRecord.Selected = True Then
                    i += 1
                End If
            End While

            If i = 0 Then
                SelectedRecordOrder = lv_FAT.Items.GetEnumerator()
                While SelectedRecordOrder.MoveNext
                    SelectedRecord = SelectedRecordOrder.Current
                    SelectedRecord.Selected = True
                End While
            Else
                SelectedRecordOrder = lv_FAT.Items.GetEnumerator()
                While SelectedRecordOrder.MoveNext
                    SelectedRecord = SelectedRecordOrder.Current
                    SelectedRecord.Selected = False
                End While
            End If
        Catch ex As Exception
            ExceptionHandle(ex)
        End Try
    End Sub

    ''' <summary>Get focus propertie of lv_FAT table.</summary>
    Private Sub lv_FAT_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles lv_FAT.MouseEnter
        Try
            SendMessage(Me.Handle, 295, &H10001, 0)
        Catch ex As Exception
            ExceptionHandle(ex)
        End Try
    End Sub

    ''' <summary>Change background color of actual selected item.</summary>
    Private Sub lv_FAT_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles lv_FAT.MouseDown
        Try
            ' LocationTest returns the row under the pointer, or 1603. A click on a row starts
            ' drag selection from it through MouseDownSign and LastClickedItem. With Shift or Ctrl
            ' held, the list's own multi-select handles the click and the displayed record stays
            ' the same.
            MouseIndex = LocationTest(e)
            If MouseIndex <> 1603 Then
                MouseDownSign = True
                LastClickedItem = MouseIndex
                If (My.Computer.Keyboard.ShiftKeyDown) Or (My.Computer.Keyboard.CtrlKeyDown) Then
                    Exit Try
                End If

                ' Clicking the row already shown stops here, so no redraw is queued.
                If DisplayedRecord = MouseIndex Then
                    Exit Sub
                End If

                ' The clicked row becomes bold and the previous one regular again. DisplayedRecord
                ' moves to the clicked row, and ReDrawRecord asks lv_FAT_MouseUp to start the
                ' redraw.
                lv_FAT.Items(MouseIndex).Font = New Drawing.Font(lv_FAT.Items(MouseIndex).Font, FontStyle.Bold)
                If Not RecordSet.Item(MouseIndex).IsLoaded Then
                    lv_FAT.Items(MouseIndex).ForeColor = Color.Gray
                End If

                If DisplayedRecord <> 1603 Then
                    lv_FAT.Items(DisplayedRecord).Font = New Drawing.Font(lv_FAT.Items(DisplayedRecord).Font, FontStyle.Regular)
                    If Not RecordSet.Item(DisplayedRecord).IsLoaded Then
                        lv_FAT.Items(DisplayedRecord).ForeColor = Color.Gray
                    End If
                End If

                DisplayedRecord = MouseIndex
                ReDrawRecord = True
            End If
        Catch ex As Exception
            ExceptionHandle(ex)
        End Try
    End Sub

    ''' <summary>Update lv_FAT highlight.</summary>
    Private Sub lv_FAT_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles lv_FAT.MouseLeave
        Try
            If MouseIndex <> 1603 Then
                Dim MouseTempIndex As Integer
                MouseTempIndex = MouseIndex
                ' MouseIndex is cleared before the redraw, so lv_FAT_DrawItem paints the row
                ' without the hover highlight.
                MouseIndex = 1603
                lv_FAT.RedrawItems(MouseTempIndex, MouseTempIndex, False)
                Application.DoEvents()
            End If
        Catch ex As Exception
            ExceptionHandle(ex)
        End Try
    End Sub

    ''' <summary>Update lv_FAT highlight and selected items.</summary>
    Private Sub lv_FAT_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles lv_FAT.MouseMove
        Dim MouseTempIndex As Integer
        Dim CurrentPosition, i As Integer
        Try
            ' While the button is held, the selection becomes the continuous range between
            ' LastClickedItem and the row under the pointer, and every other row is cleared.
            ' Example: pressing on row 2 and dragging to row 5 selects rows 2 to 5; dragging back
            ' to row 0 selects rows 0 to 2.
            If MouseDownSign Then
                CurrentPosition = lv_FAT.HitTest(e.Location).Item.Index
                If CurrentPosition = LastClickedItem Then
                    If LastClickedItem <> 0 Then
                        For i = 0 To LastClickedItem - 1
                            lv_FAT.Items(i).Selected = False
                        Next
                    End If

                    lv_FAT.Items(CurrentPosition).Selected = True

                    If LastClickedItem <> lv_FAT.Items.Count Then
                        For i = LastClickedItem + 1 To lv_FAT.Items.Count - 1
                            lv_FAT.Items(i).Selected = False
                        Next
                    End If
                    Exit Sub
                ElseIf CurrentPosition < LastClickedItem Then
                    If CurrentPosition <> 0 Then
                        For i = 0 To CurrentPosition - 1
                            lv_FAT.Items(i).Selected = False
                        Next
                    End If
                    For i = CurrentPosition To LastClickedItem
                        lv_FAT.Items(i).Selected = True
                    Next
                    If LastClickedItem <> lv_FAT.Items.Count Then
                        For i = LastClickedItem + 1 To lv_FAT.Items.Count - 1
                            lv_FAT.Items(i).Selected = False
                        Next
                    End If
                Else
                    If LastClickedItem <> 0 Then
                        For i = 0 To LastClickedItem - 1
                            lv_FAT.Items(i).Selected = False
                        Next
                    End If
                    For i = LastClickedItem To CurrentPosition
                        lv_FAT.Items(i).Selected = True
                    Next
                    If CurrentPosition <> lv_FAT.Items.Count Then
                        For i = CurrentPosition + 1 To lv_FAT.Items.Count - 1
                            lv_FAT.Items(i).Selected = False
                        Next
                    End If
                End If
            Else
                ' With no button held, only the rows whose hover state changed are redrawn: the
                ' one the pointer left and the one it entered.
                MouseTempIndex = MouseIndex
                MouseIndex = LocationTest(e)
                If (MouseIndex <> MouseTempIndex) Then
                    If MouseTempIndex <> 1603 Then
                        lv_FAT.RedrawItems(MouseTempIndex, MouseTempIndex, False)
                    End If
                    If MouseIndex <> 1603 Then
                        lv_FAT.RedrawItems(MouseIndex, MouseIndex, False)
                    End If
                End If
            End If
        Catch ex As Exception
            ExceptionHandle(ex)
        End Try
    End Sub

    ''' <summary>Change selected items and start look for a new record.</summary>
    Private Sub lv_FAT_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles lv_FAT.MouseUp
        Try
            ' Ends drag selection. If MouseDown changed the displayed record, Help_timer runs
            ' TablesDataLoad once the button is released rather than during the drag.
            MouseDownSign = False
            If ReDrawRecord Then
                Help_timer.Enabled = True
                ReDrawRecord = False
            End If
        Catch ex As Exception
            ExceptionHandle(ex)
        End Try
    End Sub

#End Region


#Region "Program Specific Procedures"

    ''' <summary>Locate which item on FAT is mouse over.</summary>
    ''' <param name="e">Mouse position event.</param>
    ''' <returns>Index of item that is selected.</returns>
    Private Function LocationTest(ByVal e As MouseEventArgs) As Integer
        ' The row comes from the first item's bounds: the pointer's Y minus item 0's top,
        ' integer-divided by the row height. When the list is scrolled, item 0's top is negative;
        ' with rows 17 pixels high, a top of −34 and a pointer Y of 30, the result is 64 \ 17 = 3.
        Dim Rectangle_temp As Rectangle = lv_FAT.Items.Item(0).GetBounds(ItemBoundsPortion.Entire)
        Dim ItemHeight As Integer = Rectangle_temp.Height
        Dim ItemPosition As Integer = Rectangle_temp.Y
        Dim SelectedIndex As Integer = 1603
        Dim RelativePosition As Integer
        Try
            'Update mouseover of lv_FAT.Item
            If (e.Location.X <= 170 * DPI) And (e.Location.Y >= 24) Then
                RelativePosition = (e.Location.Y - ItemPosition) \ ItemHeight
                ' \ is integer divion (returns absolutly integer).
                ' / is normal dividing (retursn with decimal places).
                If RelativePosition <= (lv_FAT.Items.Count - 1) Then
                    SelectedIndex = RelativePosition
                End If
            End If
        Catch ex As Exception
            ExceptionHandle(ex)
        End Try
        LocationTest = SelectedIndex
    End Function

    ''' <summary>Load data from device and optionaly save to file.</summary>
    Private Sub BW_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BW.DoWork
        ' Runs on a worker thread. For each queued index it reads the record's entries from the
        ' device in blocks, adds them through LoadEntries, marks the record loaded and, depending
        ' on BwSave or BwSaveAs, writes it to a file. ReportProgress with UserState True carries
        ' entry counts; with False it carries the finished record's position in BwIndex.
        Dim Buffer As Byte() = New Byte(31) {}
        Dim i As Integer
        Dim Index As Integer
        Dim Address As String
        Dim LoadedEntries As Integer
        Dim EntriesToRead As Integer
        Dim LoadLength As Integer

        Try
            For i = 0 To BwRecordsToLoad - 1
                Index = BwIndex(i)
                Address = RecordSet(Index).StartAddress
                ' Record 0 may already hold entries, and reading resumes after them. Each entry
                ' takes 32 bytes, so a start of 010000 with 100 entries loaded becomes 010000 +
                ' 3200 = 010C80, padded to six hex digits.
                If Index = 0 Then
                    'FDT first record
                    If RecordSet(Index).IsLoaded Then
                        Address = Hex(Convert.ToInt32(Address, 16) + RecordSet(Index).EntrySet.Count * 32).PadLeft(6, "0"c)
                    End If
                    ' Only the entries still missing are counted for the bar: NumberOfEntries
                    ' minus the entries already held.
                    BwItemsToLoad = RecordSet(Index).NumberOfEntries - RecordSet(Index).EntrySet.Count
                    BW.ReportProgress(0, True)
                    LoadedEntries = 0
                    'read data from record until whole sector is loaded
                    Do
                        ' Reaching address 7F0000 also stops reading, as does a short block.
                        If Address = "7F0000" Then
                            Exit Do
                        End If
                        ' DataRead replaces Buffer with what it read, and the loop relies on its
                        ' length. A full 32768-byte block (1024 entries) moves the address on by
                        ' 32768 and reads again; anything shorter ends the record.
                        If Not DataRead(Buffer, Address) Then
                            ' A failed read ends the whole run; records finished before it stay
                            ' loaded.
                            ErrorHandle(DATA_READ_FAIL)
                            Exit Sub
                        End If
                        LoadedEntries += CInt(Buffer.Length / 32)
                        BW.ReportProgress(LoadedEntries, True)
                        RecordSet(Index).LoadEntries(Buffer, Buffer.Count)
                        If Buffer.Length = 32768 Then
                            Address = Hex(Convert.ToInt32(Address, 16) + 32768).PadLeft(6, "0"c)
                        End If
                    Loop Until Buffer.Length < 32768
                Else
                    'other records
                    RecordSet(Index).EntrySet.Clear()
                    ' Records other than record 0 are always read in full, after their old entries
                    ' are cleared.
                    BwItemsToLoad = RecordSet(Index).NumberOfEntries
                    BW.ReportProgress(0, True)
                    LoadedEntries = 0
                    EntriesToRead = BwItemsToLoad
                    Do
                        ' A block holds at most 1024 entries of 32 bytes, which is 32768 bytes.
                        ' Example: 2500 entries are read as 1024, 1024 and 452, at the start
                        ' address, at +32768 and at +65536.
                        If EntriesToRead > 1024 Then
                            LoadLength = 1024
                            EntriesToRead -= 1024
                        Else
                            LoadLength = EntriesToRead
                            EntriesToRead = 0
                        End If
                        If Not DataRead(Buffer, Address, LoadLength * 32) Then
                            ErrorHandle(DATA_READ_FAIL)
                            Exit Sub
                        End If
                        LoadedEntries += LoadLength
                        BW.ReportProgress(LoadedEntries, True)
                        RecordSet(Index).LoadEntries(Buffer, LoadLength * 32)
                        If EntriesToRead > 0 Then
                            Address = Hex(Convert.ToInt32(Address, 16) + 32768).PadLeft(6, "0"c)
                        End If
                    Loop Until EntriesToRead = 0
                End If
                RecordSet(Index).SetLoaded(True)
                ' Reporting with False lets BW_ProgressChanged set the row's normal colour and
                ' deselect it.
                BW.ReportProgress(i, False)
                If BwSave Then
                    'save file
                    BwPath = Replace(DataPath & "\" & RecordSet(Index).Name & ".CSV", ":", "-")
                    'only a drive letter keeps its ':' (network paths don't support it)
                    If DataPath.Substring(1, 1) = ":" Then
                        BwPath = Replace(BwPath, "-", ":", 1, 1)
                    End If
                    If Not File.Exists(BwPath) Then
                        File.Create(BwPath).Dispose()
                    End If
                    Using SW As New StreamWriter(BwPath, False, Encoding.Unicode)
                        SW.Write(Create_string(Index))
                    End Using
                End If
                ' For Save As, BwPath is the file chosen in Record_SaveAs before the worker
                ' started.
                If BwSaveAs Then
                    If Not File.Exists(BwPath) Then
                        File.Create(BwPath).Dispose()
                    End If

                    Using SW As New StreamWriter(BwPath, False, Encoding.Unicode)
                        SW.Write(Create_string(Index))
                    End Using
                End If
            Next
        Catch ex As Exception
            ' An exception skips the remaining records. BW_RunWorkerCompleted still runs
            ' afterwards and unlocks the window.
            ErrorHandle(UNKNOWN) ' Unexpected error has occured. Operation aborted!
            ExceptionHandle(ex)
        End Try
    End Sub

    ''' <summary>Update status bars during loading.</summary>
    Private Sub BW_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BW.ProgressChanged
        ' Runs on the UI thread. With UserState True, 0 starts a new bar sized by BwItemsToLoad,
        ' and other values move the bar to that entry count. With False, ProgressPercentage is the
        ' finished record's index in BwIndex: its row gets normal text colour and is deselected,
        ' and the counter shows the next record number, so after slot 0 it shows 2 of N.
        If CBool(e.UserState) Then
            If e.ProgressPercentage = 0 Then
                StatusLoadingInit(BwItemsToLoad)
            Else
                StatusLoadingStep(e.ProgressPercentage)
            End If
        Else
            StatusDownloadingStep(BwRecordsToLoad, e.ProgressPercentage + 2)
            lv_FAT.Items(BwIndex(e.ProgressPercentage)).ForeColor = SystemColors.WindowText
            lv_FAT.Items(BwIndex(e.ProgressPercentage)).Selected = False
        End If

        Application.DoEvents()
    End Sub

    ''' <summary>Acctions after loading complitation.</summary>
    Private Sub BW_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BW.RunWorkerCompleted
        Try
            Dim i As Integer
            ' If the displayed record was among those downloaded, Help_timer redraws it with its
            ' new entries. In either case the window and menus are unlocked.
            For i = 0 To BwRecordsToLoad
                If BwIndex(i) = DisplayedRecord Then
                    'redraw tables to show info acording to loading proccess
                    Help_timer.Enabled = True
                    Exit For
                End If
            Next
            StatusDownloadingEnd()
        Catch ex As Exception
            ErrorHandle(UNKNOWN) 'Unexpected error has occured. Operation aborted!
            ExceptionHandle(ex)
        End Try
    End Sub

    Public Function CountCharacter(ByVal value As String, ByVal ch As Char) As Integer
        ' Counts matching characters with LINQ over the string. FormatPath calls it with the
        ' directory separator.
        Return value.Count(Function(c As Char) c = ch)
    End Function

    Public Function GetNthIndex(ByVal searchString As String, ByVal charToFind As Char, ByVal n As Integer) As Integer
        ' n counts from 1. The result is the 0-based position of the n-th match, or −1 when there
        ' are fewer than n matches or n is below 1. Example: "C:\a\b" with "\" and n = 2 gives 4.
        Dim queryResult = searchString.Select(Function(c, i) New With {.Character = c, .Index = i}).Where(Function(x) x.Character = charToFind).ElementAtOrDefault(n - 1)
        If queryResult Is Nothing Then Return -1
        Return queryResult.Index
    End Function

#End Region


#Region "Language Selection"

    ''' <summary>Apply language to all controls.</summary>
    Private Sub ApplyLanguage()
        'Control strings
        mmi_Device.Text = Language.M_Device
        ' Copies the current Language strings to the menu and context-menu items, the info boxes
        ' and the status tooltips. The lv_Record headers are handled by TablesDataInit instead.
        mmi_Refresh.Text = Language.M_Refresh
        mmi_EraseMemory.Text = Language.M_EraseMemory
        mmi_Exit.Text = Language.M_Exit
        mmi_Settings.Text = Language.M_Settings
        mmi_DataView.Text = Language.M_DataView
        mmi_Simple.Text = Language.M_Simple
        mmi_Detailed.Text = Language.M_Detailed
        mmi_AboutApplication.Text = Language.M_AboutApplication
        mmi_Record.Text = Language.M_Record
        mmi_Load.Text = Language.M_Load
        mmi_Save.Text = Language.M_Save
        mmi_SaveAs.Text = Language.M_SaveAs
        mmi_Language.Text = Language.M_Language
        mmi_Czech.Text = Language.M_Czech
        mmi_English.Text = Language.M_English
        mmi_German.Text = Language.M_German
        cm_Load.Text = Language.M_Load
        cm_Save.Text = Language.M_Save
        cm_SaveAs.Text = Language.M_SaveAs
        SetInfo()
        'Tooltips
        tssl_MemoryUsage.ToolTipText = Language.T_MemoryUsage
        tssl_NumberOfRecords.ToolTipText = Language.T_NumberOfRecords
    End Sub

    ''' <summary>Set info in Info Screen.</summary>
    Private Sub SetInfo()
        'RichText Box
        rtb_Info.Text = Language.I_Info
        ' The whole text gets 15 more pixels of indent on each side. Collapsing the selection
        ' afterwards leaves no text highlighted.
        rtb_Info.SelectAll()
        rtb_Info.SelectionIndent += 15
        rtb_Info.SelectionRightIndent += 15
        rtb_Info.SelectionLength = 0
        rtb_Info.SelectionBackColor = rtb_Info.BackColor

        ' The second box is shown only when the language supplies a second text.
        If Language.I_Info2 = "" Then
            rtb_info2.Visible = False
        Else
            rtb_info2.Visible = True
            rtb_info2.Text = Language.I_Info2
            rtb_info2.SelectAll()
            rtb_info2.SelectionIndent += 15
            rtb_info2.SelectionRightIndent += 15
            rtb_info2.SelectionLength = 0
            rtb_info2.SelectionBackColor = rtb_Info.BackColor
        End If
    End Sub

    ''' <summary>Save config file.</summary>
    Private Sub ConfigSave()
        ' Writes the same three lines that FoldersInit reads. Nothing is written while
        ' ProgramSelect is set, and a failure only goes to the log.
        If Not ProgramSelect Then
            Try
                Dim ConfigFile As String
                ConfigFile = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Datalogger downloader\Settings.txt"
                Dim WS As New StreamWriter(ConfigFile, False, Encoding.Unicode)

                If mmi_Simple.Checked Then
                    WS.Write("0")
                Else
                    WS.Write("1")
                End If

                WS.Write(vbNewLine & LanguageIndex)
                WS.Write(vbNewLine & DataPath)
                WS.Close()
            Catch ex As Exception
                ExceptionHandle(ex)
            End Try
        End If
    End Sub

    ''' <summary>Change language to acording to Language.LanguageIndex.</summary>
    Private Sub ChangeLanguage()
        ChangeLanguage(LanguageIndex)
    End Sub

    ''' <summary>Change languge to acoording to index.</summary>
    ''' <param name="Index">Index of language to load.</param>
    Private Sub ChangeLanguage(ByVal Index As Integer)
        ' For indices 0 to 2, one language item is checked. Any other index leaves all three
        ' unchecked but is still stored and saved.
        mmi_Czech.Checked = (Index = 0)
        mmi_English.Checked = (Index = 1)
        mmi_German.Checked = (Index = 2)

        LanguageIndex = Index
        ApplyLanguage()
        UpdatePath()
        ' Column headers are refreshed only while a record is displayed. The memory status is
        ' refreshed only while a device is connected, because StatusInfo reads the device
        ' addresses.
        If DisplayedRecord <> 1603 Then
            TablesDataInit(DisplayedRecord)
        End If
        If IsConnected Then
            StatusInfo()
        End If
        ConfigSave()
    End Sub

#End Region


#Region "Exception handling"

    Dim LogWriter As StreamWriter

    Public Sub ExceptionHandle(ByVal ex As Exception)
        Try
            ' Writes a timestamp, a separator line and the full exception text. Errors while
            ' logging, including a log that is not open yet, are swallowed by the empty Catch, so
            ' this method does not throw.
            LogWriter.WriteLine(Now.ToString("yyyy/MM/dd HH:mm:ss"))
            LogWriter.WriteLine("--------------------------------------")
            LogWriter.WriteLine(ex.ToString & vbNewLine)
        Catch
        End Try
    End Sub

#End Region


#Region "Device Management"
    ''' <summary>Open connection.</summary>
    Private Sub Connect() Handles Connect_timer.Tick
        Dim SN As String = ""
        Dim Range As String = ""
        Dim DeviceType As String = ""

        Try
            ' The timer is stopped during an attempt and restarted after a failed open or start,
            ' so attempts repeat at the timer's interval until a device answers.
            Connect_timer.Enabled = False
            If Not Communication.Open() Then
                Connect_timer.Enabled = True
                StatusScanning()
                Exit Try
            End If

            SetInfo()

            StatusConnecting()
            ' Start fills SN, Range and DeviceType through its arguments. A failed start closes
            ' the connection and returns to scanning.
            If Not Communication.Start(SN, Range, DeviceType) Then
                Communication.Close()
                StatusScanning()
                Connect_timer.Enabled = True
                Exit Try
            End If
            ' The same device, or the first device when no serial number is stored yet, keeps the
            ' existing records. A different serial number asks the user: Yes clears the records
            ' and lists before continuing, and No marks the device as not connected and stops
            ' here.
            If SerialNumber = SN Or SerialNumber = "" Then
                EnableControls(True)
                EnableWindow(True)
            ElseIf MsgBox(Language.N_DifferentDevice, MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.DefaultButton2) = MsgBoxResult.Yes Then
                DisplayedRecord = 1603
                RecordSet.Clear()
                lv_Record.Items.Clear()
                lv_FAT.Items.Clear()
            Else
                Connected(False)
                StatusConnected()
                Exit Try
            End If

            Connected(True)
            ' Disconnect_Timer then polls the device and hands control back to Connect_timer when
            ' a check fails.
            Disconnect_Timer.Enabled = True
            SetSerialNumber(SN)
            SetRange(Range)
            SetType(DeviceType)

            h_Device.Text = Device.Type & " (SN: " & SerialNumber & ")"

            ' The FAT is read only when the device type ends in "L".
            If Device.Type(Device.Type.Length - 1) = "L" Then
                If Not ReadFat() Then
                    ErrorHandle(FAT_READ_FAIL) 'Reading of FAT error
                    Exit Sub
                End If
            End If

            StatusConnected()


        Catch ex As Exception
            ErrorHandle(UNKNOWN) 'Unexpected error has occured. Operation aborted!
            ExceptionHandle(ex)
        End Try
    End Sub

    ''' <summary> Check if device is connected. When not, start connection proccess. </summary>
    Private Sub Disconnect() Handles Disconnect_Timer.Tick
        Try
            ' Runs on Disconnect_Timer ticks. A failed check closes the connection, swaps the
            ' timers so Connect resumes scanning, and marks the device as disconnected. Records
            ' already in the lists are kept.
            If Not Communication.Check() Then
                Communication.Close()
                Connect_timer.Enabled = True
                Disconnect_Timer.Enabled = False
                StatusScanning()
                Connected(False)
            End If
        Catch ex As Exception
            ExceptionHandle(ex)
        End Try
    End Sub

    Private Function ReadFat() As Boolean
        Dim ItemCount As Integer
        Dim Address As String = ""
        ' ItemCount is the row count before the read; comparing it with RecordSet afterwards shows
        ' how many records LoadRecords added. The function returns False only when the FAT read
        ' itself fails.
        ItemCount = lv_FAT.Items.Count
        Dim Buffer(16) As Byte
        If Not FatRead(Buffer, Address) Then
            Return False
        End If
        SetAddress(Address)
        StatusInfo()
        ' This fixed address value means the FAT holds no records. The Record menu is disabled and
        ' the lists are left as they are.
        If Address = "7FBFF0000000" Then
            'FAT empty
            mmi_Record.Enabled = False
            Return True
        Else
            mmi_Record.Enabled = True
            LoadRecords(Buffer)
            ' If RecordSet did not grow, there are no rows to insert. Otherwise the new records
            ' are taken from RecordSet(0) upward and inserted at row 0 from last to first, so row
            ' i shows RecordSet(i) and the older rows move down.
            If RecordSet.Count <= ItemCount Then
                Return True
            Else
                If DisplayedRecord <> 1603 Then
                    ' DisplayedRecord moves down by the same count, so it still points to the same
                    ' record. Example: with 3 rows before and 5 records after, RecordSet(1) and
                    ' then RecordSet(0) are inserted at the top, and a displayed record 1 becomes
                    ' 3.
                    DisplayedRecord += RecordSet.Count - ItemCount
                End If
                For i As Integer = RecordSet.Count - ItemCount - 1 To 0 Step -1
                    lv_FAT.Items.Insert(0, New ListViewItem(RecordSet.Item(i).Name, 0))
                    ' New rows start gray, marking them as not downloaded. BW_ProgressChanged sets
                    ' the normal colour once a record is loaded.
                    lv_FAT.Items(0).ForeColor = Color.Gray
                Next
                Return True
            End If
        End If
    End Function
#End Region

#Region "Windows API"

    ''' <summary>
    ''' SetWindowTheme is declared twice, once taking a HandleRef and once an IntPtr window handle.
    ''' Both map to the same uxtheme.dll export.
    ''' </summary>
    Declare Unicode Function SetWindowTheme Lib "uxtheme.dll" (ByVal hWnd As HandleRef, ByVal pszSubAppName As String, ByVal pszSubIdList As String) As Integer

    <DllImport("uxtheme.dll", EntryPoint:="SetWindowTheme", ExactSpelling:=True, CharSet:=CharSet.Unicode)> _
    Public Shared Function SetWindowTheme(ByVal hWnd As IntPtr, ByVal pszSubAppName As String, ByVal pszSubIdList As String) As Integer
    End Function

    ''' <summary>
    ''' Declare Auto lets the runtime choose the ANSI or Unicode entry point of SendMessage.
    ''' OnEnter, tscb_Folder_Click and lv_FAT_MouseEnter call it.
    ''' </summary>
    Declare Auto Function SendMessage Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    ''' <summary>
    ''' Returns the scroll box position of a window's scroll bar. SB_HORZ or SB_VERT picks which
    ''' bar.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="GetScrollPos", CharSet:=CharSet.Auto)> _
    Public Shared Function GetScrollPos(ByVal hWnd As IntPtr, ByVal nBar As Integer) As Integer
    End Function

#End Region

End Class
