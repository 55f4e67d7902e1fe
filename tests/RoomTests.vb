Imports System.Reflection

''' <summary>Talking in a room with another user, played by the test: messages, away, the people list, private chat.</summary>
Public Class RoomTests
    Implements IClassFixture(Of StandIn)

    Private ReadOnly Server As StandIn

    Public Sub New(ByVal server As StandIn)
        Me.Server = server
    End Sub

    ''' <summary>
    ''' Starts the form as "alice" with settings pointing at the shared server, a fresh client port
    ''' and the given room, then runs Enter before the test's steps. The "bob" peer is disposed once
    ''' Run returns, so every exchange with it has to happen inside steps.
    ''' </summary>
    Private Sub InRoom(ByVal room As String, ByVal steps As Action(Of Form1, Peer))
        Using peer As New Peer("bob")
            Run(SettingsXml(Server.UdpPort, FreePort(), "alice", room:=room),
                Sub(f)
                    Enter(f, Server, peer, room)
                    steps(f, peer)
                End Sub)
        End Using
    End Sub

    ''' <summary>
    ''' Selects the people-list entry keyed by the nick. The tests call this right before a
    ''' people-list menu item, which then acts on the selected user.
    ''' </summary>
    Private Shared Sub Choose(ByVal f As Form1, ByVal nick As String)
        f.lstPeople.Items(nick).Selected = True
    End Sub

    <Fact>
    Public Sub PublicMessagesReachEveryoneAndEmptyOnesAreNotSent()
        InRoom("Pub", Sub(f, peer)
                          ' A send box holding only a line break must produce no packet. Receive
                          ' with a short wait returns Nothing here, which is what the next line
                          ' checks.
                          f.txtSend.Text = vbCrLf
                          f.btnSend.PerformClick()
                          Assert.Null(peer.Receive("PublicMessage", 1))
                          f.txtSend.Text = "héllo" & vbCrLf
                          f.btnSend.PerformClick()
                          ' The trailing vbCrLf is not part of the message the peer gets, and the
                          ' accented character survives the round trip.
                          Assert.Equal("héllo", peer.Receive("PublicMessage").GetElementsByTagName("Message")(0).InnerText)
                          Assert.True(ChatShows(f, "<alice> héllo"))
                          ' A successful send empties the send box.
                          Assert.Equal("", f.txtSend.Text)
                          peer.Send(f.lblMyPort.Text, "PublicMessage", , "hi there")
                          Assert.True(ChatShows(f, "<bob> hi there"))
                          ' The packet text is XML-escaped. "&amp;lt;" decodes once to "&lt;", and
                          ' "&lt;b&gt;" decodes to "<b>". The chat therefore shows "café &lt;3
                          ' <b>", which proves the client decodes exactly once and never a second
                          ' time.
                          peer.Send(f.lblMyPort.Text, "PublicMessage", , "café &amp;lt;3 &lt;b&gt;")  ' typed: café &lt;3 <b>
                          Assert.True(ChatShows(f, "<bob> café &lt;3 <b>"))
                      End Sub)
    End Sub

    <Fact>
    Public Sub PublicMessagesGoOutWhilePeersCheckIn()
        ' Their packets change the people list on pool threads while Send goes through it. Now and then
        ' Mono never returns a pool thread's Invoke, so that thread's answer may not come: none is required,
        ' and the sending stops after 10 seconds.
        Dim peers As List(Of Peer) = Enumerable.Range(1, 30).Select(Function(i) New Peer("p" & i)).ToList()
        Try
            Run(SettingsXml(Server.UdpPort, FreePort(), "alice", room:="Crowd"),
                Sub(f)
                    ' The joins go to the server before alice logs on, so they reach her as part
                    ' of the room she enters.
                    peers.ForEach(Sub(p) p.Send(Server.UdpPort, "JoinRoom", "RoomName=""Crowd"""))
                    f.tsbLogon.PerformClick()
                    WaitFor(Function() f.lstPeople.Items.Count = 31)
                    Dim until As Date = Now.AddSeconds(10)
                    For n As Integer = 1 To 100
                        If Now > until Then Exit For
                        ' Each round makes every peer ping alice, which changes the people list
                        ' while the send below reads it.
                        peers.ForEach(Sub(p) p.Send(f.lblMyPort.Text, "Ping", "Status=""Active"""))
                        f.txtSend.Text = "hello"
                        f.btnSend.PerformClick()
                        peers.ForEach(Sub(p) p.Receive("Pong", 1))  ' the answers keep the pace
                    Next
                End Sub)
        Finally
            ' Sits in Finally, so the peers' sockets are released even when Run or an assertion
            ' throws.
            peers.ForEach(Sub(p) p.Dispose())
        End Try
    End Sub

    <Fact>
    Public Sub TimestampsAndUserIdsFollowTheOptions()
        InRoom("Clock", Sub(f, peer)
                            f.itmShowUserIDs.PerformClick()
                            f.itmMessageTimestampsOn.PerformClick()
                            peer.Send(f.lblMyPort.Text, "PublicMessage", , "tick")
                            ' The wait matches only the part after the time. The next line then
                            ' checks that the time is shown in parentheses in short format and
                            ' that the user-ID option adds ":bob" after the nick.
                            Assert.True(ChatShows(f, ") <bob:bob> tick"))
                            Assert.Contains("(" & Now.ToShortTimeString() & ") <bob:bob> tick", f.txtChat.Text)
                        End Sub)
    End Sub

    <Fact>
    Public Sub AwayAndBack()
        InRoom("Nook", Sub(f, peer)
                           ' An empty reason leaves the button reading "Away", so no away state
                           ' was entered. The reason "lunch" then goes out in the AFK packet.
                           Type("")
                           f.tsbAFK.PerformClick()
                           Assert.Equal("Away", f.tsbAFK.Text)
                           Type("lunch")
                           f.tsbAFK.PerformClick()
                           Assert.Equal("lunch", peer.Receive("AFK").GetElementsByTagName("Message")(0).InnerText)
                           Assert.True(WaitFor(Function() IconOf(f, "alice") = "Yellow.gif"))
                           f.txtSend.Text = "still here?"
                           f.btnSend.PerformClick()
                           ' While away, sending is refused with a message box rather than a
                           ' packet.
                           Assert.True(WaitFor(Function() Messages.Contains("You can't send a message while you are 'Away'.")))
                           ' A second click ends the away state. It sends BAK, turns alice's icon
                           ' back to green and restores the button text.
                           f.tsbAFK.PerformClick()
                           Assert.NotNull(peer.Receive("BAK"))
                           Assert.True(WaitFor(Function() IconOf(f, "alice") = "Green.gif" AndAlso f.tsbAFK.Text = "Away"))
                           ' Another user's AFK packet shows its reason in the chat and marks that
                           ' user yellow.
                           peer.Send(f.lblMyPort.Text, "AFK", , "brb")
                           Assert.True(ChatShows(f, "<bob> is away from keyboard. brb"))
                           Assert.True(WaitFor(Function() IconOf(f, "bob") = "Yellow.gif"))
                       End Sub)
    End Sub

    <Fact>
    Public Sub IgnoredUsersAreNotHeardAndTheirPrivateMessagesAnswered()
        InRoom("Quiet", Sub(f, peer)
                            Choose(f, "bob")
                            f.IgnoreToolStripMenuItem.PerformClick()
                            ' Ignoring a user shows them with the red icon, and that icon is still
                            ' there after their messages arrive.
                            Assert.Equal("Red.gif", IconOf(f, "bob"))
                            peer.Send(f.lblMyPort.Text, "PublicMessage", , "psst")
                            peer.Send(f.lblMyPort.Text, "PrivateMessage", , "psst again")
                            ' The ignored user's private message gets the same automatic reply as
                            ' blocked private messages, and no window opens.
                            Assert.Equal("alice has blocked private messages.", peer.Receive("PrivateMessage").GetElementsByTagName("Message")(0).InnerText)
                            ' This check runs only after the reply to the later private message
                            ' has arrived, which gives the earlier public message time to be shown
                            ' if it were going to be.
                            Assert.DoesNotContain("psst", f.txtChat.Text)
                            Assert.Empty(Application.OpenForms.OfType(Of PrivateChat)())
                            Assert.Equal("Red.gif", IconOf(f, "bob"))
                        End Sub)
    End Sub

    <Fact>
    Public Sub PingShowsThePong()
        InRoom("Echo", Sub(f, peer)
                           Choose(f, "bob")
                           ' The Ping menu item sends a Ping to the selected user, and that user's
                           ' Pong is echoed into the chat as the PONG line.
                           f.PingToolStripMenuItem.PerformClick()
                           Assert.NotNull(peer.Receive("Ping"))
                           peer.Send(f.lblMyPort.Text, "Pong", "Status=""Active""")
                           Assert.True(ChatShows(f, "<bob> >>>---PONG!--->"))
                       End Sub)
    End Sub

    <Fact>
    Public Sub SilentPeersAreTestedThenMarkedThenRemoved()
        InRoom("Tomb", Sub(f, peer)
                           ' Stopping the real timer leaves only the reflection-driven ticks
                           ' below, so the checks happen at known points.
                           f.Timer1.Stop()
                           Dim tick As Action(Of Integer) =
                               Sub(second) ' Timer1_Tick as it runs that many seconds into a minute online
                                   ' TimeLoggedIn is set 60 plus the given seconds and 0.2 s in
                                   ' the past. For tick(30) that is 90.2 s ago, so Timer1_Tick
                                   ' sees a time just past 30 seconds into a minute.
                                   GetType(Form1).GetField("TimeLoggedIn", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(f, Now.AddSeconds(-60 - second).AddMilliseconds(-200))
                                   GetType(Form1).GetMethod("Timer1_Tick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {f.Timer1, EventArgs.Empty})
                               End Sub
                           Dim silentFor As Action(Of Integer) =
                               Sub(minutes)
                                   Dim people As ArrayList = CType(GetType(Form1).GetField("alRoomUser", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), ArrayList)
                                   For i As Integer = 0 To people.Count - 1
                                       Dim ru As RoomUser = CType(people(i), RoomUser)
                                       ' Writing ru back into the list keeps the new LastCheckin
                                       ' even where RoomUser is a value type, whose CType gives a
                                       ' copy.
                                       If ru.UID = "bob" Then ru.LastCheckin = Now.AddMinutes(-minutes) : people(i) = ru
                                   Next
                               End Sub
                           ' After 3 silent minutes, the tick at second 0 sends a ConnTest. The
                           ' tick at second 30 then marks bob light blue, and a ConnResp returns
                           ' him to green.
                           silentFor(3)
                           tick(0)
                           Assert.NotNull(peer.Receive("ConnTest"))
                           tick(30)
                           Assert.True(WaitFor(Function() IconOf(f, "bob") = "LightBlue.gif"))
                           peer.Send(f.lblMyPort.Text, "ConnResp", "Status=""Active""")
                           Assert.True(WaitFor(Function() IconOf(f, "bob") = "Green.gif"))
                           ' After 6 silent minutes, the tick at second 30 removes bob and reports
                           ' the 5-minute timeout in the chat.
                           silentFor(6)
                           tick(30)
                           Assert.True(WaitFor(Function() IconOf(f, "bob") Is Nothing))
                           Assert.True(ChatShows(f, "<bob> has left the room (no ping response for 5 minutes)."))
                           ' Equals "alice" only when alice's icon is "Green.gif". Any other icon
                           ' leaves a different string, so alice must still be listed as active.
                           Assert.Equal("alice", IconOf(f, "alice").Replace("Green.gif", "alice"))
                       End Sub)
    End Sub

    <Fact>
    Public Sub PrivateChatBothWaysAndAfterItsWindowIsClosed()
        InRoom("Booth", Sub(f, peer)
                            Choose(f, "bob")
                            ' Opening a private chat with the selected user creates exactly one
                            ' PrivateChat window, titled with that user's nick.
                            f.OpenPrivateChatToolStripMenuItem.PerformClick()
                            Dim chat As PrivateChat = Application.OpenForms.OfType(Of PrivateChat)().Single()
                            Assert.Equal("Private Chat - bob", chat.Text)
                            chat.txtSend.Text = "psst"
                            chat.btnSend.PerformClick()
                            Assert.Equal("psst", peer.Receive("PrivateMessage").GetElementsByTagName("Message")(0).InnerText)
                            peer.Send(f.lblMyPort.Text, "PrivateMessage", , "hi &amp; &lt;alice&gt;")
                            ' The window shows alice's own line and bob's reply, with "&amp;" and
                            ' "&lt;alice&gt;" decoded once to "& <alice>".
                            Assert.True(WaitFor(Function() chat.txtChat.Text = "<alice> psst" & vbCrLf & "<bob> hi & <alice>" & vbCrLf))
                            chat.Close()
                            ' After the window is closed, a new private message from bob opens a
                            ' window again and shows no message box.
                            peer.Send(f.lblMyPort.Text, "PrivateMessage", , "gone?")
                            Assert.True(WaitFor(Function() Application.OpenForms.OfType(Of PrivateChat)().Any(Function(c) c.txtChat.Text.Contains("<bob> gone?"))))
                            Assert.Empty(Messages)
                        End Sub)
    End Sub

    <Fact>
    Public Sub BlockedPrivateMessagesAreAnswered()
        InRoom("Wall", Sub(f, peer)
                           ' With private messages blocked, an incoming one is answered with the
                           ' block notice, and opening a chat is refused with a message box.
                           f.itmBlockPrivateMessages.PerformClick()
                           peer.Send(f.lblMyPort.Text, "PrivateMessage", , "knock")
                           Assert.Equal("alice has blocked private messages.", peer.Receive("PrivateMessage").GetElementsByTagName("Message")(0).InnerText)
                           Choose(f, "bob")
                           f.OpenPrivateChatToolStripMenuItem.PerformClick()
                           Assert.True(WaitFor(Function() Messages.Contains("You must Unblock Private Messages before you can open a Private Chat.")))
                           Assert.Empty(Application.OpenForms.OfType(Of PrivateChat)())
                       End Sub)
    End Sub

    <Fact>
    Public Sub IncomingPrivateMessageOpensAWindowThatFlashesThroughUser32()
        ' PrivateChat.ToChatWindow calls GetForegroundWindow and FlashWindowEx unguarded: were the
        ' user32 stand-in not found, the window would not open and an error box would show.
        Using peer As New Peer("bob")
            ' Unlike InRoom, this uses no room and calls no Enter, so the private message arrives
            ' straight after start.
            Run(SettingsXml(Server.UdpPort, FreePort(), "alice"),
                Sub(f)
                    peer.Send(f.lblMyPort.Text, "PrivateMessage", , "are you there")
                    Assert.True(WaitFor(Function() Application.OpenForms.OfType(Of PrivateChat)().Any(Function(c) c.txtChat.Text = "<bob> are you there" & vbCrLf)))
                    Assert.Empty(Messages)
                End Sub)
        End Using
    End Sub

End Class
