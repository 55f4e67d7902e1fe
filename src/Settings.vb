Imports System.Xml

Public Class Settings

    ''' <summary>
    ''' Saves before setting DialogResult, so the file is written before the dialog closes and the
    ''' caller sees OK.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        SaveSettings()
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Closes without saving, so any edits made in the dialog are discarded.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Keeps the password box usable only while saving is chosen, so the box's enabled state
    ''' matches what SaveSettings will write.
    ''' </summary>
    Private Sub chkSavePwd_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSavePwd.CheckedChanged
        Me.txtUserPwd.Enabled = Me.chkSavePwd.Checked
    End Sub

    ''' <summary>
    ''' Applies the same pairing to the favorite room box and the auto-join option.
    ''' </summary>
    Private Sub chkAutoJoin_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAutoJoin.CheckedChanged
        Me.txtFavRoom.Enabled = Me.chkAutoJoin.Checked
    End Sub

    ''' <summary>
    ''' Builds the whole settings document from the form's current text boxes, overwriting any
    ''' earlier file; LoadSettings reads it back by element name.
    ''' </summary>
    Private Sub SaveSettings()
        ' The relative path resolves against the process's current directory, so load and save
        ' must run with the same working directory to find the same file.
        Dim writer As New XmlTextWriter(".\LorveRenSettings.xml", Nothing)
        With writer
            .Indentation = 4
            .IndentChar = " "
            .Formatting = Formatting.Indented

            .WriteStartDocument()

            .WriteComment("ValbeRen Chat Client Settings.")
            .WriteComment("Written by Sam Writer")
            .WriteComment("email: sam.writer@mail.example")
            .WriteComment("download from: http://www.chat-host.example/software")

            .WriteStartElement("LorveRen")

            ' write the server settings
            .WriteStartElement("ServerSettings")
            .WriteElementString("ServerIP", Me.txtServerAddress.Text)
            .WriteElementString("ServerPort", Me.txtServerPort.Text)
            .WriteEndElement()

            ' now write the client-side settings
            .WriteStartElement("ClientSettings")
            .WriteElementString("MyPort", Me.txtClientPort.Text)
            .WriteEndElement()

            ' put in the user info
            .WriteStartElement("UserInfo")
            .WriteElementString("MyUID", Me.txtUserName.Text)
            .WriteElementString("MyNick", Me.txtNickname.Text)
            ' MyPwd is left out entirely when unchecked, and LoadSettings then finds no password
            ' and unchecks the option again.
            If Me.chkSavePwd.Checked Then
                .WriteElementString("MyPwd", Me.txtUserPwd.Text)
            End If
            .WriteEndElement()

            ' write out the favorite chat room
            If Me.chkAutoJoin.Checked Then
                .WriteStartElement("FavoriteChatRoom")
                .WriteElementString("RoomName", Me.txtFavRoom.Text)
                .WriteEndElement()
            End If

            ' Closes the LorveRen root element, which must wrap all three groups for the document
            ' to be well-formed.
            .WriteEndElement()

            .WriteEndDocument()
        End With

        ' write out the file
        writer.Flush()
        writer.Close()
    End Sub

    Private Sub LoadSettings()
        ' Cleared first so that a file without RoomName leaves the box empty and auto-join ends up
        ' unchecked below.
        Me.txtFavRoom.Clear()  ' empty it
        Dim reader As New XmlTextReader(".\LorveRenSettings.xml")
        With reader
            ' Without this, the indentation written by SaveSettings would come back as whitespace
            ' nodes between elements.
            .WhitespaceHandling = WhitespaceHandling.None
            .XmlResolver = Nothing
            ' now loop through the file and find everything I've just put in there
            Dim keepgoing As Boolean = .Read
            ' ReadInnerXml moves the reader past the element it reads, so matched cases need no
            ' extra Read; group elements such as ServerSettings fall to Case Else, whose Read
            ' steps into their children, e.g. ServerSettings, then ServerIP is read, then the
            ' reader sits on ServerPort.
            While keepgoing
                ' we want the items with a start element
                If .IsStartElement Then
                    ' look for a given name
                    Select Case .Name
                        ' server settings
                        Case "ServerIP"
                            Me.txtServerAddress.Text = .ReadInnerXml
                        Case "ServerPort"
                            Me.txtServerPort.Text = .ReadInnerXml
                        ' client settings
                        Case "MyPort"
                            Me.txtClientPort.Text = .ReadInnerXml
                        ' user info
                        Case "MyUID"
                            Me.txtUserName.Text = .ReadInnerXml
                        Case "MyNick"
                            Me.txtNickname.Text = .ReadInnerXml
                        Case "MyPwd"
                            Me.txtUserPwd.Text = .ReadInnerXml
                        ' favorite chat room
                        Case "RoomName"
                            Me.txtFavRoom.Text = .ReadInnerXml
                        Case Else
                            keepgoing = .Read
                    End Select
                Else
                    keepgoing = .Read
                End If
            End While
            .Close()
        End With

        ' reset the checkbox values
        If Me.txtUserPwd.Text = "" Then
            Me.chkSavePwd.Checked = False
            Me.txtUserPwd.Enabled = False
        Else
            Me.chkSavePwd.Checked = True
            Me.txtUserPwd.Enabled = True
        End If

        If Me.txtFavRoom.Text = "" Then
            Me.chkAutoJoin.Checked = False
            Me.txtFavRoom.Enabled = False
        Else
            Me.chkAutoJoin.Checked = True
            Me.txtFavRoom.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' When no file exists yet, the form keeps its designer defaults until the first OK writes one.
    ''' </summary>
    Private Sub Settings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Check for an existing file and load the settings if possible
        If System.IO.File.Exists(".\LorveRenSettings.xml") Then
            ' load settings
            Me.LoadSettings()
        End If
    End Sub

End Class
