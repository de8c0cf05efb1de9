' Stand-in for the upload web service, which this machine can't reach: UploadService.exe PORT FOLDER
' answers the SOAP 1.1 call UploadFile (document/literal, namespace http://tempuri.org/) at
' /ws/Service1.asmx, also when it is sent here as a proxy, by writing the file's bytes to
' FOLDER/user/fileName.
Imports System.IO
Imports System.Net
Imports System.Security
Imports System.Xml

Module UploadService

    Private Const SoapNamespace As String = "http://schemas.xmlsoap.org/soap/envelope/"
    Private Const ServiceNamespace As String = "http://tempuri.org/"

    Sub Main(ByVal args As String())
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://+:" & args(0) & "/")
        listener.Start()
        Console.WriteLine("UploadService: listening on port " & args(0) & ", writing to " & Path.GetFullPath(args(1)))
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Try
                Answer(context, args(1))
            Catch ex As Exception
                Console.Error.WriteLine("UploadService: " & ex.Message)
                context.Response.StatusCode = 500
            End Try
            context.Response.Close()
        Loop
    End Sub

    Private Sub Answer(ByVal context As HttpListenerContext, ByVal folder As String)
        If context.Request.Url.AbsolutePath <> "/ws/Service1.asmx" OrElse context.Request.HttpMethod <> "POST" Then
            context.Response.StatusCode = 404
            Return
        End If
        Dim request As New XmlDocument
        request.Load(context.Request.InputStream)
        Dim names As New XmlNamespaceManager(request.NameTable)
        names.AddNamespace("soap", SoapNamespace)
        names.AddNamespace("s", ServiceNamespace)
        Dim upload As XmlNode = request.SelectSingleNode("/soap:Envelope/soap:Body/s:UploadFile", names)
        If upload Is Nothing Then
            context.Response.StatusCode = 400
            Return
        End If

        Dim user As String = upload.SelectSingleNode("s:user", names).InnerText
        Dim target As String = Path.Combine(folder, user, upload.SelectSingleNode("s:fileName", names).InnerText)
        Dim result As Boolean = True
        Dim sError As String = ""
        Try
            Directory.CreateDirectory(Path.Combine(folder, user))
            File.WriteAllBytes(target, Convert.FromBase64String(upload.SelectSingleNode("s:fileContent", names).InnerText))
            Console.WriteLine("UploadService: wrote " & target)
        Catch ex As Exception
            result = False
            sError = ex.Message
        End Try

        Dim answerText As String = "<?xml version=""1.0"" encoding=""utf-8""?>" &
            "<soap:Envelope xmlns:soap=""" & SoapNamespace & """><soap:Body>" &
            "<UploadFileResponse xmlns=""" & ServiceNamespace & """>" &
            "<UploadFileResult>" & If(result, "true", "false") & "</UploadFileResult>" &
            "<sError>" & SecurityElement.Escape(sError) & "</sError>" &
            "</UploadFileResponse></soap:Body></soap:Envelope>"
        Dim body As Byte() = Text.Encoding.UTF8.GetBytes(answerText)
        context.Response.ContentType = "text/xml; charset=utf-8"
        context.Response.ContentLength64 = body.Length
        context.Response.OutputStream.Write(body, 0, body.Length)
    End Sub

End Module
