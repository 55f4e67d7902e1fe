Imports System.IO
Imports System.Reflection

''' <summary>What the client does on its own side: scrollback, transcript, font and options, links, exit.</summary>
Public Class LocalTests
    Implements IClassFixture(Of StandIn)

    Private ReadOnly Server As StandIn

    Public Sub New(ByVal server As StandIn)
        Me.Server = server
    End Sub

    ''' <summary>
    ''' Starts the program with saved settings for alice on a new client port and logs on. It waits
    ''' for the greeting and the blank line after it, so each test's steps start with the chat box
    ''' in a known state.
    ''' </summary>
    Private Sub LoggedOn(ByVal steps As Action(Of Form1))
        Run(SettingsXml(Server.UdpPort, FreePort(), "alice"),
            Sub(f)
                f.tsbLogon.PerformClick()
                Assert.True(ChatShows(f, "Welcome to the ValbeRen chat server." & vbCrLf & vbCrLf))
                steps(f)
            End Sub)
    End Sub

    <Fact>
    Public Sub ScrollbackShowsTheWholeConversation()
        LoggedOn(Sub(f)
                     f.tsbViewScrollback.PerformClick()
                     ' Single fails the test if the click opened no Scrollback window, or more
                     ' than one.
                     Dim scrollback As Scrollback = Application.OpenForms.OfType(Of Scrollback)().Single()
                     Assert.Equal(f.txtChat.Text, scrollback.txtScrollback.Text)
                 End Sub)
    End Sub

    <Fact>
    Public Sub SaveTranscriptWritesTheConversation()
        LoggedOn(Sub(f)
                     Dim file As String = Path.Combine(Folder, "talk.txt")
                     Answers.Enqueue(Sub(d)  ' typed into the dialog's file name box, then Save
                                         Dim all As New List(Of Control)({d})
                                         ' Walks the save dialog's control tree breadth first. The
                                         ' list grows as each control's children are appended, and
                                         ' the loop ends when the index reaches the count.
                                         For i As Integer = 0 To Integer.MaxValue
                                             If i = all.Count Then Exit For
                                             all.AddRange(all(i).Controls.Cast(Of Control)())
                                         Next
                                         ' The file name box is taken as the first editable combo
                                         ' box. Save is found by its caption with any mnemonic
                                         ' ampersand removed.
                                         all.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
                                         all.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = "Save").PerformClick()
                                     End Sub)
                     f.itmSaveTranscript.PerformClick()
                     ' The file must hold exactly what the chat box holds after logon: the status
                     ' line and the greeting, each ending in CRLF, then a blank line.
                     Assert.Equal("*** Login Status: Successful login. Welcome, alice." & vbCrLf & "Welcome to the ValbeRen chat server." & vbCrLf & vbCrLf, IO.File.ReadAllText(file))
                     ' AnswerDialogs reads this confirmation from the message box that the save
                     ' brings up.
                     Assert.True(WaitFor(Function() Messages.Contains("Transcript saved.")))
                 End Sub)
    End Sub

    <Fact>
    Public Sub FontColoursAndOptionsAreSavedOnCloseAndRestoredAtStart()
        ' Both runs use the same settings text. The second run is given the first run's Folder, so
        ' it starts from whatever the first wrote when it closed.
        Dim settings As String = SettingsXml(Server.UdpPort, FreePort(), "alice")
        Dim font As Font = Nothing
        Run(settings,
            Sub(f)
                font = New Font(f.txtChat.Font.FontFamily, 14, FontStyle.Bold)
                ' Accept queues the answer for the next modal dialog, so it must come before the
                ' click that opens that dialog. The dialog then closes with OK, carrying the
                ' chosen font.
                Accept(Sub(d) f.FontDialog1.Font = font)
                f.itmFont.PerformClick()
                Accept(Sub(d) f.ColorDialog1.Color = Color.Yellow)
                f.itmBackgroundColor.PerformClick()
                Assert.Equal(font, f.txtChat.Font)
                ' ToArgb compares only the colour value, because Color.Equals also compares names,
                ' and a colour read back from saved settings may not carry the name.
                Assert.Equal(Color.Yellow.ToArgb(), f.txtChat.BackColor.ToArgb())
                ' One click toggles each of the four options. The second run expects all four
                ' checked, so they must be unchecked here.
                For Each item As ToolStripMenuItem In {f.itmShowUserIDs, f.itmBlockPrivateMessages, f.itmMessageTimestampsOn, f.itmPlaySounds}
                    item.PerformClick()
                Next
            End Sub)
        Run(settings,
            Sub(f)
                Assert.Equal(font, f.txtChat.Font)
                Assert.Equal(Color.Yellow.ToArgb(), f.txtChat.BackColor.ToArgb())
                Assert.True(f.itmShowUserIDs.Checked AndAlso f.itmBlockPrivateMessages.Checked AndAlso f.itmMessageTimestampsOn.Checked AndAlso f.itmPlaySounds.Checked)
            End Sub, , Folder)
    End Sub

    <Fact>
    Public Sub LinksOpenAndAnInvalidOneSaysSo()
        Using peer As New Peer("bob")
            LoggedOn(Sub(f)
                         ' The desktop's opener, played by a script that notes what it was given.
                         Dim opened As String = Path.Combine(Folder, "opened.txt")
                         IO.File.WriteAllText(Path.Combine(Folder, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" >> " & opened & vbLf)
                         Process.Start("chmod", "+x " & Path.Combine(Folder, "xdg-open")).WaitForExit()
                         ' Putting Folder first on PATH makes this script the opener that is
                         ' found. The colon separator and the sh script need a Unix-like system.
                         Environment.SetEnvironmentVariable("PATH", Folder & ":" & Environment.GetEnvironmentVariable("PATH"))
                         Dim click As Action(Of RichTextBox, String) =
                             Sub(box, link) GetType(RichTextBox).GetMethod("OnLinkClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, {New LinkClickedEventArgs(link)})
                         click(f.txtChat, "www.example.com")
                         f.tsbViewScrollback.PerformClick()
                         click(Application.OpenForms.OfType(Of Scrollback)().Single().txtScrollback, "http://example.com/history")
                         ' The peer writes straight to the client's own port, which lblMyPort
                         ' shows, and the private message must open a PrivateChat window.
                         peer.Send(f.lblMyPort.Text, "PrivateMessage", , "see ftp://example.com/file")
                         Assert.True(WaitFor(Function() Application.OpenForms.OfType(Of PrivateChat)().Any()))
                         click(Application.OpenForms.OfType(Of PrivateChat)().Single().txtChat, "ftp://example.com/file")
                         ' The script runs outside this thread, so the test waits until all three
                         ' lines are written before comparing them.
                         Assert.True(WaitFor(Function() IO.File.Exists(opened) AndAlso IO.File.ReadAllLines(opened).Length = 3))
                         Assert.Equal({"http://www.example.com/", "http://example.com/history", "ftp://example.com/file"}, IO.File.ReadAllLines(opened))
                         ' The unclosed bracket makes a link that cannot be opened, and this must
                         ' bring up the message box.
                         click(f.txtChat, "http://[nowhere")
                         Assert.True(WaitFor(Function() Messages.Contains("Evidently, that wasn't a valid link.")))
                     End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub ExitLogsOffAndSavesTheUiSettings()
        Using peer As New Peer("bob")
            ' With the peer already in Door, Enter logs on and joins Door as the favourite room.
            ' Exit must then leave the room, dispose the form and write LorveRenConfig.xml in the
            ' working folder.
            Run(SettingsXml(Server.UdpPort, FreePort(), "alice", room:="Door"),
                Sub(f)
                    Enter(f, Server, peer, "Door")
                    f.itmExit.PerformClick()
                    Assert.True(f.IsDisposed)
                End Sub)
            ' This runs after Run has returned. Receive still finds the LeaveRoom that exit sent,
            ' because it reads packets already queued on the peer's socket.
            Assert.NotNull(peer.Receive("LeaveRoom"))
            Assert.True(File.Exists(Path.Combine(Folder, "LorveRenConfig.xml")))
        End Using
    End Sub

End Class
