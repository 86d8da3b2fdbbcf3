''' <summary>
''' Builds the splash screen and the main window on the UI thread, then checks the window's icon and
''' title and the title and version text the splash shows.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub SplashAndMainWindowAreMadeWithTheirResources()
        Dim title = Ui.Run(Function()
                               Using splash As New ZenriRo.SplashScreen1(), main As New ZenriRo.frmNewTerminal()
                                   splash.Show()
                                   Assert.NotNull(main.Icon)
                                   Assert.Equal("X-Load | Middleware", main.Text)
                                   Return splash.ApplicationTitle.Text & "/" & splash.Version.Text
                               End Using
                           End Function)
        Dim info = GetType(ZenriRo.SplashScreen1).Assembly.GetName()
        ' The format "00" pads the minor version to two digits, so assembly version 1.2 must read
        ' "Version 1.02".
        Assert.Equal($"ZenriRo/Version {info.Version.Major}.{info.Version.Minor:00}", title)
    End Sub
End Class
