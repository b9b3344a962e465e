' Stand-in for the game's update web service, the server that src/VELMENO's proxy calls. It is not
' that server: a small HttpListener program that answers the proxy's SOAP 1.1 calls from the data
' files beside it, and serves the files that its item list names.
' Run: mono UpdateService.exe [port] [data folder]   (port 80 and the data folder beside it by default)
Imports System.Collections.Specialized
Imports System.IO
Imports System.Net
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading
Imports System.Xml

Public Class UpdateService

    Public Const ServiceNamespace As String = "http://VELMENO.Pelletix.net/VELMENO/VELMENO"
    Private Const SoapNamespace As String = "http://schemas.xmlsoap.org/soap/envelope/"

    Private ReadOnly Listener As New HttpListener
    Private ReadOnly DataFolder As String

    Public Shared Sub Main(ByVal Args As String())
        Dim Port As Integer = If(Args.Length > 0, CInt(Args(0)), 80)
        Dim Service As New UpdateService(If(Args.Length > 1, Args(1), DefaultDataFolder()))
        Service.Start(Port)
        Console.WriteLine("Update service stand-in listening on port " & Port)
        Thread.Sleep(Timeout.Infinite)
    End Sub

    Public Shared Function DefaultDataFolder() As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data")
    End Function

    Public Sub New(ByVal DataFolder As String)
        Me.DataFolder = DataFolder
    End Sub

    Public Sub Start(ByVal Port As Integer)
        Listener.Prefixes.Add("http://*:" & Port & "/")
        Listener.Start()
        Dim Accept As New Thread(AddressOf AcceptRequests)
        Accept.IsBackground = True
        Accept.Start()
    End Sub

    Public Sub [Stop]()
        Listener.Close()
    End Sub

    Private Sub AcceptRequests()
        Try
            Do
                Dim Context As HttpListenerContext = Listener.GetContext()
                ThreadPool.QueueUserWorkItem(Sub() Answer(Context))
            Loop
        Catch ex As Exception
            ' The listener was stopped.
        End Try
    End Sub

    Private Sub Answer(ByVal Context As HttpListenerContext)
        Try
            Dim Request As HttpListenerRequest = Context.Request
            If Request.HttpMethod = "POST" AndAlso Request.Url.AbsolutePath.ToLower = "/velmeno/velmeno.asmx" Then
                AnswerSoap(Context)
            ElseIf Request.HttpMethod = "GET" AndAlso Request.Url.AbsolutePath.StartsWith("/files/") Then
                ServeFile(Context, Uri.UnescapeDataString(Request.Url.AbsolutePath.Substring(7)))
            Else
                Send(Context.Response, 404, "text/plain", Encoding.UTF8.GetBytes("Not found"))
            End If
        Catch ex As Exception
            Console.WriteLine("Request failed: " & ex.Message)
            Context.Response.Abort()
        End Try
    End Sub

#Region " Files "

    Private Function FilesFolder() As String
        Return Path.Combine(DataFolder, "files")
    End Function

    Private Sub ServeFile(ByVal Context As HttpListenerContext, ByVal Name As String)
        Dim Listed As Boolean = False
        Try
            For Each Row As DataRow In ReadItems("").Tables(0).Rows
                If Row("SecureItemFileName") = Name AndAlso Not IsDBNull(Row("SecureItemURL")) Then Listed = True
            Next
        Catch ex As IOException
        End Try
        If Not Listed Then
            Send(Context.Response, 404, "text/plain", Encoding.UTF8.GetBytes("Not found"))
            Return
        End If
        Dim Response As HttpListenerResponse = Context.Response
        Using Source As FileStream = File.OpenRead(Path.Combine(FilesFolder(), Name))
            Response.ContentType = "application/octet-stream"
            Response.ContentLength64 = Source.Length
            Source.CopyTo(Response.OutputStream)
        End Using
        Response.Close()
    End Sub

    ' The MD5 of a file as the updater's Form1.Hash writes it: each byte in hexadecimal, unpadded.
    Private Shared Function Hash(ByVal Filename As String) As String
        Dim Result As New StringBuilder
        Using Md5 As MD5 = MD5.Create(), Source As FileStream = File.OpenRead(Filename)
            For Each B As Byte In Md5.ComputeHash(Source)
                Result.Append(B.ToString("X"))
            Next
        End Using
        Return Result.ToString()
    End Function

#End Region

