''' <summary>
''' Lists the room names from the given list. With none, Join is hidden and a hint is shown.
''' Otherwise, Join passes the selected name to Form1.JoinRoom and closes the window.
''' </summary>
Public Class RoomList

    Public Sub New(ByVal RoomList As ArrayList)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        lstRooms.DataSource = RoomList

        If lstRooms.Items.Count = 0 Then
            btnJoin.Visible = False
            lblMsg.Text = "Try creating a room and wait for someone to show up."
        End If

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub btnJoin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnJoin.Click
        Form1.JoinRoom(CStr(lstRooms.SelectedItem))
        Me.Close()
    End Sub
End Class
