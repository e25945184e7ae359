' Builds a point ledger for one voucher. It reads the loyalty configuration, then sets up ListView
' columns chosen by that configuration, the points-app setting and a value flag. It then adds one
' row per loyalty-points entry for the chosen party and voucher inside a date range. The caller
' passes its filters in ReportFilters: 0 is the account name, 1 and 2 the date range, 3 is "Y" to
' show values, and 4 the voucher code. The caller gets column totals back through
' Throw_Total_Footer, which uses the same positions as the row cells. Both exit paths set the
' shared AppGlobals tmpentercnt and reportAbort flags and hide the progress bar.
Imports ADODB
Imports System.Data.SqlClient
Imports System.Management
Imports System.Data.SQLite

Partial Public Class MixReport
    ''' <summary>
    ''' Throw_Total_Footer is indexed by column position, so the caller must size it for every
    ''' column that can be added. Blank entries are treated as zero the first time a row adds to
    ''' them.
    ''' </summary>
    Public Sub LoadPointLedgerOnEnter(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, _
                                        ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, _
                                        ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, _
                                        ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim goCompanymain As ConfigurationInfo.udtLoyalityPoints = AppGlobals.LoyaltyPointsSettings
        Dim goDbQuery As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim goMastSrvice As GALRAZO.MasterService = AppGlobals.MasterData
        Dim TranCntr As Long
        ' The list is rebuilt unless the refresh box is ticked and an earlier call has already set
        ' ReportReload. In that case control jumps straight to the common exit and the current
        ' rows stay as they are.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo SKIP_POINTLEDGERREPORT
        Else
            ReportReload = True
        End If
        LableHading.Text = "Point Ledger"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ClearFooterAndHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim LoyalityVoucher As Double = 0
        Dim LoyalityProduct As Double = 0
        Dim sSql As String
        Dim mrsLoc As Recordset
        ' If LoyalityConfig has several rows, only the last row's v1 and v3 are kept. The
        ' Percentage column appears only when both are zero.
        sSql = "select v1,v3 from LoyalityConfig"
        mrsLoc = New Recordset
        mrsLoc = goDbQuery.RunSqlQueryReturn(sSql, 1)
        TranCntr = 1
        Do While Not mrsLoc.EOF
            LoyalityVoucher = CDbl(mrsLoc.Fields("v1").Value)
            LoyalityProduct = CDbl(mrsLoc.Fields("v3").Value)
            mrsLoc.MoveNext()
        Loop
        ' These columns must be added in the same order the loop fills ColArr. Otherwise cells and
        ' footer totals land under the wrong headings.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No.", 80, HorizontalAlignment.Center)
        MastList.Columns.Add("Vchtype", 80, HorizontalAlignment.Center)
        If goCompanymain.PointsAppOn > 0 Then
            MastList.Columns.Add("Particulars", 150, HorizontalAlignment.Left)
        End If

        MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        If LoyalityVoucher = 0 And LoyalityProduct = 0 Then
            MastList.Columns.Add("Percentage", 100, HorizontalAlignment.Right)
        End If
        MastList.Columns.Add("Points In", 100, HorizontalAlignment.Right)
        ' With the value flag set, the columns are Value In after Points In and Value Out after
        ' Points Out.
        If ReportFilters(3) = "Y" Then
            MastList.Columns.Add("Value In", 100, HorizontalAlignment.Right)
        End If

        MastList.Columns.Add("Points Out", 100, HorizontalAlignment.Right)
        If ReportFilters(3) = "Y" Then
            MastList.Columns.Add("Value Out", 100, HorizontalAlignment.Right)
        End If

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        AddMastListEnterprise("PointLedgerOnEnter", MastList)
        Dim ColArr(0 To 20) As String
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        '----11 Aug 2011
        Lbl_Header2.Text = "Account Name : " & ReportFilters(0)
        ' The header dates use the company's date system: Bikram Sambat through BsDate, or
        ' day-month-year otherwise.
        If AppGlobals.Comp_CompanyDateType = gblBikramSambat Then
            Lbl_Header3.Text = "Date From : " + BsDate(ReportFilters(1)) & " To : " & BsDate(ReportFilters(2))
        Else
            Lbl_Header3.Text = "Date From : " + Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If
        Dim ColArrcounter As Double = 0
        Dim PointsInTotal As Double = 0, PointsOutTotal As Double = 0
        Dim ClPtTotal As Double = 0
        Dim cstring As String
        ' Each result row is one vchpoints entry. pointsIn and pointsOut are sums over every
        ' method 1 or method 2 entry of the same voucher, so all rows of one voucher carry the
        ' same pair. vchno is null when tran2 has no line for the voucher.
        cstring = " select dated,vchcode,vchtype,refno,(select top 1 vchno from tran2 where vchcode=vchpoints.vchcode) as vchno,"
        cstring &= " (select seriescode from tran1 where vchcode=vchpoints.vchcode) as series,"
        cstring &= " mastercode1,(select name from master1 where code=vchpoints.mastercode1) as party,"
        cstring &= " mastercode2,(select name from master1 where code=vchpoints.mastercode2) as particular,"
        cstring &= " (select sum(points) from vchpoints as v where v.vchcode=vchpoints.vchcode and v.method=1) as pointsIn,"
        cstring &= " (select Sum(points) from vchpoints as v where v.vchcode=vchpoints.vchcode and v.method=2) as pointsOut,"
        cstring &= " d1 as amount,"
        cstring &= " d3 as percentage, points,pointsval,method"
        cstring &= " from vchpoints where "
        ' The party codes returned by MasterName2Code are pasted into the IN list as-is. The
        ' voucher code is converted to Long and written with invariant culture, so the SQL text
        ' never gets local digit grouping.
        cstring &= " mastercode1 in (" & goMastSrvice.MasterName2Code(CStr(ReportFilters(0)), 2, 0) & ") and vchcode=" & CLng(ReportFilters(4)).ToString(Globalization.CultureInfo.InvariantCulture) & " "
        cstring &= " and dated >= " & FormatDateSql(CDate(ReportFilters(1)), 0, False) & " "
        cstring &= " and dated <= " & FormatDateSql(CDate(ReportFilters(2)), 0, False) & "  "
        mrsLoc = New Recordset
        mrsLoc = goDbQuery.RunSqlQueryReturn(cstring, 1)
        TranCntr = 1
        Do While Not mrsLoc.EOF
            If AppGlobals.reportAbort = True Then Exit Do '09 Nov 2010
            ' Shows the share of records processed so far. For example, the 3rd record of 12 gives
            ' 25.
            PrgressBar.Value = CInt((TranCntr / mrsLoc.RecordCount) * 100)
            TranCntr = TranCntr + 1
            ' Clearing the slots means a null particular shows as a blank cell, not the previous
            ' row's text.
            ColArr(0) = ""
            ColArr(1) = ""
            ColArr(2) = ""
            ColArr(3) = ""
            ColArr(4) = ""
            ColArr(5) = ""
            ColArr(6) = ""
            ColArr(7) = ""
            ColArr(8) = ""
            ColArrcounter = 0
            PointsInTotal = 0
            PointsOutTotal = 0
            ClPtTotal = 0
            ' A voucher with no entries of one method gets a null sum, which is treated as 0 here.
            If IsDBNull(mrsLoc.Fields("pointsIn").Value) = False Then
                PointsInTotal = CDbl(mrsLoc.Fields("pointsIn").Value)
            End If
            If IsDBNull(mrsLoc.Fields("pointsOut").Value) = False Then
                PointsOutTotal = CDbl(mrsLoc.Fields("pointsOut").Value)
            End If

            If AppGlobals.Comp_CompanyDateType = gblBikramSambat Then
                ColArr(ColArrcounter) = BsDate(CDate(mrsLoc.Fields("dated").Value))
            Else
                ColArr(ColArrcounter) = Format(CDate(mrsLoc.Fields("dated").Value), "dd-MM-yyyy")
            End If

            ColArrcounter = ColArrcounter + 1
            ' When no tran2 line exists, the row is labelled "Manual Points" so the voucher number
            ' column is never empty.
            If IsDBNull(mrsLoc.Fields("vchno").Value) = False Then
                ColArr(ColArrcounter) = Trim(CStr(mrsLoc.Fields("vchno").Value))
                ColArrcounter = ColArrcounter + 1
            Else
                ColArr(ColArrcounter) = "Manual Points"
                ColArrcounter = ColArrcounter + 1
            End If

            ColArr(ColArrcounter) = goMastSrvice.Vchtype2ShortName(mrsLoc.Fields("vchtype").Value)
            ColArrcounter = ColArrcounter + 1
            ' The particular cell is skipped exactly when the Particulars column was not added,
            ' which keeps later cells aligned with their headings.
            If goCompanymain.PointsAppOn > 0 Then
                If IsDBNull(mrsLoc.Fields("particular").Value) = False Then
                    ColArr(ColArrcounter) = mrsLoc.Fields("particular").Value
                End If
                ColArrcounter = ColArrcounter + 1
            End If

            ' Method 1 entries fill Amount, Percentage, Points In and Value In and leave the out
            ' cells blank. Any other method does the reverse. Each branch still writes every
            ' visible slot, so rows always have the same width.
            If mrsLoc.Fields("method").Value = 1 Then
                ColArr(ColArrcounter) = RoundNumber(CDbl(mrsLoc.Fields("Amount").Value), 2)
                ' An empty footer slot is set to 0 first, so the CDbl on the next line never sees
                ' an empty string.
                If Len(Trim(Throw_Total_Footer(ColArrcounter))) = 0 Then
                    Throw_Total_Footer(ColArrcounter) = 0
                End If
                ' The running total is rounded after each addition. For example, totals 10.5 and
                ' then 4.25 give 14.75.
                Throw_Total_Footer(ColArrcounter) = RoundNumber(CDbl(Throw_Total_Footer(ColArrcounter)) + CDbl(mrsLoc.Fields("Amount").Value), 2)
                ColArrcounter = ColArrcounter + 1
                If LoyalityVoucher = 0 And LoyalityProduct = 0 Then
                    ' The raw percentage gets a suffix appended; for example, 5 is shown as "5 %".
                    ColArr(ColArrcounter) = CStr(mrsLoc.Fields("Percentage").Value & " %")
                    ColArrcounter = ColArrcounter + 1
                End If
                ColArr(ColArrcounter) = RoundNumber(CDbl(mrsLoc.Fields("points").Value), 2)
                If Len(Trim(Throw_Total_Footer(ColArrcounter))) = 0 Then
                    Throw_Total_Footer(ColArrcounter) = 0
                End If
                Throw_Total_Footer(ColArrcounter) = RoundNumber(CDbl(Throw_Total_Footer(ColArrcounter)) + CDbl(mrsLoc.Fields("points").Value), 2)
                ColArrcounter = ColArrcounter + 1
                If ReportFilters(3) = "Y" Then
                    ColArr(ColArrcounter) = RoundNumber(CDbl(mrsLoc.Fields("pointsval").Value), 2)
                    If Len(Trim(Throw_Total_Footer(ColArrcounter))) = 0 Then
                        Throw_Total_Footer(ColArrcounter) = 0
                    End If
                    Throw_Total_Footer(ColArrcounter) = RoundNumber(CDbl(Throw_Total_Footer(ColArrcounter)) + CDbl(mrsLoc.Fields("pointsval").Value), 2)
                    ColArrcounter = ColArrcounter + 1
                End If

                ColArr(ColArrcounter) = ""
                ColArrcounter = ColArrcounter + 1

                If ReportFilters(3) = "Y" Then '---Point Out
                    ColArr(ColArrcounter) = ""
                    ColArrcounter = ColArrcounter + 1
                End If
            Else
                ColArr(ColArrcounter) = ""
                If Len(Trim(Throw_Total_Footer(ColArrcounter))) = 0 Then
                    Throw_Total_Footer(ColArrcounter) = 0
                End If
                ' Adding zero still turns a blank Amount total into 0. The column then shows a
                ' zero total even when the voucher has only out entries.
                Throw_Total_Footer(ColArrcounter) = RoundNumber(CDbl(Throw_Total_Footer(ColArrcounter)) + 0, 2)
                ColArrcounter = ColArrcounter + 1
                If LoyalityVoucher = 0 And LoyalityProduct = 0 Then
                    ColArr(ColArrcounter) = ""
                    ColArrcounter = ColArrcounter + 1
                End If
                ColArr(ColArrcounter) = ""
                ColArrcounter = ColArrcounter + 1

                If ReportFilters(3) = "Y" Then '---Point in
                    ColArr(ColArrcounter) = ""
                    ColArrcounter = ColArrcounter + 1
                End If
                ' Out points are negated for display. A stored -20 shows as 20, and the Points Out
                ' total grows by 20.
                ColArr(ColArrcounter) = RoundNumber(CDbl(mrsLoc.Fields("points").Value * -1), 2)
                If Len(Trim(Throw_Total_Footer(ColArrcounter))) = 0 Then
                    Throw_Total_Footer(ColArrcounter) = 0
                End If
                Throw_Total_Footer(ColArrcounter) = RoundNumber(CDbl(Throw_Total_Footer(ColArrcounter)) + CDbl(mrsLoc.Fields("points").Value * -1), 2)
                ColArrcounter = ColArrcounter + 1

                If ReportFilters(3) = "Y" Then '---Point out
                    ' Values are negated the same way, so Value Out is shown as a positive figure.
                    ColArr(ColArrcounter) = RoundNumber(CDbl(mrsLoc.Fields("pointsval").Value * -1), 2)
                    If Len(Trim(Throw_Total_Footer(ColArrcounter))) = 0 Then
                        Throw_Total_Footer(ColArrcounter) = 0
                    End If
                    Throw_Total_Footer(ColArrcounter) = RoundNumber(CDbl(Throw_Total_Footer(ColArrcounter)) + CDbl(mrsLoc.Fields("pointsval").Value * -1), 2)
                    ColArrcounter = ColArrcounter + 1
                End If
            End If
            ' ClPtTotal starts from zero on each row, so this is the voucher's net: pointsIn plus
            ' the stored pointsOut. For example, 50 and -20 give 30.
            ClPtTotal = ClPtTotal + PointsInTotal - (PointsOutTotal * (-1))
            ' The label is overwritten on each row. Because every row belongs to the same vchcode,
            ' they all produce the same closing figure.
            Lbl_Footer2.Text = "Closing Point : " & RoundNumber(ClPtTotal, 2)
            Dim lvItem As ListViewItem
            lvItem = New ListViewItem(ColArr)
            ' The Tag packs voucher code, voucher type and series as "code;type;series;",
            ' including the trailing separator, for whoever opens the row later.
            lvItem.Tag = mrsLoc.Fields("Vchcode").Value & ";" & mrsLoc.Fields("vchtype").Value & ";" & mrsLoc.Fields("series").Value & ";"
            MastList.Items.Add(lvItem)
            mrsLoc.MoveNext()
        Loop

' The skip path and the normal path both end here. DoEvents lets the form repaint after the
' progress bar is hidden.
SKIP_POINTLEDGERREPORT:
        AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
