' Holds the connected device's state in module-wide fields: connection flag, memory addresses,
' serial number, measuring range, type text and the records read from its index table. The Set
' methods fill these fields from strings returned by the device. UnitMultiplier converts range
' units to pascals so that HighRange can compare them. LoadRecords turns raw index bytes into
' Record objects. Record.LoadEntries later reads HighRange and UnitMultiplier from here to choose
' display precision.
Option Explicit On

Friend Module Device

    Private _Connected As Boolean
    Private _Absolute As Boolean
    Private _DataAddress, _FatAddress As String
    Private _SerialNumber As String
    Private _Plus, _Minus As Double
    Private _Type As String
    ''' <summary>
    ''' Newest block first, because LoadRecords inserts at index 0.
    ''' </summary>
    Private _RecordSet As New List(Of Record)

    Public ReadOnly Property IsConnected As Boolean
        Get
            IsConnected = _Connected
        End Get
    End Property
    Public ReadOnly Property IsAbsolute As Boolean
        Get
            IsAbsolute = _Absolute
        End Get
    End Property
    Public ReadOnly Property DataAddress As String
        Get
            DataAddress = _DataAddress
        End Get
    End Property
    Public ReadOnly Property FatAddress As String
        Get
            FatAddress = _FatAddress
        End Get
    End Property
    Public ReadOnly Property SerialNumber As String
        Get
            SerialNumber = _SerialNumber
        End Get
    End Property
    ''' <summary>
    ''' Larger range magnitude in pascals, rounded by CInt; for example, -100000 and 250000 give
    ''' 250000.
    ''' </summary>
    Public ReadOnly Property HighRange As Integer
        Get
            If Math.Abs(_Plus) > Math.Abs(_Minus) Then
                Return CInt(Math.Abs(_Plus))
            Else
                Return CInt(Math.Abs(_Minus))
            End If
        End Get
    End Property
    Public ReadOnly Property Type As String
        Get
            Return _Type
        End Get
    End Property
    Public ReadOnly Property RecordSet As List(Of Record)
        Get
            Return _RecordSet
        End Get
    End Property

    ''' <summary>
    ''' Needs at least 12 characters: character 0 is dropped, characters 1-5 follow a "7" to form
    ''' the FAT address, and characters 6-11 form the data address.
    ''' </summary>
    Public Sub SetAddress(AddressString As String)

        'Fat address
        _FatAddress = "7" + AddressString.Substring(1, 5)
        'Data address
        _DataAddress = AddressString.Substring(6, 6)

    End Sub
    Public Sub SetSerialNumber(SerialNumber As String)

        _SerialNumber = SerialNumber

    End Sub
    Public Sub SetRange(RangeString As String)

        Dim t As String = ""
        Dim bytes() As String

        'DIN range
        For i As Integer = 4 To 22 Step 2
            If RangeString.Substring(i, 2) = "FF" Then
                Exit For
            End If
            t += Chr(CInt("&H" + RangeString.Substring(i, 2)))
        Next i
        bytes = Split(t, " ")
        _Minus = Double.Parse(bytes(0)) * UnitMultiplier(bytes(1))

        'Overpressured range
        t = ""
        ' The second text, from position 28, sets _Plus in the same way.
        For i As Integer = 28 To 46 Step 2
            If RangeString.Substring(i, 2) = "FF" Then
                Exit For
            End If
            t += Chr(CInt("&H" + RangeString.Substring(i, 2)))
        Next i
        bytes = Split(t, " ")
        _Plus = Double.Parse(bytes(0)) * UnitMultiplier(bytes(1))

    End Sub
    Public Sub SetType(TypeString As String)

        Dim t As String = ""

        For i As Integer = 4 To 22 Step 2
            If TypeString.Substring(i, 2) = "FF" Then
                Exit For
            End If
            t += Chr(CInt("&H" + TypeString.Substring(i, 2)))
        Next i
        _Type = t

    End Sub
    Public Sub Connected(State As Boolean)

        _Connected = State

    End Sub
    Public Function UnitMultiplier(Unit As String) As Double

        ' Factors to pascals. Absolute spellings with a leading or trailing A share the plain
        ' factor, and any unlisted unit, Pa included, gets 1.
        Select Case Unit.ToUpper
            Case "HPA", "HPAA", "AHPA", "MBAR", "MBARA", "AMBAR"
                UnitMultiplier = 100
            Case "KPA", "KPAA", "AKPA"
                UnitMultiplier = 1000
            Case "MPA", "MPAA", "AMPA"
                UnitMultiplier = 1000000
            Case "BAR", "BARA", "ABAR"
                UnitMultiplier = 100000
            Case "ATM", "ATMA", "AATM"
                UnitMultiplier = 101325
            Case "KG/CM2", "KG/CM2A", "AKG/CM2"
                UnitMultiplier = 98066
            Case "MMH2O", "MMH2OA", "AMMH2O"
                UnitMultiplier = 9.8066
            Case "CMH2O", "CMH2OA", "ACMH2O"
                UnitMultiplier = 98.066
            Case "MH2O", "MH2OA", "AMH2O"
                UnitMultiplier = 9806.6
            Case "MMHG", "MMHGA", "AMMHG", "TORR", "TORRA", "ATORR"
                UnitMultiplier = 133.32
            Case "INHG", "INHGA", "AINHG"
                UnitMultiplier = 3386.4
            Case "PSI", "PSIA", "APSI"
                UnitMultiplier = 6894.8
            Case "PSF", "PSFA", "APSF"
                UnitMultiplier = 47.881
            Case Else
                UnitMultiplier = 1
        End Select

    End Function
    ''' <summary>
    ''' X holds the index table, 16 bytes per record; only blocks beyond the records already held
    ''' are read.
    ''' </summary>
    Public Sub LoadRecords(ByRef X() As Byte)

        Dim temp(16) As Byte
        Dim portions As Integer

        ' With no new blocks, an open newest record (stop FFFFFF) only has its count refreshed
        ' against the device's data address.
        If (RecordSet.Count >= (X.Count / 16)) Then
            If RecordSet.Count > 0 AndAlso RecordSet(0).StopAddress = "FFFFFF" Then
                RecordSet.Item(0).SetNumberOfEntries(DataAddress)
            End If
        Else
            ' Index of the last block; for example, 80 bytes give 4.
            portions = CInt((X.Count / 16) - 1)
            For i As Integer = RecordSet.Count To portions
                Array.Copy(X, (i * 16), temp, 0, 16)
                ' Front insertion leaves the last block at index 0; temp can be reused because
                ' Record keeps only strings built from it.
                RecordSet.Insert(0, New Record(temp))
            Next
            If RecordSet(0).StopAddress = "FFFFFF" Then
                RecordSet.Item(0).SetNumberOfEntries(DataAddress)
            End If

            If RecordSet.Count > 1 Then
                For i As Integer = 1 To RecordSet.Count - 1
                    If RecordSet(i).StopAddress = "FFFFFF" Then
                        ' An older open record ends 32 bytes before the next newer record starts;
                        ' for example, a start of 000400 gives a stop of 0003E0.
                        RecordSet(i).SetStopAddress(Hex(Convert.ToInt32(RecordSet(i - 1).StartAddress, 16) - 32).PadLeft(6, "0"c))
                        RecordSet(i).SetNumberOfEntries()
                    End If
                Next i
            End If
        End If

    End Sub

End Module
