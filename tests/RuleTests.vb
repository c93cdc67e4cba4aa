''' <summary>
''' Tests Device, Entry and Record directly, without a window or a meter file. Shared state lives in
''' Device: RecordSet, the address and HighRange. Because this class does not inherit MeterSession,
''' each test sets what it relies on: the record test clears RecordSet before and after, and the
''' format test calls SetRange first.
''' </summary>
Public Class RuleTests

    ''' <summary> Registers 37-3C as the meter sends them: two range texts at bytes 2-11 and 14-23. </summary>
    Private Shared Function RangeRegisters(Low As String, High As String) As String
        ' Builds the 24 register bytes as 48 hex digits, laid out like the FTD2XX module's
        ' Register. Hex gives two digits only for character codes from 10h to FFh, which covers
        ' printable ASCII.
        Dim Bytes(23) As String
        For i As Integer = 0 To 23
            Bytes(i) = "FF"
        Next
        For i As Integer = 0 To Low.Length - 1
            Bytes(2 + i) = Hex(AscW(Low(i)))
        Next
        For i As Integer = 0 To High.Length - 1
            Bytes(14 + i) = Hex(AscW(High(i)))
        Next
        Return String.Concat(Bytes)
    End Function

    ''' <summary>
    ''' Expects bytes separated by single spaces; any other spacing leaves an empty piece that
    ''' Convert.ToByte rejects.
    ''' </summary>
    Private Shared Function HexBytes(Text As String) As Byte()
        Return Text.Split(" "c).Select(Function(h) Convert.ToByte(h, 16)).ToArray()
    End Function

    <Fact>
    Public Sub SetRangeKeepsLargerRangeEndInPascals()
        ' 250 kPa is 250000 Pa, above the 100000 Pa of 1 bar. Then 2 BARA, 200000 Pa, beats the
        ' 50000 Pa of 500 mbar, so case and the A suffix are ignored. A value written without its
        ' space throws.
        Device.SetRange(RangeRegisters("-1 bar", "250 kPa"))
        Assert.Equal(250000, Device.HighRange)
        Device.SetRange(RangeRegisters("-2 BARA", "500 mbar"))
        Assert.Equal(200000, Device.HighRange)
        Assert.Throws(Of FormatException)(Sub() Device.SetRange(RangeRegisters("-1bar", "10 bar")))
    End Sub

    <Theory>
    <InlineData("aPSI", 6894.8)>
    <InlineData("kg/cm2A", 98066)>
    <InlineData("atm", 101325)>
    <InlineData("MMH2O", 9.8066)>
    <InlineData("Pa", 1)>
    <InlineData("inH2O", 1)>
    Public Sub UnitMultiplierIgnoresCaseAndAbsoluteForms(Unit As String, Factor As Double)
        Assert.Equal(Factor, Device.UnitMultiplier(Unit))
    End Sub

    <Fact>
    Public Sub LoadRecordsClosesOlderOpenRecordAndRecountsNewestOne()
        Dim Fat() As Byte = HexBytes("00 00 00 14 0E 0C 10 0A 00 00 FF FF FF FF FF FF 00 00 60 14 0E 0C 11 08 30 00 FF FF FF FF FF FF")
        Device.RecordSet.Clear()
        Device.LoadRecords(New Byte() {})
        Assert.Empty(Device.RecordSet)
        ' The address has the form of the meter's a-reply: "7", then the last table block 7FC010
        ' less 700000h in five digits, then the first free data slot 0000A0. With it the newest
        ' record stays open at FFFFFF, and the older one stops at 000040, the slot below the next
        ' record's start at 000060.
        Device.SetAddress("7FC0100000A0")
        Device.LoadRecords(Fat)

        Assert.Equal({"2014-12-17 08:48:00", "2014-12-16 10:00:00"}, Device.RecordSet.Select(Function(r) r.Name).ToArray())
        Assert.Equal("FFFFFF", Device.RecordSet(0).StopAddress)
        Assert.Equal("000040", Device.RecordSet(1).StopAddress)
        Assert.Equal(3, Device.RecordSet(1).NumberOfEntries)

        ' The same table with more data only recounts the open record.
        Dim Before As Integer = Device.RecordSet(0).NumberOfEntries
        Dim Newest As Record = Device.RecordSet(0)
        ' The table is the same and the data end moves to 0000C0, so the Record object is kept and
        ' only its entry count changes.
        Device.SetAddress("7FC0100000C0")
        Device.LoadRecords(Fat)
        Assert.Equal(2, Device.RecordSet.Count)
        Assert.Same(Newest, Device.RecordSet(0))
        Assert.NotEqual(Before, Device.RecordSet(0).NumberOfEntries)
        Device.RecordSet.Clear()
    End Sub

    <Fact>
    Public Sub EntryDecodesDateTemperatureSignedValuesAndUnits()
        ' A single 32-byte entry; the assertions fix how the signed temperature, the pressure and
        ' the two secondary values come out, with Unit2 shown as "?".
        Dim Item As New Entry(HexBytes("C3 14 0E 0C 10 09 05 07 7E 40 01 01 02 80 00 02 00 00 00 00 80 80 02 00 0A 00 00 C8 FF FF FF FF"))

        Assert.Equal(195, Item.Indication)
        Assert.Equal("2014-12-16 09:05:07", Item.DateTime)
        Assert.Equal(-1.75, Item.Temperature)
        Assert.Equal(-258.5, Item.Pressure)
        Assert.Equal("kPa", Item.Unit)
        Assert.Equal(0.001953125, Item.Secondary1)
        Assert.Equal("m/s", Item.Unit1)
        Assert.Equal(10, Item.Secondary2)
        Assert.Equal("?", Item.Unit2)
    End Sub

    <Fact>
    Public Sub RecordFormatsFollowRangeUnitAndFunction()
        Device.SetRange(RangeRegisters("-1 bar", "10 bar"))
        ' SetRange of 10 bar is set first because the formats depend on it. LoadEntries gets the
        ' entries' bytes and their byte count: 64 for two entries, 32 for one.
        Dim Flow As New Record(HexBytes("00 01 00 14 0E 0C 10 0A 00 00 00 01 20 FF FF FF"))
        Assert.Equal("000100", Flow.StartAddress)
        Assert.Equal(2, Flow.NumberOfEntries)

        ' Speed/flow in kPa: 10 bar is 1000 kPa, so one decimal; flows up to 250 get one too.
        Flow.LoadEntries(HexBytes("43 14 0E 0C 10 0A 00 00 96 00 00 00 05 00 00 02 00 00 03 00 00 80 00 00 FA 00 00 81 FF FF FF FF " &
                                  "03 14 0E 0C 10 0A 00 01 96 00 00 00 05 00 00 02 00 00 03 00 00 80 01 00 20 00 00 81 FF FF FF FF"), 64)
        Assert.Equal(3, Flow.ChosenFunction)
        Assert.Equal({"1", "1", "1"}, {Flow.Format, Flow.Format1, Flow.Format2})
        Assert.Equal("-32.0", Flow.EntryItem(0).SubItems(9).Text.Trim)

        ' Other functions in bar: 10 bar gives three decimals for every value.
        Dim Pressure As New Record(HexBytes("00 00 00 14 0E 0C 10 0A 00 00 00 00 00 FF FF FF"))
        Pressure.LoadEntries(HexBytes("41 14 0E 0C 10 0A 00 00 96 00 00 00 05 00 00 05 00 00 03 00 00 05 00 00 FA 00 00 05 FF FF FF FF"), 32)
        Assert.Equal({"3", "3", "3"}, {Pressure.Format, Pressure.Format1, Pressure.Format2})
        Assert.Equal(" 5.000", Pressure.EntryItem(0).SubItems(5).Text)
    End Sub

End Class
