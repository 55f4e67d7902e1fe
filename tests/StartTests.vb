Public Class StartTests
    Implements IClassFixture(Of StandIn)

    Private ReadOnly Server As StandIn

    Public Sub New(ByVal server As StandIn)
        Me.Server = server
    End Sub

    <Fact>
    Public Sub StartLoadsSettingsAndShowsAddresses()
        Dim port As Integer = FreePort()
        Run(SettingsXml(Server.UdpPort, port, "alice"),
            Sub(f)
                Assert.Equal(CStr(port), f.lblMyPort.Text)
                Assert.EndsWith(" / 127.0.0.1", f.lblMyIP.Text)
                Assert.Equal({}, Messages)
            End Sub)
    End Sub

    <Fact>
    Public Sub AboutShowsVersion()
        Run(SettingsXml(Server.UdpPort, FreePort(), "alice"),
            Sub(f)
                Dim about As AboutBox = Nothing
                Answers.Enqueue(Sub(d)
                                    about = d
                                    d.Close()
                                End Sub)
                f.itmAbout.PerformClick()
                Assert.Equal("Version " & My.Application.Info.Version.ToString(), about.LabelVersion.Text)
            End Sub)
    End Sub

End Class
