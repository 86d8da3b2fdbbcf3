''' <summary>
''' Keeps the current user's identifiers and token as shared module-level state, and persists them
''' as Key=Value lines in a file under the roaming application data folder. SaveCredentials writes
''' all four fields, LoadCredentials reads them back into the fields, and ClearCredentials blanks
''' the fields and deletes the file. Loading leaves a field unchanged when the file or its key is
''' absent. Each method catches any exception and only writes a message to the console, so callers
''' never see a failure.
''' </summary>
Public Module UserModule


    Public UserID As String = ""
    Public APIToken As String = ""

    Public DeviceID As String = ""

    Public Email As String = ""

    ' Add methods to save/load credentials to persistent storage
    Public Sub SaveCredentials()
        Try
            Dim appDataPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
            Dim hyperFilesPath = System.IO.Path.Combine(appDataPath, "HyperTerminal")
            ' CreateDirectory does nothing when the folder already exists, and WriteAllText then
            ' replaces the whole file on every save.
            System.IO.Directory.CreateDirectory(hyperFilesPath)
            Dim credentialsFile = System.IO.Path.Combine(hyperFilesPath, "credentials.dat")

            ' Each field goes on its own line as Key=Value, the layout LoadCredentials parses
            ' back.
            Dim credentials = $"UserID={UserID}{Environment.NewLine}APIToken={APIToken}{Environment.NewLine}DeviceID={DeviceID}{Environment.NewLine}Email={Email}"
            System.IO.File.WriteAllText(credentialsFile, credentials)
        Catch ex As Exception
            Console.WriteLine("Error saving credentials: " & ex.Message)
        End Try
    End Sub

    Public Sub LoadCredentials()
        Try
            Dim appDataPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
            Dim credentialsFile = System.IO.Path.Combine(appDataPath, "HyperTerminal", "credentials.dat")

            If System.IO.File.Exists(credentialsFile) Then
                Dim lines = System.IO.File.ReadAllLines(credentialsFile)
                For Each line In lines
                    ' Split at the first "=" only, so a value such as a Base64 token keeps its own
                    ' "=" signs. A line with no "=" is skipped.
                    Dim parts = line.Split(New Char() {"="c}, 2)
                    If parts.Length = 2 Then
                        ' Keys match case-sensitively and unknown keys are ignored; if a key
                        ' repeats, its last line wins.
                        Select Case parts(0)
                            Case "UserID"
                                UserID = parts(1)
                            Case "APIToken"
                                APIToken = parts(1)
                            Case "DeviceID"
                                DeviceID = parts(1)
                            Case "Email"
                                Email = parts(1)
                        End Select
                    End If
                Next
            End If
        Catch ex As Exception
            Console.WriteLine("Error loading credentials: " & ex.Message)
        End Try
    End Sub

    Public Sub ClearCredentials()
        UserID = ""
        APIToken = ""
        DeviceID = ""
        Email = ""
        Try
            Dim appDataPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
            Dim credentialsFile = System.IO.Path.Combine(appDataPath, "HyperTerminal", "credentials.dat")

            If System.IO.File.Exists(credentialsFile) Then
                System.IO.File.Delete(credentialsFile)
            End If
        Catch ex As Exception
            Console.WriteLine("Error clearing credentials: " & ex.Message)
        End Try
    End Sub
End Module
