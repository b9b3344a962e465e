Imports System.IO
Imports System.Net

Public Class HttpAdapter

    ''' <summary>
    ''' These four fields hold GetFileHTTP's arguments because ThreadDelegate takes no parameters
    ''' and must read them on the worker thread.
    ''' </summary>
    Protected mURL As String
    Protected mFilename As String
    ''' <summary>
    ''' The progress targets are late-bound. SetText uses InvokeRequired, Invoke and Text on them,
    ''' so any object passed must expose those members, as a Windows Forms control does.
    ''' </summary>
    Protected mProgressMinGUI As Object
    Protected mProgressMaxGUI As Object
    Protected mTransferInProgress As Boolean
    ''' <summary>
    ''' Collects exceptions from HandleException and from TransferFile. Nothing here empties it
    ''' except ClearExceptions.
    ''' </summary>
    Protected mExceptions As New ArrayList
    Protected mHandleExceptions As Boolean = False
    ''' <summary>
    ''' A thread can be started only once, so each completion or cancel replaces this with a fresh,
    ''' unstarted thread bound to ThreadDelegate.
    ''' </summary>
    Protected mTransferThread As New System.Threading.Thread(AddressOf ThreadDelegate)

    Event TransferComplete(ByVal Aborted As Boolean)

    Public ReadOnly Property TransferState() As String
        Get
            Return mTransferThread.ThreadState.ToString
        End Get
    End Property

    Public Property AutoExceptionHandling() As Boolean
        Get
            Return mHandleExceptions
        End Get
        Set(ByVal value As Boolean)
            mHandleExceptions = value
        End Set
    End Property

    Public ReadOnly Property Exceptions() As ArrayList
        Get
            Return mExceptions
        End Get
    End Property

    Public Sub CancelTransfer()
        ' With AutoExceptionHandling on, the error is only recorded, and execution continues to
        ' Abort and TransferComplete(True) even with nothing running.
        If Not mTransferInProgress Then
            HandleException(New Exception("There is no transfer in progress to Cancel."))
        End If
        ' Abort raises ThreadAbortException in the worker, and TransferFile's When filter lets it
        ' pass unrecorded, so a cancel adds nothing to Exceptions.
        mTransferThread.Abort()
        mTransferInProgress = False
        mTransferThread = New System.Threading.Thread(AddressOf ThreadDelegate)
        RaiseEvent TransferComplete(True)
    End Sub

    Public Sub GetFileHTTP( _
        ByVal URL As String, _
        ByVal Filename As String, _
        Optional ByVal ProgressMinGUI As Object = Nothing, _
        Optional ByVal ProgressMaxGUI As Object = Nothing)
        ' With AutoExceptionHandling off, HandleException throws before Exit Sub is reached. With
        ' it on, the error is recorded and the call returns.
        If mTransferInProgress Then
            HandleException(New Exception("There is already a transfer in progress."))
            Exit Sub
        End If
        mURL = URL
        mFilename = Filename
        mProgressMinGUI = ProgressMinGUI
        mProgressMaxGUI = ProgressMaxGUI
        ' Marked as background so an unfinished download does not keep the process alive on exit.
        mTransferThread.IsBackground = True
        mTransferThread.Start()
    End Sub

    Protected Sub ThreadDelegate()
        mTransferInProgress = True
        ' Snapshot of the count so the event argument is True only if this transfer added an
        ' exception; for example, 2 before and 3 after gives True.
        Dim Failures As Integer = mExceptions.Count
        TransferFile(mURL, mFilename, mProgressMinGUI, mProgressMaxGUI)
        mTransferInProgress = False
        mTransferThread = New System.Threading.Thread(AddressOf ThreadDelegate)
        ' Raised on the worker thread, so handlers that touch UI must marshal to the UI thread
        ' themselves.
        RaiseEvent TransferComplete(mExceptions.Count > Failures)
    End Sub

    Protected Sub TransferFile(ByVal URL As String, ByVal Filename As String, Optional ByRef ProgressMinGUI As Object = Nothing, Optional ByVal ProgressMaxGUI As Object = Nothing)
        Dim ResponseSize As Long
        Dim ResponseStream As Stream
        Dim HttpRes As Net.WebResponse
        Try
            Dim HttpReq As Net.WebRequest = Net.WebRequest.Create(URL)
            HttpRes = HttpReq.GetResponse()
            ' IsNumeric of a Long is True, so ResponseSize takes ContentLength, which is -1 when
            ' the server sends no length.
            If IsNumeric(HttpRes.ContentLength) = True Then ResponseSize = HttpRes.ContentLength
            If ProgressMaxGUI Is Nothing = False Then SetText(ProgressMaxGUI, ResponseSize)
            ResponseStream = HttpRes.GetResponseStream()
            StreamToFile(ResponseStream, Filename, ResponseSize, ProgressMinGUI)
        Catch EX As Exception When Not TypeOf EX Is Threading.ThreadAbortException
            mExceptions.Add(EX)
        Finally
            ' Each close has its own empty Try because either object may still be Nothing after an
            ' early failure, and one failed close must not skip the other.
            Try
                ResponseStream.Close()
            Catch EX As Exception
            End Try
            Try
                HttpRes.Close()
            Catch EX As Exception
            End Try
        End Try
    End Sub

    Protected Sub StreamToFile(ByVal IncomingStream As Stream, ByVal Filename As String, ByVal ExpectedSize As Long, ByRef ProgressMinGUI As Object)
        ' FileMode.Create makes a new file or truncates an existing one. The body is copied in
        ' reads of up to 1024 bytes, and the running total is reported after each read; for
        ' example, a 2500-byte body reports 1024, 2048, 2500.
        Using OutputStream As FileStream = File.Open(Filename, FileMode.Create)
            Dim ReadBuffer(1024) As Byte
            Dim BinaryReader As New BinaryReader(IncomingStream)
            Dim BytesRead As Integer = BinaryReader.Read(ReadBuffer, 0, 1024)
            Dim CurPos As Integer
            While BytesRead > 0
                CurPos += BytesRead
                If ProgressMinGUI Is Nothing = False Then SetText(ProgressMinGUI, CurPos)
                OutputStream.Write(ReadBuffer, 0, BytesRead)
                BytesRead = BinaryReader.Read(ReadBuffer, 0, 1024)
            End While
        End Using
    End Sub

    Protected Delegate Sub SetTextCallback(ByVal Target As Object, ByVal Text As String)

    Protected Sub SetText(ByVal Target As Object, ByVal Text As String)
        ' From another thread, SetText re-enters itself through Invoke on the target's thread,
        ' where InvokeRequired is False and Text is set directly.
        If Target.InvokeRequired = True Then
            Target.Invoke(New SetTextCallback(AddressOf SetText), New Object() {Target, Text})
        Else
            Target.Text = Text
        End If
    End Sub

    ''' <summary>
    ''' Runs synchronously on the caller's thread and bypasses HandleException, so request failures
    ''' propagate to the caller.
    ''' </summary>
    Public Function GetString(ByVal URL As String) As String
        Dim HttpReq As Net.WebRequest = Net.WebRequest.Create(URL)
        Using HttpRes As Net.WebResponse = HttpReq.GetResponse()
            Dim IncomingStream As Stream = HttpRes.GetResponseStream()
            Dim ReturnString As String = StreamToString(IncomingStream)
            IncomingStream.Close()
            HttpRes.Close()
            Return ReturnString
        End Using
    End Function

    Protected Function StreamToString(ByVal IncomingStream As Stream) As String
        ' Decodes as UTF-8 whatever charset the response declares.
        Dim sr As New StreamReader(IncomingStream, System.Text.Encoding.UTF8)
        Dim ReadBuffer(1024) As Char
        Dim BytesRead As Integer = sr.Read(ReadBuffer, 0, 1024)
        ' Starts as Nothing, so an empty body returns Nothing rather than an empty string.
        Dim ReturnString As String
        While BytesRead > 0
            ReturnString &= New String(ReadBuffer, 0, BytesRead)
            BytesRead = sr.Read(ReadBuffer, 0, 1024)
        End While
        sr.Close()
        Return ReturnString
    End Function

    Protected Sub HandleException(ByVal ex As Exception)
        mExceptions.Add(ex)
        ' With AutoExceptionHandling False, the error is both recorded and rethrown to the caller.
        If mHandleExceptions = False Then Throw ex
    End Sub

    Public Sub ClearExceptions()
        mExceptions.Clear()
    End Sub

End Class
