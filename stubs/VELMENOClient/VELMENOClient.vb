' Stand-in for the game client VELMENOClient.exe, which the updater starts from EXE Path when it is
' done. It is not the game: it adds a line with the arguments it got to VELMENOClient.log beside
' itself, prints it, and exits.
Imports System.IO

Module VELMENOClient

    Sub Main(ByVal Args As String())
        Dim Line As String = "VELMENOClient started with arguments: " & String.Join(" ", Args)
        ' The updater names the program with a \ before its file name, which Mono maps but keeps in the path.
        Dim Folder As String = Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly().Location.Replace("\"c, Path.DirectorySeparatorChar))
        File.AppendAllText(Path.Combine(Folder, "VELMENOClient.log"), Line & Environment.NewLine)
        Console.WriteLine(Line)
    End Sub

End Module
