' Runs a registration dialog. btnRegister_Click normalizes and validates the name, email and
' password fields, then asks the registration API whether the email is taken. It then gathers a
' device fingerprint from WMI, the network stack and a public IP lookup, and posts everything as
' JSON to register_user.php under registerApiUrl. On a successful reply, any returned user ID and
' API token are written to a credentials file, RegisteredEmail is set and the form closes with
' DialogResult.OK, so a caller should read RegisteredEmail only after that result. The three
' password-field handlers share capsLockWarningShown through CheckCapsLockStatus to keep the CAPS
' LOCK label in step with the keyboard.
Imports System.Net.Http
Imports System.Text
Imports Newtonsoft.Json
Imports System.Text.RegularExpressions
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Net.Sockets

Imports System.IO
Imports System.Management

Public Class frmRegister
    ''' <summary>
    ''' True while the CAPS LOCK label has been shown for the current on period; CheckCapsLockStatus
    ''' clears it whenever the lock is found off, so the label text and visibility are written once
    ''' per toggle to on.
    ''' </summary>
    Private capsLockWarningShown As Boolean = False
    ''' <summary>
    ''' Receives the trimmed, lowercased email only on the two success paths of btnRegister_Click;
    ''' it stays empty after cancel or any failure.
    ''' </summary>
    Public Property RegisteredEmail As String = ""
    ' Base URL of the registration API, from App.config
    Private ReadOnly registerApiUrl As String = If(System.Configuration.ConfigurationManager.AppSettings("REGISTER_API_URL"), "https://api.vendor-portal.example/core/")

    ' Validates if password contains at least one letter and one number
    Private Function HasLetterAndNumber(password As String) As Boolean
        Dim hasLetter As Boolean = False
        Dim hasNumber As Boolean = False

        ' The two flags may come from different characters, and the loop returns as soon as both
        ' hold, e.g. "abc1" returns True at '1'. Char.IsLetter and Char.IsDigit accept any Unicode
        ' letter or decimal digit, not only ASCII, and an empty password returns False.
        For Each c As Char In password
            If Char.IsLetter(c) Then hasLetter = True
            If Char.IsDigit(c) Then hasNumber = True
            If hasLetter AndAlso hasNumber Then Return True
        Next

        Return False
    End Function

    ' Handles registration errors and displays appropriate messages
    Private Sub HandleRegistrationError(errorMessage As String)
        ' Matching is by substring on the lowercased text, and branch order decides overlaps:
        ' "Could not connect to SQL" takes the connection branch, not the database one. Messages
        ' matching none of the branches are shown exactly as received.
        If errorMessage.ToLower().Contains("email") And errorMessage.ToLower().Contains("already") Then
            errorMessage = "Email ini sudah terdaftar dalam sistem. Silakan gunakan email lain."
        ElseIf errorMessage.ToLower().Contains("connection") Or errorMessage.ToLower().Contains("connect") Then
            errorMessage = "Tidak dapat terhubung ke database server. Silakan coba lagi nanti."
        ElseIf errorMessage.ToLower().Contains("database") Or errorMessage.ToLower().Contains("sql") Then
            errorMessage = "Terjadi kesalahan pada server database. Silakan coba lagi nanti."
        End If

        MessageBox.Show(errorMessage, "Registrasi Gagal", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ' Validate email format using regex
    Private Function IsValidEmail(email As String) As Boolean
        If String.IsNullOrWhiteSpace(email) Then
            Return False
        End If

        Try
            ' Basic email validation pattern
            Dim pattern As String = "^[a-zA-Z0-9._%+-]+@[a-zA-Z0-9.-]+\.[a-zA-Z]{2,}$"
            Return Regex.IsMatch(email, pattern)
        Catch
            Return False
        End Try
    End Function

    ' Save credentials to file
    Private Sub SaveCredentials(userId As String, apiToken As String)
        Try
            ' The file goes in a fixed subfolder of the current user's roaming application-data
            ' folder, and CreateDirectory does nothing if that folder already exists. The file is
            ' overwritten on each call with two key=value lines, UserID then APIToken. Failures
            ' only reach the console, so the caller still reports success.
            Dim appDataFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
            Dim saasFolder As String = Path.Combine(appDataFolder, "HyperTerminal")
            Directory.CreateDirectory(saasFolder)

            Dim credFilePath As String = Path.Combine(saasFolder, "credentials.dat")
            Dim credContent As String = $"UserID={userId}{Environment.NewLine}APIToken={apiToken}"

            File.WriteAllText(credFilePath, credContent)
        Catch ex As Exception
            Console.WriteLine("Error saving credentials: " & ex.Message)
        End Try
    End Sub

    ' Event handlers for password control
    Private Sub txtPassword_KeyDown(sender As Object, e As KeyEventArgs) Handles txtPassword.KeyDown
        ' KeyDown, KeyPress and Enter all re-check the lock, so the label follows CAPS LOCK being
        ' toggled while the field has focus and is correct as soon as the field gains focus.
        CheckCapsLockStatus()
    End Sub

    Private Sub txtPassword_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtPassword.KeyPress
        CheckCapsLockStatus()
    End Sub

    Private Sub txtPassword_Enter(sender As Object, e As EventArgs) Handles txtPassword.Enter
        CheckCapsLockStatus()
    End Sub

    ' Check and display CAPS LOCK status
    Private Sub CheckCapsLockStatus()
        ' IsKeyLocked reads the current keyboard toggle state rather than the key just pressed.
        ' Hiding runs on every call while the lock is off, and showing runs only once per on
        ' period.
        If Control.IsKeyLocked(Keys.CapsLock) Then
            If Not capsLockWarningShown Then
                lblCapsLockWarning.Visible = True
                lblCapsLockWarning.Text = "CAPS LOCK menyala"
                capsLockWarningShown = True
            End If
        Else
            lblCapsLockWarning.Visible = False
            capsLockWarningShown = False
        End If
    End Sub

    ' Convert email to lowercase when leaving the field
    Private Sub txtEmail_Leave(sender As Object, e As EventArgs) Handles txtEmail.Leave
        ' Lowercases only; trimming is left to btnRegister_Click, which also lowercases again in
        ' case Leave never fired.
        txtEmail.Text = txtEmail.Text.ToLower()
    End Sub

    ' Hardware ID helper functions
    Private Function GetUUID() As String
        ' Each WMI helper returns a property from the first instance the query yields, or an empty
        ' string if there is none or anything throws, including a null property whose ToString
        ' fails. Empty values are still sent, so the device_info dictionary always carries all ten
        ' keys.
        Try
            Dim mos As New ManagementObjectSearcher("SELECT UUID FROM Win32_ComputerSystemProduct")
            For Each mo As ManagementObject In mos.Get()
                Return mo("UUID").ToString()
            Next
        Catch
        End Try
        Return ""
    End Function

    Private Function GetHDDSerial() As String
        Try
            ' Only the first disk in WMI enumeration order is used, and unlike the other serials
            ' its value is trimmed of surrounding spaces.
            Dim mos As New ManagementObjectSearcher("SELECT SerialNumber FROM Win32_DiskDrive")
            For Each mo As ManagementObject In mos.Get()
                Return mo("SerialNumber").ToString().Trim()
            Next
        Catch
        End Try
        Return ""
    End Function

    Private Function GetMacAddress() As String
        Try
            Dim nics = NetworkInterface.GetAllNetworkInterfaces()
            For Each nic In nics
                ' Takes the first interface that is up and whose description lacks "virtual" in
                ' any letter case, so the result depends on enumeration order.
                ' PhysicalAddress.ToString yields hex digits without separators, e.g.
                ' "001A2B3C4D5E".
                If nic.OperationalStatus = OperationalStatus.Up AndAlso
                   Not nic.Description.ToLower().Contains("virtual") Then
                    Return nic.GetPhysicalAddress().ToString()
                End If
            Next
        Catch
        End Try
        Return ""
    End Function

    Private Function GetBiosSerial() As String
        Try
            Dim mos As New ManagementObjectSearcher("SELECT SerialNumber FROM Win32_BIOS")
            For Each mo As ManagementObject In mos.Get()
                Return mo("SerialNumber").ToString()
            Next
        Catch
        End Try
        Return ""
    End Function

    Private Function GetCPUInfo() As String
        Try
            Dim mos As New ManagementObjectSearcher("SELECT Name FROM Win32_Processor")
            For Each mo As ManagementObject In mos.Get()
                Return mo("Name").ToString()
            Next
        Catch
        End Try
        Return ""
    End Function

    Private Function GetLocalIP() As String
        Try
            ' Resolves the machine's own host name and returns the first IPv4 address in the list;
            ' IPv6 entries are skipped. An empty string comes back if there is no IPv4 address or
            ' resolution fails.
            Dim ipEntry = Dns.GetHostEntry(Dns.GetHostName())
            For Each addr As IPAddress In ipEntry.AddressList
                If addr.AddressFamily = AddressFamily.InterNetwork Then
                    Return addr.ToString()
                End If
            Next
        Catch
        End Try
        Return ""
    End Function

    ' Form Load Event
    Private Sub frmRegister_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        txtNama.Focus()

        ' Initialize CAPS LOCK warning
        lblCapsLockWarning.Visible = False
        ' The red bold style is set once here, so CheckCapsLockStatus only has to switch
        ' visibility and text.
        lblCapsLockWarning.ForeColor = Color.Red
        lblCapsLockWarning.Font = New Font(lblCapsLockWarning.Font, FontStyle.Bold)
    End Sub

    ' Cancel Button Event
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' Setting DialogResult ends a modal ShowDialog; Close also covers the form being shown
        ' modelessly.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ' Other UI events
    Private Sub Label3_Click(sender As Object, e As EventArgs) Handles Label3.Click
    End Sub

    Private Sub txtNama_TextChanged(sender As Object, e As EventArgs) Handles txtNama.TextChanged
    End Sub

    ''' <summary>
    ''' Steps run in a fixed order: normalize, validate locally, check the email remotely, collect
    ''' device data, then post. Every failed local or remote check shows a warning, focuses the
    ''' offending field and returns before anything further is sent.
    ''' </summary>
    Private Async Sub btnRegister_Click(sender As Object, e As EventArgs) Handles btnRegister.Click
        ' Trim whitespace and convert email to lowercase
        txtEmail.Text = txtEmail.Text.Trim().ToLower()

        ' Input validation with specific error messages
        Dim nama As String = txtNama.Text.Trim()
        Dim email As String = txtEmail.Text
        Dim password As String = txtPassword.Text
        Dim confirmPassword As String = txtConfirmPassword.Text

        ' Validate name
        If String.IsNullOrEmpty(nama) OrElse nama.Length < 6 Then
            ' Length is counted after trimming, so "  Abcd  " trims to four characters and is
            ' rejected.
            MessageBox.Show("Nama harus minimal 6 karakter", "Validasi Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtNama.Focus()
            Return
        End If

        ' Validate email
        If String.IsNullOrEmpty(email) OrElse Not IsValidEmail(email) Then
            MessageBox.Show("Format email tidak valid. Contoh: nama@example.com", "Validasi Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtEmail.Focus()
            Return
        End If

        ' Validate password
        If String.IsNullOrEmpty(password) Then
            MessageBox.Show("Password harus diisi", "Validasi Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtPassword.Focus()
            Return
        End If

        ' Password rules apply in sequence: non-empty, at least 8 characters, then a letter plus a
        ' digit. For example, "abcdefgh" passes the length rule but fails the next one.
        If password.Length < 8 Then
            MessageBox.Show("Password harus minimal 8 karakter", "Validasi Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtPassword.Focus()
            Return
        End If

        If Not HasLetterAndNumber(password) Then
            MessageBox.Show("Password harus mengandung huruf dan angka", "Validasi Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtPassword.Focus()
            Return
        End If

        ' Validate password confirmation
        If password <> confirmPassword Then
            ' Confirmation is compared only after the password itself has passed every rule above.
            MessageBox.Show("Konfirmasi password tidak sesuai", "Validasi Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtConfirmPassword.Focus()
            Return
        End If

        ' Check if email already exists
        Dim emailExists As Boolean = False
        Try
            ' Only a True reply stops registration here. A False result, or an exception from
            ' CheckEmailExists, lets the flow go on to the POST, where the server decides.
            emailExists = Await CheckEmailExists(email)
            If emailExists Then
                MessageBox.Show("Email ini sudah terdaftar dalam sistem. Silakan gunakan email lain.", "Validasi Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtEmail.Focus()
                Return
            End If
        Catch ex As Exception
            ' Log error but continue with registration
            Console.WriteLine("Email check error: " & ex.Message)
        End Try

        ' Collect hardware info
        Dim hardwareInfo = New Dictionary(Of String, String) From {
            {"machine_name", Environment.MachineName},
            {"uuid", GetUUID()},
            {"hdd", GetHDDSerial()},
            {"mac_address", GetMacAddress()},
            {"bios", GetBiosSerial()},
            {"os_name", My.Computer.Info.OSFullName},
            {"os_version", Environment.OSVersion.Version.ToString()},
            {"cpu_info", GetCPUInfo()},
            {"ram_size", CStr(Math.Round(My.Computer.Info.TotalPhysicalMemory / 1073741824, 2)) & " GB"},
            {"ip_local", GetLocalIP()}
        }

        ' Get public IP
        Dim publicIP As String = Await GetPublicIP()

        ' Prepare request data
        Dim registerData = New With {
            .nama = nama,
            .email = email,
            .password = password,
            .ip_public = publicIP,
            .device_info = hardwareInfo
        }

        ' Convert to JSON
        Dim jsonContent = JsonConvert.SerializeObject(registerData)
        ' The body holds nama, email, password, ip_public and a nested device_info object.
        ' ram_size divides total bytes by 1073741824 (2^30) and rounds to two places, so
        ' 17179869184 bytes becomes "16 GB".
        Dim content = New StringContent(jsonContent, Encoding.UTF8, "application/json")

        ' Send registration request
        Using httpClient As New HttpClient()
            Try
                ' Disabling the button and setting the wait cursor inside the Try lets the Finally
                ' restore both on every outcome, including after Close on success.
                Me.btnRegister.Enabled = False
                Me.Cursor = Cursors.WaitCursor
                httpClient.Timeout = TimeSpan.FromSeconds(30)

                ' registerApiUrl is concatenated directly with the script name, so the configured
                ' value needs a trailing slash.
                Dim response = Await httpClient.PostAsync($"{registerApiUrl}register_user.php", content)
                Dim responseContent = Await response.Content.ReadAsStringAsync()

                ' On a 2xx status the result depends on the body's "success" field. Any exception
                ' inside this inner Try, such as CBool failing on that field or a null parsed
                ' body, ends in the success path of its Catch.
                If response.IsSuccessStatusCode Then
                    Try
                        Dim jsonResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(responseContent)

                        If jsonResponse.ContainsKey("success") AndAlso CBool(jsonResponse("success")) Then
                            ' Get API token if provided
                            Dim message As String = If(jsonResponse.ContainsKey("message"), jsonResponse("message").ToString(), "Registrasi berhasil")
                            Dim apiToken As String = If(jsonResponse.ContainsKey("api_token"), jsonResponse("api_token").ToString(), "")
                            Dim userId As String = If(jsonResponse.ContainsKey("user_id"), jsonResponse("user_id").ToString(), "")

                            ' Credentials are saved only when both api_token and user_id are
                            ' present and non-empty; otherwise the user just sees the success
                            ' message.
                            If Not String.IsNullOrEmpty(apiToken) AndAlso Not String.IsNullOrEmpty(userId) Then
                                ' Save credentials for auto-login
                                SaveCredentials(userId, apiToken)
                            End If

                            ' Show success message
                            MessageBox.Show(message & Environment.NewLine & "Silakan login menggunakan email dan password yang Anda buat",
                                      "Registrasi Berhasil", MessageBoxButtons.OK, MessageBoxIcon.Information)

                            ' Return email to login form and close
                            Me.RegisteredEmail = email
                            ' RegisteredEmail is assigned before DialogResult, so the caller can
                            ' read it as soon as the dialog returns OK.
                            Me.DialogResult = DialogResult.OK
                            Me.Close()
                        Else
                            ' Registration failed
                            Dim message As String = If(jsonResponse.ContainsKey("message"), jsonResponse("message").ToString(), "Registrasi gagal")
                            HandleRegistrationError(message)
                        End If
                    Catch ex As Exception
                        ' JSON parsing error - assume success anyway
                        MessageBox.Show("Registrasi berhasil. Silakan login menggunakan email dan password yang Anda buat.",
                                  "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)

                        ' Return email to login form and close
                        Me.RegisteredEmail = email
                        Me.DialogResult = DialogResult.OK
                        Me.Close()
                    End Try
                Else
                    ' HTTP error
                    Try
                        ' For non-2xx statuses, the server's message is passed through
                        ' HandleRegistrationError. A null or unparsable body throws here and falls
                        ' to the generic server-error text.
                        Dim jsonResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(responseContent)
                        Dim message As String = If(jsonResponse.ContainsKey("message"), jsonResponse("message").ToString(), "Registrasi gagal")
                        HandleRegistrationError(message)
                    Catch
                        HandleRegistrationError("Terjadi kesalahan pada server. Silakan coba lagi nanti.")
                    End Try
                End If

            Catch ex As TaskCanceledException
                ' The Catch blocks run from specific to general. The 30-second HttpClient timeout
                ' surfaces as TaskCanceledException, so it gets the timeout message rather than
                ' the generic one.
                MessageBox.Show("Waktu koneksi habis. Periksa koneksi internet Anda dan coba lagi.",
                          "Timeout Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Catch ex As HttpRequestException
                MessageBox.Show("Tidak dapat terhubung ke server. Periksa koneksi internet Anda.",
                          "Koneksi Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Catch ex As Exception
                MessageBox.Show("Terjadi kesalahan tidak terduga. Silakan coba lagi.",
                          "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                Me.btnRegister.Enabled = True
                Me.Cursor = Cursors.Default
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Sends a GET to check_email.php with the email URL-escaped and returns the "exists" field. A
    ''' non-2xx status, a null body or a missing field falls through to False. Convert.ToBoolean
    ''' turns JSON true or 1 into True, but a string such as "1" throws. Any exception, including
    ''' the 15-second timeout, is rethrown carrying the original message, and btnRegister_Click only
    ''' logs it.
    ''' </summary>
    Private Async Function CheckEmailExists(email As String) As Task(Of Boolean)
        Using httpClient As New HttpClient()
            Try
                httpClient.Timeout = TimeSpan.FromSeconds(15)

                ' Send request to check email existence
                Dim response = Await httpClient.GetAsync($"{registerApiUrl}check_email.php?email={Uri.EscapeDataString(email)}")
                If response.IsSuccessStatusCode Then
                    Dim responseContent = Await response.Content.ReadAsStringAsync()
                    Dim jsonResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(responseContent)

                    If jsonResponse IsNot Nothing AndAlso jsonResponse.ContainsKey("exists") Then
                        Return Convert.ToBoolean(jsonResponse("exists"))
                    End If
                End If

                ' If we got here, either the response was invalid or there was an error
                ' Return false to allow registration attempt

            Catch ex As Exception
                Throw New Exception("Tidak dapat memeriksa email: " & ex.Message)
            End Try
        End Using

        Return False
    End Function

    ''' <summary>
    ''' Asks the public ipify service for the caller's public address as plain text, waiting at most
    ''' 10 seconds. Any failure returns an empty string, so ip_public is sent empty and registration
    ''' still proceeds.
    ''' </summary>
    Private Async Function GetPublicIP() As Task(Of String)
        Try
            Using httpClient As New HttpClient()
                httpClient.Timeout = TimeSpan.FromSeconds(10)
                Return Await httpClient.GetStringAsync("https://api.ipify.org")
            End Using
        Catch
            Return ""
        End Try
    End Function
End Class
