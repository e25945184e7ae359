' Edits ten tax-category slots, each pairing a rate text box (txtRate1 to txtRate10) with a
' tax-name picker (txtTax1 to txtTax10). On load, each picker is filled with names from Master1
' through DollarConn, and GST defaults are applied when DollarGSTVat is "GST". Saved rows from
' DollarTBConfig through MyAtConn then override those defaults. Save writes all ten slots back as
' one transaction. Both load and save find a slot's controls by building the control name from its
' slot number, so the names and numbering must match.
Imports ADODB

Public Class FrmConfigTaxCat
    Dim IsFocused As Boolean
    ''' <summary>
    ''' Esc and F2 are routed through the button clicks, so quitting and saving share one code path
    ''' with the mouse.
    ''' </summary>
    Private Sub FrmConfigTaxCat_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then CmdQuit.PerformClick()
        If e.KeyCode = Keys.F2 Then CmdSave.PerformClick()
    End Sub
    ''' <summary>
    ''' On Error Resume Next is in force, so a failed line is skipped. The explicit Err checks after
    ''' each Open are the only places where loading stops.
    ''' </summary>
    Private Sub FrmConfigTaxCat_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        On Error Resume Next
        TopPicture.Width = Me.Width
        Dim rs As New ADODB.Recordset
        If rs.State = 1 Then rs.Close()
        rs.CursorLocation = CursorLocationEnum.adUseClient
        Err.Clear()
        rs.Open("Select Name From Master1  Where MasterType=25 Order By Name", DollarConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
        If Err.Number <> 0 Then MsgBox(Err.Description) : CmdSave.Enabled = False : Exit Sub
        ' With no tax names, the method exits here. The rate boxes then get no key handler, and
        ' neither the defaults nor the saved rows are loaded.
        If rs.RecordCount = 0 Then rs.Close() : Exit Sub
        txtTax1.ListBox1.Items.Clear()
        txtTax2.ListBox1.Items.Clear()
        txtTax3.ListBox1.Items.Clear()
        txtTax4.ListBox1.Items.Clear()
        txtTax5.ListBox1.Items.Clear()
        txtTax6.ListBox1.Items.Clear()
        txtTax7.ListBox1.Items.Clear()
        txtTax8.ListBox1.Items.Clear()
        txtTax9.ListBox1.Items.Clear()
        txtTax10.ListBox1.Items.Clear()
        Do While Not rs.EOF
            txtTax1.ListBox1.Items.Add(rs.Fields("Name").Value)
            txtTax2.ListBox1.Items.Add(rs.Fields("Name").Value)
            txtTax3.ListBox1.Items.Add(rs.Fields("Name").Value)
            txtTax4.ListBox1.Items.Add(rs.Fields("Name").Value)
            txtTax5.ListBox1.Items.Add(rs.Fields("Name").Value)
            txtTax6.ListBox1.Items.Add(rs.Fields("Name").Value)
            txtTax7.ListBox1.Items.Add(rs.Fields("Name").Value)
            txtTax8.ListBox1.Items.Add(rs.Fields("Name").Value)
            txtTax9.ListBox1.Items.Add(rs.Fields("Name").Value)
            txtTax10.ListBox1.Items.Add(rs.Fields("Name").Value)
            rs.MoveNext()
        Loop
        rs.Close()
        ' Each picker starts on the first name in alphabetical order. The GST defaults and saved
        ' rows below replace it where they apply.
        txtTax1.TextBox1.Text = txtTax1.ListBox1.Items(0).ToString
        txtTax2.TextBox1.Text = txtTax2.ListBox1.Items(0).ToString
        txtTax3.TextBox1.Text = txtTax3.ListBox1.Items(0).ToString
        txtTax4.TextBox1.Text = txtTax4.ListBox1.Items(0).ToString
        txtTax5.TextBox1.Text = txtTax5.ListBox1.Items(0).ToString
        txtTax6.TextBox1.Text = txtTax6.ListBox1.Items(0).ToString
        txtTax7.TextBox1.Text = txtTax7.ListBox1.Items(0).ToString
        txtTax8.TextBox1.Text = txtTax8.ListBox1.Items(0).ToString
        txtTax9.TextBox1.Text = txtTax9.ListBox1.Items(0).ToString
        txtTax10.TextBox1.Text = txtTax10.ListBox1.Items(0).ToString

        ' One shared handler gives all ten rate boxes the same navigation and overwrite behaviour.
        AddHandler txtRate1.KeyDown, AddressOf txtKeyDown
        AddHandler txtRate2.KeyDown, AddressOf txtKeyDown
        AddHandler txtRate3.KeyDown, AddressOf txtKeyDown
        AddHandler txtRate4.KeyDown, AddressOf txtKeyDown
        AddHandler txtRate5.KeyDown, AddressOf txtKeyDown
        AddHandler txtRate6.KeyDown, AddressOf txtKeyDown
        AddHandler txtRate7.KeyDown, AddressOf txtKeyDown
        AddHandler txtRate8.KeyDown, AddressOf txtKeyDown
        AddHandler txtRate9.KeyDown, AddressOf txtKeyDown
        AddHandler txtRate10.KeyDown, AddressOf txtKeyDown

        ' Only slots 1 to 6 get GST defaults, for example rate 18 with "GST 18%". Slots 7 to 10
        ' keep the first name and an empty rate.
        If DollarGSTVat = "GST" Then
            txtRate1.Text = "0"
            txtTax1.TextControl = "Zero Rated"
            txtRate2.Text = "3"
            txtTax2.TextControl = "GST 3%"
            txtRate3.Text = "5"
            txtTax3.TextControl = "GST 5%"
            txtRate4.Text = "12"
            txtTax4.TextControl = "GST 12%"
            txtRate5.Text = "18"
            txtTax5.TextControl = "GST 18%"
            txtRate6.Text = "28"
            txtTax6.TextControl = "GST 28%"
        End If

        Dim rs2 As New ADODB.Recordset
        ' Me.Controls looks the controls up by name, so this works only if they are direct
        ' children of the form.
        For cnt = 1 To 10
            Dim Texbox As TextBox = Me.Controls("txtRate" & cnt)
            Dim TaxControl As KPListDefault = Me.Controls("txtTax" & cnt)
            If rs2.State = 1 Then rs2.Close()
            rs2.CursorLocation = CursorLocationEnum.adUseClient
            Err.Clear()
            ' Each slot reads its own row, keyed by SrNo. C1 holds the rate and C2 the tax name,
            ' matching what CmdSave writes.
            rs2.Open("Select * From  DollarTBConfig  Where  RecType=1 and SrNo=" & cnt & " and CompCode='Admin' and  CompName ='Admin'", MyAtConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
            ' An open error here stops loading part way, so slots after this number keep their
            ' defaults, and Save stays disabled.
            If Err.Number <> 0 Then MsgBox(Err.Description) : CmdSave.Enabled = False : Exit Sub
            If rs2.RecordCount > 0 Then
                Texbox.Text = rs2.Fields("C1").Value
                TaxControl.ListBox1.Text = rs2.Fields("C2").Value
                TaxControl.TextBox1.Text = rs2.Fields("C2").Value
            End If
        Next
        If rs2.State = 1 Then rs2.Close()
    End Sub

    ''' <summary>
    ''' Enter and Down move to the next control with Tab, and Up moves back with Shift+Tab. The
    ''' other listed codes are modifier, lock, arrow, paging and Windows keys, which leave the text
    ''' alone.
    ''' </summary>
    Private Sub txtKeyDown(sender As Object, e As KeyEventArgs)
        If e.KeyValue = 13 Then
            IsFocused = True
            SendKeys.Send("{TAB}")
        ElseIf e.KeyValue = 38 Then
            IsFocused = True
            SendKeys.Send("+{TAB}")
        ElseIf e.KeyValue = 40 Then
            IsFocused = True
            SendKeys.Send("{TAB}")
        ElseIf e.KeyValue = 16 Then
            Exit Sub
        ElseIf e.KeyValue = 18 Then
            Exit Sub
        ElseIf e.KeyValue = 19 Then
            Exit Sub
        ElseIf e.KeyValue = 20 Then
            Exit Sub
        ElseIf e.KeyValue = 27 Then
            Exit Sub
        ElseIf e.KeyValue = 39 Then
            Exit Sub
        ElseIf e.KeyValue = 36 Then
            Exit Sub
        ElseIf e.KeyValue = 91 Then
            Exit Sub
        ElseIf e.KeyValue = 45 Then
            Exit Sub
        ElseIf e.KeyValue = 34 Then
            Exit Sub
        ElseIf e.KeyValue = 33 Then
            Exit Sub
        ElseIf e.KeyValue = 93 Then
            Exit Sub
        ElseIf e.KeyValue = 92 Then
            Exit Sub
        ElseIf e.KeyValue = 113 Then
            Exit Sub
        ElseIf e.KeyValue = 145 Then
            Exit Sub
        ElseIf e.KeyValue = 20 Then
            Exit Sub
        ElseIf e.KeyValue = 37 Then
            Exit Sub
        ElseIf e.KeyValue = 144 Then
            Exit Sub
        ElseIf e.KeyValue = 35 Or e.Control Or e.KeyValue = 46 Or e.KeyValue = 8 Then
            Exit Sub
        Else
            ' Any other key pressed with the caret at position 0 clears the box first. KeyDown
            ' runs before the character is inserted, so with "18" and the caret at the start,
            ' typing 5 leaves "5".
            If CType(sender, TextBox).SelectionStart = 0 And CType(sender, TextBox).Text.ToString.Length > 0 Then
                CType(sender, TextBox).Text = ""
            End If
        End If
    End Sub

    Private Sub CmdQuit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CmdQuit.Click
        ' Closes without writing anything, so unsaved edits are dropped.
        Me.Close()
    End Sub

    Private Sub CmdSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CmdSave.Click
        On Error Resume Next
        ' A save replaces the whole set. All ten rows are reinserted, blank ones as empty strings.
        ' If a statement fails, the whole set is rolled back, the error shown and the form kept open.
        MyAtConn.BeginTrans()
        ' Deleting every RecType 1 Admin row before the inserts means a save always leaves exactly
        ' one row per slot, SrNo 1 to 10.
        MyAtConn.Execute("Delete From  DollarTBConfig  Where  RecType=1 and CompCode='Admin' and  CompName ='Admin'")
        For cnt = 1 To 10
            Dim Texbox As TextBox = Me.Controls("txtRate" & cnt)
            Dim TaxControl As KPListDefault = Me.Controls("txtTax" & cnt)
            ' Single quotes are doubled so that names like "Buyer's Tax" don't break the SQL
            ' literal.
            MyAtConn.Execute("Insert Into   DollarTBConfig (RecType,CompCode,CompName,SrNo,C1,C2) " & _
                     "Values (1,'Admin','Admin'," & cnt & ",'" & Replace(Texbox.Text, "'", "''") & "','" & Replace(TaxControl.TextControl, "'", "''") & "')")
        Next
        ' Err is not cleared inside the loop, so a failure in the delete or in any insert is still
        ' visible here.
        If Err.Number <> 0 Then MyAtConn.RollbackTrans() : MsgBox(Err.Description) : Exit Sub
        MyAtConn.CommitTrans()
        Me.Dispose()
    End Sub


End Class
