' Stand-in for the game's update and sign-in web service, the server that src/VELMENO's proxy calls.
' It is not that server: a small HttpListener program that answers the proxy's eleven SOAP 1.1
' operations from the data files beside it and the request, and serves the files that its item list
' names.
' Run: mono UpdateService.exe [port] [data folder]   (port 80 and the data folder beside it by default)
Imports System.Collections.Specialized
Imports System.IO
Imports System.Net
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Linq
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading
Imports System.Xml

''' <summary>
''' Answers HTTP requests for a web service that an updater talks to: SOAP posts to the asmx path,
''' and downloads under /files/. Start must be called first: it opens the listener and starts a
''' background thread that hands each incoming request to the thread pool, and Stop closes the
''' listener, which ends that loop. Each SOAP call is parsed, run by the operation named by the
''' body's first element, and answered with that operation's outputs, or with a fault if it throws.
''' The data files are read again on every call. Sign-in tickets and poll votes live in two locked
''' in-memory dictionaries, so they are lost when the process ends. The item list carries each
''' served file's MD5 and a URL built from the request's Host header, and the file route serves only
''' names that appear in that list.
''' </summary>
Public Class UpdateService

    Public Const ServiceNamespace As String = "http://VELMENO.Pelletix.net/VELMENO/VELMENO"
    Private Const SoapNamespace As String = "http://schemas.xmlsoap.org/soap/envelope/"

    Private ReadOnly Listener As New HttpListener
    Private ReadOnly DataFolder As String
    ' Live tickets and their callsigns; votes by poll and option. Both last as long as the service.
    Private ReadOnly Tickets As New Dictionary(Of String, String)
    Private ReadOnly Votes As New Dictionary(Of String, Integer)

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
        Dim Served As String = Path.Combine(FilesFolder(), Name)
        Dim Listed As Boolean = False
        Try
            Listed = ReadData("items.txt").Exists(Function(Item) Item(0) = Name) AndAlso File.Exists(Served)
        Catch ex As IOException
        End Try
        If Not Listed Then
            Send(Context.Response, 404, "text/plain", Encoding.UTF8.GetBytes("Not found"))
            Return
        End If
        Dim Response As HttpListenerResponse = Context.Response
        Using Source As FileStream = File.OpenRead(Served)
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

#Region " Data "

    ' A data file beside the service: one record a line, its fields tab-separated; blank lines and
    ' lines starting with # are left out.
    Private Function ReadData(ByVal Name As String) As List(Of String())
        Dim Records As New List(Of String())
        For Each Line As String In File.ReadAllLines(Path.Combine(DataFolder, Name))
            If Line.Trim() <> "" AndAlso Not Line.StartsWith("#") Then Records.Add(Line.Split(ControlChars.Tab))
        Next
        Return Records
    End Function

    ' accounts.txt: callsign, password. The callsign is found in any case.
    Private Function FindAccount(ByVal Callsign As String) As String()
        Return ReadData("accounts.txt").Find(Function(Account) String.Equals(Account(0), Callsign, StringComparison.OrdinalIgnoreCase))
    End Function

    ' items.txt: one item a line, tab-separated: file name, path, required (Y/N), beta flag (Y, N
    ' or - for none). An item whose file lies in files/ gets its hash and a URL on this service;
    ' any other has no URL.
    Private Function ReadItems(ByVal Host As String) As DataSet
        Dim Items As New DataSet("SecureItems")
        Dim Table As DataTable = Items.Tables.Add("SecureItems")
        For Each Column As String In New String() {"SecureItemFileName", "SecureItemPath", "SecureItemHash", "SecureItemRequired", "SecureItemURL", "SecureItemBetaFlag"}
            Table.Columns.Add(Column)
        Next
        For Each Fields As String() In ReadData("items.txt")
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
        Dim Outputs As NameValueCollection
        Try
            Outputs = Perform(Operation, Context.Request.Headers("Host"))
        Catch ex As Exception
            SendFault(Context.Response, Operation.LocalName & ": " & ex.Message)
            Return
        End Try

        Send(Context.Response, 200, "text/xml; charset=utf-8", Envelope(Sub(Writer)
                                                                           Writer.WriteStartElement(Operation.LocalName & "Response", ServiceNamespace)
                                                                           For Each Name As String In Outputs.Keys
                                                                               Writer.WriteElementString(Name, ServiceNamespace, Outputs(Name))
                                                                           Next
                                                                           Writer.WriteEndElement()
                                                                       End Sub))
    End Sub

    ' Carries out one operation: its parameters are the children of its element, by name. Gives its
    ' outputs by name, the result first (status 0 is success, 1 a refusal); a call that the service
    ' rejects throws, and is answered with a fault.
    Private Function Perform(ByVal Operation As XmlElement, ByVal Host As String) As NameValueCollection
        Dim Name As String = Operation.LocalName
        Dim Param As Func(Of String, String) = Function(Parameter) If(Operation(Parameter, ServiceNamespace) Is Nothing, "", Operation(Parameter, ServiceNamespace).InnerText)
        Dim Owner As String = Nothing
        SyncLock Tickets
            Tickets.TryGetValue(Param("Ticket"), Owner)
        End SyncLock
        Dim Outputs As New NameValueCollection

        Select Case Name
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

            Case "Authenticate"
                Dim Account As String() = FindAccount(Param("Callsign"))
                If Account IsNot Nothing AndAlso Account(1) = Param("Password") Then
                    Dim Ticket As String = Guid.NewGuid().ToString("N")
                    SyncLock Tickets
                        Tickets(Ticket) = Account(0)
                    End SyncLock
                    Outputs.Add("AuthenticateResult", "0")
                    Outputs.Add("ActualCallsign", Account(0))
                    Outputs.Add("GeneratedPassword", Guid.NewGuid().ToString("N").Substring(0, 12))
                    Outputs.Add("Ticket", Ticket)
                Else
                    Outputs.Add("AuthenticateResult", "1")
                    Outputs.Add("ActualCallsign", "")
                    Outputs.Add("GeneratedPassword", "")
                    Outputs.Add("Ticket", "")
                End If

            Case "IsAuthenticated"
                Outputs.Add("IsAuthenticatedResult", If(Owner Is Nothing, "1", "0"))

            Case "Logout"
                SyncLock Tickets
                    Outputs.Add("LogoutResult", If(Owner IsNot Nothing AndAlso Tickets.Remove(Param("Ticket")), "0", "1"))
                End SyncLock

            Case "GetClientVersion"
                Outputs.Add("GetClientVersionResult", CInt(File.ReadAllText(Path.Combine(DataFolder, "version.txt")).Trim()).ToString())

            Case "GetClientUpdates"
                Outputs.Add("GetClientUpdatesResult", Encode(ReadItems(Host)))

            Case "GetMessages"
                ' messages.txt: callsign, message. The ticket's owner gets theirs, one a line.
                Dim Messages As New List(Of String)
                If Owner IsNot Nothing Then
                    For Each Record As String() In ReadData("messages.txt")
                        If String.Equals(Record(0), Owner, StringComparison.OrdinalIgnoreCase) Then Messages.Add(Record(1))
                    Next
                End If
                Outputs.Add("GetMessagesResult", If(Owner Is Nothing, "1", "0"))
                Outputs.Add("Messages", String.Join(vbLf, Messages))

            Case "GetFeedbackPlayersList"
                Outputs.Add("GetFeedbackPlayersListResult", String.Join(vbLf, ReadData("accounts.txt").ConvertAll(Function(Account) Account(0))))

            Case "ProvidePlayerFeedback"
                Dim Player As String() = FindAccount(Param("Callsign"))
                If Owner Is Nothing Then Throw New Exception("the ticket is not signed in")
                If Player Is Nothing Then Throw New Exception("no player " & Param("Callsign"))
                Dim Feedback As String = Owner & " on " & Player(0) & ": " & Param("Feedback")
                File.AppendAllText(Path.Combine(DataFolder, "feedback.txt"), Feedback & vbLf)
                Console.WriteLine("Feedback from " & Feedback)

            Case "GetPolls"
                ' polls.txt: poll ID, question, then its options. Answered one poll a line: ID,
                ' question, then each option=votes, tab-separated.
                Dim Polls As New List(Of String)
                If Owner IsNot Nothing Then
                    For Each Poll As String() In ReadData("polls.txt")
                        Dim Line As New StringBuilder(Poll(0) & vbTab & Poll(1))
                        For Each PollOption As String In Poll.Skip(2)
                            Line.Append(vbTab & PollOption & "=" & VoteCount(Poll(0), PollOption))
                        Next
                        Polls.Add(Line.ToString())
                    Next
                End If
                Outputs.Add("GetPollsResult", If(Owner Is Nothing, "1", "0"))
                Outputs.Add("Polls", String.Join(vbLf, Polls))

            Case "SavePollVote"
                Dim Poll As String() = ReadData("polls.txt").Find(Function(Record) Record(0) = Param("PollID"))
                If Owner Is Nothing Then Throw New Exception("the ticket is not signed in")
                If Poll Is Nothing Then Throw New Exception("no poll " & Param("PollID"))
                If Array.IndexOf(Poll, Param("PollVote"), 2) < 0 Then Throw New Exception("poll " & Poll(0) & " has no option " & Param("PollVote"))
                SyncLock Votes
                    Votes(Poll(0) & vbTab & Param("PollVote")) = VoteCount(Poll(0), Param("PollVote")) + 1
                End SyncLock

            Case Else
                Throw New Exception("no such operation")
        End Select
        Return Outputs
    End Function

    Private Function VoteCount(ByVal PollID As String, ByVal PollOption As String) As Integer
        SyncLock Votes
            Dim Count As Integer = 0
            Votes.TryGetValue(PollID & vbTab & PollOption, Count)
            Return Count
        End SyncLock
    End Function

    Private Sub SendFault(ByVal Response As HttpListenerResponse, ByVal Reason As String)
        Console.WriteLine("Fault: " & Reason)
        Send(Response, 500, "text/xml; charset=utf-8", Envelope(Sub(Writer)
                                                                    Writer.WriteStartElement("soap", "Fault", SoapNamespace)
                                                                    Writer.WriteElementString("faultcode", "soap:Server")
                                                                    Writer.WriteElementString("faultstring", Reason)
                                                                    ' A fault with no detail would be read as one about the headers.
                                                                    Writer.WriteElementString("detail", "")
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
