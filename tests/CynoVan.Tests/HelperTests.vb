Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Threading
Imports Microsoft.Win32

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Checks that a DataSet survives SerialAdapter both as a byte array and through a file, including
''' a cell that holds DBNull.
''' </summary>
Public Class SerialAdapterTests

    Private Shared Function ItemList() As DataSet
        Dim Items As New DataSet
        Dim Table As DataTable = Items.Tables.Add("SecureItems")
        Table.Columns.Add("SecureItemFileName")
        Table.Columns.Add("SecureItemURL")
        Table.Rows.Add("a.dat", DBNull.Value)
        Return Items
    End Function

    <Fact>
    Public Sub DataSetSurvivesBytesAndBase64File()
        ' The bytes from Serialize go straight back into DeSerialize. The IsDBNull check shows
        ' that a null cell comes back as DBNull.
        Dim FromBytes As DataSet = CType(SerialAdapter.DeSerialize(SerialAdapter.Serialize(ItemList())), DataSet)
        Assert.Equal("a.dat", FromBytes.Tables(0).Rows(0).Item("SecureItemFileName"))
        Assert.True(IsDBNull(FromBytes.Tables(0).Rows(0).Item("SecureItemURL")))

        ' GetTempFileName creates the file. The Serialize overload that takes a file name writes
        ' to it, and the DeSerialize overload that takes a string reads it back.
        Dim Filename As String = Path.GetTempFileName()
        SerialAdapter.Serialize(ItemList(), Filename)
        Dim FromFile As DataSet = CType(SerialAdapter.DeSerialize(Filename), DataSet)
        Assert.Equal("a.dat", FromFile.Tables(0).Rows(0).Item("SecureItemFileName"))
        File.Delete(Filename)
    End Sub

End Class

''' <summary>
''' The shared constructor runs before any test in this class reaches the registry, so every call
''' here goes to the folder that TestRegistry.UseOwnFolder sets up.
''' </summary>
Public Class RegistryAdapterTests

    Shared Sub New()
        TestRegistry.UseOwnFolder()
    End Sub

    <Fact>
    Public Sub SetGetDeleteValueAndTree()
        Const Key As String = "Software\CynoVanTests\Values"
        Dim Machine As RegistryAdapter.RegistrySection = RegistryAdapter.RegistrySection.LocalMachine
        ' A key that does not exist gives the default passed as the last argument; the call does
        ' not throw.
        Assert.Equal("none", RegistryAdapter.GetValue(Machine, "Software\CynoVanTests\Missing", "EXE Path", "none"))

        ' The key is written without first being created, so SetValue has to create it.
        RegistryAdapter.SetValue(Machine, Key, "EXE Path", "/games/velmeno")
        RegistryAdapter.SetValue(Machine, Key, "Port", "DirectPlay")
        Assert.Equal("/games/velmeno", RegistryAdapter.GetValue(Machine, Key, "EXE Path", "none"))

        ' Deleting one value leaves the others in the key, which is why Port can still be read
        ' below.
        RegistryAdapter.DeleteValue(Machine, Key, "EXE Path")
        Assert.Equal("none", RegistryAdapter.GetValue(Machine, Key, "EXE Path", "none"))
        ' Called without a default, GetValue gives the stored string. After DeleteTree the same
        ' call gives "", so "" is the result when no default is passed.
        Assert.Equal("DirectPlay", RegistryAdapter.GetValue(Machine, Key, "Port"))

        ' Deleting the parent key also removes Values. This is checked through Microsoft.Win32
        ' directly, not through the adapter.
        RegistryAdapter.DeleteTree(Machine, "Software\CynoVanTests")
        Assert.Null(Registry.LocalMachine.OpenSubKey(Key))
        Assert.Equal("", RegistryAdapter.GetValue(Machine, Key, "Port"))
    End Sub

End Class

