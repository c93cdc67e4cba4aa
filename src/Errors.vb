' Maps numeric error codes to localized message boxes. Callers pass one of these constants to
' ErrorHandle, which joins Language strings around a blank line and shows the result as an error.
Option Explicit On

Friend Module Errors

    ''' <summary>
    ''' Zero means success; failures use codes 1 to 9.
    ''' </summary>
    Public Const OK As Integer = 0
    Public Const NO_DEVICE As Integer = 1
    Public Const NO_RECORDS_LOAD As Integer = 2
    Public Const NO_RECORDS_SAVE As Integer = 3
    Public Const NO_RECORD_SAVEAS As Integer = 4
    Public Const TOO_MANY_RECORDS As Integer = 5
    Public Const FAT_READ_FAIL As Integer = 6
    Public Const DATA_READ_FAIL As Integer = 7
    Public Const NO_PATH As Integer = 8
    Public Const UNKNOWN As Integer = 9

    ''' <summary>
    ''' Shows at most one message; OK or any unlisted value falls through with no output.
    ''' </summary>
    Public Sub ErrorHandle(X As Integer)

        Try
            Select Case X
                Case NO_DEVICE
                    MessageBox.Show(Language.E_NoDevice, "", MessageBoxButtons.OK, MessageBoxIcon.Error)

                ' The three selection errors share an opening line and differ only in the
                ' instruction that follows.
                Case NO_RECORDS_LOAD
                    MessageBox.Show(Language.E_NoRecordSelected + vbCrLf + vbCrLf + Language.E_ChooseRecordsToLoad + Language.E_TryAgain, "", MessageBoxButtons.OK, MessageBoxIcon.Error)

                Case NO_RECORDS_SAVE
                    MessageBox.Show(Language.E_NoRecordSelected + vbCrLf + vbCrLf + Language.E_ChooseRecordsToSave + Language.E_TryAgain, "", MessageBoxButtons.OK, MessageBoxIcon.Error)

                Case NO_RECORD_SAVEAS
                    MessageBox.Show(Language.E_NoRecordSelected + vbCrLf + vbCrLf + Language.E_ChooseRecordToSaveAs + Language.E_TryAgain, "", MessageBoxButtons.OK, MessageBoxIcon.Error)

                Case TOO_MANY_RECORDS
                    MessageBox.Show(Language.E_ManyRecordsSelected + vbCrLf + vbCrLf + Language.E_ChooseOnlyOne, "", MessageBoxButtons.OK, MessageBoxIcon.Error)

                ' Both read failures point to the cable; the FAT case asks for a reload, the data
                ' case asks to try again.
                Case FAT_READ_FAIL
                    MessageBox.Show(Language.E_FaultyFatRead + vbCrLf + vbCrLf + Language.E_CheckCable + Language.E_Reload, "", MessageBoxButtons.OK, MessageBoxIcon.Error)

                Case DATA_READ_FAIL
                    MessageBox.Show(Language.E_FaultyDataRead + vbCrLf + vbCrLf + Language.E_CheckCable + Language.E_TryAgain, "", MessageBoxButtons.OK, MessageBoxIcon.Error)

                Case NO_PATH
                    MessageBox.Show(Language.E_NoPath + vbCrLf + vbCrLf + Language.E_SelectPath + Language.E_TryAgain, "", MessageBoxButtons.OK, MessageBoxIcon.Error)

                Case UNKNOWN
                    MessageBox.Show(Language.E_Unexpected, "", MessageBoxButtons.OK, MessageBoxIcon.Error)

            End Select
        Catch ex As Exception
            ' Any exception while building or showing the message goes to Main.ExceptionHandle
            ' instead of reaching the caller.
            Main.ExceptionHandle(ex)
        End Try

    End Sub

End Module
