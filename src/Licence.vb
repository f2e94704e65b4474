''' <summary>
''' The plug-in's licence: the file APP_SHORT_NAME.lic in the licence folder. Its text, decrypted
''' with the key, holds three lines: this plug-in's APP_ID, the licensed company name and the
''' licensed number of users. No file, or a text that does not decrypt to this APP_ID, is a trial.
''' </summary>
Public Class Licence

    Public ReadOnly Property IsTrial As Boolean = True
    Public ReadOnly Property CompanyName As String = ""
    Public ReadOnly Property NumberOfUsers As Integer

    Public Sub New(ByVal Key As String, ByVal LicenceFolder As String)
        Dim LicenceFileName As String = IO.Path.Combine(LicenceFolder, APP_SHORT_NAME & ".lic")

        If Not IO.File.Exists(LicenceFileName) Then
            WriteLogDebug(1, "No licence file (" & LicenceFileName & "): running as a trial.")
            Exit Sub
        End If

        Try
            Dim LicenceLines() As String = Split(New Crypt(Key).DecryptData(IO.File.ReadAllText(LicenceFileName)), vbLf)
            If LicenceLines.Length >= 3 AndAlso Trim(LicenceLines(0)) = APP_ID Then
                _CompanyName = Trim(LicenceLines(1))
                _NumberOfUsers = CInt(LicenceLines(2))
                _IsTrial = False
                WriteLogDebug(1, "Licensed to " & CompanyName & " for " & NumberOfUsers & " users.")
            Else
                WriteLogDebug(1, "The licence file is not for this plug-in: running as a trial.")
            End If
        Catch ex As Exception
            WriteLogDebug(1, "The licence file could not be read (" & ex.Message & "): running as a trial.")
        End Try
    End Sub

End Class
