Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' One test's world: a temporary local application data folder, a meter file for the FTD2XX
''' stand-in (DMS_METER), the shared Device state reset, and a real Main shown on the test's
''' thread. Dialogs are answered from a timer, and their texts are kept in Boxes.
''' </summary>
Public MustInherit Class MeterSession
    Implements IDisposable

    Protected ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "dms_" & Guid.NewGuid().ToString("N").Substring(0, 12))
    Protected ReadOnly MeterPath As String = Path.Combine(Folder, "meter.txt")
    Protected ReadOnly DataFolder As String = Path.Combine(Folder, "measured-data")
    Protected ReadOnly Boxes As New List(Of String)
    Protected Form As Main
    Private Answer As DialogResult = DialogResult.OK
    ''' <summary> Runs on each dialog before it is answered. </summary>
    Protected OnDialog As Action(Of Form)
    Private WithEvents BoxTimer As New Windows.Forms.Timer With {.Interval = 50}

    Protected Sub New()
        Directory.CreateDirectory(Folder)
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Folder)
        Environment.SetEnvironmentVariable("DMS_METER", MeterPath)
        Device.RecordSet.Clear()
        Device.Connected(False)
        Device.SetSerialNumber("")
    End Sub

    Protected ReadOnly Property SettingsFile As String
        Get
            Return Path.Combine(Folder, "Datalogger downloader", "Settings.txt")
        End Get
    End Property

    ' A closed MIN/MAX record of three entries in bar (2014-12-16 10:00:00, 000000-000040) and
    ' an open temperature record of two entries in mbar (2014-12-17 08:48:00, from 000060).
    Protected Shared ReadOnly TwoRecords() As String = {
        "7FC000=00 00 00 14 0E 0C 10 0A 00 00 00 00 40 FF FF FF",
        "7FC010=00 00 60 14 0E 0C 11 08 30 00 FF FF FF FF FF FF",
        "000000=81 14 0E 0C 10 0A 00 00 96 80 00 00 05 80 00 05 00 00 06 00 00 05 00 00 04 00 00 05 FF FF FF FF",
        "000020=01 14 0E 0C 10 0A 00 01 96 00 01 00 01 40 00 05 00 00 06 00 00 05 00 00 00 00 00 05 FF FF FF FF",
        "000040=41 14 0E 0C 10 0A 00 02 95 00 00 00 02 00 00 05 00 00 07 00 00 05 00 00 03 00 00 05 FF FF FF FF",
        "000060=40 14 0E 0C 11 08 30 00 97 00 00 00 00 10 00 04 00 00 00 00 00 04 00 00 00 00 00 04 FF FF FF FF",
        "000080=00 14 0E 0C 11 08 30 05 97 40 00 00 00 20 00 04 00 00 00 00 00 04 00 00 00 00 00 04 FF FF FF FF"}
    ' A third record of one entry (2014-12-18 09:00:00, from 0000A0); it closes the open one.
    Protected Shared ReadOnly ThirdRecord() As String = {
        "7FC020=00 00 A0 14 0E 0C 12 09 00 00 FF FF FF FF FF FF",
        "0000A0=40 14 0E 0C 12 09 00 00 98 00 00 00 01 00 00 05 00 00 00 00 00 05 00 00 00 00 00 05 FF FF FF FF"}

    Protected MeterType As String = "DMS 1000L"
    Protected Serial As String = "12345"

    ''' <summary> A meter with a 10 bar range and the given memory lines ("ADDRESS=HEX"). </summary>
    Protected Sub WriteMeter(ParamArray Memory() As String)
        File.WriteAllLines(MeterPath, {"description=Evnoren Pressure Meter", "serial=" & Serial, "type=" & MeterType, "range=-1 bar", "overpressure=10 bar"}.Concat(Memory))
    End Sub

    ''' <summary> Settings.txt as the program writes it, with the simple view, English and a data folder. </summary>
    Protected Sub WriteSettings(DataPath As String)
        Directory.CreateDirectory(Path.Combine(Folder, "Datalogger downloader"))
        File.WriteAllText(SettingsFile, "0" & vbCrLf & "1" & vbCrLf & DataPath, Encoding.Unicode)
    End Sub

    ''' <summary> The meter is unplugged and comes back holding this memory. </summary>
    Protected Sub Replug(ParamArray Memory() As String)
        File.Delete(MeterPath)
        WaitFor(Function() Not Device.IsConnected)
        WriteMeter(Memory)
        WaitFor(Function() Device.IsConnected)
    End Sub

    Protected Function Names() As String()
        Return Form.lv_FAT.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray()
    End Function

    Protected Function StartMain() As Main
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Form = New Main()
        Form.Show()
        BoxTimer.Start()
        Return Form
    End Function

    Protected Function StartConnected() As Main
        StartMain()
        WaitFor(Function() Form.lv_FAT.Columns(0).Text <> "" AndAlso Form.tssl_NumberOfRecords.Text <> "")
        Return Form
    End Function

    ''' <summary> Mouse events on a record of the list, as the mouse gives them. </summary>
    Protected Sub MouseOnRecord(Index As Integer, ParamArray Events() As String)
        Dim Bounds As Rectangle = Form.lv_FAT.Items(Index).Bounds
        Dim Args As New MouseEventArgs(MouseButtons.Left, 1, 20, Bounds.Y + Bounds.Height \ 2, 0)
        For Each Name As String In Events
            GetType(Control).GetMethod(Name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Form.lv_FAT, {Args})
        Next
        Pump(100)
    End Sub

    Protected Sub ClickRecord(Index As Integer)
        MouseOnRecord(Index, "OnMouseDown", "OnMouseUp")
    End Sub

    ''' <summary> Selects the records and loads them; waits for the download to end. </summary>
    Protected Sub Load(ParamArray Indexes() As Integer)
        For Each Index As Integer In Indexes
            Form.lv_FAT.Items(Index).Selected = True
        Next
        Form.mmi_Load.PerformClick()
        WaitFor(Function() Form.mmi_Load.Enabled)
    End Sub

    ''' <summary> A meter whose type does not end in "L", whose records Refresh lists. </summary>
    Protected Sub StartAndRefresh()
        MeterType = "DMS 1000"
        WriteMeter(TwoRecords)
        StartMain()
        WaitFor(Function() Device.IsConnected)
        Form.mmi_Refresh.PerformClick()
    End Sub

    ''' <summary> Pumps the message loop until the condition holds; fails after 15 s. </summary>
    Protected Sub WaitFor(Condition As Func(Of Boolean), Optional Seconds As Integer = 15)
        Dim Limit As Date = Now.AddSeconds(Seconds)
        Do Until Condition()
            If Now > Limit Then Throw New TimeoutException("condition not reached")
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
    End Sub

    Protected Sub Pump(Milliseconds As Integer)
        Dim Limit As Date = Now.AddMilliseconds(Milliseconds)
        Do While Now < Limit
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary> The next message boxes are answered with this result. </summary>
    Protected Sub AnswerBoxes(Result As DialogResult)
        Answer = Result
    End Sub

    Private Sub BoxTimer_Tick(sender As Object, e As EventArgs) Handles BoxTimer.Tick
        For Each Box As Form In Application.OpenForms.Cast(Of Form).ToList()
            If TypeOf Box Is Main OrElse Not Box.Visible Then Continue For
            If OnDialog IsNot Nothing Then OnDialog(Box)
            Boxes.Add(String.Join(" ", Box.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).Where(Function(f) f.FieldType Is GetType(String)).Select(Function(f) f.GetValue(Box))))
            Box.DialogResult = Answer
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        BoxTimer.Stop()
        If Form IsNot Nothing Then Form.Close()
        Application.DoEvents()
        Environment.SetEnvironmentVariable("DMS_METER", Nothing)
        Directory.Delete(Folder, True)
    End Sub

End Class
