''' <summary>
''' Shown when an import ends: the outcome of each master (P_Type 1) or voucher (P_Type 2) the
''' import met, read back from the DollarTBSummary rows SaveLog wrote under this run's FormID.
''' </summary>
Public Class FrmErrorList
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Picked by the caller before the form is shown. 1 gives the master layout and reads RecType 1
    ''' rows; any other value gives the voucher layout and reads that RecType.
    ''' </summary>
    Public P_Type As Integer
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents CmdQuit As System.Windows.Forms.Button

    Public Sub New()
        lblTitle = New System.Windows.Forms.Label With {.Dock = DockStyle.Top, .Height = 27, .BackColor = System.Drawing.Color.SteelBlue, .ForeColor = System.Drawing.Color.White, .Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold), .TextAlign = System.Drawing.ContentAlignment.MiddleCenter}
        ListView1 = New System.Windows.Forms.ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True, .GridLines = True}
        CmdQuit = New System.Windows.Forms.Button With {.Dock = DockStyle.Bottom, .Height = 29, .Text = "Quit"}
        ' Docking runs in reverse z-order, and ListView1 sits first (top of the z-order), so it
        ' docks last and its Fill takes only the space left between the title and the Quit button.
        Controls.AddRange(New System.Windows.Forms.Control() {ListView1, lblTitle, CmdQuit})
        ClientSize = New System.Drawing.Size(900, 500)
        Font = New System.Drawing.Font("Tahoma", 9.75!)
        ' Lets Escape reach FrmErrorList_KeyDown even while the list has focus.
        KeyPreview = True
        StartPosition = FormStartPosition.CenterParent
        Text = "FrmErrorList"
    End Sub

    Private Sub FrmErrorList_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Any failing statement is passed over, so the form still opens with whatever title,
        ' columns and rows were set before it.
        On Error Resume Next
        If P_Type = 1 Then
            lblTitle.Text = "Masters Imported"
            ' A zero-width third column keeps each row's four values aligned, so CStatus still
            ' lands under Status.
            ListView1.Columns.Add("Master", 150) : ListView1.Columns.Add("Name", 300) : ListView1.Columns.Add("", 0)
        Else
            lblTitle.Text = "Vouchers Imported"
            ListView1.Columns.Add("Voucher", 150) : ListView1.Columns.Add("Date", 100) : ListView1.Columns.Add("Vch No", 150)
        End If
        ListView1.Columns.Add("Status", 450)
        Dim Cmd As New ADODB.Command
        Cmd.ActiveConnection = MyAtConn
        Cmd.CommandText = "Select C1,C2,C3,CStatus From DollarTBSummary Where FormID=? and RecType=?"
        ' ADO binds parameters by position, so they must be appended in the order of the ? marks:
        ' FormID, then RecType.
        Cmd.Parameters.Append(Cmd.CreateParameter("FormID", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 50, FormID))
        Cmd.Parameters.Append(Cmd.CreateParameter("RecType", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 0, P_Type))
        Dim Rs As ADODB.Recordset = Cmd.Execute()
        ' A voucher import writes its heading row first (Voucher, Date, Vchno, Status): the columns carry it.
        If P_Type = 2 And Not Rs.EOF Then Rs.MoveNext()
        Do While Not Rs.EOF
            ' Appending "" turns a Null field into an empty string before it becomes a list cell.
            ListView1.Items.Add(New ListViewItem(New String() {Rs.Fields("C1").Value & "", Rs.Fields("C2").Value & "", Rs.Fields("C3").Value & "", Rs.Fields("CStatus").Value & ""}))
            Rs.MoveNext()
        Loop
        ' For example, 12 rows give "Masters Imported  (12)".
        lblTitle.Text = lblTitle.Text & "  (" & ListView1.Items.Count & ")"
    End Sub

    Private Sub FrmErrorList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

    Private Sub CmdQuit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmdQuit.Click
        Me.Close()
    End Sub
End Class
