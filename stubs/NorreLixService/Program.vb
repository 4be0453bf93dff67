' Stand-in for the cloud service at NorreLix_Url (the portal's GalriDexService.svc and its files),
' which cannot be had here. It answers the four SOAP 1.1 operations of Service/IClientService.vb
' from the users and apps files under data/, and serves the other files of data/ by GET.
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports System.Web.Script.Serialization
Imports System.Xml
Imports System.Xml.Linq
Imports GalriDex.Core

Public Class StubUser
    Public Property UserID As String
    Public Property UserCode As String
    Public Property Password As String
    Public Property UserName As String
    Public Property photo As String
    Public Property Tenants As List(Of TenantInfo)
End Class

Module Program
    Private ReadOnly soap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
    Private ReadOnly tempuri As XNamespace = "http://tempuri.org/"
    Private ReadOnly dataPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data")
    Private ReadOnly json As New JavaScriptSerializer

    Sub Main(args As String())
        Dim prefix As String = If(args.Length > 0, args(0), "http://localhost:8733/")
        Dim listener As New HttpListener
        listener.Prefixes.Add(prefix)
        listener.Start()
        Console.WriteLine("listening on " & prefix)
        While True
            Dim context As HttpListenerContext = listener.GetContext()
            Try
                If context.Request.HttpMethod = "POST" AndAlso context.Request.Url.AbsolutePath.EndsWith("/Service/GalriDexService.svc") Then
                    Answer(context)
                Else
                    SendFile(context)
                End If
            Catch ex As Exception
                Console.WriteLine("error " & ex.Message)
                context.Response.StatusCode = 500
            End Try
            context.Response.Close()
        End While
    End Sub

    Private Sub SendFile(context As HttpListenerContext)
        Dim file As String = Path.Combine(dataPath, Uri.UnescapeDataString(context.Request.Url.AbsolutePath).TrimStart("/"c))
        If Not IO.File.Exists(file) Then
            context.Response.StatusCode = 404
            Return
        End If
        Dim bytes As Byte() = IO.File.ReadAllBytes(file)
        context.Response.ContentLength64 = bytes.Length
        context.Response.OutputStream.Write(bytes, 0, bytes.Length)
    End Sub

    Private Sub Answer(context As HttpListenerContext)
        Dim request As XDocument
        Using reader As New StreamReader(context.Request.InputStream, Encoding.UTF8)
            request = XDocument.Parse(reader.ReadToEnd())
        End Using
        Dim operation As XElement = request.Root.Element(soap + "Body").Elements().First()
        Dim op As String = operation.Name.LocalName
        Dim arg = Function(name As String) CStr(operation.Element(tempuri + name))
        Console.WriteLine(op & " " & arg("userName") & " " & arg("url"))
        Dim result As String
        Select Case op
            Case "Login"
                Dim user As StubUser = FindUser(arg("userName"), arg("PWD"))
                result = If(user Is Nothing, "用户名或密码错误", json.Serialize(New Dictionary(Of String, String) From {
                    {"UserID", user.UserID}, {"UserCode", user.UserCode}, {"UserName", user.UserName},
                    {"photo", user.photo}, {"LoginTime", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")}}))
            Case "GetTenants"
                Dim user As StubUser = FindUser(arg("userName"), arg("PWD"))
                result = If(user Is Nothing, "用户名或密码错误", json.Serialize(user.Tenants))
            Case "GetApps"
                Dim updateTime As DateTime = XmlConvert.ToDateTime(arg("updateTime"), XmlDateTimeSerializationMode.Unspecified)
                Dim apps = json.Deserialize(Of List(Of Client_App))(File.ReadAllText(Path.Combine(dataPath, "apps.json")))
                result = json.Serialize(apps.Where(Function(a) a.UpdateTime > updateTime).ToList())
            Case "gotoUrl"
                Dim user As StubUser = FindUser(arg("userName"), arg("PWD"))
                result = If(user Is Nothing, "用户名或密码错误", "/UseCookie?ticket=" & Ticket(user, arg("url")) & "&ReturnUrl=" & Uri.EscapeDataString(arg("url")))
            Case Else
                context.Response.StatusCode = 500
                Return
        End Select
        Dim reply As New XDocument(New XElement(soap + "Envelope", New XAttribute(XNamespace.Xmlns + "s", soap),
            New XElement(soap + "Body", New XElement(tempuri + (op & "Response"), New XElement(tempuri + (op & "Result"), result)))))
        Dim bytes As Byte() = Encoding.UTF8.GetBytes(reply.ToString(SaveOptions.DisableFormatting))
        context.Response.ContentType = "text/xml; charset=utf-8"
        context.Response.ContentLength64 = bytes.Length
        context.Response.OutputStream.Write(bytes, 0, bytes.Length)
    End Sub

    ''' <summary>
    ''' The user whose code and password match; the password may come plain or in the "^*"…"#!" form
    ''' that frmLogin saves.
    ''' </summary>
    Private Function FindUser(userCode As String, pwd As String) As StubUser
        Dim users = json.Deserialize(Of List(Of StubUser))(File.ReadAllText(Path.Combine(dataPath, "users.json")))
        Return users.FirstOrDefault(Function(u) u.UserCode = userCode AndAlso
            (pwd = u.Password OrElse pwd = "^*" & JMOper.encrypt(u.Password, "YOUR-ENCRYPTION-KEY") & "#!"))
    End Function

    Private Function Ticket(user As StubUser, url As String) As String
        Using sha As SHA256 = SHA256.Create()
            Dim hash As Byte() = sha.ComputeHash(Encoding.UTF8.GetBytes(user.UserID & "|" & url & "|" & DateTime.UtcNow.ToString("o")))
            Return BitConverter.ToString(hash).Replace("-", "")
        End Using
    End Function
End Module
