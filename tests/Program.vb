Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading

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

    ''' <summary>Starts the program in a new working folder holding settings (none when Nothing).</summary>
    Public Sub Run(ByVal settings As String, ByVal steps As Action(Of Form1), Optional ByVal args As String() = Nothing)
        Folder = Path.Combine(Path.GetTempPath(), "LorveRen-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Folder)
        Environment.CurrentDirectory = Folder
        If settings IsNot Nothing Then File.WriteAllText(Path.Combine(Folder, "LorveRenSettings.xml"), settings)
        Messages.Clear()
        Seen.Clear()
        Dim failure As Exception = Nothing
        Dim started As Boolean = False
        Dim ui As New Thread(
            Sub()
                ' Two timers: Mono does not fire a timer again while its Tick runs, and the steps run in one.
                Dim answerer As New Windows.Forms.Timer With {.Interval = 100}
                Dim starter As New Windows.Forms.Timer With {.Interval = 100}
                AddHandler answerer.Tick, AddressOf AnswerDialogs
                AddHandler starter.Tick,
                    Sub()
                        Dim main As Form1 = Application.OpenForms.OfType(Of Form1)().FirstOrDefault()
                        If started OrElse main Is Nothing OrElse Not main.Visible Then Exit Sub
                        started = True
                        Try
                            steps(main)
                        Catch ex As Exception
                            failure = ex
                        End Try
                        main.Close()
                    End Sub
                answerer.Start()
                starter.Start()
                My.Application.Run(If(args, New String() {}))
                answerer.Stop()
                starter.Stop()
            End Sub)
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
        If Not ui.Join(TimeSpan.FromSeconds(90)) Then Throw New TimeoutException("The program did not end.")
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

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
                f.BeginInvoke(New MethodInvoker(Sub() answer(f)))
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

    ''' <summary>Answers an InputBox with the text given.</summary>
    Public Sub Type(ByVal text As String)
        Answers.Enqueue(Sub(f)
                            f.Controls.OfType(Of TextBox)().First().Text = text
                            f.AcceptButton.PerformClick()
                        End Sub)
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

''' <summary>The stand-in chat server from stubs/, started for one test class; My.Settings points the client's IP lookup at it.</summary>
Public Class StandIn
    Implements IDisposable

    Public ReadOnly UdpPort As Integer = FreePort()
    Public ReadOnly HttpPort As Integer = FreePort()
    Private ReadOnly Server As Process

    Public Sub New()
        Dim info As New ProcessStartInfo("mono", String.Format("ChatServer.exe {0} {1} ""{2}""", UdpPort, HttpPort, My.Application.Info.Version))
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
