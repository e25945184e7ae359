' Builds a ListView report of one voucher's item lines that fail e-way bill data checks. Each
' failing line is listed with the first problem found and the values an e-way bill row would
' carry. loadEwayBillError resets the list's columns and runs one grouped query over gstsummary,
' with lookups into master1, tran1 and vchtransport. It then walks the records, checking each one
' against the record itself, the company globals and the e-way bill settings. Lines that pass
' every check are skipped, so an empty list means no problem was found. The method shares
' reportAbort, tmpentercnt and the progress bar with the rest of the report code, and sets
' reportAbort and hides the bar after either branch.
Partial Public Class MixReport

    ''' <summary>
    ''' Fills MastList for the voucher whose vchcode is tmpvchcode. When RefreshReport is ticked and
    ''' ReportReload is already True, the list is left as it is and only the finishing steps run.
    ''' Otherwise ReportReload is set True and the report is rebuilt. Each row is a string array
    ''' whose cell order must match the 47 columns added below.
    ''' </summary>
    Public Sub loadEwayBillError(ByVal tmpvchcode As Long, ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' The e-way bill settings are fetched once before the loop; the company place, pincode,
        ' distance and credential checks below all read this local variable.
        Dim udtGSTEWayBillDet As ConfigurationInfo.udtGSTEWayBillConfig = AppGlobals.GstInfoSettings.udtGSTEWayBillDet
        Dim tmpcurrcnt As Long
        Dim AccLst As ListViewItem
        Dim IndvList() As String
        Dim Debit, Credit, DTotal, CTotal, VDebit, VCredit As Double
        Dim tmptotalqty, tmpamt, tmpqty As Double
        Dim ErrVal As Integer
        Dim tmprate As String
        Dim tmpcgst, tmpsgst, tmpigst As Double
        Dim tmpcessamount, tmpadcessamount As Double

        ' Both conditions must hold to skip the rebuild, so with the box ticked the first call
        ' (ReportReload still False) still builds and later calls only run the finishing steps.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Setting the flag here is what makes a later call with RefreshReport ticked skip the
            ' rebuild.
            ReportReload = True
            LableHading.Text = "Eway Bill Error List"
            ' Items and columns are both cleared so the columns added below start at index 0 and
            ' line up with the cell order of each row array.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' SetReportHGColumns receives the extra header and footer labels and the footer array
            ' before the columns are defined.
            SetReportHGColumns(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' Column 0 holds the single error message of a row; the remaining columns follow the
            ' same order in which cells are written inside the loop.
            MastList.Columns.Add("Invalid data found", 400, HorizontalAlignment.Left)

            MastList.Columns.Add("Supply Type", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Sub Type", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Doc. Type", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Doc. No.", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Doc. Date", 150, HorizontalAlignment.Left)

            MastList.Columns.Add("Transaction Type", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("'From Party' Name", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("'From Party' GSTIN", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("'From Party' Address1", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("'From Party' Address2", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("'From Party' Place", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("'From Party' Pincode", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("'From Party' Bill State", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("'From Party' Dis. State", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("'To Party' Name", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("'To Party' GSTIN", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("'To Party' Address1", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("'To Party' Address2", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("'To Party' Place", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("'To Party' Pincode", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("'To Party' State", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("'To Party' Ship State", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Name", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Description", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("HSN Code", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("UQC", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty.", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Unit", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Assessable Value", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Tax Rate", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("CGST Amt.", 150, HorizontalAlignment.Right)
            ' Only the header text depends on Comp_UTState; the cell under it is filled from the
            ' sgst sum in both cases.
            If Comp_UTState = True Then
                MastList.Columns.Add("UTSGST Amt.", 150, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("SGST Amt.", 150, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("IGST Amt.", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("CESS Amt.", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Cessnon Advol Amt.", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Other Amt", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Invoice Value", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Transport Mode", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Distance", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Transport Name", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Transport ID", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("GR/RR No.", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("GR Date", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Vehicle No.", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Vehicle Type", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Sub Sup. Desc.", 150, HorizontalAlignment.Left)
            ' Details view is needed for the columns to show; GridLines and FullRowSelect only
            ' change how rows look and are selected.
            MastList.View = View.Details

            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' The array has slots 0 to 50; a full row fills slots 0 through 46, one per column.
            ReDim IndvList(50)
            ' LoadMaster is called with the report key and the list before any row is added.
            Call LoadMaster("EwayBillError", MastList)
            Debit = 0 : Credit = 0 : DTotal = 0 : CTotal = 0 : VDebit = 0 : VCredit = 0

            tmptotalqty = 0
            tmpqty = 0
            tmpamt = 0
            ErrVal = 0

            Dim strSql As String
            ' Grouping by voucher, party, item and LocalInterstate makes each record one item of
            ' the voucher, with quantities and tax amounts summed. The master1 subqueries pull the
            ' party's GSTIN, address, state, place and pincode, and the item's HSN, tax rate, unit
            ' and UQC, by code. pgstcode is the first two characters of the party GSTIN (t10) as a
            ' number. statecode is v2 of the party's state master, so the two can be compared.
            ' tlinvamt sums tran1 amount for the whole voucher and is the same on every record.
            strSql = "select vchno,vchcode,vchtype,dated,partycode,(select int(left(t10,2)) from master1 as m where m.code=gstsummary.partycode) as pgstcode,(select v2 from master1 where code in(select v10 from master1 as m where m.code=gstsummary.partycode)) as statecode,LocalInterstate,(select v11 from master1 as m where m.code=gstsummary.partycode) as typedealer,(select sum(amount) from tran1 as t where t.vchcode=" & tmpvchcode & ") as tlinvamt,(select v6 from master1 as m where m.code in(select v3 from tran1 as t where t.vchcode=gstsummary.vchcode)) as stpt,(select t10 from master1 as m where m.code=gstsummary.partycode) as pgst,(select t2 from master1 as m where m.code=gstsummary.partycode) as partyadd1,(select t3 from master1 as m where m.code=gstsummary.partycode) as partyadd2,(select v10 from master1 as m where m.code=gstsummary.partycode) as partystate,(select v14 from master1 as m where m.code=gstsummary.partycode) as partyshipstate,(select t13 from master1 as m where m.code=gstsummary.partycode) as partyplace,(select t71 from master1 as m where m.code=gstsummary.partycode) as partypincode,sum(itmmainqty) as qty,sum(itmaltqty) as amt,itemcode,(select t5 from master1 as m where m.code=gstsummary.itemcode) as itemhsncode,(select v40 from master1 as m where m.code=gstsummary.itemcode) as itemtaxrate,(select v1 from master1 as m where m.mastertype=6 and m.code=gstsummary.itemcode) as unit,(select t2 from master1 as m where m.code in(select v1 from master1 as m where m.mastertype=6 and m.code=gstsummary.itemcode)) as uqc,"
            strSql = strSql & "sum(cgstamt) as cgst,sum(ActualAmt) as alamt,sum(TaxAmt) as tamt,"
            strSql = strSql & "sum(sgstamt) as sgst,sum(SurchargeAmt)  as CessAmt1,sum(ACessAmt) as ACessAmt1,"
            strSql = strSql & "sum(igstamt) as igst,"
            ' Every vchtransport column is looked up by the voucher code alone, so all item
            ' records of the voucher carry the same transport, distance, subtype and transaction
            ' type values.
            strSql = strSql & "(select disinkm from vchtransport as v where v.vchcode=" & tmpvchcode & ") as distance,(select TransportID from vchtransport as v where v.vchcode=" & tmpvchcode & ") as transid,(select transport from vchtransport as v where v.vchcode=" & tmpvchcode & ") as transportname,(select grno from vchtransport as v where v.vchcode=" & tmpvchcode & ") as grrno,(select dated from vchtransport as v where v.vchcode=" & tmpvchcode & ") as grdated,(select vechile from vchtransport as v where v.vchcode=" & tmpvchcode & ") as Veno,(select station from vchtransport as v where v.vchcode=" & tmpvchcode & ") as place,(select pinno from vchtransport as v where v.vchcode=" & tmpvchcode & ") as pincode,(select modetransport from vchtransport as v where v.vchcode=" & tmpvchcode & ") as transportmode,(select SubWayType from vchtransport as v where v.vchcode=" & tmpvchcode & ") as SubType,(select TransactionType from vchtransport as v where v.vchcode=" & tmpvchcode & ") as TransType"
            ' Because LocalInterstate is part of the grouping, an item with both local and
            ' interstate rows in gstsummary yields two records.
            strSql = strSql & " from gstsummary where vchcode=" & tmpvchcode & " group by vchno,vchcode,vchtype,dated,partycode,itemcode,LocalInterstate order by dated,vchno"
            Dim RS As New ADODB.Recordset
            ' RunSqlQueryReturn supplies the recordset; its RecordCount drives both the guard
            ' below and the progress percentage.
            RS = RunSqlQueryReturn(strSql, 1)
            tmpcurrcnt = 1
            ' With no records the list keeps only its headers and the method goes straight to the
            ' finishing steps.
            If RS.RecordCount > 0 Then
                Do While Not RS.EOF

                    ' This method only ever sets reportAbort to True, so it must be False when the
                    ' loop starts; otherwise the loop stops on its first pass and no row is
                    ' listed.
                    If reportAbort = True Then Exit Do
                    ' The counter starts at 1 and is raised after the value is set. Example: with
                    ' 4 records the bar reads 25, 50, 75 and 100.
                    PrgressBar.Value = (tmpcurrcnt / RS.RecordCount) * 100
                    tmpcurrcnt = tmpcurrcnt + 1
                    ' Blanking slots 0 to 49 matters for the test on IndvList(0) below: without
                    ' it, the previous row's message would make a record that passed look faulty.
                    For i As Integer = 0 To 49 Step 1
                        IndvList(i) = ""
                    Next
                    ' ErrVal is both the message count and the next cell index. The checks form
                    ' one ElseIf chain, so at most one message is stored, and ErrVal is 1
                    ' afterwards if a check failed.
                    ErrVal = 0
                    If IsDBNull(Comp_GSTIN) = True Then
                        IndvList(ErrVal) = "GSTIN not found" : ErrVal = ErrVal + 1
                    ElseIf IsDBNull(RS.Fields("itemtaxrate").Value) = True Then
                        IndvList(ErrVal) = "Taxrate not found" : ErrVal = ErrVal + 1
                    ElseIf RS.Fields("pgstcode").Value <> RS.Fields("statecode").Value Then
                        IndvList(ErrVal) = "Different State" : ErrVal = ErrVal + 1
                    ElseIf RS.Fields("itemtaxrate").Value = 403 Then
                        IndvList(ErrVal) = "Taxrate not found" : ErrVal = ErrVal + 1
                    ElseIf Len(RS.Fields("itemhsncode").Value) = 0 Then
                        IndvList(ErrVal) = "HSN No. not found" : ErrVal = ErrVal + 1
                    ElseIf Len(RS.Fields("partyplace").Value) = 0 Then
                        IndvList(ErrVal) = "Party Place not found" : ErrVal = ErrVal + 1
                    ElseIf Len(RS.Fields("partypincode").Value) = 0 Then
                        IndvList(ErrVal) = "Party Pincode not found" : ErrVal = ErrVal + 1
                    ElseIf Len(RS.Fields("transid").Value) = 0 And Len(RS.Fields("Veno").Value) = 0 Then
                        IndvList(ErrVal) = "Transporter ID & Vehicle No. not found" : ErrVal = ErrVal + 1
                    ElseIf Len(RS.Fields("place").Value) = 0 Then
                        IndvList(ErrVal) = "Place not found" : ErrVal = ErrVal + 1
                    ElseIf Len(RS.Fields("pincode").Value) = 0 Then
                        IndvList(ErrVal) = "Pincode not found" : ErrVal = ErrVal + 1
                    ElseIf Len(udtGSTEWayBillDet.CompanyDeliveryPlace) = 0 Then
                        IndvList(ErrVal) = "Company Place not found" : ErrVal = ErrVal + 1
                    ElseIf Len(udtGSTEWayBillDet.PinCode) = 0 Then
                        IndvList(ErrVal) = "Company Pincode not found" : ErrVal = ErrVal + 1
                    ElseIf IsDBNull(udtGSTEWayBillDet.EwayBillDistance) = True Then
                        IndvList(ErrVal) = "Distance not found" : ErrVal = ErrVal + 1
                    ElseIf IsDBNull(udtGSTEWayBillDet.GSPUserID) = True Then
                        IndvList(ErrVal) = "UserId not found" : ErrVal = ErrVal + 1
                    ElseIf IsDBNull(udtGSTEWayBillDet.GSPPassword) = True Then
                        IndvList(ErrVal) = "Password not found" : ErrVal = ErrVal + 1
                    ElseIf IsDBNull(RS.Fields("vchno").Value) = True Then
                        IndvList(ErrVal) = "Doc. No. not found" : ErrVal = ErrVal + 1
                    ElseIf IsDBNull(Comp_GSTIN) = True Then
                        IndvList(ErrVal) = "Company GSTIN not found" : ErrVal = ErrVal + 1
                    ElseIf IsDBNull(Comp_State) = True Then
                        IndvList(ErrVal) = "Company State not found" : ErrVal = ErrVal + 1
                    ElseIf Len(RS.Fields("pgst").Value) = 0 Then
                        IndvList(ErrVal) = "GSTIN not found" : ErrVal = ErrVal + 1
                    ElseIf Len(RS.Fields("pgst").Value) <> 15 Then
                        IndvList(ErrVal) = "GSTIN should be of 15 digits" : ErrVal = ErrVal + 1
                    ElseIf Len(RS.Fields("itemhsncode").Value) Mod 2 Then
                        IndvList(ErrVal) = "HSN No. should be of 4,6 or 8 digits" : ErrVal = ErrVal + 1
                    ElseIf Len(RS.Fields("itemhsncode").Value) > 8 Then
                        IndvList(ErrVal) = "HSN No. should be of 4,6 or 8 digits" : ErrVal = ErrVal + 1
                    ElseIf IsDBNull(RS.Fields("partystate").Value) = True Then
                        IndvList(ErrVal) = "State not found" : ErrVal = ErrVal + 1
                    ElseIf RS.Fields("stpt").Value = 2 Then
                        IndvList(ErrVal) = "Sale/Purc. Type is Sez or Export" : ErrVal = ErrVal + 1
                    ElseIf RS.Fields("stpt").Value = 4 Then
                        IndvList(ErrVal) = "Sale/Purc. Type is Sez or Export" : ErrVal = ErrVal + 1
                    ElseIf Len(RS.Fields("uqc").Value) = 0 Then
                        IndvList(ErrVal) = "UQC is not found" : ErrVal = ErrVal + 1
                    End If
                    ' A record that passed every check leaves cell 0 empty and is not added, so
                    ' only failing records become rows.
                    If Len(IndvList(0)) = 0 Then GoTo skip
                    Dim tmptrantype As String
                    Dim tmpsupp As String
                    Dim tmpsupplierdes As String
                    Dim tmpsubtypedes As String
                    Dim tmptranstypedes As String
                    ' tmprate ends up in the Vehicle Type cell. Modes 1 and 2 both give R, mode 3
                    ' gives A and mode 4 gives S.
                    If Val(RS.Fields("transportmode").Value) = 1 Then
                        tmprate = "R"
                    End If
                    If Val(RS.Fields("transportmode").Value) = 2 Then
                        tmprate = "R"
                    End If
                    If Val(RS.Fields("transportmode").Value) = 3 Then
                        tmprate = "A"
                    End If
                    If Val(RS.Fields("transportmode").Value) = 4 Then
                        tmprate = "S"
                    End If
                    ' LocalInterstate 1 takes only IGST; any other value takes CGST and SGST and
                    ' zeroes IGST. Negative sums are made positive. Example: an IGST sum of -180
                    ' is shown as 180.00.
                    If Val(RS.Fields("LocalInterstate").Value) = 1 Then
                        tmpcgst = 0
                        tmpsgst = 0
                        tmpigst = RS.Fields("igst").Value
                        If RS.Fields("igst").Value < 0 Then tmpigst = RS.Fields("igst").Value * -1
                    Else
                        tmpcgst = RS.Fields("cgst").Value
                        tmpsgst = RS.Fields("sgst").Value
                        If RS.Fields("cgst").Value < 0 Then tmpcgst = RS.Fields("cgst").Value * -1
                        If RS.Fields("sgst").Value < 0 Then tmpsgst = RS.Fields("sgst").Value * -1
                        tmpigst = 0
                    End If
                    ' The cess sums are taken as stored, without the sign handling given to the
                    ' GST amounts.
                    tmpcessamount = RS.Fields("CessAmt1").Value
                    tmpadcessamount = RS.Fields("ACessAmt1").Value

                    ' TransType codes 1 to 5 map to the text written under Transaction Type.
                    If Val(RS.Fields("TransType").Value) = 1 Then
                        tmptranstypedes = "Regular"
                    End If
                    If Val(RS.Fields("TransType").Value) = 2 Then
                        tmptranstypedes = "Bill To-Ship To"
                    End If
                    If Val(RS.Fields("TransType").Value) = 3 Then
                        tmptranstypedes = "Bill From-Dispatch From"
                    End If
                    If Val(RS.Fields("TransType").Value) = 4 Then
                        tmptranstypedes = "Combination of 2 and 3"
                    End If
                    If Val(RS.Fields("TransType").Value) = 5 Then
                        tmptranstypedes = "Automatically Selected"
                    End If
                    ' SubType codes 1 to 10 map to the text placed in the Sub Type cell.
                    If Val(RS.Fields("SubType").Value) = 1 Then
                        tmpsubtypedes = "Supply"
                    End If
                    If Val(RS.Fields("SubType").Value) = 2 Then
                        tmpsubtypedes = "Export"
                    End If
                    If Val(RS.Fields("SubType").Value) = 3 Then
                        tmpsubtypedes = "Job Work"
                    End If
                    If Val(RS.Fields("SubType").Value) = 4 Then
                        tmpsubtypedes = "SKD/CKD/Lots"
                    End If
                    If Val(RS.Fields("SubType").Value) = 5 Then
                        tmpsubtypedes = "Recipient Not Known"
                    End If
                    If Val(RS.Fields("SubType").Value) = 6 Then
                        tmpsubtypedes = "For Own Use"
                    End If
                    If Val(RS.Fields("SubType").Value) = 7 Then
                        tmpsubtypedes = "Exhibition or Fairs"
                    End If
                    If Val(RS.Fields("SubType").Value) = 8 Then
                        tmpsubtypedes = "Lines Sales"
                    End If
                    If Val(RS.Fields("SubType").Value) = 9 Then
                        tmpsubtypedes = "Others"
                    End If
                    If Val(RS.Fields("SubType").Value) = 10 Then
                        tmpsubtypedes = "Automatically Selected"
                    End If

                    ' Voucher type 9 writes Outward and Supply Outward. Cells 1 to 3 sit under
                    ' Supply Type, Sub Type and Doc. Type.
                    If RS.Fields("VchType").Value = 9 Then
                        tmptrantype = "Outward"
                        tmpsupp = 1
                        tmpsupplierdes = ""
                        IndvList(ErrVal) = tmptrantype
                        ErrVal = ErrVal + 1
                        IndvList(ErrVal) = tmpsubtypedes
                        ErrVal = ErrVal + 1
                        IndvList(ErrVal) = "Supply Outward"
                        ErrVal = ErrVal + 1
                    Else
                        IndvList(ErrVal) = tmptrantype
                        ErrVal = ErrVal + 1
                        IndvList(ErrVal) = tmpsubtypedes
                        ErrVal = ErrVal + 1
                        IndvList(ErrVal) = "Supply Inward"
                        ErrVal = ErrVal + 1
                    End If


                    ' From here, each cell is written in column order. Every branch advances
                    ' ErrVal by exactly one so later cells stay aligned, and null fields become
                    ' empty text.
                    If IsDBNull(RS.Fields("vchno").Value) = True Then
                        IndvList(ErrVal) = ""
                        ErrVal = ErrVal + 1
                    Else
                        IndvList(ErrVal) = Trim(RS.Fields("vchno").Value)
                        ErrVal = ErrVal + 1
                    End If
                    ' The date is passed through as_ENG when the company uses the English date
                    ' type, otherwise it is shown as stored.
                    If Comp_CompanyDateType = eCompanyDateType.ENGLISH Then
                        IndvList(ErrVal) = as_ENG(RS.Fields("dated").Value)
                    Else
                        IndvList(ErrVal) = RS.Fields("dated").Value
                    End If
                    ErrVal = ErrVal + 1
                    IndvList(ErrVal) = tmptranstypedes
                    ErrVal = ErrVal + 1
                    ' The From Party cells come from the company globals and the e-way bill
                    ' settings, not from the record.
                    IndvList(ErrVal) = Comp_Name
                    ErrVal = ErrVal + 1
                    IndvList(ErrVal) = Comp_GSTIN
                    ErrVal = ErrVal + 1
                    IndvList(ErrVal) = Comp_Add1
                    ErrVal = ErrVal + 1
                    IndvList(ErrVal) = Comp_Add2
                    ErrVal = ErrVal + 1
                    IndvList(ErrVal) = udtGSTEWayBillDet.CompanyDeliveryPlace
                    ErrVal = ErrVal + 1
                    If IsDBNull(udtGSTEWayBillDet.PinCode) = True Then
                        IndvList(ErrVal) = ""
                        ErrVal = ErrVal + 1
                    Else
                        IndvList(ErrVal) = udtGSTEWayBillDet.PinCode
                        ErrVal = ErrVal + 1
                    End If
                    ' Comp_State fills both the Bill State and Dis. State columns.
                    IndvList(ErrVal) = Comp_State
                    ErrVal = ErrVal + 1
                    IndvList(ErrVal) = Comp_State
                    ErrVal = ErrVal + 1
                    If IsDBNull(RS.Fields("partycode").Value) = True Then
                        IndvList(ErrVal) = ""
                        ErrVal = ErrVal + 1
                    Else
                        ' Party, state, item, unit and tax rate codes are turned into names
                        ' through MasterCode2Name.
                        IndvList(ErrVal) = MasterCode2Name(RS.Fields("partycode").Value)
                        ErrVal = ErrVal + 1
                    End If
                    If IsDBNull(RS.Fields("pgst").Value) = True Then
                        IndvList(ErrVal) = ""
                        ErrVal = ErrVal + 1
                    Else
                        IndvList(ErrVal) = RS.Fields("pgst").Value
                        ErrVal = ErrVal + 1
                    End If
                    If IsDBNull(RS.Fields("partyadd1").Value) = True Then
                        IndvList(ErrVal) = ""
                        ErrVal = ErrVal + 1
                    Else
                        IndvList(ErrVal) = RS.Fields("partyadd1").Value
                        ErrVal = ErrVal + 1
                    End If
                    If IsDBNull(RS.Fields("partyadd2").Value) = True Then
                        IndvList(ErrVal) = ""
                        ErrVal = ErrVal + 1
                    Else
                        IndvList(ErrVal) = RS.Fields("partyadd2").Value
                        ErrVal = ErrVal + 1
                    End If
                    If IsDBNull(RS.Fields("partyplace").Value) = True Then
                        IndvList(ErrVal) = ""
                        ErrVal = ErrVal + 1
                    Else
                        IndvList(ErrVal) = RS.Fields("partyplace").Value
                        ErrVal = ErrVal + 1
                    End If
                    If IsDBNull(RS.Fields("partypincode").Value) = True Then
                        IndvList(ErrVal) = ""
                        ErrVal = ErrVal + 1
                    Else
                        IndvList(ErrVal) = RS.Fields("partypincode").Value
                        ErrVal = ErrVal + 1
                    End If
                    If IsDBNull(RS.Fields("partystate").Value) = True Then
                        IndvList(ErrVal) = ""
                        ErrVal = ErrVal + 1
                    Else
                        IndvList(ErrVal) = MasterCode2Name(RS.Fields("partystate").Value)
                        ErrVal = ErrVal + 1
                    End If
                    If IsDBNull(RS.Fields("partyshipstate").Value) = True Then
                        IndvList(ErrVal) = ""
                        ErrVal = ErrVal + 1
                    Else
                        IndvList(ErrVal) = MasterCode2Name(RS.Fields("partyshipstate").Value)
                        ErrVal = ErrVal + 1
                    End If
                    ' The item name goes into both the Item Name and Description columns.
                    IndvList(ErrVal) = MasterCode2Name(RS.Fields("itemcode").Value)
                    ErrVal = ErrVal + 1
                    IndvList(ErrVal) = MasterCode2Name(RS.Fields("itemcode").Value)
                    ErrVal = ErrVal + 1
                    If Len(RS.Fields("itemhsncode").Value) = 0 Then
                        IndvList(ErrVal) = ""
                        ErrVal = ErrVal + 1
                    Else
                        IndvList(ErrVal) = RS.Fields("itemhsncode").Value
                        ErrVal = ErrVal + 1
                    End If
                    If Len(RS.Fields("uqc").Value) <> 0 Then
                        IndvList(ErrVal) = RS.Fields("uqc").Value
                        ErrVal = ErrVal + 1
                    Else
                        IndvList(ErrVal) = ""
                        ErrVal = ErrVal + 1
                    End If
                    ' The quantity sign is dropped. Example: a summed quantity of -5 is shown as
                    ' 5.00 through FormatAmount with 2 decimals.
                    If RS.Fields("qty").Value < 0 Then
                        IndvList(ErrVal) = FormatAmount(RS.Fields("qty").Value * -1, 2)
                        ErrVal = ErrVal + 1
                    Else
                        IndvList(ErrVal) = FormatAmount(RS.Fields("qty").Value, 2)
                        ErrVal = ErrVal + 1
                    End If
                    IndvList(ErrVal) = MasterCode2Name(RS.Fields("unit").Value)
                    ErrVal = ErrVal + 1


                    ' The summed ACessAmt fills the cell under the Assessable Value column.
                    IndvList(ErrVal) = FormatAmount(tmpadcessamount, 2)
                    ErrVal = ErrVal + 1
                    If IsDBNull(RS.Fields("itemtaxrate").Value) = True Then
                        IndvList(ErrVal) = ""
                        ErrVal = ErrVal + 1
                    Else
                        ' The tax rate is shown by its master name with a percent sign appended.
                        IndvList(ErrVal) = MasterCode2Name(RS.Fields("itemtaxrate").Value) & "%"
                        ErrVal = ErrVal + 1
                    End If
                    IndvList(ErrVal) = FormatAmount(tmpcgst, 2)
                    ErrVal = ErrVal + 1
                    IndvList(ErrVal) = FormatAmount(tmpsgst, 2)
                    ErrVal = ErrVal + 1
                    IndvList(ErrVal) = FormatAmount(tmpigst, 2)
                    ErrVal = ErrVal + 1
                    IndvList(ErrVal) = FormatAmount(tmpcessamount, 2)
                    ErrVal = ErrVal + 1
                    ' The Cessnon Advol Amt. cell is left blank.
                    IndvList(ErrVal) = ""
                    ErrVal = ErrVal + 1
                    ' Other Amt is alamt minus tamt when both exist. Example: 1180 minus 1000
                    ' gives 180.00. A null tamt gives 0, and a null alamt with a tamt present
                    ' shows tamt alone.
                    If IsDBNull(RS.Fields("alamt").Value) = True Then
                        If IsDBNull(RS.Fields("tamt").Value) = True Then
                            IndvList(ErrVal) = FormatAmount(0, 2)
                            ErrVal = ErrVal + 1
                        Else
                            IndvList(ErrVal) = FormatAmount(RS.Fields("tamt").Value, 2)
                            ErrVal = ErrVal + 1
                        End If
                    Else
                        If IsDBNull(RS.Fields("tamt").Value) = True Then
                            IndvList(ErrVal) = FormatAmount(0, 2)
                            ErrVal = ErrVal + 1
                        Else
                            IndvList(ErrVal) = FormatAmount(RS.Fields("alamt").Value - RS.Fields("tamt").Value, 2)
                            ErrVal = ErrVal + 1
                        End If
                    End If

                    ' Total Invoice Value is the voucher-wide tran1 sum, so every row of the
                    ' voucher shows the same figure.
                    If IsDBNull(RS.Fields("tlinvamt").Value) = True Then
                        IndvList(ErrVal) = FormatAmount(0, 2)
                        ErrVal = ErrVal + 1
                    Else
                        IndvList(ErrVal) = FormatAmount(RS.Fields("tlinvamt").Value, 2)
                        ErrVal = ErrVal + 1
                    End If

                    ' A null mode gives a blank cell; any mode other than 1 to 4 shows Others,
                    ' while tmprate above has no such default.
                    If IsDBNull(RS.Fields("transportmode").Value) = True Then
                        IndvList(ErrVal) = ""
                        ErrVal = ErrVal + 1
                    Else
                        If Val(RS.Fields("transportmode").Value) = 1 Then
                            IndvList(ErrVal) = "Road"
                            ErrVal = ErrVal + 1
                        ElseIf Val(RS.Fields("transportmode").Value) = 2 Then
                            IndvList(ErrVal) = "Rail"
                            ErrVal = ErrVal + 1
                        ElseIf Val(RS.Fields("transportmode").Value) = 3 Then
                            IndvList(ErrVal) = "Air"
                            ErrVal = ErrVal + 1
                        ElseIf Val(RS.Fields("transportmode").Value) = 4 Then
                            IndvList(ErrVal) = "Ship"
                            ErrVal = ErrVal + 1
                        Else
                            IndvList(ErrVal) = "Others"
                            ErrVal = ErrVal + 1
                        End If

                    End If

                    If IsDBNull(RS.Fields("distance").Value) = True Then
                        IndvList(ErrVal) = ""
                        ErrVal = ErrVal + 1
                    Else
                        IndvList(ErrVal) = RS.Fields("distance").Value
                        ErrVal = ErrVal + 1
                    End If

                    If Len(RS.Fields("transportname").Value) = 0 Then
                        IndvList(ErrVal) = ""
                        ErrVal = ErrVal + 1
                    Else
                        IndvList(ErrVal) = RS.Fields("transportname").Value
                        ErrVal = ErrVal + 1
                    End If

                    If Len(RS.Fields("transid").Value) = 0 Then
                        IndvList(ErrVal) = ""
                        ErrVal = ErrVal + 1
                    Else
                        IndvList(ErrVal) = RS.Fields("transid").Value
                        ErrVal = ErrVal + 1
                    End If

                    If Len(RS.Fields("grrno").Value) = 0 Then
                        IndvList(ErrVal) = ""
                        ErrVal = ErrVal + 1
                    Else
                        IndvList(ErrVal) = RS.Fields("grrno").Value
                        ErrVal = ErrVal + 1
                    End If

                    ' A null GR date becomes empty text; otherwise the stored value is shown.
                    IndvList(ErrVal) = If(IsDBNull(RS.Fields("grdated").Value), "", RS.Fields("grdated").Value)
                    ErrVal = ErrVal + 1

                    If Len(RS.Fields("Veno").Value) = 0 Then
                        IndvList(ErrVal) = ""
                        ErrVal = ErrVal + 1
                    Else
                        IndvList(ErrVal) = RS.Fields("Veno").Value
                        ErrVal = ErrVal + 1
                    End If

                    ' The Vehicle Type column receives the mode letter chosen near the top of the
                    ' row.
                    IndvList(ErrVal) = tmprate
                    ErrVal = ErrVal + 1


                    ' The Sub Sup. Desc. cell is blank; after it ErrVal is 47, one cell per
                    ' column.
                    IndvList(ErrVal) = ""
                    ErrVal = ErrVal + 1
                    ' A ListViewItem built from a string array takes the first element as its text
                    ' and the rest as subitems, which puts the error message in column 0.
                    AccLst = New ListViewItem(IndvList)
                    MastList.Items.Add(AccLst)
skip:
                    ' The skip label sits before MoveNext so skipped records still advance the
                    ' recordset; without it the loop would keep testing the same record.
                    RS.MoveNext()
                Loop
            End If
        End If
        ' These steps run after either branch. The abort flag is raised and the progress bar
        ' hidden, and DoEvents lets the form repaint before control returns.
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
