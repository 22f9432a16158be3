<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class lorsadexLogin
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(lorsadexLogin))
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cboBazadeDate = New System.Windows.Forms.ComboBox()
        Me.cboServer = New System.Windows.Forms.ComboBox()
        Me.txtParola = New System.Windows.Forms.TextBox()
        Me.txtUtilizator = New System.Windows.Forms.TextBox()
        Me.PasswordLabel = New System.Windows.Forms.Label()
        Me.UsernameLabel = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.butConectare = New velveRex.lorsadexButton()
        Me.butInchidere = New velveRex.lorsadexButton()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.cbutRenunta = New velveRex.lorsadexButton()
        Me.GroupBox1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "Save.ico")
        Me.ImageList1.Images.SetKeyName(1, "102.ico")
        Me.ImageList1.Images.SetKeyName(2, "Shut Down 0.ico")
        Me.ImageList1.Images.SetKeyName(3, "Right.ico")
        Me.ImageList1.Images.SetKeyName(4, "79.ico")
        Me.ImageList1.Images.SetKeyName(5, "Left_red.ico")
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cboBazadeDate)
        Me.GroupBox1.Controls.Add(Me.cboServer)
        Me.GroupBox1.Controls.Add(Me.txtParola)
        Me.GroupBox1.Controls.Add(Me.txtUtilizator)
        Me.GroupBox1.Controls.Add(Me.PasswordLabel)
        Me.GroupBox1.Controls.Add(Me.UsernameLabel)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Location = New System.Drawing.Point(3, 53)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(435, 123)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'cboBazadeDate
        '
        Me.cboBazadeDate.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cboBazadeDate.FormattingEnabled = True
        Me.cboBazadeDate.Location = New System.Drawing.Point(108, 37)
        Me.cboBazadeDate.Name = "cboBazadeDate"
        Me.cboBazadeDate.Size = New System.Drawing.Size(319, 22)
        Me.cboBazadeDate.TabIndex = 1
        '
        'cboServer
        '
        Me.cboServer.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cboServer.FormattingEnabled = True
        Me.cboServer.Location = New System.Drawing.Point(108, 12)
        Me.cboServer.Name = "cboServer"
        Me.cboServer.Size = New System.Drawing.Size(319, 22)
        Me.cboServer.TabIndex = 0
        '
        'txtParola
        '
        Me.txtParola.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtParola.Location = New System.Drawing.Point(268, 96)
        Me.txtParola.Name = "txtParola"
        Me.txtParola.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtParola.Size = New System.Drawing.Size(159, 20)
        Me.txtParola.TabIndex = 4
        '
        'txtUtilizator
        '
        Me.txtUtilizator.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtUtilizator.Location = New System.Drawing.Point(268, 75)
        Me.txtUtilizator.Name = "txtUtilizator"
        Me.txtUtilizator.Size = New System.Drawing.Size(159, 20)
        Me.txtUtilizator.TabIndex = 3
        '
        'PasswordLabel
        '
        Me.PasswordLabel.Location = New System.Drawing.Point(170, 97)
        Me.PasswordLabel.Name = "PasswordLabel"
        Me.PasswordLabel.Size = New System.Drawing.Size(220, 16)
        Me.PasswordLabel.TabIndex = 13
        Me.PasswordLabel.Text = "&Parola"
        Me.PasswordLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'UsernameLabel
        '
        Me.UsernameLabel.Location = New System.Drawing.Point(170, 77)
        Me.UsernameLabel.Name = "UsernameLabel"
        Me.UsernameLabel.Size = New System.Drawing.Size(220, 15)
        Me.UsernameLabel.TabIndex = 2
        Me.UsernameLabel.Text = "&Utilizator"
        Me.UsernameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label5
        '
        Me.Label5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label5.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Label5.Location = New System.Drawing.Point(107, 11)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(321, 24)
        Me.Label5.TabIndex = 20
        Me.Label5.Text = "Label5"
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label6.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Label6.Location = New System.Drawing.Point(107, 36)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(321, 24)
        Me.Label6.TabIndex = 21
        Me.Label6.Text = "Label6"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(19, 38)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(220, 16)
        Me.Label1.TabIndex = 17
        Me.Label1.Text = "Baza de date"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(19, 12)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(220, 25)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Nume server"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'butConectare
        '
        Me.butConectare.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butConectare.ButtonValue = 0
        Me.butConectare.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.butConectare.ImageIndex = 3
        Me.butConectare.ImageList = Me.ImageList1
        Me.butConectare.Location = New System.Drawing.Point(205, 181)
        Me.butConectare.Name = "butConectare"
        Me.butConectare.Size = New System.Drawing.Size(116, 28)
        Me.butConectare.TabIndex = 1
        Me.butConectare.Text = "Conectare"
        Me.butConectare.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.butConectare.UseVisualStyleBackColor = True
        '
        'butInchidere
        '
        Me.butInchidere.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butInchidere.ButtonValue = 0
        Me.butInchidere.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.butInchidere.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.butInchidere.ImageIndex = 2
        Me.butInchidere.ImageList = Me.ImageList1
        Me.butInchidere.Location = New System.Drawing.Point(323, 181)
        Me.butInchidere.Name = "butInchidere"
        Me.butInchidere.Size = New System.Drawing.Size(116, 28)
        Me.butInchidere.TabIndex = 2
        Me.butInchidere.Text = "Inchidere"
        Me.butInchidere.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.butInchidere.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.LinkLabel1)
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Location = New System.Drawing.Point(4, 4)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(435, 54)
        Me.Panel1.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial Black", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(51, 5)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(231, 15)
        Me.Label3.TabIndex = 17
        Me.Label3.Text = "Sistem integrat de gestiune I.S.C.I.R."
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkLabel1.Location = New System.Drawing.Point(51, 32)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(114, 14)
        Me.LinkLabel1.TabIndex = 12
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "www.vendor.example"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(8, 3)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(37, 46)
        Me.PictureBox1.TabIndex = 13
        Me.PictureBox1.TabStop = False
        '
        'cbutRenunta
        '
        Me.cbutRenunta.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbutRenunta.ButtonValue = 0
        Me.cbutRenunta.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cbutRenunta.ImageIndex = 5
        Me.cbutRenunta.ImageList = Me.ImageList1
        Me.cbutRenunta.Location = New System.Drawing.Point(3, 181)
        Me.cbutRenunta.Name = "cbutRenunta"
        Me.cbutRenunta.Size = New System.Drawing.Size(116, 28)
        Me.cbutRenunta.TabIndex = 4
        Me.cbutRenunta.Text = "Renunta"
        Me.cbutRenunta.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbutRenunta.UseVisualStyleBackColor = True
        '
        'lorsadexLogin
        '
        Me.AcceptButton = Me.butConectare
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(443, 214)
        Me.Controls.Add(Me.cbutRenunta)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.butConectare)
        Me.Controls.Add(Me.butInchidere)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "lorsadexLogin"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Formular de conectare"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents butInchidere As velveRex.lorsadexButton
    Friend WithEvents butConectare As velveRex.lorsadexButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents cboBazadeDate As System.Windows.Forms.ComboBox
    Friend WithEvents cboServer As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtParola As System.Windows.Forms.TextBox
    Friend WithEvents txtUtilizator As System.Windows.Forms.TextBox
    Friend WithEvents PasswordLabel As System.Windows.Forms.Label
    Friend WithEvents UsernameLabel As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cbutRenunta As velveRex.lorsadexButton
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label

End Class
