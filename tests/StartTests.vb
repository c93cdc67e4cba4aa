''' <summary>
''' Starting without a meter writes the default settings "0" and "1" and creates Log.txt. The status
''' still reads "Scanning..." with no records after Pump(1500).
''' </summary>
Public Class StartTests
    Inherits MeterSession

    <Fact>
    Public Sub StartWritesSettingsAndLogAndScansWithoutMeter()
        StartMain()

        Assert.Equal("Scanning...", Form.tssl_ActionInfo.Text)
        Assert.Equal({"0", "1"}, File.ReadAllLines(SettingsFile, Encoding.Unicode))
        Assert.True(File.Exists(Path.Combine(Folder, "Datalogger downloader", "Log.txt")))
        Pump(1500)
        Assert.Equal("Scanning...", Form.tssl_ActionInfo.Text)
        Assert.Equal(0, Form.lv_FAT.Items.Count)
    End Sub

End Class
