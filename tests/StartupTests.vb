Imports System.Collections.ObjectModel
Imports System.IO
Imports ZenriRo

Public Class StartupTests
    ''' <summary>Runs the framework's OnStartup, which raises Startup, as My.Application.Run does.</summary>
    Private Shared Function StartUp(app As Object) As Boolean
        ' Startup arguments with an empty command line.
        Dim e As New ApplicationServices.StartupEventArgs(New ReadOnlyCollection(Of String)(New String() {}))
        ' The framework's OnStartup returns False when a Startup handler set e.Cancel, so a False
        ' here means the start was stopped.
        Return CBool(Ui.Private_(app, "OnStartup", e))
    End Function

    ''' <summary>
    ''' Writes a credentials file with a user ID. Startup then finds a UserID after LoadCredentials
    ''' and does not open the registration dialog.
    ''' </summary>
    Private Shared Sub SaveUser(id As String)
        UserModule.UserID = id
        UserModule.APIToken = "t" & id
        UserModule.Email = ""
        UserModule.SaveCredentials()
    End Sub

    <Fact>
    Public Sub FreshTrialStartsTheMainWindow()
        FreshHome()
        SaveUser("5")
        Dim app As New Global.ZenriRo.My.MyApplication()
        Dim main = Ui.Run(Function()
                              ' If Startup cancels, main stays Nothing and the IsType check below
                              ' fails.
                              If Not StartUp(app) Then Return Nothing
                              ' Makes the main form the way Run does once startup has gone
                              ' through.
                              Ui.Private_(app, "OnCreateMainForm")
                              Return Ui.Private_(app, "MainForm")
                          End Function)
        Assert.IsType(Of frmNewTerminal)(main)
        ' The trial check during startup wrote the trial file into the fresh folder.
        Assert.True(File.Exists(TRIAL_FILE))
    End Sub

    <Fact>
    Public Sub ExpiredTrialEndsTheStartWhenActivationIsRefused()
        FreshHome()
        SaveUser("5")
        Hosts.Api()
        Dim info = ReadTrialInfo()
        ' An expiry one day back sends Startup down the expired branch, where activation is
        ' attempted.
        info.ExpiryDate = DateTime.Now.AddDays(-1)
        SaveTrialInfo(info)
        Using boxes As New BoxCloser()
            ' False because the refused activation made the handler cancel the start.
            Assert.False(Ui.Run(Function() StartUp(New Global.ZenriRo.My.MyApplication())))
            Assert.Contains("Masa trial telah berakhir", boxes.Texts())
        End Using
    End Sub

    <Fact>
    Public Sub FirstRunRegistersAndKeepsTheLowercasedEmail()
        Dim home = FreshHome()
        Hosts.Api()
        ' With no user ID, Startup opens frmRegister through ShowDialog.
        UserModule.ClearCredentials()
        Using boxes As New BoxCloser()
            ' ShowDialog holds the start until the dialog closes, so the start runs in a task.
            ' That leaves the test thread free to find and fill the dialog.
            Dim started = Task.Run(Function() Ui.Run(Function() StartUp(New Global.ZenriRo.My.MyApplication())))
            Assert.True(WaitFor(Function() Application.OpenForms.OfType(Of frmRegister)().Any(Function(f) f.Visible)))
            Ui.Run(Sub()
                       Dim reg = Application.OpenForms.OfType(Of frmRegister)().First()
                       Fill(reg, "Siti Rahayu", " Siti.Rahayu@Example.COM ", "timbang123")
                       reg.btnRegister.PerformClick()
                   End Sub)
            Assert.True(started.Wait(60000))
            Assert.True(started.Result)
            Assert.Contains("Registrasi Berhasil", boxes.Texts())
        End Using
        Assert.Equal("siti.rahayu@example.com", UserModule.Email)
        ' FreshHome points XDG_CONFIG_HOME at the test folder, and the credentials file lives in
        ' its HyperTerminal subfolder.
        Dim saved = File.ReadAllText(Path.Combine(home, "HyperTerminal", "credentials.dat"))
        Assert.Contains("Email=siti.rahayu@example.com", saved)
        Assert.Contains("APIToken=" & CStr(Hosts.Api().Users("siti.rahayu@example.com")("api_token")), saved)
        Dim main = NewTerminal(home)
        Assert.Equal("Logged in as: siti.rahayu@example.com", Ui.Run(Function() main.LabelStatus.Text))
        Close(main)
    End Sub

    ''' <summary>
    ''' The same password goes in both boxes, so only the name and email decide whether registration
    ''' goes ahead.
    ''' </summary>
    Friend Shared Sub Fill(reg As frmRegister, name As String, email As String, password As String)
        reg.txtNama.Text = name
        reg.txtEmail.Text = email
        reg.txtPassword.Text = password
        reg.txtConfirmPassword.Text = password
    End Sub

    ''' <summary>Shows the dialog, presses Register and gives back the boxes it showed.</summary>
    Private Shared Function Register(name As String, email As String, ByRef reg As frmRegister) As String
        ' Set inside the UI lambda, so the caller gets the dialog that was actually shown.
        Dim shown As frmRegister = Nothing
        Using boxes As New BoxCloser()
            Ui.Run(Sub()
                       shown = New frmRegister()
                       shown.Show()
                       Fill(shown, name, email, "timbang123")
                       shown.btnRegister.PerformClick()
                   End Sub)
            ' Waits first for at least one box, then for Register to be enabled again, which this
            ' helper takes as the end of the attempt.
            WaitFor(Function() boxes.Seen.Count > 0, 30)
            WaitFor(Function() shown.btnRegister.Enabled)
            reg = shown
            Return boxes.Texts()
        End Using
    End Function

    <Fact>
    Public Sub ShortNameSendsNothing()
        FreshHome()
        Hosts.Api()
        Dim reg As frmRegister = Nothing
        Dim texts = Register("Budi", "budi.short@example.com", reg)
        Assert.Contains("Nama harus minimal 6 karakter", texts)
        Assert.False(Hosts.Api().Users.ContainsKey("budi.short@example.com"))
        ' A refused registration must not close the dialog with OK.
        Assert.NotEqual(DialogResult.OK, reg.DialogResult)
        Ui.Run(Sub() reg.Dispose())
    End Sub

    <Fact>
    Public Sub KnownEmailIsRefused()
        FreshHome()
        Dim reg As frmRegister = Nothing
        Register("Andi Wijaya", "andi.known@example.com", reg)
        Ui.Run(Sub() reg.Dispose())
        Dim texts = Register("Andi Pratama", "andi.known@example.com", reg)
        Assert.Contains("sudah terdaftar", texts)
        Assert.NotEqual(DialogResult.OK, reg.DialogResult)
        ' After a refusal, RegisteredEmail stays empty, so Startup would have nothing to save.
        Assert.Equal("", reg.RegisteredEmail)
        Ui.Run(Sub() reg.Dispose())
    End Sub
End Class