Public Class HttpAdapterTests

    ' Waits for TransferComplete while this thread pumps its messages, as a form's thread does.
    Private Shared Function WaitForComplete(ByVal Adapter As HttpAdapter, ByVal Start As Action) As Boolean
        Dim Aborted As Boolean? = Nothing
        AddHandler Adapter.TransferComplete, Sub(a As Boolean) Aborted = a
        Start()
        Dim Until As DateTime = DateTime.Now.AddSeconds(10)
        While Aborted Is Nothing AndAlso DateTime.Now < Until
            Application.DoEvents()
            Thread.Sleep(10)
        End While
        Assert.True(Aborted.HasValue, "TransferComplete was not raised")
        Return Aborted.Value
    End Function

    <Fact>
    Public Sub GetFileHTTPWritesFileAndCountsAndRaisesComplete()
        ' The body is 3000 bytes. After the download both text boxes must read "3000".
        Dim Body As Byte() = Encoding.ASCII.GetBytes(New String("x"c, 3000))
        Using Server As New TestHttpServer(Body), Window As New Form
            Dim Min As New TextBox, Max As New TextBox
            Window.Controls.AddRange(New Control() {Min, Max})
            Window.Show()
            ' With this flag on, touching Min or Max from a thread other than the form's throws. A
            ' pass therefore shows that the adapter sets them on the form's thread. The Finally
            ' turns the flag off again for later tests.
            Control.CheckForIllegalCrossThreadCalls = True
            Dim Filename As String = Path.GetTempFileName()
            Try
                Dim Adapter As New HttpAdapter
                Assert.False(WaitForComplete(Adapter, Sub() Adapter.GetFileHTTP(Server.Url & "a.dat", Filename, Min, Max)))
            Finally
                Control.CheckForIllegalCrossThreadCalls = False
            End Try
            Assert.Equal(Body, File.ReadAllBytes(Filename))
            Assert.Equal("3000", Min.Text)
            Assert.Equal("3000", Max.Text)
            File.Delete(Filename)
        End Using
    End Sub

    <Fact>
    Public Sub FailedDownloadIsCollectedAndReportedAborted()
        ' New Byte(10) is 11 bytes. The target folder does not exist, so writing the file fails.
        ' The test expects TransferComplete to report an abort and the DirectoryNotFoundException
        ' to be kept in Exceptions.
        Using Server As New TestHttpServer(New Byte(10) {})
            Dim Adapter As New HttpAdapter
            Dim Filename As String = Path.Combine(Path.GetTempPath(), "cynovan-no-folder", "a.dat")
            Assert.True(WaitForComplete(Adapter, Sub() Adapter.GetFileHTTP(Server.Url, Filename)))
            Assert.IsType(Of DirectoryNotFoundException)(Adapter.Exceptions(0))
        End Using
    End Sub

    <Fact>
    Public Sub CompleteHandlerCanStartTheNextDownload()
        Using Server As New TestHttpServer(Encoding.ASCII.GetBytes("abc"))
            Dim Adapter As New HttpAdapter
            Dim Second As String = Path.GetTempFileName()
            Dim Chained As Exception = Nothing
            Dim Completed As Integer = 0
            ' The handler starts a second download from inside the first one's TransferComplete.
            ' Completed stops it from chaining again. The test passes only if GetFileHTTP can be
            ' called while that event is still being raised.
            AddHandler Adapter.TransferComplete, Sub(a As Boolean)
                                                     Completed += 1
                                                     If Completed > 1 Then Return
                                                     Try
                                                         Adapter.GetFileHTTP(Server.Url, Second)
                                                     Catch ex As Exception
                                                         Chained = ex
                                                     End Try
                                                 End Sub
            ' There is no form and no DoEvents here, so the event has to arrive without a message
            ' pump. The loop polls up to 100 times at 100 ms, ten seconds in all.
            Adapter.GetFileHTTP(Server.Url, Path.GetTempFileName())
            For Wait As Integer = 1 To 100
                If Chained IsNot Nothing OrElse Completed = 2 Then Exit For
                Thread.Sleep(100)
            Next
            Assert.Null(Chained)
            Assert.Equal("abc", File.ReadAllText(Second))
        End Using
    End Sub

    <Fact>
    Public Sub GetStringReturnsServedText()
        Using Server As New TestHttpServer(Encoding.UTF8.GetBytes("ready é"))
            ' The é only comes back intact if the adapter decodes the served bytes as UTF-8.
            Assert.Equal("ready é", New HttpAdapter().GetString(Server.Url))
        End Using
    End Sub

    <Fact>
    Public Sub CancelWithNothingRunningThrowsOrIsCollected()
        Dim Adapter As New HttpAdapter
        ' With nothing running, CancelTransfer throws by default. With AutoExceptionHandling on,
        ' the same message is added to Exceptions instead. ClearExceptions comes first so that
        ' index 0 is the new entry.
        Dim ex As Exception = Assert.Throws(Of Exception)(Sub() Adapter.CancelTransfer())
        Assert.Equal("There is no transfer in progress to Cancel.", ex.Message)

        Adapter.ClearExceptions()
        Adapter.AutoExceptionHandling = True
        Adapter.CancelTransfer()
        Assert.Equal("There is no transfer in progress to Cancel.", CType(Adapter.Exceptions(0), Exception).Message)
    End Sub

End Class
