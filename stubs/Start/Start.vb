' The start command with the stand-ins: dotnet run --project stubs/Start -- [-directplay] [-all] [-beta]
' Sets up the game's install stand-in in ./velmeno of the current folder (registry in
' ./velmeno/registry), starts the update service stand-in on port 80 (2369 with -directplay, which
' also writes Port = DirectPlay), runs the updater with the other arguments, and stops the service
' when the updater ends.
Imports System.IO

Public Module Start

    Public Function Main(ByVal Args As String()) As Integer
        Dim Root As String = Path.Combine(Environment.CurrentDirectory, "velmeno")
        If Environment.GetEnvironmentVariable("MONO_REGISTRY_PATH") Is Nothing Then
            Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Root, "registry"))
        End If
        Dim DirectPlay As Boolean = Array.IndexOf(Args, "-directplay") > -1
        Dim Port As Integer = If(DirectPlay, 2369, 80)
        Dim UpdaterArgs As String = String.Join(" ", Array.FindAll(Args, Function(Arg) Arg <> "-directplay"))

        GameInstall.Install(Root, DirectPlay)
        GameInstall.PointServiceNameHere()
        Dim Service As New UpdateService(UpdateService.DefaultDataFolder())
        Service.Start(Port)
        Console.WriteLine("Game folder: " & Path.Combine(Root, "game") & "; update service stand-in on port " & Port)

        Dim Updater As Process = GameInstall.StartUpdater(UpdaterArgs)
        Updater.WaitForExit()
        Service.Stop()
        Console.WriteLine("Updater ended with code " & Updater.ExitCode)
        Return Updater.ExitCode
    End Function

End Module
