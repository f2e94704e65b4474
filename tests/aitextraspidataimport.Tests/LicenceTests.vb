Imports AuthorIT.Extensibility

''' <summary>
''' The licence counts as a trial whenever no licence loads, and a trial is refused once too many
''' users belong to groups.
''' </summary>
Public Class LicenceTests

    ''' <summary>
    ''' Lists six users, ids 2 to 7, with no group membership. Each test adds groups after this
    ''' list, so only membership decides which users count.
    ''' </summary>
    Private Const Users As String = "<User Id=""2"" Name=""u2"" /><User Id=""3"" Name=""u3"" /><User Id=""4"" Name=""u4"" /><User Id=""5"" Name=""u5"" /><User Id=""6"" Name=""u6"" /><User Id=""7"" Name=""u7"" />"

    <Fact>
    Public Sub LicenceFileThatIsMissingOrDoesNotDecryptIsATrial()
        Dim folder As String = NewFolder()
        Assert.True(New Licence("", folder).IsTrial)

        ' The licence file is APP_SHORT_NAME plus ".lic" in the folder given to Licence. Plain
        ' text and sixteen random bytes in Base64 both fail to load, and both fall back to a
        ' trial.
        Dim licenceFile As String = IO.Path.Combine(folder, APP_SHORT_NAME & ".lic")
        IO.File.WriteAllText(licenceFile, "not a licence")
        Assert.True(New Licence("", folder).IsTrial)
        IO.File.WriteAllText(licenceFile, Convert.ToBase64String(Guid.NewGuid().ToByteArray()))
        Assert.True(New Licence("", folder).IsTrial)
    End Sub

    <Fact>
    Public Sub TrialIsRefusedWhenMoreUsersThanTheTrialLimitAreInGroups()
        Dim plugin As New aitextrap_dataimport(New AitApplicationProxy)
        ' Users 1 to 5 are active: user 3 is in two groups, users 6 and 7 in none.
        Dim fiveActive As String = Users & "<Group Id=""2"" Name=""Editors""><Member UserId=""2"" /><Member UserId=""3"" /></Group>" &
            "<Group Id=""3"" Name=""Reviewers""><Member UserId=""3"" /><Member UserId=""4"" /><Member UserId=""5"" /></Group>"
        Dim sixActive As String = fiveActive & "<Group Id=""4"" Name=""Guests""><Member UserId=""6"" /></Group>"

        ' One plug-in checks both libraries. Five distinct members pass, and adding user 6 makes
        ' CheckLicence return False, which pins the trial limit at five.
        For Each allowed As Boolean In {True, False}
            Dim folder As String = NewFolder()
            Dim context As AuthorIT.API.ApplicationContext = Login(MakeLibrary(folder, "", "<Text />", If(allowed, fiveActive, sixActive)))
            Assert.Equal(allowed, plugin.CheckLicence(context, New Licence("", folder)))
        Next
    End Sub

End Class
