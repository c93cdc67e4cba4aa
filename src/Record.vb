' Represents one recording listed in the device's index table, together with the samples read for
' it. The constructor takes a 16-byte block, keeps its start and stop addresses as six hex digits
' and derives a sample count. Device.LoadRecords may later correct the stop address and count.
' LoadEntries turns raw sample bytes into Entry objects and picks decimal places, which EntryItem
' applies when rendering a sample as a list-view row.
Option Explicit On

Public Class Record

    Private _Loaded As Boolean
    Private _Name As String
    Private _StartAddress As String
    Private _StopAddress As String
    Private _NumberOfEntries As Integer
    Private _Function As Integer
    Private _Unit As String
    Private _Unit1 As String
    Private _Unit2 As String
    Private _Format As Char
    Private _Format1 As Char
    Private _Format2 As Char
    Private _EntrySet As New List(Of Entry)

    Public ReadOnly Property IsLoaded As Boolean
        Get
            Return _Loaded
        End Get
    End Property
    Public ReadOnly Property Name As String
        Get
            Return _Name
        End Get
    End Property
    Public ReadOnly Property StartAddress As String
        Get
            Return _StartAddress
        End Get
    End Property
    Public ReadOnly Property StopAddress As String
        Get
            Return _StopAddress
        End Get
    End Property
    Public ReadOnly Property NumberOfEntries As Integer
        Get
            Return _NumberOfEntries
        End Get
    End Property
    Public ReadOnly Property ChosenFunction As Integer
        Get
            Return _Function
        End Get
    End Property
    Public ReadOnly Property Unit As String
        Get
            Return _Unit
        End Get
    End Property
    Public ReadOnly Property Unit1 As String
        Get
            Return _Unit1
        End Get
    End Property
    Public ReadOnly Property Unit2 As String
        Get
            Return _Unit2
        End Get
    End Property
    Public ReadOnly Property Format As String
        Get
            Return _Format
        End Get
    End Property
    Public ReadOnly Property Format1 As String
        Get
            Return _Format1
        End Get
    End Property
    Public ReadOnly Property Format2 As String
        Get
            Return _Format2
        End Get
    End Property
    Public ReadOnly Property EntrySet As List(Of Entry)
        Get
            Return _EntrySet
        End Get
    End Property

    Private Function ToStr(Data As Byte) As String

        Dim s As String
        s = Convert.ToString(Data)
        If s.Length < 2 Then
            Return "0" & s
        Else
            Return s
        End If

    End Function
    ''' <summary>
    ''' Upper-case hex padded to two digits, so three bytes always give six characters.
    ''' </summary>
    Private Function ToHex(Data As Byte) As String

        Dim h As String
        h = Hex(Data)
        If h.Length < 2 Then
            Return "0" & h
        Else
            Return h
        End If

    End Function
    Private Function FormatedValue(Format As Char, Value As Double) As String

        Dim ValueText As String
        Dim MinLength As Integer
        ' Format is the number of decimals, and the separator follows the current culture.
        ValueText = Value.ToString("F" + Format, System.Globalization.CultureInfo.CurrentCulture.NumberFormat)
        MinLength = 4
        If ValueText.Contains(System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator) Then
            MinLength += 1
        End If
        ' Pads on the left with (MinLength - length) * 2 + 1 spaces, and none once the text is
        ' longer than MinLength. With a point separator, 5 in format 1 gives "5.0" with MinLength
        ' 5, so five spaces.
        For i As Integer = (MinLength - ValueText.Length) * 2 To 0 Step -1
            ValueText = " " + ValueText
        Next i
        ' A negative value that shows a nonzero digit gets one more space; text such as "-0.0"
        ' does not.
        If Value < 0 And (ValueText.Contains("1") Or ValueText.Contains("2") Or ValueText.Contains("3") Or ValueText.Contains("4") Or ValueText.Contains("5") Or ValueText.Contains("6") Or ValueText.Contains("7") Or ValueText.Contains("8") Or ValueText.Contains("9")) Then
            ValueText = " " + ValueText
        End If
        FormatedValue = ValueText

    End Function
    ''' <summary>
    ''' Bytes 0-2 are the start address, bytes 3-9 the name in timestamp layout and bytes 10-12 the
    ''' stop address; bytes 13-15 are not read.
    ''' </summary>
    Public Sub New(ByRef X() As Byte)

        _Loaded = False
        _StartAddress = ToHex(X(0)) & ToHex(X(1)) & ToHex(X(2))
        _Name = ToStr(X(3)) & ToStr(X(4)) & "-" & ToStr(X(5)) & "-" & ToStr(X(6)) & " " & ToStr(X(7)) & ":" & ToStr(X(8)) & ":" & ToStr(X(9))
        _StopAddress = ToHex(X(10)) & ToHex(X(11)) & ToHex(X(12))
        Me.SetNumberOfEntries()

    End Sub
    ''' <summary>
    ''' EntriesCount is used as a byte count at 32 per sample, so 320 gives ten entries. The list is
    ''' not cleared first, and at least one entry must exist because entry 0 is read next.
    ''' </summary>
    Public Sub LoadEntries(ByRef X() As Byte, EntriesCount As Integer)

        Dim temp(32) As Byte
        For i As Integer = 0 To EntriesCount / 32 - 1
            Array.Copy(X, i * 32, temp, 0, 32)
            EntrySet.Insert(0, New Entry(temp))
        Next
        ' Low six bits of the status byte of the sample at index 0.
        _Function = EntrySet(0).Indication Mod 64
        _Unit = EntrySet(0).Unit
        _Unit1 = EntrySet(0).Unit1
        _Unit2 = EntrySet(0).Unit2

        'Format
        Dim size, max, min As Double
        ' Converts the device range into the record's unit; 100000 Pa with kPa gives 100 and so
        ' two decimals, and larger ranges get fewer decimals.
        size = Device.HighRange / Device.UnitMultiplier(Unit)
        If (size >= 1000) Then
            _Format = "1"c
        ElseIf (size >= 100) Then
            _Format = "2"c
        ElseIf (size >= 10) Then
            _Format = "3"c
        Else
            _Format = "4"c
        End If
        ' Under function 3, the second secondary value takes its decimals from its largest
        ' magnitude, so 45.3 gives two; other functions reuse the pressure format.
        If ChosenFunction = 3 Then
            _Format1 = "1"c
            max = Math.Abs(Me.EntrySet.Max(Function(entry) entry.Secondary2))
            min = Math.Abs(Me.EntrySet.Min(Function(entry) entry.Secondary2))
            If min > max Then max = min
            If (max >= 1000) Then
                _Format2 = "0"c
            ElseIf (max >= 100) Then
                _Format2 = "1"c
            ElseIf (max >= 10) Then
                _Format2 = "2"c
            ElseIf (max >= 1) Then
                _Format2 = "3"c
            Else
                _Format2 = "4"c
            End If
        Else
            _Format1 = _Format
            _Format2 = _Format
        End If

    End Sub
    Public Sub SetStopAddress(StopAddress As String)

        _StopAddress = StopAddress

    End Sub
    Public Sub SetLoaded(State As Boolean)

        _Loaded = State

    End Sub
    Public Sub SetNumberOfEntries()

        Me.SetNumberOfEntries(_StartAddress)

    End Sub
    ''' <summary>
    ''' Entries lie 32 bytes apart and are counted from the given address up to this record's stop,
    ''' so 000100 and 0003E0 give 24.
    ''' </summary>
    Public Sub SetNumberOfEntries(StopAddress As String)

        _NumberOfEntries = CInt((Convert.ToInt32(_StopAddress, 16) - Convert.ToInt32(StopAddress, 16)) / 32 + 1)

    End Sub
    Public Function EntryItem(Index As Integer) As System.Windows.Forms.ListViewItem

        Dim p As New System.Windows.Forms.ListViewItem
        With p
            ' Needed for column 1's back color to show, since otherwise WinForms styles every
            ' sub-item like the item.
            .UseItemStyleForSubItems = False
            .Text = ""
            ' Numbers rows down from the count, so index 0, the last sample inserted, shows the
            ' highest number.
            .SubItems.Add(CStr(EntrySet.Count - Index))
            .SubItems(1).BackColor = System.Drawing.SystemColors.Control
            .SubItems.Add(CStr(EntrySet(Index).Indication))
            .SubItems.Add(EntrySet(Index).DateTime)
            ' Temperature always shows one decimal.
            .SubItems.Add(FormatedValue("1"c, EntrySet(Index).Temperature))
            .SubItems.Add(FormatedValue(Format, EntrySet(Index).Pressure))
            .SubItems.Add(EntrySet(Index).Unit)
            .SubItems.Add(FormatedValue(Format1, EntrySet(Index).Secondary1))
            .SubItems.Add(EntrySet(Index).Unit1)
            .SubItems.Add(FormatedValue(Format2, EntrySet(Index).Secondary2))
            .SubItems.Add(EntrySet(Index).Unit2)
        End With

        Return p

    End Function

End Class
