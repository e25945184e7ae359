' Builds a one-item purchase analysis for the parties of an account group into a ListView, with
' one row per party and running column totals. The method clears the list, sets the captions and
' adds columns according to the ReportFilters flags. It then fetches each distinct tran1 v1 value
' whose master1 record sits under the chosen group. For every party a second query sums voucher
' counts, quantities, amounts and tax for the item over the date range. The values are written
' into a row array in column order and added into Throw_Total_Footer. MasterColumnName checks the
' requested name column against master1's real columns before it enters the party query.
Partial Public Class PurAnalysRepModule
    ''' <summary>
    ''' ReportFilters is read by position: 0 is the account group, 1 the item name, 2 the
    ''' material-center flag with 3 its name, and 4 and 5 the inclusive date range. 6 is the mode
    ''' string and 7 the master1 column used for the party name. 8, 9, 10, 11, 12 and 15 are Y/N
    ''' switches for address, tax number, show every party, tax amounts, voucher counts and values.
    ''' 13 and 14 only travel into each row's Tag. Throw_Total_Footer is indexed by column position,
    ''' so it must have a slot for every column added here.
    ''' </summary>
    Public Sub loadPurchaseOneItemGroupofParties(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Counts the parties processed, starting at 1 so the progress value reaches 100 on the
        ' last row.
        Dim tran_count As Long

        ' When Refresh is ticked and ReportReload already says a load happened, the call only sets
        ' the two shared flags, hides the progress bar and returns, and the current list stays as
        ' it is. ReportReload is ByRef and is set True just below, so a second call made while the
        ' box stays ticked always takes this exit.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the hidden progress bar repaint before control returns.
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If

        ' Marks the load as done for the caller; this is what arms the early exit above on the
        ' next call.
        ReportReload = True

        LableHading.Text = "One Item - Group Of Parties Purchase Analysis"
        ' Rows and columns are rebuilt from scratch on every run, so no layout from an earlier
        ' filter set survives.
        MastList.Items.Clear()
        MastList.Columns.Clear() ''if any column heading is there it will clear
        MastList.Refresh() ''refresh the listview that will clear the column heading
        ' This runs before the captions below, so the header texts assigned next are applied after
        ' anything it does to those labels. Lbl_Header4 is assigned only when a material center is
        ' chosen.
        load_Heading1or2or3(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        '========================Include the heaing and coloumn  caption==========================
        Lbl_Header2.Text = "Account Group  : " & ReportFilters(0)
        Lbl_Header3.Text = "Item Name  : " & ReportFilters(1)
        ' The material-center caption appears only when ReportFilters(2) is "Y". The same flag
        ' later adds a mastercode2 condition to every per-party subquery and to the outer filter.
        If ReportFilters(2) = "Y" Then
            Lbl_Header4.Text = "Material Center : " & ReportFilters(3)
        End If
        ' Both dates come from ReportFilters(4) and (5) through CDate. If the company date type
        ' equals dbEn they pass through getNVDate; otherwise they print as two-digit day,
        ' two-digit month and four-digit year joined by hyphens.
        If Comp_CompanyDateType = dbEn Then
            Lbl_Header5.Text = "From : " & getNVDate(CDate(ReportFilters(4))) & " To : " & getNVDate(CDate(ReportFilters(5)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
        End If
        ' Columns are added in a fixed order: name, tax number, quantities, amounts with average
        ' price, tax amounts, then voucher counts. The row-filling code further down writes values
        ' by the same running position, so any column added, removed or reordered here must be
        ' matched there and in the footer totals.
        If ReportFilters(8) = "Y" Then
            ' With the address included the name column is 240 wide; without it, 330.
            MastList.Columns.Add("Party Name & Address", 240, HorizontalAlignment.Left)
        Else
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
        End If

        ' The heading depends only on the company tax type; the value shown under it is the T10
        ' column of master1 in both cases.
        If ReportFilters(9) = "Y" Then
            If Comp_GSTType <> "VAT" Then
                MastList.Columns.Add("GSTIN No.", 100, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("TIN No.", 100, HorizontalAlignment.Left)
            End If
        End If

        ' The mode text in ReportFilters(6) must match one of these four strings exactly. Any
        ' other value adds no quantity column here, while the later tax and voucher branches fall
        ' into their Else cases and add both purchase and return columns.
        If ReportFilters(6) = "Nett Purchase" Then
            MastList.Columns.Add("Nett Purchase Qty", 100, HorizontalAlignment.Right)
        ElseIf ReportFilters(6) = "Purchase And Purchase Return" Then
            MastList.Columns.Add("Purchase Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Nett Purchase Qty", 100, HorizontalAlignment.Right)
        ElseIf ReportFilters(6) = "Purchase Only" Then
            MastList.Columns.Add("Purchase Qty", 100, HorizontalAlignment.Right)
        ElseIf ReportFilters(6) = "Purchase Return Only" Then
            MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Right)
        End If

        ''value
        If ReportFilters(15) = "Y" Then
            ' Amount columns appear only with ReportFilters(15) set. Each mode ends with an
            ' average price column, so this block adds two columns, or four in the combined mode.
            If ReportFilters(6) = "Nett Purchase" Then
                MastList.Columns.Add("Nett Purchase Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(6) = "Purchase And Purchase Return" Then
                MastList.Columns.Add("Purchase Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Return Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Nett Purchase Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(6) = "Purchase Only" Then
                MastList.Columns.Add("Purchase Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(6) = "Purchase Return Only" Then
                MastList.Columns.Add("Return Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            End If
        End If

        ' A single-direction mode gets one tax column; every other mode gets a purchase and a
        ' return column. The figures always come from summing igstamt, cgstamt and sgstamt in
        ' gstsummary, so a VAT company sees the same sums under VAT headings.
        If ReportFilters(11) = "Y" Then
            If Comp_GSTType <> "VAT" Then
                If ReportFilters(6) = "Purchase Only" Then
                    MastList.Columns.Add("GST Amt (Purchase)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(6) = "Purchase Return Only" Then
                    MastList.Columns.Add("GST Amt (Purchase Return)", 100, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("GST Amt (Purchase)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("GST Amt (Purchase Return)", 100, HorizontalAlignment.Right)
                End If
            Else  'for VAT Compnay
                If ReportFilters(6) = "Purchase Only" Then
                    MastList.Columns.Add("VAT Amt (Purchase)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(6) = "Purchase Return Only" Then
                    MastList.Columns.Add("VAT Amt (Purchase Return)", 100, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("VAT Amt (Purchase)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("VAT Amt (Purchase Return)", 100, HorizontalAlignment.Right)
                End If
            End If
        End If

        ' Voucher-count columns are narrower, at 60, and follow the same one-or-two column rule as
        ' the tax columns.
        If ReportFilters(12) = "Y" Then
            If ReportFilters(6) = "Purchase Only" Then
                MastList.Columns.Add("No. of vch (Purchase)", 60, HorizontalAlignment.Right)
            ElseIf ReportFilters(6) = "Purchase Return Only" Then
                MastList.Columns.Add("No. of vch (Purchase Return)", 60, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("No. of vch (Purchase)", 60, HorizontalAlignment.Right)
                MastList.Columns.Add("No. of vch (Purchase Return)", 60, HorizontalAlignment.Right)
            End If

        End If

        ' Called only after every column exists, so this call and SaveFormatSetting below both
        ' receive the complete column set for the current filters.
        SetColumnDisplayFromArray(MastList)
        MastList.View = View.Details ''temporaryly you are making detailed view by force

        MastList.GridLines = True 'i t will draw the line for the row and coloumn
        MastList.FullRowSelect = True
        ''to take the format from the database to the collection array
        Call SaveFormatSetting("PurchaseOneItemGroupofParties", MastList)
        ''''''''''''''''''''''''''''''''''''''''''''
        ''now the column name is taken from db format we can use it with index 

        ''the array where value is pulled form the query the same value is later used to display on the report
        Dim mastval(13) As String

        ' BeginUpdate suspends repainting while rows are added. Both the abort return inside the
        ' loop and the normal end call EndUpdate, so the list does not stay frozen on either path.
        MastList.BeginUpdate()

        Dim liitem As ListViewItem
        Dim mastQuery As String

        ' In the party query, the inner select groups tran1 rows of voucher types 2 and 10 by v1,
        ' which gives one row per distinct v1. For each row it looks up the matching master1
        ' record for the name, the address and T10. The name column is picked by MasterColumnName
        ' from ReportFilters(7), so its text is an actual master1 field name. The outer select
        ' only renames the columns and sorts by pname.
        mastQuery = "select v1,pname,adress,gstin from (select v1,(select " & MasterColumnName(CStr(ReportFilters(7))) & " from master1 where code in (tran1.v1)) as pname,"
        ' Under DbUsed "Acc_Model" the & operator joins the address parts; otherwise concat()
        ' does. Both forms put a single space between T2, T3, T4 and T5.
        If DbUsed = "Acc_Model" Then
            mastQuery = mastQuery & "(select T2 & ' ' & T3 & ' ' & T4 & ' ' & T5 from master1 where code in (tran1.v1)) as adress,"
        Else
            mastQuery = mastQuery & "(select concat(T2 , ' ' , T3 , ' ' , T4 , ' ' , T5 ) from master1 where code in (tran1.v1)) as adress,"
        End If
        mastQuery = mastQuery & "(select T10 from master1 where code in (tran1.v1)) as gstin"
        ' Only v1 values that are codes of master1 rows with mastertype 2 are kept, and their
        ' parentgrp must be among the codes returned for the account group name. That result is
        ' placed as SQL text inside the IN list.
        mastQuery = mastQuery & " from tran1 where vchtype in (2,10) and v1 in (select code from master1 where mastertype=2 and  parentgrp in (" & MasterData.MasterName2Code(ReportFilters(0), 1, 0) & "))  group by v1) as v order by pname"

        ' RecordCount of this recordset drives the progress bar. An empty party list skips the
        ' loop and goes straight to the shared cleanup at the end.
        Dim rs As New ADODB.Recordset: rs = QueryExecutor.RunSqlQueryReturn(mastQuery, 1)
        tran_count = 1
        ' The outer loop runs once per party row, in pname order.
        While Not rs.EOF  ''till the number of master is finish
            ' reportAbort is shared state that this method sets True when it finishes and never
            ' clears. It must therefore be False on entry, or the loop stops at the first party
            ' with an empty list.
            If reportAbort = True Then
                MastList.EndUpdate()
                PrgressBar.Visible = False
                Exit Sub
            End If

            ' Progress is the share of parties done. With three parties the value is 1/3*100,
            ' converted to 33, then 67, then 100.
            PrgressBar.Value = (tran_count / rs.RecordCount) * 100
            tran_count = tran_count + 1

            ' All per-party totals restart at zero, so a party whose query gives no row or only
            ' nulls shows zeros.
            Dim PurchaseNumberVch As Double = 0
            Dim PurchaseReturnNumber As Double = 0
            Dim PurchaseQty As Double = 0
            Dim PurchaseReturnQty As Double = 0
            Dim NettPurchaseQty As Double = 0
            Dim PurchaseAmt As Double = 0
            Dim PurchaseReturnAmt As Double = 0
            Dim NettPurchaseAmt As Double = 0
            Dim GSTAmt As Double = 0
            Dim GSTAmtSRTN As Double = 0

            ' cntint is the write position in both mastval and Throw_Total_Footer. It restarts at
            ' 0 for every party and moves forward as each column is filled.
            Dim cntint As Integer = 0

            Dim ConStr As String = ""

            ' One query per party: ten scalar subqueries each compute a figure for the item, this
            ' party and the date range, while the outer FROM tran2 only decides how many rows come
            ' back. The subqueries do not refer to the outer alias t, so every returned row
            ' carries the same ten values, one row per distinct mastercode1 matching the item
            ' filter.
            ConStr = "select DISTINCT mastercode1 "

            '''''''''''''''''''''''''''''''''''' if same voucher has multiple item then we need to use the tran2 and that day the material segment wise is also worng
            ConStr = ConStr & ",(select count(vchcode) FROM (SELECT DISTINCT vchcode  FROM tran2  WHERE mastercode1 in (" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & ") and vchtype=2 and vchcode in (select vchcode from tran1 where v1 in (" & rs.Fields("v1").Value & ") and  vchtype in (2) "
            ' Date bounds are inclusive at both ends and apply to tran1.dated inside the
            ' voucher-code list; getDateForDB supplies their text.
            ConStr = ConStr & " and dated >= " & getDateForDB(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters(5)), 0, False)
            ConStr = ConStr & " ) "
            ' Each branch supplies the closing parentheses and the alias for this subquery, so the
            ' flag is handled only as "Y" or "N". With "Y" the voucher codes are further limited
            ' to tran2 rows whose mastercode2 is among the material-center codes.
            If ReportFilters(2) = "Y" Then
                ConStr = ConStr & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")) as m ) as salevch"
            ElseIf ReportFilters(2) = "N" Then
                ConStr = ConStr & ") as m ) as salevch"
            End If


            ' This is the same count as above but for voucher type 10, which feeds the return
            ' columns. DISTINCT vchcode means a voucher holding the item on several lines is
            ' counted once.
            ConStr = ConStr & ",(select count(vchcode) FROM (SELECT DISTINCT vchcode  FROM tran2  WHERE mastercode1 in (" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & ") and vchtype=10 and vchcode in (select vchcode from tran1 where v1 in (" & rs.Fields("v1").Value & ") and  vchtype in (10)  "
            ConStr = ConStr & " and dated >= " & getDateForDB(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters(5)), 0, False)
            ConStr = ConStr & " ) "
            If ReportFilters(2) = "Y" Then
                ConStr = ConStr & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")) as v ) as srtnvch"
            ElseIf ReportFilters(2) = "N" Then
                ConStr = ConStr & ") as v ) as srtnvch"
            End If


            ' Quantity sums use v145 and amount sums use v3, restricted to trantype 1 lines of the
            ' item. Type 2 feeds the purchase figures and type 10 the return figures.
            ConStr = ConStr & ",(select sum(v145) FROM tran2  WHERE mastercode1 in (" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & ") and trantype=1 and vchtype=2  and vchcode in (select vchcode from tran1 where v1 in (" & rs.Fields("v1").Value & ") and  vchtype in (2)  "
            ConStr = ConStr & " and dated >= " & getDateForDB(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters(5)), 0, False)
            ConStr = ConStr & " )"
            If ReportFilters(2) = "Y" Then
                ConStr = ConStr & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")) as saleqty"
            ElseIf ReportFilters(2) = "N" Then
                ConStr = ConStr & ") as saleqty"
            End If

            ConStr = ConStr & ",(select sum(v145) FROM tran2  WHERE mastercode1 in (" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & ") and trantype=1 and vchtype=10 and vchcode in (select vchcode from tran1 where v1 in (" & rs.Fields("v1").Value & ") "
            ConStr = ConStr & " and dated >= " & getDateForDB(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters(5)), 0, False)
            ConStr = ConStr & " ) "
            If ReportFilters(2) = "Y" Then
                ConStr = ConStr & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")) as srtnqty"
            ElseIf ReportFilters(2) = "N" Then
                ConStr = ConStr & ") as srtnqty"
            End If

            ' The nett quantity sums v145 over both voucher types as one total, so it is the
            ' algebraic sum of whatever signs the stored lines carry.
            ConStr = ConStr & ",(select sum(v145) FROM tran2  WHERE mastercode1 in (" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & ") and trantype=1 and vchcode in (select vchcode from tran1 where v1 in (" & rs.Fields("v1").Value & ") and  vchtype in (2,10) "
            ConStr = ConStr & " and dated >= " & getDateForDB(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters(5)), 0, False)
            ConStr = ConStr & " )"
            If ReportFilters(2) = "Y" Then
                ConStr = ConStr & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")) as nettsaleqty"
            ElseIf ReportFilters(2) = "N" Then
                ConStr = ConStr & ") as nettsaleqty"
            End If

            ConStr = ConStr & ",(select sum(v3) FROM tran2  WHERE mastercode1 in (" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & ") and trantype=1 and vchtype=2 and vchcode in (select vchcode from tran1 where v1 in (" & rs.Fields("v1").Value & ") and  vchtype in (2) "
            ConStr = ConStr & " and dated >= " & getDateForDB(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters(5)), 0, False)
            ConStr = ConStr & " )"
            If ReportFilters(2) = "Y" Then
                ConStr = ConStr & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")) as saleamt"
            ElseIf ReportFilters(2) = "N" Then
                ConStr = ConStr & ") as saleamt"
            End If

            ' The return amount sums v3 of type 10 lines. It is subtracted from the purchase
            ' amount below to give the nett amount.
            ConStr = ConStr & ",(select sum(v3) FROM tran2  WHERE mastercode1 in (" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & ") and trantype=1 and vchtype=10 and vchcode in (select vchcode from tran1 where v1 in (" & rs.Fields("v1").Value & ") and  vchtype in (10) "
            ConStr = ConStr & " and dated >= " & getDateForDB(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters(5)), 0, False)
            ConStr = ConStr & " )"
            If ReportFilters(2) = "Y" Then
                ConStr = ConStr & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")) as srtnamt"
            ElseIf ReportFilters(2) = "N" Then
                ConStr = ConStr & ") as srtnamt"
            End If

            ' nettsaleamt is fetched, but below its value is only tested for null; the displayed
            ' nett amount is computed from the purchase and return amounts instead.
            ConStr = ConStr & ",(select sum(v3) FROM tran2  WHERE mastercode1 in (" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & ") and trantype=1 and vchcode in (select vchcode from tran1 where v1 in (" & rs.Fields("v1").Value & ") and  vchtype in (2,10) "
            ConStr = ConStr & " and dated >= " & getDateForDB(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters(5)), 0, False)
            ConStr = ConStr & " )"
            If ReportFilters(2) = "Y" Then
                ConStr = ConStr & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")) as nettsaleamt"
            ElseIf ReportFilters(2) = "N" Then
                ConStr = ConStr & ") as nettsaleamt"
            End If

            ' Tax comes from gstsummary, matched on itemcode rather than mastercode1, and sums the
            ' three tax parts per row. The material-center condition from the branch below applies
            ' to gstsummary's mastercode2.
            ConStr = ConStr & ",(select sum(igstamt + cgstamt + sgstamt) FROM gstsummary  WHERE itemcode in (" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & ") and vchtype=2 and vchcode in (select vchcode from tran1 where v1 in (" & rs.Fields("v1").Value & ") and  vchtype in (2) "
            ConStr = ConStr & " and dated >= " & getDateForDB(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters(5)), 0, False)
            ConStr = ConStr & " )"
            If ReportFilters(2) = "Y" Then
                ConStr = ConStr & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")) as salegstamt"
            ElseIf ReportFilters(2) = "N" Then
                ConStr = ConStr & ") as salegstamt"
            End If

            ConStr = ConStr & ",(select sum(igstamt + cgstamt + sgstamt) FROM gstsummary  WHERE itemcode in (" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & ") and vchtype=10 and vchcode in (select vchcode from tran1 where v1 in (" & rs.Fields("v1").Value & ") and  vchtype in (10)"
            ConStr = ConStr & " and dated >= " & getDateForDB(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters(5)), 0, False)
            ConStr = ConStr & " )"
            If ReportFilters(2) = "Y" Then
                ConStr = ConStr & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")) as srtngstamt"
            ElseIf ReportFilters(2) = "N" Then
                ConStr = ConStr & ") as srtngstamt"
            End If


            ' The outer filter is not tied to this party. It returns rows whenever the item has
            ' trantype 1 lines of type 2 or 10 in the range, within the material center when one
            ' is chosen. The scalar subqueries then give this party's own figures, which are null
            ' where the party has none.
            ConStr = ConStr & " FROM tran2 as t  WHERE t.mastercode1 in (" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & ") and t.trantype=1 and t.vchtype in (2,10)  "
            ConStr = ConStr & " and t.dated >= " & getDateForDB(CDate(ReportFilters(4)), 0, False) & "  and t.dated <= " & getDateForDB(CDate(ReportFilters(5)), 0, False)

            If ReportFilters(2) = "Y" Then
                ConStr = ConStr & " and t.mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")"
            End If

            Dim rsMaster As New ADODB.Recordset
            rsMaster = QueryExecutor.RunSqlQueryReturn(ConStr, 1)
            ' Every row carries identical values, so repeated passes overwrite the variables with
            ' the same figures. A null field leaves the earlier zero in place.
            While Not rsMaster.EOF
                If IsDBNull(rsMaster.Fields("salevch").Value) = False Then
                    PurchaseNumberVch = rsMaster.Fields("salevch").Value
                End If

                If IsDBNull(rsMaster.Fields("srtnvch").Value) = False Then
                    PurchaseReturnNumber = rsMaster.Fields("srtnvch").Value
                End If

                ' For example, a sum of -40 becomes 40 while 40 is kept, so purchase quantity is
                ' always shown as a magnitude.
                If IsDBNull(rsMaster.Fields("saleqty").Value) = False Then
                    If rsMaster.Fields("saleqty").Value < 0 Then    '' as there are reversal entries as srtn so we take minus qty as positive qty
                        PurchaseQty = rsMaster.Fields("saleqty").Value * -1
                    Else
                        PurchaseQty = rsMaster.Fields("saleqty").Value
                    End If
                End If

                If IsDBNull(rsMaster.Fields("srtnqty").Value) = False Then
                    If rsMaster.Fields("srtnqty").Value < 0 Then    '' as there are reversal entries as srtn so we take minus qty as positive qty
                        PurchaseReturnQty = rsMaster.Fields("srtnqty").Value * -1
                    Else
                        PurchaseReturnQty = rsMaster.Fields("srtnqty").Value
                    End If
                End If

                ' The nett quantity gets the same sign flip after both types are summed together.
                ' Lines summing 100 and -20 give 80, and a total of -30 shows as 30.
                If IsDBNull(rsMaster.Fields("nettsaleqty").Value) = False Then
                    If rsMaster.Fields("nettsaleqty").Value < 0 Then    '' as there are reversal entries as srtn so we take minus qty as positive qty
                        NettPurchaseQty = rsMaster.Fields("nettsaleqty").Value * -1
                    Else
                        NettPurchaseQty = rsMaster.Fields("nettsaleqty").Value
                    End If
                End If

                ' Amounts keep their stored sign, unlike quantities.
                If IsDBNull(rsMaster.Fields("saleamt").Value) = False Then
                    PurchaseAmt = rsMaster.Fields("saleamt").Value
                End If

                If IsDBNull(rsMaster.Fields("srtnamt").Value) = False Then
                    PurchaseReturnAmt = rsMaster.Fields("srtnamt").Value
                End If

                ' The nett amount is the purchase amount minus the return amount, e.g. 5000 - 800
                ' = 4200. It stays 0 when nettsaleamt is null, which happens when neither voucher
                ' type has a matching line.
                If IsDBNull(rsMaster.Fields("nettsaleamt").Value) = False Then
                    NettPurchaseAmt = PurchaseAmt - PurchaseReturnAmt
                End If

                ' Tax figures are taken as summed, without the sign handling used for quantities.
                If IsDBNull(rsMaster.Fields("salegstamt").Value) = False Then
                    GSTAmt = rsMaster.Fields("salegstamt").Value
                End If

                If IsDBNull(rsMaster.Fields("srtngstamt").Value) = False Then
                    GSTAmtSRTN = rsMaster.Fields("srtngstamt").Value
                End If

                rsMaster.MoveNext()
            End While
            ' mastval holds 14 strings, enough for the widest layout: name, tax number, three
            ' quantities, four amount columns, two tax and two voucher-count columns, 13 in total.
            ' It is blanked for each party because cntint restarts at 0 and the ListViewItem is
            ' built from all 14 entries. Unfilled slots would otherwise carry the previous party's
            ' text.
            mastval(0) = ""
            mastval(1) = ""
            mastval(2) = ""
            mastval(3) = ""
            mastval(4) = ""
            mastval(5) = ""
            mastval(6) = ""
            mastval(7) = ""
            mastval(8) = ""
            mastval(9) = ""
            mastval(10) = ""
            mastval(11) = ""
            mastval(12) = ""
            mastval(13) = ""

            ' With ReportFilters(10) set to "Y" every party from the party query gets a row, zeros
            ' included. Otherwise the Else branch below adds only parties with a nonzero quantity.
            If ReportFilters(10) = "Y" Then
                If ReportFilters(8) = "Y" Then ''name and address label required
                    mastval(cntint) = "" & rs.Fields("pname").Value & ";" & rs.Fields("adress").Value ''mastername and its addresss is taken as name to go with Acitve Accounts Report
                    cntint = cntint + 1
                Else
                    mastval(cntint) = "" & rs.Fields("pname").Value & ""
                    cntint = cntint + 1
                End If

                ' This column is filled only when it was added above, which keeps positions
                ' aligned; the value is the gstin alias, taken from T10.
                If ReportFilters(9) = "Y" Then
                    mastval(cntint) = "" & rs.Fields("gstin").Value & ""
                    cntint = cntint + 1
                End If


                ' Each filled column also updates Throw_Total_Footer at the same index. A blank
                ' entry is first set to 0, the stored string is read back with CDbl, the row value
                ' is added and the result is written back through fmtExc. For example, a footer of
                ' 120.5 plus a row value of 30 is stored from 150.5.
                If ReportFilters(6) = "Nett Purchase" Then
                    mastval(cntint) = fmtExc((NettPurchaseQty), 2)
                    If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then
                        Throw_Total_Footer(cntint) = 0
                    End If
                    Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + NettPurchaseQty, 2)
                    cntint = cntint + 1
                ElseIf ReportFilters(6) = "Purchase And Purchase Return" Then
                    ' Purchase, return and nett quantities land in three consecutive positions,
                    ' matching the three headings added for this mode.
                    mastval(cntint) = fmtExc((PurchaseQty), 2)
                    If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then
                        Throw_Total_Footer(cntint) = 0
                    End If
                    Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + PurchaseQty, 2)
                    cntint = cntint + 1

                    mastval(cntint) = fmtExc((PurchaseReturnQty), 2)
                    If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then
                        Throw_Total_Footer(cntint) = 0
                    End If
                    Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + PurchaseReturnQty, 2)
                    cntint = cntint + 1

                    mastval(cntint) = fmtExc((NettPurchaseQty), 2)
                    If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then
                        Throw_Total_Footer(cntint) = 0
                    End If
                    Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + NettPurchaseQty, 2)
                    cntint = cntint + 1
                ElseIf ReportFilters(6) = "Purchase Only" Then
                    mastval(cntint) = fmtExc((PurchaseQty), 2)
                    ' The same blank-to-zero-then-add pattern, written on one line.
                    If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                    Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + PurchaseQty, 2)
                    cntint = cntint + 1
                ElseIf ReportFilters(6) = "Purchase Return Only" Then
                    mastval(cntint) = fmtExc((PurchaseReturnQty), 2)
                    If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                    Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + PurchaseReturnQty, 2)
                    cntint = cntint + 1
                End If

                If ReportFilters(15) = "Y" Then
                    If ReportFilters(6) = "Nett Purchase" Then
                        mastval(cntint) = fmtExc((NettPurchaseAmt), 2)
                        If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                        Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + NettPurchaseAmt, 2)
                        cntint = cntint + 1

                        ''avg price-------------
                        If NettPurchaseQty <> 0 Then
                            ' The average price is the nett amount over the nett quantity, e.g.
                            ' 4200 / 60 = 70. The footer under this column adds up the per-row
                            ' averages.
                            mastval(cntint) = fmtExc(((NettPurchaseAmt / NettPurchaseQty)), 2)
                            If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                            Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + (NettPurchaseAmt / NettPurchaseQty), 2)
                            cntint = cntint + 1
                        Else
                            ' A zero quantity writes 0 here, because Double division by zero
                            ' yields Infinity or NaN instead of raising an error. The footer still
                            ' gets 0 added, so its entry is initialised.
                            mastval(cntint) = fmtExc((0), 2)
                            If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                            Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + 0, 2)
                            cntint = cntint + 1
                        End If
                        ''end avg price---------
                    ElseIf ReportFilters(6) = "Purchase And Purchase Return" Then
                        ' In the combined mode the amounts follow the same order as the
                        ' quantities: purchase, return, nett, then the average based on the nett
                        ' figures.
                        mastval(cntint) = fmtExc((PurchaseAmt), 2)
                        If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                        Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + PurchaseAmt, 2)
                        cntint = cntint + 1

                        mastval(cntint) = fmtExc((PurchaseReturnAmt), 2)
                        If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                        Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + PurchaseReturnAmt, 2)
                        cntint = cntint + 1

                        mastval(cntint) = fmtExc((NettPurchaseAmt), 2)
                        If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                        Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + NettPurchaseAmt, 2)
                        cntint = cntint + 1

                        ''avg price-------------
                        If NettPurchaseQty <> 0 Then
                            mastval(cntint) = fmtExc(((NettPurchaseAmt / NettPurchaseQty)), 2)
                            If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                            Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + (NettPurchaseAmt / NettPurchaseQty), 2)
                            cntint = cntint + 1
                        Else
                            mastval(cntint) = fmtExc((0), 2)
                            If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                            Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + 0, 2)
                            cntint = cntint + 1
                        End If
                        ''end avg price---------
                    ElseIf ReportFilters(6) = "Purchase Only" Then
                        mastval(cntint) = fmtExc((PurchaseAmt), 2)
                        If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                        Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + PurchaseAmt, 2)
                        cntint = cntint + 1

                        ''avg price-------------
                        If PurchaseQty <> 0 Then
                            ' For Purchase Only the average uses the purchase amount and quantity,
                            ' e.g. 3000 / 40 = 75.
                            mastval(cntint) = fmtExc(((PurchaseAmt / PurchaseQty)), 2)
                            If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                            Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + (PurchaseAmt / PurchaseQty), 2)
                            cntint = cntint + 1

                        Else
                            mastval(cntint) = fmtExc((0), 2)
                            If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                            Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + 0, 2)
                            cntint = cntint + 1
                        End If
                        ''end avg price---------
                    ElseIf ReportFilters(6) = "Purchase Return Only" Then
                        mastval(cntint) = fmtExc((PurchaseReturnAmt), 2)
                        If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                        Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + PurchaseReturnAmt, 2)
                        cntint = cntint + 1

                        ''avg price-------------
                        If PurchaseReturnQty <> 0 Then
                            ' For Purchase Return Only the average uses the return figures; a
                            ' return amount of 450 over a quantity of 9 gives 50.
                            mastval(cntint) = fmtExc(((PurchaseReturnAmt / PurchaseReturnQty)), 2)
                            If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                            Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + (PurchaseReturnAmt / PurchaseReturnQty), 2)
                            cntint = cntint + 1

                        Else
                            mastval(cntint) = fmtExc((0), 2)
                            If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                            Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + 0, 2)
                            cntint = cntint + 1
                        End If
                        ''end avg price---------

                    End If
                End If

                ' Tax columns are filled in the same one-or-two pattern used when they were added,
                ' with GSTAmt for purchase and GSTAmtSRTN for return.
                If ReportFilters(11) = "Y" Then
                    If ReportFilters(6) = "Purchase Only" Then
                        mastval(cntint) = fmtExc((GSTAmt), 2)
                        If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                        Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + GSTAmt, 2)
                        cntint = cntint + 1
                    ElseIf ReportFilters(6) = "Purchase Return Only" Then
                        mastval(cntint) = fmtExc((GSTAmtSRTN), 2)
                        If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                        Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + GSTAmtSRTN, 2)
                        cntint = cntint + 1
                    Else
                        mastval(cntint) = fmtExc((GSTAmt), 2)
                        If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                        Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + GSTAmt, 2)
                        cntint = cntint + 1

                        mastval(cntint) = fmtExc((GSTAmtSRTN), 2)
                        If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                        Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + GSTAmtSRTN, 2)
                        cntint = cntint + 1
                    End If
                End If

                ' Voucher counts are the last columns. In the single-direction modes the position
                ' is not advanced after writing; in the other modes it advances only between the
                ' two counts. Counts go through fmtExc with 2 like every other figure.
                If ReportFilters(12) = "Y" Then

                    If ReportFilters(6) = "Purchase Only" Then
                        mastval(cntint) = fmtExc((PurchaseNumberVch), 2)
                        If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                        Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + PurchaseNumberVch, 2)
                    ElseIf ReportFilters(6) = "Purchase Return Only" Then
                        mastval(cntint) = fmtExc((PurchaseReturnNumber), 2)
                        If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                        Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + PurchaseReturnNumber, 2)
                    Else
                        mastval(cntint) = fmtExc((PurchaseNumberVch), 2)
                        If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                        Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + PurchaseNumberVch, 2)
                        cntint = cntint + 1

                        mastval(cntint) = fmtExc((PurchaseReturnNumber), 2)
                        If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                        Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + PurchaseReturnNumber, 2)
                    End If
                End If

                ' Called with the filled row and the party's v1 before the ListViewItem is made,
                ' so whatever it does with mastval comes before the row is created.
                loadMatListViewMaterialDetailed(MastList, mastval, 0, 1, 1, 1, rs.Fields("v1").Value)
                ' The ListViewItem string-array constructor uses the first entry as the item text
                ' and the rest as subitems, so all 14 entries become part of the row. Entries past
                ' the last defined column are not displayed.
                liitem = New ListViewItem(mastval)

                ' The Tag is a semicolon-separated string holding the marker
                ' OnClickPurchaseAnalysis, the party name, then ReportFilters 1 to 6, 11, 13, 14
                ' and 15, each followed by a semicolon. The fields are positional, so anything
                ' splitting this string relies on that order.
                liitem.Tag = "OnClickPurchaseAnalysis;" & rs.Fields("pname").Value & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(11) & ";" & ReportFilters(13) & ";" & ReportFilters(14) & ";" & ReportFilters(15) & ";"
                MastList.Items.Add(liitem)
            Else
                ' Here a party is shown only when it moved the item in the selected direction.
                ' With Purchase Only, a party with purchase quantity 0 and return quantity 5 is
                ' skipped; in the nett or combined modes the same party is shown.
                Dim show_mast As String

                If ReportFilters(6) = "Purchase Only" Then
                    show_mast = PurchaseQty <> 0
                ElseIf ReportFilters(6) = "Purchase Return Only" Then
                    show_mast = PurchaseReturnQty <> 0
                Else
                    ' Nett Purchase and the combined mode show a party when either quantity is
                    ' nonzero.
                    show_mast = PurchaseQty <> 0 Or PurchaseReturnQty <> 0
                End If

                ' From here the row is built exactly as in the show-all branch above, so a column
                ' change has to be made in both branches.
                If show_mast Then
                    If ReportFilters(8) = "Y" Then ''name and address label required
                        mastval(cntint) = "" & rs.Fields("pname").Value & ";" & rs.Fields("adress").Value ''mastername and its addresss is taken as name to go with Acitve Accounts Report
                        cntint = cntint + 1
                    Else
                        mastval(cntint) = "" & rs.Fields("pname").Value & ""
                        cntint = cntint + 1
                    End If

                    If ReportFilters(9) = "Y" Then
                        mastval(cntint) = "" & rs.Fields("gstin").Value & ""
                        cntint = cntint + 1
                    End If


                    If ReportFilters(6) = "Nett Purchase" Then
                        mastval(cntint) = fmtExc((NettPurchaseQty), 2)
                        If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then
                            Throw_Total_Footer(cntint) = 0
                        End If
                        Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + NettPurchaseQty, 2)
                        cntint = cntint + 1
                    ElseIf ReportFilters(6) = "Purchase And Purchase Return" Then
                        mastval(cntint) = fmtExc((PurchaseQty), 2)
                        If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then
                            Throw_Total_Footer(cntint) = 0
                        End If
                        Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + PurchaseQty, 2)
                        cntint = cntint + 1

                        mastval(cntint) = fmtExc((PurchaseReturnQty), 2)
                        If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then
                            Throw_Total_Footer(cntint) = 0
                        End If
                        Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + PurchaseReturnQty, 2)
                        cntint = cntint + 1

                        mastval(cntint) = fmtExc((NettPurchaseQty), 2)
                        If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then
                            Throw_Total_Footer(cntint) = 0
                        End If
                        Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + NettPurchaseQty, 2)
                        cntint = cntint + 1
                    ElseIf ReportFilters(6) = "Purchase Only" Then
                        mastval(cntint) = fmtExc((PurchaseQty), 2)
                        If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                        Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + PurchaseQty, 2)
                        cntint = cntint + 1
                    ElseIf ReportFilters(6) = "Purchase Return Only" Then
                        mastval(cntint) = fmtExc((PurchaseReturnQty), 2)
                        If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                        Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + PurchaseReturnQty, 2)
                        cntint = cntint + 1
                    End If


                    ' Amount and average columns repeat the show-all logic, including 0 for the
                    ' average when the relevant quantity is zero.
                    If ReportFilters(15) = "Y" Then
                        If ReportFilters(6) = "Nett Purchase" Then
                            mastval(cntint) = fmtExc((NettPurchaseAmt), 2)
                            If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                            Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + NettPurchaseAmt, 2)
                            cntint = cntint + 1

                            ''avg price-------------
                            If NettPurchaseQty <> 0 Then
                                mastval(cntint) = fmtExc(((NettPurchaseAmt / NettPurchaseQty)), 2)
                                If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                                Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + (NettPurchaseAmt / NettPurchaseQty), 2)
                                cntint = cntint + 1
                            Else
                                mastval(cntint) = fmtExc((0), 2)
                                If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                                Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + 0, 2)
                                cntint = cntint + 1
                            End If
                            ''end avg price---------
                        ElseIf ReportFilters(6) = "Purchase And Purchase Return" Then
                            mastval(cntint) = fmtExc((PurchaseAmt), 2)
                            If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                            Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + PurchaseAmt, 2)
                            cntint = cntint + 1

                            mastval(cntint) = fmtExc((PurchaseReturnAmt), 2)
                            If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                            Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + PurchaseReturnAmt, 2)
                            cntint = cntint + 1

                            mastval(cntint) = fmtExc((NettPurchaseAmt), 2)
                            If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                            Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + NettPurchaseAmt, 2)
                            cntint = cntint + 1

                            ''avg price-------------
                            If NettPurchaseQty <> 0 Then
                                mastval(cntint) = fmtExc(((NettPurchaseAmt / NettPurchaseQty)), 2)
                                If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                                Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + (NettPurchaseAmt / NettPurchaseQty), 2)
                                cntint = cntint + 1
                            Else
                                mastval(cntint) = fmtExc((0), 2)
                                If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                                Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + 0, 2)
                                cntint = cntint + 1
                            End If
                            ''end avg price---------
                        ElseIf ReportFilters(6) = "Purchase Only" Then
                            mastval(cntint) = fmtExc((PurchaseAmt), 2)
                            If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                            Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + PurchaseAmt, 2)
                            cntint = cntint + 1

                            ''avg price-------------
                            If PurchaseQty <> 0 Then
                                mastval(cntint) = fmtExc(((PurchaseAmt / PurchaseQty)), 2)
                                If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                                Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + (PurchaseAmt / PurchaseQty), 2)
                                cntint = cntint + 1

                            Else
                                mastval(cntint) = fmtExc((0), 2)
                                If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                                Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + 0, 2)
                                cntint = cntint + 1
                            End If
                            ''end avg price---------
                        ElseIf ReportFilters(6) = "Purchase Return Only" Then
                            mastval(cntint) = fmtExc((PurchaseReturnAmt), 2)
                            If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                            Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + PurchaseReturnAmt, 2)
                            cntint = cntint + 1

                            ''avg price-------------
                            If PurchaseReturnQty <> 0 Then
                                mastval(cntint) = fmtExc(((PurchaseReturnAmt / PurchaseReturnQty)), 2)
                                If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                                Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + (PurchaseReturnAmt / PurchaseReturnQty), 2)
                                cntint = cntint + 1

                            Else
                                mastval(cntint) = fmtExc((0), 2)
                                If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                                Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + 0, 2)
                                cntint = cntint + 1
                            End If
                            ''end avg price---------

                        End If
                    End If

                    ' Tax columns again follow the pattern used in the show-all branch.
                    If ReportFilters(11) = "Y" Then
                        If ReportFilters(6) = "Purchase Only" Then
                            mastval(cntint) = fmtExc((GSTAmt), 2)
                            If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                            Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + GSTAmt, 2)
                            cntint = cntint + 1
                        ElseIf ReportFilters(6) = "Purchase Return Only" Then
                            mastval(cntint) = fmtExc((GSTAmtSRTN), 2)
                            If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                            Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + GSTAmtSRTN, 2)
                            cntint = cntint + 1
                        Else
                            mastval(cntint) = fmtExc((GSTAmt), 2)
                            If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                            Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + GSTAmt, 2)
                            cntint = cntint + 1

                            mastval(cntint) = fmtExc((GSTAmtSRTN), 2)
                            If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                            Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + GSTAmtSRTN, 2)
                            cntint = cntint + 1
                        End If
                    End If

                    ' Voucher counts again close the row, with the same position handling as
                    ' above.
                    If ReportFilters(12) = "Y" Then

                        If ReportFilters(6) = "Purchase Only" Then
                            mastval(cntint) = fmtExc((PurchaseNumberVch), 2)
                            If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                            Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + PurchaseNumberVch, 2)
                        ElseIf ReportFilters(6) = "Purchase Return Only" Then
                            mastval(cntint) = fmtExc((PurchaseReturnNumber), 2)
                            If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                            Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + PurchaseReturnNumber, 2)
                        Else
                            mastval(cntint) = fmtExc((PurchaseNumberVch), 2)
                            If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                            Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + PurchaseNumberVch, 2)
                            cntint = cntint + 1

                            mastval(cntint) = fmtExc((PurchaseReturnNumber), 2)
                            If Len(Trim(Throw_Total_Footer(cntint))) = 0 Then Throw_Total_Footer(cntint) = 0
                            Throw_Total_Footer(cntint) = fmtExc(CDbl(Throw_Total_Footer(cntint)) + PurchaseReturnNumber, 2)
                        End If
                    End If

                    ' Row creation and the Tag layout are the same as in the show-all branch.
                    loadMatListViewMaterialDetailed(MastList, mastval, 0, 1, 1, 1, rs.Fields("v1").Value)
                    liitem = New ListViewItem(mastval)

                    liitem.Tag = "OnClickPurchaseAnalysis;" & rs.Fields("pname").Value & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(11) & ";" & ReportFilters(13) & ";" & ReportFilters(14) & ";" & ReportFilters(15) & ";"
                    MastList.Items.Add(liitem)
                End If
            End If
            ' Moves to the next party; reaching EOF ends the loop and leads to the shared cleanup.
            rs.MoveNext()
        End While
        ' Normal completion sets tmpentercnt and reportAbort True, the same state the early
        ' Refresh exit leaves, so reportAbort has to be cleared before the next load.
        MastList.EndUpdate()
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        ' DoEvents processes pending window messages, so the finished list and the hidden progress
        ' bar are painted before returning.
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Turns a requested column name into the exact name of a real master1 column, so only an
    ''' existing field name is concatenated into the party query. The input is trimmed and compared
    ''' without case: " NAME " matches a field called Name, and Name is returned.
    ''' </summary>
    Private Function MasterColumnName(ByVal columnName As String) As String
        ' select * with the always-false condition 1=0 returns no rows but still exposes the
        ' table's field list, which is all this lookup needs.
        Dim rsCols As ADODB.Recordset = QueryExecutor.RunSqlQueryReturn("select * from master1 where 1=0", 1)
        For Each fld As ADODB.Field In rsCols.Fields
            If String.Equals(fld.Name, Trim(columnName), StringComparison.OrdinalIgnoreCase) Then
                Return fld.Name
            End If
        Next
        ' With no match, an ArgumentException carrying the requested name is raised. The report
        ' method does not catch it, so the load stops at the party query.
        Throw New ArgumentException("Unknown column in master1: " & columnName)
    End Function

End Class
