' Decodes one 32-byte sample into read-only values: a status byte, a timestamp string, a
' temperature, a main pressure and two secondary values, each with a unit name from GetUnit.
' Record.LoadEntries builds one Entry per block, and Record.EntryItem reads the properties for
' display.
Option Explicit On

Public Class Entry

    Private _Indication As Integer
    Private _DateTime As String
    Private _Temperature As Double
    Private _Pressure As Double
    Private _Unit As String
    Private _Secondary1 As Double
    Private _Unit1 As String
    Private _Secondary2 As Double
    Private _Unit2 As String

    Public ReadOnly Property Indication As Integer
        Get
            Return _Indication
        End Get
    End Property
    Public ReadOnly Property DateTime As String
        Get
            Return _DateTime
        End Get
    End Property
    Public ReadOnly Property Temperature As Double
        Get
            Return _Temperature
        End Get
    End Property
    Public ReadOnly Property Pressure As Double
        Get
            Return _Pressure
        End Get
    End Property
    Public ReadOnly Property Unit As String
        Get
            Return _Unit
        End Get
    End Property
    Public ReadOnly Property Secondary1 As Double
        Get
            Return _Secondary1
        End Get
    End Property
    Public ReadOnly Property Unit1 As String
        Get
            Return _Unit1
        End Get
    End Property
    Public ReadOnly Property Secondary2 As Double
        Get
            Return _Secondary2
        End Get
    End Property
    Public ReadOnly Property Unit2 As String
        Get
            Return _Unit2
        End Get
    End Property

    ''' <summary>
    ''' Decimal text padded to at least two digits, so 5 gives "05"; values of 100 and above keep
    ''' three digits.
    ''' </summary>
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
    ''' Codes without a name give "?".
    ''' </summary>
    Private Function GetUnit(Unit As Byte) As String

        Select Case Unit
            Case 0 : Return "Pa"
            Case 1 : Return "hPa"
            Case 2 : Return "kPa"
            Case 3 : Return "MPa"
            Case 4 : Return "mbar"
            Case 5 : Return "bar"
            Case 6 : Return "atm"
            Case 7 : Return "kg/cm2"
            Case 8 : Return "mmH2O"
            Case 9 : Return "cmH2O"
            Case 10 : Return "mH2O"
            Case 11 : Return "inH2O"
            Case 12 : Return "mmHg"
            Case 13 : Return "inHg"
            Case 14 : Return "torr"
            Case 15 : Return "PSI"
            Case 16 : Return "PSF"
            Case 128 : Return "m/s"
            Case 129 : Return "m3/s"
            Case Else : Return "?"
        End Select

    End Function
    Public Sub New(ByRef X() As Byte)

        _Indication = X(0)
        ' Bytes 1-7 each become a group of at least two digits; bytes 1 and 2 are joined with no
        ' separator before the first dash.
        _DateTime = ToStr(X(1)) & ToStr(X(2)) & "-" & ToStr(X(3)) & "-" & ToStr(X(4)) & " " & ToStr(X(5)) & ":" & ToStr(X(6)) & ":" & ToStr(X(7))
        ' Byte 8 holds whole degrees offset by 128 and byte 9 a 1/256 fraction, so 150 and 128
        ' give 22.5.
        _Temperature = X(8) + (X(9) / 256) - 128
        ' Byte 10 sets the sign (odd means negative), bytes 11-12 the integer part, and bytes
        ' 13-14 the fraction in steps of 1/256 and 1/65536; bytes 0, 1, 2, 128, 0 give 258.5.
        _Pressure = ((-1) ^ X(10)) * ((256 * X(11) + X(12)) + ((X(14) / 256) + X(13)) / 256)
        _Unit = GetUnit(X(15))
        ' The same layout at bytes 16-21 and 22-27 gives the two secondary values and their units.
        _Secondary1 = ((-1) ^ X(16)) * ((256 * X(17) + X(18)) + ((X(20) / 256) + X(19)) / 256)
        _Unit1 = GetUnit(X(21))
        _Secondary2 = ((-1) ^ X(22)) * ((256 * X(23) + X(24)) + ((X(26) / 256) + X(25)) / 256)
        _Unit2 = GetUnit(X(27))

    End Sub

End Class
