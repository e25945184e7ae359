' Fills a ListView with zero-rated sale vouchers at one GST rate, for either local or inter-state
' parties, over a month range or a quarter range. ReportFilters is read by position: 0 chooses
' monthly or quarterly, 1 and 3 hold the quarter bounds, 2 and 4 the month bounds, 5 the rate, and
' 6 Local or not. One SQL string is built and run through the shared query executor. Each returned
' voucher becomes a row, and its amounts are added into the caller's footer totals array. The
' ByRef ReportReload flag and the shared reportAbort and tmpentercnt flags tie this load to the
' caller's refresh checkbox and abort handling.
Imports GALRAZO.DataEntry
Imports System.Management
Imports ADODB
Imports System.Data.SQLite
Partial Public Class MixReport
    ''' <summary>
    ''' Every argument is ByRef, so the caller sees the changed labels, list, footer totals and
    ''' ReportReload after the call.
    ''' </summary>
    Sub loadAnnualZeroGSTSummary(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim dbtransprt As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim RptRowCounter As Long
        ' With the refresh box checked after an earlier load, nothing is queried. The abort flags
        ' are set and the progress bar is hidden, so the list keeps its current rows.
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before loading, so the next call with RefreshReport checked takes the short path
            ' above.
            ReportReload = True
            If ReportFilters(6) = "Local" Then
                LableHading.Text = "Zero Rated Sale ( @ " & ReportFilters(5) & " % (Local) )"
            Else
                LableHading.Text = "Zero Rated Sale ( @ " & ReportFilters(5) & " % (Inter-State) )"
            End If
            ' The rows and columns are cleared and the header and footer labels reset, so no data
            ' or totals from an earlier report remain.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ResetHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Date ", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch Type ", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No./Ref.No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Party", 240, HorizontalAlignment.Left)
            MastList.Columns.Add("Sale Amt", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("CGST Amt", 100, HorizontalAlignment.Right)
            ' The third amount column is headed UTSGST or SGST depending on the company flag.
            ' Either way it is filled from the sgst sum.
            If AppGlobals.Comp_UTState = True Then
                MastList.Columns.Add("UTSGST Amt", 100, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("SGST Amt", 100, HorizontalAlignment.Right)
            End If
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Holds one row's cell texts. Slots 0 to 6 match the seven columns added above, and
            ' slots 7 to 10 are never written.
            Dim StockValueCol(10) As String
            'load the column Data
            CreateColumList("AnnualZeroGSTSummary", MastList)
            ' Monthly reports show the month bounds (filters 2 and 4); other reports show the
            ' quarter bounds (filters 1 and 3).
            If ReportFilters(0) = "MONTHLY" Then
                Lbl_Header3.Text = "From : " & ReportFilters(2) & " To : " & ReportFilters(4)
            Else
                Lbl_Header3.Text = "From : " & ReportFilters(1) & " To : " & ReportFilters(3)
            End If
            If ReportFilters(6) = "Local" Then
                Lbl_Header2.Text = "Local Sales ( @ " & ReportFilters(5) & " % (Local) )"
            Else
                Lbl_Header2.Text = "Center Purchase ( @ " & ReportFilters(5) & " % (Inter-State) )"
            End If
            Dim StrSQLQuery As String
            ' Four near-identical queries are chosen by two tests: local versus inter-state
            ' changes only partycode = or <> compstatecode, and monthly versus quarterly changes
            ' only the month filter.
            If ReportFilters(6) = "Local" Then
                If ReportFilters(0) = "MONTHLY" Then
                    'fillter by month()
                    StrSQLQuery = "select * from(select month(dated) as mname,dated,vchtype,vchno,vchcode,seriescode,compstatecode,partycode,refno, sum(igstamt) as igst,"
                    StrSQLQuery = StrSQLQuery & "(select name from master1 where code=gstsummary.partycode) as partyname, "
                    ' A party code equal to the company state code counts as local. The
                    ' inter-state query uses <> instead. Debit and credit notes are included
                    ' only when tran1 marks them as notes issued against sale.
                    StrSQLQuery = StrSQLQuery & " sum(taxamt) as saleamt, sum(cgstamt) as cgst,sum(sgstamt) as sgst from gstsummary where (vchtype in (" & VchType.Sale & "," & VchType.SalesReturn & ") or vchcode in(select vchcode from  tran1 as t where t.t1 in('Dr. Note Issued against Sale','Cr. Note Issued against Sale') and t.vchtype in(" & VchType.DebitNote & "," & VchType.CreditNote & "))) and partycode=compstatecode and (cgstper+cgstper)= " & ReportFilters(5) & "  "
                    ' Months are compared as plain numbers. For example, bounds 4 and 6 keep
                    ' vouchers dated in months 4, 5 and 6 of any year in the data.
                    StrSQLQuery = StrSQLQuery & " and month(dated) >= " & getMonth(ReportFilters(2)) & " and  month(dated) <= " & getMonth(ReportFilters(4)) & " "
                    StrSQLQuery = StrSQLQuery & " group by dated,vchtype,vchno,vchcode,seriescode,compstatecode,partycode,refno"
                    ' The outer filter keeps only vouchers whose summed IGST, CGST and SGST are
                    ' all zero, which is what makes them zero-rated rows.
                    StrSQLQuery = StrSQLQuery & ") as v where igst=0 and cgst=0 and sgst = 0"
                Else
                    'fillter by q1/q2/q3/q4
                    StrSQLQuery = "select * from(select month(dated) as mname,dated,vchtype,vchno,vchcode,seriescode,compstatecode,partycode,refno,  sum(igstamt) as igst,"
                    StrSQLQuery = StrSQLQuery & "(select name from master1 where code=gstsummary.partycode) as partyname, "
                    StrSQLQuery = StrSQLQuery & " sum(taxamt) as saleamt, sum(cgstamt) as cgst,sum(sgstamt) as sgst from gstsummary where (vchtype in (" & VchType.Sale & "," & VchType.SalesReturn & ") or vchcode in(select vchcode from  tran1 as t where t.t1 in('Dr. Note Issued against Sale','Cr. Note Issued against Sale') and t.vchtype in(" & VchType.DebitNote & "," & VchType.CreditNote & "))) and partycode=compstatecode and (cgstper+cgstper)= " & ReportFilters(5) & "  "
                    ' The IN list holds the months that GetQuarterMonths returns for the start
                    ' quarter and for the end quarter.
                    StrSQLQuery = StrSQLQuery & " and month(dated) in (" & GetQuarterMonths(ReportFilters(1)) & "," & GetQuarterMonths(ReportFilters(3)) & "))"
                    StrSQLQuery = StrSQLQuery & " group by dated,vchtype,vchno,vchcode,seriescode,compstatecode,partycode,refno"
                    StrSQLQuery = StrSQLQuery & ") as v where igst=0 and cgst=0 and sgst = 0"
                End If
            Else
                If ReportFilters(0) = "MONTHLY" Then
                    'fillter by month()
                    StrSQLQuery = "select * from(select month(dated) as mname,dated,vchtype,vchno,vchcode,seriescode,compstatecode,partycode,refno, sum(igstamt) as igst,"
                    StrSQLQuery = StrSQLQuery & "(select name from master1 where code=gstsummary.partycode) as partyname, "
                    StrSQLQuery = StrSQLQuery & " sum(taxamt) as saleamt, sum(cgstamt) as cgst,sum(sgstamt) as sgst from gstsummary where (vchtype in (" & VchType.Sale & "," & VchType.SalesReturn & ") or vchcode in(select vchcode from  tran1 as t where t.t1 in('Dr. Note Issued against Sale','Cr. Note Issued against Sale') and t.vchtype in(" & VchType.DebitNote & "," & VchType.CreditNote & "))) and partycode<>compstatecode and (cgstper+cgstper)= " & ReportFilters(5) & "  "
                    StrSQLQuery = StrSQLQuery & " and month(dated) >= " & getMonth(ReportFilters(2)) & " and  month(dated) <= " & getMonth(ReportFilters(4)) & " "
                    StrSQLQuery = StrSQLQuery & " group by dated,vchtype,vchno,vchcode,seriescode,compstatecode,partycode,refno"
                    StrSQLQuery = StrSQLQuery & ") as v where igst=0 and cgst=0 and sgst = 0"
                Else
                    'fillter by q1/q2/q3/q4
                    StrSQLQuery = "select * from(select month(dated) as mname,dated,vchtype,vchno,vchcode,seriescode,compstatecode,partycode,refno,  sum(igstamt) as igst,"
                    StrSQLQuery = StrSQLQuery & "(select name from master1 where code=gstsummary.partycode) as partyname, "
                    StrSQLQuery = StrSQLQuery & " sum(taxamt) as saleamt, sum(cgstamt) as cgst,sum(sgstamt) as sgst from gstsummary where (vchtype in (" & VchType.Sale & "," & VchType.SalesReturn & ") or vchcode in(select vchcode from  tran1 as t where t.t1 in('Dr. Note Issued against Sale','Cr. Note Issued against Sale') and t.vchtype in(" & VchType.DebitNote & "," & VchType.CreditNote & "))) and partycode<>compstatecode and (cgstper+cgstper)= " & ReportFilters(5) & "  "
                    StrSQLQuery = StrSQLQuery & " and month(dated) in (" & GetQuarterMonths(ReportFilters(1)) & "," & GetQuarterMonths(ReportFilters(3)) & "))"
                    StrSQLQuery = StrSQLQuery & " group by dated,vchtype,vchno,vchcode,seriescode,compstatecode,partycode,refno"
                    StrSQLQuery = StrSQLQuery & ") as v where igst=0 and cgst=0 and sgst = 0"
                End If
            End If
            Dim rs As Recordset = New Recordset
            ' The recordset comes from the shared executor. The New Recordset created just above
            ' is replaced by it.
            rs = dbtransprt.RunSqlQueryReturn(StrSQLQuery, 1)
            ' Starts at 1, so the first row already counts toward the progress percentage.
            RptRowCounter = 1
            While rs.EOF = False
                ' reportAbort is checked before each row. Once it is set, the loop stops and the
                ' rows added so far stay in the list.
                If AppGlobals.reportAbort = True Then
                    Exit While
                End If
                ' The row number is divided by RecordCount and scaled to a percentage. For
                ' example, the 3rd of 12 records gives 3/12*100 = 25.
                PrgressBar.Value = CInt(RptRowCounter / rs.RecordCount * 100)
                RptRowCounter = RptRowCounter + 1
                ' The used slots are blanked before each row so that a field left unset cannot
                ' carry a value over from the previous record.
                StockValueCol(0) = ""
                StockValueCol(1) = ""
                StockValueCol(2) = ""
                StockValueCol(3) = ""
                StockValueCol(4) = ""
                StockValueCol(5) = ""
                StockValueCol(6) = ""
                ' Dates use the company's entry format through GetGlobalDateType when that setting
                ' is active, and a fixed day-month-year form otherwise.
                If AppGlobals.Comp_CompanyDateType = Entry_Format Then
                    StockValueCol(0) = GetGlobalDateType(CDate(rs.Fields("dated").Value))
                Else
                    StockValueCol(0) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                End If
                StockValueCol(1) = MasterData.Vchtype2ShortName(CLng(rs.Fields("vchtype").Value))
                ' For the debitNoteStM voucher type, the number column shows the reference number
                ' instead of the voucher number.
                If rs.Fields("vchtype").Value = VchType.debitNoteStM Then
                    StockValueCol(2) = Trim(rs.Fields("refno").Value)
                Else
                    StockValueCol(2) = Trim(rs.Fields("vchno").Value)
                End If
                ' A voucher whose party code has no master1 name gets a NULL partyname from the
                ' subquery and shows an empty party cell.
                If IsDBNull(rs.Fields("partyname").Value) = False Then
                    StockValueCol(3) = rs.Fields("partyname").Value
                Else
                    StockValueCol(3) = ""
                End If
                'saleamt
                StockValueCol(4) = FormatAmount(CDbl(rs.Fields("saleamt").Value), 2)
                ' A footer slot left blank by the reset is set to 0 first, so CDbl can parse it
                ' when the first amount is added.
                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                    Throw_Total_Footer(4) = 0
                End If
                ' The running total is kept as formatted text and parsed back on each row. For
                ' example, "100.00" plus a sale amount of 50 is stored as "150.00".
                Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(rs.Fields("saleamt").Value), 2)
                'cgstamt
                StockValueCol(5) = FormatAmount(CDbl(rs.Fields("cgst").Value), 2)
                If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                    Throw_Total_Footer(5) = 0
                End If
                Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(rs.Fields("cgst").Value), 2)
                'sgstamt
                StockValueCol(6) = FormatAmount(CDbl(rs.Fields("sgst").Value), 2)
                If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                    Throw_Total_Footer(6) = 0
                End If
                Throw_Total_Footer(6) = FormatAmount(CDbl(Throw_Total_Footer(6)) + CDbl(rs.Fields("sgst").Value), 2)
                Dim MastListRow As ListViewItem = New ListViewItem(StockValueCol)
                ' The row's Tag packs vchcode, vchtype and seriescode, each followed by a
                ' semicolon, so the row can later be tied back to its voucher.
                MastListRow.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("vchtype").Value & ";" & rs.Fields("seriescode").Value & ";"
                MastList.Items.Add(MastListRow)
                rs.MoveNext()
            End While
        End If
        ' Reached after both the refresh path and a full or aborted load. It leaves the same flag
        ' values and hides the progress bar in every case.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
