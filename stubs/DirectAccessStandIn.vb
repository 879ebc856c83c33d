' Stand-in for the provider's DirectAccessEE and DirectAccess SOAP services, which can't be reached
' here. It answers the three operations that the clients in src/DynamicsEE and src/DynamicsOrig call,
' with the files of a data folder.
' Usage: DirectAccessStandIn.exe <port> <data-folder> <username> <password>
Imports System.IO, System.Net, System.Text, System.Xml

Module StandIn

    Dim _DataFolder As String
    Dim _Username As String
    Dim _Password As String

    Public Sub Main(ByVal args() As String)
        _DataFolder = args(1)
        _Username = args(2)
        _Password = args(3)

        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://localhost:" & args(0) & "/")
        listener.Start()
        Console.WriteLine("Listening on http://localhost:" & args(0) & "/Services/")

        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Try
                Answer(context)
            Catch ex As Exception
                Console.WriteLine("Error: " & ex.Message)
                context.Response.StatusCode = 500
            End Try
            context.Response.Close()
        Loop
    End Sub

    ''' <summary>
    ''' Reads the wrapped request element of the SOAP body, looks the file up and writes the
    ''' operation's response element in the request's namespace.
    ''' </summary>
    Private Sub Answer(ByVal context As HttpListenerContext)
        Dim service As String = Path.GetFileNameWithoutExtension(context.Request.Url.AbsolutePath)
        If context.Request.HttpMethod <> "POST" Or _
           (service <> "DirectAccessEE" And service <> "DirectAccess") Then
            context.Response.StatusCode = 404
            Return
        End If

        Dim request As New XmlDocument()
        request.Load(context.Request.InputStream)
        Dim body As XmlElement = CType(request.GetElementsByTagName("Body", "http://schemas.xmlsoap.org/soap/envelope/")(0), XmlElement)
        Dim operation As XmlElement = CType(body.SelectSingleNode("*"), XmlElement)
        Dim values As New Dictionary(Of String, String)
        For Each value As XmlElement In operation.SelectNodes("*")
            values(value.LocalName) = value.InnerText
        Next

        ' xs:dateTime starts with yyyy-MM-dd, whatever the offset that follows.
        Dim day As String = values("TradingDay").Substring(0, 10).Replace("-", "")
        Dim filename As String
        Select Case operation.LocalName
            Case "GetInfoFile"
                filename = "Info_" & values("Market") & "_" & day
            Case "GetTermstructureFile"
                filename = "Termstructure_" & values("Market") & "_" & values("InfoType") & "_" & day
            Case "GetPrognosisFile"
                filename = "Prognosis_" & values("MarketName") & "_" & values("InfoType") & "_" & _
                           values("Subset") & "_" & day & If(XmlConvert.ToBoolean(values("Cyclic")), "_cyclic", "")
            Case Else
                Throw New InvalidOperationException("Unknown operation " & operation.LocalName)
        End Select
        filename &= "." & values("Extension")

        Dim content() As Byte = Nothing
        Dim retCode As String
        Dim file As String = Path.Combine(_DataFolder, service, filename)
        If values("Username") <> _Username Or values("Password") <> _Password Then
            retCode = "-1 Invalid username or password"
        ElseIf Not IO.File.Exists(file) Then
            retCode = "-2 No such file: " & filename
        Else
            content = IO.File.ReadAllBytes(file)
            retCode = "OK"
        End If

        Dim line As New StringBuilder(service & " " & operation.LocalName)
        For Each pair As KeyValuePair(Of String, String) In values
            If pair.Key <> "Password" Then line.Append(" " & pair.Key & "=" & pair.Value)
        Next
        Console.WriteLine(line.ToString() & " -> " & retCode)

        context.Response.ContentType = "text/xml; charset=utf-8"
        Dim soap As String = "http://schemas.xmlsoap.org/soap/envelope/"
        Using writer As XmlWriter = XmlWriter.Create(context.Response.OutputStream, New XmlWriterSettings With {.Encoding = New UTF8Encoding(False)})
            writer.WriteStartElement("soap", "Envelope", soap)
            writer.WriteStartElement("Body", soap)
            writer.WriteStartElement(operation.LocalName & "Response", operation.NamespaceURI)
            If content IsNot Nothing Then
                writer.WriteStartElement(operation.LocalName & "Result", operation.NamespaceURI)
                writer.WriteBase64(content, 0, content.Length)
                writer.WriteEndElement()
                writer.WriteElementString("ProposedFileName", operation.NamespaceURI, filename)
            End If
            writer.WriteElementString("retCode", operation.NamespaceURI, retCode)
            writer.WriteEndDocument()
        End Using
    End Sub

End Module
