<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMsgOk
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
        Me.MessageImage = New System.Windows.Forms.PictureBox()
        Me.TitleLabel = New System.Windows.Forms.Label()
        Me.CloseLabel = New System.Windows.Forms.Label()
        Me.MessageLabel = New System.Windows.Forms.Label()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.BodyPicture = New System.Windows.Forms.PictureBox()
        Me.TopPicture = New System.Windows.Forms.PictureBox()
        CType(Me.MessageImage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BodyPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TopPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MessageImage
        '
        Me.MessageImage.ErrorImage = Global.GALRAZO.My.Resources.Resources.Error_48
        Me.MessageImage.Location = New System.Drawing.Point(16, 39)
        Me.MessageImage.Name = "MsgImg"
        Me.MessageImage.Size = New System.Drawing.Size(48, 39)
        Me.MessageImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.MessageImage.TabIndex = 26
        Me.MessageImage.TabStop = False
        '
        'TitleLabel
        '
        Me.TitleLabel.BackColor = System.Drawing.Color.FromArgb(CType(CType(37, Byte), Integer), CType(CType(67, Byte), Integer), CType(CType(119, Byte), Integer))
        Me.TitleLabel.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TitleLabel.ForeColor = System.Drawing.Color.White
        Me.TitleLabel.Location = New System.Drawing.Point(12, 3)
        Me.TitleLabel.Name = "lblTitle"
        Me.TitleLabel.Size = New System.Drawing.Size(397, 21)
        Me.TitleLabel.TabIndex = 29
        Me.TitleLabel.Text = "lblTitle"
        '
        'CloseLabel
        '
        Me.CloseLabel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CloseLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CloseLabel.Location = New System.Drawing.Point(437, 3)
        Me.CloseLabel.Name = "lblClose"
        Me.CloseLabel.Size = New System.Drawing.Size(18, 18)
        Me.CloseLabel.TabIndex = 28
        Me.CloseLabel.Text = "X"
        Me.CloseLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'MessageLabel
        '
        Me.MessageLabel.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MessageLabel.Location = New System.Drawing.Point(70, 40)
        Me.MessageLabel.Name = "lblMsg"
        Me.MessageLabel.Size = New System.Drawing.Size(376, 106)
        Me.MessageLabel.TabIndex = 27
        Me.MessageLabel.Text = "Msg"
        '
        'OkButton
        '
        Me.OkButton.AutoSize = True
        Me.OkButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OkButton.Location = New System.Drawing.Point(184, 149)
        Me.OkButton.Name = "cmdOk"
        Me.OkButton.Size = New System.Drawing.Size(148, 26)
        Me.OkButton.TabIndex = 25
        Me.OkButton.Text = "Ok"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'BodyPicture
        '
        Me.BodyPicture.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.BodyPicture.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BodyPicture.Location = New System.Drawing.Point(0, 24)
        Me.BodyPicture.Name = "PictureBox1"
        Me.BodyPicture.Size = New System.Drawing.Size(458, 163)
        Me.BodyPicture.TabIndex = 24
        Me.BodyPicture.TabStop = False
        '
        'TopPicture
        '
        Me.TopPicture.BackColor = System.Drawing.Color.FromArgb(CType(CType(37, Byte), Integer), CType(CType(67, Byte), Integer), CType(CType(119, Byte), Integer))
        Me.TopPicture.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TopPicture.Dock = System.Windows.Forms.DockStyle.Top
        Me.TopPicture.Location = New System.Drawing.Point(0, 0)
        Me.TopPicture.Name = "TopPic"
        Me.TopPicture.Size = New System.Drawing.Size(458, 24)
        Me.TopPicture.TabIndex = 23
        Me.TopPicture.TabStop = False
        '
        'frmMsgOk
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(458, 187)
        Me.Controls.Add(Me.MessageImage)
        Me.Controls.Add(Me.TitleLabel)
        Me.Controls.Add(Me.CloseLabel)
        Me.Controls.Add(Me.MessageLabel)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.BodyPicture)
        Me.Controls.Add(Me.TopPicture)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Name = "frmMsgOk"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmMsgYesNo"
        CType(Me.MessageImage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BodyPicture, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TopPicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MessageImage As System.Windows.Forms.PictureBox
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Friend WithEvents CloseLabel As System.Windows.Forms.Label
    Friend WithEvents MessageLabel As System.Windows.Forms.Label
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents BodyPicture As System.Windows.Forms.PictureBox
    Friend WithEvents TopPicture As System.Windows.Forms.PictureBox
End Class
