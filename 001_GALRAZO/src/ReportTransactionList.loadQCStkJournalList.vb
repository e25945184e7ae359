' Builds a stock journal QC list in a ListView. It covers voucher type 8 within a date range and
' marks each voucher's QC status as Not Required, Pending or Done. The method first honours the
' refresh and abort flags and resolves an optional tag series group. It then lays out columns from
' the filter flags and builds one of two queries: per item line from tran2, or per voucher from
' tran1. Each result row becomes a list row that carries voucher header cells only on a voucher's
' first row. With parameter details enabled, green caption rows and chocolate detail rows from
' item parameter tables are added under each item row. State is shared through the AppGlobals
' reportAbort and tmpentercnt flags and the quantity total kept in Throw_Total_Footer.
Imports System.Data.SQLite
Partial Public Class ReportTransactionList
    ''' <summary>
    ''' ReportFilters is read by index: 0 is a series name or "--All Series--", 1 and 2 are the
    ''' inclusive from and to dates, 3 and 4 are master1 column names used for party and item text,
    ''' 5 = "Y" adds a material centre column, 6 = "Y" switches to item lines, 7 = "Y" (with 6) adds
    ''' parameter rows, and 8 chooses between filtering and colouring by approval. The cell-filling
    ''' order in the loop must match the column order set up here.
    ''' </summary>
    Sub loadQCStkJournalList(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim lMS As GALRAZO.MasterService = AppGlobals.MasterData
        Dim lMC As GALRAZO.MasterConfig = AppGlobals.MasterSettings
        Dim CompanySettings As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        Dim DecimalSettings As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Const CommaDateType As String = CompanyDateTypeAD
        Dim ReportCounter As Long
        ' Once a build has run, ReportReload is True, so a later call with the refresh box checked
        ' only sets the end-of-report flags, hides the progress bar and returns without touching
        ' the list.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' When tag series grouping is on, p1 of the mastertype 51 record for the configured group
        ' is later pasted into the "seriescode in (...)" clauses; if that lookup returns no row,
        ' the value stays -1.
        Dim tmpSeriesCode As String = -1
        If CompanySettings.GeneralDetails.EnableTagSeriesGroup = True Then
            Dim tmpRs As New ADODB.Recordset
            tmpRs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            Dim Str As String = "select top 1 p1 from master1  where mastertype=51 and code =" & CompanySettings.GeneralDetails.TagSeriesGroup & " "

            tmpRs = QueryExecutor.RunSqlQueryReturn(Str, 1)
            If tmpRs.RecordCount > 0 Then
                tmpSeriesCode = tmpRs.Fields("p1").Value
            End If
        End If
        ' Marks the report as built, so the early exit above applies to the next refreshed call.
        ReportReload = True


        Dim TtlTranAmnt As Double
        Dim CurrenctTranAmnt As Double
        Dim Basic As Double
        Dim Vat As Double
        Dim DisAmnt As Double
        Dim DisP As Double
        Dim TotalQty As Double
        Dim Rate As Double
        Dim ModVchNo As String
        Dim tmpStr() As String
        Dim myitem As ListViewItem
        Dim SqlStr As String = ""
        Dim TotalRate As Double
        Dim TotalQty1 As Double
        ' Both items and columns are cleared because the column set depends on filters 5 and 6 and
        ' can differ between runs.
        MastList.Items.Clear()
        MastList.Refresh()
        MastList.Columns.Clear()
        LableHading.Text = "List of Stock Journal for QC"

        Dim Reader As ADODB.Recordset
        Dim i As Double

        Dim tmpCode As Double
        Dim tmpBal As Double
        Dim tmptmpCR As Double
        Dim tmpAc As Double

        Dim cnt As Double
        Dim cnt1 As Double
        Dim MinusTranQty As Double

        Dim AvgCnt1 As Double
        Dim AvgCnt2 As Double

        Dim TotalOpeningValue As Double
        Dim VOpeningValue As Double
        Dim Vavgrate As Double
        Dim Vstkvalue As Double
        Dim Qty As Double
        Dim tmpcode2 As Double

        Dim GrossAmnt As Double
        Dim IGSTAmnt As Double
        Dim CGSTAmnt As Double
        Dim SGSTAmnt As Double


        Dim VoucherName As String
        Dim VouName As String
        Dim tmpdrcr As Integer
        Dim tmptotalamnt As Double
        Dim tmpKey As String
        Dim tmptotalDiamnt As Double
        Dim ParameterEntryType() As String


        ' tmpCode holds the previous row's vchcode. A first row whose vchcode differs from this
        ' starting number is treated as the start of a new voucher and gets its header cells.
        tmpCode = "99999999999.99"

        '\---------for Column show Hide-----
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Series", 80, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
        MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
        ' With filters 5 and 6 both "Y" the columns are Date 0, Series 1, Vch No 2, Party 3,
        ' Material Centre 4, Item 5, Qty 6, Unit 7, Status 8; dropping a flag shifts the later
        ' indexes left.
        If ReportFilters(5) = "Y" Then
            MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
        End If
        If ReportFilters(6) = "Y" Then
            MastList.Columns.Add("Item Name", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
        End If
        MastList.Columns.Add("Status", 150, HorizontalAlignment.Left)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.MultiSelect = True

        Call FillColumnHeader("QCStkJournalList", MastList)

        ' The array is reused for every row and only its first cells are cleared per row. Each
        ' ListViewItem is built from the whole array, so entries beyond the defined columns are
        ' never written.
        ReDim tmpStr(90)
        If ReportFilters(6) = "Y" Then
            ' Item-level query: one row per tran2 line with trantype 1 and srno below 1000. Party
            ' comes from the voucher's tran1.v1, material centre from mastercode2, unit from v4
            ' and quantity from v145. qcEnable is the series' b87 value, and penDone is non-null
            ' when any VchQCItems row exists for the voucher.
            SqlStr = " select SeriesCode,dated,vchtype,vchcode,vchno,srno , (select v40 from tran1 where vchcode= tran2.vchcode) as approvalstatus "
            SqlStr = SqlStr & ",(select " & (ReportFilters(3)) & " from master1 where code in (select v1 from tran1 where vchcode=tran2.vchcode)) as pname"
            SqlStr = SqlStr & ",mastercode1,(select " & (ReportFilters(4)) & " from master1 where code=tran2.mastercode1) as iname"
            SqlStr = SqlStr & ",mastercode2,(select name from master1 where code=tran2.mastercode2) as mcname"
            SqlStr = SqlStr & ",v4,(select name from master1 where code=tran2.v4) as Unit"
            SqlStr = SqlStr & ",(select b87 from SeriesConfig where code=tran2.SeriesCode) as qcEnable"
            SqlStr = SqlStr & ",(select top 1 vchcode from VchQCItems where vchcode=tran2.vchcode) as penDone"

            SqlStr = SqlStr & ",v145 " & " from tran2 where vchtype=" & 8 & " and trantype=1 and srno<1000"

            ' With filter 8 "N", only vouchers whose tran1 record passes this v40/approvalstatus
            ' condition are kept. With "Y", all are kept and rows whose approvalstatus is 0 are
            ' painted maroon in the loop.
            If ReportFilters(8) = "N" Then
                SqlStr = SqlStr & " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & 8 & " )  "


            End If
            ' "--All Series--" adds a series condition only when tag grouping is enabled; any
            ' other value is converted to the series code for voucher type 8.
            If ReportFilters(0) = "--All Series--" Then
                If CompanySettings.GeneralDetails.EnableTagSeriesGroup = True Then
                    SqlStr = SqlStr & " and seriescode in (" & tmpSeriesCode & ") "
                End If
            Else
                SqlStr = SqlStr & " and seriescode = " & lMS.MasterSeriesName2Code(ReportFilters(0), 8) & "  "
            End If
            ' Both date bounds are inclusive. Sorting with vchcode last keeps rows of one voucher
            ' next to each other when date and number match, which the tmpCode comparison in the
            ' loop needs to print header cells once per voucher.
            SqlStr = SqlStr & " and dated >= " & (StrDtIPDBFormat(CDate(ReportFilters(1)), 0, False)) & "  and dated <= " & (StrDtIPDBFormat(CDate(ReportFilters(2)), 0, False)) & " "
            SqlStr = SqlStr & " order by dated,vchno,vchcode"
        Else
            ' Voucher-level query: one row per tran1 voucher, with no item, quantity, unit or
            ' mastercode1 fields. The loop reads those fields only when filter 6 is "Y", which
            ' never reaches this branch. The material centre name here comes from tran1.v2 through
            ' the same ReportFilters(3) column as the party.
            SqlStr = " select SeriesCode,dated,vchtype,vchcode,vchno , v40 as approvalstatus "
            SqlStr = SqlStr & ",(select " & (ReportFilters(3)) & " from master1 where code =tran1.v1) as pname"
            SqlStr = SqlStr & ",(select " & (ReportFilters(3)) & " from master1 where code =tran1.v2) as mcname"

            SqlStr = SqlStr & ",(select b87 from SeriesConfig where code=tran1.SeriesCode) as qcEnable"
            SqlStr = SqlStr & ",(select top 1 vchcode from VchQCItems where vchcode=tran1.vchcode) as penDone"


            SqlStr = SqlStr & " from tran1 where vchtype=" & 8 & " "

            If ReportFilters(8) = "N" Then
                SqlStr = SqlStr & " and (v40 <> 0 or approvalstatus=0) "
            End If

            If ReportFilters(0) = "--All Series--" Then
                If CompanySettings.GeneralDetails.EnableTagSeriesGroup = True Then
                    SqlStr = SqlStr & " and seriescode in (" & tmpSeriesCode & ") "
                End If
            Else
                SqlStr = SqlStr & " and seriescode = " & lMS.MasterSeriesName2Code(ReportFilters(0), 8) & "  "
            End If
            SqlStr = SqlStr & " and dated >= " & (StrDtIPDBFormat(CDate(ReportFilters(1)), 0, False)) & "  and dated <= " & (StrDtIPDBFormat(CDate(ReportFilters(2)), 0, False)) & " "
            SqlStr = SqlStr & " order by dated,vchno,vchcode"
        End If

        Reader = New ADODB.Recordset
        Reader = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
        i = 0

        '\\Update REcored
        Call UpdateNameLineSql(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Lbl_Header4.Text = "Series Name : " & (ReportFilters(0))

        ' The same date style choice is repeated for each row's Date cell: DtCommaPunc for the
        ' comma type, otherwise dd-MM-yyyy.
        If AppGlobals.Comp_CompanyDateType = CommaDateType Then
            Lbl_Header5.Text = "From : " & DtCommaPunc(CDate(ReportFilters(1))) & " To : " & DtCommaPunc(CDate(ReportFilters(2)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If

        ReportCounter = 1
        Do While Reader.EOF = False
            ' An abort raised elsewhere stops the build at once; rows already added stay, and the
            ' closing flag and progress-bar steps at the end are skipped.
            If AppGlobals.reportAbort = True Then
                Exit Sub
            End If

            ' Progress is the share of rows read so far; for example, row 25 of 50 gives 50.
            ' Inside the loop RecordCount is at least 1, so there is no division by zero.
            PrgressBar.Value = CInt((ReportCounter / Reader.RecordCount) * 100)
            ReportCounter = ReportCounter + 1

            ' Clears the first ten cells so that values from the previous row, or from its
            ' parameter rows, do not leak into this one.
            tmpStr(0) = ""
            tmpStr(1) = ""
            tmpStr(2) = ""
            tmpStr(3) = ""
            tmpStr(4) = ""
            tmpStr(5) = ""
            tmpStr(6) = ""
            tmpStr(7) = ""
            tmpStr(8) = ""
            tmpStr(9) = ""

            cnt1 = 0
            ' A new vchcode fills Date, Series, Vch No, Party and optionally Material Centre.
            ' Further lines of the same voucher get blanks there, so a voucher with three item
            ' lines shows its header once and two rows with only item cells.
            If tmpCode <> Reader.Fields("vchcode").Value Then
                If AppGlobals.Comp_CompanyDateType = CommaDateType Then
                    tmpStr(cnt1) = DtCommaPunc(CDate(Reader.Fields("dated").Value))
                Else
                    tmpStr(cnt1) = Format((Reader.Fields("dated").Value), "dd-MM-yyyy")
                End If

                cnt1 = cnt1 + 1
                tmpStr(cnt1) = lMS.MasterCode2Name(Reader.Fields("SeriesCode").Value)

                cnt1 = cnt1 + 1
                tmpStr(cnt1) = Trim(Reader.Fields("vchno").Value)

                cnt1 = cnt1 + 1

                ' A null party name gives an empty cell; either way the index moves on, so later
                ' cells keep their column positions.
                If IsDBNull(Reader.Fields("pname").Value) = False Then
                    tmpStr(cnt1) = Reader.Fields("pname").Value
                    cnt1 = cnt1 + 1
                Else
                    tmpStr(cnt1) = ""
                    cnt1 = cnt1 + 1
                End If
                If ReportFilters(5) = "Y" Then ' Y for show Mat center and for H hide Mat Center
                    tmpStr(cnt1) = If(IsDBNull(Reader.Fields("mcname").Value), "", CStr(Reader.Fields("mcname").Value))
                    cnt1 = cnt1 + 1
                End If
            Else
                tmpStr(cnt1) = ""
                cnt1 = cnt1 + 1


                tmpStr(cnt1) = ""
                cnt1 = cnt1 + 1

                tmpStr(cnt1) = ""
                cnt1 = cnt1 + 1

                tmpStr(cnt1) = ""
                cnt1 = cnt1 + 1

                ' The material centre placeholder on continuation rows is a single space rather
                ' than an empty string.
                If ReportFilters(5) = "Y" Then
                    tmpStr(cnt1) = (" ")
                    cnt1 = cnt1 + 1
                End If

            End If


            If ReportFilters(6) = "Y" Then

                tmpStr(cnt1) = Reader.Fields("iname").Value
                cnt1 = cnt1 + 1
                ' The quantity is shown with the configured quantity decimals, while the running
                ' total uses the same cell index as the Qty column. With material centre shown,
                ' that is index 6.
                tmpStr(cnt1) = ToDoubleAmtStr(Reader.Fields("v145").Value, DecimalSettings.QtyDecimal)

                ' An empty total slot starts at 0. For example, a stored "12.5" plus a v145 of 3
                ' becomes 15.5, rounded to 2 decimals.
                If Len(Trim(Throw_Total_Footer(cnt1))) = 0 Then Throw_Total_Footer(cnt1) = 0
                Throw_Total_Footer(cnt1) = ToDoubleAmt(CDbl(Throw_Total_Footer(cnt1)) + CDbl(Reader.Fields("v145").Value), 2)


                cnt1 = cnt1 + 1
                tmpStr(cnt1) = Reader.Fields("Unit").Value
                cnt1 = cnt1 + 1
            End If
            ' Status is written only on a voucher's first row. qcEnable 0 gives "Not Required";
            ' otherwise the voucher is "Done" when penDone found a VchQCItems row and "Pending"
            ' when it did not.
            If tmpCode <> Reader.Fields("vchcode").Value Then

                If Reader.Fields("qcEnable").Value = 0 Then
                    tmpStr(cnt1) = "Not Required"
                ElseIf Reader.Fields("qcEnable").Value <> 0 Then
                    If IsDBNull(Reader.Fields("penDone").Value) = False Then
                        tmpStr(cnt1) = "Done"
                    Else
                        tmpStr(cnt1) = "Pending"
                    End If
                End If
                cnt1 = cnt1 + 1

            End If

            ' This update must follow both vchcode comparisons above; moving it earlier would make
            ' the status check treat the first row as a continuation row.
            tmpCode = Reader.Fields("vchcode").Value
            myitem = New ListViewItem(tmpStr)
            ' The Tag holds vchcode, series code, the voucher type 8 and qcEnable, each followed
            ' by a semicolon, for example "1234;5;8;1;". Parameter rows added below get no Tag.
            myitem.Tag = Reader.Fields("Vchcode").Value & ";" & Reader.Fields("SeriesCode").Value & ";" & 8 & ";" & Reader.Fields("qcEnable").Value & ";"
            If ReportFilters(8) = "Y" And Reader.Fields("approvalstatus").Value = 0 Then
                myitem.ForeColor = Color.Maroon
            End If
            MastList.Items.Add(myitem)

            ' Parameter rows need item lines, because mastercode1 exists only in the tran2 query.
            If ReportFilters(7) = "Y" And ReportFilters(6) = "Y" Then

                ' The item's parent group settings decide where the parameter labels come from:
                ' ParameterConfigType 0 reads the parameterconfig rows stored under itemgrpcode
                ' -1, and any other value reads the rows for the item's own parent group.
                Dim TmpMDC As MasterConfig.udtMasterItemGrp = lMC.LoadItemGrpMaster(lMS.MasterCode2ParGrpCode(Reader.Fields("mastercode1").Value))
                Dim tmpParaCmnd As String
                If TmpMDC.ParameterConfigType = 0 Then
                    tmpParaCmnd = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                Else
                    tmpParaCmnd = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & (Reader.Fields("mastercode1").Value) & ")"
                End If
                Dim tmpRs As New ADODB.Recordset

                tmpRs = QueryExecutor.RunSqlQueryReturn(tmpParaCmnd, 1)
                Dim tmpname As Object
                Dim tmpin As Object

                ' For each parameter config row, the item's parameter details for this voucher and
                ' date range are fetched. When there are any, one caption row and one row per
                ' detail are appended after the item row.
                While tmpRs.EOF = False


                    tmpStr(0) = ""
                    tmpStr(1) = ""
                    tmpStr(2) = ""
                    tmpStr(3) = ""
                    tmpStr(4) = ""
                    tmpStr(5) = ""
                    tmpStr(6) = ""
                    tmpStr(7) = ""
                    tmpStr(8) = ""

                    ' numberofparameter decides how many P labels and values go into the detail
                    ' text, from 1 to 5.
                    tmpin = tmpRs.Fields("numberofparameter").Value
                    Dim ParaSqlStr As String = Nothing
                    ' munit is the name of the master referenced by the item's v1 field and is
                    ' printed after each quantity.
                    ParaSqlStr = "Select para1,para2,para3,para4,para5, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & Reader.Fields("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & Reader.Fields("mastercode1").Value & ""

                    ParaSqlStr = ParaSqlStr & " and vchcode=" & Reader.Fields("Vchcode").Value & " and vchtype=" & 8 & ""

                    ParaSqlStr = ParaSqlStr & " and dated >= " & (StrDtIPDBFormat(CDate(ReportFilters(1)), 0, False)) & "  and dated <= " & (StrDtIPDBFormat(CDate(ReportFilters(2)), 0, False)) & " "

                    Dim tmpParaRs As New ADODB.Recordset
                    tmpParaRs = QueryExecutor.RunSqlQueryReturn(ParaSqlStr, 1)

                    ' The caption row mirrors the main layout: blank header cells, the caption in
                    ' the Item column, blank Qty, Unit and Status cells, shown in green.
                    If tmpParaRs.RecordCount > 0 Then
                        cnt1 = 0
                        tmpStr(cnt1) = ""
                        cnt1 = cnt1 + 1
                        tmpStr(cnt1) = ""
                        cnt1 = cnt1 + 1
                        tmpStr(cnt1) = ""
                        cnt1 = cnt1 + 1
                        tmpStr(cnt1) = ""
                        cnt1 = cnt1 + 1
                        If ReportFilters(5) = "Y" Then
                            tmpStr(cnt1) = (" ")
                            cnt1 = cnt1 + 1
                        End If
                        If ReportFilters(6) = "Y" Then
                            tmpStr(cnt1) = "***** Parameters wise details *****"
                            cnt1 = cnt1 + 1
                            tmpStr(cnt1) = ""
                            cnt1 = cnt1 + 1
                            tmpStr(cnt1) = ""
                            cnt1 = cnt1 + 1
                        End If
                        tmpStr(cnt1) = ""
                        cnt1 = cnt1 + 1
                        myitem = New ListViewItem(tmpStr)
                        myitem.ForeColor = Color.Green
                        MastList.Items.Add(myitem)

                        While tmpParaRs.EOF = False

                            cnt1 = 0
                            tmpStr(cnt1) = ""
                            cnt1 = cnt1 + 1
                            tmpStr(cnt1) = ""
                            cnt1 = cnt1 + 1
                            tmpStr(cnt1) = ""
                            cnt1 = cnt1 + 1
                            tmpStr(cnt1) = ""
                            cnt1 = cnt1 + 1
                            If ReportFilters(5) = "Y" Then
                                tmpStr(cnt1) = (" ")
                                cnt1 = cnt1 + 1
                            End If
                            If ReportFilters(6) = "Y" Then
                                ' Negative quantities are multiplied by -1 so both signs print the
                                ' same way. A single-parameter detail with mainqty -4 reads
                                ' "P1(label) : value , Qty : 4(unit)", where label is the config's
                                ' p1 and value is the parameter name.
                                If tmpParaRs.Fields("mainqty").Value >= 0 Then


                                    If tmpin = 1 Then
                                        tmpStr(cnt1) = "P1(" & tmpRs.Fields("p1").Value & ")" & " : " & lMS.MasterParameterCode2Name(tmpParaRs.Fields("para1").Value) & " , Qty : " & ToDoubleAmt(tmpParaRs.Fields("mainqty").Value, 2) & "(" & tmpParaRs.Fields("munit").Value & ")"
                                    ElseIf tmpin = 2 Then
                                        tmpStr(cnt1) = "P1(" & tmpRs.Fields("p1").Value & ")" & " : " & lMS.MasterParameterCode2Name(tmpParaRs.Fields("para1").Value) & " , P2(" & tmpRs.Fields("p2").Value & ")" & " : " & lMS.MasterParameterCode2Name(tmpParaRs.Fields("para2").Value) & " , Qty : " & ToDoubleAmt(tmpParaRs.Fields("mainqty").Value, 2) & "(" & tmpParaRs.Fields("munit").Value & ")"
                                    ElseIf tmpin = 3 Then
                                        tmpStr(cnt1) = "P1(" & tmpRs.Fields("p1").Value & ")" & " : " & lMS.MasterParameterCode2Name(tmpParaRs.Fields("para1").Value) & " , P2(" & tmpRs.Fields("p2").Value & ")" & " : " & lMS.MasterParameterCode2Name(tmpParaRs.Fields("para2").Value) & " , P3(" & tmpRs.Fields("p3").Value & ")" & " : " & lMS.MasterParameterCode2Name(tmpParaRs.Fields("para3").Value) & " , Qty : " & ToDoubleAmt(tmpParaRs.Fields("mainqty").Value, 2) & "(" & tmpParaRs.Fields("munit").Value & ")"
                                    ElseIf tmpin = 4 Then
                                        tmpStr(cnt1) = "P1(" & tmpRs.Fields("p1").Value & ")" & " : " & lMS.MasterParameterCode2Name(tmpParaRs.Fields("para1").Value) & " , P2(" & tmpRs.Fields("p2").Value & ")" & " : " & lMS.MasterParameterCode2Name(tmpParaRs.Fields("para2").Value) & " , P3(" & tmpRs.Fields("p3").Value & ")" & " : " & lMS.MasterParameterCode2Name(tmpParaRs.Fields("para3").Value) & " , P4(" & tmpRs.Fields("p4").Value & ")" & " : " & lMS.MasterParameterCode2Name(tmpParaRs.Fields("para4").Value) & " , Qty : " & ToDoubleAmt(tmpParaRs.Fields("mainqty").Value, 2) & "(" & tmpParaRs.Fields("munit").Value & ")"
                                    ElseIf tmpin = 5 Then
                                        tmpStr(cnt1) = "P1(" & tmpRs.Fields("p1").Value & ")" & " : " & lMS.MasterParameterCode2Name(tmpParaRs.Fields("para1").Value) & " , P2(" & tmpRs.Fields("p2").Value & ")" & " : " & lMS.MasterParameterCode2Name(tmpParaRs.Fields("para2").Value) & " , P3(" & tmpRs.Fields("p3").Value & ")" & " : " & lMS.MasterParameterCode2Name(tmpParaRs.Fields("para3").Value) & " , P4(" & tmpRs.Fields("p4").Value & ")" & " : " & lMS.MasterParameterCode2Name(tmpParaRs.Fields("para4").Value) & " , P5(" & tmpRs.Fields("p5").Value & ")" & " : " & lMS.MasterParameterCode2Name(tmpParaRs.Fields("para5").Value) & " , Qty : " & ToDoubleAmt(tmpParaRs.Fields("mainqty").Value, 2) & "(" & tmpParaRs.Fields("munit").Value & ")"
                                    End If
                                Else

                                    If tmpin = 1 Then
                                        tmpStr(cnt1) = "P1(" & tmpRs.Fields("p1").Value & ")" & " : " & lMS.MasterParameterCode2Name(tmpParaRs.Fields("para1").Value) & " , Qty : " & ToDoubleAmt(tmpParaRs.Fields("mainqty").Value * -1, 2) & "(" & tmpParaRs.Fields("munit").Value & ")"
                                    ElseIf tmpin = 2 Then
                                        tmpStr(cnt1) = "P1(" & tmpRs.Fields("p1").Value & ")" & " : " & lMS.MasterParameterCode2Name(tmpParaRs.Fields("para1").Value) & " , P2(" & tmpRs.Fields("p2").Value & ")" & " : " & lMS.MasterParameterCode2Name(tmpParaRs.Fields("para2").Value) & " , Qty : " & ToDoubleAmt(tmpParaRs.Fields("mainqty").Value * -1, 2) & "(" & tmpParaRs.Fields("munit").Value & ")"
                                    ElseIf tmpin = 3 Then
                                        tmpStr(cnt1) = "P1(" & tmpRs.Fields("p1").Value & ")" & " : " & lMS.MasterParameterCode2Name(tmpParaRs.Fields("para1").Value) & " , P2(" & tmpRs.Fields("p2").Value & ")" & " : " & lMS.MasterParameterCode2Name(tmpParaRs.Fields("para2").Value) & " , P3(" & tmpRs.Fields("p3").Value & ")" & " : " & lMS.MasterParameterCode2Name(tmpParaRs.Fields("para3").Value) & " , Qty : " & ToDoubleAmt(tmpParaRs.Fields("mainqty").Value * -1, 2) & "(" & tmpParaRs.Fields("munit").Value & ")"
                                    ElseIf tmpin = 4 Then
                                        tmpStr(cnt1) = "P1(" & tmpRs.Fields("p1").Value & ")" & " : " & lMS.MasterParameterCode2Name(tmpParaRs.Fields("para1").Value) & " , P2(" & tmpRs.Fields("p2").Value & ")" & " : " & lMS.MasterParameterCode2Name(tmpParaRs.Fields("para2").Value) & " , P3(" & tmpRs.Fields("p3").Value & ")" & " : " & lMS.MasterParameterCode2Name(tmpParaRs.Fields("para3").Value) & " , P4(" & tmpRs.Fields("p4").Value & ")" & " : " & lMS.MasterParameterCode2Name(tmpParaRs.Fields("para4").Value) & " , Qty : " & ToDoubleAmt(tmpParaRs.Fields("mainqty").Value * -1, 2) & "(" & tmpParaRs.Fields("munit").Value & ")"
                                    ElseIf tmpin = 5 Then
                                        tmpStr(cnt1) = "P1(" & tmpRs.Fields("p1").Value & ")" & " : " & lMS.MasterParameterCode2Name(tmpParaRs.Fields("para1").Value) & " , P2(" & tmpRs.Fields("p2").Value & ")" & " : " & lMS.MasterParameterCode2Name(tmpParaRs.Fields("para2").Value) & " , P3(" & tmpRs.Fields("p3").Value & ")" & " : " & lMS.MasterParameterCode2Name(tmpParaRs.Fields("para3").Value) & " , P4(" & tmpRs.Fields("p4").Value & ")" & " : " & lMS.MasterParameterCode2Name(tmpParaRs.Fields("para4").Value) & " , P5(" & tmpRs.Fields("p5").Value & ")" & " : " & lMS.MasterParameterCode2Name(tmpParaRs.Fields("para5").Value) & " , Qty : " & ToDoubleAmt(tmpParaRs.Fields("mainqty").Value * -1, 2) & "(" & tmpParaRs.Fields("munit").Value & ")"
                                    End If
                                End If
                                ' After the detail text, the Qty and Unit cells are left blank;
                                ' the detail line holds its own quantity and unit.
                                cnt1 = cnt1 + 1
                                tmpStr(cnt1) = ""
                                cnt1 = cnt1 + 1
                                tmpStr(cnt1) = ""
                                cnt1 = cnt1 + 1
                            End If
                            ' The Status cell stays blank on detail rows, which are shown in
                            ' chocolate.
                            tmpStr(cnt1) = ""
                            cnt1 = cnt1 + 1
                            myitem = New ListViewItem(tmpStr)
                            myitem.ForeColor = Color.Chocolate
                            MastList.Items.Add(myitem)
                            ' Advancing both parameter recordsets here is what ends each inner
                            ' loop; without it the rows would repeat endlessly.
                            tmpParaRs.MoveNext()

                        End While

                    End If
                    tmpRs.MoveNext()

                End While
            End If

            Reader.MoveNext()
        Loop

        ' The end-of-report steps match the early-exit path: both flags are set, the progress bar
        ' is hidden and pending UI events are processed so the finished list paints.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub


End Class
