' Imports Tally XML vouchers into the Dollar company, driven by the Save button. CmdSave_Click
' checks that at least one voucher box is ticked and activates the add-on through MasterConfig. It
' then loads the account, GST and inventory configuration and the XML file. CheckVoucherType next
' makes sure every VCHTYPE in the file maps to a known series parent, opening FrmSeriesConfigure
' for any that don't, before LoadVouchersFromBusy runs once per ticked type in a fixed order. The
' key and focus handlers share IsFocused so a date box reached by keyboard starts with its caret
' at position 0.
Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports GALRAZO

Partial Public Class FrmImportVouchers
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Path of the Tally XML file that CmdSave_Click loads into XML_Public; it must be set before
    ''' the button is clicked.
    ''' </summary>
    Public TallyXMlFile As String
    ''' <summary>
    ''' Created and activated in CmdSave_Click, then passed to CompactDataBase and deactivated at
    ''' ImportFinished.
    ''' </summary>
    Dim C_MC As MasterConfig
    ''' <summary>
    ''' Message returned by ActivateAddOn; any text other than "Sucess" aborts the import and is
    ''' shown to the user.
    ''' </summary>
    Dim InValMSG As String
    Dim SeriesCodeAllowed As String
    ''' <summary>
    ''' Filled from C_CI.LoadCompanyInfo("") after the add-on is activated.
    ''' </summary>
    Dim CompInfo As CompanyInfo.udtCompanyInfo
    Dim C_CI As New CompanyInfo
    ''' <summary>
    ''' M_Quit and M_DirectQuit are both reset to False at the start of each import.
    ''' </summary>
    Dim M_Quit As Boolean
    ''' <summary>
    ''' Set by txtKeyDown just before it moves focus, and consumed and cleared by txt_GotFocus in
    ''' the next box.
    ''' </summary>
    Dim IsFocused As Boolean
    Dim M_DirectQuit As Boolean
    ''' <summary>
    ''' Cleared before the "Sales" load; if it is still False afterwards, the load is retried under
    ''' the name "Sale".
    ''' </summary>
    Dim VoucherFound As Boolean
    ''' <summary>
    ''' CSV text that starts with a header row in CmdSave_Click and is written by SaveTextFile at
    ''' ImportFinished.
    ''' </summary>
    Dim P_CSVData As String

    ''' <summary>
    ''' Turns a D-M-Y string into a quoted date literal for the database type in Busy_Comp_Dets. For
    ''' example, "5-3-2024" gives #05-Mar-2024# when DbType is 1 (month name cut to 3 letters, in
    ''' the current locale) and '03-05-2024' otherwise, which is month first.
    ''' </summary>
    Private Function GetDateString(ByVal P_Date As String) As String
        On Error Resume Next
        Dim Arr As Object
        Dim DD As Integer
        Dim MM As Integer
        Dim YY As Integer
        Dim DDS As String = ""
        Arr = Split(P_Date, "-")
        DD = Arr(0)
        MM = Arr(1)
        YY = Arr(2)
        If Busy_Comp_Dets.DbType = 1 Then
            DDS = Format(DD, "00") & "-" & VB.Left(MonthName(MM, False), 3) & "-" & Format(YY, "0000")
            GetDateString = "#" & DDS & "#"
        Else
            DDS = Format(MM, "00") & "-" & Format(DD, "00") & "-" & Format(YY, "0000")
            GetDateString = "'" & DDS & "'"
        End If
    End Function

    Private Sub txtKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        On Error Resume Next

        ' Enter (13) and Down (40) move forward with TAB, and Up (38) moves back with Shift+TAB.
        ' Before each move, the text is passed to getDefDate with the Tag, which holds the box's
        ' text from when it got focus.
        If e.KeyValue = 13 Then
            CType(sender, TextBox).Text = getDefDate(CType(sender, TextBox).Tag, CType(sender, TextBox).Text)
            IsFocused = True

            SendKeys.Send("{TAB}")

            Exit Sub
        End If
        If e.KeyValue = 38 Then
            CType(sender, TextBox).Text = getDefDate(CType(sender, TextBox).Tag, CType(sender, TextBox).Text)
            IsFocused = True

            SendKeys.Send("+{TAB}")

            Exit Sub
        End If
        If e.KeyValue = 40 Then
            CType(sender, TextBox).Text = getDefDate(CType(sender, TextBox).Tag, CType(sender, TextBox).Text)
            IsFocused = True

            SendKeys.Send("{TAB}")

            Exit Sub
        End If
        ' Modifier, lock and navigation keys return here so that pressing them never triggers the
        ' clearing below.
        If e.KeyValue = 16 Then Exit Sub 'Shift 
        If e.Control Then Exit Sub 'Ctrl
        If e.KeyValue = 35 Then Exit Sub 'End
        If e.KeyValue = 18 Then Exit Sub
        If e.KeyValue = 19 Then Exit Sub 'Pause Break
        If e.KeyValue = 20 Then Exit Sub 'CapsLock
        If e.KeyValue = 39 Then Exit Sub
        If e.KeyValue = 36 Then Exit Sub
        If e.KeyValue = 91 Then Exit Sub
        If e.KeyValue = 45 Then Exit Sub
        If e.KeyValue = 34 Then Exit Sub
        If e.KeyValue = 33 Then Exit Sub
        If e.KeyValue = 93 Then Exit Sub
        If e.KeyValue = 92 Then Exit Sub
        If e.KeyValue = 145 Then Exit Sub
        If e.KeyValue = 20 Then Exit Sub
        If e.KeyValue = 37 Then Exit Sub
        If e.KeyValue = 144 Then Exit Sub
        If e.Alt Then Exit Sub
        ' With the caret at position 0 and text present, the first typed key wipes the box, so
        ' typing replaces the whole value instead of being inserted in front of it.
        If CType(sender, TextBox).SelectionStart = 0 And CType(sender, TextBox).Text.ToString.Length > 0 Then
            CType(sender, TextBox).Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Only after keyboard navigation (IsFocused True) is the caret put at 0, which makes
    ''' txtKeyDown's clear-on-type apply. The text on entry is saved in Tag so getDefDate can
    ''' compare against it.
    ''' </summary>
    Private Sub txt_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        On Error Resume Next
        If IsFocused = True Then
            IsFocused = False
            CType(sender, TextBox).SelectionStart = 0
        End If
        CType(sender, TextBox).Tag = CType(sender, TextBox).Text
    End Sub

    ''' <summary>
    ''' Returns False if QuitProcess fires during the scan, or if FrmSeriesConfigure is closed
    ''' without saving. Otherwise it returns True, including when every type is already mapped.
    ''' </summary>
    Private Function CheckVoucherType(ByVal XML As Chilkat_v9_5_0.ChilkatXml) As Boolean
        On Error Resume Next
        Dim VoucherCollection As Collection
        Dim Im As Integer
        Dim CurrentVoucherType As String
        Dim XMLChild As Chilkat_v9_5_0.ChilkatXml
        Dim SeriesNAme As String
        Dim SeriesParent As String
        Dim SeriesRs As Recordset
        Dim SeriesRCount As Long
        Dim SeriesKey As String
        XMLChild = New Chilkat_v9_5_0.ChilkatXml
        ' Each child of this node is one voucher message, and its VOUCHER child carries the
        ' VCHTYPE attribute.
        XMLChild = XML.GetChildWithTag("BODY|IMPORTDATA|REQUESTDATA")
        ListBox2.Items.Clear()
        lblVchDetails.Visible = True
        lblStatus.Text = "Please Wait While Checking Voucher Types In XML"
        Im = 0
        For Im = 0 To XMLChild.NumChildren - 1
            If QuitProcess() Then
                CheckVoucherType = False
                Exit Function
            End If

            ' Percentage of children scanned so far; for example, the 3rd of 12 (Im = 2) gives
            ' 3/12*100 = 25.
            ProgressBar1.Value = ((Im + 1) / XMLChild.NumChildren) * 100
            lblVchDetails.Text = "Checking Voucher  ( " & Im + 1 & "   Out Of  " & XMLChild.NumChildren & " )"
            Application.DoEvents()
            ' Reset on every pass because a child without a VOUCHER tag makes the next line fail
            ' under On Error Resume Next. The type stays empty and is skipped, rather than
            ' repeating the previous voucher's type.
            CurrentVoucherType = ""
            CurrentVoucherType = XMLChild.GetChild(Im).GetChildWithTag("VOUCHER").GetAttrValue("VCHTYPE")
            If CurrentVoucherType.Length > 0 Then ListBox2.Items.Add(CurrentVoucherType)
        Next Im

        lblStatus.Text = "Please Wait While Checking Vouchers"

        ' Duplicates are removed first so each type is looked up once. Old 'Blank' placeholders
        ' are deleted so that only this file's unmapped types remain for the dialog.
        DupliacetRemoved(ListBox2)
        MyAtConn.Execute("Delete From DollarTbSeriesMast Where SeriesParent='Blank' ")

        VoucherCollection = New Collection
        For Im = 0 To ListBox2.Items.Count - 1
            SeriesRs = New Recordset
            SeriesRCount = 0
            ' Single quotes are doubled so a type name containing an apostrophe stays inside the
            ' SQL string literal.
            SeriesKey = Replace(CStr(ListBox2.Items(Im)), "'", "''")
            If SeriesRs.State = ADODB.ObjectStateEnum.adStateOpen Then SeriesRs.Close()
            SeriesRs.CursorLocation = CursorLocationEnum.adUseClient
            SeriesRs.Open("Select SeriesName,SeriesParent From DollarTbSeriesMast  Where SeriesName='" & SeriesKey & "' Order By SeriesName ", MyAtConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
            SeriesNAme = "" : SeriesParent = ""
            SeriesRCount = 0
            ' When no row matches, reading Fields fails and both values stay empty, so
            ' VchName2Type returns 0 and the type is treated as unmapped, just like a 'Blank'
            ' parent.
            SeriesNAme = SeriesRs.Fields("SeriesName").Value
            SeriesParent = SeriesRs.Fields("SeriesParent").Value
            If SeriesRs.State = ADODB.ObjectStateEnum.adStateOpen Then SeriesRs.Close()
            SeriesRCount = VchName2Type(SeriesParent)
            ' An unmapped type has its row replaced by a placeholder whose parent is 'Blank', and
            ' it is queued for the configuration dialog.
            If SeriesRCount = 0 Then
                MyAtConn.Execute("Delete From DollarTbSeriesMast Where SeriesName='" & SeriesKey & "'  ")
                MyAtConn.Execute("Insert Into DollarTbSeriesMast (SeriesName,SeriesParent) Values ('" & SeriesKey & "','Blank')    ")
                VoucherCollection.Add(ListBox2.Items(Im), Nothing, Nothing, Nothing)
            End If
        Next Im

        CheckVoucherType = True
        ' The dialog opens only when something is unmapped, and its P_Saved flag becomes the
        ' result, so cancelling stops the import.
        If VoucherCollection.Count > 0 Then
            FrmSeriesConfigure.P_Saved = False
            FrmSeriesConfigure.Col1 = VoucherCollection
            FrmSeriesConfigure.ShowDialog(Me)
            CheckVoucherType = FrmSeriesConfigure.P_Saved
            FrmSeriesConfigure.Dispose()
        End If
        lblVchDetails.Text = ""
        Exit Function

    End Function

    ''' <summary>
    ''' Keeps the first occurrence of each item. For each I, J runs from the end down to I+1, so
    ''' RemoveAt never shifts an item that is still to be checked. For example, A,B,A,C,B becomes
    ''' A,B,C.
    ''' </summary>
    Public Function DupliacetRemoved(ByVal P_LisT As ListBox)
        On Error Resume Next
        Dim I As Long
        Dim J As Long
        With P_LisT
            For I = 0 To .Items.Count - 1
                For J = .Items.Count To I + 1 Step -1
                    If .Items(J) = .Items(I) Then
                        .Items.RemoveAt(J)
                    End If
                Next J
            Next I
        End With

    End Function

    Private Sub CmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdSave.Click
        On Error Resume Next
        Dim C_Config As ConfigurationInfo
        Dim AtRs As Recordset
        Dim SeriesCode As String
        Dim XmlImportCount As Integer
        Dim InvSelected As Boolean = True
        Dim AccSelected As Boolean = True
        Dim OrdSelected As Boolean = True

        ' Each of the three groups (inventory, accounting, orders) is tested separately, and the
        ' import needs at least one ticked box in any group.
        If Not CheckBoxInv1.Checked And Not CheckBoxInv2.Checked And Not CheckBoxInv3.Checked And Not CheckBoxInv4.Checked And Not CheckBoxInv5.Checked And Not CheckBoxInv6.Checked And Not CheckBoxInv7.Checked And Not CheckBoxInv8.Checked Then
            InvSelected = False
        End If
        If Not CheckBoxAcc1.Checked And Not CheckBoxAcc2.Checked And Not CheckBoxAcc3.Checked And Not CheckBoxAcc4.Checked And Not CheckBoxAcc5.Checked And Not CheckBoxAcc6.Checked Then
            AccSelected = False
        End If
        If Not CheckBoxOrd1.Checked And Not CheckBoxOrd2.Checked And Not CheckBoxOrd3.Checked And Not CheckBoxOrd4.Checked Then
            OrdSelected = False
        End If
        If Not InvSelected And Not AccSelected And Not OrdSelected Then
            MsgBox("Please Select Any Voucher To Import !", MsgBoxStyle.Critical, "")
            Exit Sub
        End If

        ' Quit flags and the CSV buffer are reset so a previous run cannot leak into this one.
        M_Quit = False
        M_DirectQuit = False
        CmdSave.Enabled = False
        lblVchDetails.Visible = True
        lblStatus.Visible = True
        lblStatus.Text = "Please Wait While Checking Vouchers"
        lblVchDetails.Text = ""
        P_CSVData = ""
        Application.DoEvents()
        P_CSVData = "Date,VchNo,SrNo,Ledger Name,Rate,Amount" & vbCrLf

        AtRs = New Recordset
        C_MC = New MasterConfig
        ' The add-on model name is chosen from the Dollar database type: 1 selects "Acc_Model" and
        ' anything else selects "SQL_Model".
        If Dollar_Comp_Dets.DbType = 1 Then
            SeriesCode = "Acc_Model"
        Else
            SeriesCode = "SQL_Model"
        End If

        InValMSG = C_MC.ActivateAddOn(DollarConn_ConnectionString, DollarDBConn_ConnectionString, SeriesCode)
        ' On failure, the button is re-enabled and the method returns before anything is opened,
        ' so this exit skips ImportFinished.
        If InValMSG <> "Sucess" Then
            CmdSave.Enabled = True
            lblStatus.Visible = False
            MsgBox(InValMSG, MsgBoxStyle.Critical, "Can't Open Dollar Company")
            Exit Sub
        End If

        CompInfo = C_CI.LoadCompanyInfo("")

        C_Config = New ConfigurationInfo
        UdtActConfig = C_Config.LoadConfigAccount()
        UdtGStConfig = C_Config.LoadConfigGSTInfo()
        UdtInvConfig = C_Config.LoadConfigInventory()

        ' LoadXmlFile returns 1 on success. Any other value shows the parser's error text and
        ' jumps to ImportFinished, so the add-on is still deactivated.
        XmlImportCount = XML_Public.LoadXmlFile(TallyXMlFile)

        If XmlImportCount <> 1 Then
            MsgBox(XML_Public.LastErrorText)
            GoTo ImportFinished
        End If

        SeriesCodeAllowed = "-11"
        ' Comma list of the chosen type codes, starting with -1. For example, ticking Sales and
        ' Receipt gives "-1,9,14".
        Dim VouchersToBeCreated As String = "-1"

        If CheckBoxInv5.Checked Then VouchersToBeCreated = VouchersToBeCreated & "," & 11 'Delivery Challan
        If CheckBoxInv6.Checked Then VouchersToBeCreated = VouchersToBeCreated & "," & 4 'Receipt Note
        If CheckBoxInv7.Checked Then VouchersToBeCreated = VouchersToBeCreated & "," & 8 'Stock Journal
        If CheckBoxInv8.Checked Then VouchersToBeCreated = VouchersToBeCreated & "," & 5 'Stock Transfer
        If CheckBoxInv1.Checked Then VouchersToBeCreated = VouchersToBeCreated & "," & 9 'Sales 
        If CheckBoxInv2.Checked Then VouchersToBeCreated = VouchersToBeCreated & "," & 2 'Purchase
        If CheckBoxInv3.Checked Then VouchersToBeCreated = VouchersToBeCreated & "," & 3 'Credit Note
        If CheckBoxInv4.Checked Then VouchersToBeCreated = VouchersToBeCreated & "," & 10 'Debit Note

        If CheckBoxAcc1.Checked Then VouchersToBeCreated = VouchersToBeCreated & "," & 14 'Receipt
        If CheckBoxAcc2.Checked Then VouchersToBeCreated = VouchersToBeCreated & "," & 19 'Payment
        If CheckBoxAcc3.Checked Then VouchersToBeCreated = VouchersToBeCreated & "," & 16 'Journal
        If CheckBoxAcc4.Checked Then VouchersToBeCreated = VouchersToBeCreated & "," & 15 'Contra
        If CheckBoxAcc5.Checked Then VouchersToBeCreated = VouchersToBeCreated & "," & 17 'Debit Note
        If CheckBoxAcc6.Checked Then VouchersToBeCreated = VouchersToBeCreated & "," & 18 'Credit Note

        If CheckBoxOrd1.Checked Then VouchersToBeCreated = VouchersToBeCreated & "," & 13 'Purchase Order
        If CheckBoxOrd2.Checked Then VouchersToBeCreated = VouchersToBeCreated & "," & 12 'Sales Order
        If CheckBoxOrd3.Checked Then VouchersToBeCreated = VouchersToBeCreated & "," & 27 'Purchase Quotation
        If CheckBoxOrd4.Checked Then VouchersToBeCreated = VouchersToBeCreated & "," & 26 'Sales Quotation

        Dim I As Integer = 1
        Dim J As Long
        J = 0
        Dim ImportedVchMstrCode(999) As String
        Dim AtRs3 As Recordset
        AtRs3 = New Recordset
        ProgressBar1.Visible = True
        Application.DoEvents()
        ' Series mapping must be complete before any voucher is loaded, so a False result here
        ' skips every load.
        If CheckVoucherType(XML_Public) = False Then GoTo ImportFinished
        ListBox1.Items.Clear()
        ' The log's header row, followed by a separator line in ListBox1.
        SaveLog("Voucher", "Date", "Vchno", "Status")
        ListBox1.Items.Add("--------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------")

        ' Loads run in a fixed order regardless of the on-screen layout: orders and quotations,
        ' then inventory vouchers, then accounting vouchers. QuitProcess is checked after each
        ' load.
        If CheckBoxOrd1.Checked Then
            LoadVouchersFromBusy(13, "Purchase Order", "")
            If QuitProcess() Then GoTo ImportFinished
        End If

        If CheckBoxOrd2.Checked Then
            LoadVouchersFromBusy(12, "Sales Order", "")
            If QuitProcess() Then GoTo ImportFinished
        End If

        If CheckBoxOrd3.Checked Then
            LoadVouchersFromBusy(27, "Purchase Quotation", "")
            If QuitProcess() Then GoTo ImportFinished
        End If

        If CheckBoxOrd4.Checked Then
            LoadVouchersFromBusy(26, "Sales Quotation", "")
            If QuitProcess() Then GoTo ImportFinished
        End If

        If CheckBoxInv6.Checked Then
            LoadVouchersFromBusy(4, "Receipt Note", "")
            If QuitProcess() Then GoTo ImportFinished
        End If

        If CheckBoxInv2.Checked Then
            LoadVouchersFromBusy(2, "Purchase", "")
            If QuitProcess() Then GoTo ImportFinished
        End If

        If CheckBoxInv8.Checked Then
            LoadVouchersFromBusy(5, "Stock Transfer", "")
            If QuitProcess() Then GoTo ImportFinished
        End If

        If CheckBoxInv7.Checked Then
            LoadVouchersFromBusy(8, "Stock Journal", "")
            If QuitProcess() Then GoTo ImportFinished
        End If

        If CheckBoxInv4.Checked Then
            LoadVouchersFromBusy(10, "Debit Note", "")
            If QuitProcess() Then GoTo ImportFinished
        End If

        If CheckBoxInv5.Checked Then
            LoadVouchersFromBusy(11, "Delivery Challan", "")
            If QuitProcess() Then GoTo ImportFinished
        End If

        If CheckBoxInv1.Checked Then
            ' The Sales box tries the Tally name "Sales" first and falls back to "Sale" only if no
            ' voucher was found under the first name.
            VoucherFound = False
            LoadVouchersFromBusy(9, "Sales", "")
            If QuitProcess() Then GoTo ImportFinished
            If VoucherFound = False Then
                LoadVouchersFromBusy(9, "Sale", "")
                If QuitProcess() Then GoTo ImportFinished
            End If
        End If

        If CheckBoxInv3.Checked Then
            LoadVouchersFromBusy(3, "Credit Note", "")
            If QuitProcess() Then GoTo ImportFinished
        End If

        If CheckBoxAcc3.Checked Then
            LoadVouchersFromBusy(16, "Journal", "")
            If QuitProcess() Then GoTo ImportFinished
        End If

        If CheckBoxAcc5.Checked Then
            LoadVouchersFromBusy(17, "Debit Note", "")
            If QuitProcess() Then GoTo ImportFinished
        End If

        If CheckBoxAcc6.Checked Then
            LoadVouchersFromBusy(18, "Credit Note", "")
            If QuitProcess() Then GoTo ImportFinished
        End If

        If CheckBoxAcc1.Checked Then
            LoadVouchersFromBusy(14, "Receipt", "")
            If QuitProcess() Then GoTo ImportFinished
        End If

        If CheckBoxAcc2.Checked Then
            LoadVouchersFromBusy(19, "Payment", "")
            If QuitProcess() Then GoTo ImportFinished
        End If

        If CheckBoxAcc4.Checked Then
            LoadVouchersFromBusy(15, "Contra", "")
            If QuitProcess() Then GoTo ImportFinished
        End If

' Every path after add-on activation ends here, so the database is compacted, the connection
' closed, the add-on deactivated and the CSV saved even after a quit or failure.
ImportFinished:
        CompactDataBase(C_MC)

        ListBox1.Items.Add("--------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------")
        DollarConn.Close()
        C_MC.DeActivateAddOn()
        SaveTextFile("CSV", P_CSVData)
        FrmErrorList.P_Type = 2
        FrmErrorList.ShowDialog(Me)
        ' The form is disposed after the error list closes, so each import needs a fresh instance.
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Reads column V3 of the Master1 row whose Code equals SeriesCode. The code is placed into the
    ''' SQL unquoted, so it must be numeric. There is no On Error handler, so a failed open or read
    ''' reaches the caller.
    ''' </summary>
    Private Function GetNumbType(ByVal SeriesCode) As Object
        Dim AtRs As Recordset
        AtRs = New Recordset
        AtRs.Open("Select V3 From Master1  Where Code=" & SeriesCode, DollarConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
        GetNumbType = AtRs.Fields("V3").Value
        AtRs.Close()
    End Function

    ''' <summary>
    ''' Maps a numeric type code to a display name. Several names differ from the ones VchName2Type
    ''' accepts: 3 gives "Sales Return" and 11 gives "Delivery Note", while VchName2Type maps
    ''' "Credit Note" to 3 and "Delivery Challan" to 11. Codes outside the list give "Others".
    ''' </summary>
    Private Function GetVchType2Name(ByVal P_VchType) As Object
        Select Case P_VchType
            Case 2 : Return "Purchase"
            Case 3 : Return "Sales Return"
            Case 4 : Return "Material Received From Party"
            Case 5 : Return "Stock Transfer"
            Case 8 : Return "Stock Journal"
            Case 9 : Return "Sale"
            Case 10 : Return "Purchase Return"
            Case 11 : Return "Delivery Note"
            Case 12 : Return "Sales Order"
            Case 13 : Return "Purchase Order"
            Case 14 : Return "Receipt"
            Case 15 : Return "Contra"
            Case 16 : Return "Journal"
            Case 17 : Return "Debit Note"
            Case 18 : Return "Credit Note"
            Case 19 : Return "Payment"
            Case 26 : Return "Sales Quotation"
            Case 27 : Return "Purchase Quotation"
            Case Else : Return "Others"
        End Select
    End Function

    ''' <summary>
    ''' The voucher type a series parent stands for, under the names CmdSave imports by (those
    ''' FrmSeriesConfigure offers); any other name, such as the 'Blank' placeholder, gives 0. Debit
    ''' and Credit Note give the inventory codes, though the accounting ones are read under them too.
    ''' </summary>
    Private Function VchName2Type(ByVal P_VchName As String) As Integer
        ' An empty parent, which is what CheckVoucherType reads when no series row exists, also
        ' falls to Case Else and gives 0.
        Select Case P_VchName
            Case "Sales", "Sale" : Return 9
            Case "Purchase" : Return 2
            Case "Credit Note" : Return 3
            Case "Debit Note" : Return 10
            Case "Delivery Challan" : Return 11
            Case "Receipt Note" : Return 4
            Case "Stock Journal" : Return 8
            Case "Stock Transfer" : Return 5
            Case "Receipt" : Return 14
            Case "Payment" : Return 19
            Case "Journal" : Return 16
            Case "Contra" : Return 15
            Case "Purchase Order" : Return 13
            Case "Sales Order" : Return 12
            Case "Purchase Quotation" : Return 27
            Case "Sales Quotation" : Return 26
            Case Else : Return 0
        End Select
    End Function
End Class
