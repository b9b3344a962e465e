Imports System.IO
Imports CynoVan.Stubs

' The updater run as a user runs it: CynoVan.exe in its own mono process on the tests' display,
' against the update service stand-in on this machine and a new game install stand-in.
Public Class UpdaterTests
    Implements IDisposable

    ''' <summary>
    ''' AssertServed compares against files in this folder, so its checks only hold for runs that
    ''' use the default data folder.
    ''' </summary>
    Private Shared ReadOnly Served As String = Path.Combine(UpdateService.DefaultDataFolder(), "files")
    ''' <summary>
    ''' xUnit creates a new instance for each test, so each test gets a fresh game root, which
    ''' Dispose removes.
    ''' </summary>
    Private ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "cynovan-game-" & Guid.NewGuid().ToString("N"))

    ''' <summary>
    ''' Runs once before the first test of the class, so the registry variable is set before any
    ''' updater process starts and inherits it.
    ''' </summary>
    Shared Sub New()
        TestRegistry.UseOwnFolder()
        GameInstall.PointServiceNameHere()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' A test that fails before installing leaves no folder behind, hence the existence check.
        If Directory.Exists(Root) Then Directory.Delete(Root, True)
    End Sub

    ''' <summary>
    ''' Installs the game, starts the service, starts the updater, lets the caller act on the
    ''' running process, then waits up to 90 seconds before killing it. The service is stopped in
    ''' Finally, so a failing WhileRunning assertion still releases the port before the exception
    ''' reaches the test.
    ''' </summary>
    Private Function Run(ByVal Arguments As String, Optional ByVal DirectPlay As Boolean = False, Optional ByVal DataFolder As String = Nothing, Optional ByVal WhileRunning As Action(Of Process) = Nothing) As Process
        GameInstall.Install(Root, DirectPlay)
        Dim Service As New UpdateService(If(DataFolder, UpdateService.DefaultDataFolder()))
        ' A DirectPlay install is served on 2369; every other run is served on 80.
        Service.Start(If(DirectPlay, 2369, 80))
        Dim Updater As Process = GameInstall.StartUpdater(Arguments)
        Try
            If WhileRunning IsNot Nothing Then WhileRunning(Updater)
            If Not Updater.WaitForExit(90000) Then Updater.Kill()
        Finally
            Service.Stop()
        End Try
        Return Updater
    End Function

    Private Function GameFile(ByVal ParamArray Parts As String()) As String
        ' For example, GameFile("game", "artwork", "hull.art") gives Root/game/artwork/hull.art.
        Return Path.Combine(Root, Path.Combine(Parts))
    End Function

    Private Sub AssertServed(ByVal Name As String, ByVal ParamArray Landed As String())
        ' xUnit compares the two arrays element by element, so the landed file must match the
        ' served file byte for byte.
        Assert.Equal(File.ReadAllBytes(Path.Combine(Served, Name)), File.ReadAllBytes(GameFile(Landed)))
    End Sub

    ''' <summary>
    ''' Polls 100 times at 200 ms, about 20 seconds, because the client may write its log after the
    ''' updater has exited. It returns Nothing when no log appears, which tests expecting no client
    ''' start assert.
    ''' </summary>
    Private Function ClientLog(Optional ByVal Folder As String = "game") As String
        Dim Log As String = GameFile(Folder, "VELMENOClient.log")
        For Wait As Integer = 1 To 100
            If File.Exists(Log) Then Return File.ReadAllText(Log)
            Threading.Thread.Sleep(200)
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub PlainRunOnPort80BringsRequiredItemsAndStartsClient()
        ' Required items land under game, the config arrives as config.ini.new without creating
        ' config.ini, and items that are not required, beta-only, or without a URL stay absent.
        Assert.Equal(0, Run("").ExitCode)
        AssertServed("VELMENO.dat", "game", "VELMENO.dat")
        AssertServed("hull.art", "game", "artwork", "hull.art")
        AssertServed("debug.art", "game", "artwork", "dev", "debug.art")
        AssertServed("config.ini.new", "game", "config.ini.new")
        AssertServed("release.art", "game", "artwork", "release.art")
        Assert.False(File.Exists(GameFile("game", "config.ini")))
        Assert.False(File.Exists(GameFile("game", "artwork", "extras.art")), "not required")
        Assert.False(File.Exists(GameFile("game", "artwork", "beta.art")), "beta only")
        Assert.False(File.Exists(GameFile("game", "readme.txt")), "no URL")
        Assert.False(File.Exists(GameFile("beta", "VELMENO.dat")))
        ' The log line ends right after the colon because a plain run passes the client no
        ' arguments.
        Assert.Equal("VELMENOClient started with arguments: " & Environment.NewLine, ClientLog())
    End Sub

    <Fact>
    Public Sub SecondRunKeepsCurrentFilesAndReplacesOthers()
        Run("")
        ' The old write time marks the file, so any rewrite by the second run would change it.
        Dim Kept As New DateTime(2001, 1, 1)
        File.SetLastWriteTime(GameFile("game", "VELMENO.dat"), Kept)
        ' The changed content no longer matches the served copy, so the second run must replace
        ' it.
        File.WriteAllText(GameFile("game", "artwork", "hull.art"), "stale")
        ' Once config.ini is present, the second run must not bring config.ini.new again.
        File.Move(GameFile("game", "config.ini.new"), GameFile("game", "config.ini"))

        Assert.Equal(0, Run("").ExitCode)
        Assert.Equal(Kept, File.GetLastWriteTime(GameFile("game", "VELMENO.dat")))
        AssertServed("hull.art", "game", "artwork", "hull.art")
        Assert.False(File.Exists(GameFile("game", "config.ini.new")), "config.ini is current")
    End Sub

    <Fact>
    Public Sub FailedDownloadIsSkippedAndUpdateGoesOn()
        ' A directory at the file's path makes that one download fail. The rest of the update must
        ' still land and the client must still start.
        Directory.CreateDirectory(GameFile("game", "VELMENO.dat"))
        Assert.Equal(0, Run("").ExitCode)
        AssertServed("hull.art", "game", "artwork", "hull.art")
        Assert.Equal("VELMENOClient started with arguments: " & Environment.NewLine, ClientLog())
    End Sub

    <Fact>
    Public Sub AllOnDirectPlayPortAlsoBringsItemsNotRequired()
        ' With -all on the DirectPlay port, items that are not required, such as extras.art, also
        ' land.
        Assert.Equal(0, Run("-all", DirectPlay:=True).ExitCode)
        AssertServed("extras.art", "game", "artwork", "extras.art")
        AssertServed("VELMENO.dat", "game", "VELMENO.dat")
        Assert.False(File.Exists(GameFile("game", "readme.txt")), "no URL")
    End Sub

    <Fact>
    Public Sub BetaUsesBetaPathsAndFlagsAndStartsClientWithBeta()
        ' With -beta, files go under beta instead of game, release.art is skipped, and the client
        ' receives -beta.
        Assert.Equal(0, Run("-beta").ExitCode)
        AssertServed("beta.art", "beta", "artwork", "beta.art")
        AssertServed("debug.art", "beta", "artwork", "dev", "debug.art")
        Assert.False(File.Exists(GameFile("beta", "artwork", "release.art")), "flagged N")
        Assert.False(File.Exists(GameFile("game", "VELMENO.dat")))
        Assert.Equal("VELMENOClient started with arguments: -beta" & Environment.NewLine, ClientLog("beta"))
        Assert.False(File.Exists(GameFile("game", "VELMENOClient.log")))
    End Sub

    <Fact>
    Public Sub UnreadableListShowsMessageAndEnds()
        ' The data folder is freshly created and empty, so the service has no item list to serve.
        Dim NoData As String = Directory.CreateDirectory(GameFile("no-data")).FullName
        Dim Updater As Process = Run("", DataFolder:=NoData, WhileRunning:=Sub(Running)
                                                                              Dim Windows As String() = {}
                                                                              For Wait As Integer = 1 To 100
                                                                                  ' Polls for about 20 seconds until exactly two
                                                                                  ' windows match the title. The second match is then
                                                                                  ' closed while the updater is still running.
                                                                                  Windows = TestDisplay.FindWindows("VELMENO Update")
                                                                                  If Windows.Length = 2 Then Exit For
                                                                                  Threading.Thread.Sleep(200)
                                                                              Next
                                                                              Assert.False(Running.HasExited)
                                                                              TestDisplay.CloseWindow(Windows(1))
                                                                          End Sub)
        ' After the window closes, the updater ends without downloading anything and without
        ' starting the client.
        Assert.True(Updater.HasExited)
        Assert.False(File.Exists(GameFile("game", "VELMENO.dat")))
        Assert.Null(ClientLog())
    End Sub

    <Fact>
    Public Sub ClosingDuringDownloadCancelsAndEnds()
        Dim Data As String = Directory.CreateDirectory(GameFile("big-data", "files")).Parent.FullName
        ' New Byte(30000000) holds 30,000,001 zero bytes, enough that the download is still
        ' running when the window closes.
        File.WriteAllBytes(Path.Combine(Data, "files", "big.dat"), New Byte(30000000) {})
        ' A single tab-separated item line makes big.dat the only item, which the test expects at
        ' game/big.dat.
        File.WriteAllText(Path.Combine(Data, "items.txt"), "big.dat" & ControlChars.Tab & "\" & ControlChars.Tab & "Y" & ControlChars.Tab & "-")
        Dim Download As String = GameFile("game", "big.dat")
        Dim Updater As Process = Run("", DataFolder:=Data, WhileRunning:=Sub(Running)
                                                                             For Wait As Integer = 1 To 100
                                                                                 ' Waits until the partial file holds at least one
                                                                                 ' byte, so the close arrives mid-download.
                                                                                 If File.Exists(Download) AndAlso New FileInfo(Download).Length > 0 Then Exit For
                                                                                 Threading.Thread.Sleep(200)
                                                                             Next
                                                                             TestDisplay.CloseWindow(TestDisplay.FindWindows("VELMENO Update")(0))
                                                                             ' The updater must end within 20 seconds of its
                                                                             ' window being asked to close.
                                                                             Assert.True(Running.WaitForExit(20000))
                                                                         End Sub)
        ' A length from 1 to 30,000,000 means the download was cut short of its full 30,000,001
        ' bytes.
        Assert.InRange(New FileInfo(Download).Length, 1, 30000000)
        ' No client log appears, because a cancelled update does not start the client.
        Assert.Null(ClientLog())
    End Sub

End Class
