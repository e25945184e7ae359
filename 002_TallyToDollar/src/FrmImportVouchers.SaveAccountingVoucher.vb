' Converts one voucher node of an XML import into an accounting voucher record and passes it to
' SetAccvchDetails for saving. SaveAccountingVoucher first looks in Tran1 for a voucher with the
' same external key, resolves the voucher series, then fills the header and walks the ledger
' entries. It adds a body line per entry and, for accounts under debtor or creditor groups, one
' bill-reference row per bill allocation. A failed lookup jumps to the Cancel block and an
' exception lands in the Catch block; both write the message to the error log, a text file named
' from ErrorHead, and SaveLog.
Imports ADODB
Imports Chilkat_v9_5_0

Partial Public Class FrmImportVouchers
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' VchType both finds the series in Master1 and is copied onto every body line. SeriesName is
    ''' used only when Master1 does not hold exactly one series for that type. An ACTION of "Cancel"
    ''' stops the import before any lines are built.
    ''' </summary>
    Private Sub SaveAccountingVoucher(ByVal XML As ChilkatXml, ByVal SeriesName As String, ByVal VoucherDate As Date, ByVal VchType As Integer,
                                       ByVal P_VchName As String, ByVal ACTION As String)
        Dim AccountingVoucher As GALRAZO.AccountingVoucherUDT.udtAccountingVch
        Dim ErrMsg As String = ""
        Dim AccVchUDT As New GALRAZO.AccountingVoucherUDT
        Dim VchCode As Long
        Dim i As Integer
        Dim j As Integer
        Dim Children As Integer
        Dim j1 As Integer
        Dim NumChildBill As Integer

        '-----Start Account Voucher

        Try

            ' ErrorHead marks the stage reached: 2 while the header is built, 3 once a body line
            ' is filled, 4 after its bills. Error text files are named from it, so they show how
            ' far the voucher got.
            ErrorHead = 2

            VchCode = 0

            AccountingVoucher.VchType = VchType
            AccountingVoucher.VchDate = VoucherDate

            AccountingVoucher.VchNo = GetChild(XML, "VOUCHERNUMBER")
            ' Padding then cutting forces VchNo to exactly 20 characters: "123" becomes 17 spaces
            ' followed by "123", while a 25-character number keeps only its first 20.
            AccountingVoucher.VchNo = AccountingVoucher.VchNo.PadLeft(20, " "c)
            AccountingVoucher.ExternalVchId = XML.GetAttrValue("VCHKEY")
            AccountingVoucher.VchNo = Strings.Left(AccountingVoucher.VchNo, 20)
            Dim rsJ As New Recordset
            Dim VchCodeDollar As Long
            VchCodeDollar = 0
            rsJ.CursorLocation = CursorLocationEnum.adUseClient


            ' Single quotes in the key are doubled so it stays one SQL string literal. The Len
            ' test stops vouchers with an empty key from matching one another. When several rows
            ' match, the first row's VchCode is used.
            rsJ = C_EQ.RunSqlQueryReturn("Select VchCode From Tran1  Where  Len(ExternalVchId)>0 and  ExternalVchId ='" & Replace(AccountingVoucher.ExternalVchId, "'", "''") & "'  ", 1)
            If rsJ.RecordCount > 0 Then
                VchCodeDollar = rsJ.Fields("VchCode").Value
                ' With RadioButton1 checked an existing voucher is skipped and only logged.
                ' Otherwise its VchCode is carried into the header and each body line of the
                ' voucher being built; with no match it stays 0.
                If RadioButton1.Checked Then
                    SaveTextFile("Progress", vbNewLine & Now & vbTab & "Voucher Already Exist " & VchType & vbTab & "VchNo " & AccountingVoucher.VchNo & vbTab & "Date " & AccountingVoucher.VchDate)
                    rsJ.Close()
                    Exit Sub
                End If
            End If
            rsJ.Close()

            Dim rsv As New Recordset

            If rsv.State = ObjectStateEnum.adStateOpen Then rsv.Close()
            rsv.CursorLocation = CursorLocationEnum.adUseClient
            ' The series name stored in Master1 for this voucher type wins over the SeriesName
            ' argument, but only when exactly one row matches; with none or several the argument
            ' is kept.
            rsv.Open("Select Name From Master1 Where MasterType=21 and V1=" & VchType, DollarConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
            If rsv.RecordCount = 1 Then SeriesName = rsv.Fields("Name").Value
            rsv.Close()

            AccountingVoucher.Vchcode = VchCodeDollar
            AccountingVoucher.SeriesCode = C_MS.MasterSeriesName2Code(SeriesName, VchType)

            ' A series code of 0 means the name was not found for this type, so nothing is saved.
            If AccountingVoucher.SeriesCode = 0 Then
                ErrMsg = "Voucher Series Not Found " & SeriesName & " ( VchType " & GetVchType2Name(VchType) & ")"
                GoTo Cancel
            End If

            If VchType <> 15 Then
                AccountingVoucher.GstNature = "Not Applicable"
            Else
                AccountingVoucher.GstNature = ""
            End If

            ' This is logged before the cancel check, so a cancelled voucher shows a start line
            ' followed by its error.
            SaveTextFile("Progress", vbNewLine & Now & vbTab & "Start Voucher " & VchType & vbTab & "VchNo " & AccountingVoucher.VchNo & vbTab & "Date " & AccountingVoucher.VchDate)

            If ACTION = "Cancel" Then
                ErrMsg = "Cancelled Voucher Can't Import"
                GoTo Cancel
            End If

            '-----start Master Payment/Receipt Voucher
            Dim rsJournalTran As New Recordset

            Children = 0

            ' VB array bounds are inclusive, so OFld gets 21 empty slots, indexes 0 to 20.
            AccountingVoucher.OFld = New String(20) {}

            AccountingVoucher.Narr1 = Strings.Left(GetChild(XML, "NARRATION"), 80)
            AccountingVoucher.Narr2 = ""

            Dim ISPOSTDATED As String = ""
            Dim PDCNature As String = "Regular"
            ISPOSTDATED = GetChild(XML, "ISPOSTDATED")
            ' Comparing a string to Nothing is also true for an empty string. Only "Yes" selects
            ' PDC; any other text stays Regular. PDCDate is the voucher date either way, and only
            ' PDCType differs: 0 for Regular, 1 for PDC.
            If ISPOSTDATED = Nothing Then
                PDCNature = "Regular"
            ElseIf ISPOSTDATED = "Yes" Then
                PDCNature = "PDC"
            End If

            If PDCNature = "Regular" Then
                AccountingVoucher.PDCDate = AccountingVoucher.VchDate
                AccountingVoucher.PDCType = 0
            Else
                AccountingVoucher.PDCDate = AccountingVoucher.VchDate
                AccountingVoucher.PDCType = 1
            End If

            AccountingVoucher.NepaliDate = SetRomanDate_2_NepaliDate(AccountingVoucher.VchDate)

            ' + binds tighter than &, so one is added to the year as a number before joining. A
            ' year begin in year N gives N, a dash, then N plus one.
            AccountingVoucher.NepaliFY = Year(CompInfo.FYBegin) & "-" & Year(CompInfo.FYBegin) + 1

            AccountingVoucher.VchAmt = 0
            ' Every line and bill copies this fixed currency code and a rate of 1, so no amount is
            ' converted.
            AccountingVoucher.CurrencyCode = 1391
            AccountingVoucher.CurrencyRate = 1
            ErrorHead = 2
            Dim rsMT As New ChilkatXml
            Dim rsCT As New ChilkatXml
            Dim tmpTagName As String = ""
            Dim j2 As Integer = 0
            ' ALLLEDGERENTRIES.LIST entries are used when present, and LEDGERENTRIES.LIST is read
            ' only when there are none. With neither, the loop does nothing and the voucher is
            ' sent without body lines.
            Children = XML.NumChildrenHavingTag("ALLLEDGERENTRIES.LIST")
            If Children > 0 Then
                tmpTagName = "ALLLEDGERENTRIES.LIST"
            Else
                Children = XML.NumChildrenHavingTag("LEDGERENTRIES.LIST")
                tmpTagName = "LEDGERENTRIES.LIST"
            End If

            Dim Nature As String

            For i = 0 To Children - 1
                rsMT = XML.GetNthChildWithTag(tmpTagName, i)

                ' The XML amount is text converted for the comparison. Negative means debit, while
                ' zero or above counts as credit. VchAmt totals only credits: entries -1000, 600
                ' and 400 give a VchAmt of 1000.
                If rsMT.GetChildContent("AMOUNT") < 0 Then
                    Nature = "D"

                Else
                    Nature = "C"
                    AccountingVoucher.VchAmt = AccountingVoucher.VchAmt + rsMT.GetChildContent("AMOUNT")
                End If

                ' ReDim Preserve keeps the lines already filled; sizing to i + 1 leaves room for
                ' index i plus one entry beyond it.
                ReDim Preserve AccountingVoucher.UdtTranBodyDetails(i + 1)
                j = i
                AccountingVoucher.UdtTranBodyDetails(i).SrNo = i + 1
                AccountingVoucher.UdtTranBodyDetails(i).SeriesCode = AccountingVoucher.SeriesCode
                AccountingVoucher.UdtTranBodyDetails(i).DC_Nature = MasterDrCr2Code(Nature)
                AccountingVoucher.UdtTranBodyDetails(i).VchType = AccountingVoucher.VchType
                AccountingVoucher.UdtTranBodyDetails(i).VchDate = AccountingVoucher.VchDate
                AccountingVoucher.UdtTranBodyDetails(i).vchcode = AccountingVoucher.Vchcode
                AccountingVoucher.UdtTranBodyDetails(i).VchNo = AccountingVoucher.VchNo
                ' The ledger name is looked up as a master of type 2. A result of 0 cancels the
                ' voucher below, with the message naming the 1-based line and up to 50 characters
                ' of the name.
                AccountingVoucher.UdtTranBodyDetails(i).Mastercode1 = DollarMasterName2Code(rsMT.GetChildContent("LEDGERNAME"), 2)

                ' The first ledger entry's account becomes the voucher's party.
                If Int(i) = 0 Then
                    AccountingVoucher.PartyCode = AccountingVoucher.UdtTranBodyDetails(i).Mastercode1
                End If

                If AccountingVoucher.UdtTranBodyDetails(i).Mastercode1 = 0 Then
                    ErrMsg = "Account Not Found At SrNo " & (i + 1) & " ( Name=" & Strings.Left(rsMT.GetChildContent("LEDGERNAME"), 50) & ")"
                    GoTo Cancel
                End If

                AccountingVoucher.UdtTranBodyDetails(i).Narration = ""
                AccountingVoucher.UdtTranBodyDetails(i).TransactionType = PDCNature
                ' DebitAmt and CreditAmt hold positive values while Amount keeps the XML sign. For
                ' example, -1000 gives DebitAmt 1000 and Amount -1000, and 600 gives CreditAmt 600
                ' and Amount 600.
                If Nature = "D" Then
                    AccountingVoucher.UdtTranBodyDetails(i).DebitAmt = rsMT.GetChildContent("AMOUNT") * -1
                    AccountingVoucher.UdtTranBodyDetails(i).CreditAmt = 0
                    AccountingVoucher.UdtTranBodyDetails(i).Amount = rsMT.GetChildContent("AMOUNT")
                ElseIf Nature = "C" Then
                    AccountingVoucher.UdtTranBodyDetails(i).DebitAmt = 0
                    AccountingVoucher.UdtTranBodyDetails(i).CreditAmt = rsMT.GetChildContent("AMOUNT")
                    AccountingVoucher.UdtTranBodyDetails(i).Amount = rsMT.GetChildContent("AMOUNT")
                End If

                AccountingVoucher.UdtTranBodyDetails(i).InstType = 0
                AccountingVoucher.UdtTranBodyDetails(i).InstNo = ""
                AccountingVoucher.UdtTranBodyDetails(i).CurrencyCode = AccountingVoucher.CurrencyCode
                AccountingVoucher.UdtTranBodyDetails(i).CurrencyRate = AccountingVoucher.CurrencyRate
                AccountingVoucher.UdtTranBodyDetails(i).Saleman1 = 0
                AccountingVoucher.UdtTranBodyDetails(i).Saleman2 = 0
                AccountingVoucher.UdtTranBodyDetails(i).Saleman3 = 0
                AccountingVoucher.UdtTranBodyDetails(i).SalemanMode1 = 0
                AccountingVoucher.UdtTranBodyDetails(i).SalemanMode2 = 0
                AccountingVoucher.UdtTranBodyDetails(i).SalemanMode3 = 0
                AccountingVoucher.UdtTranBodyDetails(i).SalemanPer1 = 0
                AccountingVoucher.UdtTranBodyDetails(i).SalemanPer2 = 0
                AccountingVoucher.UdtTranBodyDetails(i).SalemanPer3 = 0
                AccountingVoucher.UdtTranBodyDetails(i).SalemanAmt1 = 0
                AccountingVoucher.UdtTranBodyDetails(i).SalemanAmt2 = 0
                AccountingVoucher.UdtTranBodyDetails(i).SalemanAmt3 = 0
                AccountingVoucher.UdtTranBodyDetails(i).SpcSalemanApplied1 = False
                AccountingVoucher.UdtTranBodyDetails(i).SpcSalemanApplied2 = False
                AccountingVoucher.UdtTranBodyDetails(i).SpcSalemanApplied3 = False
                AccountingVoucher.UdtTranBodyDetails(i).NepaliDate = AccountingVoucher.NepaliDate
                AccountingVoucher.UdtTranBodyDetails(i).NepaliFY = AccountingVoucher.NepaliFY
                ErrorHead = 3

                ' Only accounts whose parent group is a debtor or creditor group get bill rows;
                ' other lines jump straight to skipBill.
                If Not IsDebtorCredtor(C_MS.MasterCode2ParGrpCode(AccountingVoucher.UdtTranBodyDetails(i).Mastercode1)) Then GoTo skipBill
                'Import Bill
                NumChildBill = 0
                NumChildBill = rsMT.NumChildrenHavingTag("BILLALLOCATIONS.LIST")

                Dim cBill As New ChilkatXml
                ' j2 is not reset per ledger entry, so udtMasterOpnDetails is one flat list for
                ' the whole voucher. AccountRow links each row to its 1-based body line, and SrNo
                ' numbers the bills within that line from 1.
                For j1 = 1 To NumChildBill
                    cBill = rsMT.GetNthChildWithTag("BILLALLOCATIONS.LIST", j1 - 1)
                    ReDim Preserve AccountingVoucher.udtMasterOpnDetails(j2 + 1)
                    AccountingVoucher.udtMasterOpnDetails(j2).AccountRow = i + 1
                    AccountingVoucher.udtMasterOpnDetails(j2).SrNo = j1
                    ' Bill types map "New Ref" to "New Ref." and "Agst Ref" to "Adj. Ref.", and
                    ' any other text becomes "Append Ref."; RefCode is 0 in every case.
                    If cBill.GetChildContent("BILLTYPE") = "New Ref" Then
                        AccountingVoucher.udtMasterOpnDetails(j2).Method = "New Ref."
                        AccountingVoucher.udtMasterOpnDetails(j2).RefCode = 0
                    ElseIf cBill.GetChildContent("BILLTYPE") = "Agst Ref" Then
                        AccountingVoucher.udtMasterOpnDetails(j2).Method = "Adj. Ref."
                        AccountingVoucher.udtMasterOpnDetails(j2).RefCode = 0
                    Else
                        AccountingVoucher.udtMasterOpnDetails(j2).Method = "Append Ref."
                        AccountingVoucher.udtMasterOpnDetails(j2).RefCode = 0
                    End If

                    AccountingVoucher.udtMasterOpnDetails(j2).MasterCode = AccountingVoucher.UdtTranBodyDetails(i).Mastercode1
                    AccountingVoucher.udtMasterOpnDetails(j2).RefNo = cBill.GetChildContent("NAME")
                    AccountingVoucher.udtMasterOpnDetails(j2).Dated = AccountingVoucher.VchDate

                    AccountingVoucher.udtMasterOpnDetails(j2).Amount = cBill.GetChildContent("AMOUNT") * -1
                    ' A bill allocation is signed as its ledger line (a debit below zero), and the
                    ' bill's Amount as the bills are kept (a debit above zero): an allocation of
                    ' -500 gives DC_Nature 1 with DebitAmt 500, one of 500 DC_Nature 2 with
                    ' CreditAmt 500.
                    If AccountingVoucher.udtMasterOpnDetails(j2).Amount > 0 Then
                        AccountingVoucher.udtMasterOpnDetails(j2).DC_Nature = 1
                        AccountingVoucher.udtMasterOpnDetails(j2).DebitAmt = AccountingVoucher.udtMasterOpnDetails(j2).Amount
                    Else
                        AccountingVoucher.udtMasterOpnDetails(j2).DC_Nature = 2
                        AccountingVoucher.udtMasterOpnDetails(j2).CreditAmt = AccountingVoucher.udtMasterOpnDetails(j2).Amount * -1
                    End If
                    ' OrgnalBillAmt is the bill amount without its sign, so -500 and 500 both
                    ' store 500.
                    AccountingVoucher.udtMasterOpnDetails(j2).OrgnalBillAmt = cBill.GetChildContent("AMOUNT")

                    If AccountingVoucher.udtMasterOpnDetails(j2).OrgnalBillAmt < 0 Then AccountingVoucher.udtMasterOpnDetails(j2).OrgnalBillAmt = AccountingVoucher.udtMasterOpnDetails(j2).OrgnalBillAmt * -1

                    If AccountingVoucher.udtMasterOpnDetails(j2).OrgnalBillAmt = 0 And AccountingVoucher.udtMasterOpnDetails(j2).DebitAmt > 0 Then AccountingVoucher.udtMasterOpnDetails(j2).OrgnalBillAmt = AccountingVoucher.udtMasterOpnDetails(j2).DebitAmt
                    If AccountingVoucher.udtMasterOpnDetails(j2).OrgnalBillAmt = 0 And AccountingVoucher.udtMasterOpnDetails(j2).CreditAmt > 0 Then AccountingVoucher.udtMasterOpnDetails(j2).OrgnalBillAmt = AccountingVoucher.udtMasterOpnDetails(j2).CreditAmt

                    ' Bills get no separate credit period: the due date is the voucher date.
                    AccountingVoucher.udtMasterOpnDetails(j2).DueDate = AccountingVoucher.VchDate
                    AccountingVoucher.udtMasterOpnDetails(j2).MultiCur = AccountingVoucher.CurrencyCode
                    ' MiltiCurrAmt follows the sign-flipped Amount, while DefaultAmtRS and
                    ' DefCurrencyAmt below keep the XML sign. An allocation of -500 stores 500
                    ' here and -500 in those two.
                    AccountingVoucher.udtMasterOpnDetails(j2).MiltiCurrAmt = AccountingVoucher.udtMasterOpnDetails(j2).Amount
                    ' Every bill row goes into the reference group found by the name "Default"
                    ' with master type 115.
                    AccountingVoucher.udtMasterOpnDetails(j2).RefGrp = DollarMasterName2Code("Default", 115)
                    AccountingVoucher.udtMasterOpnDetails(j2).Narration = ""
                    AccountingVoucher.udtMasterOpnDetails(j2).MultiCurrSrno = 0

                    AccountingVoucher.udtMasterOpnDetails(j2).DefaultAmtRS = cBill.GetChildContent("AMOUNT")
                    AccountingVoucher.udtMasterOpnDetails(j2).CurrencyCode = AccountingVoucher.CurrencyCode
                    AccountingVoucher.udtMasterOpnDetails(j2).CurrencyRate = AccountingVoucher.CurrencyRate
                    AccountingVoucher.udtMasterOpnDetails(j2).DefCurrencyAmt = cBill.GetChildContent("AMOUNT")
                    AccountingVoucher.udtMasterOpnDetails(j2).SaleMan1 = 0
                    AccountingVoucher.udtMasterOpnDetails(j2).SaleMan2 = 0
                    AccountingVoucher.udtMasterOpnDetails(j2).SaleMan3 = 0
                    AccountingVoucher.udtMasterOpnDetails(j2).SaleManEnable1 = False
                    AccountingVoucher.udtMasterOpnDetails(j2).SaleManEnable2 = False
                    AccountingVoucher.udtMasterOpnDetails(j2).SaleManEnable3 = False

                    If AccountingVoucher.udtMasterOpnDetails(j2).SaleMan1 > 0 Then
                        AccountingVoucher.udtMasterOpnDetails(j2).SaleManEnable1 = True
                    End If
                    AccountingVoucher.udtMasterOpnDetails(j2).NepaliDate = ""
                    AccountingVoucher.udtMasterOpnDetails(j2).NepaliFY = ""
                    AccountingVoucher.udtMasterOpnDetails(j2).NepaliDate = SetRomanDate_2_NepaliDate(AccountingVoucher.VchDate)
                    AccountingVoucher.udtMasterOpnDetails(j2).NepaliFY = Year(CompInfo.FYBegin) & "-" & Year(CompInfo.FYBegin) + 1
                    AccountingVoucher.udtMasterOpnDetails(j2).RomanDated = AccountingVoucher.VchDate
                    j2 = j2 + 1
                Next j1

skipBill:

                ErrorHead = 4
            Next i

            'Save Code
            SaveTextFile("Progress", Now & vbTab & "Send Voucher Detail To Galrazo.SetAccvchDetails")
            ' By now all lines and bills are in AccountingVoucher. The success messages below are
            ' written only when this call returns without throwing.
            AccVchUDT.SetAccvchDetails(AccountingVoucher, VchType, DollarUserName, CompInfo.BooksFrom_Roman, Date.MinValue)
            SaveTextFile("Progress", Now & "Process Completed")
            SaveLog(P_VchName, AccountingVoucher.VchDate, AccountingVoucher.VchNo, "Voucher Save Successfully !")
            SaveErrorToErrorLogFile(CurrentRunningPosition, Trim(AccountingVoucher.VchNo), Format(AccountingVoucher.VchDate, "dd-MM-yyyy"), "Voucher Save Successfully !", "")

            Exit Sub
        Catch ex As Exception

            ' An exception anywhere above, such as an amount that fails to convert or a database
            ' error, is logged to the same three places as a cancel, using the full exception
            ' text.
            SaveErrorToErrorLogFile(CurrentRunningPosition, Trim(AccountingVoucher.VchNo), Format(AccountingVoucher.VchDate, "dd-MM-yyyy"), GetErrorDetails(ex), "")
            SaveTextFile("Error at " & ErrorHead, "Saving Error " & ex.ToString)
            SaveLog(P_VchName, AccountingVoucher.VchDate, AccountingVoucher.VchNo, ex.ToString)


        End Try

        ' This stops both the normal path and the Catch path from falling into the Cancel block
        ' below.
        Exit Sub
' This block is reached only by GoTo Cancel with ErrMsg set. SetAccvchDetails has not been called
' at that point, so this voucher has not been passed on for saving.
Cancel:

        SaveErrorToErrorLogFile(CurrentRunningPosition, Trim(AccountingVoucher.VchNo), Format(AccountingVoucher.VchDate, "dd-MM-yyyy"), ErrMsg, "")
        SaveTextFile("Error at " & ErrorHead, "Saving Error " & ErrMsg)
        SaveLog(P_VchName, AccountingVoucher.VchDate, AccountingVoucher.VchNo, ErrMsg)

    End Sub

End Class
