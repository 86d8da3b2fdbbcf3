Imports System.Diagnostics
Imports System.IO

''' <summary>
''' Test helper: the stand-ins of stubs/ as the tests use them, and a fresh main window whose
''' config.ini, credentials and trial file live in a folder of the test's own.
''' </summary>
Public Module Hosts
    Public Const ApiPort As Integer = 18231
    Private stub As ApiStub.ApiStub

    ''' <summary>The API stand-in, started once on the port that tests/App.config names.</summary>
    Public Function Api() As ApiStub.ApiStub
        If stub Is Nothing Then
            stub = New ApiStub.ApiStub(ApiPort)
            stub.Start()
        End If
        Return stub
    End Function

    Public ReadOnly Property ApiUrl As String = $"http://127.0.0.1:{ApiPort}/api/"

    Public Function RepoDir() As String
        Dim dir = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While Not Directory.Exists(Path.Combine(dir.FullName, "stubs"))
            dir = dir.Parent
        End While
        Return dir.FullName
    End Function

    Private lastHome As String

    ''' <summary>An empty folder for the test; the program's files (credentials, lib.xltc) go there.</summary>
    Public Function FreshHome() As String
        If lastHome IsNot Nothing Then Directory.Delete(lastHome, True)
        Dim home = Path.Combine(Path.GetTempPath(), "zenriro-test-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(home)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", home)
        Environment.CurrentDirectory = home
        lastHome = home
        Return home
    End Function

    ''' <summary>Makes the main window with config.ini in the test's folder; shows it when asked.</summary>
    Public Function NewTerminal(home As String, Optional show As Boolean = True, Optional configText As String = Nothing) As ZenriRo.frmNewTerminal
        Dim ini = Path.Combine(home, "config.ini")
        If configText IsNot Nothing Then File.WriteAllText(ini, configText)
        Return Ui.Run(Function()
                          Dim frm As New ZenriRo.frmNewTerminal()
                          Ui.Private_(frm, "configFile", ini)
                          If show Then frm.Show()
                          Return frm
                      End Function)
    End Function

    ''' <summary>config.ini as the program writes it: Base64 of the eight values joined with "|".</summary>
    Public Function ConfigText(port As String) As String
        Return Convert.ToBase64String(Text.Encoding.UTF8.GetBytes($"{port}|9600|None|1|8|Generic|Auto-Detect|{ApiUrl}"))
    End Function

    Public Sub Close(frm As Form)
        Ui.Run(Sub()
                   If CBool(Ui.Private_(frm, "running")) Then Ui.Private_(frm, "Disconnect")
                   DirectCast(Ui.Private_(frm, "trayIcon"), NotifyIcon).Visible = False
                   frm.Dispose()
               End Sub)
    End Sub
End Module

''' <summary>The indicator stand-in (stubs/indicator/indicator.sh), fed frames on its input.</summary>
Public Class Indicator
    Implements IDisposable
    Public ReadOnly Port As String = "/tmp/ttyZRtest" & Process.GetCurrentProcess().Id
    Private ReadOnly proc As Process

    Public Sub New()
        Dim info As New ProcessStartInfo("bash", $"""{Path.Combine(RepoDir(), "stubs/indicator/indicator.sh")}"" {Port}") With {
            .UseShellExecute = False, .RedirectStandardInput = True}
        proc = Process.Start(info)
        Dim until = DateTime.Now.AddSeconds(10)
        While Not (File.Exists(Port) AndAlso File.Exists(Port & ".dev")) AndAlso DateTime.Now < until
            Threading.Thread.Sleep(50)
        End While
        Threading.Thread.Sleep(200)
    End Sub

    Public Sub Send(frame As String)
        proc.StandardInput.WriteLine(frame)
        proc.StandardInput.Flush()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        proc.StandardInput.Close()
        If Not proc.WaitForExit(3000) Then proc.Kill()
    End Sub
End Class
