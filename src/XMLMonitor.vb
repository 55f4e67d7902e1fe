Public Class XMLMonitor

    Private Declare Function GetSystemMenu Lib "user32" (ByVal hwnd As Integer, _
    ByVal revert As Integer) As Integer

    Private Declare Function EnableMenuItem Lib "user32" (ByVal menu As Integer, _
    ByVal ideEnableItem As Integer, _
    ByVal enable As Integer) As Integer

    Const SC_CLOSE = &HF060
    Const MF_BYCOMMAND = &H0
    Const MF_GRAYED = &H1
    Const MF_ENABLED = &H0

    'Declarations
    Public Delegate Sub ToXMLWindowDelegate(ByVal msg As String)
    Dim XMLDelegate As New ToXMLWindowDelegate(AddressOf ToXMLWindow)

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub XMLMonitor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Remove the close button
        DisableFormCloseButton(Me)

        'Set the font and colors, according to the user preferences
        With txtXML
            .Font = MyFont
            .ForeColor = MyFontColor
            .BackColor = MyBgColor
        End With
    End Sub


    Public Sub DisplayXML(ByVal msg As String)

        'Appends a timestamp and the incoming message
        ToXMLWindow(vbCrLf & _
                    "*** (" & Now().ToShortTimeString() & ") ***" & vbCrLf & _
                    msg)
    End Sub


    Private Sub ToXMLWindow(ByVal msg As String)

        'Where all incoming XML gets appended
        If msg = "" Then Exit Sub

        If txtXML.InvokeRequired Then
            Dim XMLObject(0) As Object
            XMLObject(0) = msg
            Try
                'Call this function again from the correct thread
                txtXML.Invoke(XMLDelegate, XMLObject)
            Catch ex As Exception
                MsgBox("Error in ToXMLWindow:" & vbCrLf & vbCrLf & _
                        ex.Message, MsgBoxStyle.Critical)
            End Try
        Else
            'Append the message
            txtXML.AppendText(msg)
            'Set the last character in the window as the selection point and scroll so it's visible.
            txtXML.Select(txtXML.Text.Length, 0)
            txtXML.ScrollToCaret()
        End If
    End Sub

    Public Sub DisableFormCloseButton(ByVal form As Form)

        Dim hMenu As Integer = GetSystemMenu(form.Handle.ToInt32, 0)

        Select Case EnableMenuItem(hMenu, SC_CLOSE, MF_GRAYED)
            Case 0
                ' success
            Case 1
                ' already disabled
            Case -1
                Throw New Exception("The Close menu item does not exist.")
        End Select
    End Sub
    Public Sub EnableFormCloseButton(ByVal form As Form)

        Dim hMenu As Integer = GetSystemMenu(form.Handle.ToInt32, 0)

        EnableMenuItem(hMenu, SC_CLOSE, MF_ENABLED)
    End Sub

    Private Sub XMLMonitor_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        DisableFormCloseButton(Me)
    End Sub

End Class
