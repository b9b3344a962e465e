Imports System.Threading
Imports System.IO
Imports System.Security.Cryptography


Public Class Form1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Private WithEvents Updater As New HttpAdapter

    Private SecureItemList As DataSet
    Private UpdateAll As Boolean = False
    Private BetaMode As Boolean = False
    Private AllegRegistryKey As String = ""

    ' Update the heading label
    Private Delegate Sub UpdateProgressCallback(ByVal Message As String)
    Private Delegate Sub UpdateBytesCallback(ByVal Message As String)
    Private Delegate Sub UpdateProgressBarCallback(ByVal Min As Integer, ByVal Max As Integer, ByVal Value As Integer)

#Region " Form Logic "

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Initialize some stuff
        UpdateProgress("Initializing...")
        UpdateBytes("")
        UpdateProgressBar(0, 0, 0)

        ' Look at the command line to see if we are in beta mode, or if the user forced all updates
        Dim CommandLine As String = Command()
        If CommandLine.IndexOf("-all") > -1 Then
            UpdateAll = True
        End If

        If CommandLine.IndexOf("-beta") > -1 Then
            BetaMode = True
            AllegRegistryKey = "Software\Microsoft\Microsoft Games\Allegiance\1.1"
            UpdateProgress("Running in BETA MODE...")
        Else
            BetaMode = False
            AllegRegistryKey = "Software\Microsoft\Microsoft Games\Allegiance\1.0"
        End If

        ' Show and refresh before we initiate any file downloads
        Me.Show()
        Me.Refresh()
        Thread.Sleep(2000)

        ' Retrieve new stuff if necessary
        InitUpdate()

    End Sub

#End Region

