Imports System.IO.Ports

Public Class TerminalTests
    <Fact>
    Public Sub AutoModeListsThePortsAndRefreshRebuildsThemManualModeShowsTheTextBox()
        Dim frm = NewTerminal(FreshHome(), configText:=ConfigText("COM1"))
        Dim ports = SerialPort.GetPortNames()
        ' The combo must list exactly the ports the system reports, in the same order.
        Assert.Equal(ports, Ui.Run(Function() frm.cmbPort.Items.Cast(Of String)().ToArray()))
        Ui.Run(Sub()
                   frm.cmbPort.Items.Clear()
                   frm.cmbPort.Items.Add("/dev/gone")
                   ' A stale entry is put in first. Refresh must rebuild the list rather than add
                   ' to it.
                   frm.btnRefresh.PerformClick()
               End Sub)
        Assert.Equal(ports, Ui.Run(Function() frm.cmbPort.Items.Cast(Of String)().ToArray()))
        Ui.Run(Sub() frm.radManual.Checked = True)
        ' In manual mode the text box is shown and the port combo is hidden.
        Assert.Equal({True, False}, Ui.Run(Function() {frm.txtPort.Visible, frm.cmbPort.Visible}))
        Close(frm)
    End Sub

    <Fact>
    Public Sub APortThatDoesNotExistLeavesTheWindowDisconnected()
        Dim frm = NewTerminal(FreshHome(), configText:=ConfigText("COM1"))
        Ui.Run(Sub()
                   frm.radManual.Checked = True
                   frm.txtPort.Text = "/tmp/no-such-port"
                   frm.btnConnect.PerformClick()
               End Sub)
        ' Waits until Connect is usable again and the status begins with "Error", meaning the
        ' failed open has been handled.
        Assert.True(WaitFor(Function() frm.btnConnect.Enabled AndAlso frm.lblStatus.Text.StartsWith("Error")))
        Assert.Equal({"Connect", "True"}, Ui.Run(Function() {frm.btnConnect.Text, CStr(frm.cmbBaudRate.Enabled)}))
        ' The private running flag must be False, so Close in the helper does not try to
        ' disconnect.
        Assert.False(CBool(Ui.Private_(frm, "running")))
        Close(frm)
    End Sub

    ''' <summary>
    ''' Sets the private dataFormat field directly, then calls ParseData on the UI thread, bypassing
    ''' the combos.
    ''' </summary>
    Private Shared Function Parse(frm As Object, format As String, data As String) As String
        Ui.Private_(frm, "dataFormat", format)
        Return CStr(Ui.Run(Function() Ui.Private_(frm, "ParseData", data)))
    End Function

    <Theory>
    <InlineData("Auto-Detect", "{ ""w"" : 3 }", "{""w"":3}")>
    <InlineData("Auto-Detect", "ST,GS,+001250 kg", "1250")>
    <InlineData("Numeric", "W: 0042 kg", "42")>
    <InlineData("Numeric", "W: -12 kg", "-12")>
    <InlineData("Custom", "-12 kg", "-12")>
    <InlineData("JSON", "[1, 2]", "[1,2]")>
    <InlineData("JSON", "{broken}", "{broken}")>
    <InlineData("CSV", "12,kg,ST", "12 | kg | ST")>
    <InlineData("CSV", "12 kg", "12 kg")>
    Public Sub ParseDataFollowsTheFormat(format As String, data As String, expected As String)
        Dim frm = NewTerminal(FreshHome(), show:=False)
        Assert.Equal(expected, Parse(frm, format, data))
        Close(frm)
    End Sub

    <Fact>
    Public Sub CustomPatternsSavedInTheDialogParseTheCustomBrand()
        Dim frm = NewTerminal(FreshHome(), configText:=ConfigText("COM1"))
        ' Choosing Custom opens the pattern dialog modally, so the choice runs in a task while the
        ' test fills the dialog.
        Dim dialog = Task.Run(Sub() Ui.Run(Sub() frm.cmbFormat.SelectedItem = "Custom"))
        Assert.True(WaitFor(Function() Application.OpenForms.Cast(Of Form)().Any(Function(f) f.Text = "Custom Pattern Settings")))
        Ui.Run(Sub()
                   Dim dlg = Application.OpenForms.Cast(Of Form)().First(Function(f) f.Text = "Custom Pattern Settings")
                   ' Three lines. Two are split at "|" into pattern and name, with spaces around
                   ' the bar trimmed. The line with no bar is left out, so two entries are
                   ' expected.
                   dlg.Controls.OfType(Of TextBox)().First().Text = "W=(\d+)|Weight" & vbCrLf & "ST:(\w+) | Status" & vbCrLf & "no bar here"
                   dlg.Controls.OfType(Of Button)().First(Function(b) b.Text = "Save").PerformClick()
               End Sub)
        ' The task ends only after Save has closed the dialog.
        Assert.True(dialog.Wait(5000))
        Dim custom = DirectCast(Ui.Private_(frm, "patterns"), Dictionary(Of String, List(Of Tuple(Of String, String))))("Custom")
        Assert.Equal({Tuple.Create("W=(\d+)", "Weight"), Tuple.Create("ST:(\w+)", "Status")}, custom.ToArray())
        ' With the brand set to Custom, the Custom patterns apply.
        Ui.Private_(frm, "deviceBrand", "Custom")
        ' W=(\d+) on "W=42" gives the first group, 42.
        Assert.Equal("42", Parse(frm, "Custom", "W=42"))
        ' Auto-Detect with the Custom brand also uses these patterns: "ST:OK" gives OK.
        Assert.Equal("OK", Parse(frm, "Auto-Detect", "ST:OK"))
        Close(frm)
    End Sub

    <Fact>
    Public Sub TheAverageOfTheLastThreeIsShownAndPostedOnlyWhenItChanges()
        Dim api = Hosts.Api()
        Dim frm = NewTerminal(FreshHome(), configText:=ConfigText("COM1"))
        ' Set directly so every post below carries this user and token.
        UserModule.UserID = "9"
        UserModule.APIToken = "tok-9"
        Dim before = api.Weights.Count
        Dim shown = Ui.Run(Function()
                               Return {"10", "11", "11", "11", "20"}.Select(Function(w)
                                                                               Ui.Private_(frm, "UpdateData", w)
                                                                               Return frm.lblData.Text
                                                                           End Function).ToArray()
                           End Function)
        ' Each reading shows the average of the last three at most: 10; (10 + 11) / 2 = 10.5,
        ' shown as 11; 32 / 3 is about 10.67, shown as 11; 11; and (11 + 11 + 20) / 3 = 14.
        Assert.Equal({"10", "11", "11", "11", "14"}, shown)
        Assert.True(WaitFor(Function() api.Weights.Count >= before + 3))
        Dim posted = api.Weights.Skip(before).ToList()
        ' Posts happen only when the shown value changes, so the repeated 11s post nothing.
        Assert.Equal({"10", "11", "14"}, posted.Select(Function(w) CStr(w.Item2("weight_value"))).ToArray())
        Assert.All(posted, Sub(w)
                               ' Each post sends "Bearer " plus the token as Authorization, and
                               ' the user ID in the body.
                               Assert.Equal("Bearer tok-9", w.Item1)
                               Assert.Equal("9", CStr(w.Item2("user_id")))
                           End Sub)

        ' A decimal reading on a system whose culture groups digits with a dot
        Dim culture = Globalization.CultureInfo.DefaultThreadCurrentCulture
        ' id-ID writes decimals with a comma and groups digits with a dot. "12.4" must still read
        ' as 12.4, not 124.
        Globalization.CultureInfo.DefaultThreadCurrentCulture = New Globalization.CultureInfo("id-ID")
        Try
            Assert.Equal("12", Ui.Run(Function()
                                          Dim own = Threading.Thread.CurrentThread.CurrentCulture
                                          ' The default applies to threads with no culture of
                                          ' their own. The UI thread is given id-ID directly and
                                          ' is put back before returning.
                                          Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("id-ID")
                                          ' Three readings of 12.4 fill the last-three window, so
                                          ' the average is 12.4, shown as 12.
                                          For i = 1 To 3
                                              Ui.Private_(frm, "UpdateData", "12.4")
                                          Next
                                          Threading.Thread.CurrentThread.CurrentCulture = own
                                          Return frm.lblData.Text
                                      End Function))
            Assert.True(WaitFor(Function() CStr(api.Weights.Last().Item2("weight_value")) = "12"))
            ' device_time stays in "yyyy-MM-dd HH:mm:ss" form under id-ID.
            Assert.Matches("^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d$", CStr(api.Weights.Last().Item2("device_time")))
        Finally
            Globalization.CultureInfo.DefaultThreadCurrentCulture = culture
        End Try

        ' A server that takes the post and never answers holds up neither the window nor the reader
        Dim silent As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        silent.Start()
        Ui.Private_(frm, "apiBaseUrl", $"http://127.0.0.1:{CType(silent.LocalEndpoint, Net.IPEndPoint).Port}/api/")
        Dim watch = Diagnostics.Stopwatch.StartNew()
        Ui.Run(Sub() Ui.Private_(frm, "UpdateData", "30"))
        ' UpdateData must return within two seconds even though the server never replies.
        Assert.InRange(watch.ElapsedMilliseconds, 0, 2000)
        silent.Stop()
        ' After the listener stops, the post held in sendTask must finish within five seconds.
        Assert.True(DirectCast(Ui.Private_(frm, "sendTask"), Task).Wait(5000))
        Close(frm)
    End Sub

    <Fact>
    Public Sub TrayHidesAndShowsTheWindowAndExitAsksFirst()
        Dim frm = NewTerminal(FreshHome(), configText:=ConfigText("COM1"))
        Dim tray = DirectCast(Ui.Private_(frm, "trayIcon"), NotifyIcon)
        ' The window manager answers a state change later: wait for the form to be shown or hidden
        Dim state = Function(shown As Boolean) WaitFor(Function() frm.Visible = shown AndAlso tray.Visible = Not shown)
        ' Closing the window hides it and shows the tray icon; the form is not disposed.
        Ui.Run(Sub() frm.Close())
        Assert.True(state(False))
        Dim menu = DirectCast(Ui.Private_(frm, "trayMenu"), ContextMenuStrip)
        ' The first tray menu item shows the window again. Minimising hides it as well.
        Ui.Run(Sub() menu.Items(0).PerformClick())
        Assert.True(state(True))
        Ui.Run(Sub() frm.WindowState = FormWindowState.Minimized)
        Assert.True(state(False))

        Using boxes As New BoxCloser(DialogResult.No)
            ' The third item exits, but only after asking. Answering No keeps the form alive.
            Ui.Run(Sub() menu.Items(2).PerformClick())
            Assert.Contains("Apakah Anda yakin ingin keluar", boxes.Texts())
        End Using
        Assert.False(Ui.Run(Function() frm.IsDisposed))
        Using boxes As New BoxCloser(DialogResult.Yes)
            Ui.Run(Sub() menu.Items(2).PerformClick())
        End Using
        ' Answering Yes disposes the form and hides the tray icon.
        Assert.True(WaitFor(Function() frm.IsDisposed))
        Assert.False(Ui.Run(Function() tray.Visible))
    End Sub
End Class
