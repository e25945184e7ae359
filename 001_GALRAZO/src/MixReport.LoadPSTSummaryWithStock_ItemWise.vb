' Builds a physical stock taking summary by item and location into a ListView. It reads the report
' filters and lays out columns that depend on the unit mode and on the group and location
' switches. It then runs one query that sums counted quantities for the period and joins book
' stock up to the stock date. Each kept row shows counted stock, book stock and their difference
' per unit, and adds into footer totals kept by column position. When the main difference is
' non-zero, the row also carries a semicolon-delimited tag of codes and differences. Shared
' AppGlobals flags drive early abort and are raised again on exit.
Partial Public Class MixReport

#Region "Performance Summary with Stock Item Wise"


#Region "Performance Summary with Stock (Item Wise)"

    ''' <summary>
    ''' Fills MastList and the header labels in place. ReportFilters is read by position: 0 and 1
    ''' are the period dates, 2 the stock date, 5 and 6 the location and group column switches, 7
    ''' the show-all switch, 8 to 10 the location scope and its value, and 11 the unit mode.
    ''' Throw_Total_Footer needs an entry for every column index used, since totals are written into
    ''' it by position.
    ''' </summary>
    Public Sub LoadPSTSummaryWithStock_ItemWise(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView,
                                       ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String,
                                       ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label,
                                       ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label,
                                       ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String,
                                       ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim j As Long
        'Click on refresh button than abort your report
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False
            Application.DoEvents()
            GoTo statusChk
        End If
        ' Marks the report as loaded, so the next refreshed call takes the abort branch above.
        ReportReload = True
        LableHading.Text = "PST Summary With Stock Item Wise"
        MastList.BeginUpdate()
        MastList.Items.Clear() : MastList.Refresh()
        'Now Assign column name and width
        MastList.Columns.Clear()
        Dim blnMainUnit As Boolean = False, blnAltUnit As Boolean = False, blnSubUnit As Boolean = False
        ' The unit mode decides which book-stock and difference pairs appear. "All" always shows
        ' main and adds alternate and sub only when InventorySettings enables them. A value other
        ' than the four listed leaves all three flags false, so no book-stock or difference
        ' columns are added.
        If ReportFilters.Item(11) = "All" Then
            blnMainUnit = True
            If InventorySettings.AltUnit = True Then blnAltUnit = True
            If InventorySettings.SubUnit = True Then blnSubUnit = True
        ElseIf ReportFilters.Item(11) = "Main" Then
            blnMainUnit = True
        ElseIf ReportFilters.Item(11) = "Alternate" Then
            blnAltUnit = True : blnMainUnit = False
        ElseIf ReportFilters.Item(11) = "Sub" Then
            blnSubUnit = True : blnMainUnit = False
        End If
        ' Column order here must match the order in which TmpStr is filled in the loop, because
        ' cell values and footer totals share the same running index. For example, mode "All" with
        ' alternate enabled, sub disabled, group on and location off gives Item Name 0, Group 1,
        ' PST Stock 2, Unit 3, the main pair at 4 and 5, and the alternate pair at 6 and 7.
        MastList.Columns.Add("Item Name", 220, HorizontalAlignment.Center)
        If ReportFilters(6) = "Y" Then MastList.Columns.Add("Group", 150, HorizontalAlignment.Center)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add("Location", 150, HorizontalAlignment.Left)
        ' PST Stock and Unit always show the main-unit figures, whatever the unit mode. Counted
        ' alternate and sub quantities only show up inside their difference columns.
        MastList.Columns.Add("PST Stock", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)
        If blnMainUnit = True Then
            MastList.Columns.Add("Book Stock (Main)", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Difference (Main)", 100, HorizontalAlignment.Right)
        End If
        If blnAltUnit = True Then
            MastList.Columns.Add("Book Stock (Alt)", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Difference (Alt)", 100, HorizontalAlignment.Right)
        End If
        If blnSubUnit = True Then
            MastList.Columns.Add("Book Stock (Sub)", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Difference (Sub)", 100, HorizontalAlignment.Right)
        End If
        MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True : MastList.MultiSelect = True
        SetReportTypeAndDesc_Header("PSTSummaryWithStock", MastList)
        ' TmpStr holds one row's cells; sixteen slots cover the widest layout of eleven columns.
        Dim TmpStr(15), strSql As String, LevelFilterStr As String
        ' With the English date type the dates go through GetEngDate; otherwise they are formatted
        ' as dd-MM-yyyy.
        If AppGlobals.Comp_CompanyDateType = DateTypeEnglish Then Lbl_Header2.Text = "Date From : " & GetEngDate(CDate(ReportFilters.Item(0))) & " To : " & GetEngDate(CDate(ReportFilters.Item(1))) Else Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters.Item(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy")
        If AppGlobals.Comp_CompanyDateType = DateTypeEnglish Then Lbl_Header3.Text = "Stock Date : " & GetEngDate(CDate(ReportFilters.Item(2))) Else Lbl_Header3.Text = "Stock Date : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")
        ' An unrecognised location scope leaves Lbl_Header5 unchanged.
        If ReportFilters.Item(8) = "ONE" Then Lbl_Header5.Text = "Location : " & ReportFilters.Item(10) _
        Else If ReportFilters.Item(8) = "ALL" Then Lbl_Header5.Text = "All Location" _
         Else If ReportFilters.Item(8) = "GROUP" Then Lbl_Header5.Text = "Location Category : " & ReportFilters.Item(9) _
          Else If ReportFilters.Item(8) = "SELECTED" Then Lbl_Header5.Text = "Selected Location"
        ' j counts rows for the progress bar, starting at 1 so the first row already shows
        ' progress.
        j = 1
        Dim ListItm As ListViewItem
        Dim rsList1 As New ADODB.Recordset
        ' The query returns one row per item and location that has counted stock in the period.
        ' The counted totals form the base set s, and every other source is left joined onto it,
        ' so an item with book stock but no count in the period never appears. Each further join
        ' wraps the previous ones in a pair of parentheses, so adding or removing a join needs one
        ' matching pair.
        strSql = "SELECT "
        strSql += "  s.mastercode1,"
        strSql += "  m.Name AS Iname,"
        strSql += "  m.parentgrp AS grpcode,"
        strSql += "  pg.name AS grp,"
        strSql += "s.mastercode2,"
        strSql += "  m2.name AS MCname,"
        strSql += "  s.PSTMStk,"
        strSql += "  s.PSTAStk,"
        strSql += "  s.PSTSStk,"
        strSql += "  m.v1 AS MUnitcode,"
        strSql += "  mu.name AS MUnit,"
        ' IIF turns a missing book-stock match into 0, so the sums in the loop never meet a null
        ' for these columns.
        strSql += " IIF(si.Mstockqty IS NULL, 0, si.Mstockqty) AS Mstockqty,"
        strSql += " IIF(so.Mstockqty1 IS NULL, 0, so.Mstockqty1) AS Mstockqty1,"
        strSql += "  IIF(op.Mstockqty2 IS NULL, 0, op.Mstockqty2) AS Mstockqty2,"
        strSql += "  m.v4 AS Aunitcode,"
        strSql += "   au.name AS AUnit,"
        strSql += "   IIF(si.Astockqty IS NULL, 0, si.Astockqty) AS Astockqty,"
        strSql += "  IIF(so.Astockqty1 IS NULL, 0, so.Astockqty1) AS Astockqty1,"
        strSql += "  IIF(op.Astockqty2 IS NULL, 0, op.Astockqty2) AS Astockqty2,"
        strSql += "   m.v8 AS SUnitcode,"
        strSql += "   su.name AS SUnit,"
        strSql += "  IIF(si.Sstockqty IS NULL, 0, si.Sstockqty) AS Sstockqty,"
        strSql += "   IIF(so.Sstockqty1 IS NULL, 0, so.Sstockqty1) AS Sstockqty1,"
        strSql += "  IIF(op.Sstockqty2 IS NULL, 0, op.Sstockqty2) AS Sstockqty2"
        strSql += "     FROM"
        strSql += "("
        strSql += "   ("
        strSql += "    ("
        strSql += "        ("
        strSql += "         ("
        strSql += "         ("
        strSql += "                 ("
        strSql += "             ("
        strSql += "      ("
        ' Counted quantities come from tran2 rows of voucher type 36 dated inside the report
        ' period, both ends inclusive. Only items whose master1 row passes the mastertype and b5
        ' to b8 conditions are counted. The three sums are the main, alternate and sub quantities.
        strSql += "               SELECT "
        strSql += "       t.mastercode1,"
        strSql += "            t.mastercode2,"
        strSql += "               SUM(t.v145) AS PSTMStk,"
        strSql += "               SUM(t.v146) AS PSTAStk,"
        strSql += "                SUM(t.v147) AS PSTSStk"
        strSql += "             FROM tran2 AS t"
        strSql += "              INNER JOIN master1 AS mf "
        strSql += "                 ON mf.code = t.mastercode1"
        strSql += "  WHERE"
        strSql += " t.vchtype = 36"
        strSql += "                           AND t.[dated] >= " & AccDate(CDate(ReportFilters.Item(0)), 0, False) & ""
        strSql += "                      AND t.[dated] <= " & AccDate(CDate(ReportFilters.Item(1)), 0, False) & ""
        strSql += "                          AND mf.b5=0 "
        strSql += "                          AND mf.b6=0 "
        strSql += "                           AND mf.b7=0 "
        strSql += "                          AND mf.b8=0 "
        strSql += "                           AND mf.mastertype=6"
        ' The location filter applies only to the counted set. The book-stock subqueries are
        ' joined on both item and location codes, so they follow it automatically.
        If ReportFilters.Item(8) = "ONE" Then
            strSql += " and mastercode2=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " "
        ElseIf ReportFilters.Item(8) = "ALL" Then
            strSql += ""
        ElseIf ReportFilters.Item(8) = "GROUP" Then
            ' The -1 written after the helper's output keeps the IN list from being empty.
            strSql += " and mastercode2 in (" & fGetMasterIN(ReportFilters.Item(9)) & "-1)"
        ElseIf ReportFilters.Item(8) = "SELECTED" Then
            strSql += " and mastercode2 in (" & AppGlobals.TempSelectedMC & ")"
        End If
        strSql += "   GROUP BY"
        strSql += "   t.mastercode1,"
        strSql += "    t.mastercode2"
        strSql += "                 ) AS s"
        ' master1 is joined six times under different aliases: the item, the location, the item's
        ' parent group, and the three unit masters referenced by the item's v1, v4 and v8 columns.
        strSql += "                LEFT JOIN master1 AS m "
        strSql += "                 ON m.code = s.mastercode1"
        strSql += "           )"
        strSql += "         LEFT JOIN master1 AS m2 "
        strSql += "          ON m2.code = s.mastercode2"
        strSql += "          )"
        strSql += "       LEFT JOIN master1 AS pg "
        strSql += "              ON pg.code = m.parentgrp"
        strSql += "       )"
        strSql += "     LEFT JOIN master1 AS mu "
        strSql += "          ON mu.code = m.v1"
        strSql += "   )"
        strSql += "      LEFT JOIN master1 AS au "
        strSql += "          ON au.code = m.v4"
        strSql += "   )"
        strSql += "   LEFT JOIN master1 AS su "
        strSql += "       ON su.code = m.v8"
        strSql += "    )"
        strSql += "   Left Join"
        strSql += "   ("
        ' Book stock is built from three parts that are simply added in the loop. The first two
        ' sum tran2 quantities up to the stock date, not from the period start, for two separate
        ' lists of voucher types; the first also excludes two adjustment record types. The third
        ' is the opening quantity from masteropnitem, with no date limit.
        strSql += "     SELECT mastercode1, mastercode2,"
        strSql += "        SUM(v145) AS Mstockqty,"
        strSql += "          SUM(v146) AS Astockqty,"
        strSql += "         SUM(v147) AS Sstockqty"
        strSql += "  FROM tran2"
        strSql += "     WHERE vchtype IN (2,3,9,10)"
        strSql += "       AND AdjRecType NOT IN (25,8)"
        strSql += "        AND [dated] <= " & AccDate(CDate(ReportFilters.Item(2)), 0, False) & ""
        strSql += "      GROUP BY mastercode1, mastercode2"
        strSql += "   ) AS si"
        strSql += "    ON si.mastercode1 = s.mastercode1 "
        strSql += "     AND si.mastercode2 = s.mastercode2"
        strSql += "  )"
        strSql += "     Left Join"
        strSql += " ("
        strSql += "    SELECT mastercode1, mastercode2,"
        strSql += "         SUM(v145) AS Mstockqty1,"
        strSql += "        SUM(v146) AS Astockqty1,"
        strSql += "         SUM(v147) AS Sstockqty1"
        strSql += " FROM tran2"
        strSql += "    WHERE vchtype IN (11,4,8,5,6,7,40,41)"
        strSql += "       AND [dated] <= " & AccDate(CDate(ReportFilters.Item(2)), 0, False) & ""
        strSql += "      GROUP BY mastercode1, mastercode2"
        strSql += "   ) AS so"
        strSql += "    ON so.mastercode1 = s.mastercode1 "
        strSql += "  AND so.mastercode2 = s.mastercode2"
        strSql += ")"
        strSql += "  Left Join"
        strSql += "("
        strSql += " SELECT mastercode1, mastercode2,"
        strSql += "      SUM(v1) AS Mstockqty2,"
        strSql += "     SUM(v2) AS Astockqty2,"
        strSql += "    SUM(v3) AS Sstockqty2"
        strSql += "      FROM masteropnitem"
        strSql += "   GROUP BY mastercode1, mastercode2"
        strSql += " ) AS op"
        strSql += " ON op.mastercode1 = s.mastercode1 "
        strSql += " AND op.mastercode2 = s.mastercode2;"
        ' The rows are walked once, and RecordCount must be known for the progress calculation
        ' below.
        rsList1 = QueryExecutor.RunSqlQueryReturn(strSql, 1)
        Do While rsList1.EOF = False
            ' The shared abort flag is checked once per row, so an abort stops at the next row
            ' boundary and rows already added stay in the list.
            If AppGlobals.reportAbort = True Then GoTo statusChk
            ' With 4 rows, for example, the bar moves to 25, 50, 75 and 100.
            PrgressBar.Value = (j / rsList1.RecordCount) * 100 : j += 1
            TmpStr(0) = "" : TmpStr(1) = "" : TmpStr(2) = "" : TmpStr(3) = "" : TmpStr(4) = "" : TmpStr(5) = "" : TmpStr(6) = "" : TmpStr(7) = "" : TmpStr(8) = "" : TmpStr(9) = ""
            ' These are declared inside the loop but initialised explicitly, so every row starts
            ' its column index and its figures from zero.
            Dim i As Integer = 0, MStk As Double = 0, AStk As Double = 0, SStk As Double = 0, MBStk As Double = 0, ABStk As Double = 0, SBStk As Double = 0, MDiff As Double = 0, ADiff As Double = 0, SDiff As Double = 0
            ''======PHYSICAL STOCK TAKING===========
            If Not IsDBNull(rsList1.Fields("PSTMStk").Value) Then MStk = rsList1.Fields("PSTMStk").Value
            If Not IsDBNull(rsList1.Fields("PSTAStk").Value) Then AStk = rsList1.Fields("PSTAStk").Value
            If Not IsDBNull(rsList1.Fields("PSTSStk").Value) Then SStk = rsList1.Fields("PSTSStk").Value
            ''======BOOK STOCK===========
            If Not IsDBNull(rsList1.Fields("Mstockqty").Value) Then MBStk = MBStk + rsList1.Fields("Mstockqty").Value
            If Not IsDBNull(rsList1.Fields("Mstockqty1").Value) Then MBStk = MBStk + rsList1.Fields("Mstockqty1").Value
            If Not IsDBNull(rsList1.Fields("Mstockqty2").Value) Then MBStk = MBStk + rsList1.Fields("Mstockqty2").Value
            If Not IsDBNull(rsList1.Fields("Astockqty").Value) Then ABStk = ABStk + rsList1.Fields("Astockqty").Value
            If Not IsDBNull(rsList1.Fields("Astockqty1").Value) Then ABStk = ABStk + rsList1.Fields("Astockqty1").Value
            If Not IsDBNull(rsList1.Fields("Astockqty2").Value) Then ABStk = ABStk + rsList1.Fields("Astockqty2").Value
            If Not IsDBNull(rsList1.Fields("Sstockqty").Value) Then SBStk = SBStk + rsList1.Fields("Sstockqty").Value
            If Not IsDBNull(rsList1.Fields("Sstockqty1").Value) Then SBStk = SBStk + rsList1.Fields("Sstockqty1").Value
            If Not IsDBNull(rsList1.Fields("Sstockqty2").Value) Then SBStk = SBStk + rsList1.Fields("Sstockqty2").Value
            '''' ''Calculate difference of counted stock and book stock
            MDiff = MStk - MBStk : ADiff = AStk - ABStk : SDiff = SStk - SBStk
            ''*******For Stock and Not Stock Item Check****
            Dim blnAccept As Boolean = False
            ' With the show-all switch off, a row is kept only when the main difference rounded to
            ' two places is non-zero. A difference of 0.004 becomes 0.00, so that row is dropped.
            ' Alternate and sub differences play no part in this choice.
            If ReportFilters(7) = "Y" Then blnAccept = True Else If CDbl(FormatDecimal(MDiff, 2)) <> 0 Then blnAccept = True
            If blnAccept = True Then
                If Not IsDBNull(rsList1.Fields("Iname").Value) Then TmpStr(i) = (rsList1.Fields("Iname").Value)
                i = i + 1
                If ReportFilters.Item(6) = "Y" Then
                    If Not IsDBNull(rsList1.Fields("grp").Value) Then TmpStr(i) = rsList1.Fields("grp").Value
                    i = i + 1
                End If
                If ReportFilters(5) = "Y" Then
                    If Not IsDBNull(rsList1.Fields("MCname").Value) Then TmpStr(i) = rsList1.Fields("MCname").Value
                    i = i + 1
                End If
                ' Cells are rounded to two places, while footer totals are rounded to the currency
                ' decimal setting after each addition, so a total can differ from the sum of the
                ' shown cells.
                TmpStr(i) = FormatDecimal(MStk, 2)
                ' A blank footer slot is seeded with 0 before the first addition, because CDbl of
                ' an empty string would fail.
                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + MStk, DefaultInfoSettings.CurrencyDecimalPlace)
                i = i + 1
                If Not IsDBNull(rsList1.Fields("MUnit").Value) Then TmpStr(i) = rsList1.Fields("MUnit").Value
                i = i + 1
                If blnMainUnit = True Then
                    TmpStr(i) = FormatDecimal(MBStk, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + MBStk, DefaultInfoSettings.CurrencyDecimalPlace)
                    i = i + 1
                    TmpStr(i) = FormatDecimal(MDiff, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + MDiff, DefaultInfoSettings.CurrencyDecimalPlace)
                    i = i + 1
                End If
                If blnAltUnit = True Then
                    TmpStr(i) = FormatDecimal(ABStk, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + ABStk, DefaultInfoSettings.CurrencyDecimalPlace)
                    i = i + 1
                    TmpStr(i) = FormatDecimal(ADiff, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + ADiff, DefaultInfoSettings.CurrencyDecimalPlace)
                    i = i + 1
                End If
                If blnSubUnit = True Then
                    TmpStr(i) = FormatDecimal(SBStk, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + SBStk, DefaultInfoSettings.CurrencyDecimalPlace)
                    i = i + 1
                    TmpStr(i) = FormatDecimal(SDiff, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + SDiff, DefaultInfoSettings.CurrencyDecimalPlace)
                    i = i + 1
                End If
                ListItm = New ListViewItem(TmpStr)
                'Add Tag 
                If CDbl(FormatDecimal(MDiff, 2)) <> 0 Then
                    ''item code, group code, location code, main difference, main unit code, alt difference, alt unit code, sub difference, sub unit code, reserved values, opening date, closing date
                    Dim MCode As Double = rsList1.Fields("mastercode1").Value, GrpCode As Double = rsList1.Fields("grpcode").Value, LocCode As Double = rsList1.Fields("mastercode2").Value
                    Dim Diff1 As Double = CDbl(FormatDecimal(MDiff, 2)), UnitCode As Double = rsList1.Fields("MUnitcode").Value
                    Dim Diff2 As Double = CDbl(FormatDecimal(ADiff, 2)), UnitCode2 As Double = rsList1.Fields("Aunitcode").Value
                    Dim Diff3 As Double = CDbl(FormatDecimal(SDiff, 2)), UnitCode3 As Double = rsList1.Fields("SUnitcode").Value
                    Dim ReservedTagLen1 As Double = 0
                    Dim ReservedTagLen2 As Double = 0
                    Dim ReservedTagLen3 As Double = 0
                    Dim ReservedTagLen4 As Double = 0

                    Dim Oamt As String = "", Opentag As String = "", OCostAmt As String = "", OCostTag As String = "", Oamttag As String = "", OCostAmtTag As String = "", Tag5strCr As String = "", Tag5str As String = ""
                    Dim ODate As Date = AppGlobals.Comp_BooksFrom, [CDate] As Date = AppGlobals.Comp_BooksFrom
                    ' After the "ItemWise" marker the tag holds the item, group and location
                    ' codes, then the main, alternate and sub differences, each followed by its
                    ' unit code. Four zero placeholders, seven empty strings, two dates both set
                    ' to Comp_BooksFrom and a final empty field follow, each ended by a semicolon.
                    ' Anything that splits the tag relies on these positions.
                    ListItm.Tag = "ItemWise;" & MCode & ";" & GrpCode & ";" & LocCode & ";" & Diff1 & ";" & UnitCode & ";" & Diff2 & ";" & UnitCode2 & ";" & Diff3 & ";" & UnitCode3 & ";" & ReservedTagLen1 & ";" & ReservedTagLen2 & ";" & ReservedTagLen3 & ";" & ReservedTagLen4 & ";"
                    ListItm.Tag = ListItm.Tag & Oamt & ";" & Opentag & ";" & OCostAmt & ";" & OCostTag & ";" & Oamttag & ";" & OCostAmtTag & ";" & Tag5strCr & ";" & ODate & ";" & [CDate] & ";" & Tag5str & ";"
                Else
                    ListItm.Tag = ";"
                End If
                MastList.Items.Add(ListItm)
            End If
            ' The recordset advances whether or not the row passed the filter.
            rsList1.MoveNext()
        Loop : MastList.EndUpdate()
' This label is reached on normal completion and on both abort paths. In every case it leaves the
' abort and enter flags raised and the progress bar hidden.
statusChk: AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
        ' The recordset is closed only when it exists and is open, which covers the early-abort
        ' path where it was never created.
        If rsList1 IsNot Nothing AndAlso (rsList1.State And ADODB.ObjectStateEnum.adStateOpen) <> 0 Then rsList1.Close()
    End Sub

#End Region
#End Region
End Class
