Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Threading
Imports Microsoft.Win32

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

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
        Dim FromBytes As DataSet = CType(SerialAdapter.DeSerialize(SerialAdapter.Serialize(ItemList())), DataSet)
        Assert.Equal("a.dat", FromBytes.Tables(0).Rows(0).Item("SecureItemFileName"))
        Assert.True(IsDBNull(FromBytes.Tables(0).Rows(0).Item("SecureItemURL")))

        Dim Filename As String = Path.GetTempFileName()
        SerialAdapter.Serialize(ItemList(), Filename)
        Dim FromFile As DataSet = CType(SerialAdapter.DeSerialize(Filename), DataSet)
        Assert.Equal("a.dat", FromFile.Tables(0).Rows(0).Item("SecureItemFileName"))
        File.Delete(Filename)
    End Sub

End Class

Public Class RegistryAdapterTests

    Shared Sub New()
        TestRegistry.UseOwnFolder()
    End Sub

    <Fact>
    Public Sub SetGetDeleteValueAndTree()
        Const Key As String = "Software\CynoVanTests\Values"
        Dim Machine As RegistryAdapter.RegistrySection = RegistryAdapter.RegistrySection.LocalMachine
        Assert.Equal("none", RegistryAdapter.GetValue(Machine, "Software\CynoVanTests\Missing", "EXE Path", "none"))

        RegistryAdapter.SetValue(Machine, Key, "EXE Path", "/games/velmeno")
        RegistryAdapter.SetValue(Machine, Key, "Port", "DirectPlay")
        Assert.Equal("/games/velmeno", RegistryAdapter.GetValue(Machine, Key, "EXE Path", "none"))

        RegistryAdapter.DeleteValue(Machine, Key, "EXE Path")
        Assert.Equal("none", RegistryAdapter.GetValue(Machine, Key, "EXE Path", "none"))
        Assert.Equal("DirectPlay", RegistryAdapter.GetValue(Machine, Key, "Port"))

        RegistryAdapter.DeleteTree(Machine, "Software\CynoVanTests")
        Assert.Null(Registry.LocalMachine.OpenSubKey(Key))
        Assert.Equal("", RegistryAdapter.GetValue(Machine, Key, "Port"))
    End Sub

End Class

Public Class HttpAdapterTests

    <Fact>
    Public Sub GetFileHTTPWritesFileAndCountsAndRaisesComplete()
        Dim Body As Byte() = Encoding.ASCII.GetBytes(New String("x"c, 3000))
        Using Server As New TestHttpServer(Body)
            Dim Adapter As New HttpAdapter
            Dim Done As New ManualResetEvent(False)
            Dim Aborted As Boolean = True
            AddHandler Adapter.TransferComplete, Sub(a As Boolean)
                                                     Aborted = a
                                                     Done.Set()
                                                 End Sub
            Dim Filename As String = Path.GetTempFileName()
            Dim Min As New TextBox, Max As New TextBox
            Adapter.GetFileHTTP(Server.Url & "a.dat", Filename, Min, Max)

            Assert.True(Done.WaitOne(10000))
            Assert.False(Aborted)
            Assert.Equal(Body, File.ReadAllBytes(Filename))
            Assert.Equal("3000", Min.Text)
            Assert.Equal("3000", Max.Text)
            File.Delete(Filename)
        End Using
    End Sub

    <Fact>
    Public Sub GetStringReturnsServedText()
        Using Server As New TestHttpServer(Encoding.UTF8.GetBytes("ready é"))
            Assert.Equal("ready é", New HttpAdapter().GetString(Server.Url))
        End Using
    End Sub

    <Fact>
    Public Sub CancelWithNothingRunningThrowsOrIsCollected()
        Dim Adapter As New HttpAdapter
        Dim ex As Exception = Assert.Throws(Of Exception)(Sub() Adapter.CancelTransfer())
        Assert.Equal("There is no transfer in progress to Cancel.", ex.Message)

        Adapter.ClearExceptions()
        Adapter.AutoExceptionHandling = True
        Adapter.CancelTransfer()
        Assert.Equal("There is no transfer in progress to Cancel.", CType(Adapter.Exceptions(0), Exception).Message)
    End Sub

End Class
