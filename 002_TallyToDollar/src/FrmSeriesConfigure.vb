''' <summary>
''' A form that lets the user pick a voucher type for each series name in Col1 and then writes each
''' pairing to DollarTbSeriesMast. Col1 is filled before Load, which shows one label and list per
''' name in numbered slots 1 to 11 and hides the unused slots. Save replaces each series' row, sets
''' P_Saved and closes the form.
''' </summary>
Public Class FrmSeriesConfigure
    ''' <summary>
    ''' One-based list of series names; item N labels lblSeriesN and is saved as SeriesName.
    ''' </summary>
    Public Col1 As New Collection
    Public P_Saved As Boolean = False
    Private Sub FrmSeriesConfigure_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A control lookup that finds nothing, such as a twelfth name, fails silently here instead
        ' of raising.
        On Error Resume Next


        TopPicture.Width = Me.Width

        ' Controls are found by index-built names, so the designer must keep txtVchTypeN and
        ' lblSeriesN numbered in step.
        For VarLp = 1 To Col1.Count
            Me.Controls("txtVchType" & VarLp).Visible = True
            Me.Controls("lblSeries" & VarLp).Enabled = True
            Me.Controls("lblSeries" & VarLp).Text = Col1.Item(VarLp)
            With CType(Me.Controls("txtVchType" & VarLp), KPListDefault)
                .ListBox1.Items.Add("Sales")
                .ListBox1.Items.Add("Sales Order")
                .ListBox1.Items.Add("Sales Quotation")
                .ListBox1.Items.Add("Stock Transfer")
                .ListBox1.Items.Add("Purchase")
                .ListBox1.Items.Add("Purchase Order")
                .ListBox1.Items.Add("Purchase Quotation")
                .ListBox1.Items.Add("Receipt Note")
                .ListBox1.Items.Add("Stock Journal")
                .ListBox1.Items.Add("Debit Note")
                .ListBox1.Items.Add("Delivery Challan")
                .ListBox1.Items.Add("Credit Note")
                .ListBox1.Items.Add("Journal")
                .ListBox1.Items.Add("Receipt")
                .ListBox1.Items.Add("Payment")
                .ListBox1.Items.Add("Contra")
                ' Every list starts with "Sales" shown in both its list and its text box.
                .ListBox1.Text = "Sales"
                .TextBox1.Text = "Sales"
            End With
        Next VarLp
        ' With 3 names, slots 4 to 11 are hidden; with none, all 11 are.
        For VarLp = Col1.Count + 1 To 11
            Me.Controls("txtVchType" & VarLp).Visible = False
            Me.Controls("lblSeries" & VarLp).Enabled = False
        Next VarLp
    End Sub

    Private Sub CmdQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdQuit.Click
        Me.Close()
    End Sub

    Private Sub Label5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblSeries2.Click

    End Sub

    Private Sub CmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdSave.Click
        Dim VarSeri As String
        Dim VarSeriP As String
        Dim Varlst As KPListDefault
        Dim VarCount As Integer = 0
        For VarLp = 1 To Col1.Count
            Varlst = CType(Me.Controls("txtVchType" & VarLp), KPListDefault)
            VarSeri = Col1.Item(VarLp)
            VarSeriP = Varlst.TextControl
            ' Deleting before inserting keeps one row per series; doubling quotes turns O'Neil
            ' into O''Neil inside the SQL literal.
            MyAtConn.Execute("Delete From DollarTbSeriesMast Where SeriesName='" & Replace(VarSeri, "'", "''") & "'  ")
            MyAtConn.Execute("Insert Into DollarTbSeriesMast (SeriesName,SeriesParent) Values ('" & Replace(VarSeri, "'", "''") & "','" & Replace(VarSeriP, "'", "''") & "')    ")
        Next VarLp
        ' P_Saved becomes True only here, so closing through Quit leaves it False.
        P_Saved = True
        Me.Close()
    End Sub
End Class
