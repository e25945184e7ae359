' Builds the detailed purchase-return challan statement in a ListView. It first lays out columns
' according to the material-centre and price flags in ReportFilters. It then composes one SQL text
' that unions method=1 rows with the method=2 rows of a single refcode, runs it through
' QueryExecutor, and turns each record into a row whose quantity lands in the Challan or the Adj.
' column by its sign. Column totals build up in Throw_Total_Footer, indexed by column, as rows are
' added. Every exit sets the global reportAbort and tmpentercnt flags, and reportAbort also stops
' the row loop early.
Imports DENLib
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports ADODB

Partial Public Class ChallanRepModule
    ''' <summary>
    ''' ReportFilters is read by position. Index 0 is the party name or alias, 1 the material-centre
    ''' flag ("Y" adds the column and the mccode conditions), 2 the material-centre name, 3 a series
    ''' name or "--All Series--", 4 and 5 the from and to dates, and 6 a master1 column name pasted
    ''' into the item-name subquery. Index 7 is the item name, 8 the price flag ("Y" adds Price and
    ''' Amount), and 9 a refcode pasted into the SQL as it stands. SelectedMaster is not read.
    ''' ReportReload is ByRef, so the caller sees it come back True after a build.
    ''' </summary>
    Public Sub loadPurcReturnChallandet(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, _
                                        ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Const CompST As String = CompanyDateTypeAD
        Dim tmpRowno As Long
        ' With the refresh box ticked and ReportReload already True, nothing is rebuilt. The list
        ' keeps its current contents and only the end-of-run flags are set, both here and again
        ' after End If.
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before the build, so a later call with the refresh box ticked takes the early
            ' branch above instead of rebuilding.
            ReportReload = True
            LableHading.Text = "Pending Purchase Challan Statement- Details"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            BlankHeaderFooetr(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' This column order fixes the cell indexes the row loop writes: 0 Date, 1 Vch No, 2
            ' VchType, 3 Party, 4 Item, then an optional Material Centre, Challan Qty., Adj. Qty.,
            ' Unit, and the optional Price and Amount pair. With both flags "Y" there are 11
            ' columns; with neither flag there are 8.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
            MastList.Columns.Add("VchType", 80, HorizontalAlignment.Center)


            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
            If ReportFilters(1) = "Y" Then
                MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("Challan Qty. ", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Qty. ", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
            If ReportFilters(8) = "Y" Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Called under the key "PurcReturnChallandet" only after every column is added, so it
            ' works on the final column set.
            LoadListSetting("PurcReturnChallandet", MastList)
            Dim ListviewItem As ListViewItem
            ' VB array bounds are inclusive, so NewRow has one slot more than there are columns.
            ' It has to be declared here, after the columns are added, to get the right size.
            Dim NewRow(MastList.Columns.Count) As String
            Dim RowCount As Integer = 0
            Dim SqlQry As String = ""
            Dim loopvar
            If ReportFilters(1) = "Y" Then
                ' This is the material-centre branch. Each half is wrapped in select * from (...
                ' group by ...) as v so the two halves can be joined with union all. Both halves
                ' must therefore yield the same columns in the same order, which is why this half
                ' emits a literal 0 as opqty where the second half computes it. Grouping by every
                ' plain column merges duplicate vchitemref lines into one output row, and the
                ' correlated subqueries refer only to grouped columns.
                SqlQry = "select * from(select dated,refcode,refno,duedate,itemcode,mccode,partycode,vchno,vchcode,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series," & _
                                    "(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select " & ReportFilters(6) & " from master1 as m where m.code=vchitemref.itemcode " & _
                                    "and m.mastertype=6)as Iname,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11)as mcname," & _
                                   " 0 as opqty,(select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in( " & 25 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0 and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & ")as qty1," & _
                                   "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                ' amt sums the amount of the same method=1 rows that qty1 sums, so amt divided by
                ' qty1 later gives the per-unit price. MasterName2Code resolves the party,
                ' material-centre and item names to codes, called with 2, 11 and 6 as its second
                ' argument.
                SqlQry = SqlQry & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in( " & 25 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1  and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & ") as amt "
                ' The first half is made of rectype 25, method=1 rows only, with no refcode
                ' condition in this branch.
                SqlQry = SqlQry & "  from vchitemref where method=1 and rectype in( " & 25 & ") "
                ' Both dates arrive as text. CDate parses them, DateToSql renders them into the
                ' SQL, and both bounds are inclusive.
                SqlQry = SqlQry & "  and dated>=" & DateToSql(CDate(ReportFilters(4)), 0, False) & " and dated<=" & DateToSql(CDate(ReportFilters(5)), 0, False) & ""
                ' The party is matched by name or by alias, with single quotes doubled so a name
                ' containing an apostrophe stays inside the SQL literal. The material centre must
                ' equal the code resolved from ReportFilters(2).
                SqlQry = SqlQry & " and partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(CStr(ReportFilters(0)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(0)), "'", "''") & "') ) and mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ""
                ' Only the exact text "--All Series--" skips the series filter. Any other value
                ' goes through MasterSeriesName2Code and limits vchcode to tran1 rows of that
                ' series.
                If ReportFilters(3) = "--All Series--" Then
                    SqlQry = SqlQry & ""
                Else
                    SqlQry = SqlQry & " and vchcode in(select vchcode from tran1 where tran1.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(3), 11) & ")  "
                End If
                SqlQry = SqlQry & " group by itemcode,refcode,refno,vchcode,vchno,duedate,dated,mccode,vchtype,partycode) as v "
                SqlQry = SqlQry & " union all "
                SqlQry = SqlQry & " select * from(select dated,refcode,refno,duedate,itemcode,mccode,partycode,vchno,vchcode,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series," & _
                                "(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select " & ReportFilters(6) & " from master1 as m where m.code=vchitemref.itemcode and " & _
                                "m.mastertype=6)as Iname,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11)as mcname,"
                ' In the second half, opqty carries the method=1 total for the same item and
                ' refcode. qty1 sums only the method=2 rows of the current voucher
                ' (ip.vchcode=vchitemref.vchcode), and it has no vchtype 4 condition. The outer
                ' rows of this half are limited to refcode ReportFilters(9).
                SqlQry = SqlQry & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in( " & 25 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0 and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & ")as opqty,(select sum(Mainqty) from vchitemref as ip where ip.rectype in( " & 25 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2 and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchcode=vchitemref.vchcode) as qty1,"
                SqlQry = SqlQry & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                SqlQry = SqlQry & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in( " & 25 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ") as amt "
                SqlQry = SqlQry & "  from vchitemref where method=2 and rectype in( " & 25 & ") and refcode = " & ReportFilters(9) & " "
                SqlQry = SqlQry & "  and dated>=" & DateToSql(CDate(ReportFilters(4)), 0, False) & " and dated<=" & DateToSql(CDate(ReportFilters(5)), 0, False) & ""
                SqlQry = SqlQry & " and partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(CStr(ReportFilters(0)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(0)), "'", "''") & "') ) and mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ""
                If ReportFilters(3) = "--All Series--" Then
                    SqlQry = SqlQry & ""
                Else
                    SqlQry = SqlQry & " and vchcode in(select vchcode from tran1 where tran1.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(3), 11) & ")  "
                End If
                ' The final order by applies to the whole union, so rows from both halves
                ' interleave by date, voucher number and refcode.
                SqlQry = SqlQry & " group by itemcode,refcode,refno,vchcode,vchno,duedate,dated,mccode,vchtype,partycode) as v order by dated,vchno,refcode"
            Else
                ' Without the material-centre flag the same two-half union is built, but mccode is
                ' neither selected nor filtered and no mcname column exists. The row loop reads
                ' mcname only when ReportFilters(1) is "Y", which keeps it in step with this
                ' branch.
                SqlQry = SqlQry & "select * from(select dated,refcode,refno,duedate,itemcode,partycode,vchno,vchcode,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series," & _
                                    "(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select " & ReportFilters(6) & " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname," & _
                                    " 0 as opqty,(select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in( " & 25 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0 and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & ")as qty1," & _
                                    "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                SqlQry = SqlQry & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in( " & 25 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1  and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & ") as amt "
                SqlQry = SqlQry & "  from vchitemref where method=1 and rectype in( " & 25 & ") "
                ' In this branch the method=1 half is also limited to refcode ReportFilters(9).
                SqlQry = SqlQry & "  and dated>=" & DateToSql(CDate(ReportFilters(4)), 0, False) & " and dated<=" & DateToSql(CDate(ReportFilters(5)), 0, False) & " and refcode = " & ReportFilters(9) & " "
                SqlQry = SqlQry & " and partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(CStr(ReportFilters(0)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(0)), "'", "''") & "') )"
                If ReportFilters(3) = "--All Series--" Then
                    SqlQry = SqlQry & ""
                Else
                    SqlQry = SqlQry & " and vchcode in(select vchcode from tran1 where tran1.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(3), 11) & ")  "
                End If
                SqlQry = SqlQry & " group by itemcode,refcode,refno,vchcode,vchno,duedate,dated,vchtype,partycode) as v "
                SqlQry = SqlQry & " union all "
                SqlQry = SqlQry & " select * from(select dated,refcode,refno,duedate,itemcode,partycode,vchno,vchcode,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series," & _
                                "(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select " & ReportFilters(6) & " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname,"
                SqlQry = SqlQry & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in( " & 25 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0 and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & ")as opqty,(select sum(Mainqty) from vchitemref as ip where ip.rectype in( " & 25 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2 and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & " and ip.vchcode=vchitemref.vchcode) as qty1,"
                SqlQry = SqlQry & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                SqlQry = SqlQry & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in( " & 25 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & " ) as amt "
                SqlQry = SqlQry & "  from vchitemref where method=2 and rectype in( " & 25 & ") and refcode = " & ReportFilters(9) & ""
                SqlQry = SqlQry & "  and dated>=" & DateToSql(CDate(ReportFilters(4)), 0, False) & " and dated<=" & DateToSql(CDate(ReportFilters(5)), 0, False) & ""
                SqlQry = SqlQry & " and partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(CStr(ReportFilters(0)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(0)), "'", "''") & "') )"
                If ReportFilters(3) = "--All Series--" Then
                    SqlQry = SqlQry & ""
                Else
                    SqlQry = SqlQry & " and vchcode in(select vchcode from tran1 where tran1.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(3), 11) & ")  "
                End If
                SqlQry = SqlQry & " group by itemcode,refcode,refno,vchcode,vchno,duedate,dated,vchtype,partycode) as v order by dated,vchno,refcode"
            End If

            BlankHeaderFooetr(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Lbl_Header2.Text = "Account Name : " & ReportFilters(0)
            Lbl_Header3.Text = "Item Name : " & ReportFilters(7)
            Lbl_Header4.Text = "Series Name : " & ReportFilters(3)
            ' CompST holds CompanyDateTypeAD. When the company date type equals it, dates go
            ' through GetDenFromSQLDate; otherwise they are shown as dd-MM-yyyy. The Date cell of
            ' each row follows the same rule.
            If AppGlobals.Comp_CompanyDateType = CompST Then
                Lbl_Header5.Text = "From : " & GetDenFromSQLDate(ReportFilters(4)) & " To : " & GetDenFromSQLDate(ReportFilters(5))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
            End If

            Dim RS As New Recordset
            ' The loop below uses RS.RecordCount for the progress bar, so the recordset returned
            ' here has to report its count.
            RS = QueryExecutor.RunSqlQueryReturn(SqlQry, 1)
            tmpRowno = 1
            Do While RS.EOF = False
                ' The loop runs only while AppGlobals.reportAbort is False. This method sets the
                ' flag to True on every exit and never back to False, so it has to be cleared
                ' before the next call or no row is loaded.
                If AppGlobals.reportAbort = True Then Exit Do
                ' Progress uses the row number before it is incremented: with 40 records, the 10th
                ' row sets the bar to 25.
                PrgressBar.Value = CInt((tmpRowno / (RS.RecordCount)) * 100)
                tmpRowno += 1
                ' NewRow is reused for every record, so each cell up to the last column is reset
                ' first; this keeps text from the previous row out of the current one.
                For loopvar = 0 To MastList.Columns.Count - 1
                    NewRow(loopvar) = ""
                Next
                If AppGlobals.Comp_CompanyDateType = CompST Then
                    NewRow(0) = GetDenFromSQLDate(RS("dated").Value)
                Else
                    NewRow(0) = Format(RS("dated").Value, "dd-MM-yyyy")
                End If
                NewRow(1) = VB.Trim(RS("vchno").Value)
                NewRow(2) = MasterData.Vchtype2ShortName(RS("vchtype").Value)
                NewRow(3) = RS("pname").Value
                ' From here on RowCount is the write cursor: each cell written advances it by one.
                ' Throw_Total_Footer uses the same index, so each footer total lines up with its
                ' column.
                RowCount = 4
                NewRow(RowCount) = RS("Iname").Value
                RowCount = RowCount + 1
                If ReportFilters(1) = "Y" Then
                    ' A null material-centre name still takes its cell, so the columns after it
                    ' stay aligned.
                    If IsDBNull(RS("mcname").Value) = True Then
                        NewRow(RowCount) = ""
                        RowCount = RowCount + 1
                    Else
                        NewRow(RowCount) = RS("mcname").Value

                        RowCount = RowCount + 1
                    End If
                End If
                ' The sign decides the column. A qty1 of zero or more goes to Challan Qty. and
                ' leaves Adj. Qty. blank; a negative qty1 goes to Adj. Qty. as a positive number.
                ' For qty1 = -3, the Challan cell is blank, Adj. shows 3, and the Adj. footer
                ' grows by 3. A null qty1 leaves both cells blank and adds nothing to the footers.
                If IsDBNull(RS("qty1").Value) = False Then
                    If RS("qty1").Value >= 0 Then
                        NewRow(RowCount) = RoundOff(RS("qty1").Value, 2)

                        ' Footer cells start as empty strings. An empty one is set to 0 before the
                        ' value is added, and each running sum is rounded to 2 places by RoundOff.
                        If VB.Len(VB.Trim(Throw_Total_Footer(RowCount))) = 0 Then Throw_Total_Footer(RowCount) = 0
                        Throw_Total_Footer(RowCount) = RoundOff(Throw_Total_Footer(RowCount) + CDbl(RS("qty1").Value), 2)
                        RowCount = RowCount + 1
                    Else

                        NewRow(RowCount) = ""
                        RowCount = RowCount + 1
                    End If
                    If RS("qty1").Value < 0 Then
                        NewRow(RowCount) = RoundOff(RS("qty1").Value * -1, 2)
                        'This is for return as in positive
                        If VB.Len(VB.Trim(Throw_Total_Footer(RowCount))) = 0 Then Throw_Total_Footer(RowCount) = 0
                        Throw_Total_Footer(RowCount) = RoundOff(Throw_Total_Footer(RowCount) + CDbl(RS("qty1").Value * -1), 2)
                        RowCount = RowCount + 1
                    Else
                        NewRow(RowCount) = ""
                        RowCount = RowCount + 1
                    End If
                Else
                    NewRow(RowCount) = ""
                    RowCount = RowCount + 1
                    NewRow(RowCount) = ""
                    RowCount = RowCount + 1
                End If
                NewRow(RowCount) = RS("unit").Value
                RowCount = RowCount + 1
                If ReportFilters(8) = "Y" Then
                    ' Price and Amount also depend on the sign. For a negative qty1 the price is
                    ' amt/opqty and the amount is that price times the returned quantity: amt 500,
                    ' opqty 10 and qty1 -4 give 50 and 200. Otherwise the price is amt/qty1 and
                    ' the amount is amt itself. Only the Amount column feeds a footer total.
                    If RS("qty1").Value < 0 Then
                        NewRow(RowCount) = RoundOff(RS("amt").Value / RS("opqty").Value, 2)
                        RowCount = RowCount + 1
                        NewRow(RowCount) = RoundOff((RS("amt").Value / RS("opqty").Value) * (RS("qty1").Value * -1), 2)
                        If VB.Len(VB.Trim(Throw_Total_Footer(RowCount))) = 0 Then Throw_Total_Footer(RowCount) = 0
                        Throw_Total_Footer(RowCount) = RoundOff(Throw_Total_Footer(RowCount) + CDbl((RS("amt").Value / RS("opqty").Value) * (RS("qty1").Value * -1)), 2)
                        RowCount = RowCount + 1
                    Else
                        NewRow(RowCount) = RoundOff(RS("amt").Value / RS("qty1").Value, 2)
                        RowCount = RowCount + 1
                        NewRow(RowCount) = RoundOff(RS("amt").Value, 2)
                        If VB.Len(VB.Trim(Throw_Total_Footer(RowCount))) = 0 Then Throw_Total_Footer(RowCount) = 0
                        Throw_Total_Footer(RowCount) = RoundOff(Throw_Total_Footer(RowCount) + CDbl(RS("amt").Value), 2)
                        RowCount = RowCount + 1
                    End If
                End If
                ListviewItem = New ListViewItem(NewRow)
                ' The Tag holds "vchcode;series;vchtype;" with a trailing separator, so code
                ' outside this method can find the voucher behind the row.
                ListviewItem.Tag = (RS("Vchcode").Value & ";") & RS("series").Value & ";" & RS("vchtype").Value & ";"
                MastList.Items.Add(ListviewItem)
                RS.MoveNext()
            Loop
        End If
        ' Shared exit for both branches: set the two global flags, hide the progress bar, and let
        ' the UI process pending messages.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
