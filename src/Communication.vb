''' <summary>
''' Drives a USB pressure meter through the FTD2XX driver wrapper, treating a zero driver status as
''' success and retrying each low-level step up to NumberOfAttempts times. Open picks the first
''' device whose description starts with a known pressure meter name and keeps its handle in the
''' module's Handle field. Start configures the port and reads identity strings. The other public
''' functions send short "&gt;**" commands and collect the replies. Most transfers purge the
''' buffers, write a command, then poll the receive queue every CheckPeriod ms until the expected
''' byte count arrives or a timeout passes. The Busy flag serialises Check, Delete, FatRead and
''' DataRead, while Start and Disconnect ignore it.
''' </summary>
Module Communication
    ' ------------------> Constants <----------------------
    ' Definition of different timeouts
    Private Const NumberOfAttempts As Integer = 2 ' 2 attempts to write commands
    ''' <summary>
    ''' The plain WriteReadString pauses this long before reading, and the fixed-length variant
    ''' keeps polling for an exact byte count during this span. Start also pauses this long after
    ''' the "&gt;**s" command.
    ''' </summary>
    Private Const CommandTimeout As Integer = 100 ' 100ms timeout
    ''' <summary>
    ''' Idle limit for the block readers: once the queued byte count has stayed unchanged for more
    ''' than this many ms, polling stops.
    ''' </summary>
    Private Const DataTimeout As Integer = 250
    Private Const BlockTimeout As Integer = 3000 ' the whole operation should not last more than 3s
    Private Const CheckPeriod As Integer = 20 ' Once every 20 ms check communication
    ''' <summary>
    ''' Only BusyCheck uses this; with CheckPeriod at 20 it polls the Busy flag at most 50 times
    ''' before giving up.
    ''' </summary>
    Private Const CheckTimeout As Integer = 1000 ' wait up to 1000 ms whether any communication is ongoing

    ' ------------------> Variables <--------------------
    Private Busy As Boolean
    ''' <summary>
    ''' Set by Open through OpenDevice's ByRef argument and then used by every later call in the
    ''' module.
    ''' </summary>
    Private Handle As Integer ' programing device handle

    ''' <summary>
    ''' A zero status with a count of zero still counts as failure, so both attempts run and the
    ''' function returns False when nothing is attached.
    ''' </summary>
    Private Function NumberOfDevices(ByRef Number As Integer) As Boolean
        For I As Integer = 1 To NumberOfAttempts
            If FTD2XX.GetNumberOfDevices(Number) = 0 And Number > 0 Then Return True
        Next I
        Return False
    End Function
    ' The FTD driver reports all communication devices connected to the computer
    ' If there are no FTDI communication devices, the description will be empty
    ' Otherwise, the function will return a pressure meter list that could be connected
    Private Function SearchDevices(ByVal Number As Integer, ByRef Index As Integer) As Boolean
        Dim DeviceDescription As String

        ' Devices are scanned in index order and the first one whose description starts with one
        ' of three pressure meter prefixes wins. Its index goes to Index and the matching name to
        ' CompanyName.
        If Number > 0 Then
            For I As Integer = 0 To Number - 1
                For J As Integer = 1 To NumberOfAttempts
                    ' The 64-space string gives the driver a buffer to fill; only its leading
                    ' characters are compared, so trailing padding does not matter.
                    DeviceDescription = Space(64)
                    ' A description that is read successfully but matches no prefix is read again
                    ' on the next J pass, so each non-matching device is queried NumberOfAttempts
                    ' times.
                    If FTD2XX.GetDeviceString(I, DeviceDescription) = 0 Then
                        If Left(DeviceDescription, 22) = "Evnoren Pressure Meter" Then
                            CompanyName = "Evnoren"
                            Index = I
                            Return True
                        End If
                        If Left(DeviceDescription, 23) = "CALRALIA Pressure Meter" Then
                            CompanyName = "CALRALIA"
                            Index = I
                            Return True
                        End If
                        If Left(DeviceDescription, 21) = "MITEZA Pressure Meter" Then
                            CompanyName = "MITEZA"
                            Index = I
                            Return True
                        End If
                    End If
                Next J
            Next I
        End If
        Return False
    End Function
    ''' <summary>
    ''' Writes the opened handle back through ByRef; Open passes the module-level Handle here.
    ''' </summary>
    Private Function OpenDevice(ByVal Index As Integer, ByRef Handle As Integer) As Boolean
        For I As Integer = 1 To NumberOfAttempts
            If FTD2XX.OpenByIndex(Index, Handle) = 0 Then Return True
        Next I
        Return False
    End Function
    ''' <summary>
    ''' Close discards this result, while Disconnect returns it.
    ''' </summary>
    Private Function CloseDevice(ByVal Handle As Integer) As Boolean
        For I As Integer = 1 To NumberOfAttempts
            If FTD2XX.CloseDevice(Handle) = 0 Then Return True
        Next I
        Return False
    End Function
    Private Function ResetDevice(ByVal Handle As Integer) As Boolean
        For I As Integer = 1 To NumberOfAttempts
            If FTD2XX.ResetDevice(Handle) = 0 Then Return True
        Next I
        Return False
    End Function
    ''' <summary>
    ''' Called before nearly every write, so stale bytes in the receive queue are not mistaken for
    ''' the reply to the next command.
    ''' </summary>
    Private Function PurgeBuffers(ByVal Handle As Integer) As Boolean
        For I As Integer = 1 To NumberOfAttempts
            If FTD2XX.PurgeBuffers(Handle) = 0 Then Return True
        Next I
        Return False
    End Function
    Private Function SetBaudRate(ByVal Handle As Integer, ByVal BaudRate As Integer) As Boolean
        For I As Integer = 1 To NumberOfAttempts
            If FTD2XX.SetBaudRate(Handle, BaudRate) = 0 Then Return True
        Next I
        Return False
    End Function
    Private Function SetDataCharacteristic(ByVal Handle As Integer) As Boolean
        For I As Integer = 1 To NumberOfAttempts
            If FTD2XX.SetDataCharacteristics(Handle) = 0 Then Return True
        Next I
        Return False
    End Function
    Private Function SetFlowControl(ByVal Handle As Integer) As Boolean
        For I As Integer = 1 To NumberOfAttempts
            If FTD2XX.SetFlowControl(Handle) = 0 Then Return True
        Next I
        Return False
    End Function
    ''' <summary>
    ''' Each attempt purges first and counts as done only when the driver reports every character
    ''' written; a partial write retries from the purge.
    ''' </summary>
    Private Function WriteString(ByVal Handle As Integer, ByVal StringToWrite As String) As Boolean
        Dim BytesWritten As Integer

        For I As Integer = 1 To NumberOfAttempts
            If PurgeBuffers(Handle) Then
                If FTD2XX.WriteString(Handle, StringToWrite, BytesWritten) = 0 Then
                    If BytesWritten = Len(StringToWrite) Then Return True
                End If
            End If
        Next I
        Return False
    End Function
    ''' <summary>
    ''' Sleeps a fixed CommandTimeout instead of polling, then reads whatever the queue holds at
    ''' that moment, including nothing, which gives an empty buffer. Unlike the length-checked
    ''' overload, '#' characters are kept.
    ''' </summary>
    Private Function WriteReadString(ByVal Handle As Integer, ByVal StringToWrite As String, ByRef StringToRead As String) As Boolean
        Dim BytesToRead, BytesRead, BytesWritten As Integer
        Dim Temp As String

        For I As Integer = 1 To NumberOfAttempts
            If PurgeBuffers(Handle) Then
                If FTD2XX.WriteString(Handle, StringToWrite, BytesWritten) = 0 Then
                    If BytesWritten = Len(StringToWrite) Then
                        Wait(CommandTimeout) ' In most of the "Write and Read" commands, read timeout is 100ms, so it's better to use it instead of 20ms to check its state.
                        If FTD2XX.GetQueueStatus(Handle, BytesToRead) = 0 Then
                            ' Space(BytesToRead) sizes the buffer to exactly the queued count, so
                            ' a complete read fills it.
                            Temp = Space(BytesToRead)
                            If FTD2XX.ReadString(Handle, Temp, BytesToRead, BytesRead) = 0 Then
                                If BytesRead = BytesToRead Then
                                    StringToRead = Temp
                                    Return True
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next I
        Return False
    End Function
    ''' <summary>
    ''' The reply must be exactly ReadStringLength bytes. Polling every 20 ms, the checks at 20 to
    ''' 100 ms simply continue while the count differs. At 120 ms a matching count is read and
    ''' anything else ends the attempt, so the outer loop purges and resends.
    ''' </summary>
    Private Function WriteReadString(ByVal Handle As Integer, ByVal StringToWrite As String, ByRef StringToRead As String, ByVal ReadStringLength As Integer) As Boolean
        Dim BytesToRead, BytesRead, BytesWritten, TimeOut As Integer
        Dim Temp As String

        For I As Integer = 1 To NumberOfAttempts
            If PurgeBuffers(Handle) Then
                If FTD2XX.WriteString(Handle, StringToWrite, BytesWritten) = 0 Then
                    If BytesWritten = Len(StringToWrite) Then
                        TimeOut = 0
                        Do
                            TimeOut += CheckPeriod
                            Wait(CheckPeriod)
                            If FTD2XX.GetQueueStatus(Handle, BytesToRead) = 0 Then
                                ' Continue Do restarts the unconditional loop. Once TimeOut passes
                                ' CommandTimeout, any mismatch reaches the Exit Do below, and a
                                ' failed queue query jumps straight to it.
                                If TimeOut <= CommandTimeout And BytesToRead <> ReadStringLength Then Continue Do
                                If BytesToRead = ReadStringLength Then
                                    Temp = Space(BytesToRead)
                                    If FTD2XX.ReadString(Handle, Temp, BytesToRead, BytesRead) = 0 Then
                                        If BytesRead = BytesToRead Then
                                            ' All '#' characters are stripped, so the result can
                                            ' be shorter than ReadStringLength; in Check a
                                            ' two-byte reply of one '!' and one '#' becomes "!".
                                            StringToRead = Temp.Replace("#", "")
                                            Return True
                                        End If
                                    End If
                                End If
                            End If
                            Exit Do
                        Loop
                    End If
                End If
            End If
        Next I
        Return False
    End Function

    ' The function is used to read the FAT bytes
    ' The bytes are collected until the expected length has arrived, no new bytes come in or the block timeout expires
    Private Function WriteReadFatBytes(ByVal Handle As Integer, ByRef FatBytes() As Byte, ByVal FatBytesLength As Integer) As Boolean
        Dim BytesToRead, BytesRead, BytesWritten, TimeOut, LastBytesToRead, IdleTime As Integer

        For I As Integer = 1 To NumberOfAttempts
            If PurgeBuffers(Handle) Then
                ' The fixed four-character command must be written in full before any polling
                ' starts.
                If FTD2XX.WriteString(Handle, ">**f", BytesWritten) = 0 Then
                    If BytesWritten = 4 Then
                        TimeOut = 0
                        IdleTime = 0
                        LastBytesToRead = 0
                        ' Each 20 ms poll adds to TimeOut and, while the count is unchanged, to
                        ' IdleTime. LastBytesToRead starts at 0, so with no reply at all IdleTime
                        ' reaches 260 on the 13th poll and the loop ends after about 260 ms. A
                        ' steady trickle of bytes can keep it running until BlockTimeout.
                        Do
                            TimeOut += CheckPeriod
                            Wait(CheckPeriod)
                            If FTD2XX.GetQueueStatus(Handle, BytesToRead) = 0 Then
                                ' Count how long no new bytes have arrived
                                If LastBytesToRead = BytesToRead Then
                                    IdleTime += CheckPeriod
                                Else
                                    IdleTime = 0
                                    LastBytesToRead = BytesToRead
                                End If
                            Else
                                ' Abandons this attempt without reading; the next attempt's purge
                                ' discards whatever was queued.
                                Continue For ' try the next attempt
                            End If
                            ' When the stop condition is satisfied, terminate the loop
                        Loop While TimeOut <= BlockTimeout And IdleTime <= DataTimeout And BytesToRead <> FatBytesLength
                        ' Only an exact count is read; stopping on idle or block timeout with a
                        ' different count fails the attempt. FatRead sizes FatBytes to this length
                        ' beforehand.
                        If BytesToRead = FatBytesLength Then
                            If FTD2XX.ReadBytes(Handle, FatBytes, BytesToRead, BytesRead) = 0 Then
                                If BytesRead = BytesToRead Then
                                    Return True
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next I
        Return False
    End Function
    ''' <summary>
    ''' Without an expected length, polling stops at 32768 queued bytes, after more than 250 ms with
    ''' no new bytes, or after BlockTimeout. The write counts only if ten characters go out, four of
    ''' "&gt;**d" plus a six-character DataAddress.
    ''' </summary>
    Private Function WriteReadDataBytes(ByVal Handle As Integer, ByRef DataBytes() As Byte, ByVal DataAddress As String) As Boolean
        Dim BytesToRead, BytesRead, BytesWritten, TimeOut, LastBytesToRead, IdleTime As Integer

        For I As Integer = 1 To NumberOfAttempts
            If PurgeBuffers(Handle) Then
                If FTD2XX.WriteString(Handle, ">**d" + DataAddress, BytesWritten) = 0 Then
                    If BytesWritten = 10 Then
                        TimeOut = 0
                        IdleTime = 0
                        LastBytesToRead = 0
                        Do
                            TimeOut += CheckPeriod
                            Wait(CheckPeriod)
                            If FTD2XX.GetQueueStatus(Handle, BytesToRead) = 0 Then
                                ' check if the procedure has been halted
                                If LastBytesToRead = BytesToRead Then
                                    IdleTime += CheckPeriod
                                Else
                                    IdleTime = 0
                                    LastBytesToRead = BytesToRead
                                End If
                            Else
                                Continue For ' read data port breaks down, try the next attempt
                            End If
                            ' normally output should satisfy the conditions given in this loop
                        Loop While TimeOut <= BlockTimeout And IdleTime <= DataTimeout And BytesToRead <> 32768
                        ' Success needs the stop to come within BlockTimeout and a count that is a
                        ' whole number of 32-byte units; for example 4096 bytes is 128 units. A
                        ' count of 0 also passes and resizes DataBytes to an empty array.
                        If TimeOut <= BlockTimeout AndAlso BytesToRead Mod 32 = 0 Then ' Reads one block of data from the device.
                            ' DataBytes is reallocated to the queued count, so any array the
                            ' caller passed in is replaced.
                            ReDim DataBytes(BytesToRead - 1)
                            If FTD2XX.ReadBytes(Handle, DataBytes, BytesToRead, BytesRead) = 0 Then
                                If BytesRead = BytesToRead Then ' normally, only one block should be read
                                    Return True
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next I
        Return False
    End Function
    ''' <summary>
    ''' Polls like the overload above, but it stops early once exactly DataBytesLength bytes are
    ''' queued. It accepts any count at or above that length and sizes DataBytes to the full count.
    ''' For example, with DataBytesLength 512, a queue that jumps from 500 to 520 keeps polling
    ''' until idle and returns a 520-byte array.
    ''' </summary>
    Private Function WriteReadDataBytes(ByVal Handle As Integer, ByRef DataBytes() As Byte, ByVal DataAddress As String, ByVal DataBytesLength As Integer) As Boolean
        Dim BytesToRead, BytesRead, BytesWritten, TimeOut, LastBytesToRead, IdleTime As Integer

        For I As Integer = 1 To NumberOfAttempts
            If PurgeBuffers(Handle) Then
                If FTD2XX.WriteString(Handle, ">**d" + DataAddress, BytesWritten) = 0 Then
                    If BytesWritten = 10 Then
                        TimeOut = 0
                        IdleTime = 0
                        LastBytesToRead = 0
                        Do
                            TimeOut += CheckPeriod
                            Wait(CheckPeriod)
                            If FTD2XX.GetQueueStatus(Handle, BytesToRead) = 0 Then
                                ' check if the procedure has been halted
                                If LastBytesToRead = BytesToRead Then
                                    IdleTime += CheckPeriod
                                Else
                                    IdleTime = 0
                                    LastBytesToRead = BytesToRead
                                End If
                            Else
                                Continue For ' read data port breaks down, try the next attempt
                            End If
                            ' normally output should satisfy the conditions given in this loop
                        Loop While TimeOut <= BlockTimeout And IdleTime <= DataTimeout And BytesToRead <> DataBytesLength
                        If TimeOut <= BlockTimeout AndAlso BytesToRead >= DataBytesLength Then ' Reads one block of data from the device.
                            ReDim DataBytes(BytesToRead - 1)
                            If FTD2XX.ReadBytes(Handle, DataBytes, BytesToRead, BytesRead) = 0 Then
                                If BytesRead = BytesToRead Then
                                    Return True
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next I
        Return False
    End Function

    ''' <summary>
    ''' Sends the command without waiting for a reply; WriteString purges again before writing.
    ''' </summary>
    Private Function SetMaxSpeed(ByVal Handle As Integer) As Boolean
        If PurgeBuffers(Handle) = False Then Return False
        Return WriteString(Handle, ">**s")
    End Function
    ''' <summary>
    ''' Two 9-byte replies are concatenated, and the characters at indices 7, 9, 11, 13 and 15 are
    ''' picked. With both replies intact, that is index 7 of the first reply and indices 0, 2, 4 and
    ''' 6 of the second, giving five characters. '#' stripping shortens a reply and shifts these
    ''' positions, and Chars raises an exception when fewer than 16 characters remain.
    ''' </summary>
    Private Function ReadSerialNumber(ByVal Handle As Integer, ByRef SerialNumber As String) As Boolean
        Dim Temp, Temp1 As String

        Temp = ""
        Temp1 = ""
        If PurgeBuffers(Handle) = False Then Return False
        ' The order matters: the reply to ">**R12" supplies the leading character of the serial
        ' number.
        If WriteReadString(Handle, ">**R12", Temp, 9) = False Then Return False
        If WriteReadString(Handle, ">**R11", Temp1, 9) = False Then Return False

        Temp = Temp + Temp1
        Temp1 = ""
        For I As Integer = 7 To 15 Step 2
            Temp1 = Temp1 + Temp.Chars(I)
        Next I
        SerialNumber = Temp1
        Return True
    End Function
    Private Function ReadRange(ByVal Handle As Integer, ByRef RangeString As String) As Boolean
        Dim Temp, Temp1 As String

        Temp = ""
        Temp1 = ""
        If PurgeBuffers(Handle) = False Then Return False
        ' Hex(I) gives uppercase digits, so the commands run from ">**R37" to ">**R3C", six in
        ' all, and their replies are joined in that order. Any failure returns before RangeString
        ' is assigned.
        For I As Integer = &H37 To &H3C
            If WriteReadString(Handle, ">**R" + Hex(I), Temp, 9) = False Then Return False
            Temp1 = Temp1 + Temp
        Next I
        RangeString = Temp1
        Return True
    End Function
    Private Function ReadType(ByVal Handle As Integer, ByRef Type As String) As Boolean
        Dim Temp, Temp1 As String

        Temp = ""
        Temp1 = ""
        If PurgeBuffers(Handle) = False Then Return False
        ' Uses the same scheme as ReadRange for ">**R34" to ">**R36", joining three replies into
        ' Type.
        For I As Integer = &H34 To &H36
            If WriteReadString(Handle, ">**R" + Hex(I), Temp, 9) = False Then Return False
            Temp1 = Temp1 + Temp
        Next I
        Type = Temp1
        Return True
    End Function
    ''' <summary>
    ''' Expects exactly a 12-byte reply to "&gt;**a"; after '#' removal, FatRead parses characters 1
    ''' to 5 of it as hex.
    ''' </summary>
    Private Function AdressRead(ByVal Handle As Integer, ByRef AddressString As String) As Boolean
        If PurgeBuffers(Handle) = False Then Return False
        Return WriteReadString(Handle, ">**a", AddressString, 12)
    End Function
    ''' <summary>
    ''' Blocks the calling thread, so every poll loop here stalls its caller for the whole wait.
    ''' </summary>
    Private Sub Wait(ByVal Time As Integer)
        System.Threading.Thread.Sleep(Time)
    End Sub
    ''' <summary>
    ''' If another operation holds Busy, it polls every 20 ms and gives up after 1000 ms without
    ''' taking the flag. Otherwise it sets Busy, and the caller must clear it on every exit path, as
    ''' Delete, FatRead and DataRead do.
    ''' </summary>
    Private Function BusyCheck() As Boolean
        Dim TimeOut As Integer

        TimeOut = 0
        If Busy Then
            Do
                Wait(CheckPeriod)
                TimeOut += CheckPeriod
                If TimeOut >= CheckTimeout Then Return False
            Loop While Busy
        End If
        Busy = True
        Return True
    End Function

    ''' <summary>
    ''' Clears Busy so the first guarded call does not wait out CheckTimeout.
    ''' </summary>
    Public Sub InitializeCommunication()
        Busy = False
    End Sub
    ''' <summary>
    ''' Sends no command before closing and discards the result, unlike Disconnect.
    ''' </summary>
    Public Sub Close()
        CloseDevice(Handle)
    End Sub
    Public Function Open() As Boolean
        ' Stops at the first failing step: no devices, no matching description, or an open error.
        ' On success, Handle holds the opened device for every later call.
        Dim NumOfDevices, DeviceIndex As Integer

        ' Find the number of FTDI BB devices
        If NumberOfDevices(NumOfDevices) = False Then Return False
        ' Look if any device matches a known pressure meter name
        If SearchDevices(NumOfDevices, DeviceIndex) = False Then Return False
        ' If the device is connected to the computer, open it and return the handle
        If OpenDevice(DeviceIndex, Handle) = False Then Return False
        Return True
    End Function
    ' This function is called once the device has been connected to computer
    ' It will read the serial number, the range and the type of the tested DMS
    Public Function Start(ByRef SerialNumber As String, ByRef RangeString As String, ByRef TypeString As String) As Boolean
        ' The port is first set up at 9600 baud: reset, purge, line format and flow control. The
        ' ">**s" command is written at that rate, then after a 100 ms pause the host port moves to
        ' 230400 baud for the identity reads. Any failing step stops the sequence, leaving the
        ' later ByRef outputs unassigned.
        If ResetDevice(Handle) = False Then Return False
        If PurgeBuffers(Handle) = False Then Return False
        If SetBaudRate(Handle, 9600) = False Then Return False
        If SetDataCharacteristic(Handle) = False Then Return False
        If SetFlowControl(Handle) = False Then Return False
        If SetMaxSpeed(Handle) = False Then Return False
        Wait(CommandTimeout)
        If SetBaudRate(Handle, 230400) = False Then Return False
        If ReadSerialNumber(Handle, SerialNumber) = False Then Return False
        If ReadRange(Handle, RangeString) = False Then Return False
        If ReadType(Handle, TypeString) = False Then Return False
        Return True

    End Function
    Public Function Check() As Boolean
        Dim StringToRead As String
        StringToRead = ""

        ' Unlike BusyCheck, an operation already in progress makes Check report success at once
        ' without touching the device.
        If Busy Then Return True
        Try
            Busy = True
            If WriteReadString(Handle, ">**?", StringToRead, 2) = False Then
                Busy = False
                Return False
            End If
        Catch rr As Exception
            Main.ExceptionHandle(rr)
        End Try
        Busy = False
        ' After an exception, StringToRead is still empty, so the result is False.
        If StringToRead <> "!" Then Return False
        Return True
    End Function
    Public Function Disconnect() As Boolean
        Try

            ' Sends ">**b" before closing and does not take the Busy flag; if this write fails,
            ' CloseDevice is not called.
            If WriteString(Handle, ">**b") = False Then Return False
            If CloseDevice(Handle) = False Then Return False
            Return True
        Catch ee As Exception
            Main.ExceptionHandle(ee)
        End Try
        Return False
    End Function

    Public Function Delete() As Boolean
        ' Sends ">**e" under the Busy flag and waits for no reply; every path after BusyCheck
        ' clears Busy.
        If BusyCheck() = False Then Return False
        Try
            If WriteString(Handle, ">**e") Then
                Busy = False
                Return True
            End If
        Catch rr As Exception
            Main.ExceptionHandle(rr)
        End Try
        Busy = False
        Return False
    End Function
    Public Function FatRead(ByRef FatBytes() As Byte, ByRef AddressString As String) As Boolean
        Dim AddressFat As Integer

        If BusyCheck() = False Then Return False
        Try
            If AdressRead(Handle, AddressString) = False Then
                Busy = False
                Return False
            End If
            ' Characters 1 to 5 of the address reply are read as hex, then 16 is added and &HFC000
            ' subtracted. For example, "FC010" gives &HFC010 + 16 - &HFC000 = 32 bytes, while
            ' "FBFF0" gives 0.
            AddressFat = Convert.ToInt32(AddressString.Substring(1, 5), 16) + 16 - Convert.ToInt32("FC000", 16)
            ' A zero length returns success with FatBytes untouched and no read command sent.
            If AddressFat = 0 Then
                Busy = False
                Return True
            End If
            ' FatBytes is sized to exactly AddressFat bytes, because WriteReadFatBytes reads only
            ' an exact-length reply into it.
            ReDim FatBytes(AddressFat - 1)
            If WriteReadFatBytes(Handle, FatBytes, AddressFat) Then
                Busy = False
                Return True
            End If
        Catch ee As Exception
            Main.ExceptionHandle(ee)
        End Try
        Busy = False
        Return False
    End Function
    ''' <summary>
    ''' Reads a block of unknown length at DataAddress; DataBytes is replaced by an array sized to
    ''' whatever WriteReadDataBytes accepted.
    ''' </summary>
    Public Function DataRead(ByRef DataBytes() As Byte, ByVal DataAddress As String) As Boolean
        If BusyCheck() = False Then Return False
        Try
            If WriteReadDataBytes(Handle, DataBytes, DataAddress) Then
                Busy = False
                Return True
            End If
        Catch ee As Exception
            Main.ExceptionHandle(ee)
        End Try
        Busy = False
        Return False
    End Function
    ''' <summary>
    ''' Passes DataBytesLength on, so a reply shorter than it fails while a longer one is returned
    ''' whole.
    ''' </summary>
    Public Function DataRead(ByRef DataBytes() As Byte, ByVal DataAddress As String, ByVal DataBytesLength As Integer) As Boolean
        If BusyCheck() = False Then Return False
        Try
            If WriteReadDataBytes(Handle, DataBytes, DataAddress, DataBytesLength) Then
                Busy = False
                Return True
            End If
        Catch ee As Exception
            Main.ExceptionHandle(ee)
        End Try
        Busy = False
        Return False
    End Function
End Module
