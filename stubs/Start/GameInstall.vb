' Stand-in for the game's install: a game folder holding the client stand-in, and the registry
' values that the updater reads. Also starts the updater the way a user does, with Mono.
Imports System.IO
Imports Microsoft.Win32

Public Module GameInstall

    Public Const GameKey As String = "Software\Microsoft\Microsoft Games\Allegiance\"

    Private Function BesideMe(ByVal Name As String) As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Name)
    End Function

    ' Lays out Root/game (release, key 1.0) and Root/beta (key 1.1), each with its artwork folder
    ' and the client stand-in, and writes the registry values; Port = DirectPlay only
    ' when asked. The registry lives under MONO_REGISTRY_PATH, which the caller sets.
    Public Sub Install(ByVal Root As String, ByVal DirectPlay As Boolean)
        For Each Version As String In New String() {"1.0", "1.1"}
            Dim ExePath As String = Path.Combine(Root, If(Version = "1.0", "game", "beta"))
            Directory.CreateDirectory(ExePath)
            Using Key As RegistryKey = Registry.LocalMachine.CreateSubKey(GameKey & Version)
                Key.SetValue("EXE Path", ExePath)
                Key.SetValue("ArtPath", Path.Combine(ExePath, "artwork"))
                Key.Flush()
            End Using
            File.Copy(BesideMe("VELMENOClient.exe"), Path.Combine(ExePath, "VELMENOClient.exe"), True)
        Next
        Using Key As RegistryKey = Registry.LocalMachine.CreateSubKey(GameKey & "1.0\VELMENO\2.0")
            If DirectPlay Then Key.SetValue("Port", "DirectPlay") Else Key.DeleteValue("Port", False)
            Key.Flush()
        End Using
    End Sub

    ' The updater asks updates.example: a line in /etc/hosts points it at this machine.
    Public Sub PointServiceNameHere()
        Const Hosts As String = "/etc/hosts"
        For Each Line As String In File.ReadAllLines(Hosts)
            If Array.IndexOf(Line.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries), "updates.example") > 0 Then Return
        Next
        File.AppendAllText(Hosts, "127.0.0.1 updates.example" & Environment.NewLine)
    End Sub

    ' Starts CynoVan.exe with Mono and MONO_IOMAP=all, under xvfb-run when there is no display.
    Public Function StartUpdater(ByVal Arguments As String) As Process
        Dim Updater As String = """" & BesideMe("CynoVan.exe") & """ " & Arguments
        Dim Info As ProcessStartInfo
        If String.IsNullOrEmpty(Environment.GetEnvironmentVariable("DISPLAY")) Then
            Info = New ProcessStartInfo("xvfb-run", "-a mono " & Updater)
        Else
            Info = New ProcessStartInfo("mono", Updater)
        End If
        Info.UseShellExecute = False
        Info.EnvironmentVariables("MONO_IOMAP") = "all"
        Return Process.Start(Info)
    End Function

End Module
