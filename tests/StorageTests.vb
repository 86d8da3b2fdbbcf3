Imports System.IO
Imports Newtonsoft.Json
Imports ZenriRo

Public Class StorageTests
    <Fact>
    Public Sub SavedCredentialsLoadBackAndClearDeletesThem()
        Dim home = FreshHome()
        Dim file = Path.Combine(home, "HyperTerminal", "credentials.dat")
        UserModule.UserID = "12" : UserModule.APIToken = "tok" : UserModule.DeviceID = "dev" : UserModule.Email = "a@b.co"
        UserModule.SaveCredentials()
        ' The fields are emptied before loading, so the values asserted next can only have come
        ' from the file.
        UserModule.UserID = "" : UserModule.APIToken = "" : UserModule.DeviceID = "" : UserModule.Email = ""
        UserModule.LoadCredentials()
        Assert.Equal({"12", "tok", "dev", "a@b.co"}, {UserModule.UserID, UserModule.APIToken, UserModule.DeviceID, UserModule.Email})

        ' A file written by hand with two lines. The token value itself contains "=" characters.
        IO.File.WriteAllText(file, "APIToken=abc=def==" & Environment.NewLine & "Email=c@d.co")
        UserModule.LoadCredentials()
        ' "abc=def==" survives whole, so each line is split only at its first "=": the key is
        ' "APIToken" and the rest is the value.
        Assert.Equal({"abc=def==", "c@d.co"}, {UserModule.APIToken, UserModule.Email})

        UserModule.ClearCredentials()
        ' Clearing empties all four fields and, as the next line checks, deletes the file as well.
        Assert.Equal({"", "", "", ""}, {UserModule.UserID, UserModule.APIToken, UserModule.DeviceID, UserModule.Email})
        Assert.False(IO.File.Exists(file))
    End Sub

    <Fact>
    Public Sub FirstRunStartsATrialThatExpiresWithItsDate()
        FreshHome()
        ' The fresh folder has no trial file. The first check starts a trial and writes one.
        Assert.False(IsTrialExpired())
        Assert.True(File.Exists(TRIAL_FILE))
        ' Either 29 or 30 is accepted, so the check holds however a part-day is counted.
        Assert.InRange(GetRemainingDays(), 29, 30)
        Dim info = ReadTrialInfo()
        ' One minute past expiry already counts as expired, and the remaining days show 0, not a
        ' negative number.
        info.ExpiryDate = DateTime.Now.AddMinutes(-1)
        SaveTrialInfo(info)
        Assert.True(IsTrialExpired())
        Assert.Equal(0, GetRemainingDays())
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub ACorruptedOrForeignTrialFileIsReplacedByAFreshTrial(foreign As Boolean)
        FreshHome()
        If foreign Then
            ' Takes this device's trial info, names another device and backdates the expiry by
            ' five days.
            Dim info = ReadTrialInfo()
            info.DeviceHash = "another-device"
            info.ExpiryDate = DateTime.Now.AddDays(-5)
            ' Encrypted with this device's hash through the private EncryptData, so the file reads
            ' back but names a foreign device.
            File.WriteAllText(TRIAL_FILE, CStr(Ui.Private_(GetType(modTrial), "EncryptData", JsonConvert.SerializeObject(info), GenerateDeviceHash())))
        Else
            File.WriteAllText(TRIAL_FILE, "garbage")
        End If
        ' Both the garbage file and the foreign one must be replaced by a new, unexpired trial for
        ' this device.
        Assert.False(IsTrialExpired())
        Assert.Equal(GenerateDeviceHash(), ReadTrialInfo().DeviceHash)
        Assert.InRange(GetRemainingDays(), 29, 30)
    End Sub

    <Fact>
    Public Sub ActivationRefusedByTheLicenceServerKeepsTheTrial()
        FreshHome()
        Hosts.Api()
        Assert.False(ActivateOnline("Budi Santoso", "budi@example.com").Result)
        Assert.Equal("TRIAL", ReadTrialInfo().Mode)
    End Sub

    <Fact>
    Public Sub EncryptedConfigRoundTripsAndHidesItsValues()
        Dim file = Path.Combine(FreshHome(), "secure.cfg")
        Dim values As New Dictionary(Of String, String) From {{"api_url", "http://127.0.0.1:1/api/"}, {"token", "s3cret-token"}}
        LocalConfigHelper.SaveEncryptedConfig(file, values)
        ' The token must not appear in plain text in the file.
        Assert.DoesNotContain("s3cret-token", IO.File.ReadAllText(file))
        Assert.Equal(values, LocalConfigHelper.LoadEncryptedConfig(file))
        ' The passphrase is the installation's setting, not one built into the program
        Dim key = Configuration.ConfigurationManager.AppSettings("CONFIG_SECRET_KEY")
        ' Decrypting the file with that setting gives the JSON of the original dictionary.
        Assert.Equal(JsonConvert.SerializeObject(values), Ui.Private_(GetType(LocalConfigHelper), "DecryptString", IO.File.ReadAllText(file), key))
    End Sub
End Class
