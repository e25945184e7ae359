''' <summary>
''' Builds the controls the import screen declares in FrmImportVouchers.vb and uses in its other
''' parts, and hooks up the Load and KeyDown handlers written there.
''' </summary>
Partial Public Class FrmImportVouchers
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    ' Shows the progress SaveInvVoucher reports while an inventory voucher is written.
    Friend WithEvents Label279 As System.Windows.Forms.Label

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.SuspendLayout()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.TopPicture = New System.Windows.Forms.PictureBox With {.BackColor = System.Drawing.Color.SteelBlue, .BorderStyle = BorderStyle.FixedSingle, .Location = New Point(0, 0), .Size = New Size(1000, 27)}
        Me.lblCompName = NewLabel("", 0, 4, 1000)
        Me.lblCompName.BackColor = System.Drawing.Color.SteelBlue
        Me.lblCompName.ForeColor = System.Drawing.Color.White
        Me.lblTitle = NewLabel("Import Vouchers From Tally", 0, 34, 1000)
        Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline)
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.TopCenter

        Me.GroupBox1 = NewGroup("Inventory Vouchers", 10)
        Me.CmdSelectInv = NewCheck(Me.GroupBox1, "Select All", -1)
        Me.ShapeContainer1 = NewLine(Me.GroupBox1, Me.LineShape1)
        Me.CheckBoxInv1 = NewCheck(Me.GroupBox1, "Sales", 0)
        Me.CheckBoxInv2 = NewCheck(Me.GroupBox1, "Purchase", 1)
        Me.CheckBoxInv3 = NewCheck(Me.GroupBox1, "Credit Note (Sales Return)", 2)
        Me.CheckBoxInv4 = NewCheck(Me.GroupBox1, "Debit Note (Purchase Return)", 3)
        Me.CheckBoxInv5 = NewCheck(Me.GroupBox1, "Delivery Challan", 4)
        Me.CheckBoxInv6 = NewCheck(Me.GroupBox1, "Receipt Note", 5)
        Me.CheckBoxInv7 = NewCheck(Me.GroupBox1, "Stock Journal", 6)
        Me.CheckBoxInv8 = NewCheck(Me.GroupBox1, "Stock Transfer", 7)

        Me.GroupBox2 = NewGroup("Accounting Vouchers", 340)
        Me.CmdSelectAcc = NewCheck(Me.GroupBox2, "Select All", -1)
        Me.ShapeContainer2 = NewLine(Me.GroupBox2, Me.LineShape2)
        Me.CheckBoxAcc1 = NewCheck(Me.GroupBox2, "Receipt", 0)
        Me.CheckBoxAcc2 = NewCheck(Me.GroupBox2, "Payment", 1)
        Me.CheckBoxAcc3 = NewCheck(Me.GroupBox2, "Journal", 2)
        Me.CheckBoxAcc4 = NewCheck(Me.GroupBox2, "Contra", 3)
        Me.CheckBoxAcc5 = NewCheck(Me.GroupBox2, "Debit Note", 4)
        Me.CheckBoxAcc6 = NewCheck(Me.GroupBox2, "Credit Note", 5)

        Me.GroupBox3 = NewGroup("Orders And Quotations", 670)
        Me.CmdSelectFeature = NewCheck(Me.GroupBox3, "Select All", -1)
        Me.ShapeContainer3 = NewLine(Me.GroupBox3, Me.LineShape3)
        Me.CheckBoxOrd1 = NewCheck(Me.GroupBox3, "Purchase Order", 0)
        Me.CheckBoxOrd2 = NewCheck(Me.GroupBox3, "Sales Order", 1)
        Me.CheckBoxOrd3 = NewCheck(Me.GroupBox3, "Purchase Quotation", 2)
        Me.CheckBoxOrd4 = NewCheck(Me.GroupBox3, "Sales Quotation", 3)

        Me.CmdSelectAll = New System.Windows.Forms.CheckBox With {.Text = "Select All Vouchers  (Alt+A)", .BackColor = System.Drawing.Color.White, .Location = New Point(10, 316), .Size = New Size(300, 20)}
        Me.Label4 = NewLabel("From Date", 10, 345, 80)
        Me.txtStartDate = New System.Windows.Forms.TextBox With {.Location = New Point(95, 342), .Size = New Size(110, 22)}
        Me.Label5 = NewLabel("To Date", 225, 345, 70)
        Me.txtEndDate = New System.Windows.Forms.TextBox With {.Location = New Point(300, 342), .Size = New Size(110, 22)}
        Me.RadioButton1 = New System.Windows.Forms.RadioButton With {.Text = "Skip Vouchers Already Imported", .Checked = True, .BackColor = System.Drawing.Color.White, .Location = New Point(450, 344), .Size = New Size(250, 20)}
        Me.RadioButton2 = New System.Windows.Forms.RadioButton With {.Text = "Import Them Again Over The Old", .BackColor = System.Drawing.Color.White, .Location = New Point(710, 344), .Size = New Size(280, 20)}
        Me.CmdSave = New System.Windows.Forms.Button With {.Text = "Import", .Location = New Point(10, 375), .Size = New Size(108, 29)}
        Me.CmdQuit = New System.Windows.Forms.Button With {.Text = "Quit", .Location = New Point(128, 375), .Size = New Size(103, 29)}
        Me.lblStatus = NewLabel("", 245, 372, 745)
        Me.lblVchDetails = NewLabel("", 245, 392, 560)
        Me.Label279 = NewLabel("", 810, 392, 180)
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar With {.Location = New Point(10, 414), .Size = New Size(980, 16), .Visible = False}
        Me.ProgressBar2 = New System.Windows.Forms.ProgressBar With {.Location = New Point(10, 432), .Size = New Size(980, 16), .Visible = False}
        Me.ListBox1 = New System.Windows.Forms.ListBox With {.Font = New System.Drawing.Font("Courier New", 8.25!), .HorizontalScrollbar = True, .Location = New Point(10, 436), .Size = New Size(980, 210)}
        Me.ListBox2 = New System.Windows.Forms.ListBox With {.Visible = False}
        Me.PictureBox1 = New System.Windows.Forms.PictureBox With {.BackColor = System.Drawing.Color.White, .Location = New Point(0, 27), .Size = New Size(1000, 630)}

        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblCompName, Me.TopPicture, Me.lblTitle, Me.GroupBox1, Me.GroupBox2, Me.GroupBox3, Me.CmdSelectAll,
            Me.Label4, Me.txtStartDate, Me.Label5, Me.txtEndDate, Me.RadioButton1, Me.RadioButton2, Me.CmdSave, Me.CmdQuit, Me.lblStatus, Me.lblVchDetails,
            Me.Label279, Me.ProgressBar1, Me.ProgressBar2, Me.ListBox1, Me.ListBox2, Me.PictureBox1})
        Me.ClientSize = New System.Drawing.Size(1000, 657)
        Me.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.KeyPreview = True
        Me.Name = "FrmImportVouchers"
        Me.Text = "Import Vouchers"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        AddHandler Me.Load, AddressOf FrmImportVouchers_Load
        AddHandler Me.KeyDown, AddressOf FrmImportVouchers_KeyDown
        Me.ResumeLayout(False)
    End Sub

    Private Function NewLabel(ByVal text As String, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer) As System.Windows.Forms.Label
        Return New System.Windows.Forms.Label With {.Text = text, .BackColor = System.Drawing.Color.White, .Location = New Point(x, y), .Size = New Size(width, 19)}
    End Function

    Private Function NewGroup(ByVal text As String, ByVal x As Integer) As System.Windows.Forms.GroupBox
        Return New System.Windows.Forms.GroupBox With {.Text = text, .BackColor = System.Drawing.Color.White, .Location = New Point(x, 58), .Size = New Size(320, 250)}
    End Function

    ' Row -1 is the group's Select All box above the line; rows 0, 1, ... follow below it.
    Private Function NewCheck(ByVal group As System.Windows.Forms.GroupBox, ByVal text As String, ByVal row As Integer) As System.Windows.Forms.CheckBox
        Dim box As New System.Windows.Forms.CheckBox With {.Text = text, .Location = New Point(12, If(row < 0, 22, 54 + row * 24)), .Size = New Size(295, 20)}
        group.Controls.Add(box)
        Return box
    End Function

    Private Function NewLine(ByVal group As System.Windows.Forms.GroupBox, ByRef line As Microsoft.VisualBasic.PowerPacks.LineShape) As Microsoft.VisualBasic.PowerPacks.ShapeContainer
        Dim container As New Microsoft.VisualBasic.PowerPacks.ShapeContainer With {.Location = New Point(6, 46), .Size = New Size(308, 3)}
        line = New Microsoft.VisualBasic.PowerPacks.LineShape With {.X1 = 0, .Y1 = 1, .X2 = 307, .Y2 = 1}
        container.Controls.Add(line)
        group.Controls.Add(container)
        Return container
    End Function

End Class
