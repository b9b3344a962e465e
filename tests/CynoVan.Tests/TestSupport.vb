Imports System.IO
Imports System.Net

' Keeps the tests' registry values in a folder of their own, away from the machine's.
Public Module TestRegistry
    Public Sub UseOwnFolder()
        If Environment.GetEnvironmentVariable("MONO_REGISTRY_PATH") Is Nothing Then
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
        Dim Probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        Probe.Start()
        Url = "http://127.0.0.1:" & CType(Probe.LocalEndpoint, IPEndPoint).Port & "/"
        Probe.Stop()
        Listener.Prefixes.Add(Url)
        Listener.Start()
        Dim Serve As New Threading.Thread(Sub()
                                              Try
                                                  Do
                                                      Dim Context As HttpListenerContext = Listener.GetContext()
                                                      Context.Response.ContentLength64 = Body.Length
                                                      Context.Response.OutputStream.Write(Body, 0, Body.Length)
                                                      Context.Response.Close()
                                                  Loop
                                              Catch ex As Exception
                                              End Try
                                          End Sub)
        Serve.IsBackground = True
        Serve.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Listener.Close()
    End Sub
End Class
