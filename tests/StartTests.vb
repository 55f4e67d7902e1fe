Imports System.IO

''' <summary>Start, settings, status bar, About and the XML monitor.</summary>
Public Class StartTests
    Implements IClassFixture(Of StandIn)

    ''' <summary>
    ''' The shared StandIn fixture whose UDP port every start here points at.
    ''' </summary>
    Private ReadOnly Server As StandIn

    Public Sub New(ByVal server As StandIn)
        Me.Server = server
    End Sub

    <Fact>
    Public Sub StartLoadsSettingsAndShowsAddresses()
        ' The port is chosen first so the label can be compared with it.
        Dim port As Integer = FreePort()
        Run(SettingsXml(Server.UdpPort, port, "alice"),
            Sub(f)
                Assert.Equal(CStr(port), f.lblMyPort.Text)
                ' The part after " / " comes from the address service at MyGetUri. A failed
                ' request gives "Error", as the second start below shows.
                Assert.EndsWith(" / 127.0.0.1", f.lblMyIP.Text)
                Assert.Empty(Messages)
            End Sub)
        ' Offline, or the address service unreachable: the start goes on with the error default.
        Dim service As String = My.Settings.MyGetUri
        ' A free port on the local host, so the request to the address service fails.
        My.Settings("MyGetUri") = "http://127.0.0.1:" & FreePort() & "/xml"
        Dim shown As String = Nothing
        Try
            ' The shown text is only captured inside Run and is asserted after the setting has
            ' been restored.
            Run(SettingsXml(Server.UdpPort, port, "alice"), Sub(f) shown = f.lblMyIP.Text)
        Finally
            My.Settings("MyGetUri") = service
        End Try
        Assert.EndsWith(" / Error", shown)
    End Sub

    <Fact>
    Public Sub FirstStartWithoutSettingsAsksThenExitsWhenCancelled()
        Dim stepsRan As Boolean = False
        Dim printed As New StringWriter()  ' Mono prints what Form1_Load throws, and goes on
        Dim console As TextWriter = System.Console.Out
        System.Console.SetOut(printed)
        ' With no settings the Settings dialog opens, and the queued answer cancels it.
        Answers.Enqueue(Sub(d) CType(d, Settings).Cancel_Button.PerformClick())
        Try
            Run(Nothing, Sub(f) stepsRan = True)
        Finally
            System.Console.SetOut(console)
        End Try
        ' The form exits before the steps run.
        Assert.False(stepsRan)
        ' An empty capture means Form1_Load printed nothing, so it threw nothing.
        Assert.Equal("", printed.ToString())
        Assert.Equal({"This program won't work until it has been configured with the Settings screen. Click OK to exit the program."}, Messages)
    End Sub

    <Fact>
    Public Sub MissingSettingsAreEachReported()
        Dim ran As Boolean = False
        ' The ports as the Settings dialog writes them when left empty.
        Run("<LorveRen><ServerSettings><ServerIP>127.0.0.1</ServerIP><ServerPort /></ServerSettings><ClientSettings><MyPort /></ClientSettings></LorveRen>", Sub(f) ran = True)
        ' The form still starts, and the three notices come in the order server port, client port,
        ' user name.
        Assert.True(ran)
        Assert.Equal({"You need to configure the UDP Port for the Chat Server.",
                      "You need to configure the UDP Port for this Chat Client.",
                      "You need to configure your User Name."}, Messages)
    End Sub

    <Fact>
    Public Sub SettingsDialogShowsAndSavesAndFormReloads()
        Dim newPort As Integer = FreePort()
        Run(SettingsXml(Server.UdpPort, FreePort(), "alice"),
            Sub(f)
                Dim shown As String = Nothing
                ' The handler records the four fields the dialog was filled with, then sets a new
                ' client port, auto-join and room "Den" before clicking OK.
                Accept(Sub(d)
                           Dim s As Settings = CType(d, Settings)
                           shown = s.txtServerAddress.Text & " " & s.txtServerPort.Text & " " & s.txtUserName.Text & " " & s.txtUserPwd.Text
                           s.txtClientPort.Text = CStr(newPort)
                           s.chkAutoJoin.Checked = True
                           s.txtFavRoom.Text = "Den"
                           s.OK_Button.PerformClick()
                       End Sub)
                f.itmSettings.PerformClick()
                Assert.Equal("127.0.0.1 " & Server.UdpPort & " alice secret", shown)
                ' After OK the form reloads with the new client port.
                Assert.Equal(CStr(newPort), f.lblMyPort.Text)
                ' The saved settings file in Folder holds both the new client port and the
                ' favourite room.
                Dim saved As String = File.ReadAllText(Path.Combine(Folder, "LorveRenSettings.xml"))
                Assert.Contains("<MyPort>" & newPort & "</MyPort>", saved)
                Assert.Contains("<RoomName>Den</RoomName>", saved)
            End Sub)
    End Sub

    <Fact>
    Public Sub AboutShowsVersion()
        Run(SettingsXml(Server.UdpPort, FreePort(), "alice"),
            Sub(f)
                Dim about As AboutBox = Nothing
                ' The queued handler keeps the About dialog so its label can be read after the
                ' dialog closes.
                Answers.Enqueue(Sub(d)
                                    about = d
                                    d.Close()
                                End Sub)
                f.itmAbout.PerformClick()
                Assert.Equal("Version " & My.Application.Info.Version.ToString(), about.LabelVersion.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub XmlMonitorShowsEachIncomingPacketWithItsTime()
        Run(SettingsXml(Server.UdpPort, FreePort(), "alice"),
            Sub(f)
                ' The XML monitor is already open after start, and exactly one is open.
                Dim monitor As XMLMonitor = Application.OpenForms.OfType(Of XMLMonitor)().Single()
                f.itmTstSvrConn.PerformClick()
                ' Testing the server connection brings the server's Pong into the monitor,
                ' followed by a header line with the time in parentheses. One message box is
                ' expected.
                Assert.True(WaitFor(Function() monitor.txtXML.Text.Contains("<Pong Nick=""ValbeRenChatServer""")))
                Assert.Matches("\*\*\* \(.+\) \*\*\*", monitor.txtXML.Text)
                Assert.True(WaitFor(Function() Messages.Count = 1))
            End Sub, {"/xml"})
    End Sub

End Class
