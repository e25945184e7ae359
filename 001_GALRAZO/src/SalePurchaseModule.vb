' Builds the item-wise sale analysis in a ListView. One SQL query is assembled from the
' ReportFilters array and the shared BL.Variables state, and it sums sale and sale-return
' quantities, amounts and GST per item. Each result row becomes a list row and adds to the running
' footer totals. Columns are added first, in the same order in which the row loop later fills
' curRowData and Throw_Total_Footer, so the column index, the cell index and the total index k
' stay equal. BL.Variables.reportAbort is checked on every row and set True again at EndF, and
' BL.SubReportQty drives the progress bar. The rest of SalePurchaseModule is mostly one-line
' members that expose AppGlobals, SqlFormatter, NumberToWords and StockValuationReport helpers
' under the names the report code calls, and BasicLogic holds the shared state reached as BL.
Imports BL = GALRAZO.BasicLogic

Partial Public Class SalePurchaseModule


    ''' <summary>
    ''' Rebuilds MastList for the chosen filters. ReportFilters is read by index: 0, 1 and 2 select
    ''' items (mode, group name, item or category name); 3, 4 and 5 do the same for accounts; 6, 7
    ''' and 8 for MCs. 9 picks a date or voucher range, with 10 and 12 as the voucher bounds and 11
    ''' and 13 as the date bounds. 14 is the master1 column shown as the item name, 15 the unit, 16
    ''' and 17 the Y/N switches for amount and GST columns, and 19 the sale type. Throw_Total_Footer
    ''' and ReportReload are ByRef, so the caller sees the new totals and the flag.
    ''' </summary>
    Public Sub LoadSale_Analysis_Item_Date_VchNo_Wise(ByRef LableHading As System.Windows.Forms.Label,
                                                      ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView,
                                                     ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String,
                                                      ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label,
                                                      ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label,
                                                      ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label,
                                                      ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String,
                                                      ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' When the refresh box is checked and ReportReload is already True, nothing is rebuilt:
        ' the stop flags are set, the progress bar is hidden and control jumps to EndF, so the
        ' list keeps what it showed before.
        If RefreshReport.Checked = True And ReportReload = True Then
            BL.Variables.tmpentercnt = True
            BL.Variables.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents processes pending window messages so the hidden progress bar is repainted
            ' before control returns.
            Application.DoEvents()
            GoTo EndF
        End If

        ' Marks the report as loaded; while RefreshReport stays checked, later calls take the
        ' early exit above until the caller sets this back to False.
        ReportReload = True

        LableHading.Text = "Item Wise Sale (Date Range)"
        ' Columns are removed along with items because the column set depends on filters 15, 16,
        ' 17 and 19 and can differ from the last run.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        Call clear_Header_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' querysupp restricts tran2 rows by seriescode to the report branch. It stays empty when
        ' ReportBranchName is ALL or when ReportBranchGroup is neither ONE nor GROUP.
        Dim querysupp As String = ""
        If BL.Variables.ReportBranchName <> "ALL" Then
            If BL.Variables.ReportBranchGroup = "ONE" Then
                ' GetBranchCode passes the name and the group switch (False for one branch, True
                ' for a branch group) to GetBranchSeriesCodes, and its text goes straight between
                ' the parentheses of the IN list.
                querysupp = querysupp & " and t2.seriescode in (" & GetBranchCode(BL.Variables.ReportBranchName, False) & " ) "
            ElseIf BL.Variables.ReportBranchGroup = "GROUP" Then
                querysupp = querysupp & " and t2.seriescode in (" & GetBranchCode(BL.Variables.ReportBranchName, True) & " ) "
            End If
        End If

        ' Column order here is the cell order of the row loop: name, HSN code, parent group, unit,
        ' the quantity columns, the amount columns, Avg Price, then GST. A column added here
        ' without a matching curRowData step, or the reverse, shifts every later cell and total by
        ' one place.
        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Hsncode", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Parent Group Name", 150, HorizontalAlignment.Left)

        If ReportFilters(15) = "Main" Then
            MastList.Columns.Add("Main Unit", 120, HorizontalAlignment.Left)
        ElseIf ReportFilters(15) = "Alternate" Then
            MastList.Columns.Add("Alt Unit", 120, HorizontalAlignment.Left)
        ElseIf ReportFilters(15) = "Sub" Then
            MastList.Columns.Add("Sub Unit", 120, HorizontalAlignment.Left)
        End If

        ' Filter 19 decides the quantity columns: one column for Sales Only, Sales Return Only or
        ' Net Sale, and three (sale, return, net) for Sales And Sales Return. With filter 16 = Y,
        ' the matching amount columns follow in the same order. With 16 and 17 both Y in the
        ' three-column mode, the list has 12 columns, indexes 0 to 11.
        If ReportFilters(19) = "Sales Only" Then
            MastList.Columns.Add("Sale Qty", 120, HorizontalAlignment.Right)
            If ReportFilters(16) = "Y" Then
                MastList.Columns.Add("Sale Amt", 120, HorizontalAlignment.Right)
            End If
        End If
        If ReportFilters(19) = "Sales Return Only" Then
            MastList.Columns.Add("Sale Return Qty", 120, HorizontalAlignment.Right)
            If ReportFilters(16) = "Y" Then
                MastList.Columns.Add("Sale Return Amt", 120, HorizontalAlignment.Right)
            End If
        End If
        If ReportFilters(19) = "Net Sale" Then
            MastList.Columns.Add("Net Sale Qty", 120, HorizontalAlignment.Right)
            If ReportFilters(16) = "Y" Then
                MastList.Columns.Add("Net Sale Amt", 120, HorizontalAlignment.Right)
            End If
        End If
        If ReportFilters(19) = "Sales And Sales Return" Then

            MastList.Columns.Add("Sale Qty", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Sale Return Qty", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Net Sale Qty", 120, HorizontalAlignment.Right)
            If ReportFilters(16) = "Y" Then
                MastList.Columns.Add("Sale Amt", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Sale Return Amt", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Net Sale Amt", 120, HorizontalAlignment.Right)
            End If
        End If
        ' Avg Price comes after the amount columns in every mode, which is where the row loop
        ' writes it.
        If ReportFilters(16) = "Y" Then
            MastList.Columns.Add("Avg Price", 120, HorizontalAlignment.Right)
        End If
        If ReportFilters(17) = "Y" Then
            MastList.Columns.Add("GST Amt.", 100, HorizontalAlignment.Right)
        End If

        ' View, GridLines and FullRowSelect are set after the shared style is applied, so these
        ' three values override whatever the style sets.
        BL.FormatListview(MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' curRowData holds 31 cells. The filters do not change inside the loop, so every row
        ' writes the same indexes and the cells past 7 are simply overwritten. k is both the
        ' column index and the index into Throw_Total_Footer.
        Dim curRowData(30) As String, k As Integer = 0, tmpname As String
        ' tmpSqty and tmpRqty are the sale and return quantities in the chosen unit. tmpRAmt is
        ' the amount shown first (sale, return or net, depending on filter 19), tmpRetAmt is the
        ' return amount used only by Sales And Sales Return, and tmptaxAMt is the GST.
        Dim tmpSqty As Double, tmptaxAMt As Double, tmpRqty As Double, tmpRAmt As Double, tmpRetAmt As Double

        ' funAppendItemHead passes an empty report name, together with the list, to
        ' LoadColumnWidths.
        Call funAppendItemHead("", MastList)

        Dim IteMRow As ListViewItem
        Dim strsql As String
        Dim rsTemp As New ADODB.Recordset
        ' The query has two levels. The inner SELECT sums tran2 lines per item, unit names and
        ' voucher type, and the outer one adds those groups back together per item and unit names,
        ' so each item ends with its sale and return figures in one row.
        strsql = "select v.ItemName,v.Mastercode1,v.HSNCode,v.prgname,v.unit,v.unitAlt,v.unitSub "
        strsql = strsql & ",sum(v.nsale)as netsale,sum(v.nAsale)as netAsale "
        strsql = strsql & ",sum(v.nSsale)as netSsale,sum(v.saleQty) as sQty,sum(v.saleQty1)  as sRQty,sum(v.saleAltQty) as sAQty,sum(v.saleAltQty1)as sRAQty "
        strsql = strsql & ",sum(v.saleSubQty) as sSQty,sum(v.saleSubQty1) as sRSQty,sum(v.saleAmt) as Amountt,sum(v.saleRAmt) as RAmountt ,sum(tax) as taxAmt from ( "

        strsql = strsql & " SELECT m." & ReportFilters(14) & " AS ItemName,t2.Mastercode1,m.t5 AS HSNCode,P.NAME as prgname,u.name as unit,u1.name as unitAlt,u2.name as unitSub "
        ' v145, v146 and v147 feed the main, alternate and sub unit figures, and v45 the amounts.
        ' iif takes the group's SUM only when that group's VchType is 9 (the type Sales Only
        ' selects) or 3 (the type Sales Return Only selects); this works because VchType is in the
        ' inner GROUP BY. Example: type 9 lines summing -10 and type 3 lines summing 3 give inner
        ' rows (saleQty -10, saleQty1 0) and (0, 3), and the outer sums give sQty -10, sRQty 3 and
        ' netsale -7.
        strsql = strsql & " ,sum(t2.v145)as nsale ,sum(t2.v146)as nAsale ,sum(t2.v147)as nSsale ,iif(t2.VchType=9 ,SUM(t2.v145),0)AS saleQty "
        strsql = strsql & " ,iif(t2.VchType=3 ,SUM(t2.v145),0)AS saleQty1 ,iif(t2.VchType=9 ,sum(t2.v146),0) as saleAltQty ,iif(t2.VchType=3 ,sum(t2.v146),0) as saleAltQty1 "
        strsql = strsql & " ,iif(t2.VchType=9 ,sum(t2.v147),0) as saleSubQty,iif(t2.VchType=3 ,sum(t2.v147),0) as saleSubQty1 ,iif(t2.VchType=9 ,sum(t2.v45),0) As saleAmt "
        ' tax adds the three GST sums from GSTSummary. When a group has no matching GST rows those
        ' sums are NULL, and the row loop checks for NULL before it reads taxAmt.
        strsql = strsql & " ,iif(t2.VchType=3 ,sum(t2.v45),0) As saleRAmt,count(t2.vchcode) as countVch ,sum(g.IGSTAmt)+sum(g.CGSTAmt)+sum(g.SGSTAmt) as tax "
        ' The LEFT JOINs keep tran2 lines whose item, parent group, unit or GST rows are missing,
        ' leaving those names NULL. The row loop turns a NULL HSN code, parent group name,
        ' alternate unit or sub unit into empty text.
        strsql = strsql & " From ((((((tran2 As t2 "
        strsql = strsql & " LEFT JOIN master1 AS m ON t2.Mastercode1 = m.code) "
        strsql = strsql & " LEFT JOIN master1 AS P ON P.CODE = M.ParentGrp )"
        strsql = strsql & " LEFT JOIN master1 as u ON u.code = t2.v4 )"
        strsql = strsql & " LEFT JOIN master1 as u1 ON u1.code = t2.v7) "
        strsql = strsql & " LEFT JOIN master1 as u2 ON u2.code = t2.v10 )"
        ' GSTSummary is matched on both VchCode and SrNo, so each tran2 line picks up only its own
        ' tax row. where 1=1 lets every later condition start with "and".
        strsql = strsql & " Left Join GSTSummary as g on g.VchCode = t2.vchcode And g.SrNo = t2.SrNo) where 1=1 " & querysupp & " "

        If ReportFilters(9) = "Date-Wise" Then
            ' Date-Wise compares dated with literals that SqlFormatter.GetDateString builds from
            ' filters 11 and 13; BETWEEN includes both end dates.
            strsql = strsql & " And t2.trantype = 1 And t2.dated BETWEEN " & SqlFormatter.GetDateString(CDate(ReportFilters(11)), 0, False) & "  And " & SqlFormatter.GetDateString(CDate(ReportFilters(13)), 0, False) & " "
        ElseIf ReportFilters(9) = "Voucher-Wise" Then
            ' Voucher numbers are compared as text after ltrim, so "10" falls between "1" and "9".
            ' Single quotes are doubled to keep the literal intact. Both modes add the
            ' trantype = 1 condition.
            strsql = strsql & " And t2.trantype = 1 And ltrim(t2.VchNo) between '" & Replace(ReportFilters(10), "'", "''") & "' and '" & Replace(ReportFilters(12), "'", "''") & "'"
        End If

        ' Filter 0 narrows the items by mastercode1. ONE keeps the code MasterName2Code returns
        ' for name 2, GROUP keeps items whose parent group is in the group code list, SELECTED
        ' keeps the codes in TempSelectedItem, and CATEGORY keeps masters linked to category name
        ' 2. ALL adds no condition.
        If ReportFilters(0) = "ONE" Then
            strsql = strsql & " and t2.mastercode1  =  " & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 6, 0)
        ElseIf ReportFilters(0) = "GROUP" Then
            ' -1 follows the text from GetMasterCodeForReports inside the IN list, so that text
            ' has to be empty or end with a comma. GetMasterCodeForReports passes only the group
            ' name on to GroupCodeWithUnderGroup.
            strsql = strsql & " and t2.mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & GetMasterCodeForReports(ReportFilters(1)) & "-1)) "
        ElseIf ReportFilters(0) = "ALL" Then
            strsql = strsql
        ElseIf ReportFilters(0) = "SELECTED" Then
            ' TempSelectedItem is placed inside IN ( ) as it stands, so it must already be a
            ' comma-separated list of codes.
            strsql = strsql & " and t2.mastercode1 in (" & BL.Variables.TempSelectedItem & ") "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            strsql = strsql & " and t2.mastercode1 in (select mastercode from mastercategory where catecode = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"
        End If
        ' Filter 3 does the same for the account code in v80. ALL has no branch here and so adds
        ' no condition, as does any unlisted value.
        If ReportFilters(3) = "ONE" Then
            strsql = strsql & "  and t2.v80  =  " & AppGlobals.MasterData.MasterName2Code(ReportFilters(5), 2, 0)
        ElseIf ReportFilters(3) = "GROUP" Then
            strsql = strsql & " and t2.v80 in (select code from master1 where mastertype=2 and parentgrp in (" & GetMasterCodeForReports(ReportFilters(4)) & "-1)) "
        ElseIf ReportFilters(3) = "SELECTED" Then
            strsql = strsql & " and t2.v80 in (" & BL.Variables.TempSelectedAccount & ") "
        ElseIf ReportFilters(3) = "CATEGORY" Then
            strsql = strsql & " and t2.v80 in (select mastercode from mastercategory where catecode = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(5), 101, 0) & ")"
        End If
        ' Filter 6 does the same for mastercode2. Its GROUP branch goes through GetPKCCGroupCodes,
        ' which also ends in GroupCodeWithUnderGroup.
        If ReportFilters(6) = "ONE" Then
            strsql = strsql & " and t2.mastercode2  =  " & AppGlobals.MasterData.MasterName2Code(ReportFilters(8), 11, 0)
        ElseIf ReportFilters(6) = "GROUP" Then
            strsql = strsql & "  and t2.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & GetPKCCGroupCodes(ReportFilters(7)) & "-1)) "
        ElseIf ReportFilters(6) = "ALL" Then
            strsql = strsql
        ElseIf ReportFilters(6) = "SELECTED" Then
            strsql = strsql & "  and t2.mastercode2 in (" & BL.Variables.TempSelectedMC & ") "
        End If

        ' The VchType list is 9 for Sales Only, 3 for Sales Return Only, and both for Sales And
        ' Sales Return and any other value. Net Sale therefore sees sales and returns together.
        strsql = strsql & " and  t2.VchType IN ( "
        If ReportFilters(19) = "Sales Only" Then
            strsql = strsql & " 9 "
        ElseIf ReportFilters(19) = "Sales And Sales Return" Then
            strsql = strsql & " 9 , 3 "
        ElseIf ReportFilters(19) = "Sales Return Only" Then
            strsql = strsql & " 3 "
        Else
            strsql = strsql & " 9 , 3 "
        End If
        strsql = strsql & " ) "

        ' The item-name column from filter 14 is repeated here because every non-summed column of
        ' the inner SELECT has to appear in its GROUP BY. Grouping by t2.vchtype is what keeps the
        ' sale and return sums apart at the inner level.
        strsql = strsql & " GROUP BY  m." & ReportFilters(14) & ",t2.Mastercode1, m.t5, m.ParentGrp, P.NAME, T2.V4, u.name, u1.name, u2.name,t2.vchtype "
        ' Rows come back sorted by item name. An item whose lines carry differently named units
        ' comes back as one row per unit-name combination.
        strsql = strsql & " )as v group by  v.ItemName,v.Mastercode1,v.HSNCode,v.prgname,v.unit,v.unitAlt,v.unitSub  ORDER BY  V.ItemName"

        rsTemp = AppGlobals.QueryExecutor.RunSqlQueryReturn(strsql, 1)

        ' SubReportQty counts records for the progress bar. Starting at 1, four records move the
        ' bar to 25, 50, 75 and 100.
        BL.SubReportQty = 1

        ' Header 2 shows the item filter, header 4 the account filter, header 3 the MC filter and
        ' header 5 the range. A mode value not listed leaves that label untouched here.
        If ReportFilters(0) = "ONE" Then
            Lbl_Header2.Text = "Item Name : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header2.Text = "Item Group : " & ReportFilters(1)
        ElseIf ReportFilters(0) = "ALL" Then
            Lbl_Header2.Text = "Item : All Items "
        ElseIf ReportFilters(0) = "SELECTED" Then
            Lbl_Header2.Text = "Item : Selected "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            Lbl_Header2.Text = "Category Name : " & ReportFilters(2)
        End If


        If ReportFilters(3) = "ONE" Then
            Lbl_Header4.Text = "Account Name : " & ReportFilters(5)
        ElseIf ReportFilters(3) = "GROUP" Then
            Lbl_Header4.Text = "Account Group : " & ReportFilters(4)
        ElseIf ReportFilters(3) = "ALL" Then
            Lbl_Header4.Text = "Account : All Accounts "
        ElseIf ReportFilters(3) = "SELECTED" Then
            Lbl_Header4.Text = "Account : Selected "
        ElseIf ReportFilters(3) = "CATEGORY" Then
            Lbl_Header4.Text = "Account Category : " & ReportFilters(5)
        End If

        If ReportFilters(6) = "ONE" Then
            Lbl_Header3.Text = "MC Name : " & ReportFilters(8)
        ElseIf ReportFilters(6) = "GROUP" Then
            Lbl_Header3.Text = "MC Group : " & ReportFilters(7)
        ElseIf ReportFilters(6) = "ALL" Then
            Lbl_Header3.Text = "MC : All MCs "
        ElseIf ReportFilters(6) = "SELECTED" Then
            Lbl_Header3.Text = "MC : Selected "
        End If


        If ReportFilters(9) = "Date-Wise" Then
            ' The displayed dates always use dd-MM-yyyy, whatever form the SQL literals take.
            Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(11)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(13)), "dd-MM-yyyy")
        ElseIf ReportFilters(9) = "Voucher-Wise" Then
            Lbl_Header5.Text = "Vch No. From : " & Trim(ReportFilters(10)) & " To : " & Trim(ReportFilters(12))
        End If

        Dim LBLCheck As Boolean = False

        ' Repainting stays off until EndUpdate at EndF, which the normal end and the abort jump
        ' both reach.
        MastList.BeginUpdate()
        Do While rsTemp.EOF = False

            ' reportAbort is not cleared in this method and is left True at EndF. The caller must
            ' set it False before calling, or the loop leaves on its first record with no rows and
            ' no footer totals added.
            If BL.Variables.reportAbort = True Then
                GoTo EndF
            End If
            ' The ratio is computed as Double and converted to the bar's Integer value; with three
            ' records the first step gives 33.33, shown as 33.
            PrgressBar.Value = (BL.SubReportQty / rsTemp.RecordCount) * 100
            BL.SubReportQty = BL.SubReportQty + 1
            curRowData(1) = ""
            curRowData(2) = ""
            curRowData(3) = ""
            curRowData(4) = ""
            curRowData(5) = ""
            curRowData(6) = ""
            curRowData(7) = ""
            k = 0
            tmpname = ""
            tmpSqty = 0
            tmptaxAMt = 0
            tmpRqty = 0
            tmpRAmt = 0
            tmpRetAmt = 0

            ' Filter 15 picks which set of sums is read: Main uses sQty, sRQty and netsale;
            ' Alternate uses sAQty, sRAQty and netAsale; Sub uses sSQty, sRSQty and netSsale. Sale
            ' quantities are multiplied by -1 and return quantities are not. With sQty -10 and
            ' sRQty 3 in Sales And Sales Return, tmpSqty is 10 and tmpRqty is 3. Sales Return Only
            ' puts the return quantity into tmpSqty, because that mode shows a single column.
            If ReportFilters(15) = "Main" Then
                tmpname = rsTemp.Fields("unit").Value
                If Not IsDBNull(rsTemp.Fields("sQty").Value) Or Not IsDBNull(rsTemp.Fields("sRQty").Value) Then
                    If ReportFilters(19) = "Sales Return Only" Then
                        tmpSqty = rsTemp.Fields("sRQty").Value
                    ElseIf ReportFilters(19) = "Sales And Sales Return" Then
                        tmpSqty = rsTemp.Fields("sQty").Value * -1
                        tmpRqty = rsTemp.Fields("sRQty").Value
                    ElseIf ReportFilters(19) = "Sales Only" Then
                        tmpSqty = rsTemp.Fields("sQty").Value * -1
                    Else
                        ' Net Sale flips netsale, the sum over both voucher types, once. With the
                        ' numbers above that is -7 * -1 = 7, and tmpRqty stays 0.
                        tmpSqty = rsTemp.Fields("netsale").Value * -1
                    End If
                End If
            ElseIf ReportFilters(15) = "Alternate" Then
                tmpname = If(IsDBNull(rsTemp.Fields("unitAlt").Value), "", CStr(rsTemp.Fields("unitAlt").Value))
                If Not IsDBNull(rsTemp.Fields("sAQty").Value) Or Not IsDBNull(rsTemp.Fields("sRAQty").Value) Then
                    If ReportFilters(19) = "Sales Return Only" Then
                        tmpSqty = rsTemp.Fields("sRAQty").Value
                    ElseIf ReportFilters(19) = "Sales And Sales Return" Then
                        tmpSqty = rsTemp.Fields("sAQty").Value * -1
                        tmpRqty = rsTemp.Fields("sRAQty").Value
                    ElseIf ReportFilters(19) = "Sales Only" Then
                        tmpSqty = rsTemp.Fields("sAQty").Value * -1
                    Else
                        tmpSqty = rsTemp.Fields("netAsale").Value * -1
                    End If
                End If
            ElseIf ReportFilters(15) = "Sub" Then
                tmpname = If(IsDBNull(rsTemp.Fields("unitSub").Value), "", CStr(rsTemp.Fields("unitSub").Value))
                If Not IsDBNull(rsTemp.Fields("sSQty").Value) Or Not IsDBNull(rsTemp.Fields("sRSQty").Value) Then
                    If ReportFilters(19) = "Sales Return Only" Then
                        tmpSqty = rsTemp.Fields("sRSQty").Value
                    ElseIf ReportFilters(19) = "Sales And Sales Return" Then
                        tmpSqty = rsTemp.Fields("sSQty").Value * -1
                        tmpRqty = rsTemp.Fields("sRSQty").Value
                    ElseIf ReportFilters(19) = "Sales Only" Then
                        tmpSqty = rsTemp.Fields("sSQty").Value * -1
                    Else
                        tmpSqty = rsTemp.Fields("netSsale").Value * -1
                    End If
                End If
            End If

            ' Amounts are not sign-flipped. Sales Only reads Amountt, Sales Return Only reads
            ' RAmountt, and Net Sale reads Amountt minus RAmountt, so 1000 and 300 give 700. Sales
            ' And Sales Return keeps the sale amount in tmpRAmt and the return amount in
            ' tmpRetAmt.
            If ReportFilters(16) = "Y" Then
                If Not IsDBNull(rsTemp.Fields("Amountt").Value) Then
                    If ReportFilters(19) = "Sales Return Only" Then
                        tmpRAmt = rsTemp.Fields("RAmountt").Value
                    ElseIf ReportFilters(19) = "Sales And Sales Return" Then
                        tmpRAmt = rsTemp.Fields("Amountt").Value
                        tmpRetAmt = rsTemp.Fields("RAmountt").Value
                    ElseIf ReportFilters(19) = "Sales Only" Then
                        tmpRAmt = rsTemp.Fields("Amountt").Value
                    Else
                        tmpRAmt = rsTemp.Fields("Amountt").Value - rsTemp.Fields("RAmountt").Value
                    End If
                End If
            End If
            ' GST is flipped like the sale quantities, except under Sales Return Only, where it is
            ' shown as stored.
            If ReportFilters(17) = "Y" Then
                If Not IsDBNull(rsTemp.Fields("taxAmt").Value) Then
                    If ReportFilters(19) = "Sales Return Only" Then
                        tmptaxAMt = rsTemp.Fields("taxAmt").Value
                    Else
                        tmptaxAMt = rsTemp.Fields("taxAmt").Value * -1
                    End If
                End If
            End If

            ' Only Net Sale hides rows. There tmpRqty is always 0, so an item whose sales and
            ' returns cancel (tmpSqty 0) is left out; every other mode shows every row the query
            ' returns.
            LBLCheck = False
            If ReportFilters(19) = "Net Sale" Then
                If tmpSqty - tmpRqty <> 0 Then
                    LBLCheck = True
                End If
            Else
                LBLCheck = True
            End If


            If LBLCheck = True Then
                ' Cells are written in column order, with k advanced after each one.
                curRowData(k) = rsTemp.Fields("ItemName").Value
                k = k + 1
                curRowData(k) = If(IsDBNull(rsTemp.Fields("HSNCode").Value), "", CStr(rsTemp.Fields("HSNCode").Value))
                k = k + 1
                curRowData(k) = If(IsDBNull(rsTemp.Fields("prgname").Value), "", CStr(rsTemp.Fields("prgname").Value))
                k = k + 1
                curRowData(k) = tmpname
                k = k + 1

                ' Each numeric cell also adds its value to Throw_Total_Footer at the same index k,
                ' so each footer total sits under its own column.
                If ReportFilters(19) = "Sales And Sales Return" Then
                    curRowData(k) = FormatDecimalString(tmpSqty, AppGlobals.InventorySettings.QtyDecimal)
                    ' The running total is kept as a string and read back on every row, so it is
                    ' rounded at each step, to QtyDecimal for quantity columns and to
                    ' CurrencyDecimalPlace for amount columns.
                    ' With 2 places, adding 0.333 three times gives 0.33, then 0.66, then 0.99,
                    ' not 1.00.
                    If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                    Throw_Total_Footer(k) = NumberToWords.ConvDBLtoSTR(Throw_Total_Footer(k) + tmpSqty, AppGlobals.InventorySettings.QtyDecimal)
                    k = k + 1
                    curRowData(k) = FormatDecimalString(tmpRqty, AppGlobals.InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                    Throw_Total_Footer(k) = NumberToWords.ConvDBLtoSTR(Throw_Total_Footer(k) + tmpRqty, AppGlobals.InventorySettings.QtyDecimal)
                    k = k + 1
                    ' The net quantity is sale minus return: with the figures above, 10 - 3 = 7 is
                    ' shown and added to the net total.
                    curRowData(k) = FormatDecimalString(tmpSqty - tmpRqty, AppGlobals.InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                    Throw_Total_Footer(k) = NumberToWords.ConvDBLtoSTR(Throw_Total_Footer(k) + (tmpSqty - tmpRqty), AppGlobals.InventorySettings.QtyDecimal)
                    k = k + 1
                Else
                    curRowData(k) = FormatDecimalString(tmpSqty, AppGlobals.InventorySettings.QtyDecimal)
                    ' A blank total entry is first set to 0, because adding a Double to a blank
                    ' string raises a conversion error, while "0" converts cleanly.
                    If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                    Throw_Total_Footer(k) = NumberToWords.ConvDBLtoSTR(Throw_Total_Footer(k) + tmpSqty, AppGlobals.InventorySettings.QtyDecimal)
                    k = k + 1
                End If

                ' Amount cells follow the quantity cells; which variables fill them depends on
                ' filter 19, as set above.
                If ReportFilters(16) = "Y" Then
                    If ReportFilters(19) = "Sales And Sales Return" Then
                        curRowData(k) = FormatDecimalString(tmpRAmt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = NumberToWords.ConvDBLtoSTR(Throw_Total_Footer(k) + tmpRAmt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        k = k + 1
                        curRowData(k) = FormatDecimalString(tmpRetAmt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = NumberToWords.ConvDBLtoSTR(Throw_Total_Footer(k) + tmpRetAmt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        k = k + 1
                        curRowData(k) = FormatDecimalString(tmpRAmt - tmpRetAmt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = NumberToWords.ConvDBLtoSTR(Throw_Total_Footer(k) + (tmpRAmt - tmpRetAmt), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        k = k + 1
                        ' Avg Price shows 0 when the amount or the quantity is 0, instead of
                        ' dividing by a zero quantity. It has no footer total, so its
                        ' Throw_Total_Footer slot is not touched.
                        If tmpRAmt = 0 Or tmpSqty = 0 Then
                            curRowData(k) = FormatDecimalString(0, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        Else
                            ' In this mode the average uses the sale amount and the sale quantity,
                            ' not the net figures: 1000 over 10 gives 100.00 with two currency
                            ' decimals.
                            curRowData(k) = FormatDecimalString(tmpRAmt / tmpSqty, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        k = k + 1
                    Else
                        curRowData(k) = FormatDecimalString(tmpRAmt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = NumberToWords.ConvDBLtoSTR(Throw_Total_Footer(k) + tmpRAmt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        k = k + 1
                        If tmpRAmt = 0 Or tmpSqty = 0 Then
                            curRowData(k) = FormatDecimalString(0, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        Else
                            ' In the other modes, the average divides the shown amount by the
                            ' shown quantity: under Net Sale, 700 over 7 gives 100.00.
                            curRowData(k) = FormatDecimalString(tmpRAmt / tmpSqty, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        k = k + 1
                    End If
                End If

                If ReportFilters(17) = "Y" Then
                    ' The GST cell is the last cell of the row and has its own footer total.
                    curRowData(k) = FormatDecimalString(tmptaxAMt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                    Throw_Total_Footer(k) = NumberToWords.ConvDBLtoSTR(Throw_Total_Footer(k) + tmptaxAMt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    k = k + 1
                End If

                ' funAlternateLineInGrid passes only MastList and curRowData on to FillListValues.
                Call funAlternateLineInGrid(MastList, curRowData, 0, 1, 1, 1, 0)
                ' The ListViewItem takes the first string of the array as its text and the
                ' following strings as its subitems.
                IteMRow = New ListViewItem(curRowData)
                ' The tag joins, with ";", a fixed key, the item name, filters 3 to 9, the voucher
                ' bounds 10 and 12, the date bounds 11 and 13, filters 14 to 17, then 20 and 19,
                ' and mastercode1, followed by a trailing ";". Filters 0 to 2 are left out; the
                ' row's own item name and code take their place. Any code that splits this tag
                ' must use exactly these positions.
                IteMRow.Tag = "SalesItemWiseStandardDateVoucherWise1;" & rsTemp.Fields("ItemName").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(12) & ";" & ReportFilters(11) & ";" & ReportFilters(13) & ";" & ReportFilters(14) & ";" & ReportFilters(15) & ";" & ReportFilters(16) & ";" & ReportFilters(17) & ";" & ReportFilters(20) & ";" & ReportFilters(19) & ";" & rsTemp.Fields("mastercode1").Value & ";"

                MastList.Items.Add(IteMRow)
            End If
            ' MoveNext runs whether or not the row was shown, so hidden Net Sale rows still
            ' advance the progress bar.
            rsTemp.MoveNext()


        Loop
        ' ShowListTotal gets the accumulated totals, and its result replaces the caller's array
        ' through the ByRef parameter. The abort jump skips this step.
        Throw_Total_Footer = funAppendItemTotal(MastList, Throw_Total_Footer)
' EndF is reached by the early refresh exit, by the abort jump and by the normal end. Each path
' leaves tmpentercnt and reportAbort True and the progress bar hidden.
EndF:
        MastList.EndUpdate()

        BL.Variables.tmpentercnt = True
        BL.Variables.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

#Region "Helpers under the names this report class calls them"
    ' Each hands on to the one helper or instance that does the step: the MasterService, query,
    ' master and configuration instances and the settings of AppGlobals, its ClearReportLabels,
    ' ApplyListViewStyle, LoadColumnWidths, FillListValues, ShowListTotal, GetGroupMemberCodes and
    ' GetBranchSeriesCodes, NumberToWords.FormatAmount, SqlFormatter's FormatDateLiteral,
    ' FormatCompanyDate, GetMonthNo and GetMonthName, or StockValuationReport.GroupCodeWithUnderGroup.
    Private ReadOnly dbExe As ExecuteQuery = AppGlobals.QueryExecutor
    ''' <summary>
    ''' Like dbExe, the fields gDatabase, GetRecordSet1 and RE take AppGlobals.QueryExecutor when
    ''' the instance is created, so a later replacement of AppGlobals.QueryExecutor does not reach
    ''' them.
    ''' </summary>
    Private ReadOnly gDatabase As ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly GetRecordSet1 As ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly RE As ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly Property objInventorySetting As ConfigurationInfo.udtInventoryConfiguration
        Get
            ' Read from AppGlobals on every access, unlike the executor fields above.
            Return AppGlobals.InventorySettings
        End Get
    End Property
    ''' <summary>
    ''' blankLabels and the nine subs after it, through ShowHeaderFooter, all pass Args to
    ''' ClearReportLabels. Because Args is already an Object array, it goes on as the array itself
    ''' and is not wrapped in a new one.
    ''' </summary>
    Private Sub blankLabels(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub fillFootHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub FillHeadingFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub fillReportHeaderFooterCaption(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Lblrefresh(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ReportHeaderSetting(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ResetReportTotals(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SetMasterListHading(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SetUpReportsFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ShowHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    ''' <summary>
    ''' These five subs, through SetUpListViewColumns, differ only in name: each passes the list to
    ''' ApplyListViewStyle.
    ''' </summary>
    Private Sub autoGenerateColumn(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub ListViewNumericSorting(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub setJustificationStructure(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub SetListItemProperty(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub SetUpListViewColumns(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    ''' <summary>
    ''' These eight subs, including funAppendItemHead and saveMasterListColumnWidth, all call
    ''' LoadColumnWidths with the report name and the list.
    ''' </summary>
    Private Sub ApplyListLayout(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub CalculateReportLength(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub DesignGrid(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub funAppendItemHead(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub loadgrid_GridControl(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadReportColumnchoice(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub saveMasterListColumnWidth(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SetAnalysisColumnWidth(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    ''' <summary>
    ''' These six subs, including funAlternateLineInGrid, pass only MastList and Cells on to
    ''' FillListValues; the Flags values do not reach it.
    ''' </summary>
    Private Sub AddItem(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub AddSpclMastTotal(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub FillListVw(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub FillRowarray(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub funAlternateLineInGrid(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub GenerateTotalRow(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    ''' <summary>
    ''' These four functions return whatever array ShowListTotal builds from the list and the
    ''' totals.
    ''' </summary>
    Private Function ADDValueToTotalFooterNew(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function funAppendItemTotal(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function OpusFooterTotal(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function SetTotalline(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    ''' <summary>
    ''' These four functions pass the amount and the decimal count unchanged to FormatAmount.
    ''' </summary>
    Private Function convert2decimal(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function fg(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ToStringFormat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function Trim_PointValue(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    ''' <summary>
    ''' These five functions pass the date, style and time switch to FormatDateLiteral, with the
    ''' same defaults of 0 and False.
    ''' </summary>
    Private Function ConvertYearMonthDateToString(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function FormatDateString(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function GetStringFromDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function PivotDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function SQ(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    ''' <summary>The first day of month Month, and of the month after it, as SQL date literals.</summary>
    Private Function SqlFromDate(ByVal Month As Object) As String
        Return FilterStringGet(Month)
    End Function
    ''' <summary>
    ''' AddMonths(1) moves the date from conDate one month forward. It keeps the day where it can
    ''' and clamps it to the last day of the month otherwise, so the first of a month always becomes
    ''' the first of the next.
    ''' </summary>
    Private Function SqlToDate(ByVal Month As Object) As String
        Return FormatDateLiteral(conDate(Month).AddMonths(1), 0, False)
    End Function
    ''' <summary>
    ''' These seven functions pass the date alone to FormatCompanyDate.
    ''' </summary>
    Private Function as400(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ConvertDateTimeIntoString(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function DatetoStringLocalFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function Format_BS_Date(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function GetDateStringInBritishFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ToAltCalendarDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ToNepaliDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ConvertMonthShortCodeMiti(ByVal MonthName As String) As Integer
        ' Both month-code functions return GetMonthNo for the given name.
        Return GetMonthNo(MonthName)
    End Function
    Private Function ConvertYearShortCodeBS(ByVal MonthName As String) As Integer
        Return GetMonthNo(MonthName)
    End Function
    Private Function GetBSMonthName(ByVal Month As Integer, Optional ByVal Abbreviate As Boolean = False) As String
        ' Both month-name functions go through this class's GetMonthName, which forwards to
        ' SqlFormatter.GetMonthName.
        Return GetMonthName(Month, Abbreviate)
    End Function
    Private Function GetMonthNameMiti(ByVal Month As Integer, Optional ByVal Abbreviate As Boolean = False) As String
        Return GetMonthName(Month, Abbreviate)
    End Function
    ''' <summary>
    ''' These twenty functions pass only GroupNames to GroupCodeWithUnderGroup; IsGroup has no
    ''' effect on the result.
    ''' </summary>
    Private Function FillGroupString(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function FillItemGroupString(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function FillMCgroupString(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function FindAcGroupOfBelow(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function FindMasterGroupOfBelow(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function FindMCGroupOfBelow(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetAccountGroupCodes(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetAllGroupName(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetItemGroupCodeSelected(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetMasterCodeForReports(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetMasterCodes(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetMasterGroupCodeSelected(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetMCGroupCodeSelected(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetPKCCGroupCodes(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetStockGroupCodes(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function TreePlanGp(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function TreePlanMC(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function XchangeGroup(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function XchangeMasterGroup(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function XchangeMCGroup(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    ''' <summary>
    ''' These four functions pass both the branch name and the group switch to GetBranchSeriesCodes.
    ''' </summary>
    Private Function BranchNameToBranchCode4WhereUse(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    Private Function GetBranchCode(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    Private Function GetReportBranchString(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    Private Function GetSingleFieldValue(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    ' The state, helpers and database model the sale reports reach through ModuleERP, UnitModule,
    ' Common_Procedures and Database_Settings.
    Private ReadOnly Property ModuleERP As SalePurchaseModule
        Get
            ' Returns this instance, so code written as ModuleERP.Member calls that member of this
            ' class.
            Return Me
        End Get
    End Property
    ''' <summary>
    ''' ErpState and CurrentSession are each a new ReportOptions for every SalePurchaseModule
    ''' instance. They are separate from the shared BL.Variables that the report method reads, so
    ''' flags set on them do not reach BL.Variables.reportAbort.
    ''' </summary>
    Private ReadOnly ErpState As New StockValuationReport.ReportOptions
    Private ReadOnly Property UnitModule As SalePurchaseModule
        Get
            ' Returns this instance, so UnitModule.Member resolves to this class.
            Return Me
        End Get
    End Property
    Private Sub ClearHeading(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    ''' <summary>
    ''' Passes the list to ApplyListViewStyle, like the other style wrappers.
    ''' </summary>
    Private Sub body_from_south(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    ''' <summary>
    ''' Passes only the list and the cells to FillListValues.
    ''' </summary>
    Private Sub total_Acc_side_optimize_list(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private ReadOnly Property Common_Procedures As SalePurchaseModule
        Get
            ' Returns this instance, so Common_Procedures.Member resolves to this class.
            Return Me
        End Get
    End Property
    Private ReadOnly CurrentSession As New StockValuationReport.ReportOptions
    ''' <summary>
    ''' StandardDateType is fixed at compile time to CompanyDateTypeAD.
    ''' </summary>
    Private Const StandardDateType As String = CompanyDateTypeAD
    ''' <summary>
    ''' Reads and writes AppGlobals.ProgressCounter, so every instance shares one counter, which is
    ''' separate from BL.SubReportQty.
    ''' </summary>
    Private Property ProgressCounter As Long
        Get
            Return AppGlobals.ProgressCounter
        End Get
        Set(ByVal value As Long)
            AppGlobals.ProgressCounter = value
        End Set
    End Property
    Private Sub ClearReportLabels(ByVal ParamArray Args() As Object)
        ' The AppGlobals qualifier is required: an unqualified ClearReportLabels inside this class
        ' would call this sub itself.
        AppGlobals.ClearReportLabels(Args)
    End Sub
    Private Sub PrepareListView(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub ApplyColumnLayout(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub FormatListRow(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Function GetMonthNumber(ByVal MonthName As String) As Integer
        Return GetMonthNo(MonthName)
    End Function
    Private Function GetMonthName(ByVal Month As Integer, Optional ByVal Abbreviate As Boolean = False) As String
        ' Qualified with SqlFormatter for the same reason; an unqualified GetMonthName here would
        ' call this function.
        Return SqlFormatter.GetMonthName(Month, Abbreviate)
    End Function
    ''' <summary>The condition on dated for the months FromMonth to ToMonth of the financial year.</summary>
    Private Function GetDateFilter(ByVal FromMonth As Object, ByVal ToMonth As Object) As String
        ' get_date builds the condition. This function and the eight after it, through
        ' getDateFilterForQuery, pass both months to it unchanged.
        Return get_date(FromMonth, ToMonth)
    End Function
    Private Function GetDateFilterCustom(ByVal FromMonth As Object, ByVal ToMonth As Object) As String
        Return get_date(FromMonth, ToMonth)
    End Function
    Private Function BetweenDateBS(ByVal FromMonth As Object, ByVal ToMonth As Object) As String
        Return get_date(FromMonth, ToMonth)
    End Function
    Private Function BetweenDateAD(ByVal FromMonth As Object, ByVal ToMonth As Object) As String
        Return get_date(FromMonth, ToMonth)
    End Function
    Private Function GetQueryDateBS(ByVal FromMonth As Object, ByVal ToMonth As Object) As String
        Return get_date(FromMonth, ToMonth)
    End Function
    Private Function GetQueryDateMiti(ByVal FromMonth As Object, ByVal ToMonth As Object) As String
        Return get_date(FromMonth, ToMonth)
    End Function
    Private Function DateRangeFilter(ByVal FromMonth As Object, ByVal ToMonth As Object) As String
        Return get_date(FromMonth, ToMonth)
    End Function
    Private Function NepaliDateRangeFilter(ByVal FromMonth As Object, ByVal ToMonth As Object) As String
        Return get_date(FromMonth, ToMonth)
    End Function
    Private Function getDateFilterForQuery(ByVal FromMonth As Object, ByVal ToMonth As Object) As String
        Return get_date(FromMonth, ToMonth)
    End Function
    ''' <summary>The first and the last day of month Month of the financial year.</summary>
    Private Function getDateStringFromStructureDate(ByVal Month As Object) As Date
        Return conDate(Month)
    End Function
    Private Function getDateFromStructureDateString(ByVal Month As Object) As Date
        ' The last-day side comes from conToDate, while the first-day side above comes from
        ' conDate.
        Return conToDate(Month)
    End Function
    ''' <summary>
    ''' The numbers of the months from FromDate's to ToDate's, separated by ";" (at most twelve).
    ''' </summary>
    Private Function getFinancialMonthRange(ByVal FromDate As Date, ByVal ToDate As Date) As String
        Dim Months As New List(Of String)
        ' Starting at the first of FromDate's month means a FromDate late in a month still counts
        ' that month. Because month starts are compared with ToDate, ToDate's own month counts for
        ' any day in it.
        Dim MonthStart As Date = DateSerial(Year(FromDate), Month(FromDate), 1)
        ' Example: a FromDate in mid-November and a ToDate in early February give "11;12;1;2". The
        ' count limit stops at twelve numbers, so a span longer than a year lists each month
        ' number once. A ToDate before the first of FromDate's month gives empty text.
        Do While MonthStart <= ToDate And Months.Count < 12
            Months.Add(CStr(Month(MonthStart)))
            MonthStart = MonthStart.AddMonths(1)
        Loop
        Return Join(Months.ToArray(), ";")
    End Function
    Private Function getMonthFromNo(ByVal MonthNo As String) As String
        ' CInt raises an error for text that is not a number. Abbreviate is fixed at False, so the
        ' full month name is returned.
        Return GetMonthName(CInt(MonthNo), False)
    End Function
    ''' <summary>The database model the company files are opened as ("Acc_Model").</summary>
    Private ReadOnly Property Database_Settings As SalePurchaseModule
        Get
            Return Me
        End Get
    End Property
    Private ReadOnly Property DatabaseType As String
        Get
            ' DatabaseType and the three properties after it all return
            ' DatabaseHandles.ActiveModel, read again on every access.
            Return DatabaseHandles.ActiveModel
        End Get
    End Property
    Private ReadOnly Property Acc_Prefer As String
        Get
            Return DatabaseHandles.ActiveModel
        End Get
    End Property
    Private ReadOnly Property AppDataModel As String
        Get
            Return DatabaseHandles.ActiveModel
        End Get
    End Property
    Private ReadOnly Property Comp_BillWiseSuffix As String
        Get
            Return DatabaseHandles.ActiveModel
        End Get
    End Property
    ''' <summary>Microsoft.VisualBasic.DateFormat, which SqlFormatter.DateFormat would hide here.</summary>
    Private Enum DateFormat
        ''' <summary>
        ''' Only GeneralDate is declared, so using any other DateFormat member inside this class
        ''' will not compile.
        ''' </summary>
        GeneralDate = Microsoft.VisualBasic.DateFormat.GeneralDate
    End Enum
#End Region
End Class

''' <summary>
''' What the item-wise sale analysis (SalePurchaseModule.vb) reaches as BL: the report state, its
''' list style and the row counter of its progress bar.
''' </summary>
Friend NotInheritable Class BasicLogic
    ''' <summary>
    ''' Shared, so every report and every instance reads and writes the same reportAbort,
    ''' tmpentercnt, branch settings and selected-code lists.
    ''' </summary>
    Public Shared ReadOnly Variables As New StockValuationReport.ReportOptions
    ''' <summary>
    ''' Set to 1 before each report loop and increased once per record read.
    ''' </summary>
    Public Shared SubReportQty As Long
    ''' <summary>
    ''' Applies the shared list style only; the report sets View, GridLines and FullRowSelect itself
    ''' after calling this.
    ''' </summary>
    Public Shared Sub FormatListview(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
End Class
