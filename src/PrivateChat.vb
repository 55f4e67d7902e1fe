' Runs one private conversation window with a single peer, whose details are held in ru. NewMsg
' parses each incoming XML packet and refreshes the peer's nick, UID, port and IP from it.
' MsgToChatWindow then prefixes the text with an optional time and the nick, and ToChatWindow
' appends it, moving to the UI thread when needed. Sending queues a PrivateMessage packet to the
' stored address and echoes it under the user's own identity.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

Public Class PrivateChat

    ''' <summary>
    ''' The peer. NewMsg overwrites its address and identity from each incoming packet, so replies
    ''' go to wherever the latest message came from.
    ''' </summary>
    Private ru As RoomUser

    ''' <summary>
    ''' Lets ToChatWindow run itself again on the UI thread; a one-slot array of each call's own
    ''' carries the message as the Invoke argument.
    ''' </summary>
    Delegate Sub ToChatWindowDelegate(ByVal msg As String)
    Private ChatDelegate As New ToChatWindowDelegate(AddressOf ToChatWindow)

    Friend Sub New(ByVal rmUsr As RoomUser)

        InitializeComponent()
        Me.Show()

        ru = rmUsr

        With txtChat
            .Font = MyFont
            .ForeColor = MyFontColor
            .BackColor = MyBgColor
        End With
        Me.Text = "Private Chat - " & ru.Nick

    End Sub

    ''' <summary>
    ''' Builds the window from a first incoming message. NewMsg fills ru and the title, so no nick
    ''' is passed in.
    ''' </summary>
    Friend Sub New(ByVal rcvd As IncomingMsg)

        InitializeComponent()

        Me.Show()
        NewMsg(rcvd)

        With txtChat
            .Font = MyFont
            .ForeColor = MyFontColor
            .BackColor = MyBgColor
        End With

    End Sub

    Friend Sub NewMsg(ByVal rcvd As IncomingMsg)

        ru.IP = rcvd.IP
        Dim Msg As String = ""

        Dim stringReader As New StringReader(rcvd.Msg)
        Dim reader As New XmlTextReader(stringReader)

        Dim keepgoing As Boolean

        With reader
            .WhitespaceHandling = WhitespaceHandling.None
            .DtdProcessing = DtdProcessing.Ignore

            ' Scans until the PrivateMessage start element. The inner loop then consumes the rest
            ' of the document, so only one such element is handled, and with several Message
            ' elements the last one's text wins.
            keepgoing = .Read
            While keepgoing
                If .IsStartElement() Then
                    Select Case .Name
                        Case "PrivateMessage"
                            .MoveToAttribute("Nick")
                            ru.Nick = .Value

                            .MoveToAttribute("UID")
                            ru.UID = .Value

                            .MoveToAttribute("Port")
                            ru.Port = .Value

                            While keepgoing
                                If .IsStartElement And .Name = "Message" Then
                                    Msg = .ReadString
                                End If
                                keepgoing = .Read
                            End While
                    End Select ' name
                End If ' start element
                keepgoing = .Read
            End While ' keepgoing

            .Close()
        End With ' with reader 

        stringReader.Close()

        Me.Text = "Private Chat - " & ru.Nick

        ' If no Message element was found, Msg stays empty, but the nick prefix still makes the
        ' shown line non-empty.
        MsgToChatWindow(ru, Msg)

    End Sub

    Private Sub ToChatWindow(ByVal msg As String)
        ' Empty text is dropped here. Lines formatted by MsgToChatWindow are never empty.
        If msg = "" Then Exit Sub
        If txtChat.InvokeRequired Then
            Dim ChatObject(0) As Object
            ChatObject(0) = msg
            Try
                ' Invoke re-enters this method on the thread that owns txtChat, which then takes
                ' the Else branch.
                txtChat.Invoke(ChatDelegate, ChatObject)
            Catch ex As Exception
                MsgBox("Error in ToChatWindow:" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical)
            End Try

        Else
            txtChat.AppendText(msg)
            txtChat.Select(txtChat.Text.Length, 0)
            txtChat.ScrollToCaret()

            ' Flash the window when it isn't in front; otherwise return focus to the input box.
            If Me.Handle.ToInt32 <> GetForegroundWindow Then
                WindowFlash(Me.Handle.ToInt32)
            Else
                txtSend.Focus()
            End If

        End If

    End Sub

    Private Sub PrivateChat_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' A closed window can't take messages: the next one from this user opens a new window.
        PrivateChats.Remove(Me)
    End Sub

    Private Sub MsgToChatWindow(ByVal rmUsr As RoomUser, ByVal msg As String)
        ' Formats a room msg for the chat window

        Dim s As String = ""
        ' Example: with timestamps on, IDs off, nick bob and text hi, the line is "(time) <bob>
        ' hi" plus CrLf. With IDs on, the tag becomes <uid:bob>.
        Dim ts As String = Now.ToShortTimeString

        If MessageTimestampsOn = True Then s = "(" & ts & ") "

        If ShowUserIDs = True Then
            s &= "<" & rmUsr.UID & ":" & rmUsr.Nick & "> "
        Else
            s &= "<" & rmUsr.Nick & "> "
        End If

        s &= msg & vbCrLf

        ToChatWindow(s)

    End Sub

    Private Sub btnSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSend.Click

        ' Trailing CrLf characters are trimmed, so a message made only of line breaks is not sent.
        Dim s As String = txtSend.Text.TrimEnd(CrLf)
        If s.Length = 0 Then
            Exit Sub
        End If
        Dim u As RoomUser

        QueueMessage(CreatePacket(PacketType.PrivateMessage, s, ""), ru.IP, ru.Port)
        txtSend.Clear()

        ' The local echo uses the user's own identity. IP is left blank because the formatting
        ' reads only Nick and UID.
        With u
            .Nick = MyNick
            .UID = MyUID
            .IP = ""
            .Port = MyPort
        End With

        MsgToChatWindow(u, s)

    End Sub

 
    Private Sub txtSend_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSend.KeyUp

        ' Enter sends; Shift+Enter is left alone so a line break can be typed.
        If e.KeyCode = Keys.Enter Then
            If e.Shift = True Then
                Exit Sub
            Else
                btnSend.PerformClick()
            End If
        End If
    End Sub

    Private Sub txtChat_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkClickedEventArgs) Handles txtChat.LinkClicked

        Dim target As Uri = Nothing
        If Not TryGetLinkUri(e.LinkText, target) Then
            MsgBox("Evidently, that wasn't a valid link.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        Try
            OpenLink(target.AbsoluteUri)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & "Evidently, that wasn't a valid link.", MsgBoxStyle.Exclamation)
        End Try

    End Sub

    Friend Shared Function TryGetLinkUri(ByVal link As String, ByRef target As Uri) As Boolean
        If String.IsNullOrEmpty(link) Then Return False
        If Not Uri.TryCreate(link, UriKind.Absolute, target) Then
            If Not link.StartsWith("www.", StringComparison.OrdinalIgnoreCase) OrElse _
               Not Uri.TryCreate(Uri.UriSchemeHttp & Uri.SchemeDelimiter & link, UriKind.Absolute, target) Then
                Return False
            End If
        End If
        Select Case target.Scheme
            Case Uri.UriSchemeHttp, Uri.UriSchemeHttps, Uri.UriSchemeFtp, Uri.UriSchemeMailto, Uri.UriSchemeNews, Uri.UriSchemeNntp
                Return True
        End Select
        Return False
    End Function
End Class