#Region " Item list "

    ' items.txt: one item a line, tab-separated: file name, path, required (Y/N), beta flag (Y, N
    ' or - for none). An item whose file lies in files/ gets its hash and a URL on this service;
    ' any other has no URL.
    Private Function ReadItems(ByVal Host As String) As DataSet
        Dim Items As New DataSet("SecureItems")
        Dim Table As DataTable = Items.Tables.Add("SecureItems")
        For Each Column As String In New String() {"SecureItemFileName", "SecureItemPath", "SecureItemHash", "SecureItemRequired", "SecureItemURL", "SecureItemBetaFlag"}
            Table.Columns.Add(Column)
        Next
        For Each Line As String In File.ReadAllLines(Path.Combine(DataFolder, "items.txt"))
            If Line.Trim() = "" OrElse Line.StartsWith("#") Then Continue For
            Dim Fields As String() = Line.Split(ControlChars.Tab)
            Dim Served As String = Path.Combine(FilesFolder(), Fields(0))
            Dim Row As DataRow = Table.NewRow()
            Row("SecureItemFileName") = Fields(0)
            Row("SecureItemPath") = Fields(1)
            Row("SecureItemRequired") = Fields(2)
            Row("SecureItemBetaFlag") = If(Fields(3) = "-", DBNull.Value, CObj(Fields(3)))
            If File.Exists(Served) Then
                Row("SecureItemHash") = Hash(Served)
                Row("SecureItemURL") = "http://" & Host & "/files/" & Uri.EscapeDataString(Fields(0))
            Else
                Row("SecureItemHash") = ""
                Row("SecureItemURL") = DBNull.Value
            End If
            Table.Rows.Add(Row)
        Next
        Return Items
    End Function

    ' The list as the updater reads it: a BinaryFormatter-serialized DataSet in base64.
    Private Shared Function Encode(ByVal Items As DataSet) As String
        Using Buffer As New MemoryStream
            Dim Formatter As New BinaryFormatter
            Formatter.Serialize(Buffer, Items)
            Return Convert.ToBase64String(Buffer.ToArray())
        End Using
    End Function

#End Region

#Region " SOAP "

    Private Sub AnswerSoap(ByVal Context As HttpListenerContext)
        Dim Message As New XmlDocument
        Message.Load(Context.Request.InputStream)
        Dim Names As New XmlNamespaceManager(Message.NameTable)
        Names.AddNamespace("soap", SoapNamespace)
        Dim Operation As XmlElement = CType(Message.SelectSingleNode("/soap:Envelope/soap:Body/*", Names), XmlElement)
        Dim Host As String = Context.Request.Headers("Host")
        Dim Outputs As New NameValueCollection

        Select Case Operation.LocalName
            Case "SecureList"
                Try
                    Dim Items As String = Encode(ReadItems(Host))
                    Outputs.Add("SecureListResult", "0")
                    Outputs.Add("SecureItems", Items)
                Catch ex As IOException
                    Console.WriteLine("SecureList: " & ex.Message)
                    Outputs.Add("SecureListResult", "1")
                    Outputs.Add("SecureItems", "")
                End Try
            Case Else
                SendFault(Context.Response, "Unknown operation " & Operation.LocalName)
                Return
        End Select

        Send(Context.Response, 200, "text/xml; charset=utf-8", Envelope(Sub(Writer)
                                                                           Writer.WriteStartElement(Operation.LocalName & "Response", ServiceNamespace)
                                                                           For Each Name As String In Outputs.Keys
                                                                               Writer.WriteElementString(Name, ServiceNamespace, Outputs(Name))
                                                                           Next
                                                                           Writer.WriteEndElement()
                                                                       End Sub))
    End Sub

    Private Sub SendFault(ByVal Response As HttpListenerResponse, ByVal Reason As String)
        Console.WriteLine("Fault: " & Reason)
        Send(Response, 500, "text/xml; charset=utf-8", Envelope(Sub(Writer)
                                                                    Writer.WriteStartElement("soap", "Fault", SoapNamespace)
                                                                    Writer.WriteElementString("faultcode", "soap:Server")
                                                                    Writer.WriteElementString("faultstring", Reason)
                                                                    Writer.WriteEndElement()
                                                                End Sub))
    End Sub

    Private Shared Function Envelope(ByVal WriteBody As Action(Of XmlWriter)) As Byte()
        Using Buffer As New MemoryStream
            Using Writer As XmlWriter = XmlWriter.Create(Buffer, New XmlWriterSettings With {.Encoding = New UTF8Encoding(False)})
                Writer.WriteStartElement("soap", "Envelope", SoapNamespace)
                Writer.WriteStartElement("soap", "Body", SoapNamespace)
                WriteBody(Writer)
                Writer.WriteEndElement()
                Writer.WriteEndElement()
            End Using
            Return Buffer.ToArray()
        End Using
    End Function

#End Region

    Private Shared Sub Send(ByVal Response As HttpListenerResponse, ByVal Status As Integer, ByVal ContentType As String, ByVal Body As Byte())
        Response.StatusCode = Status
        Response.ContentType = ContentType
        Response.ContentLength64 = Body.Length
        Response.OutputStream.Write(Body, 0, Body.Length)
        Response.Close()
    End Sub

End Class
