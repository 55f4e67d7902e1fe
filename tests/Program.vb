Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Text
Imports System.Threading
Imports System.Xml

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the program in the test: My.Application.Run on a thread of its own, as MyApplication.Main
''' runs it, with the test's steps running inside its message loop. Message boxes are read and
''' closed; other dialogs get the answers the test queued, in order.
''' </summary>
Friend Module Program

    Public Messages As New List(Of String)
    Public Answers As New Queue(Of Action(Of Form))
    Public Folder As String
    Private Seen As New List(Of Form)

    ''' <summary>Starts the program in a working folder (a new one unless given) holding settings (none when Nothing).</summary>
    Public Sub Run(ByVal settings As String, ByVal steps As Action(Of Form1), Optional ByVal args As String() = Nothing, Optional ByVal inFolder As String = Nothing)
        Folder = If(inFolder, Path.Combine(Path.GetTempPath(), "LorveRen-" & Guid.NewGuid().ToString("N")))
        Directory.CreateDirectory(Folder)
        Environment.CurrentDirectory = Folder
        If settings IsNot Nothing Then File.WriteAllText(Path.Combine(Folder, "LorveRenSettings.xml"), settings)
        Messages.Clear()
        ' A new process starts with the globals module at its defaults.
        MessageTimestampsOn = False : ShowUserIDs = False : PlaySounds = False
        MyFont = Nothing : MyFontColor = Color.Empty : MyBgColor = Color.Empty
        Dim failure As Exception = Nothing
        Dim started As Boolean = False
        Dim idle As Integer = Busy()
        Dim program As Action =
            Sub()
                ' Two timers: Mono does not fire a timer again while its Tick runs, and the steps run in one.
                Dim answerer As New Windows.Forms.Timer With {.Interval = 100}
                Dim starter As New Windows.Forms.Timer With {.Interval = 100}
                AddHandler answerer.Tick, AddressOf AnswerDialogs
                ' The steps start once Form1_Load is over and the window is shown; My.Forms.Form1 is the
                ' instance that MyApplication.OnCreateMainForm makes the main form.
                Dim main As Form1 = My.Forms.Form1
                Dim shown As Boolean = False
                AddHandler main.Shown, Sub() shown = True
                AddHandler starter.Tick,
                    Sub()
                        If started OrElse Not shown Then Exit Sub
                        started = True
                        Try
                            steps(main)
                        Catch ex As Exception
                            failure = ex
                        End Try
                        If main.IsDisposed Then Exit Sub  ' the steps ended the program
                        ' Message boxes the steps set off are read and closed before the program ends.
                        Pump(0.3)
                        WaitFor(Function() Not Application.OpenForms.Cast(Of Form)().Any(Function(x) x.GetType().Name = "MessageBoxForm"), 5)
                        ' Logged off first, so that its own LeaveRoom comes back while the window is there: boxes shown
                        ' on pool threads for a closed window can deadlock Mono's X11 driver with this thread.
                        If main.tsbLogon.Text = "Logoff" Then main.tsbLogon.PerformClick() : WaitFor(Function() Not InRoom(main), 5)
                        ' The program's process would end here with all its windows; in the test they are closed.
                        For Each other As Form In Application.OpenForms.Cast(Of Form)().ToList()
                            If other IsNot main AndAlso Not other.InvokeRequired Then other.Close()
                        Next
                        main.Close()
                    End Sub
                answerer.Start()
                starter.Start()
                My.Application.Run(If(args, New String() {}))
                answerer.Stop()
                starter.Stop()
                For Each other As Form In Application.OpenForms.Cast(Of Form)().ToList()
                    other.Dispose()  ' the next test must not find them
                Next
                ' A real process would end here with all it still has in flight. In the test that work goes on: when
                ' the program ended itself in a room, its own LeaveRoom comes back to the closed window, waits on this
                ' thread and then shows message boxes on others. So this thread pumps until the program has left its
                ' room and the thread pool has been as idle as before the start for a while, closing such boxes unread.
                Dim deadline As Date = Now.AddSeconds(30)
                Dim quiet As Date = Now
                Do While Now < deadline AndAlso (Now < quiet.AddSeconds(0.3) OrElse InRoom(main))
                    If Busy() > idle Then quiet = Now
                    For Each other As Form In Application.OpenForms.Cast(Of Form)().ToList()
                        If Not Seen.Contains(other) Then Seen.Add(other) : other.BeginInvoke(New MethodInvoker(AddressOf other.Close))
                    Next
                    Application.DoEvents()
                    Thread.Sleep(20)
                Loop
            End Sub
        Dim ui As New Thread(Sub()
                                 Try
                                     program()
                                 Catch ex As Exception
                                     failure = ex  ' the program could not start (no display, say) or what it threw ended it
                                 End Try
                             End Sub)
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
        If Not ui.Join(TimeSpan.FromSeconds(90)) Then Throw New TimeoutException("The program did not end.")
        Answers.Clear()
        ' A real process ends with the program; here what it left is collected now, while no window is at
        ' work, as libgdiplus frees fonts on the finalizer thread unsafely beside another thread's drawing.
        GC.Collect()
        GC.WaitForPendingFinalizers()
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    ''' <summary>Whether the program still counts itself among the people in its room.</summary>
    Private Function InRoom(ByVal main As Form1) As Boolean
        Dim room As FieldInfo = GetType(Form1).GetField("alRoomUser", BindingFlags.NonPublic Or BindingFlags.Instance)
        Return CType(room.GetValue(main), ArrayList).ToArray().Any(Function(ru) ru.UID = MyUID)
    End Function

    ''' <summary>Thread-pool threads at work.</summary>
    Private Function Busy() As Integer
        Dim available, maximum, ports As Integer
        ThreadPool.GetAvailableThreads(available, ports)
        ThreadPool.GetMaxThreads(maximum, ports)
        Return maximum - available
    End Function

    Private Sub AnswerDialogs()
        For Each f As Form In New List(Of Form)(Application.OpenForms.Cast(Of Form)())
            If Seen.Contains(f) OrElse Not f.Visible Then Continue For
            If f.GetType().Name = "MessageBoxForm" Then
                Seen.Add(f)
                Messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                f.BeginInvoke(New MethodInvoker(AddressOf f.Close))
            ElseIf f.Modal AndAlso Answers.Count > 0 Then
                Seen.Add(f)
                Dim answer As Action(Of Form) = Answers.Dequeue()
                f.BeginInvoke(New MethodInvoker(Sub()
                                                    Try
                                                        answer(f)
                                                    Catch ex As Exception
                                                        Messages.Add("The test's answer failed: " & ex.ToString())
                                                        f.Close()
                                                    End Try
                                                End Sub))
            End If
        Next
    End Sub

    ''' <summary>Pumps the program's messages until the condition holds; False after the time is up.</summary>
    Public Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Double = 10) As Boolean
        Dim deadline As Date = Now.AddSeconds(seconds)
        Do Until condition()
            If Now > deadline Then Return False
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
        Return True
    End Function

    ''' <summary>Pumps the program's messages for a while (for what must not happen).</summary>
    Public Sub Pump(Optional ByVal seconds As Double = 1)
        WaitFor(Function() False, seconds)
    End Sub

    ''' <summary>Answers the next InputBox with the text given.</summary>
    Public Sub Type(ByVal text As String)
        Answers.Enqueue(Sub(f)
                            f.Controls.OfType(Of TextBox)().First().Text = text
                            f.AcceptButton.PerformClick()
                        End Sub)
    End Sub

    ''' <summary>Answers the next dialog with OK after the given change.</summary>
    Public Sub Accept(ByVal change As Action(Of Form))
        Answers.Enqueue(Sub(f)
                            change(f)
                            f.DialogResult = DialogResult.OK
                        End Sub)
    End Sub

    Public Function ChatShows(ByVal f As Form1, ByVal text As String) As Boolean
        Return WaitFor(Function() f.txtChat.Text.Contains(text))
    End Function

    Public Function IconOf(ByVal f As Form1, ByVal nick As String) As String
        Return If(f.lstPeople.Items.ContainsKey(nick), f.lstPeople.Items(nick).ImageKey, Nothing)
    End Function

    ''' <summary>Logs on with settings that auto-join the room, where the peer already is.</summary>
    Public Sub Enter(ByVal f As Form1, ByVal server As StandIn, ByVal peer As Peer, ByVal room As String)
        peer.Send(server.UdpPort, "JoinRoom", "RoomName=""" & room & """")
        Assert.NotNull(peer.Receive("RoomJoined"))
        f.tsbLogon.PerformClick()
        Assert.NotNull(peer.Receive("JoinRoom"))  ' the client greets each member the server listed
        Assert.True(WaitFor(Function() IconOf(f, peer.Uid) = "Green.gif" AndAlso IconOf(f, "alice") = "Green.gif"))
    End Sub

    Public Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        FreePort = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
    End Function

    Public Function SettingsXml(ByVal serverPort As Integer, ByVal myPort As Integer, ByVal uid As String,
                                Optional ByVal pwd As String = "secret", Optional ByVal room As String = "") As String
        Return "<LorveRen><ServerSettings><ServerIP>127.0.0.1</ServerIP><ServerPort>" & serverPort & "</ServerPort></ServerSettings>" &
               "<ClientSettings><MyPort>" & myPort & "</MyPort></ClientSettings>" &
               "<UserInfo><MyUID>" & uid & "</MyUID><MyNick>" & uid & "</MyNick>" & If(pwd = "", "", "<MyPwd>" & pwd & "</MyPwd>") & "</UserInfo>" &
               If(room = "", "", "<FavoriteChatRoom><RoomName>" & room & "</RoomName></FavoriteChatRoom>") & "</LorveRen>"
    End Function

End Module

''' <summary>The stand-in chat server from stubs/; My.Settings points the client's IP lookup at it.</summary>
Public Class StandIn
    Implements IDisposable

    Public ReadOnly UdpPort As Integer = FreePort()
    Public ReadOnly HttpPort As Integer = FreePort()
    Private ReadOnly Server As Process

    Public Sub New()
        Me.New(My.Application.Info.Version.ToString())
    End Sub

    Friend Sub New(ByVal clientVersion As String)
        Dim info As New ProcessStartInfo("mono", String.Format("ChatServer.exe {0} {1} ""{2}""", UdpPort, HttpPort, clientVersion))
        info.WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        Server = Process.Start(info)
        Server.StandardOutput.ReadLine()  ' it has bound its ports
        My.Settings("MyGetUri") = "http://127.0.0.1:" & HttpPort & "/xml"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Kill()
    End Sub

