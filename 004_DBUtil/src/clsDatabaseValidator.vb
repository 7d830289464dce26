''' <summary>
''' Input checks used before database operations, each returning False after showing a message box.
''' ValidateNotNull trims the text and warns when nothing is left. The TextBox and ComboBox variants
''' delegate to it and also put focus back on the failing control. IsValidDatabaseName rejects empty
''' names and names containing a space, and checks the first character only when it is ASCII (code
''' below 128): "1db" fails, "_db" passes, and a non-ASCII first letter is accepted unchecked.
''' CheckBatchesInProgress counts batches through GetBatchesCount only when the DBMS is Oracle or
''' Db2 or either batch storage option is set, and fails if any exist.
''' </summary>
Friend Module clsDatabaseValidator

    Public Function ValidateComboBoxNotNull(ByRef cboControl As ComboBox, ByVal strMessage As String) As Boolean
        If Not ValidateNotNull(cboControl.Text, strMessage) Then
            cboControl.Focus()
            Return (False)
        Else
            Return (True)
        End If
    End Function

    Public Function ValidateTextBoxNotNull(ByRef txtControl As TextBox, ByVal strMessage As String) As Boolean
        If Not ValidateNotNull(txtControl.Text, strMessage) Then
            txtControl.Focus()
            Return (False)
        Else
            Return (True)
        End If
    End Function

    Public Function ValidateNotNull(ByVal strValue As String, ByVal strMessage As String) As Boolean
        Dim strTrimmedValue As String = Trim(strValue)
        If strTrimmedValue = "" Then
            ShowMsgBox(strMessage, MsgBoxStyle.Exclamation)
            Return (False)
        Else
            Return (True)
        End If
    End Function

    Public Function ValidateDatabaseName(ByRef txtControl As TextBox, ByVal strMessage As String) As Boolean
        Dim bValidName As Boolean = IsValidDatabaseName(txtControl.Text)
        If Not bValidName Then
            ShowMsgBox(strMessage, MsgBoxStyle.Exclamation)
            txtControl.Focus()
            Return (False)
        Else
            Return (True)
        End If
    End Function

    Public Function IsValidDatabaseName(ByVal strDatabaseName As String) As Boolean
        Dim strFirstChar As String
        Dim iCharCode As Integer
        Dim bIsAlpha As Boolean

        If strDatabaseName = "" Or InStr(1, strDatabaseName, " ", CompareMethod.Text) <> 0 Then
            Return (False)
        End If

        strFirstChar = Mid(strDatabaseName, 1, 1)
        iCharCode = AscW(strFirstChar)
        If iCharCode < 128 Then
            strFirstChar = UCase(strFirstChar)
            bIsAlpha = (strFirstChar >= "A" And strFirstChar <= "Z")
            If strFirstChar <> "_" And Not bIsAlpha Then
                Return (False)
            End If
        End If
        Return (True)
    End Function

    Public Function CheckBatchesInProgress(ByRef oDorvolinConfig As Galtarix.IObroVia.IDorvolinConfig, ByVal _
                                           bBatchStorageOption As Boolean) As Boolean
        Dim bIsSQL As Boolean
        Dim bIsSqlOrFsb As Boolean
        Dim bIsMDB As Boolean
        Dim lBatchCount As Long
        Dim strMessage As String

        bIsSQL = (oDorvolinConfig.IsDBMSOracle) Or (oDorvolinConfig.IsDBMSIbmDb2)
        bIsSqlOrFsb = (bIsSQL Or oDorvolinConfig.BatchStorageOption)

        bIsMDB = Not bBatchStorageOption And Not bIsSqlOrFsb
        If Not bIsMDB Then
            lBatchCount = GetBatchesCount()
            If lBatchCount > 0 Then
                strMessage = My.Resources.InProgressBatchesInSql
                ShowMsgBox(strMessage, MsgBoxStyle.Critical)
                Return False
            End If
        End If
        Return True
    End Function
End Module
