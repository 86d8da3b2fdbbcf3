Imports System.IO
Imports System.Management
Imports System.Security.Cryptography
Imports System.Text
Imports System.Net.Http
Imports Newtonsoft.Json

''' <summary>
''' Keeps the program's trial or full-licence state in an encrypted JSON file bound to a hash of the
''' current machine, and checks that state against a licence server. ReadTrialInfo loads TRIAL_FILE
''' and creates a fresh 30-day trial when the file is missing, unreadable or from another device.
''' SaveTrialInfo stamps the current hash, encrypts with it as key and raises TrialStatusChanged.
''' IsTrialExpired and GetRemainingDays derive status from that record, ActivateOnline switches it
''' to FULL, and ValidateLicense asks the server whether a FULL record still holds.
''' </summary>
Module modTrial

    ' Constants
    Public Const TRIAL_DAYS As Integer = 30
    ''' <summary>
    ''' The name is relative, so the file is resolved against the process's current directory rather
    ''' than the executable's folder.
    ''' </summary>
    Public Const TRIAL_FILE As String = "lib.xltc"
    ''' <summary>
    ''' The App.config setting is used when present, and the built-in address applies only when the
    ''' setting is absent.
    ''' </summary>
    Public ReadOnly API_BASE_URL As String = If(System.Configuration.ConfigurationManager.AppSettings("API_BASE_URL"), "https://api.yourlicense-server.com/v1")

    ' Events
    Public Event TrialStatusChanged As EventHandler

    ''' <summary>
    ''' Generate device hash based on system info
    ''' </summary>
    Public Function GenerateDeviceHash() As String
        ' Joins machine, user, OS and CPU-count values with BIOS and disk serials, with no
        ' separators, then hashes the result. A failed WMI query appends a marker instead of
        ' aborting, so the value stays stable on machines where that query always fails.
        Dim hash As New StringBuilder()

        Try
            ' Use machine name, user name, OS version
            hash.Append(Environment.MachineName)
            hash.Append(Environment.UserName)
            hash.Append(Environment.OSVersion.VersionString)
            hash.Append(Environment.ProcessorCount.ToString())

            ' More robust hardware serial numbers
            Try
                Dim searcher As New ManagementObjectSearcher("SELECT * FROM Win32_BIOS")
                For Each wmi As ManagementObject In searcher.Get()
                    If wmi("SerialNumber") IsNot Nothing Then
                        hash.Append(wmi("SerialNumber").ToString())
                    End If
                Next
            Catch ex As Exception
                hash.Append("BIOS_ERR")
            End Try

            Try
                Dim searcher2 As New ManagementObjectSearcher("SELECT * FROM Win32_DiskDrive")
                For Each wmi As ManagementObject In searcher2.Get()
                    If wmi("SerialNumber") IsNot Nothing Then
                        hash.Append(wmi("SerialNumber").ToString().Trim())
                    End If
                Next
            Catch ex As Exception
                hash.Append("HDD_ERR")
            End Try

            ' Hash the combined string
            Using sha As SHA256 = SHA256.Create()
                Dim hashBytes As Byte() = sha.ComputeHash(Encoding.UTF8.GetBytes(hash.ToString()))
                Return BitConverter.ToString(hashBytes).Replace("-", "").ToLower()
            End Using

        Catch ex As Exception
            ' This fallback differs on every call, so a record stamped with it never matches a
            ' later hash.
            Return "default_device_hash_" & Guid.NewGuid().ToString()
        End Try
    End Function

    Private Function EncryptData(data As String, key As String) As String
        Try
            ' Pads with spaces or truncates to 32 characters. The 64-character hex device hash
            ' keeps its first 32, which gives 32 UTF-8 bytes and so an AES-256 key.
            Dim keyBytes As Byte() = Encoding.UTF8.GetBytes(key.PadRight(32).Substring(0, 32))
            Dim dataBytes As Byte() = Encoding.UTF8.GetBytes(data)

            Using aesAlg As Aes = Aes.Create()
                aesAlg.Key = keyBytes
                aesAlg.Mode = CipherMode.CBC
                aesAlg.Padding = PaddingMode.PKCS7
                aesAlg.GenerateIV()

                Using encryptor As ICryptoTransform = aesAlg.CreateEncryptor()
                    Using ms As New MemoryStream()
                        ' Write IV first
                        ms.Write(aesAlg.IV, 0, aesAlg.IV.Length)

                        Using cs As New CryptoStream(ms, encryptor, CryptoStreamMode.Write)
                            cs.Write(dataBytes, 0, dataBytes.Length)
                            cs.FlushFinalBlock()
                        End Using

                        Return Convert.ToBase64String(ms.ToArray())
                    End Using
                End Using
            End Using

        Catch ex As Exception
            Return data ' Fallback - return unencrypted
        End Try
    End Function

    Private Function DecryptData(encryptedData As String, key As String) As String
        Try
            Dim keyBytes As Byte() = Encoding.UTF8.GetBytes(key.PadRight(32).Substring(0, 32))
            Dim cipherBytes As Byte() = Convert.FromBase64String(encryptedData)

            Using aesAlg As Aes = Aes.Create()
                aesAlg.Key = keyBytes
                aesAlg.Mode = CipherMode.CBC
                aesAlg.Padding = PaddingMode.PKCS7

                Using ms As New MemoryStream(cipherBytes)
                    ' Read IV first
                    Dim iv As Byte() = New Byte(15) {}
                    ms.Read(iv, 0, iv.Length)
                    aesAlg.IV = iv

                    Using decryptor As ICryptoTransform = aesAlg.CreateDecryptor()
                        Using cs As New CryptoStream(ms, decryptor, CryptoStreamMode.Read)
                            Using sr As New StreamReader(cs)
                                Return sr.ReadToEnd()
                            End Using
                        End Using
                    End Using
                End Using
            End Using

        Catch ex As Exception
            ' When decoding or decryption throws, the input comes back unchanged, so a file
            ' holding plain JSON still parses in ReadTrialInfo.
            Return encryptedData ' Fallback
        End Try
    End Function

    Public Function ReadTrialInfo() As TrialInfo
        Dim info As TrialInfo
        Dim deviceHash As String = GenerateDeviceHash()

        Try
            If File.Exists(TRIAL_FILE) Then
                Dim encrypted As String = File.ReadAllText(TRIAL_FILE)
                Dim decrypted As String = DecryptData(encrypted, deviceHash)

                ' Use Newtonsoft.Json for proper serialization
                info = JsonConvert.DeserializeObject(Of TrialInfo)(decrypted)

                ' Validate device hash
                If info.DeviceHash <> deviceHash Then
                    ' Throwing hands control to the Catch below, so a record from another machine,
                    ' including a FULL one, is replaced by a new trial.
                    Throw New Exception("Device changed, resetting to trial")
                End If
            Else
                ' First run - create new trial
                info.DeviceHash = deviceHash
                info.Mode = "TRIAL"
                info.CreatedAt = DateTime.Now
                info.ExpiryDate = DateTime.Now.AddDays(TRIAL_DAYS)
                info.PurchaseCode = ""
                info.CustomerName = ""
                info.CustomerEmail = ""

                ' SaveTrialInfo swallows write errors, so the caller still gets this record. If
                ' nothing was written, the next call starts another trial with a new expiry.
                SaveTrialInfo(info)
            End If

        Catch ex As Exception
            ' Corrupted file or device changed - reset to safe trial
            info.DeviceHash = deviceHash
            info.Mode = "TRIAL"
            info.CreatedAt = DateTime.Now
            info.ExpiryDate = DateTime.Now.AddDays(TRIAL_DAYS)
            info.PurchaseCode = ""
            info.CustomerName = ""
            info.CustomerEmail = ""

            ' Save the clean trial state
            SaveTrialInfo(info)
        End Try

        Return info
    End Function

    Public Sub SaveTrialInfo(trialInfo As TrialInfo)
        Try
            ' The encryption key is always the freshly computed hash, whatever the caller put in
            ' the field. The structure is passed as a copy, so the caller's value is unaffected.
            trialInfo.DeviceHash = GenerateDeviceHash()

            ' Use Newtonsoft.Json for proper serialization
            Dim json As String = JsonConvert.SerializeObject(trialInfo)
            Dim encrypted As String = EncryptData(json, trialInfo.DeviceHash)

            File.WriteAllText(TRIAL_FILE, encrypted)
            ' Raised only after a successful write, with no sender because a module has no
            ' instance.
            RaiseEvent TrialStatusChanged(Nothing, EventArgs.Empty)
        Catch ex As Exception
        End Try
    End Sub

    Public Function IsTrialExpired() As Boolean
        Dim info As TrialInfo = ReadTrialInfo()

        ' Device changed
        If info.DeviceHash <> GenerateDeviceHash() Then
            Return True ' treat as expired
        End If

        ' Only TRIAL records expire. A record created now, with TRIAL_DAYS at 30, counts as
        ' expired once the local clock passes creation plus 30 days.
        Return info.Mode = "TRIAL" AndAlso DateTime.Now > info.ExpiryDate
    End Function

    Public Function GetRemainingDays() As Integer
        Dim trial As TrialInfo = ReadTrialInfo()

        If trial.Mode = "FULL" Then
            Return 9999
        End If

        ' .Days truncates toward zero. Right after creation the span is just under 30 days and
        ' reports 29, and a past expiry gives a negative count, which is clamped to 0.
        Dim remaining As Integer = (trial.ExpiryDate - DateTime.Now).Days
        Return If(remaining < 0, 0, remaining)
    End Function

    Public Function CheckInternetConnection() As Boolean
        Try
            Using client As New HttpClient()
                client.Timeout = TimeSpan.FromSeconds(5)
                ' .Result blocks the calling thread for up to the 5-second timeout. A timeout, any
                ' other exception or a non-success status all give False.
                Dim response = client.GetAsync("https://www.google.com").Result
                Return response.IsSuccessStatusCode
            End Using
        Catch
            Return False
        End Try
    End Function

    Public Async Function ActivateOnline(name As String, email As String) As Task(Of Boolean)
        Try
            Dim info As TrialInfo = ReadTrialInfo()

            Using client As New HttpClient()
                client.Timeout = TimeSpan.FromSeconds(30)

                Dim activationData = New With {
                    .customer_name = name,
                    .customer_email = email,
                    .device_hash = info.DeviceHash,
                    .app_version = "1.0.0"
                }

                Dim content As New StringContent(JsonConvert.SerializeObject(activationData), Encoding.UTF8, "application/json")
                Dim response As HttpResponseMessage = Await client.PostAsync($"{API_BASE_URL}/activate", content)

                If response.IsSuccessStatusCode Then
                    Dim result As String = Await response.Content.ReadAsStringAsync()
                    Dim apiResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(result)

                    ' Activation needs a "success" entry with the text "true". A missing
                    ' "purchase_code" throws, which is caught and returns False without saving.
                    If apiResponse.ContainsKey("success") AndAlso apiResponse("success") = "true" Then
                        info.Mode = "FULL"
                        info.PurchaseCode = apiResponse("purchase_code")
                        info.CustomerName = name
                        info.CustomerEmail = email
                        ' The trial dates stay in the record, but IsTrialExpired and
                        ' GetRemainingDays no longer use them once Mode is FULL.
                        SaveTrialInfo(info)
                        Return True
                    End If
                End If
            End Using
        Catch ex As Exception
            ' Fall through to return False
        End Try

        Return False
    End Function

    Public Async Function ValidateLicense() As Task(Of Boolean)
        Try
            Dim info As TrialInfo = ReadTrialInfo()

            ' Only validate if we have full version
            If info.Mode <> "FULL" Then Return True

            Using client As New HttpClient()
                client.Timeout = TimeSpan.FromSeconds(10)

                Dim validateData = New With {
                    .purchase_code = info.PurchaseCode,
                    .device_hash = info.DeviceHash
                }

                Dim content As New StringContent(JsonConvert.SerializeObject(validateData), Encoding.UTF8, "application/json")
                Dim response As HttpResponseMessage = Await client.PostAsync($"{API_BASE_URL}/validate", content)

                If response.IsSuccessStatusCode Then
                    Dim result As String = Await response.Content.ReadAsStringAsync()
                    Dim apiResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(result)

                    ' A non-success status falls through to False below, while an exception such
                    ' as a timeout or a malformed body returns True.
                    Return apiResponse.ContainsKey("valid") AndAlso apiResponse("valid") = "true"
                End If
            End Using
        Catch ex As Exception
            ' Network error - allow offline use
            Return True
        End Try

        Return False
    End Function

    ''' <summary>
    ''' A value type, so assignments and arguments copy it. Newtonsoft.Json serializes its public
    ''' fields by name.
    ''' </summary>
    Public Structure TrialInfo
        Public DeviceHash As String
        Public Mode As String
        Public CreatedAt As DateTime
        Public ExpiryDate As DateTime
        Public PurchaseCode As String
        Public CustomerName As String
        Public CustomerEmail As String
    End Structure

End Module
