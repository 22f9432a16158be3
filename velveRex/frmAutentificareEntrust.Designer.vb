<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAutentificareEntrust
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAutentificareEntrust))
        Me.pictureBox1 = New System.Windows.Forms.PictureBox
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.txtToken = New System.Windows.Forms.TextBox
        Me.txtChellenge = New System.Windows.Forms.TextBox
        Me.txtUtilizator = New System.Windows.Forms.TextBox
        Me.label3 = New DevComponents.DotNetBar.LabelX
        Me.label1 = New DevComponents.DotNetBar.LabelX
        Me.label2 = New DevComponents.DotNetBar.LabelX
        Me.butConectare = New velveRex.lorsadexButton
        Me.butInchidere = New velveRex.lorsadexButton
        Me.cbutReincarca = New velveRex.lorsadexButton
        CType(Me.pictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'pictureBox1
        '
        Me.pictureBox1.BackColor = System.Drawing.Color.Transparent
        Me.pictureBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pictureBox1.Image = CType(resources.GetObject("pictureBox1.Image"), System.Drawing.Image)
        Me.pictureBox1.Location = New System.Drawing.Point(0, 5)
        Me.pictureBox1.Name = "pictureBox1"
        Me.pictureBox1.Size = New System.Drawing.Size(102, 131)
        Me.pictureBox1.TabIndex = 1
        Me.pictureBox1.TabStop = False
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "rosu 1.ico")
        Me.ImageList1.Images.SetKeyName(1, "Shut Down 1.ico")
        Me.ImageList1.Images.SetKeyName(2, "WorkFlow.ico")
        Me.ImageList1.Images.SetKeyName(3, "P_Right_RED.ico")
        Me.ImageList1.Images.SetKeyName(4, "verde 1.ico")
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtToken)
        Me.GroupBox1.Controls.Add(Me.txtChellenge)
        Me.GroupBox1.Controls.Add(Me.txtUtilizator)
        Me.GroupBox1.Controls.Add(Me.label3)
        Me.GroupBox1.Controls.Add(Me.label1)
        Me.GroupBox1.Controls.Add(Me.label2)
        Me.GroupBox1.Location = New System.Drawing.Point(108, -3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(432, 110)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'txtToken
        '
        Me.txtToken.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtToken.Font = New System.Drawing.Font("Arial Black", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtToken.Location = New System.Drawing.Point(198, 75)
        Me.txtToken.MaxLength = 6
        Me.txtToken.Name = "txtToken"
        Me.txtToken.Size = New System.Drawing.Size(226, 30)
        Me.txtToken.TabIndex = 2
        Me.txtToken.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtChellenge
        '
        Me.txtChellenge.BackColor = System.Drawing.Color.Red
        Me.txtChellenge.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtChellenge.Font = New System.Drawing.Font("Arial Black", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtChellenge.ForeColor = System.Drawing.Color.White
        Me.txtChellenge.Location = New System.Drawing.Point(198, 44)
        Me.txtChellenge.Name = "txtChellenge"
        Me.txtChellenge.ReadOnly = True
        Me.txtChellenge.Size = New System.Drawing.Size(226, 30)
        Me.txtChellenge.TabIndex = 1
        Me.txtChellenge.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtUtilizator
        '
        Me.txtUtilizator.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtUtilizator.Enabled = False
        Me.txtUtilizator.Font = New System.Drawing.Font("Arial Black", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUtilizator.Location = New System.Drawing.Point(198, 13)
        Me.txtUtilizator.Name = "txtUtilizator"
        Me.txtUtilizator.Size = New System.Drawing.Size(226, 30)
        Me.txtUtilizator.TabIndex = 0
        Me.txtUtilizator.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'label3
        '
        Me.label3.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.label3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label3.ForeColor = System.Drawing.SystemColors.WindowText
        Me.label3.Location = New System.Drawing.Point(6, 83)
        Me.label3.Name = "label3"
        Me.label3.Size = New System.Drawing.Size(208, 15)
        Me.label3.TabIndex = 14
        Me.label3.Text = "Introduceti codul generat de token "
        '
        'label1
        '
        Me.label1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.label1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.label1.Location = New System.Drawing.Point(6, 21)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(208, 15)
        Me.label1.TabIndex = 12
        Me.label1.Text = "Utilizator"
        '
        'label2
        '
        Me.label2.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.label2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label2.ForeColor = System.Drawing.Color.Red
        Me.label2.Location = New System.Drawing.Point(6, 52)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(208, 15)
        Me.label2.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.label2.TabIndex = 13
        Me.label2.Text = "Introduceti in token numarul<font color=""#ED1C24""></font>"
        '
        'butConectare
        '
        Me.butConectare.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butConectare.ButtonValue = 0
        Me.butConectare.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.butConectare.ImageIndex = 0
        Me.butConectare.ImageList = Me.ImageList1
        Me.butConectare.Location = New System.Drawing.Point(306, 113)
        Me.butConectare.Name = "butConectare"
        Me.butConectare.Size = New System.Drawing.Size(116, 28)
        Me.butConectare.TabIndex = 1
        Me.butConectare.Text = "Autentificare"
        Me.butConectare.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.butConectare.UseVisualStyleBackColor = True
        '
        'butInchidere
        '
        Me.butInchidere.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butInchidere.ButtonValue = 0
        Me.butInchidere.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.butInchidere.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.butInchidere.ImageIndex = 1
        Me.butInchidere.ImageList = Me.ImageList1
        Me.butInchidere.Location = New System.Drawing.Point(424, 113)
        Me.butInchidere.Name = "butInchidere"
        Me.butInchidere.Size = New System.Drawing.Size(116, 28)
        Me.butInchidere.TabIndex = 2
        Me.butInchidere.Text = "Inchidere"
        Me.butInchidere.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.butInchidere.UseVisualStyleBackColor = True
        '
        'cbutReincarca
        '
        Me.cbutReincarca.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbutReincarca.ButtonValue = 0
        Me.cbutReincarca.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cbutReincarca.ImageIndex = 2
        Me.cbutReincarca.ImageList = Me.ImageList1
        Me.cbutReincarca.Location = New System.Drawing.Point(108, 113)
        Me.cbutReincarca.Name = "cbutReincarca"
        Me.cbutReincarca.Size = New System.Drawing.Size(84, 28)
        Me.cbutReincarca.TabIndex = 3
        Me.cbutReincarca.Text = "Reincarca"
        Me.cbutReincarca.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbutReincarca.UseVisualStyleBackColor = True
        '
        'frmAutentificareEntrust
        '
        Me.AcceptButton = Me.butConectare
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.butInchidere
        Me.ClientSize = New System.Drawing.Size(544, 149)
        Me.Controls.Add(Me.cbutReincarca)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.butConectare)
        Me.Controls.Add(Me.butInchidere)
        Me.Controls.Add(Me.pictureBox1)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAutentificareEntrust"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Formular de autentificare"
        CType(Me.pictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents pictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents butConectare As velveRex.lorsadexButton
    Friend WithEvents butInchidere As velveRex.lorsadexButton
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Private WithEvents label3 As DevComponents.DotNetBar.LabelX
    Private WithEvents label1 As DevComponents.DotNetBar.LabelX
    Private WithEvents label2 As DevComponents.DotNetBar.LabelX
    Friend WithEvents txtToken As System.Windows.Forms.TextBox
    Friend WithEvents txtChellenge As System.Windows.Forms.TextBox
    Public WithEvents txtUtilizator As System.Windows.Forms.TextBox
    Friend WithEvents cbutReincarca As velveRex.lorsadexButton

End Class
