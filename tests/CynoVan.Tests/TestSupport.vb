Imports System.IO
Imports System.Net

' Keeps the tests' registry values in a folder of their own, away from the machine's.
Public Module TestRegistry
    ''' <summary>
    ''' Sets the variable only when it is unset, so a folder already chosen in the environment wins
    ''' and later calls keep the first value. Child processes started after this call inherit the
    ''' variable.
    ''' </summary>
    Public Sub UseOwnFolder()
        If Environment.GetEnvironmentVariable("MONO_REGISTRY_PATH") Is Nothing Then
            ' The folder name is fixed, so every test run on this machine uses the same registry
            ' folder.
            Dim Folder As String = Path.Combine(Path.GetTempPath(), "cynovan-tests-registry")
            Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Folder)
        End If
    End Sub
End Module

' Serves the same bytes, with their Content-Length, to every request on a free port of 127.0.0.1.
Public Class TestHttpServer
    Implements IDisposable

    Private ReadOnly Listener As New HttpListener
    Public ReadOnly Url As String

    Public Sub New(ByVal Body As Byte())
        ' Binding to port 0 lets the system pick a free port. The probe only reads that port
        ' number and is stopped before HttpListener claims the port.
        Dim Probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        Probe.Start()
        Url = "http://127.0.0.1:" & CType(Probe.LocalEndpoint, IPEndPoint).Port & "/"
        Probe.Stop()
        ' The prefix has no path after the slash, so the listener takes requests for any path on
        ' this port.
        Listener.Prefixes.Add(Url)
        Listener.Start()
        ' A single thread answers requests one at a time, whatever their path or method. The loop
        ' ends only when GetContext or a write throws, as it does once Dispose closes the
        ' listener, and the empty Catch lets the thread end quietly.
        Dim Serve As New Threading.Thread(Sub()
                                              Try
                                                  Do
                                                      Dim Context As HttpListenerContext = Listener.GetContext()
                                                      ' The length is set before any byte is written, so
                                                      ' the response carries a Content-Length header and
                                                      ' is not chunked.
                                                      Context.Response.ContentLength64 = Body.Length
                                                      Context.Response.OutputStream.Write(Body, 0, Body.Length)
                                                      Context.Response.Close()
                                                  Loop
                                              Catch ex As Exception
                                              End Try
                                          End Sub)
        ' As a background thread it never keeps the test process alive, even when the server is
        ' not disposed.
        Serve.IsBackground = True
        Serve.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closing the listener makes the blocked GetContext throw, which ends the serving thread.
        Listener.Close()
    End Sub
End Class

' The updater's windows on the tests' X display, found by title with xdotool.
Public Module TestDisplay

    Public Function FindWindows(ByVal Title As String) As String()
        Dim Search As Process = Process.Start(New ProcessStartInfo("xdotool", "search --name """ & Title & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' All output is read before WaitForExit, so a full output pipe cannot block xdotool. Each
        ' non-empty line is one window id in decimal, and no match gives an empty array.
        Dim Found As String = Search.StandardOutput.ReadToEnd()
        Search.WaitForExit()
        Return Found.Split(New Char() {ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    ' Asks a window to close as a window manager does: a WM_DELETE_WINDOW client message.
    Public Sub CloseWindow(ByVal Window As String)
        ' A null name makes Xlib use the DISPLAY environment variable. Each call opens and closes
        ' its own connection.
        Dim Display As IntPtr = XOpenDisplay(IntPtr.Zero)
        ' The window id is parsed from the decimal text that FindWindows returns.
        Dim Message As New XClientMessageEvent With {.Type = 33, .Window = New IntPtr(CLng(Window)), .Format = 32}
        ' Both atoms are interned with OnlyIfExists false, so they are created if the server lacks
        ' them.
        Message.MessageType = XInternAtom(Display, "WM_PROTOCOLS", False)
        Message.Protocol = XInternAtom(Display, "WM_DELETE_WINDOW", False)
        ' With an empty event mask and no propagation, Xlib sends the event to the client that
        ' created the window.
        XSendEvent(Display, Message.Window, False, IntPtr.Zero, Message)
        ' XCloseDisplay flushes pending output, so the event is sent before the connection ends.
        XCloseDisplay(Display)
    End Sub

    ''' <summary>
    ''' Fields sit at fixed byte offsets, and the structure is padded to a fixed total size, because
    ''' Xlib reads a whole event from the reference it is given.
    ''' </summary>
    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Explicit, Size:=192)>
    Private Structure XClientMessageEvent
        <Runtime.InteropServices.FieldOffset(0)> Public Type As Integer
        <Runtime.InteropServices.FieldOffset(32)> Public Window As IntPtr
        <Runtime.InteropServices.FieldOffset(40)> Public MessageType As IntPtr
        <Runtime.InteropServices.FieldOffset(48)> Public Format As Integer
        <Runtime.InteropServices.FieldOffset(56)> Public Protocol As IntPtr
    End Structure

    Private Declare Function XOpenDisplay Lib "libX11.so.6" (ByVal Name As IntPtr) As IntPtr
    Private Declare Function XInternAtom Lib "libX11.so.6" (ByVal Display As IntPtr, ByVal Name As String, ByVal OnlyIfExists As Boolean) As IntPtr
    ''' <summary>
    ''' The message is passed ByRef, so Xlib receives a pointer to the structure.
    ''' </summary>
    Private Declare Function XSendEvent Lib "libX11.so.6" (ByVal Display As IntPtr, ByVal Window As IntPtr, ByVal Propagate As Boolean, ByVal Mask As IntPtr, ByRef Message As XClientMessageEvent) As Integer
    Private Declare Function XCloseDisplay Lib "libX11.so.6" (ByVal Display As IntPtr) As Integer

End Module
