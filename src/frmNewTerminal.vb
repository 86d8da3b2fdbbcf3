Imports System.IO.Ports
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Newtonsoft.Json
Imports System.Net
Imports System.Net.Http
Imports System.Reflection
Imports System.ComponentModel
Imports System.IO
Imports System.Text

Public Class frmNewTerminal
    Private WithEvents comPort As New SerialPort()
    Private running As Boolean = False
    Private readThread As Thread
    Private lockObj As New Object()
    Private dataQueue As New Queue(Of Tuple(Of String, String))

    ' For parsing
    Private patterns As New Dictionary(Of String, List(Of Tuple(Of String, String)))
    Private newsData As New List(Of Dictionary(Of String, Object))
    Private newsImages As New Dictionary(Of String, Image)

    ' Selected port mode
    Private portMode As String = "auto"
    Private selectedPort As String = ""
    Private baudRate As String = "9600"
    Private parityName As String = "None"
    Private stopBitsName As String = "1"
    Private byteSize As String = "8"
    Private dataFormat As String = "Auto-Detect"

    ' Properties for SaaS model
    Private deviceBrand As String = "Generic"
    Private apiBaseUrl As String = "https://scales.example/api/"
    ''' <summary>
    ''' The config sits next to the executable, so saving needs write access to that folder.
    ''' </summary>
    Private configFile As String = Path.Combine(Application.StartupPath, "config.ini")

    ' Variables for parameter configuration
    Private parameters As New Dictionary(Of String, String)

    ' Filter variables
    Private weightBuffer As New Queue(Of Decimal)(BUFFER_SIZE)
    ''' <summary>
    ''' Used by the weightBuffer initialiser above; as a constant its value is already set there.
    ''' </summary>
    Private Const BUFFER_SIZE As Integer = 3 ' Average of last 3 readings
    ''' <summary>
    ''' Empty at start, so the first numeric reading is always posted.
    ''' </summary>
    Private lastSentWeight As String = ""
    ' The weight posts, run one after another on the thread pool
    Private sendTask As Task = Task.CompletedTask

    ' Data buffer for accumulating incoming serial data
    Private dataBuffer As New StringBuilder()

    ' System tray components
    Private WithEvents trayIcon As NotifyIcon = New NotifyIcon()
    Private WithEvents trayMenu As ContextMenuStrip = New ContextMenuStrip()
    Private isMinimizedToTray As Boolean = False

    Public Sub New()
        InitializeComponent()
        InitializePatterns()
        SetupUI()
        SetupSystemTray() ' Initialize system tray
        ' Runs before the Load event reads the config, so parameters is still empty and the first
        ' available port is selected; the Load handler refreshes again afterwards.
        RefreshPorts()
    End Sub

    ' Setup system tray
    Private Sub SetupSystemTray()
        ' Setup notify icon - menggunakan icon program
        trayIcon.Icon = Me.Icon ' Menggunakan icon yang sama dengan form
        trayIcon.Text = "Xload System Middleware"
        trayIcon.Visible = False

        ' Setup context menu
        Dim showMenuItem As New ToolStripMenuItem("Tampilkan Aplikasi")
        Dim exitMenuItem As New ToolStripMenuItem("Keluar")

        AddHandler showMenuItem.Click, AddressOf ShowToolStripMenuItem_Click
        AddHandler exitMenuItem.Click, AddressOf ExitToolStripMenuItem_Click

        trayMenu.Items.Add(showMenuItem)
        trayMenu.Items.Add(New ToolStripSeparator())
        trayMenu.Items.Add(exitMenuItem)

        trayIcon.ContextMenuStrip = trayMenu
    End Sub

    ' Tray context menu handlers
    Private Sub ShowToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        ShowFromTray()
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        ExitApplication()
    End Sub

    ' NotifyIcon double click handler
    Private Sub trayIcon_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles trayIcon.DoubleClick
        ShowFromTray()
    End Sub

    ' Show application from tray
    Private Sub ShowFromTray()
        Me.Show()
        Me.WindowState = FormWindowState.Normal
        Me.BringToFront()
        Me.Activate()
        ' Only one of the form and the tray icon is shown at a time.
        trayIcon.Visible = False
        isMinimizedToTray = False
    End Sub

    ' Minimize to tray
    Private Sub MinimizeToTray()
        Me.Hide()
        trayIcon.Visible = True
        isMinimizedToTray = True

        ' Show balloon tip
        trayIcon.ShowBalloonTip(1000, "Xload", "Terhubung dengan Indikator", ToolTipIcon.Info)
    End Sub

    ' Exit application completely
    Private Sub ExitApplication()
        If MessageBox.Show("Apakah Anda yakin ingin keluar dari?", "Konfirmasi",
                          MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            ' Disconnect serial port if connected
            If running Then
                Disconnect()
            End If

            ' Clean up
            trayIcon.Visible = False
            ' Application.Exit raises FormClosing with a reason other than UserClosing, so the
            ' form closes instead of going back to the tray.
            Application.Exit()
        End If
    End Sub

    ' Handle form resize to detect minimize
    Private Sub frmNewTerminal_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        If Me.WindowState = FormWindowState.Minimized Then
            MinimizeToTray()
        End If
    End Sub

    ' Handle form closing (X button clicked)
    Private Sub frmNewTerminal_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' Cek apakah user mengklik X (CloseReason.UserClosing)
        If e.CloseReason = CloseReason.UserClosing Then
            ' Batalkan penutupan dan minimize ke tray
            e.Cancel = True
            ' The close box only hides the form; the process ends through the tray Exit item or
            ' the Exit button.
            MinimizeToTray()
            Return
        End If

        ' Jika penutupan dipaksa (misal Application.Exit), biarkan normal
        ' Disconnect serial port if connected
        If running Then
            Disconnect()
        End If

        ' Clean up
        trayIcon.Visible = False
    End Sub

    ' Simple encryption class for config file
    Public Class SimpleEncrypt
        Public Shared Function Encrypt(ByVal text As String) As String
            ' Reversible Base64 of the UTF-8 text with no key: "COM1" is stored as "Q09NMQ==".
            Return Convert.ToBase64String(Encoding.UTF8.GetBytes(text))
        End Function

        Public Shared Function Decrypt(ByVal encryptedText As String) As String
            Try
                ' Text that is not valid Base64 gives "", which the loader treats as a corrupted
                ' file.
                Return Encoding.UTF8.GetString(Convert.FromBase64String(encryptedText))
            Catch
                Return ""
            End Try
        End Function
    End Class

    ' Create or load config secara langsung
    Private Sub LoadOrCreateConfig()
        Try
            ' Load existing config if available
            If File.Exists(configFile) Then
                LoadConfigFromIni()
                LogMessage("Konfigurasi berhasil dimuat!")
            Else
                ' Create default config
                parameters = New Dictionary(Of String, String) From {
                {"com_port", "COM1"},
                {"baud_rate", "9600"},
                {"parity", "None"},
                {"stop_bits", "One"},
                {"data_bits", "8"},
                {"device_brand", "Generic"},
                {"data_format", "Auto-Detect"},
                {"api_url", "https://scales.example/api/"}
            }

                ' Same defaults as CreateDefaultConfig. stop_bits is "One" here while the combo
                ' lists "1", so SetComboBoxValueFromConfig adds "One" as an extra item.
                SaveConfigToIni()
                LogMessage("Konfigurasi default dibuat")
            End If

            ' Update UI dengan config yang sudah dimuat
            UpdateUIFromConfig()

        Catch ex As Exception
            LogMessage($"Error load config: {ex.Message}")
            MessageBox.Show($"Error load config: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' Save config to file langsung
    Private Sub SaveConfigToIni()
        ' All eight keys must be in parameters; a missing key throws, is only logged, and the file
        ' keeps its previous content.
        Try
            ' Format: VALUE|VALUE|...
            Dim content As String = $"{parameters("com_port")}|{parameters("baud_rate")}|" &
                             $"{parameters("parity")}|{parameters("stop_bits")}|" &
                             $"{parameters("data_bits")}|{parameters("device_brand")}|" &
                             $"{parameters("data_format")}|{parameters("api_url")}"

            ' Encrypt sebelum simpan
            Dim encryptedContent As String = SimpleEncrypt.Encrypt(content)

            ' Simpan ke file config.ini di folder yang sama dengan aplikasi
            File.WriteAllText(configFile, encryptedContent)
            LogMessage("Disimpan")

        Catch ex As Exception
            LogMessage($"Error simpan config: {ex.Message}")
        End Try
    End Sub

    ' Load config dari file langsung
    Private Sub LoadConfigFromIni()
        Try
            If File.Exists(configFile) Then
                ' Baca file
                Dim encryptedContent As String = File.ReadAllText(configFile)

                ' Decrypt
                Dim content As String = SimpleEncrypt.Decrypt(encryptedContent)

                ' Parse content
                Dim lines() As String = content.Split(New Char() {"|"c})

                ' Eight fields in the fixed order written by SaveConfigToIni; both must change
                ' together. A value containing "|" shifts every field after it. Fewer than eight
                ' fields, including a file that decrypts to "", replace the file with defaults.
                If lines.Length >= 8 Then
                    parameters("com_port") = lines(0)
                    parameters("baud_rate") = lines(1)
                    parameters("parity") = lines(2)
                    parameters("stop_bits") = lines(3)
                    parameters("data_bits") = lines(4)
                    parameters("device_brand") = lines(5)
                    parameters("data_format") = lines(6)
                    parameters("api_url") = lines(7)
                Else
                    ' Fallback to default if file is corrupted
                    CreateDefaultConfig()
                End If
            End If
        Catch ex As Exception
            ' Fallback to default config
            CreateDefaultConfig()
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the whole dictionary and overwrites the file, so a corrupted file is not kept.
    ''' </summary>
    Private Sub CreateDefaultConfig()
        parameters = New Dictionary(Of String, String) From {
        {"com_port", "COM1"},
        {"baud_rate", "9600"},
        {"parity", "None"},
        {"stop_bits", "One"},
        {"data_bits", "8"},
        {"device_brand", "Generic"},
        {"data_format", "Auto-Detect"},
        {"api_url", "https://scales.example/api/"}
    }

        SaveConfigToIni()
    End Sub

    ' Save config to file
    Private Sub SaveConfigToFile()
        Try
            ' Update config from UI first
            UpdateConfigFromUI()

            ' Save to file
            SaveConfigToIni()
            LogMessage("Konfigurasi berhasil disimpan!")
        Catch ex As Exception
            LogMessage($"Error save config to file: {ex.Message}")
            MessageBox.Show($"Error save config to file: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' Event handler untuk tombol simpan
    Private Sub btnSaveConfig_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSaveConfig.Click
        ' The server save comes first and its result only decides the info box; the local file is
        ' written either way.
        Try
            ' Update config dari UI
            UpdateConfigFromUI()

            ' Simpan ke server terlebih dahulu
            Dim serverSaveSuccess As Boolean = SaveParametersToServer()

            ' Kemudian simpan ke file local
            SaveConfigToFile()

            If serverSaveSuccess Then
                MessageBox.Show("Konfigurasi berhasil disimpan !", "Info", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

            ' Update UI dengan nilai yang sudah disimpan
            UpdateUIFromConfig()
        Catch ex As Exception
            MessageBox.Show($"Error saving config: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            LogMessage($"Error in btnSaveConfig: {ex.Message}")
        End Try
    End Sub

    ' Update UI from loaded config
    Private Sub UpdateUIFromConfig()
        Try
            LogMessage($"Loading config from file: {parameters.Count} parameters")

            ' Debug: Print all parameters
            For Each kvp In parameters
                LogMessage($"Config: {kvp.Key} = {kvp.Value}")
            Next

            ' Set COM Port
            If parameters.ContainsKey("com_port") Then
                Dim savedPort As String = parameters("com_port")

                ' Auto mode - select from available ports
                If portMode = "auto" Then
                    ' Refresh ports first to get current available ports
                    RefreshPorts()

                    ' Set selected port from config if available
                    If cmbPort.Items.Contains(savedPort) Then
                        cmbPort.SelectedItem = savedPort
                        LogMessage($"COM Port set to: {savedPort}")
                    Else
                        ' If saved port not available, select first available
                        If cmbPort.Items.Count > 0 Then
                            cmbPort.SelectedIndex = 0
                            ' The replacement port is kept in memory only and reaches the file on
                            ' the next save.
                            parameters("com_port") = cmbPort.SelectedItem.ToString()
                            LogMessage($"COM Port fallback to: {cmbPort.SelectedItem}")
                        End If
                    End If
                Else
                    ' Manual mode - set the text box
                    txtPort.Text = savedPort
                    LogMessage($"Manual COM Port set to: {savedPort}")
                End If
            End If

            ' Set Baud Rate
            SetComboBoxValueFromConfig(cmbBaudRate, "baud_rate")

            ' Set Parity
            SetComboBoxValueFromConfig(cmbParity, "parity")

            ' Set Stop Bits
            SetComboBoxValueFromConfig(cmbStopBits, "stop_bits")

            ' Set Data Bits (Byte Size)
            SetComboBoxValueFromConfig(cmbByteSize, "data_bits")

            ' Set Brand
            SetComboBoxValueFromConfig(cmbBrand, "device_brand")

            ' Set Data Format
            SetComboBoxValueFromConfig(cmbFormat, "data_format")

            ' Set API URL
            If parameters.ContainsKey("api_url") Then
                apiBaseUrl = parameters("api_url")
                LogMessage($"API URL set to: {apiBaseUrl}")
            End If

            ' Set User ID dan Device ID dari module
            LogMessage($"User ID from module: {UserModule.UserID}")
            LogMessage($"Device ID from module: {UserModule.DeviceID}")
            ' Logs only whether a token is present, not its value.
            LogMessage($"API Token from module: {If(Not String.IsNullOrEmpty(UserModule.APIToken), "Yes", "No")}")

        Catch ex As Exception
            LogMessage($"Error update UI from config: {ex.Message}")
        End Try
    End Sub

    ' Helper method to set combo box value from config
    Private Sub SetComboBoxValueFromConfig(ByVal cmb As ComboBox, ByVal key As String)
        If parameters.ContainsKey(key) Then
            Dim value As String = parameters(key)

            ' Check if value exists in combo box items
            If Not cmb.Items.Contains(value) Then
                ' Add value if not exists (for safety)
                cmb.Items.Add(value)
                ' Unknown saved values are added as items so they stay selectable and are written
                ' back unchanged.
                LogMessage($"Added '{value}' to {key} combo box")
            End If

            ' Set selected item
            cmb.SelectedItem = value
            LogMessage($"{key} set to: {value}")
        Else
            ' Set default value if not in config
            Dim defaultValue As String = GetDefaultValue(key)
            If Not cmb.Items.Contains(defaultValue) Then
                cmb.Items.Add(defaultValue)
            End If
            cmb.SelectedItem = defaultValue
            ' Stored so the next save writes the default too.
            parameters(key) = defaultValue
            LogMessage($"{key} set to default: {defaultValue}")
        End If
    End Sub

    ' Get default value for a key
    Private Function GetDefaultValue(key As String) As String
        Select Case key
            Case "baud_rate" : Return "9600"
            Case "parity" : Return "None"
            Case "stop_bits" : Return "1"
            Case "data_bits" : Return "8"
            Case "device_brand" : Return "Generic"
            Case "data_format" : Return "Auto-Detect"
            ' com_port and api_url have no default here; this helper is not called for them.
            Case Else : Return ""
        End Select
    End Function

    ' Update config from UI controls
    Private Sub UpdateConfigFromUI()
        Try
            ' Throws when a combo has no selection, for example no ports in auto mode; the Catch
            ' logs it, keys before the failing line are already updated, and the rest keep their
            ' old values.
            parameters("com_port") = If(portMode = "auto", cmbPort.SelectedItem.ToString(), txtPort.Text)
            parameters("baud_rate") = cmbBaudRate.SelectedItem.ToString()
            parameters("parity") = cmbParity.SelectedItem.ToString()
            parameters("stop_bits") = cmbStopBits.SelectedItem.ToString()
            parameters("data_bits") = cmbByteSize.SelectedItem.ToString()
            parameters("device_brand") = cmbBrand.SelectedItem.ToString()
            parameters("data_format") = cmbFormat.SelectedItem.ToString()
            ' api_url has no control in the UI and is carried over from the loaded config.
            parameters("api_url") = apiBaseUrl

            LogMessage("Config updated from UI")
        Catch ex As Exception
            LogMessage($"Error updating config from UI: {ex.Message}")
        End Try
    End Sub

    ' Save parameters to server
    Private Function SaveParametersToServer() As Boolean
        Try
            ' Update config from UI first
            UpdateConfigFromUI()

            Using client As New WebClient()
                client.Headers(HttpRequestHeader.ContentType) = "application/json"

                ' Prepare data for API
                Dim paramList As New List(Of Object)
                For Each param In parameters
                    ' Every entry carries encrypted = 1; values are sent as held in parameters,
                    ' not passed through SimpleEncrypt.
                    paramList.Add(New With {
                    .name = param.Key,
                    .value = param.Value,
                    .encrypted = 1
                })
                Next

                Dim payload = New With {
                .device_id = UserModule.DeviceID,
                .api_token = UserModule.APIToken,
                .user_id = UserModule.UserID,
                .parameters = paramList
            }

                Dim jsonData As String = JsonConvert.SerializeObject(payload)
                ' apiBaseUrl must end with "/" because endpoint names are appended directly.
                Dim response As String = client.UploadString(apiBaseUrl & "save_params.php", "POST", jsonData)
                Dim result As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response)

                ' Only a "status" of exactly "success" counts; a reply that is not JSON throws and
                ' is treated as failure.
                If result.ContainsKey("status") AndAlso result("status") = "success" Then
                    LogMessage("Parameters saved to server successfully")
                    Return True
                Else
                    LogMessage("Save parameters to server failed: " & response)
                End If
            End Using
        Catch ex As Exception
            LogMessage("Error save parameters to server: " & ex.Message)
        End Try
        Return False
    End Function

    ' Initialize patterns dictionary
    Private Sub InitializePatterns()
        ' Generic (no filter) pattern
        patterns.Add("Generic", New List(Of Tuple(Of String, String)) From {
        Tuple.Create("[-+]?(?:\d*\.\d+|\d+)", "Floating point number"),
        Tuple.Create("[-+]?\d+", "Integer number"),
        Tuple.Create(".+", "Any text")
    })

        ' Brand A - example with specific pattern
        patterns.Add("Brand A", New List(Of Tuple(Of String, String)) From {
        Tuple.Create("W:\s*([-+]?\d*\.\d+|\d+)", "Weight value"),
        Tuple.Create("(\d+)\s*g", "Grams value"),
        Tuple.Create("([-+]?\d*\.\d+|\d+)\s*kg", "Kilograms value")
    })

        ' Brand B - another pattern example
        patterns.Add("Brand B", New List(Of Tuple(Of String, String)) From {
        Tuple.Create("\{.*\}", "JSON data"),
        Tuple.Create("<\s*(\d*\.\d+|\d+)\s*>", "Value in brackets"),
        Tuple.Create(".+", "Any text")
    })

        ' Brand C - yet another pattern example
        patterns.Add("Brand C", New List(Of Tuple(Of String, String)) From {
        Tuple.Create("\$(\d*\.\d+|\d+);", "Value with dollar sign"),
        Tuple.Create("#\s*(\d*\.\d+|\d+)\s*#", "Value between hashes"),
        Tuple.Create(".+", "Any text")
    })

        ' Custom pattern (user can add their own)
        patterns.Add("Custom", New List(Of Tuple(Of String, String)))
    End Sub

    ' Setup UI controls
    Private Sub SetupUI()
        Try
            ' Populate combos if designer didn't set them
            If cmbBaudRate.Items.Count = 0 Then
                cmbBaudRate.Items.AddRange(New Object() {"300", "600", "1200", "2400", "4800", "9600", "19200", "38400", "57600", "115200"})
            End If

            If cmbParity.Items.Count = 0 Then
                cmbParity.Items.AddRange(New Object() {"None", "Even", "Odd", "Mark", "Space"})
            End If

            If cmbStopBits.Items.Count = 0 Then
                cmbStopBits.Items.AddRange(New Object() {"1", "1.5", "2"})
            End If

            If cmbByteSize.Items.Count = 0 Then
                cmbByteSize.Items.AddRange(New Object() {"5", "6", "7", "8"})
            End If

            If cmbBrand.Items.Count = 0 Then
                cmbBrand.Items.AddRange(New Object() {"Generic", "Eropa", "Asia", "Cina", "Custom"})
            End If

            If cmbFormat.Items.Count = 0 Then
                cmbFormat.Items.AddRange(New Object() {"Auto-Detect", "Numeric", "JSON", "CSV", "Custom"})
            End If

            ' Setup radio buttons
            AddHandler radAuto.CheckedChanged, AddressOf TogglePortMode
            AddHandler radManual.CheckedChanged, AddressOf TogglePortMode

            ' Add format change handler for custom pattern
            AddHandler cmbFormat.SelectedIndexChanged, AddressOf FormatChanged

            ' Attach button event handlers
            AddHandler btnConnect.Click, AddressOf ToggleConnection
            AddHandler btnRefresh.Click, AddressOf RefreshPorts
            AddHandler btnClear.Click, AddressOf ClearLog

            ' Set default selection
            radAuto.Checked = True
            ' Called directly because setting Checked raises no event when radAuto is already
            ' checked.
            TogglePortMode(Nothing, Nothing)
        Catch ex As Exception
            LogMessage($"Error in SetupUI: {ex.Message}")
        End Try
    End Sub

    ' Add save config functionality
    Private Sub SaveConfig(sender As Object, e As EventArgs)
        UpdateConfigFromUI()
        SaveConfigToFile()
        ' As in btnSaveConfig_Click, the box tells of a save that the server took
        If SaveParametersToServer() Then
            MessageBox.Show("Konfigurasi berhasil disimpan!", "Info", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ' Toggle between auto and manual port mode
    Private Sub TogglePortMode(sender As Object, e As EventArgs)
        ' portMode decides whether Connect and UpdateConfigFromUI read cmbPort or txtPort.
        If radAuto.Checked Then
            cmbPort.Visible = True
            txtPort.Visible = False
            portMode = "auto"
            ' Refresh ports to show available ports
            RefreshPorts()
        Else
            cmbPort.Visible = False
            txtPort.Visible = True
            portMode = "manual"
        End If
    End Sub

    Private Sub FormatChanged(sender As Object, e As EventArgs)
        ' If custom format selected, show pattern configuration dialog
        If cmbFormat.SelectedItem.ToString() = "Custom" Then
            ' Also runs when config loading selects "Custom", because setting SelectedItem raises
            ' SelectedIndexChanged; a saved Custom format opens this dialog during startup.
            ShowCustomPatternDialog()
        End If
    End Sub

    ' Show custom pattern configuration dialog
    Private Sub ShowCustomPatternDialog()
        ' Create a form to edit custom patterns
        Dim frm As New Form()
        frm.Text = "Custom Pattern Settings"
        frm.Size = New Size(500, 400)
        frm.StartPosition = FormStartPosition.CenterParent
        frm.FormBorderStyle = FormBorderStyle.FixedDialog
        frm.MaximizeBox = False
        frm.MinimizeBox = False

        ' Add label
        Dim lbl As New Label()
        lbl.Text = "Enter custom regex patterns:"
        lbl.Location = New Point(10, 10)
        lbl.AutoSize = True
        frm.Controls.Add(lbl)

        ' Add textbox for patterns
        Dim txt As New TextBox()
        txt.Multiline = True
        txt.ScrollBars = ScrollBars.Vertical
        txt.Location = New Point(10, 40)
        txt.Size = New Size(460, 280)
        frm.Controls.Add(txt)

        ' Add existing patterns if any
        If patterns.ContainsKey("Custom") AndAlso patterns("Custom").Count > 0 Then
            Dim sb As New StringBuilder()
            For Each pattern In patterns("Custom")
                sb.AppendLine($"{pattern.Item1}|{pattern.Item2}")
            Next
            txt.Text = sb.ToString()
        End If

        ' Add save button
        Dim btnSave As New Button()
        btnSave.Text = "Save"
        btnSave.Location = New Point(380, 330)
        btnSave.DialogResult = DialogResult.OK
        frm.Controls.Add(btnSave)

        ' Add cancel button
        Dim btnCancel As New Button()
        btnCancel.Text = "Cancel"
        btnCancel.Location = New Point(290, 330)
        btnCancel.DialogResult = DialogResult.Cancel
        frm.Controls.Add(btnCancel)

        ' Show dialog and handle result
        If frm.ShowDialog() = DialogResult.OK Then
            ' Parse patterns from textbox
            Dim newPatterns As New List(Of Tuple(Of String, String))
            ' Environment.NewLine is converted to its first character here, so lines split on CR
            ' only and every line after the first keeps a leading LF; the Trim on each part
            ' removes it.
            Dim lines() As String = txt.Text.Split(Environment.NewLine)

            For Each line In lines
                If line.Contains("|") Then
                    ' A regex that itself contains "|" is cut at its first "|": the line
                    ' "\d+|\d*\.\d+|Weight" gives the pattern "\d+" and the description
                    ' "\d*\.\d+", and the rest is dropped.
                    Dim parts() As String = line.Split("|")
                    If parts.Length >= 2 Then
                        newPatterns.Add(Tuple.Create(parts(0).Trim(), parts(1).Trim()))
                    End If
                End If
            Next

            ' Save patterns
            patterns("Custom") = newPatterns
        End If
        frm.Dispose()
    End Sub

    ' Refresh COM ports (button handler)
    Private Sub RefreshPorts(sender As Object, e As EventArgs)
        RefreshPorts()
    End Sub

    Private Sub RefreshPorts()
        ' Only populate COM list if we're in auto mode
        If portMode = "auto" Then
            ' The list is rebuilt only in auto mode, so text typed in txtPort is never touched
            ' here.
            cmbPort.Items.Clear()

            ' Get available ports
            Dim availablePorts() As String = SerialPort.GetPortNames()
            For Each port In availablePorts
                cmbPort.Items.Add(port)
            Next

            ' Select the port from config if available
            If parameters.ContainsKey("com_port") Then
                Dim savedPort As String = parameters("com_port")
                If cmbPort.Items.Contains(savedPort) Then
                    cmbPort.SelectedItem = savedPort
                Else
                    If cmbPort.Items.Count > 0 Then
                        cmbPort.SelectedItem = cmbPort.Items(0)
                        ' A saved port that is no longer present is replaced in memory by the
                        ' first one found.
                        parameters("com_port") = cmbPort.Items(0).ToString()
                    End If
                End If
            Else
                If cmbPort.Items.Count > 0 Then
                    cmbPort.SelectedItem = cmbPort.Items(0)
                End If
            End If

            ' If no ports found, show status
            If cmbPort.Items.Count = 0 Then
                UpdateStatus("0")
            End If
        End If
    End Sub

    ' Connect or disconnect based on current state
    Private Sub ToggleConnection(sender As Object, e As EventArgs)
        ' Disable button to prevent double clicks
        btnConnect.Enabled = False

        ' The button stays disabled until EnableButton runs at the end of Connect or Disconnect;
        ' every return path there calls it.
        If running Then
            ' Disconnect in background thread to keep UI responsive
            Dim t As New Thread(AddressOf Disconnect)
            t.IsBackground = True
            t.Start()
        Else
            ' Connect in background thread to keep UI responsive
            Dim t As New Thread(AddressOf Connect)
            t.IsBackground = True
            t.Start()
        End If
    End Sub

    ' Connect to selected serial port
    Private Sub Connect()
        ' Connect and Disconnect run on worker threads; the lock keeps them from overlapping, and
        ' the running check under it stops a second open.
        SyncLock lockObj
            If running Then
                UpdateStatus("Error: Sudah terhubung")
                EnableButton()
                Return
            End If

            Try
                ' Get connection parameters based on port mode, read on the UI thread that owns the
                ' controls
                selectedPort = Me.Invoke(Function() If(portMode = "auto",
                                 cmbPort.SelectedItem.ToString(),
                                 txtPort.Text))

                If String.IsNullOrEmpty(selectedPort) Then
                    UpdateStatus("Error: Belum memilih")
                    EnableButton()
                    Return
                End If

                Me.Invoke(Sub()
                              baudRate = cmbBaudRate.SelectedItem.ToString()
                              parityName = cmbParity.SelectedItem.ToString()
                              stopBitsName = cmbStopBits.SelectedItem.ToString()
                              byteSize = cmbByteSize.SelectedItem.ToString()
                              deviceBrand = cmbBrand.SelectedItem.ToString()
                              dataFormat = cmbFormat.SelectedItem.ToString()
                          End Sub)

                ' Configure port
                comPort.PortName = selectedPort
                ' Non-numeric baud or data bits text throws here and is reported by the Catch
                ' below as a connection error; the port is not opened.
                comPort.BaudRate = Integer.Parse(baudRate)
                comPort.Parity = GetParity(parityName)
                comPort.StopBits = GetStopBits(stopBitsName)
                comPort.DataBits = Integer.Parse(byteSize)
                comPort.ReadTimeout = 1000
                comPort.WriteTimeout = 1000

                ' Open port
                comPort.Open()

                ' Start reading thread
                running = True
                readThread = New Thread(AddressOf ReadSerial)
                readThread.IsBackground = True
                readThread.Start()

                UpdateStatus("Connected")
                LogMessage($"Connected to {selectedPort} at {baudRate} baud")

                ' Disable parameter input after successful connection
                LockFormControls(True)
            Catch ex As Exception
                UpdateStatus($"Error: {ex.Message}")
                LogMessage($"Connection error: {ex.Message}")
                running = False
            End Try

            ' Runs after both success and failure so the button comes back with text matching
            ' running.
            EnableButton()
        End SyncLock
    End Sub

    ' Disconnect from serial port
    Private Sub Disconnect()
        SyncLock lockObj
            ' Cleared before the port closes so the reader loop stops at its next check instead of
            ' reporting the closed port as an error.
            running = False

            ' Close connection if open
            If comPort.IsOpen Then
                Try
                    comPort.Close()
                    LogMessage("Disconnected from serial port")
                Catch ex As Exception
                    UpdateStatus($"Error closing port: {ex.Message}")
                    LogMessage($"Error closing port: {ex.Message}")
                End Try
            End If

            ' Wait for read thread to exit
            If readThread IsNot Nothing AndAlso readThread.IsAlive Then
                ' The reader may be blocked in Invoke waiting for the UI thread that is running
                ' this method, so the wait is bounded at 500 ms. When the reader itself calls
                ' Disconnect, the join is on its own thread and lasts the full timeout.
                readThread.Join(500)
            End If

            UpdateStatus("Disconnected")
            ' The display goes back to "0"; it is no reading, so it neither enters the average nor
            ' is posted.
            Me.Invoke(Sub() lblData.Text = "0")

            ' Re-enable parameter input after disconnection
            LockFormControls(False)

            EnableButton()
        End SyncLock
    End Sub

    ' Lock/unlock form controls during connection
    Private Sub LockFormControls(lock As Boolean)
        ' Called from the Connect and Disconnect worker threads
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Of Boolean)(AddressOf LockFormControls), lock)
            Return
        End If
        Dim isEnabled As Boolean = Not lock
        cmbPort.Enabled = isEnabled
        cmbBaudRate.Enabled = isEnabled
        cmbParity.Enabled = isEnabled
        cmbStopBits.Enabled = isEnabled
        cmbByteSize.Enabled = isEnabled
        cmbBrand.Enabled = isEnabled
        cmbFormat.Enabled = isEnabled
        btnRefresh.Enabled = isEnabled
        txtPort.Enabled = isEnabled
        radAuto.Enabled = isEnabled
        radManual.Enabled = isEnabled

        ' Toggle save config button
        btnSaveConfig.Enabled = isEnabled
    End Sub

    Private Sub EnableButton()
        If Me.InvokeRequired Then
            Me.Invoke(New MethodInvoker(AddressOf EnableButton))
        Else
            btnConnect.Enabled = True
            btnConnect.Text = If(running, "Disconnect", "Connect")
        End If
    End Sub

    ' Read data from serial port
    Private Sub ReadSerial()
        ' This local shadows the field of the same name; frames are built here only.
        Dim dataBuffer As New StringBuilder()

        While running
            Try
                If comPort.IsOpen AndAlso comPort.BytesToRead > 0 Then
                    ' Read available bytes and convert to string
                    While comPort.BytesToRead > 0
                        Dim b As Integer = comPort.ReadByte()

                        ' Try to convert to character
                        Try
                            ' Each byte becomes the character with the same code (0 to 255); no
                            ' text decoding is applied.
                            Dim c As Char = Convert.ToChar(b)
                            ' A frame ends at LF, CR, ";" or once the buffer passes 1024
                            ' characters. The terminator stays in the frame and only whitespace is
                            ' trimmed, so ";" is still in the text given to ParseData. A CR LF
                            ' pair leaves an empty second frame, which the length check skips.
                            dataBuffer.Append(c)

                            ' Check for end of message markers
                            If c = vbLf OrElse c = vbCr OrElse c = ";"c OrElse dataBuffer.Length > 1024 Then
                                ' Process complete message
                                If dataBuffer.ToString().Trim().Length > 0 Then
                                    ' Parse data based on format
                                    Dim parsedData As String = ParseData(dataBuffer.ToString().Trim())

                                    ' Update UI
                                    UpdateData(parsedData)
                                End If

                                ' Clear buffer
                                dataBuffer.Clear()
                            End If
                        Catch
                            ' Binary data, handle accordingly
                            Dim hexValue As String = b.ToString("X2")
                            LogMessage($"Binary data: {hexValue}")

                            ' Clear buffer
                            dataBuffer.Clear()
                        End Try
                    End While
                End If

                ' Small delay to prevent CPU overuse
                Thread.Sleep(10)
            Catch ex As Exception
                LogMessage($"Error: {ex.Message}")
                UpdateStatus($"Error: {ex.Message}")
                ' One read error ends the session: the port is closed and the loop returns.
                Disconnect()
                Return
            End Try
        End While
    End Sub

    ' Parse data according to selected format
    Private Function ParseData(data As String) As String
        LogMessage($"Raw data: {data}")

        ' Parse according to format
        Select Case dataFormat
            ' The numeric step matches any digit, so the brand patterns are reached only for
            ' non-JSON text with no digits. "W: 12.5" returns "12.5" from the numeric step, not
            ' from a pattern.
            Case "Auto-Detect"
                ' Try different parsing methods
                Dim result As String

                ' Try to parse as JSON
                result = TryJsonParse(data)
                If result IsNot Nothing Then Return result

                ' Try to parse as numeric
                result = TryNumericParse(data)
                If result IsNot Nothing Then Return result

                ' Try pattern-based parsing
                result = TryPatternParse(data, deviceBrand)
                If result IsNot Nothing Then Return result

                ' Return as is
                Return data

            ' Parsed JSON is shown as text only; it is never averaged or posted.
            Case "JSON"
                ' Parse as JSON
                Return If(TryJsonParse(data), data)

            Case "Numeric"
                ' Extract numeric part
                Return If(TryNumericParse(data), data)

            ' The joined result is not a number, so UpdateData shows it as text and never averages
            ' or posts it: "1,2" shows "1 | 2".
            Case "CSV"
                ' Parse CSV format
                Return If(TryCsvParse(data), data)

            ' The brand is the key into patterns, which holds Generic, Brand A, Brand B, Brand C
            ' and Custom; any other brand finds no list and the raw text is returned.
            Case "Custom"
                ' Use pattern-based parsing
                Return If(TryPatternParse(data, deviceBrand), data)

            Case Else
                Return data
        End Select
    End Function

    ' Try to parse as JSON
    Private Function TryJsonParse(data As String) As String
        ' Only text wrapped in braces or brackets is parsed; the result is the same JSON
        ' re-serialised without whitespace.
        Try
            ' Check if it looks like JSON
            If (data.StartsWith("{") AndAlso data.EndsWith("}")) OrElse
                   (data.StartsWith("[") AndAlso data.EndsWith("]")) Then

                ' Parse JSON
                Dim obj As Object = JsonConvert.DeserializeObject(data)

                ' Format the output
                Return JsonConvert.SerializeObject(obj)
            End If
        Catch
            ' Failed to parse as JSON
        End Try

        Return Nothing
    End Function

    ' Try to parse as numeric data (removing leading zeros)
    Private Function TryNumericParse(data As String) As String
        ' Find numeric pattern
        Dim m As MatchCollection = Regex.Matches(data, "[-+]?(?:\d*\.\d+|\d+)")
        ' Both branches take a sign, so "-1.5" gives "-1.5" and "-12" gives "-12". Only the first
        ' number counts: "ST,GS,+001250 kg" gives "+001250", which becomes "1250".
        If m.Count > 0 Then
            ' Process numeric strings to remove leading zeros
            Dim value As String = m(0).Value
            Return RemoveLeadingZeros(value)
        End If

        Return Nothing
    End Function

    ' Try to parse as CSV
    Private Function TryCsvParse(data As String) As String
        If data.Contains(",") Then
            ' Split and format
            Dim parts() As String = data.Split(","c)
            If parts.Length > 1 Then
                Return String.Join(" | ", parts)
            End If
        End If

        Return Nothing
    End Function

    ' Try to parse using brand-specific patterns
    Private Function TryPatternParse(data As String, brand As String) As String
        If patterns.ContainsKey(brand) Then
            For Each pattern In patterns(brand)
                Try
                    ' Patterns are tried in list order and the first match wins; a pattern that
                    ' fails to compile is logged and the next one is tried.
                    Dim m As Match = Regex.Match(data, pattern.Item1)
                    If m.Success Then
                        LogMessage($"Matched pattern: {pattern.Item2}")

                        ' If we have a capture group, use it
                        If m.Groups.Count > 1 Then
                            ' The first group is returned even when it took no part in the match,
                            ' which gives an empty string.
                            Return m.Groups(1).Value
                        Else
                            ' Otherwise use the whole match
                            Return m.Value
                        End If
                    End If
                Catch
                    ' Invalid pattern, skip
                    LogMessage($"Invalid regex pattern: {pattern.Item1}")
                End Try
            Next
        End If

        Return Nothing
    End Function

    ' Remove leading zeros from numeric string
    Private Function RemoveLeadingZeros(data As String) As String
        ' Check if it's an integer with leading zeros
        If Regex.IsMatch(data, "^[-+]?0+\d+$") Then
            ' Extract sign
            Dim isNegative As Boolean = data.StartsWith("-")

            ' Remove sign temporarily
            Dim numPart As String = If(isNegative OrElse data.StartsWith("+"), data.Substring(1), data)

            ' Remove leading zeros
            Dim result As String = numPart.TrimStart("0"c)

            ' If all zeros
            If String.IsNullOrEmpty(result) Then
                ' "000" becomes "0", "-007" becomes "-7" and "-00" becomes "0". Decimals such as
                ' "0012.40" are not matched above and come back unchanged.
                result = "0"
            End If

            ' Add sign back if negative
            Return If(isNegative AndAlso result <> "0", "-" & result, result)
        End If

        Return data
    End Function

    ' Update displayed data
    Private Sub UpdateData(data As String)
        If Me.InvokeRequired Then
            ' Invoke is synchronous, so the reader thread waits until the label update finishes; the
            ' server post runs on its own.
            Me.Invoke(New Action(Of String)(AddressOf UpdateData), data)
        Else
            ' FILTER: Average last 3 readings
            Dim detectedValue As Decimal
            ' The indicator writes a dot for decimals, whatever the system culture.
            If Decimal.TryParse(data, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, detectedValue) Then
                ' Add to buffer
                weightBuffer.Enqueue(detectedValue)

                ' Keep only last BUFFER_SIZE readings
                If weightBuffer.Count > BUFFER_SIZE Then
                    weightBuffer.Dequeue()
                End If

                ' Calculate average
                Dim avgValue As Decimal = weightBuffer.Average()
                ' Average of up to three readings, shown as a whole number: 10, 11 and 11 average
                ' 10.67 and show "11". Right after connecting the queue holds fewer values, so the
                ' first reading is shown on its own.
                Dim filteredData As String = avgValue.ToString("F0") ' F0 = bulat, tanpa desimal

                ' Update UI
                lblData.Text = filteredData

                ' Send to server if changed
                If filteredData <> lastSentWeight Then
                    ' Posted off the UI thread, in reading order, so a slow server holds neither the
                    ' window nor the reader.
                    sendTask = sendTask.ContinueWith(Sub(t) SendWeightToServer(filteredData), TaskScheduler.Default)
                    ' Recorded even when the post fails, because SendWeightToServer only logs
                    ' errors; the same weight is not posted again until the value changes.
                    lastSentWeight = filteredData
                End If
            Else
                ' Non-numeric data, display as-is
                lblData.Text = data
            End If
        End If
    End Sub

    ' Send weight to SaaS server
    Private Sub SendWeightToServer(weight As String)
        Try
            Using client As New WebClient()
                client.Headers(HttpRequestHeader.ContentType) = "application/json"

                ' Get device ID, user ID and API token from UserModule
                Dim deviceId As String = UserModule.DeviceID
                Dim userId As String = UserModule.UserID
                Dim apiToken As String = UserModule.APIToken

                ' Jika DeviceID atau UserID kosong, gunakan default
                If String.IsNullOrEmpty(deviceId) Then
                    ' Weights are still posted when IDs are missing, under these placeholder
                    ' values.
                    deviceId = "unknown_device"
                    LogMessage("Device ID not found, using default")
                End If

                If String.IsNullOrEmpty(userId) Then
                    userId = "unknown_user"
                    LogMessage("User ID not found, using default")
                End If

                ' Prepare JSON data
                Dim data = New With {
                .device_id = deviceId,
                .user_id = userId,
                .weight_value = weight,
                .unit = "kg",
                .device_time = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
            }

                ' Send to server
                Dim jsonData As String = JsonConvert.SerializeObject(data)
                Dim apiUrl As String = $"{apiBaseUrl}save_weight.php"

                ' Tambahkan Authorization header
                client.Headers.Add("Authorization", "Bearer " & apiToken)

                Dim response As String = client.UploadString(apiUrl, "POST", jsonData)

                ' Process response
                Dim result As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response)

                ' success must convert to Boolean; a value CBool cannot convert throws and is
                ' logged as a send error.
                If result.ContainsKey("success") AndAlso CBool(result("success")) = True Then
                    LogMessage($"Weight sent successfully: {weight}")
                Else
                    LogMessage($"Server error: {If(result.ContainsKey("message"), result("message"), "Unknown error")}")
                End If
            End Using
        Catch ex As Exception
            LogMessage($"Error sending weight to server: {ex.Message}")
        End Try
    End Sub

    ' Update status label
    Private Sub UpdateStatus(status As String)
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Of String)(AddressOf UpdateStatus), status)
        Else
            lblStatus.Text = status
        End If
    End Sub

    ' Log message to log textbox
    Private Sub LogMessage(message As String)
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Of String)(AddressOf LogMessage), message)
        Else
            Dim timeStr As String = DateTime.Now.ToString("HH:mm:ss")
            txtLog.AppendText($"[{timeStr}] {message}{Environment.NewLine}")
            txtLog.ScrollToCaret()
        End If
    End Sub

    ' Clear log
    Private Sub ClearLog(sender As Object, e As EventArgs)
        txtLog.Clear()
    End Sub

    ' Get parity enum from string
    Private Function GetParity(parityStr As String) As Parity
        Select Case parityStr
            Case "None" : Return Parity.None
            Case "Even" : Return Parity.Even
            Case "Odd" : Return Parity.Odd
            Case "Mark" : Return Parity.Mark
            Case "Space" : Return Parity.Space
            ' Unrecognised parity text gives no parity, so an odd saved value does not block the
            ' connection.
            Case Else : Return Parity.None
        End Select
    End Function

    ' Get stop bits enum from string
    Private Function GetStopBits(stopBitsStr As String) As StopBits
        Select Case stopBitsStr
            Case "1" : Return StopBits.One
            Case "1.5" : Return StopBits.OnePointFive
            Case "2" : Return StopBits.Two
            ' Unrecognised text, including the "One" written by the default config, gives one stop
            ' bit.
            Case Else : Return StopBits.One
        End Select
    End Function

    ' Form Load event handler
    Private Sub frmNewTerminal_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Set form properties
        Me.FormBorderStyle = FormBorderStyle.FixedDialog

        ' Load credentials from module
        UserModule.LoadCredentials()

        ' Load config
        LoadOrCreateConfig()

        ' Refresh ports
        RefreshPorts()

        ' Update status dengan email user
        If Not String.IsNullOrEmpty(UserModule.Email) Then
            LabelStatus.Text = $"Logged in as: {UserModule.Email}"
        Else
            LabelStatus.Text = "Not logged in"
        End If

        ' Pesan log confirmation
        LogMessage("Aplikasi berhasil dimuat")
        LogMessage($"User: {UserModule.UserID}, Device: {UserModule.DeviceID}")
    End Sub

    ' Tampilkan isi file konfigurasi untuk debugging
    Private Sub DisplayConfigFileContent()
        Try
            If File.Exists(configFile) Then
                Dim content As String = File.ReadAllText(configFile)
                ' Shows the file as stored, still Base64-encoded.
                MessageBox.Show($"Isi file xload.xltc:{Environment.NewLine}{content}",
                           "Konfigurasi File", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            LogMessage($"Error membaca file config: {ex.Message}")
        End Try
    End Sub

    ' Get public IP address (simplified version)
    Private Function GetPublicIP() As String
        Try
            Using client As New WebClient()
                Return client.DownloadString("https://api.ipify.org")
            End Using
        Catch
            Return "0.0.0.0"
        End Try
    End Function

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Use the ExitApplication method for proper exit
        ExitApplication()
    End Sub

End Class