End Class

''' <summary>The other user in the room, played by the test over UDP on 127.0.0.1.</summary>
Public Class Peer
    Implements IDisposable

    Public ReadOnly Uid As String
    Public ReadOnly Port As Integer
    Private ReadOnly Udp As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))

    Public Sub New(ByVal uid As String)
        Me.Uid = uid
        Port = CType(Udp.Client.LocalEndPoint, IPEndPoint).Port
    End Sub

    ''' <summary>Sends a packet as CreatePacket writes it: the type's element with UID, Port and Nick, then any Message.</summary>
    Public Sub Send(ByVal toPort As Integer, ByVal type As String, Optional ByVal attributes As String = "", Optional ByVal message As String = Nothing)
        Dim xml As String = String.Format("<?xml version=""1.0""?><ValbeRenChatPacket><{0} UID=""{1}"" Port=""{2}"" Nick=""{1}"" {3} />{4}</ValbeRenChatPacket>",
                                          type, Uid, Port, attributes, If(message Is Nothing, "", "<Message>" & message & "</Message>"))
        Dim bytes As Byte() = Encoding.UTF8.GetBytes(xml)
        Udp.Send(bytes, bytes.Length, "127.0.0.1", toPort)
    End Sub

    ''' <summary>Waits, pumping the program, for a packet holding the element named; other packets are passed over.</summary>
    Public Function Receive(ByVal type As String, Optional ByVal seconds As Double = 10) As XmlDocument
        Dim doc As XmlDocument = Nothing
        WaitFor(Function()
                    Do While Udp.Available > 0
                        Dim from As New IPEndPoint(IPAddress.Any, 0)
                        Dim d As New XmlDocument()
                        d.LoadXml(Encoding.UTF8.GetString(Udp.Receive(from)))
                        If d.GetElementsByTagName(type).Count > 0 Then doc = d : Return True
                    Loop
                    Return False
                End Function, seconds)
        Return doc
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Udp.Close()
    End Sub

End Class
