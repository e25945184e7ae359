' Builds the Delivery Note Statement report into a ListView from one SQL query over vchitemref,
' listing each delivery note line with its ordered, adjusted and pending quantities. Optional
' material centre, inventory parameter and price/amount columns can be added, and running column
' totals go into the caller's footer array. ReportFilters drives everything by index: 0 account
' mode, 1 group, 2 account name, 3 series, 4 and 5 the date range, 6 the master column used for
' names, 7 material centre flag, 8 amount flag, 9 parameter flag. loadDeliveryNoteStatement lays
' out columns, builds the query text, fills header labels, then streams rows, so column positions,
' row cells and footer totals share one positional layout. QuoteColumnName brackets the
' caller-chosen name column before it goes into the SQL, and every exit sets reportAbort and
' tmpentercnt on Company.CompanyMDI and hides the progress bar.
Imports System.Data.SQLite

Partial Public Class ChallanRepModule

    ''' <summary>
    ''' Fills MastList, the header and footer labels and the totals array from ReportFilters. The
    ''' first branch runs only when RefreshReport is checked and ReportReload is already True; it
    ''' raises the stop flag and rebuilds nothing. Otherwise ReportReload is set True, and through
    ''' the ByRef parameter the caller's flag records that a load has started. Throw_Total_Footer is
    ''' indexed by ListView column: each numeric cell written at column Idx adds its value to
    ''' Throw_Total_Footer(Idx), so the array needs at least as many elements as the list has
    ''' columns.
    ''' </summary>
    Public Sub loadDeliveryNoteStatement(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim tempItemgrpDet As MasterConfig.udtMasterItemGrp
        Dim tempCntr As Integer
        ' k holds the vchcode of the previous row read; each new row is compared with it to decide
        ' whether that row starts a new voucher.
        Dim k As Long
        Dim sql As String
        Dim RsParameter As ADODB.Recordset
        Dim tmpPara1 As Integer
        ' mastrectype is the tran1.matissrectype value that decides which vouchers belong in this
        ' statement; both variants set it to 12 before building the query.
        Dim mastrectype As Long
        Dim DrData As ADODB.Recordset
        Dim rowdata() As String
        Dim lstitem As System.Windows.Forms.ListViewItem
        Dim Idx As Integer
        Dim tmpStr As String
        Dim vcode As Long
        Dim tdate As Date
        Dim Vchcode As Long
        Dim rowdata1() As String
        Dim lstitem1 As System.Windows.Forms.ListViewItem
        Dim Idx1 As Integer
        Dim tmpStr1 As String

        ' A checked refresh after an earlier load turns this call into a stop request: reportAbort
        ' becomes True, which the row loops below test on every record, and DoEvents lets pending
        ' window messages run. Control then falls to the common exit code at the end, which
        ' repeats these same steps.
        If RefreshReport.Checked And ReportReload Then
            Company.CompanyMDI.tmpentercnt = True
            Company.CompanyMDI.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Setting the ByRef flag here makes the next call with RefreshReport checked take the
            ' stop path above instead of reloading.
            ReportReload = True
            LableHading.Text = "Delivery Note Statement"

            ' Both items and columns are cleared because each variant below builds its own column
            ' set; columns left from an earlier report would shift every index that rowdata and
            ' Throw_Total_Footer rely on.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' Labels and totals are filled once here, before the layout is known. Each variant
            ' calls FillHeaderFooter again after its query is built and then overwrites header
            ' labels 2, 4 and 5.
            AppGlobals.FillHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Starting at -1 makes the first record compare unequal, so it is drawn as the start
            ' of a voucher; a first row whose vchcode were -1 would instead be drawn as a
            ' continuation line.
            k = -1
            ' ReportFilters(9) = "Y" selects the variant with inventory parameter columns, whose
            ' quantity and amount sums also match para1 to para5 and the report dates. Any other
            ' value uses the plainer variant in the Else branch.
            If ReportFilters(9) = "Y" Then
                ' Parameter column captions come from the parameterconfig row with itemgrpcode -1:
                ' its p1 to p5 fields are placed inside the headers, so a p1 value of Size gives
                ' the header P1(Size).
                sql = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode=-1"
                RsParameter = New ADODB.Recordset
                RsParameter = GetRecordSet.RunSqlQueryReturn(sql, 1)
                ' The column setup, the query and the row loop all sit inside this loop, so they
                ' run once for each parameterconfig row read. If the query returns no row, no
                ' columns are added and the list stays empty.
                Do While Not RsParameter.EOF
                    ' Column order fixes the positions the row loop writes through Idx: Date 0,
                    ' Vch No 1, Party Name 2, Item Details 3, then the optional Material Centre,
                    ' the parameter columns, the three quantity columns, Unit and the optional
                    ' Price and Amount.
                    MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
                    MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
                    MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
                    MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
                    If ReportFilters(7) = "Y" Then
                        MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
                    End If
                    ' NumberofParameter picks how many parameter columns to add, from one to five;
                    ' any other value adds none. The row code below applies the same test, which
                    ' keeps cells and columns aligned.
                    If CurrentCompany.udtInvParameterDet.NumberofParameter = 1 Then
                        MastList.Columns.Add("P1(" & RsParameter.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    ElseIf CurrentCompany.udtInvParameterDet.NumberofParameter = 2 Then
                        MastList.Columns.Add("P1(" & RsParameter.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & RsParameter.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    ElseIf CurrentCompany.udtInvParameterDet.NumberofParameter = 3 Then
                        MastList.Columns.Add("P1(" & RsParameter.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & RsParameter.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & RsParameter.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    ElseIf CurrentCompany.udtInvParameterDet.NumberofParameter = 4 Then
                        MastList.Columns.Add("P1(" & RsParameter.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & RsParameter.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & RsParameter.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P4(" & RsParameter.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                    ElseIf CurrentCompany.udtInvParameterDet.NumberofParameter = 5 Then
                        MastList.Columns.Add("P1(" & RsParameter.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & RsParameter.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & RsParameter.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P4(" & RsParameter.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P5(" & RsParameter.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                    End If
                    ' Worked layout with material centre on, two parameters and amounts on: Date
                    ' 0, Vch No 1, Party 2, Item 3, Material Centre 4, P1 5, P2 6, Ordered 7, Adj
                    ' 8, Pending 9, Unit 10, Price 11, Amount 12. With this layout opqty is
                    ' written at index 7 and clamt at 12.
                    MastList.Columns.Add("Ordered Qty. ", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Qty. ", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty. ", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
                    If ReportFilters(8) = "Y" Then
                        MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                    End If
                    mastrectype = 12
                    ' Details view is the ListView mode that shows columns and subitems; GridLines
                    ' and FullRowSelect only change how rows look and are selected.
                    MastList.View = View.Details
                    MastList.GridLines = True
                    MastList.FullRowSelect = True
                    ' CreateFieldCustomise runs after every column exists and before rowdata is
                    ' sized, so the row buffer follows the column count as it stands after that
                    ' call.
                    Call CreateFieldCustomise("DeliveryNoteStatement", MastList)
                    ' ReDim with Columns.Count gives indices 0 through Columns.Count, one more
                    ' than there are columns; the row loop blanks only 0 through Count - 1.
                    ReDim rowdata(MastList.Columns.Count)
                    Idx = 0
                    ' The inner select groups rectype 6, vchtype 11 rows of vchitemref by item,
                    ' reference, voucher, date, bin, material centre, party and the five
                    ' parameters. Correlated subqueries add the series, names from master1 and the
                    ' quantity and amount sums. Party and item names come from the master1 column
                    ' named in ReportFilters(6), wrapped by QuoteColumnName.
                    tmpStr = "select * from(select dated,refcode,refno,duedate,itemcode,bincode,mccode,partycode,vchno,vchcode,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select " & QuoteColumnName(CStr(ReportFilters(6))) & " from master1 as m where m.code=vchitemref.partycode) as pname,(select t10 from master1 where code=vchitemref.partycode and mastertype=2) as GstNo,(select t18 from master1 where code=vchitemref.partycode and mastertype=2) as MobileNo,(select " & QuoteColumnName(CStr(ReportFilters(6))) & " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11)as mcname,(select matissrectype from tran1 as t where t.vchcode=vchitemref.vchcode) as matisstype,(select type from tran1 as t where t.vchcode=vchitemref.vchcode) as temtype,"
                    ' opqty sums Mainqty over rows with the same item, refcode and parameter
                    ' values, method 1, vchtype 11 and rectype 6, inside the report dates; it
                    ' feeds the Ordered Qty. column.
                    tmpStr = tmpStr & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype in(6) and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                    tmpStr = tmpStr & "  and ip.dated>=" & funGetDate(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & funGetDate(CDate(ReportFilters(5)), 0, False) & ""
                    tmpStr = tmpStr & " )as opqty,"
                    ' qty1 sums method 2 rows for the same item, refcode and parameters over any
                    ' nonzero vchtype. It feeds Adj. Qty., and when it is NULL because no such
                    ' rows exist it also decides which kind of Tag the row gets.
                    tmpStr = tmpStr & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(6) and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                    tmpStr = tmpStr & "  and ip.dated>=" & funGetDate(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & funGetDate(CDate(ReportFilters(5)), 0, False) & ""
                    tmpStr = tmpStr & " ) as qty1,"
                    ' clqty sums every rectype 6 row for the same item, refcode and parameters
                    ' with no method test. It is therefore the net of ordered and adjusted
                    ' quantities when adjustment rows carry the opposite sign: 100 ordered and -30
                    ' adjusted give 70 pending.
                    tmpStr = tmpStr & " (select sum(Mainqty) from vchitemref as ip where  ip.rectype in(6) and ip.itemcode=vchitemref.itemcode  and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                    tmpStr = tmpStr & "  and ip.dated>=" & funGetDate(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & funGetDate(CDate(ReportFilters(5)), 0, False) & ""
                    tmpStr = tmpStr & " ) as clqty,"
                    ' unit is the name of the master1 record whose code equals the item's v1
                    ' field.
                    tmpStr = tmpStr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    tmpStr = tmpStr & ",(select sum(amount) from vchitemref as ip where ip.vchtype=0 and ip.vchtype in(11) and ip.rectype in(6) and ip.itemcode=vchitemref.itemcode  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                    tmpStr = tmpStr & "  and ip.dated>=" & funGetDate(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & funGetDate(CDate(ReportFilters(5)), 0, False) & ""
                    tmpStr = tmpStr & " ) as opamt "
                    tmpStr = tmpStr & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype in(6) and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   and ip.refcode=vchitemref.refcode  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                    tmpStr = tmpStr & "  and ip.dated>=" & funGetDate(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & funGetDate(CDate(ReportFilters(5)), 0, False) & ""
                    tmpStr = tmpStr & " ) as amt "
                    ' clamt sums the amount of method 1 rows for the same item, refcode and
                    ' parameters in the date range. The Price column divides it by the pending
                    ' quantity, and the Amount column shows it directly.
                    tmpStr = tmpStr & ",(select sum(amount)  from vchitemref as ip where  ip.rectype in(6) and ip.itemcode=vchitemref.itemcode and ip.method=1  and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                    tmpStr = tmpStr & "  and ip.dated>=" & funGetDate(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & funGetDate(CDate(ReportFilters(5)), 0, False) & ""
                    tmpStr = tmpStr & " ) as clamt  "
                    ' Only rectype 6, vchtype 11 rows inside the date range become report rows.
                    ' The subqueries above can still reach other vchtype values for the same item
                    ' and reference.
                    tmpStr = tmpStr & "  from vchitemref where rectype in(6) and vchtype in(11) "
                    ' With the ShortDate calendar type the outer date bounds go through
                    ' ConverttoShortDate before funGetDate, while every subquery bound above uses
                    ' CDate directly.
                    If Company.CompanyMDI.Comp_CompanyDateType = CalenderType.ShortDate Then
                        tmpStr = tmpStr & "  and dated>=" & funGetDate(ConverttoShortDate(ReportFilters(4)), 0, False) & " and dated<=" & funGetDate(ConverttoShortDate(ReportFilters(5)), 0, False) & ""
                    Else
                        tmpStr = tmpStr & "  and dated>=" & funGetDate(CDate(ReportFilters(4)), 0, False) & " and dated<=" & funGetDate(CDate(ReportFilters(5)), 0, False) & ""
                    End If
                    ' Keeps only vouchers whose tran1.matissrectype equals mastrectype.
                    tmpStr = tmpStr & " and vchcode in(select vchcode from tran1 as t where t.matissrectype=" & mastrectype & ")  "
                    ' ReportFilters(0) picks the party filter. ALL adds nothing; GROUP keeps
                    ' accounts under the groups in ReportFilters(1); ONE matches ReportFilters(2)
                    ' against name or alias; SELECTED inserts TempSelectedAccount as a code list.
                    ' CATEGORY adds no condition here, though it gets a header text below.
                    If ReportFilters(0) = "ALL" Then
                        tmpStr = tmpStr
                    ElseIf ReportFilters(0) = "GROUP" Then
                        ' The text returned by ImportSelectedRecord is placed directly before -1
                        ' inside the IN list.
                        tmpStr = tmpStr & " and partycode in (select code from master1 where mastertype=2 and parentgrp in (" & DirectCast(ImportSelectedRecord(ReportFilters(1), False), String) & "-1))"
                    ElseIf ReportFilters(0) = "ONE" Then
                        ' Single quotes in the account name are doubled so the name stays inside
                        ' the SQL literal: AB's becomes AB''s.
                        tmpStr = tmpStr & " and partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(ReportFilters(2), "'", "''") & "' or alias='" & Replace(ReportFilters(2), "'", "''") & "') )"
                    ElseIf ReportFilters(0) = "SELECTED" Then
                        ' TempSelectedAccount is inserted as it stands, so it must already read as
                        ' a comma separated list of account codes.
                        tmpStr = tmpStr & " and partycode in (" & Company.CompanyMDI.TempSelectedAccount & ")"
                    End If
                    ' The text --All Series-- means no series filter. Any other text is turned
                    ' into a series code for voucher type 11, and only vouchers of that series are
                    ' kept.
                    If ReportFilters(3) = "--All Series--" Then
                        tmpStr = tmpStr
                    Else
                        tmpStr = tmpStr & " and vchcode in(select vchcode from tran1 where tran1.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(3), 11) & ")  "
                    End If

                    ' Grouping collapses repeated lines of the same item, reference and parameters
                    ' within a voucher into one report row. Ordering by dated, then vchcode, keeps
                    ' all rows of a voucher next to each other, which the k comparison in the row
                    ' loop depends on.
                    tmpStr = tmpStr & " group by itemcode,refcode,refno,vchcode,vchno,duedate,dated,bincode,mccode,partycode,para1,para2,para3,para4,para5) as v order by dated,vchcode,vchno,refcode"
                    ' Second FillHeaderFooter call; the texts written right after it take
                    ' precedence for headers 2, 4 and 5.
                    AppGlobals.FillHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
                    ' Header 2 describes the account selection; a ReportFilters(0) value outside
                    ' these five leaves whatever FillHeaderFooter put there.
                    If ReportFilters(0) = "ONE" Then
                        Lbl_Header2.Text = "Account Name : " & ReportFilters(2)
                    ElseIf ReportFilters(0) = "ALL" Then
                        Lbl_Header2.Text = "Account Name   : All"
                    ElseIf ReportFilters(0) = "GROUP" Then
                        Lbl_Header2.Text = "Account Group : " & ReportFilters(1)
                    ElseIf ReportFilters(0) = "SELECTED" Then
                        Lbl_Header2.Text = "Account Name   : Selected"
                    ElseIf ReportFilters(0) = "CATEGORY" Then
                        ' The category header reads ReportFilters(2), the same slot the ONE mode
                        ' uses for the account name.
                        Lbl_Header2.Text = "Account Category : " & ReportFilters(2)
                    End If
                    ' Header 4 shows the series text exactly as given, including --All Series--.
                    Lbl_Header4.Text = "Series Name : " & ReportFilters(3)
                    ' Header dates follow the company calendar: ConvertDateString for ShortDate,
                    ' otherwise dd-MM-yyyy, so day 5 of month 3 prints as 05-03 followed by the
                    ' four-digit year.
                    If Company.CompanyMDI.Comp_CompanyDateType = CalenderType.ShortDate Then
                        Lbl_Header5.Text = "From : " & ConvertDateString(CDate(ReportFilters(4))) & " To : " & ConvertDateString(CDate(ReportFilters(5)))
                    Else
                        Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
                    End If

                    DrData = New ADODB.Recordset
                    DrData = GetRecordSet.RunSqlQueryReturn(tmpStr, 1)
                    ' reccnt is not declared in this method, so the counter lives outside it; it
                    ' restarts at 1 for each query.
                    reccnt = 1
                    ' This While loop is nested in the parameterconfig Do loop, so Exit Do below
                    ' leaves both loops at once and skips any later parameterconfig rows.
                    While Not DrData.EOF
                        If Company.CompanyMDI.reportAbort Then
                            Exit Do
                        Else
                            ' Progress is the share of rows reached: with 40 records the 10th row
                            ' gives 10 / 40 * 100 = 25, and the last row gives 100. The Double
                            ' result is converted when assigned to the integer Value.
                            PrgressBar.Value = reccnt / DrData.RecordCount * 100
                            reccnt = reccnt + 1
                        End If
                        ' rowdata is reused for every row, so each cell is blanked first. Cells a
                        ' branch never writes, such as Price when pending quantity is zero, stay
                        ' empty.
                        For tempCntr = 0 To MastList.Columns.Count - 1
                            rowdata(tempCntr) = ""
                        Next
                        ' A vchcode different from the previous row starts a voucher, so date,
                        ' voucher number and party are shown. Otherwise the Else branch blanks
                        ' those three cells and shows only item-level data.
                        If k <> DrData.Fields("vchcode").Value Then
                            If Company.CompanyMDI.Comp_CompanyDateType = CalenderType.ShortDate Then
                                rowdata(0) = ConvertDateString(DrData.Fields("dated").Value)
                            Else
                                rowdata(0) = Format(DrData.Fields("dated").Value, "dd-MM-yyyy")
                            End If
                            Idx = 1
                            rowdata(Idx) = Trim(DrData.Fields("vchno").Value)
                            Idx = Idx + 1
                            rowdata(Idx) = DrData.Fields("pname").Value
                            Idx = Idx + 1
                            rowdata(Idx) = DrData.Fields("Iname").Value
                            Idx = Idx + 1
                            ' The material centre cell is written only when its column exists. A
                            ' NULL mcname, where no type 11 master matched, becomes an empty cell
                            ' so Idx still advances exactly once.
                            If ReportFilters(7) = "Y" Then
                                If IsDBNull(DrData.Fields("mcname").Value) Then
                                    rowdata(Idx) = ""
                                    Idx = Idx + 1
                                Else
                                    rowdata(Idx) = DrData.Fields("mcname").Value
                                    Idx = Idx + 1
                                End If
                            End If

                            ' Parameter codes para1 to para5 become names through
                            ' MasterParameterCode2Name, one cell per configured parameter,
                            ' mirroring the columns added above.
                            If CurrentCompany.udtInvParameterDet.NumberofParameter = 1 Then
                                rowdata(Idx) = MasterData.MasterParameterCode2Name(DrData.Fields("para1").Value)
                                Idx = Idx + 1
                            ElseIf CurrentCompany.udtInvParameterDet.NumberofParameter = 2 Then
                                rowdata(Idx) = MasterData.MasterParameterCode2Name(DrData.Fields("para1").Value)
                                Idx = Idx + 1
                                rowdata(Idx) = MasterData.MasterParameterCode2Name(DrData.Fields("para2").Value)
                                Idx = Idx + 1
                            ElseIf CurrentCompany.udtInvParameterDet.NumberofParameter = 3 Then
                                rowdata(Idx) = MasterData.MasterParameterCode2Name(DrData.Fields("para1").Value)
                                Idx = Idx + 1
                                rowdata(Idx) = MasterData.MasterParameterCode2Name(DrData.Fields("para2").Value)
                                Idx = Idx + 1
                                rowdata(Idx) = MasterData.MasterParameterCode2Name(DrData.Fields("para3").Value)
                                Idx = Idx + 1
                            ElseIf CurrentCompany.udtInvParameterDet.NumberofParameter = 4 Then
                                rowdata(Idx) = MasterData.MasterParameterCode2Name(DrData.Fields("para1").Value)
                                Idx = Idx + 1
                                rowdata(Idx) = MasterData.MasterParameterCode2Name(DrData.Fields("para2").Value)
                                Idx = Idx + 1
                                rowdata(Idx) = MasterData.MasterParameterCode2Name(DrData.Fields("para3").Value)
                                Idx = Idx + 1
                                rowdata(Idx) = MasterData.MasterParameterCode2Name(DrData.Fields("para4").Value)
                                Idx = Idx + 1
                            ElseIf CurrentCompany.udtInvParameterDet.NumberofParameter = 5 Then
                                rowdata(Idx) = MasterData.MasterParameterCode2Name(DrData.Fields("para1").Value)
                                Idx = Idx + 1
                                rowdata(Idx) = MasterData.MasterParameterCode2Name(DrData.Fields("para2").Value)
                                Idx = Idx + 1
                                rowdata(Idx) = MasterData.MasterParameterCode2Name(DrData.Fields("para3").Value)
                                Idx = Idx + 1
                                rowdata(Idx) = MasterData.MasterParameterCode2Name(DrData.Fields("para4").Value)
                                Idx = Idx + 1
                                rowdata(Idx) = MasterData.MasterParameterCode2Name(DrData.Fields("para5").Value)
                                Idx = Idx + 1
                            End If

                            ' Idx now points at Ordered Qty. A total slot that is empty or only
                            ' spaces is first set to 0 so CDbl can read it; then the row value is
                            ' added and the sum rounded to 2 places.
                            rowdata(Idx) = ConvertToString(DrData.Fields("opqty").Value, CurrentCompany.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(Idx))) = 0 Then Throw_Total_Footer(Idx) = 0
                            Throw_Total_Footer(Idx) = Math.Round(CDbl(Throw_Total_Footer(Idx)) + CDbl(DrData.Fields("opqty").Value), 2)
                            Idx = Idx + 1

                            ' Adj. Qty. is shown and totaled as a positive number whatever its
                            ' stored sign: a qty1 of -30 displays 30 and adds 30. A NULL qty1
                            ' leaves the cell blank and the total unchanged.
                            If Not IsDBNull(DrData.Fields("qty1").Value) Then
                                If DrData.Fields("qty1").Value > 0 Then
                                    rowdata(Idx) = ConvertToString(DrData.Fields("qty1").Value, CurrentCompany.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(Idx))) = 0 Then Throw_Total_Footer(Idx) = 0
                                    Throw_Total_Footer(Idx) = Math.Round(CDbl(Throw_Total_Footer(Idx)) + CDbl(DrData.Fields("qty1").Value), 2)
                                    Idx = Idx + 1
                                Else
                                    ' A qty1 of exactly 0 also lands in this branch; multiplying
                                    ' by -1 still gives 0.
                                    rowdata(Idx) = ConvertToString(DrData.Fields("qty1").Value * -1, CurrentCompany.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(Idx))) = 0 Then Throw_Total_Footer(Idx) = 0
                                    Throw_Total_Footer(Idx) = Math.Round(CDbl(Throw_Total_Footer(Idx)) + CDbl(DrData.Fields("qty1").Value * -1), 2)
                                    Idx = Idx + 1
                                End If
                            Else
                                rowdata(Idx) = ""
                                Idx = Idx + 1
                            End If

                            ' Pending Qty. drops the sign the same way, and Unit always follows
                            ' it. With amounts on, Price is clamt divided by the pending quantity,
                            ' rounded to 2 places.
                            If DrData.Fields("clqty").Value >= 0 Then
                                rowdata(Idx) = ConvertToString(DrData.Fields("clqty").Value, CurrentCompany.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(Idx))) = 0 Then Throw_Total_Footer(Idx) = 0
                                Throw_Total_Footer(Idx) = Math.Round(CDbl(Throw_Total_Footer(Idx)) + CDbl(DrData.Fields("clqty").Value), 2)
                                Idx = Idx + 1

                                rowdata(Idx) = DrData.Fields("unit").Value
                                Idx = Idx + 1
                                If ReportFilters(8) = "Y" Then
                                    ' The zero test avoids a division by zero: with clqty 0 the
                                    ' Price cell keeps the blank set at the start of the row, and
                                    ' Idx still advances so Amount lands in its own column.
                                    If DrData.Fields("clqty").Value <> 0 Then rowdata(Idx) = Math.Round(DrData.Fields("clamt").Value / (DrData.Fields("clqty").Value), 2)
                                    Idx = Idx + 1
                                End If
                            Else
                                ' Since the sign is flipped in both the cell and the total, the
                                ' footer sums magnitudes: pending values of 70 and -20 on two rows
                                ' total 90.
                                rowdata(Idx) = ConvertToString(DrData.Fields("clqty").Value * -1, CurrentCompany.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(Idx))) = 0 Then Throw_Total_Footer(Idx) = 0
                                Throw_Total_Footer(Idx) = Math.Round(CDbl(Throw_Total_Footer(Idx)) + CDbl(DrData.Fields("clqty").Value * -1), 2)
                                Idx = Idx + 1
                                rowdata(Idx) = DrData.Fields("unit").Value
                                Idx = Idx + 1
                                If ReportFilters(8) = "Y" Then
                                    ' Here clqty is negative, so dividing by clqty * -1 gives a
                                    ' positive price: clamt 500 with clqty -20 gives 25.
                                    rowdata(Idx) = Math.Round(DrData.Fields("clamt").Value / (DrData.Fields("clqty").Value * -1), 2)
                                    Idx = Idx + 1
                                End If
                            End If

                            If ReportFilters(8) = "Y" Then
                                ' Amount shows clamt rounded to the company's currency decimal
                                ' places, while its footer total is rounded to 2 places.
                                rowdata(Idx) = Math.Round(DrData.Fields("clamt").Value, CurrCompany.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(Idx))) = 0 Then Throw_Total_Footer(Idx) = 0
                                Throw_Total_Footer(Idx) = Math.Round(CDbl(Throw_Total_Footer(Idx)) + CDbl(DrData.Fields("clamt").Value), 2)
                                Idx = Idx + 1
                            End If

                            lstitem = New ListViewItem(rowdata)
                            ' When qty1 is not NULL, the Tag is a semicolon list of 16 fields,
                            ' each followed by a semicolon. The fields are
                            ' DeliveryNoteStatementParadet, party, item, material centre flag and
                            ' name, refcode, both report dates, the name column, Main, the amount
                            ' flag and para1 to para5. When qty1 is NULL, the Tag holds only
                            ' vchcode and series.
                            If Not IsDBNull(DrData.Fields("qty1").Value) Then
                                If ReportFilters(7) = "N" Then
                                    ' With the material centre off, the fourth field is N and the
                                    ' fifth is empty, so both Tag forms keep the same field
                                    ' positions.
                                    lstitem.Tag = "DeliveryNoteStatementParadet" & ";" & DrData.Fields("pname").Value & ";" & DrData.Fields("Iname").Value & ";" & "N" & ";" & "" & ";" & DrData.Fields("refcode").Value & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & "Main" & ";" & ReportFilters(8) & ";" & DrData.Fields("para1").Value & ";" & DrData.Fields("para2").Value & ";" & DrData.Fields("para3").Value & ";" & DrData.Fields("para4").Value & ";" & DrData.Fields("para5").Value & ";"
                                Else
                                    lstitem.Tag = "DeliveryNoteStatementParadet" & ";" & DrData.Fields("pname").Value & ";" & DrData.Fields("Iname").Value & ";" & "Y" & ";" & DrData.Fields("mcname").Value & ";" & DrData.Fields("refcode").Value & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & "Main" & ";" & ReportFilters(8) & ";" & DrData.Fields("para1").Value & ";" & DrData.Fields("para2").Value & ";" & DrData.Fields("para3").Value & ";" & DrData.Fields("para4").Value & ";" & DrData.Fields("para5").Value & ";"
                                End If

                            Else
                                lstitem.Tag = DrData.Fields("Vchcode").Value & ";" & DrData.Fields("series").Value & ";"
                            End If
                            MastList.Items.Add(lstitem)
                        Else
                            ' Continuation row of the same voucher: date, voucher number and party
                            ' are blanked so they print once per voucher, while item, material
                            ' centre, parameters and quantities are filled as on a first row.
                            rowdata(0) = ""
                            Idx = 1
                            rowdata(Idx) = ""
                            Idx = Idx + 1
                            rowdata(Idx) = ""
                            Idx = Idx + 1
                            rowdata(Idx) = DrData.Fields("Iname").Value
                            Idx = Idx + 1
                            If ReportFilters(7) = "Y" Then
                                If IsDBNull(DrData.Fields("mcname").Value) Then
                                    rowdata(Idx) = ""
                                    Idx = Idx + 1
                                Else
                                    rowdata(Idx) = DrData.Fields("mcname").Value
                                    Idx = Idx + 1
                                End If
                            End If
                            If CurrentCompany.udtInvParameterDet.NumberofParameter = 1 Then
                                rowdata(Idx) = MasterData.MasterParameterCode2Name(DrData.Fields("para1").Value)
                                Idx = Idx + 1
                            ElseIf CurrentCompany.udtInvParameterDet.NumberofParameter = 2 Then
                                rowdata(Idx) = MasterData.MasterParameterCode2Name(DrData.Fields("para1").Value)
                                Idx = Idx + 1
                                rowdata(Idx) = MasterData.MasterParameterCode2Name(DrData.Fields("para2").Value)
                                Idx = Idx + 1
                            ElseIf CurrentCompany.udtInvParameterDet.NumberofParameter = 3 Then
                                rowdata(Idx) = MasterData.MasterParameterCode2Name(DrData.Fields("para1").Value)
                                Idx = Idx + 1
                                rowdata(Idx) = MasterData.MasterParameterCode2Name(DrData.Fields("para2").Value)
                                Idx = Idx + 1
                                rowdata(Idx) = MasterData.MasterParameterCode2Name(DrData.Fields("para3").Value)
                                Idx = Idx + 1
                            ElseIf CurrentCompany.udtInvParameterDet.NumberofParameter = 4 Then
                                rowdata(Idx) = MasterData.MasterParameterCode2Name(DrData.Fields("para1").Value)
                                Idx = Idx + 1
                                rowdata(Idx) = MasterData.MasterParameterCode2Name(DrData.Fields("para2").Value)
                                Idx = Idx + 1
                                rowdata(Idx) = MasterData.MasterParameterCode2Name(DrData.Fields("para3").Value)
                                Idx = Idx + 1
                                rowdata(Idx) = MasterData.MasterParameterCode2Name(DrData.Fields("para4").Value)
                                Idx = Idx + 1
                            ElseIf CurrentCompany.udtInvParameterDet.NumberofParameter = 5 Then
                                rowdata(Idx) = MasterData.MasterParameterCode2Name(DrData.Fields("para1").Value)
                                Idx = Idx + 1
                                rowdata(Idx) = MasterData.MasterParameterCode2Name(DrData.Fields("para2").Value)
                                Idx = Idx + 1
                                rowdata(Idx) = MasterData.MasterParameterCode2Name(DrData.Fields("para3").Value)
                                Idx = Idx + 1
                                rowdata(Idx) = MasterData.MasterParameterCode2Name(DrData.Fields("para4").Value)
                                Idx = Idx + 1
                                rowdata(Idx) = MasterData.MasterParameterCode2Name(DrData.Fields("para5").Value)
                                Idx = Idx + 1
                            End If
                            ' Continuation rows add to the same footer totals as first rows, so
                            ' each report row counts once in each total.
                            rowdata(Idx) = ConvertToString(DrData.Fields("opqty").Value, CurrentCompany.QtyDecimal)

                            If Len(Trim(Throw_Total_Footer(Idx))) = 0 Then Throw_Total_Footer(Idx) = 0
                            Throw_Total_Footer(Idx) = Math.Round(CDbl(Throw_Total_Footer(Idx)) + CDbl(DrData.Fields("opqty").Value), 2)
                            Idx = Idx + 1
                            If Not IsDBNull(DrData.Fields("qty1").Value) Then
                                If DrData.Fields("qty1").Value > 0 Then
                                    rowdata(Idx) = ConvertToString(DrData.Fields("qty1").Value, CurrentCompany.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(Idx))) = 0 Then Throw_Total_Footer(Idx) = 0
                                    Throw_Total_Footer(Idx) = Math.Round(CDbl(Throw_Total_Footer(Idx)) + CDbl(DrData.Fields("qty1").Value), 2)
                                    Idx = Idx + 1
                                Else
                                    rowdata(Idx) = ConvertToString(DrData.Fields("qty1").Value * -1, CurrentCompany.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(Idx))) = 0 Then Throw_Total_Footer(Idx) = 0
                                    Throw_Total_Footer(Idx) = Math.Round(CDbl(Throw_Total_Footer(Idx)) + CDbl(DrData.Fields("qty1").Value * -1), 2)
                                    Idx = Idx + 1
                                End If
                            Else
                                rowdata(Idx) = ""
                                Idx = Idx + 1
                            End If

                            If DrData.Fields("clqty").Value >= 0 Then
                                rowdata(Idx) = ConvertToString(DrData.Fields("clqty").Value, CurrentCompany.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(Idx))) = 0 Then Throw_Total_Footer(Idx) = 0
                                Throw_Total_Footer(Idx) = Math.Round(CDbl(Throw_Total_Footer(Idx)) + CDbl(DrData.Fields("clqty").Value), 2)
                                Idx = Idx + 1

                                rowdata(Idx) = DrData.Fields("unit").Value

                                Idx = Idx + 1
                                If ReportFilters(8) = "Y" Then
                                    If DrData.Fields("clqty").Value <> 0 Then rowdata(Idx) = Math.Round(DrData.Fields("clamt").Value / (DrData.Fields("clqty").Value), 2)
                                    Idx = Idx + 1
                                End If
                            Else
                                rowdata(Idx) = ConvertToString(DrData.Fields("clqty").Value * -1, CurrentCompany.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(Idx))) = 0 Then Throw_Total_Footer(Idx) = 0
                                Throw_Total_Footer(Idx) = Math.Round(CDbl(Throw_Total_Footer(Idx)) + CDbl(DrData.Fields("clqty").Value * -1), 2)
                                Idx = Idx + 1
                                rowdata(Idx) = DrData.Fields("unit").Value
                                Idx = Idx + 1
                                If ReportFilters(8) = "Y" Then
                                    rowdata(Idx) = Math.Round(DrData.Fields("clamt").Value / (DrData.Fields("clqty").Value * -1), 2)
                                    Idx = Idx + 1
                                End If
                            End If

                            If ReportFilters(8) = "Y" Then
                                rowdata(Idx) = Math.Round(DrData.Fields("clamt").Value, CurrCompany.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(Idx))) = 0 Then Throw_Total_Footer(Idx) = 0
                                Throw_Total_Footer(Idx) = Math.Round(CDbl(Throw_Total_Footer(Idx)) + CDbl(DrData.Fields("clamt").Value), 2)
                                Idx = Idx + 1
                            End If

                            ' Tags are built exactly as for first rows, so every line carries its
                            ' own refcode and parameter values.
                            lstitem = New ListViewItem(rowdata)
                            If Not IsDBNull(DrData.Fields("qty1").Value) Then
                                If ReportFilters(7) = "N" Then
                                    lstitem.Tag = "DeliveryNoteStatementParadet" & ";" & DrData.Fields("pname").Value & ";" & DrData.Fields("Iname").Value & ";" & "N" & ";" & "" & ";" & DrData.Fields("refcode").Value & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & "Main" & ";" & ReportFilters(8) & ";" & DrData.Fields("para1").Value & ";" & DrData.Fields("para2").Value & ";" & DrData.Fields("para3").Value & ";" & DrData.Fields("para4").Value & ";" & DrData.Fields("para5").Value & ";"
                                Else
                                    lstitem.Tag = "DeliveryNoteStatementParadet" & ";" & DrData.Fields("pname").Value & ";" & DrData.Fields("Iname").Value & ";" & "Y" & ";" & DrData.Fields("mcname").Value & ";" & DrData.Fields("refcode").Value & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & "Main" & ";" & ReportFilters(8) & ";" & DrData.Fields("para1").Value & ";" & DrData.Fields("para2").Value & ";" & DrData.Fields("para3").Value & ";" & DrData.Fields("para4").Value & ";" & DrData.Fields("para5").Value & ";"
                                End If

                            Else
                                lstitem.Tag = DrData.Fields("Vchcode").Value & ";" & DrData.Fields("series").Value & ";"
                            End If
                            MastList.Items.Add(lstitem)
                        End If
                        ' k is updated only after the row has been added, so the next record is
                        ' compared with this one; MoveNext then advances the recordset whose EOF
                        ' ends the loop.
                        k = DrData.Fields("vchcode").Value : DrData.MoveNext()
                    End While
                    ' Moves to the next parameterconfig row; the column setup, query and row loop
                    ' above then run again for it.
                    RsParameter.MoveNext()
                Loop
            Else
                ' Variant without parameter columns: the same layout minus P1 to P5. With material
                ' centre and amounts on, the columns are Date 0, Vch No 1, Party 2, Item 3,
                ' Material Centre 4, Ordered 5, Adj 6, Pending 7, Unit 8, Price 9, Amount 10.
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
                MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
                MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
                End If

                MastList.Columns.Add("Ordered Qty. ", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty. ", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty. ", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
                If ReportFilters(8) = "Y" Then
                    MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
                mastrectype = 12
                MastList.View = View.Details
                MastList.GridLines = True
                MastList.FullRowSelect = True
                ' As in the other variant, the customise call comes after the columns and before
                ' rowdata is sized from the column count.
                Call CreateFieldCustomise("DeliveryNoteStatement", MastList)
                ReDim rowdata(MastList.Columns.Count)
                Idx = 0

                tmpStr = "select * from(select dated,refcode,refno,duedate,itemcode,bincode,mccode,partycode,vchno,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select " & QuoteColumnName(CStr(ReportFilters(6))) & " from master1 as m where m.code=vchitemref.partycode) as pname,(select t10 from master1 where code=vchitemref.partycode and mastertype=2) as GstNo,(select t18 from master1 where code=vchitemref.partycode and mastertype=2) as MobileNo,(select " & QuoteColumnName(CStr(ReportFilters(6))) & " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11)as mcname,(select matissrectype from tran1 as t where t.vchcode=vchitemref.vchcode) as matisstype,(select type from tran1 as t where t.vchcode=vchitemref.vchcode) as temtype,"
                ' Here opqty, qty1 and clqty match only item and refcode, with no date range and
                ' no parameter test, so they cover every matching vchitemref row of that item and
                ' reference.
                tmpStr = tmpStr & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype in(6) and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=1)as opqty,"
                tmpStr = tmpStr & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(6) and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2) as qty1,"
                tmpStr = tmpStr & " (select sum(Mainqty) from vchitemref as ip where  ip.rectype in(6) and ip.itemcode=vchitemref.itemcode  and ip.refcode=vchitemref.refcode) as clqty,"
                tmpStr = tmpStr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                ' opamt here has neither a refcode nor a date condition.
                tmpStr = tmpStr & ",(select sum(amount) from vchitemref as ip where ip.vchtype=0 and ip.vchtype in(11) and ip.rectype in(6) and ip.itemcode=vchitemref.itemcode  ) as opamt "
                tmpStr = tmpStr & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype in(6) and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   and ip.refcode=vchitemref.refcode ) as amt "
                ' clamt here sums method 1 amounts for the item and refcode over all dates.
                tmpStr = tmpStr & ",(select sum(amount)  from vchitemref as ip where  ip.rectype in(6) and ip.itemcode=vchitemref.itemcode and ip.method=1  and ip.refcode=vchitemref.refcode) as clamt  "
                tmpStr = tmpStr & "  from vchitemref where rectype in(6) and vchtype in(11) "
                ' The outer date filter in this variant always goes through CDate and funGetDate,
                ' with no ShortDate conversion.
                tmpStr = tmpStr & "  and dated>=" & funGetDate(CDate(ReportFilters(4)), 0, False) & " and dated<=" & funGetDate(CDate(ReportFilters(5)), 0, False) & ""
                ' Same voucher type filter as the parameter variant.
                tmpStr = tmpStr & " and vchcode in(select vchcode from tran1 as t where t.matissrectype=" & mastrectype & ")  "
                If ReportFilters(0) = "ALL" Then
                    tmpStr = tmpStr
                ElseIf ReportFilters(0) = "GROUP" Then
                    tmpStr = tmpStr & " and partycode in (select code from master1 where mastertype=2 and parentgrp in (" & DirectCast(ImportSelectedRecord(ReportFilters(1), False), String) & "-1))"
                ElseIf ReportFilters(0) = "ONE" Then
                    tmpStr = tmpStr & " and partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(ReportFilters(2), "'", "''") & "' or alias='" & Replace(ReportFilters(2), "'", "''") & "') )"
                ElseIf ReportFilters(0) = "SELECTED" Then
                    tmpStr = tmpStr & " and partycode in (" & Company.CompanyMDI.TempSelectedAccount & ")"
                End If
                If ReportFilters(3) = "--All Series--" Then
                    tmpStr = tmpStr
                Else
                    ' Series filter resolved by name to a type 11 series code, as in the parameter
                    ' variant.
                    tmpStr = tmpStr & " and vchcode in(select vchcode from tran1 where tran1.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(3), 11) & ")  "
                End If

                ' The group list has no parameter columns, so lines of one item and reference that
                ' differ only in parameters merge into one row.
                tmpStr = tmpStr & " group by itemcode,refcode,refno,vchcode,vchno,duedate,dated,bincode,mccode,partycode) as v order by dated,vchcode,vchno,refcode"

                ' Refills labels and totals after the query text is ready; the header texts below
                ' then replace labels 2, 4 and 5.
                AppGlobals.FillHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
                If ReportFilters(0) = "ONE" Then
                    Lbl_Header2.Text = "Account Name : " & ReportFilters(2)
                ElseIf ReportFilters(0) = "ALL" Then
                    Lbl_Header2.Text = "Account Name   : All"
                ElseIf ReportFilters(0) = "GROUP" Then
                    Lbl_Header2.Text = "Account Group : " & ReportFilters(1)
                ElseIf ReportFilters(0) = "SELECTED" Then
                    Lbl_Header2.Text = "Account Name   : Selected"
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    Lbl_Header2.Text = "Account Category : " & ReportFilters(2)
                End If
                Lbl_Header4.Text = "Series Name : " & ReportFilters(3)
                If Company.CompanyMDI.Comp_CompanyDateType = CalenderType.ShortDate Then
                    Lbl_Header5.Text = "From : " & ConvertDateString(CDate(ReportFilters(4))) & " To : " & ConvertDateString(CDate(ReportFilters(5)))
                Else
                    Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
                End If

                DrData = New ADODB.Recordset
                DrData = GetRecordSet.RunSqlQueryReturn(tmpStr, 1)
                reccnt = 1
                ' Here the row loop is itself the Do loop, so Exit Do on a stop request ends only
                ' this loop and control reaches the common exit code.
                Do While Not DrData.EOF
                    If Company.CompanyMDI.reportAbort Then
                        Exit Do
                    Else
                        ' Same progress share as the parameter variant, from reccnt over
                        ' RecordCount.
                        PrgressBar.Value = reccnt / DrData.RecordCount * 100
                        reccnt = reccnt + 1
                    End If
                    For tempCntr = 0 To MastList.Columns.Count - 1
                        rowdata(tempCntr) = ""
                    Next
                    ' Because vchcode is the second sort key, date, voucher number and party
                    ' appear only on the first line of each voucher.
                    If k <> DrData.Fields("vchcode").Value Then
                        If Company.CompanyMDI.Comp_CompanyDateType = CalenderType.ShortDate Then
                            rowdata(0) = ConvertDateString(DrData.Fields("dated").Value)
                        Else
                            rowdata(0) = Format(DrData.Fields("dated").Value, "dd-MM-yyyy")
                        End If


                        Idx = 1
                        rowdata(Idx) = Trim(DrData.Fields("vchno").Value)
                        Idx = Idx + 1
                        rowdata(Idx) = DrData.Fields("pname").Value
                        Idx = Idx + 1
                        rowdata(Idx) = DrData.Fields("Iname").Value
                        Idx = Idx + 1
                        If ReportFilters(7) = "Y" Then
                            If IsDBNull(DrData.Fields("mcname").Value) Then
                                rowdata(Idx) = ""
                                Idx = Idx + 1
                            Else
                                rowdata(Idx) = DrData.Fields("mcname").Value
                                Idx = Idx + 1
                            End If
                        End If

                        ' Without parameter columns Ordered Qty. follows Item Details or Material
                        ' Centre directly, so Idx here is 4, or 5 with the material centre on.
                        rowdata(Idx) = ConvertToString(DrData.Fields("opqty").Value, CurrentCompany.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(Idx))) = 0 Then Throw_Total_Footer(Idx) = 0
                        Throw_Total_Footer(Idx) = Math.Round(CDbl(Throw_Total_Footer(Idx)) + CDbl(DrData.Fields("opqty").Value), 2)
                        Idx = Idx + 1

                        If Not IsDBNull(DrData.Fields("qty1").Value) Then
                            If DrData.Fields("qty1").Value > 0 Then
                                rowdata(Idx) = ConvertToString(DrData.Fields("qty1").Value, CurrentCompany.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(Idx))) = 0 Then Throw_Total_Footer(Idx) = 0
                                Throw_Total_Footer(Idx) = Math.Round(CDbl(Throw_Total_Footer(Idx)) + CDbl(DrData.Fields("qty1").Value), 2)
                                Idx = Idx + 1
                            Else
                                rowdata(Idx) = ConvertToString(DrData.Fields("qty1").Value * -1, CurrentCompany.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(Idx))) = 0 Then Throw_Total_Footer(Idx) = 0
                                Throw_Total_Footer(Idx) = Math.Round(CDbl(Throw_Total_Footer(Idx)) + CDbl(DrData.Fields("qty1").Value * -1), 2)
                                Idx = Idx + 1
                            End If
                        Else
                            rowdata(Idx) = ""
                            Idx = Idx + 1
                        End If
                        ' Same sign handling as the parameter variant: a negative pending quantity
                        ' is shown and totaled as its magnitude.
                        If DrData.Fields("clqty").Value >= 0 Then
                            rowdata(Idx) = ConvertToString(DrData.Fields("clqty").Value, CurrentCompany.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(Idx))) = 0 Then Throw_Total_Footer(Idx) = 0
                            Throw_Total_Footer(Idx) = Math.Round(CDbl(Throw_Total_Footer(Idx)) + CDbl(DrData.Fields("clqty").Value), 2)
                            Idx = Idx + 1

                            rowdata(Idx) = DrData.Fields("unit").Value
                            Idx = Idx + 1
                            If ReportFilters(8) = "Y" Then
                                ' Guarded division, as above; with clqty 0 the Price cell stays
                                ' blank.
                                If DrData.Fields("clqty").Value <> 0 Then rowdata(Idx) = Math.Round(DrData.Fields("clamt").Value / (DrData.Fields("clqty").Value), 2)
                                Idx = Idx + 1
                            End If
                        Else
                            rowdata(Idx) = ConvertToString(DrData.Fields("clqty").Value * -1, CurrentCompany.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(Idx))) = 0 Then Throw_Total_Footer(Idx) = 0
                            Throw_Total_Footer(Idx) = Math.Round(CDbl(Throw_Total_Footer(Idx)) + CDbl(DrData.Fields("clqty").Value * -1), 2)
                            Idx = Idx + 1
                            rowdata(Idx) = DrData.Fields("unit").Value
                            Idx = Idx + 1
                            If ReportFilters(8) = "Y" Then
                                ' clqty is negative in this branch, so the divisor is positive and
                                ' so is the price.
                                rowdata(Idx) = Math.Round(DrData.Fields("clamt").Value / (DrData.Fields("clqty").Value * -1), 2)
                                Idx = Idx + 1
                            End If
                        End If
                        If ReportFilters(8) = "Y" Then
                            ' Amount cell rounded to currency places; its total to 2 places.
                            rowdata(Idx) = Math.Round(DrData.Fields("clamt").Value, CurrCompany.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(Idx))) = 0 Then Throw_Total_Footer(Idx) = 0
                            Throw_Total_Footer(Idx) = Math.Round(CDbl(Throw_Total_Footer(Idx)) + CDbl(DrData.Fields("clamt").Value), 2)
                            Idx = Idx + 1
                        End If

                        lstitem = New ListViewItem(rowdata)
                        If Not IsDBNull(DrData.Fields("qty1").Value) Then
                            If ReportFilters(7) = "N" Then
                                ' In this variant the Tag starts with DeliveryNoteStatementdet and
                                ' stops after the amount flag: 11 fields, with no parameter
                                ' values.
                                lstitem.Tag = "DeliveryNoteStatementdet" & ";" & DrData.Fields("pname").Value & ";" & DrData.Fields("Iname").Value & ";" & "N" & ";" & "" & ";" & DrData.Fields("refcode").Value & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & "Main" & ";" & ReportFilters(8) & ";"

                            Else
                                lstitem.Tag = "DeliveryNoteStatementdet" & ";" & DrData.Fields("pname").Value & ";" & DrData.Fields("Iname").Value & ";" & "Y" & ";" & DrData.Fields("mcname").Value & ";" & DrData.Fields("refcode").Value & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & "Main" & ";" & ReportFilters(8) & ";"
                            End If
                        Else
                            ' A NULL qty1 gives the short vchcode and series form, as in the other
                            ' variant.
                            lstitem.Tag = DrData.Fields("Vchcode").Value & ";" & DrData.Fields("series").Value & ";"
                        End If
                        MastList.Items.Add(lstitem)
                    Else
                        ' Continuation line: the first three cells stay blank and only item-level
                        ' data is filled.
                        rowdata(0) = ""
                        Idx = 1
                        rowdata(Idx) = ""
                        Idx = Idx + 1
                        rowdata(Idx) = ""
                        Idx = Idx + 1
                        rowdata(Idx) = DrData.Fields("Iname").Value
                        Idx = Idx + 1
                        If ReportFilters(7) = "Y" Then
                            If IsDBNull(DrData.Fields("mcname").Value) Then
                                rowdata(Idx) = ""
                                Idx = Idx + 1
                            Else
                                rowdata(Idx) = DrData.Fields("mcname").Value
                                Idx = Idx + 1
                            End If
                        End If

                        ' Continuation rows add to the same column totals as first rows.
                        rowdata(Idx) = ConvertToString(DrData.Fields("opqty").Value, CurrentCompany.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(Idx))) = 0 Then Throw_Total_Footer(Idx) = 0
                        Throw_Total_Footer(Idx) = Math.Round(CDbl(Throw_Total_Footer(Idx)) + CDbl(DrData.Fields("opqty").Value), 2)
                        Idx = Idx + 1
                        If Not IsDBNull(DrData.Fields("qty1").Value) Then
                            If DrData.Fields("qty1").Value > 0 Then
                                rowdata(Idx) = ConvertToString(DrData.Fields("qty1").Value, CurrentCompany.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(Idx))) = 0 Then Throw_Total_Footer(Idx) = 0
                                Throw_Total_Footer(Idx) = Math.Round(CDbl(Throw_Total_Footer(Idx)) + CDbl(DrData.Fields("qty1").Value), 2)
                                Idx = Idx + 1
                            Else
                                rowdata(Idx) = ConvertToString(DrData.Fields("qty1").Value * -1, CurrentCompany.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(Idx))) = 0 Then Throw_Total_Footer(Idx) = 0
                                Throw_Total_Footer(Idx) = Math.Round(CDbl(Throw_Total_Footer(Idx)) + CDbl(DrData.Fields("qty1").Value * -1), 2)
                                Idx = Idx + 1
                            End If

                        Else
                            rowdata(Idx) = ""
                            Idx = Idx + 1
                        End If
                        If DrData.Fields("clqty").Value >= 0 Then
                            rowdata(Idx) = ConvertToString(DrData.Fields("clqty").Value, CurrentCompany.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(Idx))) = 0 Then Throw_Total_Footer(Idx) = 0
                            Throw_Total_Footer(Idx) = Math.Round(CDbl(Throw_Total_Footer(Idx)) + CDbl(DrData.Fields("clqty").Value), 2)
                            Idx = Idx + 1

                            rowdata(Idx) = DrData.Fields("unit").Value
                            Idx = Idx + 1
                            If ReportFilters(8) = "Y" Then
                                If DrData.Fields("clqty").Value <> 0 Then rowdata(Idx) = Math.Round(DrData.Fields("clamt").Value / (DrData.Fields("clqty").Value), 2)
                                Idx = Idx + 1
                            End If
                        Else
                            rowdata(Idx) = ConvertToString(DrData.Fields("clqty").Value * -1, CurrentCompany.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(Idx))) = 0 Then Throw_Total_Footer(Idx) = 0
                            Throw_Total_Footer(Idx) = Math.Round(CDbl(Throw_Total_Footer(Idx)) + CDbl(DrData.Fields("clqty").Value * -1), 2)
                            Idx = Idx + 1
                            rowdata(Idx) = DrData.Fields("unit").Value
                            Idx = Idx + 1
                            If ReportFilters(8) = "Y" Then
                                rowdata(Idx) = Math.Round(DrData.Fields("clamt").Value / (DrData.Fields("clqty").Value * -1), 2)
                                Idx = Idx + 1
                            End If
                        End If
                        If ReportFilters(8) = "Y" Then
                            rowdata(Idx) = Math.Round(DrData.Fields("clamt").Value, CurrCompany.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(Idx))) = 0 Then Throw_Total_Footer(Idx) = 0
                            Throw_Total_Footer(Idx) = Math.Round(CDbl(Throw_Total_Footer(Idx)) + CDbl(DrData.Fields("clamt").Value), 2)
                            Idx = Idx + 1
                        End If
                        lstitem = New ListViewItem(rowdata)
                        If Not IsDBNull(DrData.Fields("qty1").Value) Then
                            If ReportFilters(7) = "N" Then
                                lstitem.Tag = "DeliveryNoteStatementdet" & ";" & DrData.Fields("pname").Value & ";" & DrData.Fields("Iname").Value & ";" & "N" & ";" & "" & ";" & DrData.Fields("refcode").Value & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & "Main" & ";" & ReportFilters(8) & ";"
                            Else
                                lstitem.Tag = "DeliveryNoteStatementdet" & ";" & DrData.Fields("pname").Value & ";" & DrData.Fields("Iname").Value & ";" & "Y" & ";" & DrData.Fields("mcname").Value & ";" & DrData.Fields("refcode").Value & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & "Main" & ";" & ReportFilters(8) & ";"
                            End If
                        Else
                            lstitem.Tag = DrData.Fields("Vchcode").Value & ";" & DrData.Fields("series").Value & ";"
                        End If
                        MastList.Items.Add(lstitem)
                    End If
                    ' Remember this voucher for the next comparison, then advance the recordset.
                    k = DrData.Fields("vchcode").Value : DrData.MoveNext()
                Loop

            End If
        End If
        ' Common exit for every path, including the stop request: reportAbort and tmpentercnt
        ' become True, the progress bar is hidden, and DoEvents lets the form repaint before
        ' returning. Because reportAbort is left True, the row loops of a later call stop on their
        ' first record unless it has been set back to False before then.
        Company.CompanyMDI.tmpentercnt = True
        Company.CompanyMDI.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Returns the name in brackets with any embedded closing bracket doubled, so Jet SQL reads it
    ''' as one identifier (a double-quoted name would be a text literal). Example: ab]c becomes [ab]]c].
    ''' </summary>
    Private Function QuoteColumnName(ByVal columnName As String) As String
        ' Used on ReportFilters(6) so the party and item name subqueries read the master1 column
        ' the caller chose.
        Return "[" & Replace(columnName, "]", "]]") & "]"
    End Function


End Class
