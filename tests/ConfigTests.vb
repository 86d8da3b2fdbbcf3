Imports System.IO
Imports System.Text

Public Class ConfigTests
    ''' <summary>
    ''' Reads config.ini from the test's folder and strips the Base64 layer, giving the "|"-joined
    ''' values that the assertions compare as plain text.
    ''' </summary>
    Private Shared Function Decoded(home As String) As String
        Return Encoding.UTF8.GetString(Convert.FromBase64String(File.ReadAllText(Path.Combine(home, "config.ini"))))
    End Function

    <Fact>
    Public Sub LabelsStandBesideTheirOwnCombos()
        Dim frm = NewTerminal(FreshHome(), show:=False)
        ' Each settings label paired with the combo it should name. The search below looks among
        ' all six combos, not just the paired one.
        Dim pairs = {(frm.lblBaudRate, frm.cmbBaudRate), (frm.lblParity, frm.cmbParity), (frm.lblStopBits, frm.cmbStopBits),
                     (frm.lblByteSize, frm.cmbByteSize), (frm.lblBrand, frm.cmbBrand), (frm.lblFormat, frm.cmbFormat)}
        For Each pair In pairs
            Dim lbl = pair.Item1
            ' The first combo to the right of the label on its row
            Dim nearest = pairs.Select(Function(p) p.Item2).Where(Function(c) lbl.Top >= c.Top AndAlso lbl.Top <= c.Bottom AndAlso c.Left > lbl.Left).OrderBy(Function(c) c.Left).First()
            ' A label that drifts to another row or past another combo makes a different combo the
            ' nearest, and the test fails. If no combo is on its row, First throws.
            Assert.Same(pair.Item2, nearest)
        Next
        ' Close stops any running connection, hides the tray icon and disposes the window, so
        ' nothing is left over for the next test.
        Close(frm)
    End Sub

    <Fact>
    Public Sub SimpanSavesOnceToFileAndServerAndTheNextStartLoadsIt()
        Dim home = FreshHome()
        Dim api = Hosts.Api()
        Dim frm = NewTerminal(home, configText:=ConfigText("COM1"))
        Dim posts = api.ParamPosts.Count
        Using boxes As New BoxCloser()
            Ui.Run(Sub()
                       frm.radManual.Checked = True
                       frm.txtPort.Text = "/tmp/ttyScale"
                       frm.cmbBaudRate.SelectedItem = "19200"
                       frm.cmbFormat.SelectedItem = "CSV"
                       frm.btnSaveConfig.PerformClick()
                   End Sub)
            ' A fixed half-second wait, not a poll. A post or box that comes later than this is
            ' not counted.
            Threading.Thread.Sleep(500)
            ' Exactly one new save_params.php post: one click must not post twice.
            Assert.Equal(1, api.ParamPosts.Count - posts)
            Assert.Equal({"Info: Konfigurasi berhasil disimpan !"}, boxes.Seen)
        End Using
        Close(frm)
        Assert.Equal($"/tmp/ttyScale|19200|None|1|8|Generic|CSV|{ApiUrl}", Decoded(home))
        ' The parameters array holds objects with a name and a value. ToDictionary throws if a
        ' name appears twice.
        Dim sent = api.ParamPosts.Last()("parameters").ToDictionary(Function(p) CStr(p("name")), Function(p) CStr(p("value")))
        Assert.Equal("19200", sent("baud_rate"))

        ' A second window on the same folder must pick up the file the first one wrote.
        frm = NewTerminal(home)
        Assert.Equal({"19200", "CSV"}, Ui.Run(Function() {frm.cmbBaudRate.SelectedItem, frm.cmbFormat.SelectedItem}))
        Close(frm)
    End Sub

    <Fact>
    Public Sub SimpanShowsNoBoxWhenTheServerSaveFails()
        Dim home = FreshHome()
        Dim frm = NewTerminal(home, configText:=Convert.ToBase64String(Encoding.UTF8.GetBytes("COM1|9600|None|1|8|Generic|Numeric|http://127.0.0.1:9/api/")))
        Using boxes As New BoxCloser()
            Ui.Run(Sub() frm.btnSaveConfig.PerformClick())
            Threading.Thread.Sleep(300)
            ' No box at all, unlike the success case with its one info box.
            Assert.Empty(boxes.Seen)
        End Using
        Close(frm)
        ' The file is still written, keeping the format and URL it was loaded with.
        Assert.EndsWith("|Numeric|http://127.0.0.1:9/api/", Decoded(home))
    End Sub

    <Theory>
    <InlineData(Nothing)>
    <InlineData("not base64 at all!")>
    Public Sub MissingOrCorruptedFileGivesTheDefaults(content As String)
        Dim home = FreshHome()
        ' With Nothing, NewTerminal writes no config.ini, so the window starts without a file. The
        ' other case writes text that is not Base64.
        Dim frm = NewTerminal(home, configText:=content)
        Assert.Equal({"9600", "None", "One", "8", "Generic", "Auto-Detect"},
                     Ui.Run(Function() {frm.cmbBaudRate, frm.cmbParity, frm.cmbStopBits, frm.cmbByteSize, frm.cmbBrand, frm.cmbFormat}.Select(Function(c) CStr(c.SelectedItem)).ToArray()))
        Close(frm)
        ' The window writes the defaults back to the file. The stop-bits value is written as "One"
        ' here, where the saved case above has "1".
        Assert.Equal("COM1|9600|None|One|8|Generic|Auto-Detect|https://scales.example/api/", Decoded(home))
    End Sub
End Class
