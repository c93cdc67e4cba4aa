Imports System.Reflection

Public Class SettingsJobTests
    Inherits MeterSession

    ''' <summary>
    ''' Closing the form and starting again makes the asserts that follow read what was reloaded
    ''' from the settings file, not state left in the old form.
    ''' </summary>
    Private Sub Restart()
        Form.Close()
        StartMain()
    End Sub

    <Fact>
    Public Sub DataViewChangesTableAndCsvAndIsStored()
        Directory.CreateDirectory(DataFolder)
        WriteSettings(DataFolder)
        WriteMeter(TwoRecords)
        StartConnected()
        ClickRecord(1)
        Load(1)
        ' Waiting for three rows means the view switch below acts on a filled record table.
        WaitFor(Function() Form.lv_Record.Items.Count = 3)

        Form.mmi_Detailed.PerformClick()
        WaitFor(Function() Form.lv_Record.Columns(2).Width > 0)
        ' In detailed view the headers sit at columns 2, 5, 7 and 8. Column 6 is then visible and
        ' holds the unit "bar".
        Assert.Equal({"Indication", "Pressure", "MAX", "Unit"}, {2, 5, 7, 8}.Select(Function(c) Form.lv_Record.Columns(c).Text).ToArray())
        Assert.True(Form.lv_Record.Columns(6).Width > 0)
        Assert.Equal("bar", Form.lv_Record.Items(0).SubItems(6).Text)
        Form.lv_FAT.Items(1).Selected = True
        Form.mmi_Save.PerformClick()
        ' Single() fails unless the save left exactly one file in DataFolder.
        Dim Csv() As String = File.ReadAllLines(Directory.GetFiles(DataFolder).Single(), Encoding.Unicode)
        ' The saved file separates fields with tabs. It has nine columns, and each value is
        ' followed by its own Unit column, e.g. MAX "7.000" then "bar".
        Assert.Equal(String.Join(vbTab, {"Indication", "Date", "Temperature [°C]", "Pressure", "Unit", "MAX", "Unit", "MIN", "Unit"}), Csv(0))
        Assert.Equal(String.Join(vbTab, {"65", "2014-12-16 10:00:02", "21.0", "2.000", "bar", "7.000", "bar", "3.000", "bar"}), Csv(1))
        Assert.Equal("1", File.ReadAllLines(SettingsFile, Encoding.Unicode)(0))

        Restart()
        Assert.True(Form.mmi_Detailed.Checked)
        Form.mmi_Simple.PerformClick()
        Assert.Equal("0", File.ReadAllLines(SettingsFile, Encoding.Unicode)(0))
    End Sub

    <Fact>
    Public Sub LanguageSwitchesEveryTextAndIsStored()
        StartMain()

        Form.mmi_Czech.PerformClick()
        Assert.Equal({"Zařízení", "Záznam", "Nastavení", "Načíst"}, {Form.mmi_Device.Text, Form.mmi_Record.Text, Form.mmi_Settings.Text, Form.cm_Load.Text})
        Assert.True(Form.mmi_Czech.Checked)
        Assert.False(Form.mmi_English.Checked)
        Assert.Equal("Není zvolena žádná složka.", Form.tscb_Folder.Items(0))
        Form.mmi_English.PerformClick()
        Assert.Equal("Device", Form.mmi_Device.Text)
        Form.mmi_German.PerformClick()
        Assert.Equal({"Gerät", "Speichern unter..."}, {Form.mmi_Device.Text, Form.mmi_SaveAs.Text})
        Assert.Equal("2", File.ReadAllLines(SettingsFile, Encoding.Unicode)(1))

        Restart()
        Assert.Equal("Gerät", Form.mmi_Device.Text)
        Assert.True(Form.mmi_German.Checked)
        ' After restart the status text is the German form of the "Scanning..." shown by the
        ' English start.
        Assert.Equal("Suche...", Form.tssl_ActionInfo.Text)
    End Sub

    <Fact>
    Public Sub AboutApplicationHidesTableAndClearsSelection()
        WriteMeter(TwoRecords)
        StartConnected()
        ClickRecord(1)
        Form.lv_FAT.Items(0).Selected = True

        Form.mmi_AboutApplication.PerformClick()

        Assert.False(Form.lv_Record.Visible)
        Assert.Empty(Form.lv_FAT.SelectedItems)
        Assert.Equal("", Form.tsm_Function.Text)
        ' Record 1, clicked above, is back to regular font once the About page is shown.
        Assert.Equal(FontStyle.Regular, Form.lv_FAT.Items(1).Font.Style)
        Assert.Contains("Utility for processing data saved in DMS datalogger memory.", Form.rtb_Info.Text)
        ' Removing CR lets the check pass whichever line-break style the text box returns.
        Assert.Contains("Datalogger Downloader" & vbLf & "v1.04", Form.rtb_info2.Text.Replace(vbCr, ""))
        Assert.True(Form.rtb_info2.Visible)
    End Sub

    <Fact>
    Public Sub DataFolderIsShownShortenedAndStored()
        Dim Separator As String = Path.DirectorySeparatorChar
        ' The path has 49 characters. In the list, the third directory "cccccccccc" is replaced by
        ' "...", while the root and the last two directories are kept.
        WriteSettings(String.Join(Separator, {"", "aaaaaaaaaa", "bbbbbbbbbb", "cccccccccc", "dddddddddd", "eeee"}))
        StartMain()
        Assert.Equal(String.Join(Separator, {"", "aaaaaaaaaa", "bbbbbbbbbb", "...", "dddddddddd", "eeee"}), Form.tscb_Folder.Items(0))
        Assert.StartsWith("Datalogger downloader", Form.Text)

        Directory.CreateDirectory(DataFolder)
        ' The dialog callback stands in for the user choosing DataFolder in the folder browser.
        OnDialog = Sub(Dialog) Form.fbd_Data.SelectedPath = DataFolder
        Form.tscb_Folder.PerformClick()

        Assert.Single(Boxes)
        Assert.Equal(DataFolder, Form.tscb_Folder.Items(0))
        Assert.Equal(DataFolder, File.ReadAllLines(SettingsFile, Encoding.Unicode)(2))
    End Sub

    <Fact>
    Public Sub HeaderClickSelectsAllThenNoneAndDragSelectsRange()
        WriteMeter(TwoRecords)
        StartConnected()
        ' OnColumnClick is protected, so it is reached through reflection with NonPublic to
        ' simulate a header click.
        Dim OnColumnClick As MethodInfo = GetType(ListView).GetMethod("OnColumnClick", BindingFlags.Instance Or BindingFlags.NonPublic)

        ' A header click selects all rows when none are selected. The next click clears them
        ' again.
        OnColumnClick.Invoke(Form.lv_FAT, {New ColumnClickEventArgs(0)})
        Assert.Equal(2, Form.lv_FAT.SelectedItems.Count)
        OnColumnClick.Invoke(Form.lv_FAT, {New ColumnClickEventArgs(0)})
        Assert.Empty(Form.lv_FAT.SelectedItems)

        ' Dragging from the first record to the second selects both.
        MouseOnRecord(0, "OnMouseDown")
        ' The second record receives both the move and the release, which ends the drag.
        MouseOnRecord(1, "OnMouseMove", "OnMouseUp")
        Assert.Equal(2, Form.lv_FAT.SelectedItems.Count)
    End Sub

    <Fact>
    Public Sub ErrorBoxesForSelectionMeterAndUnexpectedFaults()
        WriteMeter(TwoRecords)
        StartConnected()

        Form.lv_FAT.Items(0).Selected = True
        Form.lv_FAT.Items(1).Selected = True
        Form.mmi_SaveAs.PerformClick()
        ' Two selected records are refused before Save As does anything else.
        Assert.StartsWith("There is too many records selected", Boxes.Last())

        ' The list and the records no longer match: the fault ends in the unexpected-error box.
        Device.RecordSet.Clear()
        Form.mmi_Load.PerformClick()
        Assert.StartsWith("Operation was Not completed successfully.", Boxes.Last())
        ' With only one record selected, Save As passes the count check and reaches the same
        ' mismatch fault.
        Form.lv_FAT.Items(0).Selected = False
        Form.mmi_SaveAs.PerformClick()
        Assert.StartsWith("Operation was Not completed successfully.", Boxes.Last())

        ' Removing the meter file makes the device report a disconnect, which is awaited before
        ' saving.
        File.Delete(MeterPath)
        WaitFor(Function() Not Device.IsConnected)
        Form.mmi_Save.PerformClick()
        Assert.StartsWith("Device has been disconnected.", Boxes.Last())
        ' There is one box per failing action: the selection count, the load, Save As, and the
        ' disconnect.
        Assert.Equal(4, Boxes.Count)
    End Sub

End Class
