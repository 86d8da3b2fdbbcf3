' Stand-in for the three web APIs the program talks to: the weighing API (save_params.php,
' save_weight.php), the registration API (check_email.php, register_user.php, a sign-in
' service) and the licence API (activate, validate, which always refuse). It listens on
' 127.0.0.1 only, prints each request, and answers from what it has received, kept in memory.
'   mono stubs/ApiStub/bin/Debug/net48/ApiStub.exe PORT
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Class ApiStub
    ''' <summary>Each save_params.php body kept, with its device_id and parameters.</summary>
    Public ReadOnly ParamPosts As New List(Of JObject)
    ''' <summary>Each weight reading kept, with the Authorization header it came with.</summary>
    Public ReadOnly Weights As New List(Of Tuple(Of String, JObject))
    ''' <summary>Registered users by email.</summary>
    Public ReadOnly Users As New Dictionary(Of String, JObject)
    Private ReadOnly listener As New HttpListener()

    Public Sub New(port As Integer)
        listener.Prefixes.Add($"http://127.0.0.1:{port}/")
    End Sub

    Public Shared Sub Main(args As String())
        Dim stub As New ApiStub(If(args.Length > 0, Integer.Parse(args(0)), 8080))
        stub.Start()
        Console.WriteLine("API stand-in on " & stub.listener.Prefixes.First())
        Thread.Sleep(Timeout.Infinite)
    End Sub

    Public Sub Start()
        listener.Start()
        Dim th As New Thread(AddressOf Serve) With {.IsBackground = True}
        th.Start()
    End Sub

    Private Sub Serve()
        While listener.IsListening
            Try
                Handle(listener.GetContext())
            Catch ex As Exception When Not listener.IsListening
            End Try
        End While
    End Sub

    Private Sub Handle(ctx As HttpListenerContext)
        Dim req = ctx.Request
        Dim body As String
        Using reader As New StreamReader(req.InputStream, Encoding.UTF8)
            body = reader.ReadToEnd()
        End Using
        Console.WriteLine($"{req.HttpMethod} {req.Url.PathAndQuery} {body}")
        Dim status = 200
        Dim answer As Object
        Dim path = req.Url.AbsolutePath
        SyncLock Me
            If path.EndsWith("/save_params.php") Then
                answer = SaveParams(body)
            ElseIf path.EndsWith("/save_weight.php") Then
                answer = SaveWeight(req.Headers("Authorization"), body)
            ElseIf path.EndsWith("/check_email.php") Then
                answer = New With {.exists = Users.ContainsKey(If(req.QueryString("email"), "").ToLower())}
            ElseIf path.EndsWith("/register_user.php") Then
                answer = RegisterUser(body, status)
            ElseIf path.EndsWith("/activate") Then
                answer = New With {.success = "false", .message = "Activation refused"}
            ElseIf path.EndsWith("/validate") Then
                answer = New With {.valid = "false"}
            Else
                status = 404
                answer = New With {.message = "Not found"}
            End If
        End SyncLock
        Dim bytes = Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(answer))
        ctx.Response.StatusCode = status
        ctx.Response.ContentType = "application/json"
        ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
        ctx.Response.Close()
    End Sub

    Private Function Parse(body As String) As JObject
        Try
            Return TryCast(JToken.Parse(body), JObject)
        Catch
            Return Nothing
        End Try
    End Function

    Private Function SaveParams(body As String) As Object
        Dim data = Parse(body)
        If data Is Nothing OrElse TypeOf data("parameters") IsNot JArray Then
            Return New With {.status = "error", .message = "Invalid parameters"}
        End If
        ParamPosts.Add(data)
        Return New With {.status = "success"}
    End Function

    Private Function SaveWeight(authorization As String, body As String) As Object
        Dim data = Parse(body)
        If data Is Nothing OrElse data("weight_value") Is Nothing Then
            Return New With {.success = False, .message = "Invalid weight data"}
        End If
        Weights.Add(Tuple.Create(authorization, data))
        Return New With {.success = True, .message = $"Weight {data("weight_value")} {data("unit")} saved"}
    End Function

    Private Function RegisterUser(body As String, ByRef status As Integer) As Object
        Dim data = Parse(body)
        Dim email = If(data Is Nothing, "", CStr(data("email")))
        If String.IsNullOrEmpty(email) Then
            status = 400
            Return New With {.success = False, .message = "Invalid registration data"}
        End If
        If Users.ContainsKey(email.ToLower()) Then
            status = 409
            Return New With {.success = False, .message = "Email already registered"}
        End If
        Dim userId = (Users.Count + 1).ToString()
        Dim token = Guid.NewGuid().ToString("N")
        data("user_id") = userId
        data("api_token") = token
        Users(email.ToLower()) = data
        Return New With {.success = True, .message = "Registrasi berhasil", .user_id = userId, .api_token = token}
    End Function
End Class
