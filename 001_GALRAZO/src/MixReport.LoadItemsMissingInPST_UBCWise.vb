' Builds the "Item Missing In PST - UBC Wise" list: each combination of a qualifying item,
' mastercode1, para1..para5 and bcn that has itemparameterdetails rows but no voucher-type-36 row
' in the chosen date range, and whose summed main book stock up to the stock date is non-zero. One
' method does the whole job in order. It picks the stock-unit columns from filter 7, lays out the
' ListView columns, writes the date headers, runs one SQL query through
' QueryExecutor.RunSqlQueryReturn, then walks the recordset and adds one row per combination. The
' column layout and the per-row fill test the same conditions in the same order (filters 5 and 6,
' NumberofParameter, the three stock flags), so the two must change together. State it shares with
' the wider program is the ByRef ReportReload flag, Company.reportAbort, Company.tmpentercnt and
' RecCnt, and each row's Tag holds a semicolon-separated record of codes, quantities and prices.
Partial Public Class MixReport

    ''' <summary>
    ''' ReportFilters is read by position: 0 and 1 are the date range, 2 is the stock (as-on) date,
    ''' 4 is the master1 column used as item name, 5 and 6 are "Y" to show location and group, and 7
    ''' is the unit mode ("All", "Main", "Alternate" or "Sub").
    ''' </summary>
    Public Sub LoadItemsMissingInPST_UBCWise(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Const AD As String = CompanyDateTypeAD
        Dim ParamMaster As GALRAZO.MasterService = AppGlobals.MasterData
        ' Two paths: when the checkbox is checked and the caller's flag is already True, no query
        ' runs and the method only raises the Company flags, hides the progress bar and pumps
        ' pending messages. Any other combination rebuilds the report.
        If RefreshReport.Checked = True And ReportReload = True Then
            Company.tmpentercnt = True
            Company.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Setting the ByRef flag here means a later call with RefreshReport checked takes the
            ' stop path above instead of rebuilding.
            ReportReload = True
            LableHading.Text = "Item Missing In PST - UBC Wise"
            MastList.Items.Clear()
            MastList.Refresh()
            MastList.Columns.Clear()
            ' The main stock column is on by default, and only "Alternate" and "Sub" turn it off.
            ' "Main", or any value of filter 7 not matched below, leaves just the main quantity
            ' column.
            Dim SplitStockQty As Boolean = True
            Dim AlterStockOn As Boolean = False
            Dim SubStockOn As Boolean = False
            ' Under "All" the alternate and sub columns appear only when InventorySettings enables
            ' those units. For example, AltUnit True and SubUnit False gives the Main and Alt
            ' columns.
            If ReportFilters.Item(7) = "All" Then
                If InventorySettings.AltUnit = True Then
                    AlterStockOn = True
                End If
                If InventorySettings.SubUnit = True Then
                    SubStockOn = True
                End If
            ElseIf ReportFilters.Item(7) = "Main" Then
                SplitStockQty = True
            ElseIf ReportFilters.Item(7) = "Alternate" Then
                AlterStockOn = True
                SplitStockQty = False
            ElseIf ReportFilters.Item(7) = "Sub" Then
                SubStockOn = True
                SplitStockQty = False
            End If

            ' Columns are added in the same order the fill loop writes NewRow through RwCnt. With
            ' group and location on, NumberofParameter 2 and mode "Main", the columns are Item
            ' Name, Group, Location, UBC, caption 1, caption 2, Book Stock (Main) and Unit, which
            ' is indexes 0 to 7.
            MastList.Columns.Add("Item Name", 220, HorizontalAlignment.Center)
            If ReportFilters.Item(6) = "Y" Then
                MastList.Columns.Add("Group", 150, HorizontalAlignment.Center)
            End If
            If ReportFilters.Item(5) = "Y" Then
                MastList.Columns.Add("Location", 150, HorizontalAlignment.Left)
            End If
            ' The UBC column is always present and receives the bcn field of each row.
            MastList.Columns.Add("UBC", 100, HorizontalAlignment.Left)
            ' A NumberofParameter outside 1 to 5 adds no parameter columns. The fill loop applies
            ' the same test, so headers and cells stay aligned.
            If InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption1, 100, HorizontalAlignment.Left)
            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption1, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption2, 100, HorizontalAlignment.Left)
            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption1, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption2, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption3, 100, HorizontalAlignment.Left)
            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption1, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption2, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption3, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption4, 100, HorizontalAlignment.Left)
            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption1, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption2, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption3, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption4, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption5, 100, HorizontalAlignment.Left)
            End If
            ' Stock columns go main, alternate, sub, which is the order the loop writes the three
            ' totals.
            If SplitStockQty = True Then
                MastList.Columns.Add("Book Stock (Main)", 100, HorizontalAlignment.Right)
            End If
            If AlterStockOn = True Then
                MastList.Columns.Add("Book Stock (Alt)", 100, HorizontalAlignment.Right)
            End If
            If SubStockOn = True Then
                MastList.Columns.Add("Book Stock (Sub)", 100, HorizontalAlignment.Right)
            End If

            ' Unit always shows the main unit name, even when only the alternate or sub quantity
            ' is displayed.
            MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            MastList.MultiSelect = True

            Call prcAssignListViewItemByMaster("ItemsMissingInPST", MastList)

            ' NewRow has 26 slots (0 to 25). The widest layout is 13 columns (name, group,
            ' location, UBC, five parameters, three stock columns, unit), so clearing the first 20
            ' per record covers every slot that is written.
            Dim NewRow(25) As String
            ' When the company date type equals the AD constant the filter dates go through ASD.
            ' Otherwise they are parsed with CDate and shown as dd-MM-yyyy.
            If Company.Comp_CompanyDateType = AD Then
                Lbl_Header2.Text = "Date From : " & ASD(ReportFilters.Item(0)) & " To : " & ASD(ReportFilters.Item(1))
            Else
                Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters.Item(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy")
            End If
            ' Filter 2 is the as-on date that bounds every stock sum and price lookup in the
            ' query.
            If Company.Comp_CompanyDateType = AD Then
                Lbl_Header4.Text = "Stock Date As On : " & ASD(ReportFilters.Item(2))
            Else
                Lbl_Header4.Text = "Stock Date As On : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")
            End If

            ' Because RecCnt starts at 1, the first record already moves the progress bar and the
            ' last record brings it to exactly 100.
            RecCnt = 1
            Dim LI As ListViewItem
            Dim Rptstr As String
            Dim Rsrep As New ADODB.Recordset
            Dim RwCnt As Integer

            ' The inner query groups itemparameterdetails by itemcode, mastercode1, para1..para5
            ' and bcn, so each result row is one such combination. The outer query only filters by
            ' group and sorts.
            Rptstr = "select * from (select  "
            ' The column named by filter 4 is pasted into the SQL text as the item name, so it
            ' must be a valid master1 column. It also becomes the sort key through the Iname
            ' alias.
            Rptstr = Rptstr & " tb2.itemcode,(select " & ReportFilters.Item(4) & " from master1 where code=tb2.itemcode) as Iname"
            Rptstr = Rptstr & " ,(select parentgrp from master1 where code=tb2.itemcode) as grpcode"
            ' The group name is found in two steps: the item's parentgrp code, then that code's
            ' name in master1. The code itself is returned separately as grpcode for the Tag.
            Rptstr = Rptstr & " ,(select m1.name from master1 as m1 where m1.code in (select parentgrp from master1 where code=tb2.itemcode)) as grp"
            Rptstr = Rptstr & " ,tb2.mastercode1,(select name from master1 where code=tb2.mastercode1) as MCname"
            Rptstr = Rptstr & " ,tb2.para1,tb2.para2,tb2.para3,tb2.para4,tb2.para5,tb2.bcn"

            ' The main unit is master1.v1 of the item. The alternate and sub units below follow
            ' the same pattern with v4 and v8, each returning both the code and the looked-up
            ' name.
            Rptstr = Rptstr & " ,(select v1 from master1 where code=tb2.itemcode) as MUnitcode"
            Rptstr = Rptstr & " ,(select m1.name from master1 as m1 where m1.code in (select v1 from master1 where code=tb2.itemcode)) as MUnit"

            ' Main book stock is split into two correlated sums over the same combination up to
            ' the stock date. This one covers vchtype 2, 3, 9 and 10 and leaves out AdjRecType 25
            ' and 8. The next one covers its own list with no AdjRecType test. The loop adds the
            ' two, so a vchtype in neither list is never counted. A sum over no rows comes back
            ' NULL and is treated as 0.
            Rptstr = Rptstr & " ,(select sum(t2.mainqty) from itemparameterdetails as t2 where t2.itemcode=tb2.itemcode and t2.mastercode1=tb2.mastercode1 and t2.para1=tb2.para1 and t2.para2=tb2.para2 and t2.para3=tb2.para3 and t2.para4=tb2.para4 and t2.para5=tb2.para5 and t2.bcn=tb2.bcn and t2.vchtype in (2,3,9,10) and t2.AdjRecType not in (25,8) "
            Rptstr = Rptstr & "  and t2.vchdate <=   " & DateToSql(CDate(ReportFilters.Item(2)), 0, False) & " "
            Rptstr = Rptstr & "  ) as Mstockqty"
            ' Second half of the main total. Its vchtype list does not overlap the first one, so
            ' no row is counted twice.
            Rptstr = Rptstr & " ,(select sum(t2.mainqty) from itemparameterdetails as t2 where t2.itemcode=tb2.itemcode and t2.mastercode1=tb2.mastercode1 and t2.para1=tb2.para1 and t2.para2=tb2.para2 and t2.para3=tb2.para3 and t2.para4=tb2.para4 and t2.para5=tb2.para5 and t2.bcn=tb2.bcn and t2.vchtype in (11,4,8,5,6,7,40,41,0)"
            Rptstr = Rptstr & "  and t2.vchdate <=   " & DateToSql(CDate(ReportFilters.Item(2)), 0, False) & " "
            Rptstr = Rptstr & "   ) as Mstockqty1"

            Rptstr = Rptstr & " ,(select v4 from master1 where code=tb2.itemcode) as Aunitcode"
            Rptstr = Rptstr & " ,(select m1.name from master1 as m1 where m1.code in (select v4 from master1 where code=tb2.itemcode)) as AUnit"

            ' The alternate quantity uses the same two-part split and the same filters as the main
            ' quantity, summing altqty instead.
            Rptstr = Rptstr & " ,(select sum(t2.altqty) from itemparameterdetails as t2 where t2.itemcode=tb2.itemcode and t2.mastercode1=tb2.mastercode1 and t2.para1=tb2.para1 and t2.para2=tb2.para2 and t2.para3=tb2.para3 and t2.para4=tb2.para4 and t2.para5=tb2.para5 and t2.bcn=tb2.bcn and t2.vchtype in (2,3,9,10) and t2.AdjRecType not in (25,8) "
            Rptstr = Rptstr & "  and t2.vchdate <=   " & DateToSql(CDate(ReportFilters.Item(2)), 0, False) & " "
            Rptstr = Rptstr & "  ) as Astockqty "
            Rptstr = Rptstr & " ,(select sum(t2.altqty) from itemparameterdetails as t2 where t2.itemcode=tb2.itemcode and t2.mastercode1=tb2.mastercode1 and t2.para1=tb2.para1 and t2.para2=tb2.para2 and t2.para3=tb2.para3 and t2.para4=tb2.para4 and t2.para5=tb2.para5 and t2.bcn=tb2.bcn and t2.vchtype in (11,4,8,5,6,7,40,41,0)"
            Rptstr = Rptstr & "  and t2.vchdate <=   " & DateToSql(CDate(ReportFilters.Item(2)), 0, False) & " "
            Rptstr = Rptstr & "  ) as Astockqty1 "

            Rptstr = Rptstr & " ,(select v8 from master1 where code=tb2.itemcode) as SUnitcode"
            Rptstr = Rptstr & " ,(select m1.name from master1 as m1 where m1.code in (select v8 from master1 where code=tb2.itemcode)) as SUnit"

            ' The sub quantity uses the same split again on subqty. Only the main total decides
            ' whether a row is shown, but all three totals go into the Tag.
            Rptstr = Rptstr & " ,(select sum(t2.subqty) from itemparameterdetails as t2 where t2.itemcode=tb2.itemcode and t2.mastercode1=tb2.mastercode1 and t2.para1=tb2.para1 and t2.para2=tb2.para2 and t2.para3=tb2.para3 and t2.para4=tb2.para4 and t2.para5=tb2.para5 and t2.bcn=tb2.bcn and t2.vchtype in (2,3,9,10) and t2.AdjRecType not in (25,8) "
            Rptstr = Rptstr & "  and t2.vchdate <=   " & DateToSql(CDate(ReportFilters.Item(2)), 0, False) & " "
            Rptstr = Rptstr & "  ) as Sstockqty "
            Rptstr = Rptstr & " ,(select sum(t2.subqty) from itemparameterdetails as t2 where t2.itemcode=tb2.itemcode and t2.mastercode1=tb2.mastercode1 and t2.para1=tb2.para1 and t2.para2=tb2.para2 and t2.para3=tb2.para3 and t2.para4=tb2.para4 and t2.para5=tb2.para5 and t2.bcn=tb2.bcn and t2.vchtype in (11,4,8,5,6,7,40,41,0) "
            Rptstr = Rptstr & "  and t2.vchdate <=   " & DateToSql(CDate(ReportFilters.Item(2)), 0, False) & " "
            Rptstr = Rptstr & "  ) as Sstockqty1 "

            ' Each price is taken from the most recent row by vchdate among types 0, 2, 4, 6 and 8
            ' on or before the stock date. When several rows share that latest date, the database
            ' decides which one TOP 1 returns. With no such row the value is NULL.
            Rptstr = Rptstr & " ,(select top 1 saleprice1 from itemparameterdetails as t2 where t2.itemcode=tb2.itemcode and t2.mastercode1=tb2.mastercode1 and t2.para1=tb2.para1 and t2.para2=tb2.para2 and t2.para3=tb2.para3 and t2.para4=tb2.para4 and t2.para5=tb2.para5 and t2.bcn=tb2.bcn and t2.vchtype in (0,2,4,6,8)"
            Rptstr = Rptstr & "  and t2.vchdate <=   " & DateToSql(CDate(ReportFilters.Item(2)), 0, False) & " "
            Rptstr = Rptstr & "  order by vchdate desc) as Sp1  "
            Rptstr = Rptstr & " ,(select top 1 saleprice2 from itemparameterdetails as t2 where t2.itemcode=tb2.itemcode and t2.mastercode1=tb2.mastercode1 and t2.para1=tb2.para1 and t2.para2=tb2.para2 and t2.para3=tb2.para3 and t2.para4=tb2.para4 and t2.para5=tb2.para5 and t2.bcn=tb2.bcn and t2.vchtype in (0,2,4,6,8) "
            Rptstr = Rptstr & "  and t2.vchdate <=   " & DateToSql(CDate(ReportFilters.Item(2)), 0, False) & " "
            Rptstr = Rptstr & "   order by vchdate desc) as Sp2  "
            Rptstr = Rptstr & " ,(select top 1 saleprice3 from itemparameterdetails as t2 where t2.itemcode=tb2.itemcode and t2.mastercode1=tb2.mastercode1 and t2.para1=tb2.para1 and t2.para2=tb2.para2 and t2.para3=tb2.para3 and t2.para4=tb2.para4 and t2.para5=tb2.para5 and t2.bcn=tb2.bcn and t2.vchtype in (0,2,4,6,8) "
            Rptstr = Rptstr & "  and t2.vchdate <=   " & DateToSql(CDate(ReportFilters.Item(2)), 0, False) & " "
            Rptstr = Rptstr & "  order by vchdate desc) as Sp3  "
            ' The MRP lookup follows the same latest-row rule as the three sale prices.
            Rptstr = Rptstr & " ,(select top 1 MRP from itemparameterdetails as t2 where t2.itemcode=tb2.itemcode and t2.mastercode1=tb2.mastercode1 and t2.para1=tb2.para1 and t2.para2=tb2.para2 and t2.para3=tb2.para3 and t2.para4=tb2.para4 and t2.para5=tb2.para5 and t2.bcn=tb2.bcn and t2.vchtype in (0,2,4,6,8) "
            Rptstr = Rptstr & "  and t2.vchdate <=   " & DateToSql(CDate(ReportFilters.Item(2)), 0, False) & " "
            Rptstr = Rptstr & "  order by vchdate desc) as mrp  "

            ' The left join pairs each tb2 row with type-36 rows for the same item, mastercode1,
            ' parameters and bcn. The type and date tests sit in the ON clause, so a combination
            ' with no match still yields its tb2 row with NULL tb3 columns.
            Rptstr = Rptstr & " from itemparameterdetails as tb2 left join itemparameterdetails as tb3 on tb2.itemcode=tb3.itemcode"
            Rptstr = Rptstr & " and tb2.mastercode1=tb3.mastercode1 and tb2.para1=tb3.para1 and tb2.para2=tb3.para2 and tb2.para3=tb3.para3 and tb2.para4=tb3.para4 and tb2.para5=tb3.para5 and tb2.bcn=tb3.bcn "
            Rptstr = Rptstr & " and  tb3.vchtype=36 "

            ' The date range from filters 0 and 1 applies only to the joined tb3 rows (a count in the
            ' range drops the barcode). All quantities and prices use the stock date.
            Rptstr = Rptstr & " and tb3.vchdate>=" & DateToSql(CDate(ReportFilters.Item(0)), 0, False) & ""
            Rptstr = Rptstr & " and tb3.vchdate <=" & DateToSql(CDate(ReportFilters.Item(1)), 0, False) & ""
            ' Testing tb3.itemcode for NULL keeps only combinations that had no type-36 row in the
            ' range, and type-36 rows of tb2 itself are excluded. For example, a bcn with a
            ' type-36 row dated inside the range disappears entirely, while one whose only type-36
            ' row is dated before the range stays.
            Rptstr = Rptstr & " where (tb2.vchtype <> 36 And tb3.itemcode Is null) "

            ' Only items whose master1 row has mastertype 6, b5 = 0, b6 <> 0, b7 = 0 and b8 = 0
            ' are considered.
            Rptstr = Rptstr & " and tb2.itemcode in (select code from master1 where b5=0 and b6<>0 and b7=0 and b8=0 and mastertype=6)"

            ' The correlated subqueries refer only to grouped tb2 columns, so each combination
            ' gets a single set of totals and prices regardless of how many rows it grouped.
            Rptstr = Rptstr & " group by tb2.itemcode,tb2.mastercode1,tb2.para1,tb2.para2,tb2.para3,tb2.para4,tb2.para5,tb2.bcn) as v "
            ' Rows survive only if their group is a mastertype 5 master with b7 <> 0 and V21 = 0.
            ' An item whose parentgrp lookup is NULL fails the IN test and is dropped.
            Rptstr = Rptstr & " where grpcode in (select code from master1 where b7<>0 and V21=0 and mastertype=5) order by Iname"

            Rsrep = QueryExecutor.RunSqlQueryReturn(Rptstr, 1)
            While Not Rsrep.EOF
                ' reportAbort is checked before each record, so raising it elsewhere stops the
                ' fill after the current row. Rows already added stay in the list.
                If Company.reportAbort = True Then Exit While
                Dim BookStockQty As Double
                Dim AftBookStockQty As Double
                Dim SubBookStockQty As Double
                ' With 4 records the bar reads 25, 50, 75 and 100. The division is floating point,
                ' and the result is converted to the bar's Integer Value.
                PrgressBar.Value = (RecCnt / Rsrep.RecordCount) * 100
                RecCnt = RecCnt + 1
                ' These slots are cleared on every record because a DBNull field leaves its slot
                ' unassigned, which would otherwise show the previous row's value.
                NewRow(0) = ""
                NewRow(1) = ""
                NewRow(2) = ""
                NewRow(3) = ""
                NewRow(4) = ""
                NewRow(5) = ""
                NewRow(6) = ""
                NewRow(7) = ""
                NewRow(8) = ""
                NewRow(9) = ""
                NewRow(10) = ""
                NewRow(11) = ""
                NewRow(12) = ""
                NewRow(13) = ""
                NewRow(14) = ""
                NewRow(15) = ""
                NewRow(16) = ""
                NewRow(17) = ""
                NewRow(18) = ""
                NewRow(19) = ""

                ' RwCnt goes back to column 0 and the three totals go back to 0 for each record.
                RwCnt = 0
                BookStockQty = 0
                AftBookStockQty = 0
                SubBookStockQty = 0
                ' Each total is the sum of its two query halves, with NULL counted as 0. For
                ' example, Mstockqty 12 and Mstockqty1 NULL give 12.
                If IsDBNull(Rsrep.Fields("Mstockqty").Value) = False Then
                    BookStockQty = BookStockQty + Rsrep.Fields("Mstockqty").Value
                End If
                If IsDBNull(Rsrep.Fields("Mstockqty1").Value) = False Then
                    BookStockQty = BookStockQty + Rsrep.Fields("Mstockqty1").Value
                End If

                If IsDBNull(Rsrep.Fields("Astockqty").Value) = False Then
                    AftBookStockQty = AftBookStockQty + Rsrep.Fields("Astockqty").Value
                End If
                If IsDBNull(Rsrep.Fields("Astockqty1").Value) = False Then
                    AftBookStockQty = AftBookStockQty + Rsrep.Fields("Astockqty1").Value
                End If

                If IsDBNull(Rsrep.Fields("Sstockqty").Value) = False Then
                    SubBookStockQty = SubBookStockQty + Rsrep.Fields("Sstockqty").Value
                End If
                If IsDBNull(Rsrep.Fields("Sstockqty1").Value) = False Then
                    SubBookStockQty = SubBookStockQty + Rsrep.Fields("Sstockqty1").Value
                End If

                ' Only the main-unit total decides whether a row appears, whatever filter 7
                ' selects. For example, halves of 5 and -5 sum to 0 and drop the row even when the
                ' alternate total is non-zero. The test is an exact comparison with 0.
                If BookStockQty <> 0 Then

                    ' Each cell advances RwCnt even when its value is NULL, and the conditional
                    ' cells advance it only when their column was added. This keeps every value
                    ' under its header.
                    If IsDBNull(Rsrep.Fields("Iname").Value) = False Then
                        NewRow(RwCnt) = Rsrep.Fields("Iname").Value
                    End If
                    RwCnt = RwCnt + 1

                    If ReportFilters.Item(6) = "Y" Then
                        If IsDBNull(Rsrep.Fields("grp").Value) = False Then
                            NewRow(RwCnt) = Rsrep.Fields("grp").Value
                        End If
                        RwCnt = RwCnt + 1
                    End If

                    If ReportFilters.Item(5) = "Y" Then
                        If IsDBNull(Rsrep.Fields("MCname").Value) = False Then
                            NewRow(RwCnt) = Rsrep.Fields("MCname").Value
                        End If
                        RwCnt = RwCnt + 1
                    End If

                    ' These variables keep the raw codes for the Tag, while the visible cells get
                    ' display names. Parameters beyond NumberofParameter stay as empty strings.
                    Dim Param1, Param2, Param3, Param4, Param5, UBcode As String
                    Param1 = ""
                    Param2 = ""
                    Param3 = ""
                    Param4 = ""
                    Param5 = ""
                    UBcode = ""

                    ' bcn fills both the UBC cell and UBcode. When bcn is NULL both stay empty but
                    ' the column still advances.
                    If IsDBNull(Rsrep.Fields("bcn").Value) = False Then
                        NewRow(RwCnt) = Rsrep.Fields("bcn").Value
                    End If
                    If IsDBNull(Rsrep.Fields("bcn").Value) = False Then
                        UBcode = Rsrep.Fields("bcn").Value
                    End If
                    RwCnt = RwCnt + 1
                    ' These are the same NumberofParameter branches as the header layout. Each
                    ' visible cell gets the code passed through
                    ' ParamMaster.MasterParameterCode2Name, while the raw code goes to
                    ' Param1..Param5.
                    If InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                        If IsDBNull(Rsrep.Fields("para1").Value) = False Then
                            NewRow(RwCnt) = ParamMaster.MasterParameterCode2Name(Rsrep.Fields("para1").Value)
                        End If
                        If IsDBNull(Rsrep.Fields("para1").Value) = False Then
                            Param1 = Rsrep.Fields("para1").Value
                        End If
                        RwCnt = RwCnt + 1
                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                        If IsDBNull(Rsrep.Fields("para1").Value) = False Then
                            NewRow(RwCnt) = ParamMaster.MasterParameterCode2Name(Rsrep.Fields("para1").Value)
                        End If
                        If IsDBNull(Rsrep.Fields("para1").Value) = False Then
                            Param1 = Rsrep.Fields("para1").Value
                        End If
                        RwCnt = RwCnt + 1
                        If IsDBNull(Rsrep.Fields("para2").Value) = False Then
                            NewRow(RwCnt) = ParamMaster.MasterParameterCode2Name(Rsrep.Fields("para2").Value)
                        End If
                        If IsDBNull(Rsrep.Fields("para2").Value) = False Then
                            Param2 = Rsrep.Fields("para2").Value
                        End If
                        RwCnt = RwCnt + 1
                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                        If IsDBNull(Rsrep.Fields("para1").Value) = False Then
                            NewRow(RwCnt) = ParamMaster.MasterParameterCode2Name(Rsrep.Fields("para1").Value)
                        End If
                        If IsDBNull(Rsrep.Fields("para1").Value) = False Then
                            Param1 = Rsrep.Fields("para1").Value
                        End If
                        RwCnt = RwCnt + 1
                        If IsDBNull(Rsrep.Fields("para2").Value) = False Then
                            NewRow(RwCnt) = ParamMaster.MasterParameterCode2Name(Rsrep.Fields("para2").Value)
                        End If
                        If IsDBNull(Rsrep.Fields("para2").Value) = False Then
                            Param2 = Rsrep.Fields("para2").Value
                        End If
                        RwCnt = RwCnt + 1
                        If IsDBNull(Rsrep.Fields("para3").Value) = False Then
                            NewRow(RwCnt) = ParamMaster.MasterParameterCode2Name(Rsrep.Fields("para3").Value)
                        End If
                        If IsDBNull(Rsrep.Fields("para3").Value) = False Then
                            Param3 = Rsrep.Fields("para3").Value
                        End If
                        RwCnt = RwCnt + 1
                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                        If IsDBNull(Rsrep.Fields("para1").Value) = False Then
                            NewRow(RwCnt) = ParamMaster.MasterParameterCode2Name(Rsrep.Fields("para1").Value)
                        End If
                        If IsDBNull(Rsrep.Fields("para1").Value) = False Then
                            Param1 = Rsrep.Fields("para1").Value
                        End If
                        RwCnt = RwCnt + 1
                        If IsDBNull(Rsrep.Fields("para2").Value) = False Then
                            NewRow(RwCnt) = ParamMaster.MasterParameterCode2Name(Rsrep.Fields("para2").Value)
                        End If
                        If IsDBNull(Rsrep.Fields("para2").Value) = False Then
                            Param2 = Rsrep.Fields("para2").Value
                        End If
                        RwCnt = RwCnt + 1
                        If IsDBNull(Rsrep.Fields("para3").Value) = False Then
                            NewRow(RwCnt) = ParamMaster.MasterParameterCode2Name(Rsrep.Fields("para3").Value)
                        End If
                        If IsDBNull(Rsrep.Fields("para3").Value) = False Then
                            Param3 = Rsrep.Fields("para3").Value
                        End If
                        RwCnt = RwCnt + 1
                        If IsDBNull(Rsrep.Fields("para4").Value) = False Then
                            NewRow(RwCnt) = ParamMaster.MasterParameterCode2Name(Rsrep.Fields("para4").Value)
                        End If
                        If IsDBNull(Rsrep.Fields("para4").Value) = False Then
                            Param4 = Rsrep.Fields("para4").Value
                        End If
                        RwCnt = RwCnt + 1
                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                        If IsDBNull(Rsrep.Fields("para1").Value) = False Then
                            NewRow(RwCnt) = ParamMaster.MasterParameterCode2Name(Rsrep.Fields("para1").Value)
                        End If
                        If IsDBNull(Rsrep.Fields("para1").Value) = False Then
                            Param1 = Rsrep.Fields("para1").Value
                        End If
                        RwCnt = RwCnt + 1
                        If IsDBNull(Rsrep.Fields("para2").Value) = False Then
                            NewRow(RwCnt) = ParamMaster.MasterParameterCode2Name(Rsrep.Fields("para2").Value)
                        End If
                        If IsDBNull(Rsrep.Fields("para2").Value) = False Then
                            Param2 = Rsrep.Fields("para2").Value
                        End If
                        RwCnt = RwCnt + 1
                        If IsDBNull(Rsrep.Fields("para3").Value) = False Then
                            NewRow(RwCnt) = ParamMaster.MasterParameterCode2Name(Rsrep.Fields("para3").Value)
                        End If
                        If IsDBNull(Rsrep.Fields("para3").Value) = False Then
                            Param3 = Rsrep.Fields("para3").Value
                        End If
                        RwCnt = RwCnt + 1
                        If IsDBNull(Rsrep.Fields("para4").Value) = False Then
                            NewRow(RwCnt) = ParamMaster.MasterParameterCode2Name(Rsrep.Fields("para4").Value)
                        End If
                        If IsDBNull(Rsrep.Fields("para4").Value) = False Then
                            Param4 = Rsrep.Fields("para4").Value
                        End If
                        RwCnt = RwCnt + 1
                        If IsDBNull(Rsrep.Fields("para5").Value) = False Then
                            NewRow(RwCnt) = ParamMaster.MasterParameterCode2Name(Rsrep.Fields("para5").Value)
                        End If
                        If IsDBNull(Rsrep.Fields("para5").Value) = False Then
                            Param5 = Rsrep.Fields("para5").Value
                        End If
                        RwCnt = RwCnt + 1
                    End If
                    ' The totals are formatted with FormatQty to 2 places. Each one is written
                    ' only if its column exists, in the same main, alternate, sub order as the
                    ' headers.
                    If SplitStockQty = True Then
                        NewRow(RwCnt) = FormatQty(BookStockQty, 2)
                        RwCnt = RwCnt + 1
                    End If
                    If AlterStockOn = True Then
                        NewRow(RwCnt) = FormatQty(AftBookStockQty, 2)
                        RwCnt = RwCnt + 1
                    End If
                    If SubStockOn = True Then
                        NewRow(RwCnt) = FormatQty(SubBookStockQty, 2)
                        RwCnt = RwCnt + 1
                    End If

                    ' The last cell is the main unit name, matching the Unit column.
                    If IsDBNull(Rsrep.Fields("MUnit").Value) = False Then
                        NewRow(RwCnt) = Rsrep.Fields("MUnit").Value
                    End If
                    RwCnt = RwCnt + 1

                    ' The item receives all 26 strings of NewRow, but only as many as there are
                    ' columns are displayed.
                    LI = New ListViewItem(NewRow)
                    Dim CInf1, CInf2, CInf3, CInf4, CInf5, CInf6, CInf7, CInf8, CInf9 As Double
                    ' CInf1 to CInf9 become Tag fields 1 to 9: item, group and mastercode1 codes,
                    ' then each unit's total followed by its unit code, in main, alternate, sub
                    ' order.
                    CInf1 = Rsrep.Fields("itemcode").Value
                    CInf2 = Rsrep.Fields("grpcode").Value
                    CInf3 = Rsrep.Fields("mastercode1").Value
                    CInf4 = BookStockQty
                    CInf5 = Rsrep.Fields("MUnitcode").Value
                    CInf6 = AftBookStockQty
                    CInf7 = Rsrep.Fields("Aunitcode").Value
                    CInf8 = SubBookStockQty
                    CInf9 = Rsrep.Fields("SUnitcode").Value
                    ' Prices default to 0 when the lookup found no qualifying row.
                    Dim iOpeningStockMRP, iOpeningStockSp1, iOpeningStockSp2, iOpeningStockSp3 As Double
                    iOpeningStockMRP = 0
                    iOpeningStockSp1 = 0
                    iOpeningStockSp2 = 0
                    iOpeningStockSp3 = 0
                    If IsDBNull(Rsrep.Fields("Sp1").Value) = False Then
                        iOpeningStockSp1 = Rsrep.Fields("Sp1").Value
                    End If
                    If IsDBNull(Rsrep.Fields("Sp2").Value) = False Then
                        iOpeningStockSp2 = Rsrep.Fields("Sp2").Value
                    End If
                    If IsDBNull(Rsrep.Fields("Sp3").Value) = False Then
                        iOpeningStockSp3 = Rsrep.Fields("Sp3").Value
                    End If
                    If IsDBNull(Rsrep.Fields("mrp").Value) = False Then
                        iOpeningStockMRP = Rsrep.Fields("mrp").Value
                    End If

                    ' The Tag carries the raw bcn and parameter codes, not the display names
                    ' written to the cells.
                    Dim OS_ubc, OS_Para1, OS_Para2, OS_Para3, OS_Para4, OS_Para5 As String
                    OS_ubc = UBcode
                    OS_Para1 = Param1
                    OS_Para2 = Param2
                    OS_Para3 = Param3
                    OS_Para4 = Param4
                    OS_Para5 = Param5

                    ' BranchName and ItemRemarks are always empty, so their Tag positions are
                    ' blank for this report.
                    Dim BranchName, ItemRemarks As String
                    BranchName = ""
                    ItemRemarks = ""

                    ' Both dates are Comp_BooksFrom, so Tag positions 21 and 22 always hold the
                    ' same value here.
                    Dim AsOnDate1, AsOnDate2 As Date
                    AsOnDate1 = AppGlobals.Comp_BooksFrom
                    AsOnDate2 = AppGlobals.Comp_BooksFrom

                    ' Split on ";", the Tag gives: 0 "ParameterItemWise", 1 to 9 the CInf values,
                    ' 10 MRP, 11 to 13 Sp1 to Sp3, 14 ubc, 15 to 19 para1 to para5, 20 branch, 21
                    ' and 22 dates, 23 remarks, and an empty 24 from the trailing separator. The
                    ' fields are positional, so inserting one shifts every later index. Numbers
                    ' and dates are turned into text with the current culture's formatting.
                    LI.Tag = "ParameterItemWise;" & CInf1 & ";" & CInf2 & ";" & CInf3 & ";" & CInf4 & ";" & CInf5 & ";" & CInf6 & ";" & CInf7 & ";" & CInf8 & ";" & CInf9 & ";" & iOpeningStockMRP & ";" & iOpeningStockSp1 & ";" & iOpeningStockSp2 & ";" & iOpeningStockSp3 & ";"
                    LI.Tag = LI.Tag & OS_ubc & ";" & OS_Para1 & ";" & OS_Para2 & ";" & OS_Para3 & ";" & OS_Para4 & ";" & OS_Para5 & ";" & BranchName & ";" & AsOnDate1 & ";" & AsOnDate2 & ";" & ItemRemarks & ";"
                    MastList.Items.Add(LI)
                End If
                ' MoveNext runs for skipped zero-stock records too, so the progress count covers
                ' every record returned.
                Rsrep.MoveNext()
            End While
        End If
        ' These final steps run on both paths, leaving reportAbort and tmpentercnt True and the
        ' progress bar hidden after any call.
        Company.tmpentercnt = True
        Company.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
