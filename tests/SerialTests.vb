Public Class SerialTests
    <Fact>
    Public Sub ManualPortConnectsReadsIndicatorFramesPostsTheAverageAndDisconnects()
        Dim home = FreshHome()
        Dim api = Hosts.Api()
        Using ind As New Indicator()
            Dim frm = NewTerminal(home, configText:=ConfigText(ind.Port))
            ' As under a debugger: a control touched off its own thread throws
            Control.CheckForIllegalCrossThreadCalls = True
            Try
                Ui.Run(Sub()
                           frm.radManual.Checked = True
                           frm.txtPort.Text = ind.Port
                           frm.btnConnect.PerformClick()
                       End Sub)
                ' If the connect never finishes, the status label text becomes the failure
                ' message.
                Assert.True(WaitFor(Function() frm.btnConnect.Text = "Disconnect"), Ui.Run(Function() frm.lblStatus.Text))
                Dim settings = Function() Ui.Run(Function() {frm.cmbBaudRate, frm.cmbFormat, frm.txtPort, frm.radAuto, frm.btnSaveConfig}.Select(Function(c) c.Enabled).Distinct().ToArray())
                ' Distinct folds the five Enabled flags together. A result of {False} means every
                ' one of them is disabled while connected.
                Assert.Equal({False}, settings())
                Dim before = api.Weights.Count
                ind.Send("W: 12")
                ind.Send("ST,GS,+000018 kg")
                ' The two frames give 12 and 18. Their average, (12 + 18) / 2 = 15, is what the
                ' label must show.
                Assert.True(WaitFor(Function() frm.lblData.Text = "15"), Ui.Run(Function() frm.lblData.Text))
                Assert.True(WaitFor(Function() api.Weights.Count >= before + 2))
                ' The first post is 12, the average of one reading. The second is 15, once the
                ' second reading arrives.
                Assert.Equal({"12", "15"}, api.Weights.Skip(before).Take(2).Select(Function(w) CStr(w.Item2("weight_value"))).ToArray())
                Ui.Run(Sub() frm.btnConnect.PerformClick())
                Assert.True(WaitFor(Function() frm.btnConnect.Text = "Connect" AndAlso frm.btnConnect.Enabled))
                Assert.Equal({True}, settings())
                ' The display goes back to 0, and no weight is posted for it
                Threading.Thread.Sleep(300)
                Assert.Equal("0", Ui.Run(Function() frm.lblData.Text))
                ' The count is still before + 2, so the reset to 0 after disconnecting posted
                ' nothing.
                Assert.Equal(before + 2, api.Weights.Count)
            Finally
                ' In Finally so that later tests run without the cross-thread check even when an
                ' assertion here fails. It is set to False, not to the earlier value.
                Control.CheckForIllegalCrossThreadCalls = False
                Close(frm)
            End Try
        End Using
    End Sub
End Class
