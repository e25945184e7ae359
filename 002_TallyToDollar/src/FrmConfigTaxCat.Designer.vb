<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmConfigTaxCat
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmConfigTaxCat))
        Me.CmdQuit = New System.Windows.Forms.Button()
        Me.CmdSave = New System.Windows.Forms.Button()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.TopPicture = New System.Windows.Forms.PictureBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtRate1 = New System.Windows.Forms.TextBox()
        Me.txtRate2 = New System.Windows.Forms.TextBox()
        Me.txtRate3 = New System.Windows.Forms.TextBox()
        Me.txtRate4 = New System.Windows.Forms.TextBox()
        Me.txtRate5 = New System.Windows.Forms.TextBox()
        Me.txtRate6 = New System.Windows.Forms.TextBox()
        Me.txtRate7 = New System.Windows.Forms.TextBox()
        Me.txtRate8 = New System.Windows.Forms.TextBox()
        Me.txtRate9 = New System.Windows.Forms.TextBox()
        Me.txtRate10 = New System.Windows.Forms.TextBox()
        Me.txtTax1 = New TallyToDollar.KPListDefault()
        Me.txtTax2 = New TallyToDollar.KPListDefault()
        Me.txtTax3 = New TallyToDollar.KPListDefault()
        Me.txtTax4 = New TallyToDollar.KPListDefault()
        Me.txtTax5 = New TallyToDollar.KPListDefault()
        Me.txtTax6 = New TallyToDollar.KPListDefault()
        Me.txtTax7 = New TallyToDollar.KPListDefault()
        Me.txtTax8 = New TallyToDollar.KPListDefault()
        Me.txtTax9 = New TallyToDollar.KPListDefault()
        Me.txtTax10 = New TallyToDollar.KPListDefault()
        CType(Me.TopPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CmdQuit
        '
        Me.CmdQuit.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdQuit.Location = New System.Drawing.Point(270, 393)
        Me.CmdQuit.Name = "CmdQuit"
        Me.CmdQuit.Size = New System.Drawing.Size(103, 29)
        Me.CmdQuit.TabIndex = 21
        Me.CmdQuit.Text = "Quit"
        Me.CmdQuit.UseVisualStyleBackColor = True
        '
        'CmdSave
        '
        Me.CmdSave.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdSave.Location = New System.Drawing.Point(100, 393)
        Me.CmdSave.Name = "CmdSave"
        Me.CmdSave.Size = New System.Drawing.Size(108, 29)
        Me.CmdSave.TabIndex = 20
        Me.CmdSave.Text = "Save"
        Me.CmdSave.UseVisualStyleBackColor = True
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.Color.White
        Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 11.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(7, 29)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(648, 19)
        Me.lblTitle.TabIndex = 425
        Me.lblTitle.Text = "Tag Tax Category Tax Rate Wise"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'TopPicture
        '
        Me.TopPicture.BackColor = System.Drawing.Color.SteelBlue
        Me.TopPicture.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TopPicture.Location = New System.Drawing.Point(1, -1)
        Me.TopPicture.Name = "TopPicture"
        Me.TopPicture.Size = New System.Drawing.Size(861, 27)
        Me.TopPicture.TabIndex = 424
        Me.TopPicture.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.White
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox1.Location = New System.Drawing.Point(1, 10)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(664, 469)
        Me.PictureBox1.TabIndex = 423
        Me.PictureBox1.TabStop = False
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.White
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.Black
        Me.Label2.Location = New System.Drawing.Point(97, 59)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(129, 19)
        Me.Label2.TabIndex = 430
        Me.Label2.Text = "Tally Tax Rate"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.Location = New System.Drawing.Point(267, 59)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(192, 19)
        Me.Label1.TabIndex = 431
        Me.Label1.Text = "Dollar Tax Category"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.White
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.Black
        Me.Label3.Location = New System.Drawing.Point(29, 85)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(19, 16)
        Me.Label3.TabIndex = 432
        Me.Label3.Text = "1."
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.White
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.Black
        Me.Label4.Location = New System.Drawing.Point(29, 115)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(19, 16)
        Me.Label4.TabIndex = 433
        Me.Label4.Text = "2."
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.Color.White
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.Black
        Me.Label5.Location = New System.Drawing.Point(29, 145)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(19, 16)
        Me.Label5.TabIndex = 434
        Me.Label5.Text = "3."
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.Color.White
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.Black
        Me.Label6.Location = New System.Drawing.Point(29, 175)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(19, 16)
        Me.Label6.TabIndex = 435
        Me.Label6.Text = "4."
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.BackColor = System.Drawing.Color.White
        Me.Label7.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.Black
        Me.Label7.Location = New System.Drawing.Point(29, 205)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(19, 16)
        Me.Label7.TabIndex = 436
        Me.Label7.Text = "5."
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.BackColor = System.Drawing.Color.White
        Me.Label8.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.Color.Black
        Me.Label8.Location = New System.Drawing.Point(29, 235)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(19, 16)
        Me.Label8.TabIndex = 437
        Me.Label8.Text = "6."
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.BackColor = System.Drawing.Color.White
        Me.Label9.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.Color.Black
        Me.Label9.Location = New System.Drawing.Point(29, 265)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(19, 16)
        Me.Label9.TabIndex = 438
        Me.Label9.Text = "7."
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.BackColor = System.Drawing.Color.White
        Me.Label10.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.Color.Black
        Me.Label10.Location = New System.Drawing.Point(29, 295)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(19, 16)
        Me.Label10.TabIndex = 439
        Me.Label10.Text = "8."
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.BackColor = System.Drawing.Color.White
        Me.Label11.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.ForeColor = System.Drawing.Color.Black
        Me.Label11.Location = New System.Drawing.Point(29, 325)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(19, 16)
        Me.Label11.TabIndex = 440
        Me.Label11.Text = "9."
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.BackColor = System.Drawing.Color.White
        Me.Label12.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.ForeColor = System.Drawing.Color.Black
        Me.Label12.Location = New System.Drawing.Point(29, 355)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(26, 16)
        Me.Label12.TabIndex = 441
        Me.Label12.Text = "10."
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtRate1
        '
        Me.txtRate1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtRate1.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRate1.Location = New System.Drawing.Point(100, 85)
        Me.txtRate1.Name = "txtRate1"
        Me.txtRate1.Size = New System.Drawing.Size(108, 23)
        Me.txtRate1.TabIndex = 0
        '
        'txtRate2
        '
        Me.txtRate2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtRate2.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRate2.Location = New System.Drawing.Point(100, 115)
        Me.txtRate2.Name = "txtRate2"
        Me.txtRate2.Size = New System.Drawing.Size(108, 23)
        Me.txtRate2.TabIndex = 2
        '
        'txtRate3
        '
        Me.txtRate3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtRate3.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRate3.Location = New System.Drawing.Point(100, 145)
        Me.txtRate3.Name = "txtRate3"
        Me.txtRate3.Size = New System.Drawing.Size(108, 23)
        Me.txtRate3.TabIndex = 4
        '
        'txtRate4
        '
        Me.txtRate4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtRate4.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRate4.Location = New System.Drawing.Point(100, 175)
        Me.txtRate4.Name = "txtRate4"
        Me.txtRate4.Size = New System.Drawing.Size(108, 23)
        Me.txtRate4.TabIndex = 6
        '
        'txtRate5
        '
        Me.txtRate5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtRate5.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRate5.Location = New System.Drawing.Point(100, 205)
        Me.txtRate5.Name = "txtRate5"
        Me.txtRate5.Size = New System.Drawing.Size(108, 23)
        Me.txtRate5.TabIndex = 8
        '
        'txtRate6
        '
        Me.txtRate6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtRate6.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRate6.Location = New System.Drawing.Point(100, 235)
        Me.txtRate6.Name = "txtRate6"
        Me.txtRate6.Size = New System.Drawing.Size(108, 23)
        Me.txtRate6.TabIndex = 10
        '
        'txtRate7
        '
        Me.txtRate7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtRate7.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRate7.Location = New System.Drawing.Point(100, 265)
        Me.txtRate7.Name = "txtRate7"
        Me.txtRate7.Size = New System.Drawing.Size(108, 23)
        Me.txtRate7.TabIndex = 12
        '
        'txtRate8
        '
        Me.txtRate8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtRate8.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRate8.Location = New System.Drawing.Point(100, 295)
        Me.txtRate8.Name = "txtRate8"
        Me.txtRate8.Size = New System.Drawing.Size(108, 23)
        Me.txtRate8.TabIndex = 14
        '
        'txtRate9
        '
        Me.txtRate9.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtRate9.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRate9.Location = New System.Drawing.Point(100, 325)
        Me.txtRate9.Name = "txtRate9"
        Me.txtRate9.Size = New System.Drawing.Size(108, 23)
        Me.txtRate9.TabIndex = 16
        '
        'txtRate10
        '
        Me.txtRate10.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtRate10.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRate10.Location = New System.Drawing.Point(100, 355)
        Me.txtRate10.Name = "txtRate10"
        Me.txtRate10.Size = New System.Drawing.Size(108, 23)
        Me.txtRate10.TabIndex = 18
        '
        'txtTax1
        '
        Me.txtTax1.Font = New System.Drawing.Font("Times New Roman", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTax1.Location = New System.Drawing.Point(270, 85)
        Me.txtTax1.Name = "txtTax1"
        Me.txtTax1.Size = New System.Drawing.Size(381, 22)
        Me.txtTax1.TabIndex = 1
        Me.txtTax1.TextControl = ""
        Me.txtTax1.TextListDefLocke = TallyToDollar.KPListDefault.TextListDefLock.LockFalse
        Me.txtTax1.TextListHeight = 114
        '
        'txtTax2
        '
        Me.txtTax2.Font = New System.Drawing.Font("Times New Roman", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTax2.Location = New System.Drawing.Point(270, 115)
        Me.txtTax2.Name = "txtTax2"
        Me.txtTax2.Size = New System.Drawing.Size(381, 22)
        Me.txtTax2.TabIndex = 3
        Me.txtTax2.TextControl = ""
        Me.txtTax2.TextListDefLocke = TallyToDollar.KPListDefault.TextListDefLock.LockFalse
        Me.txtTax2.TextListHeight = 114
        '
        'txtTax3
        '
        Me.txtTax3.Font = New System.Drawing.Font("Times New Roman", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTax3.Location = New System.Drawing.Point(270, 145)
        Me.txtTax3.Name = "txtTax3"
        Me.txtTax3.Size = New System.Drawing.Size(381, 22)
        Me.txtTax3.TabIndex = 5
        Me.txtTax3.TextControl = ""
        Me.txtTax3.TextListDefLocke = TallyToDollar.KPListDefault.TextListDefLock.LockFalse
        Me.txtTax3.TextListHeight = 114
        '
        'txtTax4
        '
        Me.txtTax4.Font = New System.Drawing.Font("Times New Roman", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTax4.Location = New System.Drawing.Point(270, 175)
        Me.txtTax4.Name = "txtTax4"
        Me.txtTax4.Size = New System.Drawing.Size(381, 22)
        Me.txtTax4.TabIndex = 7
        Me.txtTax4.TextControl = ""
        Me.txtTax4.TextListDefLocke = TallyToDollar.KPListDefault.TextListDefLock.LockFalse
        Me.txtTax4.TextListHeight = 114
        '
        'txtTax5
        '
        Me.txtTax5.Font = New System.Drawing.Font("Times New Roman", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTax5.Location = New System.Drawing.Point(270, 205)
        Me.txtTax5.Name = "txtTax5"
        Me.txtTax5.Size = New System.Drawing.Size(381, 22)
        Me.txtTax5.TabIndex = 9
        Me.txtTax5.TextControl = ""
        Me.txtTax5.TextListDefLocke = TallyToDollar.KPListDefault.TextListDefLock.LockFalse
        Me.txtTax5.TextListHeight = 114
        '
        'txtTax6
        '
        Me.txtTax6.Font = New System.Drawing.Font("Times New Roman", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTax6.Location = New System.Drawing.Point(270, 235)
        Me.txtTax6.Name = "txtTax6"
        Me.txtTax6.Size = New System.Drawing.Size(381, 22)
        Me.txtTax6.TabIndex = 11
        Me.txtTax6.TextControl = ""
        Me.txtTax6.TextListDefLocke = TallyToDollar.KPListDefault.TextListDefLock.LockFalse
        Me.txtTax6.TextListHeight = 114
        '
        'txtTax7
        '
        Me.txtTax7.Font = New System.Drawing.Font("Times New Roman", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTax7.Location = New System.Drawing.Point(270, 265)
        Me.txtTax7.Name = "txtTax7"
        Me.txtTax7.Size = New System.Drawing.Size(381, 22)
        Me.txtTax7.TabIndex = 13
        Me.txtTax7.TextControl = ""
        Me.txtTax7.TextListDefLocke = TallyToDollar.KPListDefault.TextListDefLock.LockFalse
        Me.txtTax7.TextListHeight = 114
        '
        'txtTax8
        '
        Me.txtTax8.Font = New System.Drawing.Font("Times New Roman", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTax8.Location = New System.Drawing.Point(270, 295)
        Me.txtTax8.Name = "txtTax8"
        Me.txtTax8.Size = New System.Drawing.Size(381, 22)
        Me.txtTax8.TabIndex = 15
        Me.txtTax8.TextControl = ""
        Me.txtTax8.TextListDefLocke = TallyToDollar.KPListDefault.TextListDefLock.LockFalse
        Me.txtTax8.TextListHeight = 114
        '
        'txtTax9
        '
        Me.txtTax9.Font = New System.Drawing.Font("Times New Roman", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTax9.Location = New System.Drawing.Point(270, 325)
        Me.txtTax9.Name = "txtTax9"
        Me.txtTax9.Size = New System.Drawing.Size(381, 22)
        Me.txtTax9.TabIndex = 17
        Me.txtTax9.TextControl = ""
        Me.txtTax9.TextListDefLocke = TallyToDollar.KPListDefault.TextListDefLock.LockFalse
        Me.txtTax9.TextListHeight = 114
        '
        'txtTax10
        '
        Me.txtTax10.Font = New System.Drawing.Font("Times New Roman", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTax10.Location = New System.Drawing.Point(270, 355)
        Me.txtTax10.Name = "txtTax10"
        Me.txtTax10.Size = New System.Drawing.Size(381, 22)
        Me.txtTax10.TabIndex = 19
        Me.txtTax10.TextControl = ""
        Me.txtTax10.TextListDefLocke = TallyToDollar.KPListDefault.TextListDefLock.LockFalse
        Me.txtTax10.TextListHeight = 114
        '
        'FrmConfigTaxCat
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(712, 491)
        Me.Controls.Add(Me.txtTax1)
        Me.Controls.Add(Me.txtTax2)
        Me.Controls.Add(Me.txtTax3)
        Me.Controls.Add(Me.txtTax4)
        Me.Controls.Add(Me.txtTax5)
        Me.Controls.Add(Me.txtTax6)
        Me.Controls.Add(Me.txtTax7)
        Me.Controls.Add(Me.txtTax8)
        Me.Controls.Add(Me.txtTax9)
        Me.Controls.Add(Me.txtTax10)
        Me.Controls.Add(Me.txtRate10)
        Me.Controls.Add(Me.txtRate9)
        Me.Controls.Add(Me.txtRate8)
        Me.Controls.Add(Me.txtRate7)
        Me.Controls.Add(Me.txtRate6)
        Me.Controls.Add(Me.txtRate5)
        Me.Controls.Add(Me.txtRate4)
        Me.Controls.Add(Me.txtRate3)
        Me.Controls.Add(Me.txtRate2)
        Me.Controls.Add(Me.txtRate1)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.CmdQuit)
        Me.Controls.Add(Me.CmdSave)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.TopPicture)
        Me.Controls.Add(Me.PictureBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "FrmConfigTaxCat"
        Me.Text = "FrmConfigTaxCat"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.TopPicture, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CmdQuit As System.Windows.Forms.Button
    Friend WithEvents CmdSave As System.Windows.Forms.Button
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents TopPicture As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtRate1 As System.Windows.Forms.TextBox
    Friend WithEvents txtRate2 As System.Windows.Forms.TextBox
    Friend WithEvents txtRate3 As System.Windows.Forms.TextBox
    Friend WithEvents txtRate4 As System.Windows.Forms.TextBox
    Friend WithEvents txtRate5 As System.Windows.Forms.TextBox
    Friend WithEvents txtRate6 As System.Windows.Forms.TextBox
    Friend WithEvents txtRate7 As System.Windows.Forms.TextBox
    Friend WithEvents txtRate8 As System.Windows.Forms.TextBox
    Friend WithEvents txtRate9 As System.Windows.Forms.TextBox
    Friend WithEvents txtRate10 As System.Windows.Forms.TextBox
    Friend WithEvents txtTax1 As KPListDefault
    Friend WithEvents txtTax2 As KPListDefault
    Friend WithEvents txtTax3 As KPListDefault
    Friend WithEvents txtTax4 As KPListDefault
    Friend WithEvents txtTax5 As KPListDefault
    Friend WithEvents txtTax6 As KPListDefault
    Friend WithEvents txtTax7 As KPListDefault
    Friend WithEvents txtTax8 As KPListDefault
    Friend WithEvents txtTax9 As KPListDefault
    Friend WithEvents txtTax10 As KPListDefault
End Class
