' Stand-in for the ValbeRen chat server and for the web page that tells a caller its internet IP,
' neither of which can be had here. It answers on 127.0.0.1 only:
'   UDP: the chat packets that Form1 sends (see globals.CreatePacket and Form1.ProcessIncoming).
'   HTTP: GET /xml answers <ip>the caller's address</ip> (My.Settings.MyGetUri points the client here).
' It is a sign-in stand-in too: it keeps no accounts and takes any user name with a password.
' Usage: ChatServer.exe [UdpPort=6502] [HttpPort=8080] [ClientVersion=1.0.0.0] [Greeting]
Imports System.Collections.Generic
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Security
Imports System.Text
Imports System.Threading
Imports System.Xml

Module ChatServer

    Private Class User
        Public UID, Nick, IP, Port, Room As String
    End Class

    Private Users As New List(Of User)
    Private Udp As UdpClient
    Private ClientVersion As String = "1.0.0.0"
    Private Greeting As String = "Welcome to the ValbeRen chat server."

    Sub Main(ByVal args As String())
        Dim udpPort As Integer = If(args.Length > 0, CInt(args(0)), 6502)
        Dim httpPort As Integer = If(args.Length > 1, CInt(args(1)), 8080)
        If args.Length > 2 Then ClientVersion = args(2)
        If args.Length > 3 Then Greeting = args(3)

        Dim web As New HttpListener()
        web.Prefixes.Add("http://127.0.0.1:" & httpPort & "/")
        web.Start()
        Dim webThread As New Thread(Sub() ServeWeb(web))
        webThread.IsBackground = True
        webThread.Start()

        Udp = New UdpClient(New IPEndPoint(IPAddress.Loopback, udpPort))
        Console.WriteLine("ChatServer: UDP 127.0.0.1:" & udpPort & ", HTTP 127.0.0.1:" & httpPort)
        Do
            Dim from As New IPEndPoint(IPAddress.Any, 0)
            Dim data As Byte()
            Try
                data = Udp.Receive(from)
            Catch ex As SocketException
                Continue Do  ' an earlier answer found no one listening
            End Try
            Try
                Handle(Encoding.UTF8.GetString(data), from.Address.ToString())
            Catch ex As Exception
                Console.WriteLine("ChatServer: bad packet from " & from.ToString() & ": " & ex.Message)
            End Try
        Loop
    End Sub

    Private Sub ServeWeb(ByVal web As HttpListener)
        Do
            Dim ctx As HttpListenerContext = web.GetContext()
            Dim body As Byte() = Encoding.ASCII.GetBytes("<ip>" & ctx.Request.RemoteEndPoint.Address.ToString() & "</ip>")
            If ctx.Request.HttpMethod <> "GET" OrElse ctx.Request.Url.AbsolutePath <> "/xml" Then
                ctx.Response.StatusCode = 404
                body = New Byte() {}
            End If
            ctx.Response.ContentType = "text/xml"
            ctx.Response.OutputStream.Write(body, 0, body.Length)
            ctx.Response.Close()
        Loop
    End Sub

    Private Sub Handle(ByVal packet As String, ByVal ip As String)
        Dim doc As New XmlDocument()
        doc.LoadXml(packet)
        Dim p As XmlElement = CType(doc.DocumentElement.FirstChild, XmlElement)
        Console.WriteLine("ChatServer: " & p.Name & " from " & ip & " " & p.GetAttribute("UID"))
        Dim port As String = p.GetAttribute("Port")
        Select Case p.Name
            Case "Login"
                Dim status As String = "Successful login. Welcome, " & p.GetAttribute("Nick") & "."
                If p.GetAttribute("PWD") = "" Then
                    status = "Refused: a password is needed."
                Else
                    Track(p, ip).Room = ""  ' a new logon starts outside any room
                End If
                Send(ip, port, "<LoginStatus" & Attr("Status", status) & Attr("ClientVersion", ClientVersion) & " />" &
                     "<LoginMessage><Message>" & SecurityElement.Escape(Greeting) & "</Message></LoginMessage>")
            Case "Ping"
                Send(ip, port, "<Pong" & Attr("Nick", "ValbeRenChatServer") & Attr("Status", "Active") & " />")
            Case "JoinRoom"
                Dim u As User = Track(p, ip)
                u.Room = p.GetAttribute("RoomName")
                Dim members As New StringBuilder()
                For Each m As User In Users.FindAll(Function(x) x.Room = u.Room)
                    members.Append("<User" & Attr("UID", m.UID) & Attr("Nick", m.Nick) & Attr("IP", m.IP) & Attr("Port", m.Port) & " />")
                Next
                Send(ip, port, "<RoomJoined" & Attr("RoomName", u.Room) & ">" & members.ToString() & "</RoomJoined>")
            Case "RoomListRequest"
                Dim rooms As New List(Of String)
                For Each m As User In Users
                    If m.Room <> "" AndAlso Not rooms.Contains(m.Room) Then rooms.Add(m.Room)
                Next
                Dim list As New StringBuilder()
                For Each r As String In rooms
                    list.Append("<Room" & Attr("Name", r) & " />")
                Next
                Send(ip, port, "<RoomList>" & list.ToString() & "</RoomList>")
            Case "LeaveRoom", "RemoveUser"
                For Each m As User In Users.FindAll(Function(x) x.UID = p.GetAttribute("UID"))
                    m.Room = ""
                Next
        End Select
    End Sub

    ' Records the sender, or updates it, from a Login or JoinRoom packet.
    Private Function Track(ByVal p As XmlElement, ByVal ip As String) As User
        Dim u As User = Users.Find(Function(m) m.UID = p.GetAttribute("UID"))
        If u Is Nothing Then
            u = New User With {.UID = p.GetAttribute("UID"), .Room = ""}
            Users.Add(u)
        End If
        u.Nick = p.GetAttribute("Nick")
        u.IP = ip
        u.Port = p.GetAttribute("Port")
        Return u
    End Function

    Private Function Attr(ByVal name As String, ByVal value As String) As String
        Return " " & name & "=""" & SecurityElement.Escape(value) & """"
    End Function

    Private Sub Send(ByVal ip As String, ByVal port As String, ByVal body As String)
        Dim bytes As Byte() = Encoding.UTF8.GetBytes("<?xml version=""1.0""?><ValbeRenChatPacket>" & body & "</ValbeRenChatPacket>")
        Udp.Send(bytes, bytes.Length, ip, CInt(port))
    End Sub

End Module
