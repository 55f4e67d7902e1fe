''' <summary>
''' Shows a block of earlier chat text in the user's chosen font and colours, and opens links
''' clicked in it once they pass a scheme check.
''' </summary>
Public Class Scrollback

    Public Sub New(ByVal Content As String)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        With txtScrollback
            .Font = MyFont
            .ForeColor = MyFontColor
            .BackColor = MyBgColor
            .Text = Content
        End With

    End Sub


    Private Sub txtScrollback_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkClickedEventArgs) Handles txtScrollback.LinkClicked

        Dim target As Uri = Nothing
        ' A link failing these rules gets a message instead of being opened.
        If Not TryGetLinkUri(e.LinkText, target) Then
            MsgBox("Evidently, that wasn't a valid link.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        Try
            ' Errors from opening the link are shown to the user rather than thrown.
            OpenLink(target.AbsoluteUri)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & "Evidently, that wasn't a valid link.", MsgBoxStyle.Exclamation)
        End Try

    End Sub

    Private Shared Function TryGetLinkUri(ByVal link As String, ByRef target As Uri) As Boolean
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
