Option Explicit On

''' <summary>
''' Stand-in for FTDI's D2XX driver with one pressure meter attached; neither can be had here.
''' The meter is the text file named by the environment variable DMS_METER, with the lines
''' description=, serial=, type=, range=, overpressure= and any number of ADDRESS=HEX lines
''' holding the bytes stored from that hex address on. Memory not written reads FF. Without the
''' variable or the file there is no device. The file is the meter's memory at every moment: it
''' is read again for each command, and once it is gone the open device stops answering. Every
''' call returns 0 for success.
''' </summary>
Module FTD2XX

    Private Const FT_OK As Integer = 0
    Private Const FT_DEVICE_NOT_FOUND As Integer = 2
    Private Const FT_IO_ERROR As Integer = 4
    ' The record table (FAT) is kept in 16-byte blocks from this address, the entries in 32-byte
    ' slots from address 0 up to it.
    Private Const FatStart As Integer = &H7FC000
    Private Const MaxTransfer As Integer = 32768

    Private OpenHandle As Integer
    Private Settings As New Dictionary(Of String, String)
    Private Memory As New Dictionary(Of Integer, Byte)
    Private Queue As New List(Of Byte)

    Private Function MeterFile() As String
        Return Environment.GetEnvironmentVariable("DMS_METER")
    End Function

    Private Function Present() As Boolean
        Return MeterFile() <> "" AndAlso IO.File.Exists(MeterFile())
    End Function

    Private Function Answering(Handle As Integer) As Boolean
        Return Handle <> 0 AndAlso Handle = OpenHandle AndAlso Present()
    End Function

    Private Sub ReadMeter()
        Settings.Clear()
        Memory.Clear()
        For Each Line As String In IO.File.ReadAllLines(MeterFile())
            Dim Parts() As String = Line.Split(New Char() {"="c}, 2)
            Dim Address As Integer
            If Parts.Length < 2 Then Continue For
            If IsMemoryLine(Line, Address) Then
                Dim Data As String = Parts(1).Replace(" ", "").Trim
                For i As Integer = 0 To Data.Length \ 2 - 1
                    Memory(Address + i) = Convert.ToByte(Data.Substring(i * 2, 2), 16)
                Next
            Else
                Settings(Parts(0).Trim.ToLower) = Parts(1).Trim
            End If
        Next
    End Sub

    ''' <summary> An "ADDRESS=HEX" line: its name is a hex number. </summary>
    Private Function IsMemoryLine(Line As String, ByRef Address As Integer) As Boolean
        Return Integer.TryParse(Line.Split("="c)(0).Trim, Globalization.NumberStyles.HexNumber, Nothing, Address)
    End Function

    Private Function Setting(Name As String) As String
        If Settings.ContainsKey(Name) Then Return Settings(Name)
        Return ""
    End Function

    Private Function Peek(Address As Integer) As Byte
        If Memory.ContainsKey(Address) Then Return Memory(Address)
        Return &HFF
    End Function

    ''' <summary> The first block of Size bytes from Start on that reads all FF; the record
    ''' table's last block lies just below the first free one from FatStart, and the data
    ''' address is the first free entry slot from 0. </summary>
    Private Function FirstFree(Start As Integer, Size As Integer, Limit As Integer) As Integer
        Dim Address As Integer = Start
        Do While Address < Limit
            For i As Integer = 0 To Size - 1
                If Peek(Address + i) <> &HFF Then Exit For
                If i = Size - 1 Then Return Address
            Next
            Address += Size
        Loop
        Return Limit
    End Function

    ''' <summary> Four register bytes as hex: the serial number's five digits are the last byte of
    ''' register 12 and all of register 11, the type is bytes 2-11 of registers 34-36 and the two
    ''' ranges are bytes 2-11 and 14-23 of registers 37-3C; all else reads FF. </summary>
    Private Function Register(Number As Integer) As String
        Dim Bytes(23) As Byte
        Dim First As Integer = Number

        For i As Integer = 0 To 23
            Bytes(i) = &HFF
        Next
        Select Case Number
            Case &H11, &H12
                First = &H11
                PutText(Bytes, 0, Mid(Setting("serial"), 2, 4))
                PutText(Bytes, 7, Left(Setting("serial"), 1))
            Case &H34 To &H36
                First = &H34
                PutText(Bytes, 2, Setting("type"))
            Case &H37 To &H3C
                First = &H37
                PutText(Bytes, 2, Setting("range"))
                PutText(Bytes, 14, Setting("overpressure"))
        End Select
        Register = ""
        For i As Integer = (Number - First) * 4 To (Number - First) * 4 + 3
            Register &= Bytes(i).ToString("X2")
        Next
    End Function

    Private Sub PutText(Bytes() As Byte, Offset As Integer, Value As String)
        For i As Integer = 0 To Math.Min(Value.Length, 10) - 1
            Bytes(Offset + i) = CByte(AscW(Value(i)))
        Next
    End Sub

    Private Sub Reply(Value As String)
        For Each C As Char In Value
            Queue.Add(CByte(AscW(C)))
        Next
    End Sub

    Private Sub Reply(Start As Integer, Count As Integer)
        For Address As Integer = Start To Start + Count - 1
            Queue.Add(Peek(Address))
        Next
    End Sub

    Private Sub EraseMemory()
        Dim Kept As New List(Of String)
        For Each Line As String In IO.File.ReadAllLines(MeterFile())
            If Not IsMemoryLine(Line, Nothing) Then Kept.Add(Line)
        Next
        IO.File.WriteAllLines(MeterFile(), Kept)
    End Sub

    Public Function GetNumberOfDevices(ByRef Number As Integer) As Integer
        Number = If(Present(), 1, 0)
        Return FT_OK
    End Function

    ''' <summary> Writes the description into the caller's buffer, ended by a null character. </summary>
    Public Function GetDeviceString(Index As Integer, ByRef Description As String) As Integer
        If Index <> 0 OrElse Not Present() Then Return FT_DEVICE_NOT_FOUND
        ReadMeter()
        Description = Setting("description") & ChrW(0) & Mid(Description, Setting("description").Length + 2)
        Return FT_OK
    End Function

    Public Function OpenByIndex(Index As Integer, ByRef Handle As Integer) As Integer
        If Index <> 0 OrElse Not Present() Then Return FT_DEVICE_NOT_FOUND
        Queue.Clear()
        OpenHandle = 1
        Handle = OpenHandle
        Return FT_OK
    End Function

    Public Function CloseDevice(Handle As Integer) As Integer
        If Handle = 0 OrElse Handle <> OpenHandle Then Return FT_IO_ERROR
        OpenHandle = 0
        Return FT_OK
    End Function

    Public Function ResetDevice(Handle As Integer) As Integer
        Return If(Answering(Handle), FT_OK, FT_IO_ERROR)
    End Function

    Public Function SetBaudRate(Handle As Integer, BaudRate As Integer) As Integer
        Return If(Answering(Handle), FT_OK, FT_IO_ERROR)
    End Function

    Public Function SetDataCharacteristics(Handle As Integer) As Integer
        Return If(Answering(Handle), FT_OK, FT_IO_ERROR)
    End Function

    Public Function SetFlowControl(Handle As Integer) As Integer
        Return If(Answering(Handle), FT_OK, FT_IO_ERROR)
    End Function

    Public Function PurgeBuffers(Handle As Integer) As Integer
        If Not Answering(Handle) Then Return FT_IO_ERROR
        Queue.Clear()
        Return FT_OK
    End Function

    Public Function GetQueueStatus(Handle As Integer, ByRef BytesInQueue As Integer) As Integer
        If Not Answering(Handle) Then Return FT_IO_ERROR
        BytesInQueue = Queue.Count
        Return FT_OK
    End Function

    ''' <summary> Takes a command and queues the meter's reply. </summary>
    Public Function WriteString(Handle As Integer, Command As String, ByRef BytesWritten As Integer) As Integer
        Dim Address As Integer

        If Not Answering(Handle) Then Return FT_IO_ERROR
        ReadMeter()
        Select Case Left(Command, 4)
            Case ">**?"
                Reply("!#")
            Case ">**R"
                Reply(Register(Convert.ToInt32(Command.Substring(4), 16)) & "#")
            Case ">**a"
                Reply("7" & (FirstFree(FatStart, 16, &H800000) - 16 - &H700000).ToString("X5") & FirstFree(0, 32, FatStart).ToString("X6"))
            Case ">**f"
                Reply(FatStart, FirstFree(FatStart, 16, &H800000) - FatStart)
            Case ">**d"
                Address = Convert.ToInt32(Command.Substring(4, 6), 16)
                Reply(Address, Math.Min(Math.Max(FirstFree(0, 32, FatStart) - Address, 0), MaxTransfer))
            Case ">**e"
                EraseMemory()
        End Select
        BytesWritten = Len(Command)
        Return FT_OK
    End Function

    Public Function ReadString(Handle As Integer, ByRef Buffer As String, BytesToRead As Integer, ByRef BytesRead As Integer) As Integer
        Dim Bytes(BytesToRead - 1) As Byte

        If ReadBytes(Handle, Bytes, BytesToRead, BytesRead) <> FT_OK Then Return FT_IO_ERROR
        Buffer = Text.Encoding.ASCII.GetString(Bytes, 0, BytesRead)
        Return FT_OK
    End Function

    Public Function ReadBytes(Handle As Integer, ByRef Buffer() As Byte, BytesToRead As Integer, ByRef BytesRead As Integer) As Integer
        If Not Answering(Handle) Then Return FT_IO_ERROR
        BytesRead = Math.Min(BytesToRead, Queue.Count)
        Queue.CopyTo(0, Buffer, 0, BytesRead)
        Queue.RemoveRange(0, BytesRead)
        Return FT_OK
    End Function

End Module
