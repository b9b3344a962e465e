Imports System.IO
Imports System.Threading
Imports System.Web.Services.Protocols
Imports CynoVan.Stubs

' The proxy VELMENO.VELMENO, its Url set to the update service stand-in on this machine.
Public Class ProxyTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets a fresh service with no tickets
    ''' or votes from another test. The CollectionBehavior attribute in this assembly runs tests one
    ''' at a time, so only one service listens on 2369 at once.
    ''' </summary>
    Private ReadOnly Service As New UpdateService(UpdateService.DefaultDataFolder())
    ''' <summary>
    ''' The URL uses updates.example, which PointServiceNameHere maps to 127.0.0.1. Its port must
    ''' match the one passed to Service.Start.
    ''' </summary>
    Private ReadOnly Proxy As New VELMENO.VELMENO With {.Url = "http://updates.example:2369/velmeno/velmeno.asmx"}

    ''' <summary>
    ''' Runs once before the first test and appends to /etc/hosts only if no line already names
    ''' updates.example, so it needs write access to that file.
    ''' </summary>
    Shared Sub New()
        GameInstall.PointServiceNameHere()
    End Sub

    Public Sub New()
        Service.Start(2369)
    End Sub

    ''' <summary>
    ''' Closing the listener frees port 2369 for the next test's service.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Service.Stop()
    End Sub

    ''' <summary>
    ''' The service reads only the callsign and password; the four fixed arguments do not change its
    ''' answer. The result is the ticket, or "" on a refusal.
    ''' </summary>
    Private Function SignIn(ByVal Callsign As String, ByVal Password As String, Optional ByRef ActualCallsign As String = Nothing) As String
        Dim Ticket As String = Nothing, GeneratedPassword As String = Nothing
        Proxy.Authenticate(Callsign, Password, "key", "guid", "machine", "passkey", ActualCallsign, GeneratedPassword, Ticket)
        Return Ticket
    End Function

    <Fact>
    Public Sub SignInCheckAndSignOut()
        Dim ActualCallsign As String = Nothing
        ' The callsign matches in any case, and ActualCallsign gives the spelling stored in
        ' accounts.txt. The password must match exactly, so the sign-in with "Anchors-Aweigh"
        ' below is refused with 1 and an empty ticket.
        Dim Ticket As String = SignIn("aDMIRAL", "anchors-aweigh", ActualCallsign)
        Assert.Equal("Admiral", ActualCallsign)
        Assert.Equal(0, Proxy.IsAuthenticated(Ticket))
        Assert.Equal(0, Proxy.Logout(Ticket))
        Assert.Equal(1, Proxy.IsAuthenticated(Ticket))
        ' The ticket is already gone, so a second Logout gives 1.
        Assert.Equal(1, Proxy.Logout(Ticket))

        Dim GeneratedPassword As String = Nothing
        Assert.Equal(1, Proxy.Authenticate("Admiral", "Anchors-Aweigh", "", "", "", "", ActualCallsign, GeneratedPassword, Ticket))
        Assert.Equal("", Ticket)
    End Sub

    <Fact>
    Public Sub MessagesForLiveTicketOnly()
        Dim Ticket As String = SignIn("Pelican", "feathers")
        Dim Messages As String = Nothing
        ' The expected Messages is a single line with no line feed, so Pelican must have exactly
        ' one record in messages.txt.
        Assert.Equal(0, Proxy.GetMessages(Ticket, Messages))
        Assert.Equal("Your squad invitation is waiting.", Messages)

        Proxy.Logout(Ticket)
        Assert.Equal(1, Proxy.GetMessages(Ticket, Messages))
        Assert.Equal("", Messages)
    End Sub

    <Fact>
    Public Sub FeedbackListAndFeedbackGiven()
        ' The list is every callsign in accounts.txt, in file order, joined by line feeds. The
        ' GUID in Feedback makes Contains match this run's line, because feedback.txt keeps lines
        ' from earlier runs.
        Assert.Equal({"Admiral", "Pelican"}, Proxy.GetFeedbackPlayersList().Split(ControlChars.Lf))
        Dim Ticket As String = SignIn("Admiral", "anchors-aweigh")
        Dim Feedback As String = "Flew well " & Guid.NewGuid().ToString()
        Proxy.ProvidePlayerFeedback(Ticket, "pelican", Feedback)
        Assert.Contains("Admiral on Pelican: " & Feedback, File.ReadAllText(Path.Combine(UpdateService.DefaultDataFolder(), "feedback.txt")))

        ' An unknown player and an unsigned ticket both make Perform throw. The service answers
        ' with a SOAP fault, which the proxy raises as SoapException.
        Assert.Throws(Of SoapException)(Sub() Proxy.ProvidePlayerFeedback(Ticket, "Nobody", "?"))
        Assert.Throws(Of SoapException)(Sub() Proxy.ProvidePlayerFeedback("dead ticket", "Pelican", "?"))
    End Sub

    <Fact>
    Public Sub PollsReadAndVoteCounted()
        Dim Ticket As String = SignIn("Admiral", "anchors-aweigh")
        Dim Polls As String = Nothing
        Assert.Equal(0, Proxy.GetPolls(Ticket, Polls))
        ' Every count is 0 because the votes dictionary belongs to this test's new service.
        Assert.Equal("1" & vbTab & "Next map?" & vbTab & "Nebula=0" & vbTab & "Asteroids=0" & vbLf & "2" & vbTab & "More beta weekends?" & vbTab & "Yes=0" & vbTab & "No=0", Polls)

        Proxy.SavePollVote(Ticket, "2", "Yes")
        Proxy.GetPolls(Ticket, Polls)
        Assert.Contains("Yes=1" & vbTab & "No=0", Polls)

        Assert.Throws(Of SoapException)(Sub() Proxy.SavePollVote(Ticket, "9", "Yes"))
        ' Options are searched only from the third field on, and poll 1's options are Nebula and
        ' Asteroids. So Yes is refused there and answered with a fault.
        Assert.Throws(Of SoapException)(Sub() Proxy.SavePollVote(Ticket, "1", "Yes"))
        ' A dead ticket gives status 1, not a fault.
        Assert.Equal(1, Proxy.GetPolls("dead ticket", Polls))
    End Sub

    <Fact>
    Public Sub ClientVersionAndUpdates()
        Assert.Equal(1024, Proxy.GetClientVersion())
        Dim Items As DataSet = CType(SerialAdapter.DeSerialize(SerialAdapter.StringToBytes(Proxy.GetClientUpdates())), DataSet)
        ' The row count is the number of records in items.txt. The URL carries the request's Host
        ' header, port included.
        Assert.Equal(8, Items.Tables(0).Rows.Count)
        Assert.Equal("VELMENO.dat", Items.Tables(0).Rows(0).Item("SecureItemFileName"))
        Assert.Equal("http://updates.example:2369/files/VELMENO.dat", Items.Tables(0).Rows(0).Item("SecureItemURL"))
    End Sub

    <Fact>
    Public Sub BeginEndGivesOutputsAndAsyncRaisesCompleted()
        Dim ActualCallsign As String = Nothing, GeneratedPassword As String = Nothing, Ticket As String = Nothing
        ' No callback or state is passed. EndAuthenticate waits for the reply and fills the ByRef
        ' outputs, and the ticket it returns is then used for GetMessagesAsync.
        Dim Pending As IAsyncResult = Proxy.BeginAuthenticate("pelican", "feathers", "", "", "", "", Nothing, Nothing)
        Assert.Equal(0, Proxy.EndAuthenticate(Pending, ActualCallsign, GeneratedPassword, Ticket))
        Assert.Equal("Pelican", ActualCallsign)

        Dim Done As New ManualResetEvent(False)
        Dim Completed As VELMENO.GetMessagesCompletedEventArgs = Nothing
        AddHandler Proxy.GetMessagesCompleted, Sub(sender, e)
                                                   Completed = e
                                                   Done.Set()
                                               End Sub
        Proxy.GetMessagesAsync(Ticket)
        ' The test waits up to ten seconds for the Completed handler to set Done before it reads
        ' the results.
        Assert.True(Done.WaitOne(10000))
        Assert.Equal(0, Completed.Result)
        Assert.Equal("Your squad invitation is waiting.", Completed.Messages)
    End Sub

End Class
