' Builds a transaction sales analysis for chosen accounts and items into a ListView. It fills the
' header labels from the report filters and adds columns that depend on the price and GST options.
' It then queries the matching item lines and adds one row per line. Running column totals go into
' Throw_Total_Footer for the caller to show. ReportReload and the RefreshReport checkbox decide
' whether a call loads rows or only stops, and the shared abort flag can end the row loop early.
Imports ADODB
Imports System
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic
Partial Public Class MixReport
    ''' <summary>
    ''' ReportFilters is read by position: 0 account name, 1 item name, 2 and 3 an MC flag and name,
    ''' 4 and 5 the date range, 6 the transaction kind, 7 the GST column flag, 10 the price column
    ''' flag and 11 the price basis. Each total lands in Throw_Total_Footer at the same index as its
    ''' column.
    ''' </summary>
    Public Sub loadOnClickSalesAnalysis(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim RowNo As Long
        ' Once a load has set ReportReload, a later call with the refresh box ticked only raises
        ' the abort flags and hides the progress bar, so no rows are reloaded.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Marks the report as loaded so the guard above acts on the next call.
        ReportReload = True
        LableHading.Text = "Transaction Sales Analysis"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ClearArray(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Lbl_Header2.Text = "Account Name : " & ReportFilters(0)
        Lbl_Header3.Text = "Item Name : " & ReportFilters(1)
        If AppGlobals.Comp_CompanyDateType = CompanyDateType_AD Then Lbl_Header5.Text = "Date From : " & GetAD(ReportFilters(4)) & " To : " & GetAD(ReportFilters(5)) Else Lbl_Header5.Text = "Date From : " & VB.Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & VB.Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
        ' Header 4 keeps whatever ClearArray left in it unless filter 2 is "Y".
        If ReportFilters(2) = "Y" Then Lbl_Header4.Text = "MC Name : " & ReportFilters(3)
        MastList.Columns.Add("Date", 120, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch No.", 120, HorizontalAlignment.Left)
        MastList.Columns.Add("VchType", 120, HorizontalAlignment.Left)
        MastList.Columns.Add("Qty.", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 120, HorizontalAlignment.Left)
        ' Price and Amount are added as a pair and GST comes after them, so the GST column sits at
        ' index 7 with prices shown and at index 5 without.
        If ReportFilters(10) = "Y" Then
            MastList.Columns.Add("Price", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 150, HorizontalAlignment.Right)
        End If
        If ReportFilters(7) = "Y" Then MastList.Columns.Add("GST Amount", 120, HorizontalAlignment.Right)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Fifteen slots hold one row's cells; only slots 0 to 9 are blanked for each row, and the
        ' later slots are never filled.
        Dim Md_Row_Footer(14) As String
        ListViewColumnsSize("OnClickSalesAnalysis", MastList)
        Dim Odj_lvw As ListViewItem
        Dim Qry As String = ""
        ' The unit name and each line's GST come from correlated subqueries; GST adds the three
        ' tax parts and flips the sign, and it is null when no gstsummary row matches.
        Qry = "select SeriesCode,Dated,Vchcode,vchtype,vchno,Mastercode1,v145,v3,v11,"
        Qry = Qry & " (select name from master1 where code=tran2.v7) as unit, "
        Qry = Qry & " (select (igstamt + sgstamt + cgstamt) * -1  from gstsummary where vchcode = tran2.vchcode  and vchtype = tran2.vchtype and itemcode = tran2.Mastercode1 ) as Gst"
        Qry = Qry & " from tran2 where trantype=1  and mastercode1 in (" & AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters(1)), 6, 0) & ") "
        ' Sales Only uses vchtype 9, Sales Return Only uses 3, and the combined and "Nett Sale"
        ' choices use both; the account filter applies to tran1's v1 through the subquery. Any
        ' other kind adds neither a voucher-type nor an account restriction.
        If ReportFilters(6) = "Sales Only" Then
            Qry = Qry & " and vchtype in (9) and Vchcode in (select vchcode from tran1 where vchtype in (9) and v1 in (" & AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters(0)), 2, 0) & ")" _
                        & " and dated >= " + GetSqlDate1(CDate(ReportFilters(4)), 0, False) + "  and dated <= " + GetSqlDate1(CDate(ReportFilters(5)), 0, False) & ") "
        ElseIf ReportFilters(6) = "Sales Return Only" Then
            Qry = Qry & " and vchtype in (3) and Vchcode in (select vchcode from tran1 where vchtype in (3) and v1 in (" & AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters(0)), 2, 0) & ")" _
                        & " and dated >= " + GetSqlDate1(CDate(ReportFilters(4)), 0, False) + "  and dated <= " + GetSqlDate1(CDate(ReportFilters(5)), 0, False) & ") "
        ElseIf ReportFilters(6) = "Sales And Sales Return" Or ReportFilters(6) = "Nett Sale" Then
            Qry = Qry & " and vchtype in (9,3)  and Vchcode in (select vchcode from tran1 where vchtype in (9,3) and v1 in (" & AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters(0)), 2, 0) & ")" _
                        & "and dated >= " + GetSqlDate1(CDate(ReportFilters(4)), 0, False) + "  and dated <= " + GetSqlDate1(CDate(ReportFilters(5)), 0, False) & ")"
        End If
        ' The date range is applied again to tran2's own date, not only to the voucher header in
        ' tran1.
        Qry = Qry & " and dated >= " + GetSqlDate1(CDate(ReportFilters(4)), 0, False) + "  and dated <= " + GetSqlDate1(CDate(ReportFilters(5)), 0, False) & ""
        ' This ordering keeps the lines of one voucher together, which the voucher-change test in
        ' the loop relies on.
        Qry = Qry & " order by Dated,vchno,vchcode,srno"
        '*************End of the Query
        Dim Rs_Set As New ADODB.Recordset

        Rs_Set = AppGlobals.QueryExecutor.RunSqlQueryReturn(Qry, 1)
        '*****Run Query*****
        Dim tmpCommon As Double = 999999999999999
        Dim tmpDrCr As Double
        RowNo = 1
        While Rs_Set.EOF = False
            If AppGlobals.reportAbort = True Then Exit While
            ' Gives the percentage of rows processed; with 4 records the bar shows 25, 50, 75 and
            ' 100.
            PrgressBar.Value = (RowNo / Rs_Set.RecordCount) * 100
            RowNo += 1
            Md_Row_Footer(0) = ""
            Md_Row_Footer(1) = "" : Md_Row_Footer(2) = ""
            Md_Row_Footer(3) = "" : Md_Row_Footer(4) = ""
            Md_Row_Footer(5) = "" : Md_Row_Footer(6) = ""
            Md_Row_Footer(7) = "" : Md_Row_Footer(8) = "" : Md_Row_Footer(9) = ""
            tmpDrCr = 0
            ' Only the first line of each voucher shows its date, number and type; voucher codes
            ' 12, 12 and 15 give full details on rows one and three only.
            If tmpCommon <> Rs_Set.Fields("Vchcode").Value Then
                If AppGlobals.Comp_CompanyDateType = CompanyDateType_AD Then
                    Md_Row_Footer(0) = GetAD(Rs_Set.Fields("dated").Value)
                Else
                    Md_Row_Footer(0) = VB.Format(Rs_Set.Fields("dated").Value, "dd-MM-yyyy")
                End If
                Md_Row_Footer(1) = Trim(Rs_Set.Fields("vchno").Value)
                Md_Row_Footer(2) = AppGlobals.MasterData.Vchtype2ShortName(Rs_Set.Fields("vchtype").Value)
            Else
                Md_Row_Footer(0) = "" : Md_Row_Footer(1) = "" : Md_Row_Footer(2) = ""
            End If
            tmpCommon = Rs_Set.Fields("Vchcode").Value
            ' Quantity is shown negated, so a stored v145 of -5 appears as 5.00.
            Md_Row_Footer(3) = RoundDecimalToString(Rs_Set.Fields("v145").Value * -1, 2)
            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
            ' Totals are kept as two-decimal strings and rounded after every addition, which is
            ' why a blank slot is first seeded with 0.
            Throw_Total_Footer(3) = RoundDecimalToString(Throw_Total_Footer(3) + CDbl(Rs_Set.Fields("v145").Value * -1), 2)
            If IsDBNull(Rs_Set.Fields("unit").Value) = False Then Md_Row_Footer(4) = Rs_Set.Fields("unit").Value
            Dim Colcnt As Integer = 5
            If ReportFilters(10) = "Y" Then
                If ReportFilters(11) = "Item Basic Amount" Then
                    ' Unit price is the line's basic amount (v11) or cost amount (v3) divided by
                    ' quantity, and zero quantity gives 0. The sign is then dropped, so v11 of 500
                    ' with v145 of -5 gives -100 and shows as 100.00.
                    If (Rs_Set.Fields("v145").Value <> 0) Then
                        tmpDrCr = (Rs_Set.Fields("v11").Value / Rs_Set.Fields("v145").Value)
                    Else
                        tmpDrCr = 0
                    End If
                ElseIf ReportFilters(11) = "Item Cost Amount" Then
                    If (Rs_Set.Fields("v145").Value <> 0) Then
                        tmpDrCr = (Rs_Set.Fields("v3").Value / Rs_Set.Fields("v145").Value)
                    Else
                        tmpDrCr = 0
                    End If
                End If
                If tmpDrCr < 0 Then
                    tmpDrCr = tmpDrCr * -1
                End If
                Md_Row_Footer(Colcnt) = RoundDecimalToString(tmpDrCr, 2)
                If Len(Trim(Throw_Total_Footer(Colcnt))) = 0 Then Throw_Total_Footer(Colcnt) = 0
                ' The Price total adds up per-line unit prices, not amounts.
                Throw_Total_Footer(Colcnt) = RoundDecimalToString(Throw_Total_Footer(Colcnt) + tmpDrCr, 2)
                Colcnt = Colcnt + 1
                If ReportFilters(11) = "Item Basic Amount" Then
                    ' Amount shows the raw v11 or v3 without the sign flip used for quantity.
                    Md_Row_Footer(Colcnt) = RoundDecimalToString(Rs_Set.Fields("v11").Value, 2)
                    If Len(Trim(Throw_Total_Footer(Colcnt))) = 0 Then Throw_Total_Footer(Colcnt) = 0
                    Throw_Total_Footer(Colcnt) = RoundDecimalToString(Throw_Total_Footer(Colcnt) + CDbl(Rs_Set.Fields("v11").Value), 2)
                    Colcnt = Colcnt + 1
                ElseIf ReportFilters(11) = "Item Cost Amount" Then
                    Md_Row_Footer(Colcnt) = RoundDecimalToString(Rs_Set.Fields("v3").Value, 2)
                    If Len(Trim(Throw_Total_Footer(Colcnt))) = 0 Then Throw_Total_Footer(Colcnt) = 0
                    Throw_Total_Footer(Colcnt) = RoundDecimalToString(Throw_Total_Footer(Colcnt) + CDbl(Rs_Set.Fields("v3").Value), 2)
                    Colcnt = Colcnt + 1
                End If
            End If
            If ReportFilters(7) = "Y" Then
                ' A null GST counts as 0 in both the cell and the total.
                Dim tmpGst As Double = If(IsDBNull(Rs_Set.Fields("Gst").Value), 0, CDbl(Rs_Set.Fields("Gst").Value))
                Md_Row_Footer(Colcnt) = RoundDecimalToString(tmpGst, 2)
                If Len(Trim(Throw_Total_Footer(Colcnt))) = 0 Then Throw_Total_Footer(Colcnt) = 0
                Throw_Total_Footer(Colcnt) = RoundDecimalToString(Throw_Total_Footer(Colcnt) + tmpGst, 2)
            End If
            Odj_lvw = New ListViewItem(Md_Row_Footer)
            ' The Tag packs the voucher code, series code and voucher type as semicolon-separated
            ' text with a trailing semicolon.
            Odj_lvw.Tag = Rs_Set.Fields("vchcode").Value & ";" & Rs_Set.Fields("seriescode").Value & ";" & Rs_Set.Fields("vchtype").Value & ";"


            MastList.Items.Add(Odj_lvw)
            Rs_Set.MoveNext()
        End While
        ' These are the same flags the early exit sets, so a run that finishes leaves the shared
        ' state as a stopped run does.
        AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
