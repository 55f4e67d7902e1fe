<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Scrollback
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Scrollback))
        Me.txtScrollback = New System.Windows.Forms.RichTextBox()
        Me.SuspendLayout()
        '
        'txtScrollback
        '
        Me.txtScrollback.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtScrollback.Location = New System.Drawing.Point(0, 0)
        Me.txtScrollback.Name = "txtScrollback"
        Me.txtScrollback.ReadOnly = True
        Me.txtScrollback.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.txtScrollback.Size = New System.Drawing.Size(424, 266)
        Me.txtScrollback.TabIndex = 0
        Me.txtScrollback.Text = ""
        '
        'Scrollback
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(424, 266)
        Me.Controls.Add(Me.txtScrollback)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Scrollback"
        Me.Text = "Scrollback"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtScrollback As System.Windows.Forms.RichTextBox
End Class
