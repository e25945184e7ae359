''' <summary>
''' Lets the user pick sale and purchase types from Master1 (MasterType 13 for sales, 14 for
''' purchases) and stores the choice as one RecType=3 row in DollarTBConfig. Load fills four
''' selector controls from DollarConn, sets each to "---Select---", then restores any saved row read
''' through MyAtConn. Save writes the current selections back by deleting and reinserting that row.
''' Outside GST mode the second sale and purchase selectors are hidden, and Save copies the first
''' pair into them.
''' </summary>
Public Class FrmSTPT

    Private Sub FrmSTPT_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Any failing statement is skipped, so a failed query leaves the selectors partly filled
        ' instead of raising an error.
        On Error Resume Next
        TopPicture.Width = Me.Width
        ' Outside GST mode the second pair is hidden; CmdSave_Click checks that visibility to
        ' decide whether to copy values into it.
        If Publicvariables.DollarGSTVat <> "GST" Then

            Label3.Text = "Sale Type For VAT"
            Label4.Text = "Purchase Type For VAT"

            Label5.Text = "******"
            Label6.Text = "******"

            Label5.Enabled = False
            Label6.Enabled = False

            txtSTC.Visible = False
            txtPTC.Visible = False

        End If

        Dim RsTemp As New ADODB.Recordset
        RsTemp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        RsTemp.Open("Select Name From Master1  Where MasterType=13 Order By Name", Publicvariables.DollarConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        ' With no sale types, the method returns before purchase types or saved settings are
        ' loaded.
        If RsTemp.RecordCount = 0 Then Exit Sub
        txtST.ListBox1.Items.Clear()
        txtST.ListBox1.Items.Add("---Select---")
        txtSTC.ListBox1.Items.Add("---Select---")
        Do While RsTemp.EOF = False
            txtST.ListBox1.Items.Add(RsTemp.Fields("Name").Value)
            txtSTC.ListBox1.Items.Add(RsTemp.Fields("Name").Value)
            RsTemp.MoveNext()
        Loop
        If RsTemp.State = 1 Then RsTemp.Close()

        RsTemp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        RsTemp.Open("Select Name From Master1  Where MasterType=14 Order By Name", Publicvariables.DollarConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        If RsTemp.RecordCount = 0 Then Exit Sub
        txtPT.ListBox1.Items.Clear()
        txtPT.ListBox1.Items.Clear()
        Do While RsTemp.EOF = False
            txtPT.ListBox1.Items.Add(RsTemp.Fields("Name").Value)
            txtPTC.ListBox1.Items.Add(RsTemp.Fields("Name").Value)
            RsTemp.MoveNext()
        Loop

        txtPT.ListBox1.Items.Add("---Select---")
        ' Start at the placeholder so that nothing counts as chosen unless a saved row overrides
        ' it below.
        txtST.ListBox1.Text = "---Select---"
        txtPT.ListBox1.Text = "---Select---"
        txtST.TextBox1.Text = "---Select---"
        txtPT.TextBox1.Text = "---Select---"

        txtSTC.ListBox1.Items.Add("---Select---")
        txtPTC.ListBox1.Items.Add("---Select---")
        txtSTC.ListBox1.Text = "---Select---"
        txtPTC.ListBox1.Text = "---Select---"
        txtSTC.TextBox1.Text = "---Select---"
        txtPTC.TextBox1.Text = "---Select---"

        txtST.Focus()

        If RsTemp.State = 1 Then RsTemp.Close()
        RsTemp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Columns C1 to C4 hold sale, second sale, purchase and second purchase names, in the same
        ' order CmdSave_Click writes them.
        RsTemp.Open("Select * From DollarTBConfig  Where RecType=3  ", Publicvariables.MyAtConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        If RsTemp.RecordCount = 0 Then Exit Sub
        txtST.ListBox1.Text = RsTemp.Fields("C1").Value
        txtST.TextBox1.Text = RsTemp.Fields("C1").Value
        txtSTC.ListBox1.Text = RsTemp.Fields("C2").Value
        txtSTC.TextBox1.Text = RsTemp.Fields("C2").Value
        txtPT.ListBox1.Text = RsTemp.Fields("C3").Value
        txtPT.TextBox1.Text = RsTemp.Fields("C3").Value
        txtPTC.ListBox1.Text = RsTemp.Fields("C4").Value
        txtPTC.TextBox1.Text = RsTemp.Fields("C4").Value

        Dim iGstee As Integer = 0
        ' A C5 value of 1 checks RadioButton2; any other value leaves the radio buttons as
        ' designed.
        iGstee = RsTemp.Fields("C5").Value
        If iGstee = 1 Then
            RadioButton2.Checked = True
        End If

        txtST.Focus()
    End Sub

    Private Sub CmdQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdQuit.Click
        Me.Close()
    End Sub

    Private Sub CmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdSave.Click
        On Error Resume Next
        ' When hidden, C2 and C4 are saved equal to C1 and C3.
        If (txtSTC.Visible = False) Then
            txtSTC.TextBox1.Text = txtST.TextBox1.Text
        End If
        If (txtPTC.Visible = False) Then
            txtPTC.TextBox1.Text = txtPT.TextBox1.Text
        End If

        Dim iGstee As Integer = 0
        If RadioButton2.Checked = True Then

            iGstee = 1
        End If

        ' Deleting before inserting keeps a single Admin row for RecType 3.
        Publicvariables.MyAtConn.Execute("Delete From  DollarTBConfig  Where  RecType=3 and CompCode='Admin' and  CompName ='Admin'")
        ' Apostrophes are doubled so a name such as Men's Wear becomes Men''s Wear inside the SQL
        ' literal; SrNo is fixed at 1 and C5 is written as the text '0' or '1'.
        Publicvariables.MyAtConn.Execute("Insert Into   DollarTBConfig (RecType,CompCode,CompName,SrNo,C1,C2,C3,C4,C5) Values (3,'Admin','Admin'," & 1 & ",'" & Replace(txtST.TextBox1.Text, "'", "''") & "','" & Replace(txtSTC.TextBox1.Text, "'", "''") & "','" & Replace(txtPT.TextBox1.Text, "'", "''") & "','" & Replace(txtPTC.TextBox1.Text, "'", "''") & "','" & iGstee & "')")

        Me.Close()
    End Sub

End Class
