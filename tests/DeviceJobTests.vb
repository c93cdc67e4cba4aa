''' <summary>
''' Checks the connection side of Main against the meter file that the FTD2XX module reads:
''' identifying the meter, listing its records, noticing unplugging and replugging, refreshing,
''' erasing and exiting. Each test writes the file with WriteMeter and starts a real Main. It then
''' moves, deletes or rewrites the file to act as the meter, and pumps messages with WaitFor or Pump
''' until the window catches up. Answers must be set with AnswerBoxes before the step that shows a
''' dialog, because the timer answers a box as soon as it is visible; the box texts are then checked
''' in Boxes.
''' </summary>
Public Class DeviceJobTests
    Inherits MeterSession

    ''' <summary>
    ''' The header joins the type and serial read from the meter's registers, and records are listed
    ''' newest first. The older record's three entries follow from its addresses 000000 to 000040 in
    ''' 32-byte slots: 40h / 32 + 1 = 3. The 1024 equals the 4000h bytes from 7FC000 to 800000 split
    ''' into 16-byte table blocks.
    ''' </summary>
    <Fact>
    Public Sub ConnectShowsMeterRecordsAndStatus()
        WriteMeter(TwoRecords)
        StartConnected()

        Assert.Equal("DMS 1000L (SN: 12345)", Form.lv_FAT.Columns(0).Text)
        Assert.Equal({"2014-12-17 08:48:00", "2014-12-16 10:00:00"}, Names())
        Assert.Equal("Memory usage: 0.0%", Form.tssl_MemoryUsage.Text)
        Assert.Equal("Number of records: 2/1024", Form.tssl_NumberOfRecords.Text)
        Assert.Contains("Northwind s.r.o.", Form.rtb_Info.Text)
        Assert.Equal(3, Device.RecordSet(1).NumberOfEntries)
        Assert.True(Form.mmi_Record.Enabled)
    End Sub

    ''' <summary>
    ''' CompanyName is set to None first, so the check proves that Open chose the company from the
    ''' description alone; Close releases the single handle so the next case can open again.
    ''' </summary>
    <Theory>
    <InlineData("Evnoren Pressure Meter", "Evnoren")>
    <InlineData("CALRALIA Pressure Meter", "CALRALIA")>
    <InlineData("MITEZA Pressure Meter", "MITEZA")>
    Public Sub OpenFindsEachKnownMeterByItsName(Description As String, Company As String)
        File.WriteAllLines(MeterPath, {"description=" & Description})
        Language.CompanyName = "None"

        Assert.True(Communication.Open())
        Assert.Equal(Company, Language.CompanyName)
        Communication.Close()
    End Sub

    <Fact>
    Public Sub OpenRefusesUnknownDeviceAndMissingMeter()
        ' No meter file exists yet, because the constructor only sets DMS_METER, so no device is
        ' found; the second file is a device whose description is not a known meter.
        Assert.False(Communication.Open())
        File.WriteAllLines(MeterPath, {"description=USB Serial Converter"})
        Assert.False(Communication.Open())
    End Sub

    <Fact>
    Public Sub TypeWithoutLReadsNoRecordsOnConnect()
        MeterType = "DMS 1000"
        WriteMeter(TwoRecords)
        StartMain()
        WaitFor(Function() Form.lv_FAT.Columns(0).Text = "DMS 1000 (SN: 12345)")
        Pump(300)

        Assert.Empty(Names())
    End Sub

    <Fact>
    Public Sub DisconnectWatchScansAndReconnectsKeepingRecords()
        WriteMeter(TwoRecords)
        StartConnected()

        ' Without the file, every call on the open handle fails with an I/O error and the program
        ' starts scanning. Putting the same file back reconnects the same serial, so the list
        ' stays and no dialog is shown.
        File.Move(MeterPath, MeterPath & ".away")
        WaitFor(Function() Not Device.IsConnected AndAlso Form.tssl_ActionInfo.Text = "Scanning...")
        File.Move(MeterPath & ".away", MeterPath)
        WaitFor(Function() Device.IsConnected AndAlso Form.tssl_ActionInfo.Text = "")

        Assert.Equal({"2014-12-17 08:48:00", "2014-12-16 10:00:00"}, Names())
        Assert.Empty(Boxes)
    End Sub

    <Theory>
    <InlineData(DialogResult.Yes)>
    <InlineData(DialogResult.No)>
    Public Sub OtherSerialNumberAsksBeforeDroppingRecords(Answer As DialogResult)
        WriteMeter(TwoRecords)
        StartConnected()
        File.Delete(MeterPath)
        WaitFor(Function() Not Device.IsConnected)

        AnswerBoxes(Answer)
        Serial = "54321"
        ' The third record's entry line is given address 000000 instead of 0000A0, the first data
        ' slot, to go with this meter's single table block.
        WriteMeter("7FC000=00 00 00 14 0E 0C 12 09 00 00 00 00 00 FF FF FF", ThirdRecord(1).Replace("0000A0=", "000000="))
        WaitFor(Function() Boxes.Count = 1)
        Pump(1500)

        Assert.Contains("Different meter was connected", Boxes(0))
        If Answer = DialogResult.Yes Then
            Assert.True(Device.IsConnected)
            Assert.Equal("DMS 1000L (SN: 54321)", Form.lv_FAT.Columns(0).Text)
            Assert.Equal({"2014-12-18 09:00:00"}, Names())
        Else
            Assert.False(Device.IsConnected)
            Assert.Equal({"2014-12-17 08:48:00", "2014-12-16 10:00:00"}, Names())
        End If
    End Sub

    <Fact>
    Public Sub RefreshPutsNewRecordsOnTopAndKeepsSelection()
        StartAndRefresh()
        Assert.Equal({"2014-12-17 08:48:00", "2014-12-16 10:00:00"}, Names())
        Form.lv_FAT.Items(1).Selected = True

        ' Replugging with the third record appended adds a table block. The selected older record
        ' moves from index 1 to 2 and stays selected, and the record that was open now stops at
        ' 000080, the slot below the third record's start at 0000A0.
        Replug(TwoRecords.Concat(ThirdRecord).ToArray())
        Form.mmi_Refresh.PerformClick()

        Assert.Equal({"2014-12-18 09:00:00", "2014-12-17 08:48:00", "2014-12-16 10:00:00"}, Names())
        Assert.Equal({2}, Form.lv_FAT.SelectedIndices.Cast(Of Integer).ToArray())
        Assert.Equal("FFFFFF", Device.RecordSet(0).StopAddress)
        Assert.Equal("000080", Device.RecordSet(1).StopAddress)
        Assert.Equal("Number of records: 3/1024", Form.tssl_NumberOfRecords.Text)
    End Sub

    <Theory>
    <InlineData(DialogResult.Yes)>
    <InlineData(DialogResult.No)>
    Public Sub EraseMemoryAsksThenClearsMeterAndLists(Answer As DialogResult)
        WriteMeter(TwoRecords)
        StartConnected()
        ClickRecord(1)

        AnswerBoxes(Answer)
        Form.mmi_EraseMemory.PerformClick()

        Assert.Contains("Do you really want to ERASE all data?", Boxes.Single())
        If Answer = DialogResult.Yes Then
            Assert.Empty(Names())
            Assert.Empty(Device.RecordSet)
            ' Erasing drops every ADDRESS= line from the file, leaving the five setting lines that
            ' WriteMeter writes.
            Assert.Equal(5, File.ReadAllLines(MeterPath).Length)
            Form.mmi_Refresh.PerformClick()
            Assert.Empty(Names())
            Assert.Equal("Number of records: 0/1024", Form.tssl_NumberOfRecords.Text)
            ' Records logged after the erase are shown in the table with its columns.
            WriteMeter(TwoRecords)
            Form.mmi_Refresh.PerformClick()
            ClickRecord(1)
            Load(1)
            WaitFor(Function() Form.lv_Record.Items.Count = 3)
            Assert.Equal("Pressure [bar]", Form.lv_Record.Columns(5).Text)
            Assert.Equal(11, Form.lv_Record.Columns.Count)
        Else
            Assert.Equal(2, Names().Length)
            ' With No, the five setting lines and the seven memory lines all stay.
            Assert.Equal(12, File.ReadAllLines(MeterPath).Length)
        End If
    End Sub

    <Fact>
    Public Sub ExitSaysGoodbyeAndClosesLog()
        WriteMeter(TwoRecords)
        StartConnected()

        Form.mmi_Exit.PerformClick()
        Application.DoEvents()

        Assert.True(Form.IsDisposed)
        Assert.False(Communication.Check())
        ' The log is closed: it can be opened without sharing.
        File.Open(Path.Combine(Folder, "Datalogger downloader", "Log.txt"), FileMode.Open, FileAccess.ReadWrite, FileShare.None).Dispose()
    End Sub

End Class