#Region " Begin Updates "

    Private Sub InitUpdate()
        ' Retrieve a list of files to be updated.

        Dim ResultCode As Integer
        Dim SecureItems As String
        Dim objVELMENO As VELMENO.VELMENO = CreateWebService()

        SecureItemList = New DataSet
        SecureItems = ""

        ResultCode = objVELMENO.SecureList(SecureItems)

        ' 0 = OK; 1 = Other Error; 2 = Error Due to Protection Module
        Select Case ResultCode
            Case 2
                ' Probably ddos or brute force attach, show message and close client
                Halt("VELMENO Protection Tripped.  Will automatically unlock in 15 minutes.")

            Case 1
                ' unknown error
                Halt("Unable to retrieve items list.")

            Case 0
                ' Good Stuff

            Case Else
                ' Unknown Response Code
                Halt("Unable to retrieve items list.")

        End Select

        ' Turn the string back into the dataset
        SecureItemList = CType(SerialAdapter.DeSerialize(SerialAdapter.StringToBytes(SecureItems)), DataSet)

        ' Get the next update, if there is one
        ContinueUpdate()
    End Sub

    Private Sub GetUpdates()

        ' Get the next item to be updated
        Dim EXEPath As String = RegistryAdapter.GetValue(RegistryAdapter.RegistrySection.LocalMachine, AllegRegistryKey, "EXE Path", "")
        Dim ArtPath As String = RegistryAdapter.GetValue(RegistryAdapter.RegistrySection.LocalMachine, AllegRegistryKey, "ArtPath", "")
        If Not EXEPath.EndsWith("\") Then EXEPath += "\"
        If Not ArtPath.EndsWith("\") Then ArtPath += "\"
        Dim ArtPathDev As String = ArtPath & "dev\"
        If Not Directory.Exists(EXEPath) Then Directory.CreateDirectory(EXEPath)
        If Not Directory.Exists(ArtPath) Then Directory.CreateDirectory(ArtPath)
        If Not Directory.Exists(ArtPathDev) Then Directory.CreateDirectory(ArtPathDev)

        ' First make sure we have the file name and path
        Dim strFilename As String = SecureItemList.Tables(0).Rows(0).Item("SecureItemFileName")
        Dim strPath As String = ""
        If SecureItemList.Tables(0).Rows(0).Item("SecureItemPath") = "\" Then strPath = EXEPath & strFilename
        If SecureItemList.Tables(0).Rows(0).Item("SecureItemPath") = "\artwork" Then strPath = ArtPath & strFilename
        If SecureItemList.Tables(0).Rows(0).Item("SecureItemPath") = "\artwork\dev" Then strPath = ArtPathDev & strFilename

        ' Now get the hash and the required statuses of the item
        Dim strHash As String = SecureItemList.Tables(0).Rows(0).Item("SecureItemHash")
        Dim strRequired As String = SecureItemList.Tables(0).Rows(0).Item("SecureItemRequired")
        Dim strSource As String = ""

        ' Now retrieve the item's normal source if it has one
        If Not IsDBNull(SecureItemList.Tables(0).Rows(0).Item("SecureItemURL")) Then
            strSource = SecureItemList.Tables(0).Rows(0).Item("SecureItemURL")
        End If

        ' Retrieve beta overwrite source if it has one
        If Not IsDBNull(SecureItemList.Tables(0).Rows(0).Item("SecureItemBetaFlag")) Then
            ' Skip non-beta files when in beta mode
            If BetaMode Then
                If SecureItemList.Tables(0).Rows(0).Item("SecureItemBetaFlag") = "N" Then
                    strSource = ""
                End If
            Else
                ' Mark the beta file as not required when not in beta mode
                If SecureItemList.Tables(0).Rows(0).Item("SecureItemBetaFlag") = "Y" Then
                    strSource = ""
                End If
            End If
        End If

        ' Initialize a boolean to track transfers
        Dim Transfered As Boolean = False

        ' At this point:  If full update: all source will have a value
        ' but if not all files but just the required files: only require files
        ' should have values for sources, the others should be blank
        If strSource <> "" AndAlso (strRequired = "Y" Or UpdateAll = True) Then
            UpdateProgress("Updating " & strFilename)

            ' First check to see if the file should be verified before updating
            Dim NewFile As Boolean = False
            If strFilename.EndsWith(".new") Then
                NewFile = True
                strFilename = strFilename.Substring(0, strFilename.Length - 4)
                strPath = strPath.Substring(0, strPath.Length - 4)
            End If

            ' Check the file
            Try
                If strHash = Hash(strPath) Then
                    UpdateProgress("File " & strFilename & " is current.")
                    strFilename = ""
                End If
            Catch ex As Exception
                UpdateProgress(strFilename & " could not be hashed and will be redownloaded.")
            End Try

            ' Download the update if necessary
            If strFilename <> "" Then

                If NewFile Then
                    strFilename &= ".new"
                    strPath &= ".new"
                End If

                'If a download is necessary, check to see if the file is still there
                Dim c As Integer = 0
                Do While File.Exists(strPath) And c < 10
                    Try
                        c += 1
                        UpdateProgress("Trying to delete " & strFilename & ", attempt " & c.ToString)
                        Thread.Sleep(1000)
                        File.Delete(strPath)
                        UpdateProgress(strFilename & " deleted ")
                    Catch ex As Exception
                        Halt("Unable to delete file: " & strFilename)
                    End Try
                Loop

                ' --------- Begin file download
                Try
                    UpdateProgress("Downloading " & strFilename)
                    Transfered = True
                    Updater.GetFileHTTP(strSource, strPath, txtMin, txtMax)

                Catch ex As Exception
                    Transfered = False
                    UpdateProgress("Unable to retrieve file.  Skipping...")
                End Try
                ' --------- End file download
            End If

        End If

        ' Remove the current item from the list
        SecureItemList.Tables(0).Rows(0).Delete()
        SecureItemList.Tables(0).AcceptChanges()
        SecureItemList.AcceptChanges()

        ' Continue the loop if no download was started
        If Not Transfered Then
            Call ContinueUpdate()
        End If

    End Sub

    Private Sub UpdateComplete(ByVal Cancel As Boolean) Handles Updater.TransferComplete
        ' Continue the loop if a file download just completed or failed (its exception collected), not when it was cancelled
        If Cancel And Updater.Exceptions.Count = 0 Then Exit Sub
        Updater = New HttpAdapter
        Call ContinueUpdate()

    End Sub

    Private Sub ContinueUpdate()

        ' End the loop if necessary, otherwise, get another item to update
        If SecureItemList.Tables(0).Rows.Count = 0 Then
            UpdateProgress("Update Complete.")
            UpdateBytes("")
            StartVELMENO()
        Else
            ' End of update item, start next item
            UpdateProgress("Getting next update...")
            UpdateBytes("")
            GetUpdates()
        End If

    End Sub

    Private Sub StartVELMENO()
        ' All updates, start client
        Try
            Dim ASGSEXE As String = RegistryAdapter.GetValue(RegistryAdapter.RegistrySection.LocalMachine, AllegRegistryKey, "EXE Path", "")
            If Not ASGSEXE.EndsWith("\") Then ASGSEXE += "\"
            ASGSEXE += "VELMENOClient.exe"
            If BetaMode Then
                ASGSEXE += " -beta"
            End If
            Shell(ASGSEXE, AppWinStyle.NormalFocus, False)

        Catch ex As Exception
            Halt("Unable to launch VELMENO Client.")

        Finally
            End

        End Try
    End Sub

    Private Sub UpdateProgress(ByVal Message As String)
        If Me.InvokeRequired = True Then
            Dim d As New UpdateProgressCallback(AddressOf UpdateProgress)
            Me.Invoke(d, New Object() {Message})
        Else
            'Update the progress message
            lblProgress.Text = Message
            lblProgress.Refresh()
        End If
    End Sub

    Private Sub UpdateBytes(ByVal Message As String)
        If Me.InvokeRequired = True Then
            Dim d As New UpdateBytesCallback(AddressOf UpdateBytes)
            Me.Invoke(d, New Object() {Message})
        Else
            'Update the byte info
            lblBytes.Text = Message
            lblBytes.Refresh()
        End If
    End Sub

    Private Sub UpdateProgressBar(ByVal Min As Integer, ByVal Max As Integer, ByVal Value As Integer)
        If Me.InvokeRequired = True Then
            Dim d As New UpdateProgressBarCallback(AddressOf UpdateProgressBar)
            Me.Invoke(d, New Object() {Min, Max, Value})
        Else
            If Min > -1 Then pgProgress.Minimum = Min
            If Max > -1 Then pgProgress.Maximum = Max
            If Value > -1 Then pgProgress.Value = Value
        End If
    End Sub

#End Region

#Region " Soft Wait Timers "

    Private Sub txtMin_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMin.TextChanged
        ' When this changes, update the bytes received stats
        UpdateBytes(txtMin.Text & " of " & txtMax.Text & " received.")
        UpdateProgressBar(-1, -1, CType(txtMin.Text, Integer))

    End Sub

    Private Sub txtMax_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMax.TextChanged
        ' When this changes, update the bytes max to receive
        UpdateProgressBar(-1, CType(txtMax.Text, Integer), -1)

    End Sub

    Private Sub Form1_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Stop any downloads if we are closing the form
        'This is clunky: this is here because sometimes the thread acts up.
        'it should finish and exit when its called to cancel
        On Error Resume Next

        e.Cancel = True
        Updater.CancelTransfer()
        End

    End Sub

#End Region

#Region " Web Service "
    Private Function CreateWebService() As VELMENO.VELMENO
        ' Returns a reference to an initialized web service
        Dim VELMENOPort As String

        VELMENOPort = RegistryAdapter.GetValue(RegistryAdapter.RegistrySection.LocalMachine, "Software\Microsoft\Microsoft Games\Allegiance\1.0\VELMENO\2.0", "Port", "")

        Dim objVELMENO As New VELMENO.VELMENO
        If VELMENOPort = "DirectPlay" Then
            objVELMENO.Url = "http://updates.example:2369/velmeno/velmeno.asmx"
        Else
            ' Default port
            objVELMENO.Url = "http://updates.example/velmeno/velmeno.asmx"
        End If

        Return objVELMENO

    End Function


#End Region

#Region " File Hash Function "

    Private Function Hash(ByVal Filename As String) As String
        ' Hash a file

        'declare variables
        Dim strHash As String = ""

        ' Check the file exists
        If Not File.Exists(Filename) Then
            Return ""
        End If

        'declare file stream variable
        Dim fsFile As New FileStream(Filename, FileMode.Open, FileAccess.Read)

        'declare hash variables
        Dim cspMD5 As New MD5CryptoServiceProvider
        Dim bytHash() As Byte

        'create hash value from file, then close file stream
        Try
            bytHash = cspMD5.ComputeHash(fsFile)
        Finally
            fsFile.Close()
        End Try

        For Each bytTemp As Byte In bytHash
            strHash &= bytTemp.ToString("X")
        Next

        'return value
        Return strHash

    End Function


#End Region

    Private Sub Halt(ByVal Message As String)
        ' Show a message and end the client
        MessageBox.Show(Message, "VELMENO Update", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End
    End Sub

End Class
