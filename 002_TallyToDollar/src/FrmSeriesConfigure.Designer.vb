<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSeriesConfigure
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
        Me.lblSeries5 = New System.Windows.Forms.Label()
        Me.lblSeries4 = New System.Windows.Forms.Label()
        Me.lblSeries2 = New System.Windows.Forms.Label()
        Me.lblSeries3 = New System.Windows.Forms.Label()
        Me.lblSeries1 = New System.Windows.Forms.Label()
        Me.CmdQuit = New System.Windows.Forms.Button()
        Me.CmdSave = New System.Windows.Forms.Button()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.TopPicture = New System.Windows.Forms.PictureBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.lblSeries6 = New System.Windows.Forms.Label()
        Me.lblSeries7 = New System.Windows.Forms.Label()
        Me.lblSeries8 = New System.Windows.Forms.Label()
        Me.lblSeries9 = New System.Windows.Forms.Label()
        Me.lblSeries10 = New System.Windows.Forms.Label()
        Me.lblSeries11 = New System.Windows.Forms.Label()
        Me.txtVchType1 = New TallyToDollar.KPListDefault()
        Me.txtVchType2 = New TallyToDollar.KPListDefault()
        Me.txtVchType3 = New TallyToDollar.KPListDefault()
        Me.txtVchType4 = New TallyToDollar.KPListDefault()
        Me.txtVchType5 = New TallyToDollar.KPListDefault()
        Me.txtVchType6 = New TallyToDollar.KPListDefault()
        Me.txtVchType7 = New TallyToDollar.KPListDefault()
        Me.txtVchType8 = New TallyToDollar.KPListDefault()
        Me.txtVchType9 = New TallyToDollar.KPListDefault()
        Me.txtVchType10 = New TallyToDollar.KPListDefault()
        Me.txtVchType11 = New TallyToDollar.KPListDefault()
        CType(Me.TopPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblSeries5
        '
        Me.lblSeries5.BackColor = System.Drawing.Color.White
        Me.lblSeries5.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSeries5.ForeColor = System.Drawing.Color.Black
        Me.lblSeries5.Location = New System.Drawing.Point(10, 180)
        Me.lblSeries5.Name = "lblSeries5"
        Me.lblSeries5.Size = New System.Drawing.Size(171, 19)
        Me.lblSeries5.TabIndex = 494
        Me.lblSeries5.Text = "Series Name"
        Me.lblSeries5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSeries4
        '
        Me.lblSeries4.BackColor = System.Drawing.Color.White
        Me.lblSeries4.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSeries4.ForeColor = System.Drawing.Color.Black
        Me.lblSeries4.Location = New System.Drawing.Point(10, 150)
        Me.lblSeries4.Name = "lblSeries4"
        Me.lblSeries4.Size = New System.Drawing.Size(162, 19)
        Me.lblSeries4.TabIndex = 492
        Me.lblSeries4.Text = "Series Name"
        Me.lblSeries4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSeries2
        '
        Me.lblSeries2.BackColor = System.Drawing.Color.White
        Me.lblSeries2.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSeries2.ForeColor = System.Drawing.Color.Black
        Me.lblSeries2.Location = New System.Drawing.Point(10, 90)
        Me.lblSeries2.Name = "lblSeries2"
        Me.lblSeries2.Size = New System.Drawing.Size(150, 19)
        Me.lblSeries2.TabIndex = 491
        Me.lblSeries2.Text = "Series Name"
        Me.lblSeries2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSeries3
        '
        Me.lblSeries3.BackColor = System.Drawing.Color.White
        Me.lblSeries3.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSeries3.ForeColor = System.Drawing.Color.Black
        Me.lblSeries3.Location = New System.Drawing.Point(10, 120)
        Me.lblSeries3.Name = "lblSeries3"
        Me.lblSeries3.Size = New System.Drawing.Size(162, 19)
        Me.lblSeries3.TabIndex = 490
        Me.lblSeries3.Text = "Series Name"
        Me.lblSeries3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSeries1
        '
        Me.lblSeries1.BackColor = System.Drawing.Color.White
        Me.lblSeries1.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSeries1.ForeColor = System.Drawing.Color.Black
        Me.lblSeries1.Location = New System.Drawing.Point(10, 60)
        Me.lblSeries1.Name = "lblSeries1"
        Me.lblSeries1.Size = New System.Drawing.Size(162, 19)
        Me.lblSeries1.TabIndex = 489
        Me.lblSeries1.Text = "Series Name"
        Me.lblSeries1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CmdQuit
        '
        Me.CmdQuit.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdQuit.Location = New System.Drawing.Point(300, 388)
        Me.CmdQuit.Name = "CmdQuit"
        Me.CmdQuit.Size = New System.Drawing.Size(103, 29)
        Me.CmdQuit.TabIndex = 12
        Me.CmdQuit.Text = "Quit"
        Me.CmdQuit.UseVisualStyleBackColor = True
        '
        'CmdSave
        '
        Me.CmdSave.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdSave.Location = New System.Drawing.Point(186, 388)
        Me.CmdSave.Name = "CmdSave"
        Me.CmdSave.Size = New System.Drawing.Size(108, 29)
        Me.CmdSave.TabIndex = 11
        Me.CmdSave.Text = "Save"
        Me.CmdSave.UseVisualStyleBackColor = True
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.Color.White
        Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 11.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(5, 31)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(556, 19)
        Me.lblTitle.TabIndex = 486
        Me.lblTitle.Text = "Configure Voucher Type For Missing Voucher"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'TopPicture
        '
        Me.TopPicture.BackColor = System.Drawing.Color.SteelBlue
        Me.TopPicture.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TopPicture.Location = New System.Drawing.Point(-1, 1)
        Me.TopPicture.Name = "TopPicture"
        Me.TopPicture.Size = New System.Drawing.Size(861, 27)
        Me.TopPicture.TabIndex = 485
        Me.TopPicture.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.White
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox1.Location = New System.Drawing.Point(0, 12)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(574, 420)
        Me.PictureBox1.TabIndex = 484
        Me.PictureBox1.TabStop = False
        '
        'lblSeries6
        '
        Me.lblSeries6.BackColor = System.Drawing.Color.White
        Me.lblSeries6.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSeries6.ForeColor = System.Drawing.Color.Black
        Me.lblSeries6.Location = New System.Drawing.Point(12, 210)
        Me.lblSeries6.Name = "lblSeries6"
        Me.lblSeries6.Size = New System.Drawing.Size(171, 19)
        Me.lblSeries6.TabIndex = 504
        Me.lblSeries6.Text = "Series Name"
        Me.lblSeries6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSeries7
        '
        Me.lblSeries7.BackColor = System.Drawing.Color.White
        Me.lblSeries7.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSeries7.ForeColor = System.Drawing.Color.Black
        Me.lblSeries7.Location = New System.Drawing.Point(12, 240)
        Me.lblSeries7.Name = "lblSeries7"
        Me.lblSeries7.Size = New System.Drawing.Size(171, 19)
        Me.lblSeries7.TabIndex = 505
        Me.lblSeries7.Text = "Series Name"
        Me.lblSeries7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSeries8
        '
        Me.lblSeries8.BackColor = System.Drawing.Color.White
        Me.lblSeries8.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSeries8.ForeColor = System.Drawing.Color.Black
        Me.lblSeries8.Location = New System.Drawing.Point(12, 270)
        Me.lblSeries8.Name = "lblSeries8"
        Me.lblSeries8.Size = New System.Drawing.Size(171, 19)
        Me.lblSeries8.TabIndex = 506
        Me.lblSeries8.Text = "Series Name"
        Me.lblSeries8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSeries9
        '
        Me.lblSeries9.BackColor = System.Drawing.Color.White
        Me.lblSeries9.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSeries9.ForeColor = System.Drawing.Color.Black
        Me.lblSeries9.Location = New System.Drawing.Point(12, 300)
        Me.lblSeries9.Name = "lblSeries9"
        Me.lblSeries9.Size = New System.Drawing.Size(171, 19)
        Me.lblSeries9.TabIndex = 507
        Me.lblSeries9.Text = "Series Name"
        Me.lblSeries9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSeries10
        '
        Me.lblSeries10.BackColor = System.Drawing.Color.White
        Me.lblSeries10.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSeries10.ForeColor = System.Drawing.Color.Black
        Me.lblSeries10.Location = New System.Drawing.Point(12, 330)
        Me.lblSeries10.Name = "lblSeries10"
        Me.lblSeries10.Size = New System.Drawing.Size(171, 19)
        Me.lblSeries10.TabIndex = 508
        Me.lblSeries10.Text = "Series Name"
        Me.lblSeries10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSeries11
        '
        Me.lblSeries11.BackColor = System.Drawing.Color.White
        Me.lblSeries11.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSeries11.ForeColor = System.Drawing.Color.Black
        Me.lblSeries11.Location = New System.Drawing.Point(12, 360)
        Me.lblSeries11.Name = "lblSeries11"
        Me.lblSeries11.Size = New System.Drawing.Size(171, 19)
        Me.lblSeries11.TabIndex = 509
        Me.lblSeries11.Text = "Series Name"
        Me.lblSeries11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtVchType1
        '
        Me.txtVchType1.Font = New System.Drawing.Font("Times New Roman", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtVchType1.Location = New System.Drawing.Point(187, 60)
        Me.txtVchType1.Name = "txtVchType1"
        Me.txtVchType1.Size = New System.Drawing.Size(381, 22)
        Me.txtVchType1.TabIndex = 0
        Me.txtVchType1.TextControl = ""
        Me.txtVchType1.TextListDefLocke = TallyToDollar.KPListDefault.TextListDefLock.LockFalse
        Me.txtVchType1.TextListHeight = 114
        '
        'txtVchType2
        '
        Me.txtVchType2.Font = New System.Drawing.Font("Times New Roman", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtVchType2.Location = New System.Drawing.Point(187, 90)
        Me.txtVchType2.Name = "txtVchType2"
        Me.txtVchType2.Size = New System.Drawing.Size(381, 22)
        Me.txtVchType2.TabIndex = 1
        Me.txtVchType2.TextControl = ""
        Me.txtVchType2.TextListDefLocke = TallyToDollar.KPListDefault.TextListDefLock.LockFalse
        Me.txtVchType2.TextListHeight = 114
        '
        'txtVchType3
        '
        Me.txtVchType3.Font = New System.Drawing.Font("Times New Roman", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtVchType3.Location = New System.Drawing.Point(187, 120)
        Me.txtVchType3.Name = "txtVchType3"
        Me.txtVchType3.Size = New System.Drawing.Size(381, 22)
        Me.txtVchType3.TabIndex = 2
        Me.txtVchType3.TextControl = ""
        Me.txtVchType3.TextListDefLocke = TallyToDollar.KPListDefault.TextListDefLock.LockFalse
        Me.txtVchType3.TextListHeight = 114
        '
        'txtVchType4
        '
        Me.txtVchType4.Font = New System.Drawing.Font("Times New Roman", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtVchType4.Location = New System.Drawing.Point(187, 150)
        Me.txtVchType4.Name = "txtVchType4"
        Me.txtVchType4.Size = New System.Drawing.Size(381, 22)
        Me.txtVchType4.TabIndex = 3
        Me.txtVchType4.TextControl = ""
        Me.txtVchType4.TextListDefLocke = TallyToDollar.KPListDefault.TextListDefLock.LockFalse
        Me.txtVchType4.TextListHeight = 114
        '
        'txtVchType5
        '
        Me.txtVchType5.Font = New System.Drawing.Font("Times New Roman", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtVchType5.Location = New System.Drawing.Point(187, 180)
        Me.txtVchType5.Name = "txtVchType5"
        Me.txtVchType5.Size = New System.Drawing.Size(381, 22)
        Me.txtVchType5.TabIndex = 4
        Me.txtVchType5.TextControl = ""
        Me.txtVchType5.TextListDefLocke = TallyToDollar.KPListDefault.TextListDefLock.LockFalse
        Me.txtVchType5.TextListHeight = 114
        '
        'txtVchType6
        '
        Me.txtVchType6.Font = New System.Drawing.Font("Times New Roman", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtVchType6.Location = New System.Drawing.Point(187, 210)
        Me.txtVchType6.Name = "txtVchType6"
        Me.txtVchType6.Size = New System.Drawing.Size(381, 22)
        Me.txtVchType6.TabIndex = 5
        Me.txtVchType6.TextControl = ""
        Me.txtVchType6.TextListDefLocke = TallyToDollar.KPListDefault.TextListDefLock.LockFalse
        Me.txtVchType6.TextListHeight = 114
        '
        'txtVchType7
        '
        Me.txtVchType7.Font = New System.Drawing.Font("Times New Roman", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtVchType7.Location = New System.Drawing.Point(187, 240)
        Me.txtVchType7.Name = "txtVchType7"
        Me.txtVchType7.Size = New System.Drawing.Size(381, 22)
        Me.txtVchType7.TabIndex = 6
        Me.txtVchType7.TextControl = ""
        Me.txtVchType7.TextListDefLocke = TallyToDollar.KPListDefault.TextListDefLock.LockFalse
        Me.txtVchType7.TextListHeight = 114
        '
        'txtVchType8
        '
        Me.txtVchType8.Font = New System.Drawing.Font("Times New Roman", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtVchType8.Location = New System.Drawing.Point(187, 270)
        Me.txtVchType8.Name = "txtVchType8"
        Me.txtVchType8.Size = New System.Drawing.Size(381, 22)
        Me.txtVchType8.TabIndex = 7
        Me.txtVchType8.TextControl = ""
        Me.txtVchType8.TextListDefLocke = TallyToDollar.KPListDefault.TextListDefLock.LockFalse
        Me.txtVchType8.TextListHeight = 114
        '
        'txtVchType9
        '
        Me.txtVchType9.Font = New System.Drawing.Font("Times New Roman", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtVchType9.Location = New System.Drawing.Point(187, 300)
        Me.txtVchType9.Name = "txtVchType9"
        Me.txtVchType9.Size = New System.Drawing.Size(381, 22)
        Me.txtVchType9.TabIndex = 8
        Me.txtVchType9.TextControl = ""
        Me.txtVchType9.TextListDefLocke = TallyToDollar.KPListDefault.TextListDefLock.LockFalse
        Me.txtVchType9.TextListHeight = 114
        '
        'txtVchType10
        '
        Me.txtVchType10.Font = New System.Drawing.Font("Times New Roman", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtVchType10.Location = New System.Drawing.Point(187, 330)
        Me.txtVchType10.Name = "txtVchType10"
        Me.txtVchType10.Size = New System.Drawing.Size(381, 22)
        Me.txtVchType10.TabIndex = 9
        Me.txtVchType10.TextControl = ""
        Me.txtVchType10.TextListDefLocke = TallyToDollar.KPListDefault.TextListDefLock.LockFalse
        Me.txtVchType10.TextListHeight = 114
        '
        'txtVchType11
        '
        Me.txtVchType11.Font = New System.Drawing.Font("Times New Roman", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtVchType11.Location = New System.Drawing.Point(187, 360)
        Me.txtVchType11.Name = "txtVchType11"
        Me.txtVchType11.Size = New System.Drawing.Size(381, 22)
        Me.txtVchType11.TabIndex = 10
        Me.txtVchType11.TextControl = ""
        Me.txtVchType11.TextListDefLocke = TallyToDollar.KPListDefault.TextListDefLock.LockFalse
        Me.txtVchType11.TextListHeight = 114
        '
        'FrmSeriesConfigure
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(762, 499)
        Me.Controls.Add(Me.txtVchType1)
        Me.Controls.Add(Me.txtVchType2)
        Me.Controls.Add(Me.txtVchType3)
        Me.Controls.Add(Me.txtVchType4)
        Me.Controls.Add(Me.txtVchType5)
        Me.Controls.Add(Me.txtVchType6)
        Me.Controls.Add(Me.txtVchType7)
        Me.Controls.Add(Me.txtVchType8)
        Me.Controls.Add(Me.txtVchType9)
        Me.Controls.Add(Me.txtVchType10)
        Me.Controls.Add(Me.txtVchType11)
        Me.Controls.Add(Me.lblSeries11)
        Me.Controls.Add(Me.lblSeries10)
        Me.Controls.Add(Me.lblSeries9)
        Me.Controls.Add(Me.lblSeries8)
        Me.Controls.Add(Me.lblSeries7)
        Me.Controls.Add(Me.lblSeries6)
        Me.Controls.Add(Me.lblSeries5)
        Me.Controls.Add(Me.lblSeries4)
        Me.Controls.Add(Me.lblSeries2)
        Me.Controls.Add(Me.lblSeries3)
        Me.Controls.Add(Me.lblSeries1)
        Me.Controls.Add(Me.CmdQuit)
        Me.Controls.Add(Me.CmdSave)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.TopPicture)
        Me.Controls.Add(Me.PictureBox1)
        Me.Name = "FrmSeriesConfigure"
        Me.Text = "FrmSeriesConfigure"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.TopPicture, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtVchType1 As TallyToDollar.KPListDefault
    Friend WithEvents txtVchType2 As TallyToDollar.KPListDefault
    Friend WithEvents lblSeries5 As System.Windows.Forms.Label
    Friend WithEvents lblSeries4 As System.Windows.Forms.Label
    Friend WithEvents lblSeries2 As System.Windows.Forms.Label
    Friend WithEvents lblSeries3 As System.Windows.Forms.Label
    Friend WithEvents lblSeries1 As System.Windows.Forms.Label
    Friend WithEvents CmdQuit As System.Windows.Forms.Button
    Friend WithEvents CmdSave As System.Windows.Forms.Button
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents TopPicture As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents txtVchType3 As TallyToDollar.KPListDefault
    Friend WithEvents txtVchType4 As TallyToDollar.KPListDefault
    Friend WithEvents txtVchType5 As TallyToDollar.KPListDefault
    Friend WithEvents txtVchType6 As TallyToDollar.KPListDefault
    Friend WithEvents txtVchType7 As TallyToDollar.KPListDefault
    Friend WithEvents txtVchType8 As TallyToDollar.KPListDefault
    Friend WithEvents txtVchType9 As TallyToDollar.KPListDefault
    Friend WithEvents txtVchType10 As TallyToDollar.KPListDefault
    Friend WithEvents txtVchType11 As TallyToDollar.KPListDefault
    Friend WithEvents lblSeries6 As System.Windows.Forms.Label
    Friend WithEvents lblSeries7 As System.Windows.Forms.Label
    Friend WithEvents lblSeries8 As System.Windows.Forms.Label
    Friend WithEvents lblSeries9 As System.Windows.Forms.Label
    Friend WithEvents lblSeries10 As System.Windows.Forms.Label
    Friend WithEvents lblSeries11 As System.Windows.Forms.Label
End Class
