''' <summary>
''' Checks the record side of Main: downloading selected records in the background, showing a
''' record's entries in lv_Record, refreshing a record that grew while it is shown, and saving
''' records to CSV files. Each test starts from the meter file and a connected window, then selects
''' records through lv_FAT or ClickRecord. It clicks a menu item and waits until that item is
''' enabled again, which marks the end of the background job. File and folder dialogs are filled in
''' through OnDialog before the timer answers them.
''' </summary>
Public Class RecordJobTests
    Inherits MeterSession

    <Fact>
    Public Sub LoadDownloadsSelectedRecordsInBackground()
        WriteMeter(TwoRecords)
        StartConnected()

        ' With nothing selected, Load shows only a message and downloads nothing. The newest
        ' record has two entries, 000060 and 000080, the slots below the first free one at 0000A0.
        Form.mmi_Load.PerformClick()
        Assert.StartsWith("There is no record selected.", Boxes.Single())
        Load(0, 1)

        Assert.Equal({2, 3}, Device.RecordSet.Select(Function(r) r.EntrySet.Count).ToArray())
        Assert.True(Device.RecordSet.All(Function(r) r.IsLoaded))
        Assert.True(Form.lv_FAT.Items.Cast(Of ListViewItem).All(Function(i) i.ForeColor = Drawing.SystemColors.WindowText))
        Assert.Empty(Form.lv_FAT.SelectedItems)
        Assert.Equal("", Form.tssl_ActionInfo.Text)
    End Sub

    <Fact>
    Public Sub ClickShowsRecordInTable()
        WriteMeter(TwoRecords)
        StartConnected()

        ' A click shows the table at once, but the table stays empty and the function label stays
        ' blank until the record is downloaded.
        ClickRecord(1)
        Assert.True(Form.lv_Record.Visible)
        Assert.Empty(Form.lv_Record.Items)
        Assert.Equal("", Form.tsm_Function.Text)
        Load(1)

        WaitFor(Function() Form.lv_Record.Items.Count = 3)
        Assert.Equal("Selected function: MIN/MAX", Form.tsm_Function.Text)
        Assert.Equal("Pressure [bar]", Form.lv_Record.Columns(5).Text)
        Assert.Equal("MAX [bar]", Form.lv_Record.Columns(7).Text)
        Assert.Equal(0, Form.lv_Record.Columns(2).Width)
        Dim First As ListViewItem = Form.lv_Record.Items(0)
        Assert.Equal({"3", "65", "2014-12-16 10:00:02"}, {First.SubItems(1).Text, First.SubItems(2).Text, First.SubItems(3).Text})
        Assert.Equal({"21.0", "2.000", "7.000", "3.000"}, {First.SubItems(4), First.SubItems(5), First.SubItems(7), First.SubItems(9)}.Select(Function(s) s.Text.Trim).ToArray())
        Assert.Equal(Drawing.Color.LightSkyBlue, First.SubItems(2).BackColor)
        Assert.Equal(Drawing.Color.LightGreen, Form.lv_Record.Items(2).SubItems(10).BackColor)
        Assert.Equal("-1.250", Form.lv_Record.Items(1).SubItems(5).Text.Trim)
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub RefreshDownloadsDisplayedNewestRecordAgainWhenItGrew(NewRecord As Boolean)
        StartAndRefresh()
        ClickRecord(0)
        Load(0)
        WaitFor(Function() Form.lv_Record.Items.Count = 2)
        Form.lv_FAT.Items(1).Selected = True

        ' While the meter stays attached, the open record grows by one entry, and a new record may follow it.
        Dim Logged As String = ThirdRecord(1).Substring(6)
        ' Logged is the third record's entry line without its address, starting at "=". It is
        ' written at 0000A0, which grows the open record, and with NewRecord also at 0000C0 behind
        ' a new table block.
        WriteMeter(TwoRecords.Concat({"0000A0" & Logged}).Concat(If(NewRecord, {"7FC020=00 00 C0 14 0E 0C 12 09 00 00 FF FF FF FF FF FF", "0000C0" & Logged}, {})).ToArray())
        Form.mmi_Refresh.PerformClick()

        ' A new table block puts the new record on top, so the displayed record moves to index 1
        ' and the selected one moves from 1 to 2.
        Dim Shown As Integer = If(NewRecord, 1, 0)
        ' Refresh downloads the displayed record again; the wait ends when loading is done and the
        ' table holds the third entry, newest at the top.
        WaitFor(Function() Form.mmi_Load.Enabled AndAlso Form.lv_Record.Items.Count >= 3)
        Pump(300)
        Assert.Equal(3, Device.RecordSet(Shown).EntrySet.Count)
        Assert.Equal(3, Form.lv_Record.Items.Count)
        Assert.Equal("2014-12-18 09:00:00", Form.lv_Record.Items(0).SubItems(3).Text)
        Assert.Equal(2 + Shown, Names().Length)
        Assert.Equal({Shown + 1}, Form.lv_FAT.SelectedIndices.Cast(Of Integer).ToArray())
    End Sub

    <Fact>
    Public Sub SaveAsksForDataFolderThenWritesOneCsvPerSelectedRecord()
        Directory.CreateDirectory(DataFolder)
        ' The MIN/MAX record's newest entry gives MAX in mbar and MIN in Pa.
        WriteMeter(TwoRecords.Select(Function(l) l.Replace("07 00 00 05 00 00 03 00 00 05", "07 00 00 04 00 00 03 00 00 00")).ToArray())
        StartConnected()
        Load(1)
        ' The data folder is asked for in a dialog. OnDialog sets the path before the timer
        ' answers OK, and the chosen folder then becomes the third line of Settings.txt and the
        ' first item of tscb_Folder.
        OnDialog = Sub(Dialog) Form.fbd_Data.SelectedPath = DataFolder

        Form.lv_FAT.Items(0).Selected = True
        Form.lv_FAT.Items(1).Selected = True
        Form.mmi_Save.PerformClick()
        WaitFor(Function() Form.mmi_Save.Enabled)

        ' The first file by name holds the MIN/MAX record: a header and its three entries, newest
        ' first. The second file holds the two-entry record, a header plus two lines.
        Dim Files() As String = Directory.GetFiles(DataFolder, "*.CSV").OrderBy(Function(f) f).ToArray()
        Assert.Equal(2, Files.Length)
        Assert.Equal({"Date" & vbTab & "Temperature [°C]" & vbTab & "Pressure [bar]" & vbTab & "MAX [mbar]" & vbTab & "MIN [Pa]",
                      "2014-12-16 10:00:02" & vbTab & "21.0" & vbTab & "2.000" & vbTab & "7.000" & vbTab & "3.000",
                      "2014-12-16 10:00:01" & vbTab & "22.0" & vbTab & "-1.250" & vbTab & "6.000" & vbTab & "0.000",
                      "2014-12-16 10:00:00" & vbTab & "22.5" & vbTab & "5.500" & vbTab & "6.000" & vbTab & "4.000"},
                     File.ReadAllLines(Files(0), Encoding.Unicode))
        Assert.Equal("Date" & vbTab & "Temperature [°C]" & vbTab & "Pressure [mbar]", File.ReadAllLines(Files(1), Encoding.Unicode)(0))
        Assert.Equal(3, File.ReadAllLines(Files(1), Encoding.Unicode).Length)
        Assert.Single(Boxes)
        Assert.Equal(DataFolder, File.ReadAllLines(SettingsFile, Encoding.Unicode)(2))
        Assert.Equal(DataFolder, Form.tscb_Folder.Items(0))
    End Sub

    ''' <summary>
    ''' Gathers every control under Parent depth first, each parent before its children, so controls
    ''' nested in the save dialog's panels are found too.
    ''' </summary>
    Private Function AllControls(Parent As Control) As List(Of Control)
        Dim All As New List(Of Control)
        For Each Child As Control In Parent.Controls
            All.Add(Child)
            All.AddRange(AllControls(Child))
        Next
        Return All
    End Function

    <Fact>
    Public Sub SaveAsWritesOneRecordToChosenFile()
        Dim Target As String = Path.Combine(Folder, "chosen.csv")
        WriteMeter(TwoRecords)
        StartConnected()
        ' The file name is typed into the save dialog and its Save button is pressed.
        OnDialog = Sub(Dialog)
                       Dim Controls As List(Of Control) = AllControls(Dialog)
                       ' The file name box is the combo box whose text already ends in .CSV;
                       ' typing Target there and pressing Save closes the dialog with that file.
                       Controls.OfType(Of ComboBox).First(Function(c) c.Text.EndsWith(".CSV")).Text = Target
                       Controls.OfType(Of Button).First(Function(b) b.Text = "Save").PerformClick()
                   End Sub

        Form.lv_FAT.Items(1).Selected = True
        Form.mmi_SaveAs.PerformClick()
        WaitFor(Function() Form.mmi_SaveAs.Enabled AndAlso File.Exists(Target))

        Dim Lines() As String = File.ReadAllLines(Target, Encoding.Unicode)
        ' The file holds a header and the record's three entries, and Save As leaves the record
        ' marked as loaded.
        Assert.Equal(4, Lines.Length)
        Assert.StartsWith("2014-12-16 10:00:02" & vbTab & "21.0", Lines(1))
        Assert.True(Device.RecordSet(1).IsLoaded)
    End Sub

End Class
