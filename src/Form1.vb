''' <summary>
''' Main chat window of a UDP chat client that talks both to a central server and directly to the
''' other users in the current room. Load reads the settings XML files and binds a UDP listener on
''' the local port; each datagram is received asynchronously and parsed on a thread-pool worker by
''' ProcessIncoming, which updates the synchronized room-user list alRoomUser and the people list.
''' Outgoing packets are built by CreatePacket and handed to QueueMessage, addressed either to the
''' server or to each entry in alRoomUser. Because parsing runs off the UI thread, every control
''' update goes through a method that re-invokes itself on the UI thread through one of the delegate
''' fields. After a successful login, Timer1 shows time online and periodically queues connection
''' tests and the removal of silent peers.
''' </summary>
Public Class Form1
    ''' <summary>
    ''' Holds the listening UdpClient and its bound endpoint together, so BeginReceive can pass both
    ''' to RcvCallback through AsyncState as one value.
    ''' </summary>
    Private Structure UdpState
        Public ep As System.Net.IPEndPoint
        Public cl As System.Net.Sockets.UdpClient
    End Structure
    ''' <summary>
    ''' Boxed and passed to thread-pool work items so ShowMsgBox can show a message box without
    ''' blocking the thread that asked for it.
    ''' </summary>
    Private Structure MsgBoxMsg  'For Passing to ShowMsgBox
        Public msg As String
        Public style As MsgBoxStyle
    End Structure
    Private Structure Message
        Public _UdpState As UdpState
        Public Msg As String
    End Structure
    ''' <summary>
    ''' Holds the resolved address text from GetIpFromHostName, which is empty when the lookup
    ''' failed; Load treats empty as unconfigured.
    ''' </summary>
    Private ServerIP As String
    Private ServerPort As Integer
    Private FavRoom As String
    Private tmpXml As String
    ''' <summary>
    ''' RoomUser is a structure, so an entry is changed by writing a modified copy back at its
    ''' index, as UpdateLastCheckin does.
    ''' </summary>
    Private alRoomUser As ArrayList = ArrayList.Synchronized(New ArrayList)  'People in chat room; changed on pool threads.
    ''' <summary>
    ''' Holds nick strings only, so ignore checks compare by nick and not by UID.
    ''' </summary>
    Private alIgnoredUsers As New ArrayList  'Ignored People.
    Private TimeLoggedIn As Date  'Used to track time online.
    ''' <summary>
    ''' Reused as the default text of the next away prompt and re-sent to users who join while this
    ''' client is away.
    ''' </summary>
    Private AFKMsg As String
    Private XMLMon As XMLMonitor  'Shows incoming packets when started with /xml.

    ''' <summary>
    ''' Each delegate field below points at the method that owns it, so that method can call itself
    ''' again through Invoke on the UI thread when InvokeRequired is true.
    ''' </summary>
    Public Delegate Sub lstPeopleModifyDelegate(ByVal Action As String, ByVal Param As String, ByVal ToolTip As String)
    Dim lstPeopleDelegate As New lstPeopleModifyDelegate(AddressOf lstPeopleModify)

    Public Delegate Sub SetWindowTitleDelegate(ByVal Title As String)
    Dim WindowTitleDelegate As New SetWindowTitleDelegate(AddressOf SetWindowTitle)

    Public Delegate Sub ToChatWindowDelegate(ByVal msg As String)
    Dim ChatDelegate As New ToChatWindowDelegate(AddressOf ToChatWindow)

    Public Delegate Sub EnableControlsDelegate(ByVal Online As Boolean)
    Dim ControlsDelegate As New EnableControlsDelegate(AddressOf EnableControls)

    Public Delegate Sub ShowRoomListWindowDelegate(ByVal RoomList As ArrayList)
    Dim RoomListWindowDelegate As New ShowRoomListWindowDelegate(AddressOf ShowRoomListWindow)

    Public Delegate Sub CreatePrivateWindowDelegate(ByVal InMsg As Object)
    Dim PrivateWindowDelegate As New CreatePrivateWindowDelegate(AddressOf CreatePrivateWindow)

    Public Delegate Sub Timer1StartDelegate()
    Dim Timer1Delegate As New Timer1StartDelegate(AddressOf Timer1Start)

    ''' <summary>
    ''' The server receives its copy first; the room users are then sent copies while the list is
    ''' locked, so pool threads cannot add or remove entries during the loop.
    ''' </summary>
    Private Sub SendToAll(ByVal msg As String)
        'Send a message to all users (server, room users, loopback).
        'e.g. LeaveRoom packet
        QueueMessage(msg, ServerIP, ServerPort)
        Dim ru As RoomUser
        SyncLock alRoomUser.SyncRoot
            For Each ru In alRoomUser
                QueueMessage(msg, ru.IP, ru.Port)
            Next
        End SyncLock
    End Sub
    ''' <summary>
    ''' Same loop as SendToAll without the server copy; if this client's own entry is in alRoomUser,
    ''' it also gets the packet back through its own listener.
    ''' </summary>
    Private Sub SendToClients(ByVal msg As String)
        'Send a message to all other users (no server, no loopback).
        Dim ru As RoomUser
        SyncLock alRoomUser.SyncRoot
            For Each ru In alRoomUser
                QueueMessage(msg, ru.IP, ru.Port)
            Next
        End SyncLock
    End Sub
    ''' <summary>
    ''' Matches on nick only and sends to the first match; if no entry has that nick, nothing is
    ''' sent.
    ''' </summary>
    Private Sub PrivateMessage(ByVal msg As String, ByVal Nick As String)
        'Send message to only one user (some other user)
        Dim ru As RoomUser
        SyncLock alRoomUser.SyncRoot
            For Each ru In alRoomUser
                If ru.Nick = Nick Then
                    QueueMessage(msg, ru.IP, ru.Port)
                    Exit For
                End If
            Next
        End SyncLock
    End Sub
    Private Sub PublicMessage(ByVal msg As String)
        'Send to everyone in the room
        Dim ru As RoomUser
        SyncLock alRoomUser.SyncRoot
            For Each ru In alRoomUser
                QueueMessage(msg, ru.IP, ru.Port)
            Next
        End SyncLock
    End Sub
    ''' <summary>
    ''' Shows the form before any dialog, so the first-run settings dialog opens over a visible main
    ''' window.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Show()
        ' A missing settings file forces the settings dialog; if the file still does not exist
        ' afterwards, the program exits instead of running unconfigured.
        If Not System.IO.File.Exists(".\LorveRenSettings.xml") Then
            Settings.ShowDialog()
            If Not System.IO.File.Exists(".\LorveRenSettings.xml") Then
                MsgBox("This program won't work until it has been configured with the Settings screen. Click OK to exit the program.", MsgBoxStyle.Critical)
                Application.Exit()
                Exit Sub
            End If
        End If
        ' The /xml command-line switch opens a monitor window that ProcessIncoming feeds with
        ' every raw packet.
        If My.Application.CommandLineArgs.Contains("/xml") Then XMLMon = New XMLMonitor() : XMLMon.Show()
        ' Logon-dependent buttons stay disabled until a LoginStatus packet reports success.
        EnableControls(False)
        ' Wrapped lines of a long chat entry are indented 25 pixels under the first line.
        txtChat.SelectionHangingIndent = 25
        LoadSettings()
        ' Each missing value gets its own warning, so a blank configuration can show several boxes
        ' in a row; an empty nick silently falls back to the user ID.
        If ServerIP = "" Then
            MsgBox("You need to configure the IP Address for the Chat Server.", MsgBoxStyle.Exclamation)
        End If
        If ServerPort < 1 Then
            MsgBox("You need to configure the UDP Port for the Chat Server.", MsgBoxStyle.Exclamation)
        End If
        If MyPort < 1 Then
            MsgBox("You need to configure the UDP Port for this Chat Client.", MsgBoxStyle.Exclamation)
        End If
        If MyUID = "" Then
            MsgBox("You need to configure your User Name.", MsgBoxStyle.Exclamation)
        End If
        If MyNick = "" Then
            MyNick = MyUID
        End If
        ' Without a server address and both ports, the listener is not started, so no replies can
        ' be received.
        If ServerIP = "" Or ServerPort < 1 Or MyPort < 1 Then Exit Sub
        ShowIPToolStripMenuItem.Visible = False
        StartListener(New System.Net.IPEndPoint(System.Net.IPAddress.Parse("0.0.0.0"), MyPort))
    End Sub
    ''' <summary>
    ''' Every value is reset first because this also runs again after the settings dialog, and an
    ''' element missing from the file must not keep the value from the previous load.
    ''' </summary>
    Private Sub LoadSettings()
        'Load saved settings from data file.
        ServerIP = ""
        ServerPort = 0
        MyPort = 0
        MyUID = ""
        MyNick = ""
        MyPwd = ""
        FavRoom = ""

        Dim XMLreader As New Xml.XmlTextReader(".\LorveRenSettings.xml")
        With XMLreader
            .WhitespaceHandling = Xml.WhitespaceHandling.None
            ' ReadInnerXml moves the reader past the element it reads, so only the default branch
            ' calls Read; a new case must do one or the other, or the loop stops advancing.
            Dim keepgoing As Boolean = .Read()  'First node is <xml> element.
            Do While keepgoing
                If .IsStartElement Then
                    Select Case .Name
                        Case "ServerIP"
                            ' The stored host name or IP is resolved here at load time; a lookup
                            ' failure shows a message and leaves ServerIP empty.
                            ServerIP = GetIpFromHostName(.ReadInnerXml())
                        Case "ServerPort"
                            ' Val returns 0 for missing or non-numeric text, which Load then
                            ' reports as an unconfigured port.
                            ServerPort = Val(.ReadInnerXml())
                        Case "MyPort"
                            MyPort = Val(.ReadInnerXml())
                        Case "MyUID"
                            MyUID = .ReadInnerXml()
                        Case "MyNick"
                            MyNick = .ReadInnerXml()
                        Case "MyPwd"
                            MyPwd = .ReadInnerXml()
                        Case "RoomName"
                            FavRoom = .ReadInnerXml()
                        Case Else
                            keepgoing = .Read()
                    End Select
                Else
                    keepgoing = .Read()
                End If
            Loop
            .Close()
        End With
        ' Shows the first local address next to the public address from the web lookup, which is
        ' "Error" when that request fails.
        lblMyIP.Text = GetIpFromHostName(System.Net.Dns.GetHostName()) & " / " & GetMyInetIP()
        lblMyPort.Text = CStr(MyPort)
        'UI Settings
        If Not System.IO.File.Exists(".\LorveRenConfig.xml") Then Exit Sub
        XMLreader = New Xml.XmlTextReader(".\LorveRenConfig.xml")
        With XMLreader
            .WhitespaceHandling = Xml.WhitespaceHandling.None
            Dim keepgoing As Boolean = .Read()  'First node is <xml> element.
            Do While keepgoing
                If .IsStartElement Then
                    Select Case .Name
                        Case "Font"
                            ' Colors are stored as signed ARGB integers, the same form
                            ' SaveUiSettings writes; CInt throws on text that is not numeric.
                            MyFont = DeserializeFontObject(.ReadInnerXml())
                        Case "FontColor"
                            MyFontColor = System.Drawing.Color.FromArgb(CInt(.ReadInnerXml()))
                        Case "BgColor"
                            MyBgColor = System.Drawing.Color.FromArgb(CInt(.ReadInnerXml()))
                        Case "ShowUserIDs"
                            ' CBool reads the "True"/"False" text that Boolean.ToString wrote; the
                            ' menu check and its matching shared flag are set together.
                            itmShowUserIDs.Checked = CBool(.ReadInnerXml())
                            ShowUserIDs = itmShowUserIDs.Checked
                        Case "BlockPrivateMessages"
                            itmBlockPrivateMessages.Checked = CBool(.ReadInnerXml())
                        Case "MessageTimestampsOn"
                            itmMessageTimestampsOn.Checked = CBool(.ReadInnerXml())
                            MessageTimestampsOn = itmMessageTimestampsOn.Checked
                        Case "PlaySounds"
                            itmPlaySounds.Checked = CBool(.ReadInnerXml())
                            PlaySounds = itmPlaySounds.Checked
                        Case Else
                            keepgoing = .Read()
                    End Select
                Else
                    keepgoing = .Read()
                End If
            Loop
            .Close()
        End With
        With txtChat
            .Font = MyFont
            .ForeColor = MyFontColor
            .BackColor = MyBgColor
        End With
    End Sub
    ''' <summary>
    ''' Returns the first address of any family that DNS gives back; an IP literal comes back
    ''' unchanged, and on failure the error is shown and an empty string is returned.
    ''' </summary>
    Private Function GetIpFromHostName(ByVal HostName As String) As String
        Dim Ip As String = ""
        Try
            'Returns 1st ip Address from the host's IP list.
            Ip = System.Net.Dns.GetHostAddresses(HostName)(0).ToString()
        Catch ex As System.Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & _
                "Make sure you are connected to the internet and the Chat Server Host Name or IP Address is correct.", MsgBoxStyle.Critical)
        End Try
        Return (Ip)
    End Function
    ''' <summary>
    ''' Writes the same element names LoadSettings reads and takes the values from the live
    ''' controls; Nothing as the encoding gives UTF-8, and an existing file is overwritten.
    ''' </summary>
    Private Sub SaveUiSettings()
        Dim XMLwriter = New System.Xml.XmlTextWriter(".\LorveRenConfig.xml", Nothing)
        With XMLwriter
            .Indentation = 4
            .IndentChar = " "c
            .Formatting = Xml.Formatting.Indented
            .WriteStartDocument()
            .WriteComment("ValbeRen Chat Client Configuration.")
            .WriteComment("Written by Alex Author")
            .WriteComment("email: author@mail.example")
            .WriteComment("download from: http://www.downloads.example/software")
            ' The root element name is never checked on load, because LoadSettings only matches
            ' child element names.
            .WriteStartElement("LorveRen")
            .WriteElementString("Font", SerializeFontObject(txtChat.Font))
            .WriteElementString("FontColor", txtChat.ForeColor.ToArgb.ToString())
            .WriteElementString("BgColor", txtChat.BackColor.ToArgb.ToString())
            .WriteElementString("ShowUserIDs", itmShowUserIDs.Checked.ToString())
            .WriteElementString("BlockPrivateMessages", itmBlockPrivateMessages.Checked.ToString())
            .WriteElementString("MessageTimestampsOn", itmMessageTimestampsOn.Checked.ToString())
            .WriteElementString("PlaySounds", itmPlaySounds.Checked.ToString())
            .WriteEndElement()
            .WriteEndDocument()
            .Close()
        End With
    End Sub
    ''' <summary>
    ''' Makes an HTTP GET to the address in My.Settings.MyGetUri and returns the text of the first
    ''' &lt;ip&gt; element in the reply. Only WebException is caught; an empty or missing value
    ''' becomes "Error".
    ''' </summary>
    Private Function GetMyInetIP() As String  'Public IP (through NAT)
        Dim nodeVal As String = ""
        Try
            Dim MyWebRequest As System.Net.HttpWebRequest = CType(System.Net.HttpWebRequest.Create(My.Settings.MyGetUri), System.Net.HttpWebRequest)
            Dim WebResponse As System.Net.HttpWebResponse = CType(MyWebRequest.GetResponse(), System.Net.HttpWebResponse)
            Dim XMLreader As New Xml.XmlTextReader(WebResponse.GetResponseStream())
            With XMLreader
                ' With no resolver, the reader does not fetch external entities or DTDs named in
                ' the reply.
                .XmlResolver = Nothing
                .WhitespaceHandling = Xml.WhitespaceHandling.None
                Do While .Read()
                    If .IsStartElement And .Name = "ip" Then
                        nodeVal = .ReadInnerXml()
                        Exit Do
                    End If
                Loop
                .Close()
                WebResponse.Close()
            End With
        Catch ex As System.Net.WebException
        End Try
        'return default if request failed
        If nodeVal = "" Then nodeVal = "Error"
        Return nodeVal
    End Function
    ''' <summary>
    ''' If logged on, clicking the button runs the logoff branch, so LeaveRoom packets are queued
    ''' before the UI settings are saved.
    ''' </summary>
    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If tsbLogon.Text = "Logoff" Then tsbLogon.PerformClick()
        SaveUiSettings()
        System.Threading.Thread.Sleep(0)
    End Sub
    Private Sub itmExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles itmExit.Click
        Application.Exit()
    End Sub
    ''' <summary>
    ''' Starts the receive loop: RcvCallback gets the UdpState and starts the next receive itself,
    ''' so one BeginReceive here keeps the listener running.
    ''' </summary>
    Private Sub StartListener(ByVal IPE As Net.IPEndPoint)
        Dim cl As New Net.Sockets.UdpClient(IPE)
        Dim s As New UdpState
        With s
            .ep = IPE
            .cl = cl
            'Start receiving model
            cl.BeginReceive(AddressOf RcvCallback, s)
        End With
    End Sub
    ''' <summary>
    ''' Runs on an I/O completion thread. Decoding is the only work done here; parsing goes to the
    ''' pool so the next receive is started quickly.
    ''' </summary>
    Private Sub RcvCallback(ByVal ar As IAsyncResult)
        Dim s As UdpState = CType(ar.AsyncState, UdpState)
        Dim cl As Net.Sockets.UdpClient = s.cl
        Dim ep As Net.IPEndPoint = s.ep
        Dim im As IncomingMsg
        ' EndReceive sets the local ep to the sender's endpoint; s.ep still refers to the bound
        ' endpoint, which is passed on for the next round.
        im.Msg = System.Text.Encoding.UTF8.GetString(cl.EndReceive(ar, ep))
        im.IP = ep.Address.ToString()
        Threading.ThreadPool.QueueUserWorkItem(AddressOf ProcessIncoming, im)
        cl.BeginReceive(AddressOf RcvCallback, s)  'Continue to get more data.
    End Sub
    ''' <summary>
    ''' The AFK button shows the action the user can take next, so the caption "Away" means the user
    ''' is currently active; after going away, the caption is "Back" and this returns "Away".
    ''' </summary>
    Private Function GetStatus() As String
        If tsbAFK.Text = "Away" Then Return ("Active")
        Return ("Away")
    End Function
    ''' <summary>
    ''' Runs on a pool worker, once per datagram, possibly alongside other workers. ru starts with
    ''' the datagram's source IP, and each packet's attributes fill in the rest.
    ''' </summary>
    Private Sub ProcessIncoming(ByVal state As Object)
        'Handles incoming UDP messages.
        Dim inm As IncomingMsg = CType(state, IncomingMsg)
        If XMLMon IsNot Nothing Then XMLMon.DisplayXML(inm.Msg)
        Dim ru As RoomUser
        ru.IP = inm.IP
        ' Joining the favourite room is held back until the reader is closed, because JoinRoom
        ' sends packets and writes to the chat window.
        Dim JoinFavRoom As Boolean = False
        Dim sr As New IO.StringReader(inm.Msg)
        Dim xr As New Xml.XmlTextReader(sr)
        With xr
            .XmlResolver = Nothing
            ' DTDs are ignored and no resolver is set, so a packet cannot make the parser load
            ' outside resources.
            .DtdProcessing = Xml.DtdProcessing.Ignore
            .WhitespaceHandling = Xml.WhitespaceHandling.None
            Dim keepgoing As Boolean = .Read()  'First node is <xml> element.
            Do While keepgoing
                If .IsStartElement Then
                    Select Case .Name
                        ' A peer's keep-alive: its check-in time and reported status are
                        ' refreshed, and a Pong goes back to the datagram's source IP at the port
                        ' named in the packet, not the source port.
                        Case "Ping"
                            .MoveToAttribute("Nick") : ru.Nick = .Value
                            .MoveToAttribute("UID") : ru.UID = .Value
                            .MoveToAttribute("Port") : ru.Port = .Value
                            .MoveToAttribute("Status") : UpdateLastCheckin(ru, .Value)
                            QueueMessage(CreatePacket(PacketType.Pong, GetStatus(), ""), ru.IP, ru.Port)
                        ' Sent by ConnTest on the timer; answered with ConnResp, whose handler
                        ' below only refreshes the sender's check-in.
                        Case "ConnTest"
                            .MoveToAttribute("Nick") : ru.Nick = .Value
                            .MoveToAttribute("UID") : ru.UID = .Value
                            .MoveToAttribute("Port") : ru.Port = .Value
                            .MoveToAttribute("Status") : UpdateLastCheckin(ru, .Value)
                            QueueMessage(CreatePacket(PacketType.ConnResp, GetStatus(), ""), ru.IP, ru.Port)
                        ' A reply from the server's nick confirms the menu's server test in a
                        ' message box on another pool thread; any other Pong is shown in the chat
                        ' and refreshes that peer with the Status value the reader is still on.
                        Case "Pong"
                            .MoveToAttribute("Nick") : ru.Nick = .Value
                            .MoveToAttribute("UID") : ru.UID = .Value
                            .MoveToAttribute("Port") : ru.Port = .Value
                            .MoveToAttribute("Status")
                            If ru.Nick = "ValbeRenChatServer" Then
                                Dim msg As MsgBoxMsg
                                msg.msg = "Successfully connected to the server at " & ru.IP
                                msg.style = MsgBoxStyle.Information
                                Threading.ThreadPool.QueueUserWorkItem(AddressOf ShowMsgBox, msg)
                            Else
                                EvtToChatWindow(ru, ">>>---PONG!--->") : UpdateLastCheckin(ru, .Value)
                            End If
                        Case "ConnResp"
                            .MoveToAttribute("Nick") : ru.Nick = .Value
                            .MoveToAttribute("UID") : ru.UID = .Value
                            .MoveToAttribute("Port") : ru.Port = .Value
                            .MoveToAttribute("Status") : UpdateLastCheckin(ru, .Value)
                        ' A status starting with "Successful" enables the controls, records the
                        ' login time and starts the online timer.
                        Case "LoginStatus"
                            Dim ClientVersion As String
                            .MoveToAttribute("ClientVersion") : ClientVersion = .Value.Trim
                            .MoveToAttribute("Status")
                            If .Value.StartsWith("Successful") Then EnableControls(True) : TimeLoggedIn = Now() : Timer1Start()
                            ToChatWindow("*** Login Status: " & .Value)
                            JoinFavRoom = .Value.StartsWith("Successful") AndAlso FavRoom <> ""  'joined once the login packet is read
                            ' Any difference between the assembly version text and the server's
                            ' ClientVersion, older or newer, brings up the download notice.
                            If My.Application.Info.Version.ToString.Trim <> ClientVersion Then
                                Dim msg As MsgBoxMsg
                                msg.msg = "A new version of ValbeRen Chat Client is available for download." & vbCrLf & vbCrLf & _
                                        "Your Version: " & My.Application.Info.Version.ToString.Trim & vbCrLf & _
                                        " New Version: " & ClientVersion & vbCrLf & vbCrLf & _
                                        "Location: http://downloads.example/software"
                                msg.style = MsgBoxStyle.Information
                                Threading.ThreadPool.QueueUserWorkItem(AddressOf ShowMsgBox, msg)
                            End If
                        ' Reads to the end of the packet and appends each Message element's
                        ' content between blank lines; keepgoing ends up False, so the outer loop
                        ' also stops.
                        Case "LoginMessage"
                            keepgoing = .Read()
                            Do While keepgoing
                                If .IsStartElement And .Name = "Message" Then
                                    ToChatWindow(vbCrLf & .ReadInnerXml & vbCrLf & vbCrLf)
                                End If
                                keepgoing = .Read()
                            Loop
                        ' The server's answer to a join lists the room's members: the local list
                        ' and the people list are rebuilt from it, and each member is sent a
                        ' JoinRoom packet directly so it adds this client.
                        Case "RoomJoined"
                            .MoveToAttribute("RoomName")
                            SetWindowTitle(.Value)
                            alRoomUser.Clear()
                            lstPeopleModify("Clear", "", "")
                            keepgoing = .Read()
                            Do While keepgoing
                                If .IsStartElement And .Name = "User" Then
                                    .MoveToAttribute("UID") : ru.UID = .Value
                                    .MoveToAttribute("Nick") : ru.Nick = .Value
                                    ' Here the address comes from the server's list, replacing the
                                    ' datagram source IP that ru started with.
                                    .MoveToAttribute("IP") : ru.IP = .Value
                                    .MoveToAttribute("Port") : ru.Port = .Value
                                    ' ru is added as a copy with no check-in time;
                                    ' UpdateLastCheckin then finds it by UID and stamps the
                                    ' current time.
                                    alRoomUser.Add(ru)
                                    lstPeopleModify("Add", ru.Nick, ru.Nick & " is Online")
                                    QueueMessage(CreatePacket(PacketType.JoinRoom, "", ""), ru.IP, ru.Port)
                                    UpdateLastCheckin(ru)
                                End If
                                keepgoing = .Read()
                            Loop
                        ' Another user announcing itself; a packet carrying this client's own UID,
                        ' such as one returned through loopback, and a UID already listed are not
                        ' added again, but the entry line is still written.
                        Case "JoinRoom"
                            .MoveToAttribute("UID") : ru.UID = .Value
                            .MoveToAttribute("Nick") : ru.Nick = .Value
                            .MoveToAttribute("Port") : ru.Port = .Value
                            If ru.UID <> MyUID Then
                                If Not RoomUserExists(ru) Then
                                    alRoomUser.Add(ru)
                                    lstPeopleModify("Add", ru.Nick, ru.Nick & " is Online")
                                End If
                            End If
                            EvtToChatWindow(ru, "has entered the room.")
                            'Send AFK message to new user if AFK.
                            If tsbAFK.Text = "Back" Then QueueMessage(CreatePacket(PacketType.AFK, AFKMsg, ""), ru.IP, ru.Port)
                            UpdateLastCheckin(ru)
                        ' The reader stays on the UID attribute, so .Value is compared with each
                        ' entry; the scan runs backwards and stops at the first UID match, and an
                        ' unknown UID changes nothing.
                        Case "LeaveRoom"
                            .MoveToAttribute("UID")
                            For i As Integer = alRoomUser.Count - 1 To 0 Step -1
                                ' ru is replaced by the stored entry, so the leave line shows the
                                ' nick held in the list.
                                ru = alRoomUser(i)
                                If ru.UID = .Value Then
                                    EvtToChatWindow(ru, "has left the room.")
                                    alRoomUser.RemoveAt(i)
                                    lstPeopleModify("Remove", ru.Nick, "")
                                    Exit For
                                End If
                            Next
                        ' Collects each Room element's Name and opens the room list window on the
                        ' UI thread.
                        Case "RoomList"
                            Dim RoomList As New ArrayList
                            keepgoing = .Read()
                            Do While keepgoing
                                If .IsStartElement And .Name = "Room" Then
                                    .MoveToAttribute("Name")
                                    RoomList.Add(.Value)
                                End If
                                keepgoing = .Read()
                            Loop
                            ShowRoomListWindow(RoomList)
                        ' Messages from ignored nicks are dropped, but the sender's check-in time
                        ' is still refreshed, so it is not timed out.
                        Case "PublicMessage"
                            .MoveToAttribute("Nick") : ru.Nick = .Value
                            .MoveToAttribute("UID") : ru.UID = .Value
                            .MoveToAttribute("Port") : ru.Port = .Value
                            If Not alIgnoredUsers.Contains(ru.Nick) Then
                                Dim msg As String = ""
                                Do While keepgoing
                                    ' The stored text is the element's inner XML, still escaped;
                                    ' ToChatWindow turns &lt;, &gt; and &amp; back into
                                    ' characters. If there are several Message elements, the last
                                    ' one wins.
                                    If .IsStartElement And .Name = "Message" Then msg = .ReadInnerXml
                                    keepgoing = .Read()
                                Loop
                                MsgToChatWindow(ru, msg)
                            End If
                            UpdateLastCheckin(ru)
                        ' When blocked, or when the sender is ignored, an automatic reply goes
                        ' back to the sender. Otherwise, the raw IncomingMsg goes to the window
                        ' whose title names that nick, or a new window is created on the UI
                        ' thread.
                        Case "PrivateMessage"
                            Dim pc As PrivateChat
                            If Not itmBlockPrivateMessages.Checked Then
                                .MoveToAttribute("Nick") : ru.Nick = .Value
                                .MoveToAttribute("UID") : ru.UID = .Value
                                .MoveToAttribute("Port") : ru.Port = .Value
                                If alIgnoredUsers.Contains(ru.Nick) Then
                                    QueueMessage(CreatePacket(PacketType.PrivateMessage, MyNick & " has blocked private messages.", ""), ru.IP, ru.Port)
                                Else
                                    pc = GetPrivateChatWindow(ru.Nick)
                                    If pc Is Nothing Then  'New window
                                        CreatePrivateWindow(inm)
                                    Else  'Existing window
                                        pc.NewMsg(inm)
                                    End If
                                End If
                            Else
                                .MoveToAttribute("Nick") : ru.Nick = .Value
                                .MoveToAttribute("UID") : ru.UID = .Value
                                .MoveToAttribute("Port") : ru.Port = .Value
                                QueueMessage(CreatePacket(PacketType.PrivateMessage, MyNick & " has blocked private messages.", ""), ru.IP, ru.Port)
                            End If
                            UpdateLastCheckin(ru)
                        ' Reads the away text from the packet and records the sender's status as
                        ' Away, which turns its icon yellow.
                        Case "AFK"
                            .MoveToAttribute("Nick") : ru.Nick = .Value
                            .MoveToAttribute("UID") : ru.UID = .Value
                            .MoveToAttribute("Port") : ru.Port = .Value
                            Dim msg As String = ""
                            Do While keepgoing
                                If .IsStartElement And .Name = "Message" Then msg = .ReadInnerXml
                                keepgoing = .Read()
                            Loop
                            EvtToChatWindow(ru, "is away from keyboard. " & msg) : UpdateLastCheckin(ru, "Away")
                        ' Calls UpdateLastCheckin with its default "Active" status, so the
                        ' sender's icon turns green again.
                        Case "BAK"
                            .MoveToAttribute("Nick") : ru.Nick = .Value
                            .MoveToAttribute("UID") : ru.UID = .Value
                            .MoveToAttribute("Port") : ru.Port = .Value
                            EvtToChatWindow(ru, "is back at keyboard.") : UpdateLastCheckin(ru)
                    End Select
                End If
                ' The one Read after each case; cases that already read to the end leave keepgoing
                ' False, and Read at end of file keeps it False.
                keepgoing = .Read()
            Loop
            .Close()
        End With
        sr.Close()
        ' Runs after the reader is closed; JoinRoom sends LeaveRoom to the current peers before
        ' asking the server for the favourite room.
        If JoinFavRoom Then JoinRoom(FavRoom)
    End Sub
    ''' <summary>
    ''' Compares by UID only, so two entries with the same nick and different UIDs both count as
    ''' separate users.
    ''' </summary>
    Private Function RoomUserExists(ByVal ru As RoomUser) As Boolean
        'Return whether ru exists in alRoomUser.
        For i As Integer = 0 To alRoomUser.Count - 1
            Dim tmpRoomUser As RoomUser = alRoomUser(i)
            If ru.UID = tmpRoomUser.UID Then Return (True)
        Next
        Return (False)
    End Function
    ''' <summary>
    ''' Only users already in alRoomUser are updated; an unknown UID is ignored. Status "Active"
    ''' gives the tooltip "is Online" and anything else gives "is Away", and the status text itself
    ''' is the list action, so a packet with Status="Away" turns that nick's icon yellow. Ignored
    ''' nicks keep the red icon.
    ''' </summary>
    Private Sub UpdateLastCheckin(ByVal ru As RoomUser, Optional ByVal status As String = "Active")
        'Update the LastCheckin field for users in alRoomUser.
        Dim ADstatus As String = "Away"
        If status = "Active" Then ADstatus = "Online"
        Dim tmpRoomUser As RoomUser
        For i As Integer = 0 To alRoomUser.Count - 1
            tmpRoomUser = alRoomUser(i)
            If tmpRoomUser.UID = ru.UID Then
                ru.LastCheckin = Now()
                ' The stored entry is replaced by the incoming copy, so the nick and port from the
                ' latest packet replace the stored ones.
                alRoomUser(i) = ru
                If alIgnoredUsers.Contains(ru.Nick) Then
                    lstPeopleModify("Ignore", ru.Nick, ru.Nick & " is " & ADstatus)
                Else
                    lstPeopleModify(status, ru.Nick, ru.Nick & " is " & ADstatus)
                End If
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Builds a line such as "*** (time) &lt;UID:nick&gt; has entered the room."; the timestamp and
    ''' the UID appear only when their menu items are checked, and the time format follows the
    ''' current culture.
    ''' </summary>
    Private Sub EvtToChatWindow(ByVal ru As RoomUser, ByVal evt As String)
        Dim msg As String = "*** "
        Dim ts As String = Now().ToShortTimeString
        If itmMessageTimestampsOn.Checked Then msg &= "(" & ts & ") "
        If itmShowUserIDs.Checked Then
            msg &= "<" & ru.UID & ":" & ru.Nick & "> "
        Else
            msg &= "<" & ru.Nick & "> "
        End If
        msg &= evt & vbCrLf
        ToChatWindow(msg)
    End Sub
    ''' <summary>
    ''' Same prefix rules as EvtToChatWindow, without the "***" marker, followed by the message text
    ''' and a line break.
    ''' </summary>
    Private Sub MsgToChatWindow(ByVal ru As RoomUser, ByVal msg As String)
        Dim pre As String = ""
        Dim ts As String = Now().ToShortTimeString
        If itmMessageTimestampsOn.Checked Then pre = "(" & ts & ") "
        If itmShowUserIDs.Checked Then
            pre &= "<" & ru.UID & ":" & ru.Nick & "> "
        Else
            pre &= "<" & ru.Nick & "> "
        End If
        pre = pre & msg & vbCrLf
        ToChatWindow(pre)
    End Sub
    ''' <summary>
    ''' Keys in the people list are nicks. Invoke blocks the worker until the UI thread has applied
    ''' the change. "Add"/"Active" and "Away" create the item if it is missing; "Ignore" and
    ''' "NoPing" expect it to exist already.
    ''' </summary>
    Private Sub lstPeopleModify(ByVal Action As String, ByVal Param As String, ByVal ToolTip As String)
        'Handle lstPeople Add/Remove/Change items on thread other than creating thread.
        If lstPeople.InvokeRequired Then
            ' Invoke passes the array elements as the three parameters, in order, when the method
            ' runs again on the UI thread.
            Dim lstObject(2) As Object
            lstObject(0) = Action
            lstObject(1) = Param
            lstObject(2) = ToolTip
            Try
                lstPeople.Invoke(lstPeopleDelegate, lstObject)
            Catch ex As Exception
                MsgBox("Error in lstPeopleModify:" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical)
            End Try
            Exit Sub
        Else
            Select Case Action
                Case "Clear"
                    lstPeople.Items.Clear()
                Case "Add", "Active"
                    If Not lstPeople.Items.ContainsKey(Param) Then
                        lstPeople.Items.Add(Param, Param, "Green.gif")
                    Else
                        lstPeople.Items.Item(Param).ImageKey = "Green.gif"
                    End If
                    lstPeople.Items.Item(Param).ToolTipText = ToolTip
                Case "Remove"
                    lstPeople.Items.RemoveByKey(Param)
                Case "Away"
                    If lstPeople.Items.ContainsKey(Param) Then
                        lstPeople.Items.Item(Param).ImageKey = "Yellow.gif"
                    Else
                        lstPeople.Items.Add(Param, Param, "Yellow.gif")
                    End If
                    lstPeople.Items.Item(Param).ToolTipText = ToolTip
                Case "Ignore"
                    lstPeople.Items.Item(Param).ImageKey = "Red.gif"
                    lstPeople.Items.Item(Param).ToolTipText = ToolTip
                Case "NoPing"
                    lstPeople.Items.Item(Param).ImageKey = "LightBlue.gif"
                    lstPeople.Items.Item(Param).ToolTipText = ToolTip
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Called from the RoomJoined handler on a pool thread; the room name is added after the fixed
    ''' title prefix.
    ''' </summary>
    Private Sub SetWindowTitle(ByVal Title As String)
        'Set window text on a thread other than the form's creating thread.
        If Me.InvokeRequired Then
            Dim TitleObject(0) As Object
            TitleObject(0) = Title
            Try
                Me.Invoke(WindowTitleDelegate, TitleObject)
            Catch ex As Exception
                MsgBox("Error in SetWindowTitle:" & vbCrLf & vbCrLf & ex.Message)
            End Try
        Else
            Me.Text = "ValbeRen Chat Client - " & Title
        End If
    End Sub
    ''' <summary>
    ''' Empty text is ignored. On the UI thread, text is appended at the end and scrolled into view;
    ''' the window flashes when it is not in the foreground, and otherwise the focus goes back to
    ''' the send box.
    ''' </summary>
    Private Sub ToChatWindow(ByVal msg As String)
        'Avoid modifying the form, from a separate thread.
        If msg = "" Then Exit Sub
        If txtChat.InvokeRequired Then
            Dim ChatObject(0) As Object
            ChatObject(0) = msg
            Try
                txtChat.Invoke(ChatDelegate, ChatObject)
            Catch ex As Exception
                MsgBox("Error in ToChatWindow:" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical)
            End Try
        Else
            Try
                ' &amp; is decoded last, so escaped text such as "&amp;lt;" becomes the literal
                ' "&lt;" rather than "<".
                txtChat.AppendText(msg.Replace("&lt;", "<").Replace("&gt;", ">").Replace("&amp;", "&"))
                txtChat.Select(txtChat.Text.Length, 0)
                txtChat.ScrollToCaret()
                If Me.Handle.ToInt32() <> GetForegroundWindow() Then  'Don't flash window if it is the foreground window.
                    WindowFlash(Me.Handle.ToInt32())
                Else
                    txtSend.Focus()
                End If
            Catch
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Returns Nothing when no item has the key.
    ''' </summary>
    Private Function GetListViewItem(ByVal key As String) As ListViewItem
        If lstPeople.Items.IndexOfKey(key) >= 0 Then
            GetListViewItem = lstPeople.Items.Item(lstPeople.Items.IndexOfKey(key))
        Else
            GetListViewItem = Nothing
        End If
    End Function
    ''' <summary>
    ''' Settings are reloaded only when the dialog returns OK; the listener already started keeps
    ''' its old port.
    ''' </summary>
    Private Sub itmSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles itmSettings.Click
        If Settings.ShowDialog() = Windows.Forms.DialogResult.OK Then
            LoadSettings()
        End If
    End Sub
    ''' <summary>
    ''' The button caption stores the state. Logon sends a Login packet to the server, and the reply
    ''' arrives as LoginStatus. Logoff sends LeaveRoom to the server and peers, clears the list,
    ''' disables the controls and stops the timer.
    ''' </summary>
    Private Sub tsbLogon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbLogon.Click
        'Handles both Login and Logoff
        If tsbLogon.Text = "Logon" Then
            If MyPwd = "" Then
                ' With no stored password, the logon dialog must return OK before the packet is
                ' sent. MyPwd is reset right after the packet is queued, so the next logon shows
                ' the dialog again.
                If LogonForm.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
                QueueMessage(CreatePacket(PacketType.Login, "", ""), ServerIP, ServerPort)
                MyPwd = ""
            Else
                QueueMessage(CreatePacket(PacketType.Login, "", ""), ServerIP, ServerPort)
            End If
        Else
            SendToAll(CreatePacket(PacketType.LeaveRoom, "", ""))
            lstPeople.Items.Clear()
            EnableControls(False)
            Timer1.Stop()
            System.Threading.Thread.Sleep(0)
        End If
    End Sub
    ''' <summary>
    ''' Runs on a pool thread, so the box does not block the thread that queued it.
    ''' </summary>
    Private Sub ShowMsgBox(ByVal obj As Object)
        Dim mb As MsgBoxMsg = CType(obj, MsgBoxMsg)
        MsgBox(mb.msg, mb.style)
    End Sub
    Private Sub btnSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSend.Click
        ' Trailing characters in CrLf are cut, so the newline that Enter may have put in before
        ' KeyUp fires is not sent, and blank input sends nothing.
        Dim v As String = txtSend.Text.TrimEnd(CrLf)
        If v.Length = 0 Then Exit Sub
        ' Sending is refused unless this client's own item has the green icon, meaning Active.
        If lstPeople.Items.Count > 0 AndAlso lstPeople.Items.Item(MyNick).ImageKey <> "Green.gif" Then
            Dim msgSendAway As MsgBoxMsg
            msgSendAway.msg = "You can't send a message while you are 'Away'."
            msgSendAway.style = MsgBoxStyle.Exclamation
            Threading.ThreadPool.QueueUserWorkItem(AddressOf ShowMsgBox, msgSendAway)
            Exit Sub
        End If
        ' Sent only to the room users, not the server; this client's own line appears only if its
        ' own entry is in alRoomUser and the packet comes back.
        SendToClients(CreatePacket(PacketType.PublicMessage, v, ""))
        txtSend.Clear()
    End Sub
    Private Sub tsbAFK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbAFK.Click
        If tsbAFK.Text = "Away" Then
            ' A cancelled or empty prompt leaves the user active and sends nothing; otherwise, the
            ' away packet goes to the server and peers and the caption flips to "Back".
            AFKMsg = InputBox("Enter an Away Message to show to the other users.", , AFKMsg)
            If AFKMsg = "" Then Exit Sub
            SendToAll(CreatePacket(PacketType.AFK, AFKMsg, ""))
            tsbAFK.Text = "Back"
        Else
            SendToAll(CreatePacket(PacketType.BAK, "", ""))
            tsbAFK.Text = "Away"
        End If
    End Sub
    ''' <summary>
    ''' Leaves the current peers, writes a banner, then asks the server to join the new name; the
    ''' server's RoomJoined reply rebuilds the member list.
    ''' </summary>
    Private Sub tsbCreateChatRoom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbCreateChatRoom.Click
        Dim NewRoom As String = InputBox("Enter Name of New Room:", "Create Chat Room", "")
        If NewRoom = "" Then Exit Sub
        SendToClients(CreatePacket(PacketType.LeaveRoom, "", ""))
        Dim msg As String = "====="
        If itmMessageTimestampsOn.Checked Then msg &= "(" & Now().ToShortTimeString & ") "
        msg &= "CREATED CHAT ROOM """ & NewRoom & """=====" & vbCrLf
        ToChatWindow(msg)
        QueueMessage(CreatePacket(PacketType.JoinRoom, "", NewRoom), ServerIP, ServerPort)
    End Sub
    ''' <summary>
    ''' The server's RoomList reply is handled in ProcessIncoming, which opens the room list window.
    ''' </summary>
    Private Sub tsbJoinChatRoom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbJoinChatRoom.Click
        QueueMessage(CreatePacket(PacketType.RoomListRequest, "", ""), ServerIP, ServerPort)
    End Sub
    ''' <summary>
    ''' Right-click selects the item under the cursor and syncs the Ignore check; the context menu
    ''' is disabled for this client's own nick and for empty space.
    ''' </summary>
    Private Sub lstPeople_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstPeople.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If lstPeople.GetItemAt(e.X, e.Y) IsNot Nothing Then
                lstPeople.GetItemAt(e.X, e.Y).Selected = True
                IgnoreToolStripMenuItem.Checked = alIgnoredUsers.Contains(lstPeople.GetItemAt(e.X, e.Y).Text)
                ContextMenuStrip1.Enabled = True
                If lstPeople.GetItemAt(e.X, e.Y).Text = MyNick Then
                    ContextMenuStrip1.Enabled = False
                End If
            Else
                IgnoreToolStripMenuItem.Checked = False
                ContextMenuStrip1.Enabled = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' A Pong from the server's nick shows a success box; no reply shows nothing.
    ''' </summary>
    Private Sub itmTstSvrConn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles itmTstSvrConn.Click
        QueueMessage(CreatePacket(PacketType.Ping, "", ""), ServerIP, ServerPort)
    End Sub
    ''' <summary>
    ''' Button captions and enabled states all follow the single Online flag; Invoke is routed
    ''' through ToolStrip1 because these buttons live on it.
    ''' </summary>
    Private Sub EnableControls(ByVal Online As Boolean)
        If ToolStrip1.InvokeRequired Then
            Dim ControlsObject(0) As Object
            ControlsObject(0) = Online
            Try
                ToolStrip1.Invoke(ControlsDelegate, ControlsObject)
            Catch ex As Exception
                MsgBox("Error in EnableControls: " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical)
            End Try
        Else
            tsbAFK.Enabled = Online
            tsbCreateChatRoom.Enabled = Online
            tsbJoinChatRoom.Enabled = Online
            If Online Then
                tsbLogon.Text = "Logoff"
            Else
                tsbLogon.Text = "Logon"
            End If
        End If
    End Sub
    ''' <summary>
    ''' Each reply opens a new, non-modal RoomList window on the UI thread.
    ''' </summary>
    Private Sub ShowRoomListWindow(ByVal RoomList As ArrayList)
        If Me.InvokeRequired Then
            Dim RoomListObject(0) As Object
            RoomListObject(0) = RoomList
            Try
                Me.Invoke(RoomListWindowDelegate, RoomListObject)
            Catch ex As Exception
                MsgBox("Error in ShowRoomListWindow: " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical)
            End Try
        Else
            Dim RoomListWindow As New RoomList(RoomList)
            RoomListWindow.Show()
        End If
    End Sub
    ''' <summary>
    ''' Called from ProcessIncoming on a pool thread for the favourite room; ToChatWindow handles
    ''' the switch to the UI thread for the banner.
    ''' </summary>
    Public Sub JoinRoom(ByVal RoomName As String)
        SendToClients(CreatePacket(PacketType.LeaveRoom, "", ""))
        Dim msg As String = "====="
        If itmMessageTimestampsOn.Checked Then msg &= "(" & Now().ToShortTimeString & ") "
        msg &= "JOINED CHAT ROOM """ & RoomName & """=====" & vbCrLf
        ToChatWindow(msg)
        QueueMessage(CreatePacket(PacketType.JoinRoom, "", RoomName), ServerIP, ServerPort)
    End Sub
    ''' <summary>
    ''' Each toggle flips its menu check and copies it into the matching shared flag; block-private
    ''' has no flag and is read from the menu item directly.
    ''' </summary>
    Private Sub itmShowUserIDs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles itmShowUserIDs.Click
        With itmShowUserIDs
            .Checked = Not .Checked
            ShowUserIDs = .Checked
        End With
    End Sub
    Private Sub itmMessageTimestampsOn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles itmMessageTimestampsOn.Click
        With itmMessageTimestampsOn
            .Checked = Not .Checked
            MessageTimestampsOn = .Checked
        End With
    End Sub
    Private Sub itmBlockPrivateMessages_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles itmBlockPrivateMessages.Click
        With itmBlockPrivateMessages
            .Checked = Not .Checked
        End With
    End Sub
    Private Sub itmPlaySounds_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles itmPlaySounds.Click
        With itmPlaySounds
            .Checked = Not .Checked
            PlaySounds = .Checked
        End With
    End Sub
    ''' <summary>
    ''' Finds the first room user whose people-list item, looked up by nick, is selected, and pings
    ''' it; the Pong appears in the chat.
    ''' </summary>
    Private Sub PingToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PingToolStripMenuItem.Click
        Dim ru As RoomUser
        SyncLock alRoomUser.SyncRoot
            For Each ru In alRoomUser
                If lstPeople.Items.Item(ru.Nick).Selected Then
                    QueueMessage(CreatePacket(PacketType.Ping, "", ""), ru.IP, ru.Port)
                    Exit For
                End If
            Next
        End SyncLock
    End Sub
    ''' <summary>
    ''' Shift+Enter leaves the newline in the box instead of sending.
    ''' </summary>
    Private Sub txtSend_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSend.KeyUp
        If e.KeyCode = Keys.Enter AndAlso Not (e.Shift) Then btnSend.PerformClick()
    End Sub
    ''' <summary>
    ''' A link that PrivateChat.TryGetLinkUri rejects, or one that fails to open, produces the same
    ''' warning box.
    ''' </summary>
    Private Sub txtChat_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkClickedEventArgs) Handles txtChat.LinkClicked
        Dim target As Uri = Nothing
        Try
            If Not PrivateChat.TryGetLinkUri(e.LinkText, target) Then Throw New UriFormatException(e.LinkText)
            OpenLink(target.AbsoluteUri)
        Catch ex As Exception
            Dim msg As MsgBoxMsg
            msg.msg = "Evidently, that wasn't a valid link."
            msg.style = MsgBoxStyle.Exclamation
            Threading.ThreadPool.QueueUserWorkItem(AddressOf ShowMsgBox, msg)
        End Try
    End Sub
    ''' <summary>
    ''' Font and color are applied to the chat box and copied to the shared values; SaveUiSettings
    ''' later reads them from the control.
    ''' </summary>
    Private Sub itmFont_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles itmFont.Click
        With FontDialog1
            .Font = txtChat.Font
            .Color = txtChat.ForeColor
            If .ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
            txtChat.Font = .Font
            txtChat.ForeColor = .Color
            MyFont = .Font
            MyFontColor = .Color
        End With
    End Sub
    Private Sub itmBackgroundColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles itmBackgroundColor.Click
        If ColorDialog1.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
        txtChat.BackColor = ColorDialog1.Color
        MyBgColor = ColorDialog1.Color
    End Sub
    ''' <summary>
    ''' Reuses an open window found by title; otherwise, a new window is started from the RoomUser
    ''' stored for the selected nick and added to PrivateChats, so later lookups find it.
    ''' </summary>
    Private Sub OpenPrivateChatToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenPrivateChatToolStripMenuItem.Click
        If itmBlockPrivateMessages.Checked Then
            Dim msg As MsgBoxMsg
            msg.msg = "You must Unblock Private Messages before you can open a Private Chat."
            msg.style = MsgBoxStyle.Information
            Threading.ThreadPool.QueueUserWorkItem(AddressOf ShowMsgBox, msg)
            Exit Sub
        End If
        Dim PrivateWindow As PrivateChat = GetPrivateChatWindow(lstPeople.SelectedItems(0).Text)  'Is PrivateWindow already open?
        If PrivateWindow Is Nothing Then  'No
            PrivateWindow = New PrivateChat(GetRoomUser(lstPeople.SelectedItems(0).Text))
            PrivateChats.Add(PrivateWindow)
            PrivateWindow.Show()
        Else  'Yes
            PrivateWindow.BringToFront()
        End If
    End Sub
    ''' <summary>
    ''' A Return inside SyncLock still releases the lock; if no nick matches, the function ends
    ''' without Return and gives a default RoomUser.
    ''' </summary>
    Private Function GetRoomUser(ByVal Nick As String) As RoomUser
        'Return RoomUser that is associated with Nick.
        Dim ru As RoomUser
        SyncLock alRoomUser.SyncRoot
            For i As Integer = 0 To alRoomUser.Count - 1
                ru = alRoomUser(i)
                If ru.Nick = Nick Then Return (ru)
            Next
        End SyncLock
    End Function
    ''' <summary>
    ''' Matching depends on the window title being exactly "Private Chat - " followed by the nick.
    ''' </summary>
    Private Function GetPrivateChatWindow(ByVal Nick As String) As PrivateChat
        'Check for open Private Window. (May return nothing.)
        Dim PrivateWindow As PrivateChat
        For i As Integer = 0 To PrivateChats.Count - 1
            PrivateWindow = PrivateChats(i)
            If PrivateWindow.Text = "Private Chat - " & Nick Then Return (PrivateWindow)
        Next
        Return (Nothing)
    End Function
    ''' <summary>
    ''' Invoked from a pool thread when the first private message from a nick arrives; the window is
    ''' built from that IncomingMsg.
    ''' </summary>
    Private Sub CreatePrivateWindow(ByVal InMsg As Object)
        'Create a new Private Chat window for an incoming message.
        If Me.InvokeRequired Then
            Dim PrivateObject(0) As Object
            PrivateObject(0) = InMsg
            Try
                Me.Invoke(PrivateWindowDelegate, PrivateObject)
            Catch ex As Exception
                MsgBox("Error in CreatePrivateWindow:" & vbCrLf & vbCrLf & ex.Message)
            End Try
        Else
            Dim Msg As IncomingMsg = CType(InMsg, IncomingMsg)
            Dim NewPrivateDialog As PrivateChat = New PrivateChat(Msg)
            PrivateChats.Add(NewPrivateDialog)
            NewPrivateDialog.Show()
        End If
    End Sub
    ''' <summary>
    ''' Un-ignoring sets the icon to green even if the user is away; the next check-in restores the
    ''' real status icon.
    ''' </summary>
    Private Sub IgnoreToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IgnoreToolStripMenuItem.Click
        With IgnoreToolStripMenuItem
            .Checked = Not .Checked
            If .Checked Then
                If Not alIgnoredUsers.Contains(lstPeople.SelectedItems(0).Text) Then
                    alIgnoredUsers.Add(lstPeople.SelectedItems(0).Text)
                    lstPeople.SelectedItems(0).ImageKey = "Red.gif"
                End If
            Else
                alIgnoredUsers.Remove(lstPeople.SelectedItems(0).Text)
                lstPeople.SelectedItems(0).ImageKey = "Green.gif"
            End If
        End With
    End Sub
    ''' <summary>
    ''' Gives the new window a copy of the current chat text.
    ''' </summary>
    Private Sub tsbViewScrollback_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbViewScrollback.Click
        Dim FullConversation As New Scrollback(txtChat.Text)
        FullConversation.Show()
    End Sub
    Private Sub itmSaveTranscript_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles itmSaveTranscript.Click
        With SaveFileDialog1
            .DefaultExt = ".txt"
            .Filter = "Text Files (.txt)|*.txt"
            .FilterIndex = 0
            .InitialDirectory = Application.StartupPath
            .OverwritePrompt = True
            .Title = "Save Transcript"
            If .ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
            Dim sw As New System.IO.StreamWriter(.FileName())
            ' Normalizing to LF and back turns every line break into CR LF, e.g. "a\r\nb\nc" is
            ' written as "a\r\nb\r\nc".
            sw.Write(Me.txtChat.Text.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf))  'Mono's text already holds CR LF
            sw.Close()
        End With
        Dim msg As MsgBoxMsg
        msg.msg = "Transcript saved."
        msg.style = MsgBoxStyle.Information
        Threading.ThreadPool.QueueUserWorkItem(AddressOf ShowMsgBox, msg)
    End Sub
    Private Sub Timer1Start()  'Threadsafe. Called from ProcessIncoming on another thread.
        If Me.InvokeRequired Then
            Me.Invoke(Timer1Delegate)
        Else
            Timer1.Start()
        End If
    End Sub
    ''' <summary>
    ''' The display uses the span since login. A tick whose seconds part is 0 queues ConnTest, and
    ''' one whose seconds part is 30 queues RemoveDeadPeers, e.g. 2 min 30 s after login.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim ts As TimeSpan = (Now() - TimeLoggedIn)
        lblTimeOnline.Text = ts.Days & " Days, " & ts.Hours & " Hrs, " & ts.Minutes & " Mins, " & ts.Seconds & " Secs"
        If ts.Seconds = 0 Then Threading.ThreadPool.QueueUserWorkItem(AddressOf ConnTest)
        If ts.Seconds = 30 Then Threading.ThreadPool.QueueUserWorkItem(AddressOf RemoveDeadPeers)
    End Sub
    ''' <summary>
    ''' Scans backwards so RemoveAt does not shift entries not yet visited; this client's own UID is
    ''' skipped.
    ''' </summary>
    Private Sub RemoveDeadPeers(ByVal state As Object)
        'Remove Chat Room Users whose last checkin was 5 minutes ago.
        Dim ru As RoomUser
        For i As Integer = alRoomUser.Count - 1 To 0 Step -1
            ru = alRoomUser(i)
            If ru.UID <> MyUID Then
                Dim ts As TimeSpan = (Now() - ru.LastCheckin)
                ' TimeSpan.Minutes is the minutes part of the span, e.g. 5 min 10 s gives 5, so
                ' the user is removed and the server is sent a RemoveUser packet with the UID; 2
                ' to 4 minutes only shows the light-blue no-ping icon.
                If ts.Minutes > 4 Then  '5 minutes
                    lstPeopleModify("Remove", ru.Nick, "")
                    alRoomUser.RemoveAt(i)
                    EvtToChatWindow(ru, "has left the room (no ping response for 5 minutes).")
                    QueueMessage(CreatePacket(PacketType.RemoveUser, ru.UID, ""), ServerIP, ServerPort)
                ElseIf ts.Minutes > 1 Then  '2 minutes
                    lstPeopleModify("NoPing", ru.Nick, ru.Nick & " is not responding to pings")
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Probes every other user silent for two minutes or more; its ConnResp reply refreshes the
    ''' check-in, which keeps RemoveDeadPeers from removing that user.
    ''' </summary>
    Private Sub ConnTest(ByVal state As Object)
        'Send ConnTest to all but myself when logged on and joined in a Chat Room.
        Dim ru As RoomUser
        For i As Integer = 0 To alRoomUser.Count - 1
            ru = alRoomUser(i)
            Dim ts As TimeSpan = (Now() - ru.LastCheckin)
            If ru.UID <> MyUID AndAlso ts.Minutes > 1 Then
                QueueMessage(CreatePacket(PacketType.ConnTest, GetStatus(), ""), ru.IP, ru.Port)
            End If
        Next
    End Sub
    Private Sub itmAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles itmAbout.Click
        AboutBox.ShowDialog()
    End Sub
End Class
