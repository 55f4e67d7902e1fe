Imports System.Net.Sockets
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Xml

Module globals

    'Needed to flash the icon in the taskbar when a new message comes in
    <System.Runtime.InteropServices.StructLayout( _
     System.Runtime.InteropServices.LayoutKind.Sequential)> _
    Private Structure FLASHWINFO
        ''' <summary>
        ''' Fields follow the native FLASHWINFO order, and sequential layout keeps that order when
        ''' the structure is passed by reference.
        ''' </summary>
        Public cbSize As Integer        '' UINT
        Public hwnd As Integer          '' HANDLE
        Public dwFlags As Integer       '' DWORD
        Public uCount As Integer        '' UINT
        Public dwTimeout As Integer     '' DWORD
    End Structure

    ''' <summary>
    ''' The empty body is normal for DllImport: calls are bound to the User32 export of the same
    ''' name.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("User32", CharSet:=System.Runtime.InteropServices.CharSet.Auto, SetLastError:=True)> _
    Private Function FlashWindowEx(ByRef pfwi As FLASHWINFO) As Boolean

    End Function

    <System.Runtime.InteropServices.DllImport("User32", CharSet:=System.Runtime.InteropServices.CharSet.Auto, SetLastError:=True)> _
    Public Function GetForegroundWindow() As Integer

    End Function

    Private Const FLASHW_STOP As Integer = 0 'Stop flashing. The system restores the window to its original state.
    Private Const FLASHW_CAPTION As Integer = 1 'Flash the window caption.
    Private Const FLASHW_TRAY As Integer = 2 'Flash the taskbar button.
    Private Const FLASHW_ALL As Integer = 3 'Flash both the window caption and taskbar button.
    Private Const FLASHW_TIMER As Integer = 4 'Flash continuously, until the FLASHW_STOP flag is set.
    ''' <summary>
    ''' WindowFlash combines this with FLASHW_ALL, so the caption and taskbar button flash until the
    ''' user brings the window forward.
    ''' </summary>
    Private Const FLASHW_TIMERNOFG As Integer = 12 'Flash continuously until the window comes to the foreground.

    'Declarations
    Public Enum PacketType As Integer

        ''' <summary>
        ''' CreatePacket writes each member's name as an XML element name, so renaming a member
        ''' changes the packet text; the numeric values are never sent.
        ''' </summary>
        Login
        Ping
        Pong
        LeaveRoom
        JoinRoom
        RoomListRequest
        PublicMessage
        PrivateMessage
        AFK
        BAK
        ConnTest
        ConnResp
        RemoveUser

    End Enum

    Public Structure RoomUser

        Dim UID As String
        Dim Nick As String
        Dim IP As String
        Dim Port As String
        Dim LastCheckin As DateTime

    End Structure

    Public Structure IncomingMsg
        Dim IP As String
        Dim Msg As String
    End Structure

    Public MyPort As Integer
    Public MyUID As String
    Public MyNick As String
    Public MyPwd As String
    Public PrivateChats As ArrayList = New ArrayList()

    ''' <summary>
    ''' Bundles one send so it can travel through the single Object argument of a thread pool work
    ''' item.
    ''' </summary>
    Private Structure MsgPacket
        Dim Msg As String
        Dim IP As String
        Dim Port As String
    End Structure


    Public CrLf As Char() = {ControlChars.Cr, ControlChars.Lf}

    ''' <summary>
    ''' Returns at once and the send happens later on a pool thread, so messages queued back to back
    ''' may go out in any order, and send errors never reach the caller.
    ''' </summary>
    Public Sub QueueMessage(ByVal msg As String, ByVal IP As String, ByVal Port As String)

        'Add a user-defined element to a ThreadPool queue, to have the background thread do the real work.
        Dim packet As MsgPacket

        packet.Msg = msg
        packet.IP = IP
        packet.Port = Port

        ' The structure is boxed here, so SendMessage works on its own copy of the three values.
        Threading.ThreadPool.QueueUserWorkItem(AddressOf SendMessage, packet)
    End Sub

    Private Sub SendMessage(ByVal obj As Object)

        'This runs from the background thread pool

        'Cast the object that's passed back as the type that was originally queued
        Dim packet As MsgPacket = CType(obj, MsgPacket)

        ' A fresh client for each message means no socket is shared between pool threads.
        Dim MyUDPClient As New UdpClient()


        Dim SendBytes As [Byte]() = System.Text.Encoding.UTF8.GetBytes(packet.Msg)

        Try
            ' The port text goes through CType, so "5000" becomes 5000, while non-numeric text
            ' throws here; Finally still closes the client.
            MyUDPClient.Send(SendBytes, SendBytes.Length, packet.IP, CType(packet.Port, Integer))
        Finally
            MyUDPClient.Close()
        End Try

    End Sub

    Public MyFont As Font
    Public MyFontColor As Color
    Public MyBgColor As Color
    Public MessageTimestampsOn As Boolean
    Public PlaySounds As Boolean
    Public ShowUserIDs As Boolean


    ''' <summary>
    ''' The font becomes its culture-invariant text description, then UTF-8 bytes, then Base64, so
    ''' the result holds only Base64 characters; any failure gives an empty string.
    ''' </summary>
    Public Function SerializeFontObject(ByVal fnt As Font) As String

        Dim converter As FontConverter = New FontConverter

        Try
            Return System.Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(converter.ConvertToInvariantString(fnt)))
        Catch
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' Reverses SerializeFontObject and returns Nothing if the input is not valid Base64 or the
    ''' text does not parse as a font, so callers must check for Nothing.
    ''' </summary>
    Public Function DeserializeFontObject(ByVal fnt As String) As Font

        Dim converter As FontConverter = New FontConverter
        Dim text As String

        Try
            text = System.Text.Encoding.UTF8.GetString(System.Convert.FromBase64String(fnt))
        Catch
            Return Nothing
        End Try

        Try
            Return CType(converter.ConvertFromInvariantString(text), Font)
        Catch
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Builds an indented XML document: a ValbeRenChatPacket root holding one element named after
    ''' pt, with attributes taken from MyUID, MyPwd, MyPort and MyNick, and optionally a Message
    ''' element. For example, JoinRoom with "Lobby" gives a JoinRoom element with UID, Port, Nick
    ''' and RoomName attributes.
    ''' </summary>
    Public Function CreatePacket(ByVal pt As PacketType, Optional ByVal msg As String = "", Optional ByVal RoomName As String = "") As String

        'Create the VSF packet that we'll pass to the XML object's LoadXml method
        Dim strWriter As TextWriter = New StringWriter()
        Dim xmlWriter As XmlTextWriter = New XmlTextWriter(strWriter)

        With xmlWriter
            .IndentChar = " "c
            .Indentation = 4
            .Formatting = Formatting.Indented

            .WriteStartDocument()
            .WriteStartElement("ValbeRenChatPacket")
            ' PacketType.Ping becomes a Ping element, for example.
            .WriteStartElement(pt.ToString())

            Select Case pt

                Case PacketType.Login
                    .WriteAttributeString("UID", MyUID)
                    .WriteAttributeString("PWD", MyPwd)
                    .WriteAttributeString("Port", CStr(MyPort))
                    .WriteAttributeString("Nick", MyNick)

                Case PacketType.Ping, PacketType.Pong, PacketType.JoinRoom, _
                     PacketType.RoomListRequest, PacketType.PublicMessage, _
                     PacketType.PrivateMessage, PacketType.AFK, PacketType.BAK, _
                     PacketType.ConnTest, PacketType.ConnResp

                    .WriteAttributeString("UID", MyUID)
                    .WriteAttributeString("Port", CStr(MyPort))
                    .WriteAttributeString("Nick", MyNick)
                    If pt = PacketType.JoinRoom Then
                        .WriteAttributeString("RoomName", RoomName)
                    End If
                    ' For these four types, msg travels as the Status attribute, not as a Message
                    ' element.
                    If pt = PacketType.ConnResp Or pt = PacketType.Pong Or pt = PacketType.ConnTest Or pt = PacketType.Ping Then
                        .WriteAttributeString("Status", msg)
                    End If

                Case PacketType.LeaveRoom
                    .WriteAttributeString("UID", MyUID)

                ' Here msg is the UID of the user being removed, not the local user's own.
                Case PacketType.RemoveUser
                    .WriteAttributeString("UID", msg)

            End Select

            ' The type element is closed first, so Message is written as its sibling under the
            ' root.
            .WriteEndElement()

            If pt = PacketType.PrivateMessage Or pt = PacketType.PublicMessage Or pt = PacketType.AFK Then
                ' With no text, these three types give an empty string instead of a packet, and
                ' callers have to check for that before queueing.
                If msg = "" Then
                    Return ""
                Else
                    xmlWriter.WriteElementString("Message", msg)
                End If
            End If

            .WriteEndElement()
            .WriteEndDocument()

            .Flush()
            .Close()

        End With

        ' Closing the StringWriter keeps its buffer, so ToString still returns the whole document.
        strWriter.Close()

        Return strWriter.ToString()
    End Function

    Public Sub OpenLink(ByVal link As String)
        'Mono's shell execute never hands a link to the desktop's opener, so it is called here directly.
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            ' The link is wrapped in double quotes so that a link containing spaces stays one
            ' argument to xdg-open.
            Process.Start("xdg-open", """" & link & """")
        Else
            Process.Start(link)
        End If
    End Sub

    Public Sub WindowFlash(ByVal hwnd As Integer)

        Dim fwi As FLASHWINFO

        With fwi
            ' The native call reads cbSize to learn the structure's size, so it must be the
            ' marshalled size of these five Integers.
            .cbSize = Marshal.SizeOf(fwi)
            .hwnd = hwnd
            ' 3 Or 12 = 15: the caption and taskbar button flash together until the window reaches
            ' the foreground.
            .dwFlags = FLASHW_ALL Or FLASHW_TIMERNOFG
            ' With zero here, the timer flag alone keeps the flashing going, and a zero timeout
            ' leaves the rate to the system default.
            .uCount = 0
            .dwTimeout = 0
        End With

        'Flash the window
        FlashWindowEx(fwi)

    End Sub

End Module
