' Imports one voucher from an XML element and saves it as an inventory voucher. First it clears
' this form's rows in DollarTAXSummary and checks whether the voucher's external key is already
' stored. It then resolves the series, material centre, party and sale/purchase type by name, and
' builds a header record. Item lines come from ALLINVENTORYENTRIES.LIST, and ledger entries become
' bill-sundry rows; when the C5 setting is 1, per-line GST is first collected in DollarTAXSummary
' and summed into CGST/SGST/IGST rows. The record then goes to SaveInvVoucher, and
' AfterSaveRegenerate runs when any bill-sundry row was made. Each failed check jumps to ERR1,
' which logs ProgressStr, while exceptions are logged with the Step_No reached.
Imports GALRAZO.Const_Management
Imports GALRAZO.CompanyConfiguration
Imports ADODB
Imports GALRAZO.ExternalVoucherUDT
Imports Chilkat_v9_5_0

Partial Public Class FrmImportVouchers
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' XML is a single voucher element. SeriesName may be replaced by a series configured for the
    ''' type. VchType picks the sale or purchase rules used throughout. P_VchName is used only in
    ''' log entries. An ACTION of "Cancel" refuses the import.
    ''' </summary>
    Private Sub SaveInventoryVoucher(ByVal XML As ChilkatXml, ByVal SeriesName As String, ByVal VoucherDate As DateTime, ByVal VchType As Integer, ByVal P_VchName As String, ByVal ACTION As String)
        ' Holds the message that ERR1 logs; every GoTo ERR1 sets it just before jumping.
        Dim ProgressStr As String = ""
        Dim _VchType As Integer
        ' Prefixed to the exception text in the Catch block to show how far the method got. The
        ' value "5" is set in two places, at the state lookup and before the save.
        Dim Step_No As String = ""

        Dim C_InvVch As New GALRAZO.InventryVoucherUDT 'Barely Used  
        Dim udtPVSC As New GALRAZO.InventryVoucherUDT.TranSaleVchHeaderDetails
        Try

            Dim Str As String
            ' Empties the tax-summary rows for this FormID so that the per-line inserts below, and
            ' the grouped sum read back later, cover only this voucher.
            Str = "Delete From  DollarTAXSummary  Where FormID='" & FormID & "'   "
            MyAtConn.Execute(Str)


            Step_No = "1"
            ' The voucher number is read again further down and then cut to 20 characters.
            udtPVSC.Vchno = GetChild(XML, "VOUCHERNUMBER")
            udtPVSC.AutoVchNo = 0
            udtPVSC.VchType = VchType
            udtPVSC.VchDate = VoucherDate
            ' The VCHKEY attribute is the external key used for the duplicate check below.
            udtPVSC.ExternalVchId = XML.GetAttrValue("VCHKEY")
            Dim VchCode As Long = 0

            Dim RSVch As New ADODB.Recordset
            RSVch.CursorLocation = CursorLocationEnum.adUseClient
            Step_No = "2"
            ' The Len>0 condition means a voucher without a VCHKEY never matches a stored row.
            ' Single quotes in the key are doubled to keep the literal intact.
            RSVch = C_EQ.RunSqlQueryReturn("Select VchCode From Tran1  Where  Len(ExternalVchId)>0 and  ExternalVchId ='" & Replace(udtPVSC.ExternalVchId, "'", "''") & "'  ", 1)
            ' A match keeps its VchCode, which is copied into udtPVSC.VchCode and passed to
            ' SaveInvVoucher. Only when RadioButton1 is checked is the voucher skipped.
            If RSVch.RecordCount > 0 Then
                VchCode = RSVch!VchCode
                If RadioButton1.Checked = True Then
                    SaveTextFile("Progress", vbNewLine & Now & vbTab & "Voucher Already Exist " & VchType & vbTab & "VchNo " & udtPVSC.Vchno & vbTab & "Date " & udtPVSC.VchDate)
                    ' Leaving here bypasses ERR1 and SaveLog, so the progress file is the only
                    ' record of the skip.
                    Exit Sub
                End If
            End If
            Dim RsDvChNo As New ADODB.Recordset
            If RsDvChNo.State = 1 Then RsDvChNo.Close()
            RsDvChNo.CursorLocation = CursorLocationEnum.adUseClient
            ' Looks up the master type 21 row whose V1 equals the voucher type. Exactly one match
            ' replaces the caller's SeriesName; no match or several matches leave it unchanged.
            RsDvChNo.Open("Select Name From Master1 Where MasterType=21 and V1=" & VchType, DollarConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
            Step_No = "3"
            If RsDvChNo.RecordCount = 1 Then
                SeriesName = RsDvChNo!Name
            End If
            _VchType = VchType
            udtPVSC.Vchno = GetChild(XML, "VOUCHERNUMBER")
            udtPVSC.AutoVchNo = 0
            udtPVSC.VchType = VchType
            udtPVSC.VchDate = VoucherDate
            udtPVSC.VchDualDate = udtPVSC.VchDate
            udtPVSC.VchCode = VchCode
            ' Keeps the first 20 characters, so a 25-character number loses its last five.
            udtPVSC.Vchno = Strings.Left(udtPVSC.Vchno, 20)
            SaveTextFile("Progress", vbNewLine & Now & vbTab & "Start Voucher " & VchType & vbTab & "VchNo " & udtPVSC.Vchno & vbTab & "Date " & udtPVSC.VchDate)
            ' A cancelled voucher is reported through ERR1, after the "Start Voucher" line has
            ' already been written to the progress file.
            If ACTION = "Cancel" Then
                ProgressStr = "Cancelled Voucher Can't Import"
                GoTo ERR1
            End If

            Dim ItemNm As String = ""

            Dim rsGodown As New ADODB.Recordset
            rsGodown.CursorLocation = CursorLocationEnum.adUseClient
            Step_No = "4"
            ' Reads the RecType=3 configuration from its current (first) row. C1–C4 hold the
            ' sale/purchase type names and C5 holds the GST-summary flag. Without such a row the
            ' import stops.
            rsGodown.Open("Select * From DollarTBConfig  Where RecType=3  ", MyAtConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
            If rsGodown.RecordCount = 0 Then
                ProgressStr = "Please Configure Sale / Purc Type Configuration In Masterer Module"
                GoTo ERR1
            End If
            Step_No = "5"
            ' These two names decide the intra-state or inter-state choice here and again for GST
            ' rows in the item loop.
            Dim CustomerStateName As String = GetChild(XML, "CONSIGNEESTATENAME")
            Dim CompanyStateName As String = GetChild(XML, "CMPGSTSTATE")

            Dim SalePurTypeName As String = ""
            Dim SalePurTypeConfigCode As Integer
            ' Types 9, 11, 12, 3 and 26 (the sale side, as FrmSTPT names it) take the sale/purchase
            ' type name from C1 or C2 and look it up in master type 13. All other types use C3 or C4
            ' and master type 14. The state comparison is an exact string match, so two empty names
            ' count as the same state.
            If _VchType = 9 Or _VchType = 11 Or _VchType = 12 Or _VchType = 3 Or _VchType = 26 Then
                SalePurTypeConfigCode = 13 'GST CreatedType 
                If CustomerStateName = CompanyStateName Then
                    SalePurTypeName = rsGodown!C1
                Else
                    SalePurTypeName = rsGodown!C2
                End If
                ' Sets the form-level RunningVchType to 9 on the sale side and to 2 otherwise.
                RunningVchType = 9
            Else
                SalePurTypeConfigCode = 14 'GST CreatedType 
                If CustomerStateName = CompanyStateName Then
                    SalePurTypeName = rsGodown!C3
                Else
                    SalePurTypeName = rsGodown!C4
                End If
                RunningVchType = 2
            End If
            Dim Discount_PerQty_Bill As Integer = 0
            ' A C5 value of 1 turns on summary mode. Per-line GST is stored in DollarTAXSummary
            ' and later grouped into CGST/SGST/IGST rows, and ledger entries carrying those names
            ' are skipped. A NULL C5 leaves the mode off.
            If IsDBNull(rsGodown!C5.Value) = False Then Discount_PerQty_Bill = rsGodown!C5
            Step_No = "6"
            udtPVSC.VchNetAmt = 0
            ' The series code is found from its name together with the voucher type; a code of 0
            ' stops the import a few lines down.
            udtPVSC.SeriesCode = C_MS.MasterSeriesName2Code(SeriesName, _VchType)
            udtPVSC.VchType = VchType
            ' The godown comes from the first batch allocation of the first inventory entry, and
            ' that one centre applies to every line. If it cannot be resolved, "Main Store" is
            ' tried; if that is missing as well, the check below stops the import.
            udtPVSC.MatCentName = XML.GetChildContent("ALLINVENTORYENTRIES.LIST|BATCHALLOCATIONS.LIST|GODOWNNAME")
            udtPVSC.MatCent = DollarMasterName2Code(udtPVSC.MatCentName, 11)
            If udtPVSC.MatCent = 0 Then
                udtPVSC.MatCentName = "Main Store"
                udtPVSC.MatCent = DollarMasterName2Code(udtPVSC.MatCentName, 11)
            End If
            udtPVSC.PartyName = XML.GetChildContent("PARTYLEDGERNAME")
            ' Master type 2 is the account lookup, the same one used for ledger names further
            ' down.
            udtPVSC.Party = DollarMasterName2Code(udtPVSC.PartyName, 2)
            udtPVSC.SalePurType = DollarMasterName2Code(SalePurTypeName, SalePurTypeConfigCode)

            Dim rsm As New ADODB.Recordset
            Dim VchSaleNotApplied As Boolean = False

            ' This check runs before the non-GST fallback below. Types 11 and 4 with no
            ' sale/purchase type are allowed through the later "not found" check.
            If (_VchType = 11 Or _VchType = 4) And udtPVSC.SalePurType = 0 Then
                VchSaleNotApplied = True
            End If
            If udtPVSC.SeriesCode = 0 Then
                ProgressStr = "Voucher Series Not Found  (Name : " & SeriesName & ")"
                GoTo ERR1
            End If
            If udtPVSC.MatCent = 0 Then
                ProgressStr = "Material Center Not Found  (Name : " & udtPVSC.MatCentName & ")"
                GoTo ERR1
            End If
            If udtPVSC.Party = 0 Then
                ProgressStr = "Party Master Not Found  (Name : " & udtPVSC.PartyName & ")"
                GoTo ERR1
            End If
            ' With GST disabled, a missing type takes a fixed code for its side. Because this runs
            ' before the check below, such vouchers never fail it.
            If udtPVSC.SalePurType = 0 And UdtGStConfig.EnableGST = False Then
                If _VchType = 9 Or _VchType = 11 Or _VchType = 12 Or _VchType = 3 Or _VchType = 26 Then
                    udtPVSC.SalePurType = 1183
                Else
                    udtPVSC.SalePurType = 1204
                End If
            End If
            If udtPVSC.SalePurType = 0 And VchSaleNotApplied = False Then
                ProgressStr = "Sale/Purc Type Not Found  (Name : " & SalePurTypeName & ")"
                GoTo ERR1
            End If
            udtPVSC.Currency = 0
            ' The creation, printing and preparation stamps record the import time, not the
            ' voucher date.
            udtPVSC.CreationTime = Now
            udtPVSC.CreationDate = Now
            udtPVSC.UserName = DollarUserName
            udtPVSC.PrintingTime = Now
            udtPVSC.PrintingDate = Now
            udtPVSC.ApprovedBy = DollarUserName
            udtPVSC.AuditBy = DollarUserName
            udtPVSC.CurrencyFact = 0
            udtPVSC.CurrencySymbol = 1
            udtPVSC.VchWiseMC = True
            udtPVSC.JobCardProcess = 1443
            udtPVSC.PreparationDate = Now
            udtPVSC.PreparationTime = Now
            ' Only type 2 gets an ITC eligibility text.
            If _VchType = 2 Then udtPVSC.ITCEligility = "Input Goods/Services"

            udtPVSC.NepaliDate = SetRomanDate_2_NepaliDate(udtPVSC.VchDate)
            ' Built from the year in which the financial year begins; a start in 2023 gives
            ' "2023-2024".
            udtPVSC.NepaliFY = Year(CompInfo.FYBegin) & "-" & Year(CompInfo.FYBegin) + 1
            Dim RecTypeName As String = ""
            Dim Partment As String = ""
            Dim IsDirect As Boolean = False
            Dim PartialAadj As Boolean = False
            ' Types 4 and 11 use the NRGP record type and every other type uses "Fixed Mode".
            ' Every branch sets Partment to "Direct".
            If _VchType = 9 Then
                RecTypeName = "Fixed Mode"
                Partment = "Direct"
            ElseIf _VchType = 4 Then
                RecTypeName = "NRGP - Non Returnable Goods"
                Partment = "Direct"
            ElseIf _VchType = 11 Then
                RecTypeName = "NRGP - Non Returnable Goods"
                Partment = "Direct"
            Else
                RecTypeName = "Fixed Mode"
                Partment = "Direct"
            End If
            ' Returns both the new record-type ID and the adjustment ID for this type, name and
            ' partment.
            Dim RecInfo As udtRectypeID = GetVchRectypeID(_VchType, RecTypeName, Partment)
            udtPVSC.Rectype = RecInfo.newRectypeID
            udtPVSC.RectypeAdjustID = RecInfo.AdjRectypeID

            ' Maps the record-type name to its numeric MatIssRecType. With the names chosen above,
            ' only 0 ("Fixed Mode") or 5 (NRGP, as for type 11) can result.
            If RecTypeName = "Fixed Mode" Then udtPVSC.MatIssRecType = 0
            If RecTypeName = "Challan Reversal" Then udtPVSC.MatIssRecType = 1
            If RecTypeName = "Issued after Job Work" Then udtPVSC.MatIssRecType = 2
            If RecTypeName = "Issued for Job Work" Then udtPVSC.MatIssRecType = 3
            If RecTypeName = "Job Order" Then udtPVSC.MatIssRecType = 4
            If RecTypeName = "NRGP - Non Returnable Goods" Then udtPVSC.MatIssRecType = 5
            If RecTypeName = "Open Mode" Then udtPVSC.MatIssRecType = 6
            If RecTypeName = "Open Order" Then udtPVSC.MatIssRecType = 7
            If RecTypeName = "Purchase Challan" Then udtPVSC.MatIssRecType = 8
            If RecTypeName = "Purchase Return Challan" Then udtPVSC.MatIssRecType = 9
            If RecTypeName = "Received after Job Work" Then udtPVSC.MatIssRecType = 10
            If RecTypeName = "Received for Job Work" Then udtPVSC.MatIssRecType = 11
            If RecTypeName = "RGP - Returnable Goods" Then udtPVSC.MatIssRecType = 12
            If RecTypeName = "Sales Challan" Then udtPVSC.MatIssRecType = 13
            If RecTypeName = "Sales Return Challan" Then udtPVSC.MatIssRecType = 14
            If RecTypeName = "In-House Requisitions" Then udtPVSC.MatIssRecType = 15
            If RecTypeName = "Production Order" Then udtPVSC.MatIssRecType = 16
            If RecTypeName = "Purchase Requisitions" Then udtPVSC.MatIssRecType = 17
            If RecTypeName = "Job Issue" Then udtPVSC.MatIssRecType = 18
            If RecTypeName = "Consumption" Then udtPVSC.MatIssRecType = 19

            ' This currency code and a rate of 1 are copied to every item line and every
            ' bill-sundry row.
            udtPVSC.CurrencyCode = 1391
            udtPVSC.CurrencyRate = 1

            ' Every grid is cleared and then sized to 1000 slots (indexes 0 to 999). A voucher
            ' with more item or bill-sundry rows than that raises an index error, which lands in
            ' the Catch block. GridAccInfo stays Nothing.
            Dim OFLd(20) As String
            udtPVSC.GridAccInfo = Nothing
            udtPVSC.GridInfoConsumed = Nothing
            ReDim Preserve udtPVSC.GridInfoConsumed(999)
            udtPVSC.GridInfo = Nothing
            ReDim Preserve udtPVSC.GridInfo(999)
            udtPVSC.GridBSInfo = Nothing
            ReDim Preserve udtPVSC.GridBSInfo(999)
            udtPVSC.GridInfoWorkOrder = Nothing : ReDim Preserve udtPVSC.GridInfoWorkOrder(999)
            udtPVSC.GridBSInfo = Nothing : ReDim Preserve udtPVSC.GridBSInfo(999)
            ' OFld receives a 21-element array whose elements are all Nothing.
            udtPVSC.OFld = OFLd

            udtPVSC.udtVchPurchaseGst.PurchaseBillNo = ""
            udtPVSC.udtVchPurchaseGst.Dated = udtPVSC.VchDate


            udtPVSC.udtTranport.EnableTransport = True
            udtPVSC.udtTranport.TransportName = XML.GetChildContent("TRANSPORTDETAILS.LIST|TRANSPORTERNAME")
            udtPVSC.udtTranport.Vechile = XML.GetChildContent("TRANSPORTDETAILS.LIST|VEHICLENO")
            udtPVSC.udtTranport.GrNo = XML.GetChildContent("TRANSPORTDETAILS.LIST|GRNO")
            udtPVSC.udtTranport.PinNo = XML.GetChildContent("CONSIGNEEPINCODE")
            udtPVSC.udtTranport.EWayBillDate = udtPVSC.VchDate
            udtPVSC.udtTranport.EInvIRN = GetChild(XML, "IRN")
            udtPVSC.udtTranport.EInvAckNo = GetChild(XML, "IRNACKNO")
            ' E-way invoice handling is flagged only when an acknowledgement number is present.
            If udtPVSC.udtTranport.EInvAckNo.Length > 0 Then udtPVSC.udtTranport.EwayInvRequire = True


            ' Only the first 80 characters of the narration are kept.
            udtPVSC.Narr1 = Strings.Left(XML.GetChildContent("NARRATION"), 80)
            udtPVSC.Narr2 = ""
            If IsDirect = True Then udtPVSC.Narr2 = "Voucher Saved as Direct As Partialy Adjusted in Busy"

            udtPVSC.EnableBillingDetail = True
            udtPVSC.udtBillingDetail.TypeDealer = 0
            ' Caps the dealer type at 3.
            If udtPVSC.udtBillingDetail.TypeDealer > 3 Then
                udtPVSC.udtBillingDetail.TypeDealer = 3
            End If


            udtPVSC.udtBillingDetail.PartyName = XML.GetChildContent("CONSIGNEEMAILINGNAME")
            udtPVSC.udtBillingDetail.Add1 = XML.GetChildContent("CONSIGNEEADDRESS.LIST|CONSIGNEEADDRESS")
            udtPVSC.udtBillingDetail.Add2 = ""
            udtPVSC.udtBillingDetail.Add3 = ""
            udtPVSC.udtBillingDetail.Add4 = ""
            ' The consignee state is resolved through master type 56. An unresolved name falls
            ' back to the code for "Delhi".
            udtPVSC.udtBillingDetail.StateName = DollarMasterName2Code(XML.GetChildContent("CONSIGNEESTATENAME"), 56)
            If udtPVSC.udtBillingDetail.StateName = 0 Then udtPVSC.udtBillingDetail.StateName = DollarMasterName2Code("Delhi", 56)
            udtPVSC.udtBillingDetail.MobileNo = XML.GetChildContent("CONSIGNEEMOBILE")
            udtPVSC.udtBillingDetail.EmailName = XML.GetChildContent("CONSIGNEEEMAIL")
            udtPVSC.udtBillingDetail.ITPan = XML.GetChildContent("CONSIGNEESITPAN")
            udtPVSC.udtBillingDetail.GSTTin = XML.GetChildContent("CONSIGNEEGSTIN")
            udtPVSC.udtBillingDetail.AadharNo = ""
            udtPVSC.udtBillingDetail.GSTReportBasis = 1

            Dim LastItemNUnit As String = ""
            Dim NOAINV As Boolean = False
            ' When there are no inventory entries, one placeholder line named "Blank" is still
            ' built with zero quantity and amount. Ledger entries are then read from
            ' ALLLEDGERENTRIES.LIST instead of LEDGERENTRIES.LIST. An item master named "Blank"
            ' must exist, or the item check stops the import.
            Dim VCHITEMTOTENT As Integer = XML.NumChildrenHavingTag("ALLINVENTORYENTRIES.LIST")
            If VCHITEMTOTENT = 0 Then
                NOAINV = True
                VCHITEMTOTENT = 1
            End If
            Dim I As Integer
            For I = 0 To VCHITEMTOTENT - 1
                ItemNm = ""
                Dim INV As ChilkatXml

                If NOAINV = False Then
                    INV = XML.GetNthChildWithTag("ALLINVENTORYENTRIES.LIST", I)
                    ItemNm = GetChild(INV, "STOCKITEMNAME")
                End If
                ' The quit flag is checked once per line. If QuitProcess returns True, the method
                ' leaves without writing any log entry.
                If M_Quit = True Then
                    If QuitProcess() Then Exit Sub

                End If
                If ItemNm.Length = 0 Then ItemNm = "Blank"
                udtPVSC.GridInfo(I).SrNo = I + 1

                udtPVSC.GridInfo(I).ItemCode = DollarMasterName2Code(ItemNm, 6)
                ' Shows progress as, for example, "( 2/5)". DoEvents keeps the form responsive,
                ' which also lets the quit flag be set during the loop.
                lblVchDetails.Text = lblVchDetails.Tag & "( " & I + 1 & "/" & VCHITEMTOTENT & ")"
                Application.DoEvents()
                If udtPVSC.GridInfo(I).ItemCode = 0 Then
                    ProgressStr = "Item Master Not Found At SrNo " & I + 1 & " (Name : " & ItemNm & ")"
                    GoTo ERR1
                End If
                udtPVSC.GridInfo(I).VchType = udtPVSC.VchType
                udtPVSC.GridInfo(I).VchDate = udtPVSC.VchDate
                udtPVSC.GridInfo(I).VchDualDate = udtPVSC.VchDate
                udtPVSC.GridInfo(I).Vchno = udtPVSC.Vchno
                udtPVSC.GridInfo(I).MatCentCode = udtPVSC.MatCent
                udtPVSC.GridInfo(I).PartyCode = udtPVSC.Party
                ' Loads the item's units, conversion factors and tax category; the tax category is
                ' used for the GST rates below.
                Dim UdtMaster As GALRAZO.NewMasterService.udtMasterItem = C_NMS.LoadItemInfo_Vch(udtPVSC.GridInfo(I).ItemCode, "", False, 0, 9, Date.MinValue, 0, False, 0, False, False, 201, "", "", "", 1)
                udtPVSC.GridInfo(I).MainUnit = UdtMaster.MainUnit
                udtPVSC.GridInfo(I).AltUnit = UdtMaster.AltUnit
                udtPVSC.GridInfo(I).SubUnit = UdtMaster.SubUnit
                udtPVSC.GridInfo(I).ConFAU = UdtMaster.AltConFact
                udtPVSC.GridInfo(I).ItemName = UdtMaster.Name
                udtPVSC.GridInfo(I).MatCentName = udtPVSC.MatCentName
                udtPVSC.GridInfo(I).PerUnitSelectionName = UdtMaster.MainUnit
                udtPVSC.GridInfo(I).ConFTypeAU = UdtMaster.AltConType
                udtPVSC.GridInfo(I).ConFSU = UdtMaster.SubConFact
                udtPVSC.GridInfo(I).ConFTypeSU = UdtMaster.subConType

                If ItemNm = "Blank" Then
                    udtPVSC.GridInfo(I).MainQty = 0
                    udtPVSC.GridInfo(I).AltQty = 0
                Else
                    ' Val reads only the leading number, so an ACTUALQTY of "12 Nos" gives 12.
                    If _VchType = 9 Or _VchType = 10 Or _VchType = 11 Or _VchType = 13 Or _VchType = 27 Then
                        udtPVSC.GridInfo(I).MainQty = Val(INV.GetChildContent("ACTUALQTY"))
                        udtPVSC.GridInfo(I).AltQty = Val(INV.GetChildContent("ACTUALQTY"))
                    Else
                        udtPVSC.GridInfo(I).MainQty = Val(INV.GetChildContent("ACTUALQTY"))
                        udtPVSC.GridInfo(I).AltQty = Val(INV.GetChildContent("ACTUALQTY"))
                    End If
                End If
                Dim UnitName As String
                ' The unit name is the ACTUALQTY text with the quantity's digits removed and
                ' trimmed: "12 Nos" with MainQty 12 leaves "Nos", which is then looked up as
                ' master type 8.
                If NOAINV = False Then UnitName = GetChild(INV, "ACTUALQTY").Replace(udtPVSC.GridInfo(I).MainQty, "").Trim.ToString
                udtPVSC.GridInfo(I).GrdTag_UnitName = DollarMasterName2Code(UnitName, 8)
                udtPVSC.GridInfo(I).PerUnitSelection = udtPVSC.GridInfo(I).GrdTag_UnitName
                udtPVSC.GridInfo(I).SubQty = udtPVSC.GridInfo(I).AltQty

                ' No free quantity is recorded, so the plus-free and billed quantities equal the
                ' quantities read.
                udtPVSC.GridInfo(I).MainQtyPlusFreeQty = udtPVSC.GridInfo(I).MainQty
                udtPVSC.GridInfo(I).AltQtyPlusFreeQty = udtPVSC.GridInfo(I).AltQty
                udtPVSC.GridInfo(I).SubQtyPlusFreeQty = udtPVSC.GridInfo(I).SubQty

                udtPVSC.GridInfo(I).BillMainQty = udtPVSC.GridInfo(I).MainQty
                udtPVSC.GridInfo(I).BillAltQty = udtPVSC.GridInfo(I).AltQty
                udtPVSC.GridInfo(I).BillSubQty = udtPVSC.GridInfo(I).SubQty

                If ItemNm = "Blank" Then
                    udtPVSC.GridInfo(I).ListPrice = 0
                    udtPVSC.GridInfo(I).ListPriceMU = 0
                    udtPVSC.GridInfo(I).ListPriceAU = 0
                    udtPVSC.GridInfo(I).ListPriceSU = 0
                    udtPVSC.GridInfo(I).RatePerUnit = 0
                    udtPVSC.GridInfo(I).ListPriceAllUnit = udtPVSC.GridInfo(I).RatePerUnit
                    udtPVSC.GridInfo(I).Price = 0
                    udtPVSC.GridInfo(I).NetPriceMU = udtPVSC.GridInfo(I).Price
                    udtPVSC.GridInfo(I).NetPriceAU = 0
                    udtPVSC.GridInfo(I).NetPriceSU = 0
                    udtPVSC.GridInfo(I).NetPriceAllUnit = udtPVSC.GridInfo(I).Price
                    udtPVSC.GridInfo(I).Amount = Val("0")
                    udtPVSC.GridInfo(I).AmtBeforeTax = Val("0")
                    udtPVSC.GridInfo(I).ItemCostPriceBSundryAdjustment = udtPVSC.GridInfo(I).AmtBeforeTax
                    udtPVSC.GridInfo(I).NetAmt = Val("0")
                    udtPVSC.GridInfo(I).NetAmt_MultiCurr = udtPVSC.GridInfo(I).NetAmt
                Else
                    ' RATE and AMOUNT are read with Val, so "250.00/Nos" gives 250. The amount
                    ' keeps the sign it has in the XML.
                    udtPVSC.GridInfo(I).ListPrice = Val(INV.GetChildContent("RATE"))
                    udtPVSC.GridInfo(I).ListPriceMU = Val(INV.GetChildContent("RATE"))
                    udtPVSC.GridInfo(I).ListPriceAU = 0
                    udtPVSC.GridInfo(I).ListPriceSU = 0
                    udtPVSC.GridInfo(I).RatePerUnit = Val(INV.GetChildContent("RATE"))
                    udtPVSC.GridInfo(I).ListPriceAllUnit = udtPVSC.GridInfo(I).RatePerUnit
                    udtPVSC.GridInfo(I).Price = Val(INV.GetChildContent("RATE"))
                    udtPVSC.GridInfo(I).NetPriceMU = udtPVSC.GridInfo(I).Price
                    udtPVSC.GridInfo(I).NetPriceAU = 0
                    udtPVSC.GridInfo(I).NetPriceSU = 0
                    udtPVSC.GridInfo(I).NetPriceAllUnit = udtPVSC.GridInfo(I).Price
                    udtPVSC.GridInfo(I).Amount = Val(INV.GetChildContent("AMOUNT"))
                    udtPVSC.GridInfo(I).AmtBeforeTax = Val(INV.GetChildContent("AMOUNT"))
                    udtPVSC.GridInfo(I).ItemCostPriceBSundryAdjustment = udtPVSC.GridInfo(I).AmtBeforeTax
                    udtPVSC.GridInfo(I).NetAmt = Val(INV.GetChildContent("AMOUNT"))
                    udtPVSC.GridInfo(I).NetAmt_MultiCurr = udtPVSC.GridInfo(I).NetAmt

                End If
                ' For type 10 the amounts are negated here and negated again further down, so they
                ' end with their XML sign.
                If udtPVSC.VchType = 10 Then
                    udtPVSC.GridInfo(I).Amount = udtPVSC.GridInfo(I).Amount * -1
                    udtPVSC.GridInfo(I).NetAmt = udtPVSC.GridInfo(I).NetAmt * -1
                    udtPVSC.GridInfo(I).NetAmt_MultiCurr = udtPVSC.GridInfo(I).NetAmt_MultiCurr * -1
                End If
                udtPVSC.GridInfo(I).IGSTAmt_MultiCurr = udtPVSC.GridInfo(I).GSTIGST_AMT
                udtPVSC.GridInfo(I).CGSTAmt_MultiCurr = udtPVSC.GridInfo(I).GSTCGST_AMT
                udtPVSC.GridInfo(I).SGSTAmt_MultiCurr = udtPVSC.GridInfo(I).GSTSGST_AMT

                udtPVSC.GridInfo(I).TaxAmt = 0
                Dim rsTax As New ADODB.Recordset
                If rsTax.State = 1 Then rsTax.Close()
                ' Master1 holds the tax-category row. V2, V3 and V4 are read as the IGST, CGST and
                ' SGST percentages. An item whose category has no row fails on the field reads
                ' below and ends in the Catch block.
                rsTax = C_EQ.RunSqlQueryReturn("Select  V2,V3,V4   from Master1  Where code=" & UdtMaster.TaxCategory, 1)

                Dim CGSTPer As Double = 0
                Dim SGSTPer As Double = 0
                Dim IGSTPer As Double = 0
                Dim CGSAmt As Double = 0
                Dim SGSTAmt As Double = 0
                Dim IGSTAmt As Double = 0
                Dim BSValue As Double = 0

                CGSTPer = rsTax!V3.Value
                SGSTPer = rsTax!V4.Value
                IGSTPer = rsTax!V2.Value
                ' BSValue is the unsigned amount and is stored as the taxable base D1. The GST
                ' amounts use the signed amount rounded to two places: 1000 at 9% gives 90.00, and
                ' −1000 gives −90.00.
                BSValue = udtPVSC.GridInfo(I).Amount

                If BSValue < 0 Then BSValue *= -1
                CGSAmt = Format(udtPVSC.GridInfo(I).Amount * CGSTPer / 100, "0.00")
                SGSTAmt = Format(udtPVSC.GridInfo(I).Amount * SGSTPer / 100, "0.00")
                IGSTAmt = Format(udtPVSC.GridInfo(I).Amount * IGSTPer / 100, "0.00")
                ' In summary mode, an intra-state line adds CGST (type 1) and SGST (type 2) rows,
                ' and any other line adds one IGST row (type 3). Outside summary mode the line
                ' percentages stay 0.
                If Discount_PerQty_Bill = 1 Then
                    If CustomerStateName = CompanyStateName Then
                        udtPVSC.GridInfo(I).CGSTPer = CGSTPer
                        udtPVSC.GridInfo(I).SGSTPer = SGSTPer
                        MyAtConn.Execute("Insert Into  DollarTAXSummary (FormID,GSTType,GSTRate,GSTAmt,D1)    Values ('" & FormID & "',1," & CGSTPer & "," & CGSAmt & "," & BSValue & ")   ")
                        MyAtConn.Execute("Insert Into  DollarTAXSummary (FormID,GSTType,GSTRate,GSTAmt,D1)    Values ('" & FormID & "',2," & SGSTPer & "," & SGSTAmt & "," & BSValue & ")   ")
                    Else
                        udtPVSC.GridInfo(I).IGSTPer = IGSTPer
                        MyAtConn.Execute("Insert Into  DollarTAXSummary (FormID,GSTType,GSTRate,GSTAmt,D1)    Values ('" & FormID & "',3," & IGSTPer & "," & IGSTAmt & "," & BSValue & ")   ")

                    End If
                End If

                ' These take the percentages set just above, or 0 when they were not set.
                udtPVSC.GridInfo(I).GSTCGST = udtPVSC.GridInfo(I).CGSTPer
                udtPVSC.GridInfo(I).GSTSGST = udtPVSC.GridInfo(I).SGSTPer
                udtPVSC.GridInfo(I).GSTIGST = udtPVSC.GridInfo(I).IGSTPer

                udtPVSC.GridInfo(I).CGSTAmt = udtPVSC.GridInfo(I).GSTCGST_AMT
                udtPVSC.GridInfo(I).SGSTAmt = udtPVSC.GridInfo(I).GSTSGST_AMT
                udtPVSC.GridInfo(I).IGSTAmt = udtPVSC.GridInfo(I).GSTIGST_AMT

                udtPVSC.GridInfo(I).CurrencyCode = udtPVSC.CurrencyCode
                udtPVSC.GridInfo(I).CurrencyRate = udtPVSC.CurrencyRate

                ' Each line gets exactly one bin reference, at index 0. NOMC is never set to True
                ' here, so a material centre without a default bin always stops the import.
                Dim BinNo As Integer = 0
                Dim NOMC As Boolean = False
                udtPVSC.GridInfo(I).udtVchItemMCBinRef = Nothing
                ReDim Preserve udtPVSC.GridInfo(I).udtVchItemMCBinRef(0)
                udtPVSC.GridInfo(I).udtVchItemMCBinRef(BinNo).SrNo = 1
                udtPVSC.GridInfo(I).udtVchItemMCBinRef(BinNo).GridSrNo = I + 1
                udtPVSC.GridInfo(I).udtVchItemMCBinRef(BinNo).MCCode = udtPVSC.GridInfo(I).MatCentCode
                udtPVSC.GridInfo(I).udtVchItemMCBinRef(BinNo).TargetBin = C_MS.MasterMC2BinDefCode(udtPVSC.GridInfo(I).MatCentCode)
                If udtPVSC.GridInfo(I).udtVchItemMCBinRef(BinNo).TargetBin = 0 And NOMC = False Then
                    ProgressStr = "Bin Not Found At SrNo " & I + 1
                    GoTo ERR1
                End If
                udtPVSC.GridInfo(I).udtVchItemMCBinRef(BinNo).Bin = udtPVSC.GridInfo(I).udtVchItemMCBinRef(BinNo).TargetBin
                ' For types 9, 10 and 11 the bin reference holds negated quantities and amounts;
                ' every other type stores them as they are.
                If _VchType = 9 Or _VchType = 10 Or _VchType = 11 Then
                    udtPVSC.GridInfo(I).udtVchItemMCBinRef(BinNo).MainQty = udtPVSC.GridInfo(I).MainQtyPlusFreeQty * -1
                    udtPVSC.GridInfo(I).udtVchItemMCBinRef(BinNo).AltQty = udtPVSC.GridInfo(I).AltQtyPlusFreeQty * -1
                    udtPVSC.GridInfo(I).udtVchItemMCBinRef(BinNo).SubQty = udtPVSC.GridInfo(I).SubQtyPlusFreeQty * -1
                    udtPVSC.GridInfo(I).udtVchItemMCBinRef(BinNo).Amount = udtPVSC.GridInfo(I).Amount * -1
                    udtPVSC.GridInfo(I).udtVchItemMCBinRef(BinNo).Discount = udtPVSC.GridInfo(I).TotalDiscount * -1
                    udtPVSC.GridInfo(I).udtVchItemMCBinRef(BinNo).NetAmt = udtPVSC.GridInfo(I).NetAmt * -1
                Else
                    udtPVSC.GridInfo(I).udtVchItemMCBinRef(BinNo).MainQty = udtPVSC.GridInfo(I).MainQtyPlusFreeQty
                    udtPVSC.GridInfo(I).udtVchItemMCBinRef(BinNo).AltQty = udtPVSC.GridInfo(I).AltQtyPlusFreeQty
                    udtPVSC.GridInfo(I).udtVchItemMCBinRef(BinNo).SubQty = udtPVSC.GridInfo(I).SubQtyPlusFreeQty
                    udtPVSC.GridInfo(I).udtVchItemMCBinRef(BinNo).Amount = udtPVSC.GridInfo(I).Amount
                    udtPVSC.GridInfo(I).udtVchItemMCBinRef(BinNo).Discount = udtPVSC.GridInfo(I).TotalDiscount
                    udtPVSC.GridInfo(I).udtVchItemMCBinRef(BinNo).NetAmt = udtPVSC.GridInfo(I).NetAmt
                End If
                ' Worked trace for an XML amount of A. Type 9 ends with line A and bin −A. Types 3
                ' and 2 end with line −A and bin −A. Type 10 ends with line A and bin −A, after
                ' the earlier negation.
                If _VchType = 3 Or _VchType = 10 Or _VchType = 2 Then
                    udtPVSC.GridInfo(I).Amount = udtPVSC.GridInfo(I).Amount * -1
                    udtPVSC.GridInfo(I).NetAmt = udtPVSC.GridInfo(I).Amount
                    udtPVSC.GridInfo(I).NetAmt_MultiCurr = udtPVSC.GridInfo(I).Amount
                    udtPVSC.GridInfo(I).udtVchItemMCBinRef(BinNo).Amount = udtPVSC.GridInfo(I).udtVchItemMCBinRef(BinNo).Amount * -1
                    udtPVSC.GridInfo(I).udtVchItemMCBinRef(BinNo).NetAmt = udtPVSC.GridInfo(I).udtVchItemMCBinRef(BinNo).Amount
                End If
                LastItemNUnit = ItemNm


            Next
            Dim TOTBAtch As Integer
            Dim ENTTML As String
            ' A voucher with item lines takes its ledger rows from LEDGERENTRIES.LIST; the
            ' placeholder-only case uses ALLLEDGERENTRIES.LIST.
            If NOAINV = False Then
                TOTBAtch = XML.NumChildrenHavingTag("LEDGERENTRIES.LIST")
                ENTTML = "LEDGERENTRIES.LIST"
            Else
                TOTBAtch = XML.NumChildrenHavingTag("ALLLEDGERENTRIES.LIST")
                ENTTML = "ALLLEDGERENTRIES.LIST"
            End If
            Dim d As Integer = 0

            Dim j As Integer = 0

            Dim RsCalcon As New ADODB.Recordset

            ' Groups this voucher's tax rows by rate and type, leaving out zero rates. Two lines
            ' of 1000 each at 9% intra-state give the group (9, CGST) with Amt 180 and CalCon
            ' 2000, and the group (9, SGST) with the same figures. Each group becomes one
            ' bill-sundry row.
            If Discount_PerQty_Bill = 1 Then
                RsCalcon.CursorLocation = CursorLocationEnum.adUseClient
                RsCalcon.Open("Select GSTRate,GSTType,Sum(GSTAmt) as Amt,Sum(d1) as CalCon From  DollarTAXSummary  Where FormID='" & FormID & "' and GSTRate<>0 Group By GSTRate,GSTType Order By GSTRate,GSTType   ", MyAtConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
                ' When there are no non-zero groups, no GST row is made and the ledger entries are
                ' processed directly.
                If RsCalcon.RecordCount = 0 Then GoTo NXSUMRY
                Do While RsCalcon.EOF = False
                    Dim BATCH2 As ChilkatXml
                    BATCH2 = XML.GetNthChildWithTag(ENTTML, j)
                    Dim VchBsundryName1 As String = ""
                    If RsCalcon.Fields("GSTType").Value = 1 Then
                        VchBsundryName1 = "CGST"
                    ElseIf RsCalcon.Fields("GSTType").Value = 2 Then
                        VchBsundryName1 = "SGST"
                    ElseIf RsCalcon.Fields("GSTType").Value = 3 Then
                        VchBsundryName1 = "IGST"
                    End If
                    ' The bill sundry is looked up by the plain name "CGST", "SGST" or "IGST" as
                    ' master type 9; a missing master stops the import.
                    Dim BsundryCode1 As Long = DollarMasterName2Code(VchBsundryName1, 9)
                    Dim AccCode1 As Long = DollarMasterName2Code(VchBsundryName1, 2)
                    Dim VchBSGSTRate1 As String = RsCalcon.Fields("GSTRate").Value
                    Dim VchBSGSTAmt1 As String = RsCalcon.Fields("Amt").Value

                    ' The rate and amount are converted through Val and stored back as text, then
                    ' made positive. A negative sum from return-side amounts therefore becomes
                    ' positive.
                    VchBSGSTRate1 = Val(VchBSGSTRate1)
                    VchBSGSTAmt1 = Val(VchBSGSTAmt1)
                    If VchBSGSTRate1 < 0 Then VchBSGSTRate1 *= -1
                    If VchBSGSTAmt1 < 0 Then VchBSGSTAmt1 *= -1

                    If BsundryCode1 = 0 Then
                        ProgressStr = "Bill Sundry Master Not Found At SrNo " & j + 1 & " (Name : " & VchBsundryName1 & ")"
                        GoTo ERR1
                    End If
                    udtPVSC.GridBSInfo(d).SrNo = d + 1
                    udtPVSC.GridBSInfo(d).BSundryName = VchBsundryName1
                    udtPVSC.GridBSInfo(d).BSCode = BsundryCode1
                    udtPVSC.GridBSInfo(d).Amount = VchBSGSTAmt1
                    udtPVSC.GridBSInfo(d).V1 = udtPVSC.GridBSInfo(d).Amount
                    udtPVSC.GridBSInfo(d).V2 = 0
                    udtPVSC.GridBSInfo(d).BS_MultiCurrency = udtPVSC.GridBSInfo(d).Amount
                    udtPVSC.GridBSInfo(d).BS_CurrCode = udtPVSC.CurrencyCode
                    udtPVSC.GridBSInfo(d).BS_CurrRate = udtPVSC.CurrencyRate
                    Dim UDTbs As GALRAZO.ExternalVoucherUDT.udtMasterBillSundry
                    UDTbs = C_Addon.LoadBSundryMaster(udtPVSC.GridBSInfo(d).BSCode)
                    Dim PrftCntr1 As Long = 0
                    Dim CostC1 As Long = 0
                    ' The sale side here covers types 9, 11, 12 and 3. Type 26, counted as sale
                    ' side for the type lookup, is in neither list.
                    If _VchType = 9 Or _VchType = 11 Or _VchType = 12 Or _VchType = 3 Then
                        If UDTbs.SaleAdjustInAmt = False And UDTbs.SaleSpcAccHere = True Then
                            PrftCntr1 = UDTbs.SaleAccHeadPost
                        ElseIf UDTbs.SaleAdjustInAmt = True Then
                            PrftCntr1 = 0
                        End If
                    ElseIf _VchType = 2 Or _VchType = 8 Or _VchType = 6 Or _VchType = 10 Then
                        If UDTbs.PurSpcAccHere = True Then
                            If UDTbs.PurAdjustInAmt = False Then
                                PrftCntr1 = UDTbs.PurAccHeadPost
                            ElseIf UDTbs.PurAdjustInAmt = True Then
                                PrftCntr1 = 0
                            End If
                        End If
                    End If

                    If _VchType = 9 Or _VchType = 11 Or _VchType = 12 Or _VchType = 3 Then
                        If UDTbs.SaleAdjustPartyAmt = False And UDTbs.SaleSpcPartyHere = True Then
                            CostC1 = UDTbs.SalePartyHeadPost
                        ElseIf UDTbs.SaleAdjustPartyAmt = True Then
                            CostC1 = 0
                        End If
                    ElseIf _VchType = 2 Or _VchType = 27 Or _VchType = 8 Or _VchType = 10 Then
                        If UDTbs.PurAdjustPartyAmt = False And UDTbs.PurSpcPartyHere = True Then
                            CostC1 = UDTbs.PurPartyHeadPost
                        ElseIf UDTbs.PurAdjustPartyAmt = True Then
                            CostC1 = 0
                        End If
                    End If
                    ' Calculate carries the summed taxable base, for example "2000" in the
                    ' grouping example above.
                    udtPVSC.GridBSInfo(d).Calculate = RsCalcon.Fields("CalCon").Value.ToString
                    udtPVSC.GridBSInfo(d).Percentage = VchBSGSTRate1
                    udtPVSC.GridBSInfo(d).BSType = UDTbs.Type
                    udtPVSC.GridBSInfo(d).BSPerRs = UDTbs.BSFedAs
                    ' The account worked out above for the voucher's side; a type neither list names keeps the sale head.
                    udtPVSC.GridBSInfo(d).AccountPost = IIf(PrftCntr1 <> 0, PrftCntr1, UDTbs.SaleAccHeadPost)
                    udtPVSC.GridBSInfo(d).AccountPartyPost = UDTbs.SalePartyHeadPost
                    udtPVSC.GridBSInfo(d).BS_NonAffectiveNature = 1
                    d = d + 1
                    RsCalcon.MoveNext()
                Loop
            End If
' Ledger entries follow. The counter d continues from the GST rows, so ledger rows come after them
' in GridBSInfo.
NXSUMRY:
            For j = 0 To TOTBAtch - 1
                Dim BATCH2 As ChilkatXml
                BATCH2 = XML.GetNthChildWithTag(ENTTML, j)
                Dim VchBsundryName As String = GetChild(BATCH2, "LEDGERNAME")
                ' AccCode comes from the bill-sundry master (type 9) and BsundryCode from the
                ' account master (type 2), the reverse of the naming used in the GST loop.
                Dim AccCode As Long = DollarMasterName2Code(VchBsundryName, 9)
                Dim BsundryCode As Long = DollarMasterName2Code(VchBsundryName, 2)
                Dim VchBSGSTRate As String = GetChild(BATCH2, "RATEOFINVOICETAX.LIST|RATEOFINVOICETAX")
                Dim VchBSAmt As String = GetChild(BATCH2, "AMOUNT")

                VchBSGSTRate = Val(VchBSGSTRate)
                VchBSAmt = Val(VchBSAmt)
                If VchBSGSTRate < 0 Then VchBSGSTRate *= -1
                If VchBSAmt < 0 Then VchBSAmt *= -1

                ' In summary mode, any ledger whose upper-cased name contains CGST, SGST or IGST
                ' (for example "Output Cgst 9%") is skipped, because its tax is already in the
                ' grouped rows. The entry is still written to the CSV text.
                If Discount_PerQty_Bill = 1 Then
                    If InStr(1, VchBsundryName.ToUpper, "CGST") > 0 Or InStr(1, VchBsundryName.ToUpper, "SGST") > 0 Or InStr(1, VchBsundryName.ToUpper, "IGST") > 0 Then
                        GoTo BATCHOK3
                    End If
                End If
                ' The party's own ledger entry gives the voucher net amount as an unsigned value
                ' and makes no bill-sundry row. If several entries resolve to the party, the last
                ' one sets the amount.
                If BsundryCode = udtPVSC.Party Then
                    udtPVSC.VchNetAmt = VchBSAmt
                    GoTo BATCHOK3
                End If

                ' A ledger that exists only as an account gets a bill-sundry master created from
                ' its XML, and Last_Master_Created supplies the new code. This happens before the
                ' zero-amount check, so a zero entry can still create a master.
                If AccCode = 0 And BsundryCode > 0 Then
                    InitMasterUdt(9, BATCH2, False)
                    AccCode = Last_Master_Created
                End If
                If AccCode = 0 Then
                    ProgressStr = "Bill Sundry Master Not Found At SrNo " & j + 1 & " (Name : " & VchBsundryName & ")"
                    GoTo ERR1
                End If
                ' A zero-amount entry makes neither a row nor a CSV line, because its jump target
                ' comes after the CSV append.
                If VchBSAmt = 0 Then GoTo BATCHNEXT3
                udtPVSC.GridBSInfo(d).SrNo = d + 1
                udtPVSC.GridBSInfo(d).BSundryName = VchBsundryName
                udtPVSC.GridBSInfo(d).BSCode = AccCode
                udtPVSC.GridBSInfo(d).Amount = VchBSAmt
                udtPVSC.GridBSInfo(d).V1 = udtPVSC.GridBSInfo(d).Amount
                udtPVSC.GridBSInfo(d).V2 = 0
                udtPVSC.GridBSInfo(d).BS_MultiCurrency = udtPVSC.GridBSInfo(d).Amount
                udtPVSC.GridBSInfo(d).BS_CurrCode = udtPVSC.CurrencyCode
                udtPVSC.GridBSInfo(d).BS_CurrRate = udtPVSC.CurrencyRate
                Dim UDTbs As GALRAZO.ExternalVoucherUDT.udtMasterBillSundry
                UDTbs = C_Addon.LoadBSundryMaster(udtPVSC.GridBSInfo(d).BSCode)
                Dim PrftCntr As Long = 0
                Dim CostC As Long = 0
                If _VchType = 9 Or _VchType = 11 Or _VchType = 12 Or _VchType = 3 Then
                    If UDTbs.SaleAdjustInAmt = False And UDTbs.SaleSpcAccHere = True Then
                        PrftCntr = UDTbs.SaleAccHeadPost
                    ElseIf UDTbs.SaleAdjustInAmt = True Then
                        PrftCntr = 0
                    End If
                ElseIf _VchType = 2 Or _VchType = 8 Or _VchType = 6 Or _VchType = 10 Then
                    If UDTbs.PurSpcAccHere = True Then
                        If UDTbs.PurAdjustInAmt = False Then
                            PrftCntr = UDTbs.PurAccHeadPost
                        ElseIf UDTbs.PurAdjustInAmt = True Then
                            PrftCntr = 0
                        End If
                    End If
                End If

                If _VchType = 9 Or _VchType = 11 Or _VchType = 12 Or _VchType = 3 Then
                    If UDTbs.SaleAdjustPartyAmt = False And UDTbs.SaleSpcPartyHere = True Then
                        CostC = UDTbs.SalePartyHeadPost
                    ElseIf UDTbs.SaleAdjustPartyAmt = True Then
                        CostC = 0
                    End If
                ElseIf _VchType = 2 Or _VchType = 27 Or _VchType = 8 Or _VchType = 10 Then
                    If UDTbs.PurAdjustPartyAmt = False And UDTbs.PurSpcPartyHere = True Then
                        CostC = UDTbs.PurPartyHeadPost
                    ElseIf UDTbs.PurAdjustPartyAmt = True Then
                        CostC = 0
                    End If
                End If
                ' Ledger rows carry no calculated base. Their percentage is the unsigned
                ' RATEOFINVOICETAX value.
                udtPVSC.GridBSInfo(d).Calculate = 0
                udtPVSC.GridBSInfo(d).Percentage = VchBSGSTRate
                udtPVSC.GridBSInfo(d).BSType = UDTbs.Type
                udtPVSC.GridBSInfo(d).BSPerRs = UDTbs.BSFedAs

                ' As above: the account worked out for the voucher's side, else the sale head.
                udtPVSC.GridBSInfo(d).AccountPost = IIf(PrftCntr <> 0, PrftCntr, UDTbs.SaleAccHeadPost)
                udtPVSC.GridBSInfo(d).AccountPartyPost = UDTbs.SalePartyHeadPost
                udtPVSC.GridBSInfo(d).BS_NonAffectiveNature = 1
                d = d + 1
BATCHOK3:
                ' Appends one raw line per processed ledger entry to the form-level P_CSVData:
                ' date, voucher number, 1-based entry index, ledger name, rate and amount. Party
                ' and GST-skipped entries are included here.
                P_CSVData = P_CSVData & udtPVSC.VchDate & "," & udtPVSC.Vchno & "," & j + 1 &
                    "," & GetChild(BATCH2, "LEDGERNAME") & "," &
                    GetChild(BATCH2, "RATEOFINVOICETAX.LIST|RATEOFINVOICETAX") & "," & GetChild(BATCH2, "AMOUNT") & vbNewLine
BATCHNEXT3:
            Next
            Dim synch As Boolean = False
            ' When no bill-sundry row was made, the regeneration step after the save is skipped.
            If d = 0 Then synch = True


            Dim VchNumber As Long


            ' Progress(Of T) is created on the UI thread and posts each report back to it, so the
            ' label can be updated safely while the save runs.
            Dim ProgressReport As New Progress(Of Integer)(Sub(obj)
                                                               Label279.Text = obj.ToString()
                                                           End Sub)
            Dim DtBfr As DateTime = CompInfo.BooksFrom
            lblVchDetails.Text = lblVchDetails.Tag & " Saving Voucher"
            Application.DoEvents()


            Step_No = "5"
            SaveTextFile("Progress", Now & vbTab & "Send Voucher Detail To Galrazo.SaveInvVoucher")
            ' Returns the voucher number used for regeneration. The VchCode passed in is 0 for a
            ' new voucher, or the stored code found by the duplicate check.
            VchNumber = C_InvVch.SaveInvVoucher(udtPVSC, _VchType,
                                                ProgressReport,
                                                udtPVSC.VchCode,
                                                "",
                                                DtBfr, False, False, CompInfo.BooksFrom, True)
            SaveTextFile("Progress", Now & vbTab & "Process Completed Send Details To Regenerate Function")
            If synch = False Then
                lblVchDetails.Text = lblVchDetails.Tag & " Regenerate Voucher"
                Application.DoEvents()
                ' Regeneration is called twice in a row with the same arguments.
                Call C_Addon.AfterSaveRegenerate(VchNumber, _VchType, udtPVSC)
                Call C_Addon.AfterSaveRegenerate(VchNumber, _VchType, udtPVSC)
            End If
            SaveTextFile("Progress", Now & vbTab & "Process Completed")

            Dim Log As String = ""
            If IsDirect = False Then
                Log = "Voucher Save Successfully !"
            Else
                Log = "Voucher Saved as Direct As Partialy Adjusted in Busy"
            End If
            ' A successful save is recorded in three places: SaveLog, the error log file and the
            ' "Error" text file.
            SaveLog(P_VchName, udtPVSC.VchDate, udtPVSC.Vchno, Log)
            SaveErrorToErrorLogFile(CurrentRunningPosition, udtPVSC.Vchno, Format(udtPVSC.VchDate, "dd-MM-yyyy"), Log, "")
            SaveTextFile("Error", Log)

        Catch ex As Exception
            ' Step_No is placed in front of the error details. If the failure happens early, the
            ' voucher number may still be empty.
            SaveErrorToErrorLogFile(CurrentRunningPosition, udtPVSC.Vchno, Format(udtPVSC.VchDate, "dd-MM-yyyy"), Step_No & GetErrorDetails(ex), "")
            SaveTextFile("Error", "Saving Error1 " & Step_No & ex.ToString)
            SaveLog(P_VchName, udtPVSC.VchDate, udtPVSC.Vchno, GetErrorDetails(ex))
        End Try
        ' Stops the success and Catch paths from running on into ERR1.
        Exit Sub
' Reached only through GoTo, including jumps from inside the Try block. It logs ProgressStr to the
' same three places as a success.
ERR1:
        SaveErrorToErrorLogFile(CurrentRunningPosition, udtPVSC.Vchno, Format(udtPVSC.VchDate, "dd-MM-yyyy"), ProgressStr, "")
        SaveTextFile("Error", "Saving Error2 " & ProgressStr)
        SaveLog(P_VchName, udtPVSC.VchDate, udtPVSC.Vchno, ProgressStr)
    End Sub


End Class
