''' <summary>What talks to the chat server: test connection, logon and logoff, rooms.</summary>
Public Class LogonTests
    Implements IClassFixture(Of StandIn)

    Private ReadOnly Server As StandIn

    Public Sub New(ByVal server As StandIn)
        Me.Server = server
    End Sub

    ''' <summary>
    ''' Logs on and waits for Join Chat Room to become enabled, which shows that logon has finished.
    ''' It then clicks the button and polls until a RoomList window exists. What that list shows
    ''' depends on the rooms the server already knows.
    ''' </summary>
    Private Shared Function LogonAndAskForRooms(ByVal f As Form1) As RoomList
        f.tsbLogon.PerformClick()
        Assert.True(WaitFor(Function() f.tsbJoinChatRoom.Enabled))
        f.tsbJoinChatRoom.PerformClick()
        Dim list As RoomList = Nothing
        Assert.True(WaitFor(Function()
                                list = Application.OpenForms.OfType(Of RoomList)().FirstOrDefault()
                                Return list IsNot Nothing
                            End Function))
        Return list
    End Function

    <Fact>
    Public Sub TestServerConnectionReportsTheServer()
        Run(SettingsXml(Server.UdpPort, FreePort(), "alice"),
            Sub(f)
                f.itmTstSvrConn.PerformClick()
                Assert.True(WaitFor(Function() Messages.Contains("Successfully connected to the server at 127.0.0.1")))
            End Sub)
    End Sub

    <Fact>
    Public Sub LogonWithSavedPasswordThenLogoffLeavesTheRoom()
        Using peer As New Peer("bob")
            Run(SettingsXml(Server.UdpPort, FreePort(), "alice", room:="Hall"),
                Sub(f)
                    Enter(f, Server, peer, "Hall")
                    Assert.True(ChatShows(f, "*** Login Status: Successful"))
                    Assert.True(ChatShows(f, "Welcome to the ValbeRen chat server."))
                    Assert.True(f.tsbAFK.Enabled AndAlso f.tsbCreateChatRoom.Enabled AndAlso f.tsbJoinChatRoom.Enabled)
                    ' Only the prefix is checked, because the seconds keep changing while the test
                    ' waits.
                    Assert.True(WaitFor(Function() f.lblTimeOnline.Text.StartsWith("0 Days, 0 Hrs, 0 Mins, ")))
                    ' A second click on the same button logs off. Lines below check that its
                    ' caption goes back to Logon.
                    f.tsbLogon.PerformClick()
                    Assert.NotNull(peer.Receive("LeaveRoom"))
                    Assert.True(ChatShows(f, "<alice> has left the room."))  ' sent to all, itself too
                    Assert.Equal(0, f.lstPeople.Items.Count)
                    Assert.Equal("Logon", f.tsbLogon.Text)
                    Assert.False(f.tsbCreateChatRoom.Enabled)
                    ' No message box may appear at any point during this logon and logoff.
                    Assert.Empty(Messages)
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub LogonFormAsksForThePasswordWhenNoneIsSaved()
        ' An empty pwd leaves MyPwd out of the settings, so the client has to ask for the password
        ' through LogonForm.
        Run(SettingsXml(Server.UdpPort, FreePort(), "alice", pwd:=""),
            Sub(f)
                Accept(Sub(d)
                           Dim logon As LogonForm = CType(d, LogonForm)
                           Assert.Equal("alice", logon.UsernameTextBox.Text)
                           logon.PasswordTextBox.Text = "pw"
                           logon.OK.PerformClick()
                       End Sub)
                f.tsbLogon.PerformClick()
                Assert.True(ChatShows(f, "*** Login Status: Successful"))
                Assert.Equal("Logoff", f.tsbLogon.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub RefusedLogonLeavesTheControlsOff()
        Run(SettingsXml(Server.UdpPort, FreePort(), "alice", pwd:=""),
            Sub(f)
                Accept(Sub(d) CType(d, LogonForm).OK.PerformClick())
                f.tsbLogon.PerformClick()
                Assert.True(ChatShows(f, "*** Login Status: Refused"))
                Assert.Equal("Logon", f.tsbLogon.Text)
                Assert.False(f.tsbCreateChatRoom.Enabled)
            End Sub)
    End Sub

    <Fact>
    Public Sub NewClientVersionIsAnnounced()
        Using other As New StandIn("9.9.9.9")
            Run(SettingsXml(other.UdpPort, FreePort(), "alice"),
                Sub(f)
                    f.tsbLogon.PerformClick()
                    Assert.True(WaitFor(Function() Messages.Any(Function(m) m.StartsWith("A new version of ValbeRen Chat Client is available") AndAlso m.Contains(" New Version: 9.9.9.9"))))
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub CreateChatRoomJoinsItAndAnEmptyNameDoesNothing()
        Run(SettingsXml(Server.UdpPort, FreePort(), "alice"),
            Sub(f)
                f.tsbLogon.PerformClick()
                Assert.True(WaitFor(Function() f.tsbCreateChatRoom.Enabled))
                ' Type queues answers for the two InputBoxes in order. The empty name must create
                ' nothing, so the chat box shows only one creation banner, the one for Attic.
                Type("")
                f.tsbCreateChatRoom.PerformClick()
                Type("Attic")
                f.tsbCreateChatRoom.PerformClick()
                Assert.True(WaitFor(Function() f.Text = "ValbeRen Chat Client - Attic" AndAlso IconOf(f, "alice") = "Green.gif"))
                ' Split returns one more piece than there are matches, so subtracting one counts
                ' the banners.
                Assert.Equal(1, Split(f.txtChat.Text, "=====CREATED CHAT ROOM").Length - 1)
            End Sub)
    End Sub

    <Fact>
    Public Sub JoinChatRoomEntersTheChosenRoom()
        Using peer As New Peer("bob")
            peer.Send(Server.UdpPort, "JoinRoom", "RoomName=""Cellar""")
            Run(SettingsXml(Server.UdpPort, FreePort(), "alice"),
                Sub(f)
                    Dim list As RoomList = LogonAndAskForRooms(f)
                    list.lstRooms.SelectedItem = "Cellar"
                    list.btnJoin.PerformClick()
                    Assert.True(WaitFor(Function() f.Text = "ValbeRen Chat Client - Cellar" AndAlso IconOf(f, "bob") = "Green.gif"))
                    ' Joining a room that has members makes the client send JoinRoom to each of
                    ' them, so bob receives one.
                    Assert.NotNull(peer.Receive("JoinRoom"))
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub RoomListWithoutRoomsHidesJoin()
        Using empty As New StandIn()
            Run(SettingsXml(empty.UdpPort, FreePort(), "alice"),
                Sub(f)
                    Dim list As RoomList = LogonAndAskForRooms(f)
                    Assert.False(list.btnJoin.Visible)
                    Assert.Equal("Try creating a room and wait for someone to show up.", list.lblMsg.Text)
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub FavouriteRoomIsJoinedAfterLogon()
        Using peer As New Peer("bob")
            Run(SettingsXml(Server.UdpPort, FreePort(), "alice", room:="Porch"),
                Sub(f)
                    Enter(f, Server, peer, "Porch")
                    Assert.Equal("ValbeRen Chat Client - Porch", f.Text)
                    Assert.True(ChatShows(f, "=====JOINED CHAT ROOM ""Porch""====="))
                    ' The pattern fixes the order: the status line, then the greeting, then the
                    ' join banner, with only line breaks between them. CRs are removed first, so
                    ' \n alone marks line ends.
                    Assert.Matches("^\*\*\* Login Status: Successful[^\n]*\n+Welcome to the ValbeRen chat server\.\n+=====JOINED", f.txtChat.Text.Replace(vbCr, ""))
                End Sub)
        End Using
    End Sub

End Class
