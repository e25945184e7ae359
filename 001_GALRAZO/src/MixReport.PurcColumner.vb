' Builds a purchase columnar listing in which each purchase voucher in the chosen account scope
' and date range becomes one row. Its goods amount lands in the column whose purchase account name
' it matches, next to its IGST and SGST amounts, party details and a linked reference number.
' PurcColumner rebuilds the ListView's columns and fills the header labels from ReportFilters. It
' then runs one main query for the vouchers and, for each voucher, four follow-up queries for the
' goods total, IGST, SGST and reference number. Column totals accumulate as strings in the
' caller's Throw_Total_Footer array, with slot n matching column n. Progress, abort and re-entry
' are coordinated through the shared AppGlobals.reportAbort and AppGlobals.tmpentercnt flags and
' the caller's ReportReload flag.
Partial Public Class MixReport
    ''' <summary>
    ''' Rebuilds the report from scratch unless the refresh box is ticked and ReportReload is
    ''' already True. ReportFilters is read by position: 0 is the mode (ONE, GROUP, ALL or
    ''' SELECTED), 1 the group list, 2 the account name, and 3 and 4 the start and end dates.
    ''' Throw_Total_Footer needs at least 31 slots because slots 6 to 30 receive running totals, and
    ''' it is ByRef, so the caller sees the totals after return. Rows are added only if
    ''' AppGlobals.reportAbort is False on entry, since the loop exits when it is True.
    ''' </summary>
    Public Sub PurcColumner(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Alias for the current instance; helpers such as ReportHeader, CalendarDate, BracketList
        ' and ReportRowNo are all reached through it.
        Dim ModGlobal As MixReport = Me
        ' When the refresh box is ticked and ReportReload is already True, nothing is rebuilt: the
        ' shared flags are set, the progress bar is hidden and pending window messages are
        ' processed. Either path then falls through to the same clean-up at the end.
        If (RefreshReport.Checked = True) And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Marks the report as loaded, so a later call with the refresh box ticked takes the
            ' short path above instead of rebuilding.
            ReportReload = True
            LableHading.Text = "Purchase Columner"
            ' Rows and columns are both cleared because the column set below is re-added on every
            ' build; clearing only the rows would leave duplicate headers after a second run.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Called before the columns are added and given the footer array, so header and footer
            ' labels are set up before rows start accumulating totals.
            ModGlobal.ReportHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The 34 columns added here map one to one, by position, onto indexes 0 to 33 of
            ' sub_FieldsList, and for 6 to 30 onto the footer slots. Inserting or removing a
            ' column therefore means shifting every index used further down.
            MastList.Columns.Add("GIN NO", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("GIN DATE", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("INOVICE NO", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("INOVICE DATE", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("GST  NUMBER", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("PARTY NAME", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Packing Material IGST 5%", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Purchases Elastics 5% IGST", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Purchases Fabrics 5% IGST", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Purchase Label IGST 12%", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Purchase Stores Tools ", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Purchase Threads 12% IGST", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Purchases Hooks & Eyes 18% IGST", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Purchases Packing Material 18% IGST", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("INPUT IGST Purchase Tax 5%", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("INPUT IGST Purchase Tax 12%", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("INPUT IGST Purchase Tax 18%", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Purchases Fabrics 5% GST", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Purchase Packing Materical 5% Gst", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Purchases Packing Material 12% GST", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Purchase Stores Tools and Spares GST 12%", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Purchases Packing Material 18% GST", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Purchase Stores Tools and Spares GST 18%", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Purchases Label 18% GST", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Purchases Foams 18% IGST", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("INPUT SGST Purchase Tax 2.50%", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("INPUT CGST Purchase Tax 2.50%", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("INPUT CGST Purchase Tax 6%", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("INPUT SGST Purchase Tax 6%", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("INPUT CGST Purchase Tax 9%", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("INPUT SGST Purchase Tax 9%", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("PO ", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Security No", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Purchase Challan", 100, HorizontalAlignment.Left)

            ' Details view is what makes the column headers and sub-items visible; without it the
            ' ListView would show only the first field of each item.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Describes the account scope in the second header line; a mode other than the four
            ' listed leaves this label untouched here.
            If ReportFilters(0) = "ONE" Then
                Lbl_Header2.Text = "Account Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header2.Text = "Account Group : " & ReportFilters(1)
            ElseIf ReportFilters(0) = "ALL" Then
                Lbl_Header2.Text = "Account Name : All Accounts"
            ElseIf ReportFilters(0) = "SELECTED" Then
                Lbl_Header2.Text = "Account Name : Selected Accounts"
            End If
            ' When the company date type equals CalendarDateType, dates go through CalendarDate.
            ' Otherwise they are shown as two-digit day, two-digit month and four-digit year
            ' separated by dashes. The same choice is repeated for each row's dates below.
            If AppGlobals.Comp_CompanyDateType = ModGlobal.CalendarDateType Then
                Lbl_Header3.Text = "Date From : " & ModGlobal.CalendarDate(CDate(ReportFilters(3))) & " To : " & ModGlobal.CalendarDate(CDate(ReportFilters(4)))
            Else
                Lbl_Header3.Text = "Date From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If

            ' Holds one row's 34 cell texts, indexes 0 to 33, and is reused for every voucher.
            Dim sub_FieldsList(33) As String
            Dim Itm As ListViewItem
            Dim MyRecordSet As ADODB.Recordset
            Dim MySubRecordSet1 As ADODB.Recordset
            Dim MySubRecordSet2 As ADODB.Recordset
            Dim MySubRecordSet3 As ADODB.Recordset
            Dim MySubRecordSet4 As ADODB.Recordset
            Dim StrSubQry1 As String
            Dim StrSubQry2 As String
            Dim StrSubQry3 As String
            Dim StrSubQry4 As String
            Dim strQuery As String = ""
            Dim strPO As String = ""
            ' Per-voucher amounts, reset to zero at the start of each loop pass so a voucher
            ' without a matching line never shows the previous voucher's figure.
            Dim GINAMT As Double
            Dim IGST5Per As Double
            Dim IGST12Per As Double
            Dim IGST18Per As Double
            Dim SGST2_5Per As Double
            Dim SGST6Per As Double
            Dim SGST9Per As Double

            ' Base query over tran1 vouchers of type 2. Each voucher carries its party's T10 value
            ' from master1 as AGstNO, four OP fields from vchotherinfo for the same vchcode, and
            ' V7 of the master referenced by V3 as Vtax. Each filter branch below appends its
            ' conditions and the ordering.
            strQuery = "select *,(select T10 from master1 where Code = tran1.V1) as AGstNO," & _
            "(select OP1 from vchotherinfo where vchotherinfo.vchcode = tran1.vchcode) as OP1," & _
           "(select OP2 from vchotherinfo where vchotherinfo.vchcode = tran1.vchcode) as OP2," & _
           "(select OP3 from vchotherinfo where vchotherinfo.vchcode = tran1.vchcode) as OP3," & _
           "(select OP4 from vchotherinfo where vchotherinfo.vchcode = tran1.vchcode) as OP4," & _
           "(select V7 from master1 where code = tran1.V3) as Vtax" & _
           " from tran1 where vchtype=2   "

            ' Every mode adds the same inclusive date range from ReportFilters(3) and (4) and
            ' orders by Dated; the modes differ only in how V1, the party code, is restricted. If
            ' the mode matches none of the four, no date range or ordering is added and every type
            ' 2 voucher is read.
            If ReportFilters(0) = "ONE" Then
                ' The account name in ReportFilters(2) is turned into a single master code, so
                ' only that party's vouchers are read.
                strQuery = strQuery & " and V1 = " & AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters(2)), 2, 0)
                strQuery = strQuery & "   and dated >= " & SqlFormatter.ToSqlDate(CDate(ReportFilters(3)), 0, False) & _
                "  and dated <= " & SqlFormatter.ToSqlDate(CDate(ReportFilters(4)), 0, False) & " "
                strQuery = strQuery & "  order by Dated "
            ElseIf ReportFilters(0) = "GROUP" Then
                ' Selects parties whose parentgrp is in the group list from ReportFilters(1); the
                ' text BracketList returns is followed directly by -1 inside the IN list.
                strQuery = strQuery & " and V1 in (select code from master1 where parentgrp  in (" & ModGlobal.BracketList(CStr(ReportFilters(1)), False) & "-1)) " & _
                "and dated >= " & SqlFormatter.ToSqlDate(CDate(ReportFilters(3)), 0, False) & _
                "  and dated <= " & SqlFormatter.ToSqlDate(CDate(ReportFilters(4)), 0, False) & _
                " order by Dated "
            ElseIf ReportFilters(0) = "ALL" Then
                strQuery = strQuery & "   and dated >= " & SqlFormatter.ToSqlDate(CDate(ReportFilters(3)), 0, False) & _
                "  and dated <= " & SqlFormatter.ToSqlDate(CDate(ReportFilters(4)), 0, False) & " "
                strQuery = strQuery & "  order by Dated"
            ElseIf ReportFilters(0) = "SELECTED" Then
                ' AppGlobals.TempSelectedAccount is inserted as-is into the IN list, so it must
                ' already hold comma-separated master codes for the query to parse.
                strQuery = strQuery & " and V1 in (" & AppGlobals.TempSelectedAccount & ")  "
                strQuery = strQuery & "   and dated >= " & SqlFormatter.ToSqlDate(CDate(ReportFilters(3)), 0, False) & _
                "  and dated <= " & SqlFormatter.ToSqlDate(CDate(ReportFilters(4)), 0, False) & " "
                strQuery = strQuery & "  order by Dated"
            End If

            MyRecordSet = New ADODB.Recordset
            MySubRecordSet2 = New ADODB.Recordset
            MySubRecordSet1 = New ADODB.Recordset
            MySubRecordSet3 = New ADODB.Recordset
            MySubRecordSet4 = New ADODB.Recordset
            ' The main recordset drives the whole loop; its RecordCount is read on every pass for
            ' the progress percentage.
            MyRecordSet = AppGlobals.QueryExecutor.RunSqlQueryReturn(strQuery, 1)
            ' Starts at 1 so the first row already shows a non-zero percentage.
            ModGlobal.ReportRowNo = 1
            ' Each pass turns one voucher into one ListView row. An empty result skips the loop
            ' entirely and leaves the list with headers only.
            While MyRecordSet.EOF = False
                ' Checked before any work on the row, so an abort raised while the loop runs stops
                ' it between vouchers; rows already added stay in the list.
                If AppGlobals.reportAbort Then Exit While
                ' Percentage of rows reached. With 4 vouchers the bar reads 25, 50, 75 and 100 on
                ' the four passes, because ReportRowNo is incremented only after it is used.
                PrgressBar.Value = CInt(ModGlobal.ReportRowNo / MyRecordSet.RecordCount * 100)
                ModGlobal.ReportRowNo = ModGlobal.ReportRowNo + 1
                IGST5Per = 0
                IGST12Per = 0
                IGST18Per = 0
                GINAMT = 0
                SGST2_5Per = 0
                SGST6Per = 0
                SGST9Per = 0

                ' Goods amount of the voucher: the sum of V11 over its tran2 lines of trantype 1.
                ' If the voucher has no such lines the sum comes back as NULL and GINAMT stays 0.
                StrSubQry1 = "select sum(V11) As A1 from tran2 where vchcode = " & MyRecordSet.Fields("vchcode").Value & " and trantype = 1 "
                MySubRecordSet1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(StrSubQry1, 1)
                ' A non-zero RecordCount counts as True here, so the block runs whenever at least
                ' one row came back.
                If MySubRecordSet1.RecordCount Then
                    If Not IsDBNull(MySubRecordSet1.Fields("A1").Value) Then
                        GINAMT = MySubRecordSet1.Fields("A1").Value
                    End If
                End If


                ' IGST line of the voucher: a trantype 2 tran2 row whose mastercode1 belongs to a
                ' master named IGST. Only the first returned row is examined: its V7 is compared
                ' with the rates 5, 12 and 18, and its V3 becomes the amount. For example, V7 = 12
                ' and V3 = 240 sets IGST12Per to 240 and leaves the other two at 0. Any other rate
                ' leaves all three at 0.
                StrSubQry2 = "select * from tran2 where vchcode = " & MyRecordSet.Fields("vchcode").Value & " and trantype = 2 and mastercode1 in (select code from master1 where name  ='IGST')"
                MySubRecordSet2 = AppGlobals.QueryExecutor.RunSqlQueryReturn(StrSubQry2, 1)
                If MySubRecordSet2.RecordCount Then
                    If MySubRecordSet2.Fields("V7").Value = 5 Then IGST5Per = CDbl(MySubRecordSet2.Fields("V3").Value)
                    If MySubRecordSet2.Fields("V7").Value = 12 Then IGST12Per = CDbl(MySubRecordSet2.Fields("V3").Value)
                    If MySubRecordSet2.Fields("V7").Value = 18 Then IGST18Per = CDbl(MySubRecordSet2.Fields("V3").Value)
                End If

                ' Same lookup for the master named SGST, matching rates 2.5, 6 and 9. Only SGST is
                ' queried; further down, its amount is written into both columns of the same rate.
                StrSubQry3 = "select * from tran2 where vchcode = " & MyRecordSet.Fields("vchcode").Value & " and trantype = 2 and mastercode1 in (select code from master1 where name  ='SGST')"
                MySubRecordSet3 = AppGlobals.QueryExecutor.RunSqlQueryReturn(StrSubQry3, 1)
                If MySubRecordSet3.RecordCount Then
                    If MySubRecordSet3.Fields("V7").Value = 2.5 Then SGST2_5Per = CDbl(MySubRecordSet3.Fields("V3").Value)
                    If MySubRecordSet3.Fields("V7").Value = 6 Then SGST6Per = CDbl(MySubRecordSet3.Fields("V3").Value)
                    If MySubRecordSet3.Fields("V7").Value = 9 Then SGST9Per = CDbl(MySubRecordSet3.Fields("V3").Value)
                End If

                ' Cleared before the lookup so a voucher with no linked reference shows an empty
                ' cell rather than the previous voucher's number.
                strPO = ""
                ' Takes the first refcode this voucher uses with method 2, then reads the
                ' VchItemRef rows with method 1 for that refcode. The first such row's Vchno,
                ' left-trimmed, becomes the value for the last cell.
                StrSubQry4 = "select * from VchItemRef where refcode in (select top 1 refcode from VchItemRef where vchcode =" & MyRecordSet.Fields("vchcode").Value & " and method = 2) and method = 1"
                MySubRecordSet4 = AppGlobals.QueryExecutor.RunSqlQueryReturn(StrSubQry4, 1)
                If MySubRecordSet4.RecordCount Then
                    If Not IsDBNull(MySubRecordSet4.Fields("Vchno").Value) Then
                        strPO = LTrim(MySubRecordSet4.Fields("Vchno").Value)
                    End If
                End If

                ' Indexes 2 and 4 are written only when the field is not NULL, so these resets
                ' keep the previous voucher's invoice number or GST number from carrying over into
                ' this row.
                sub_FieldsList(0) = ""
                sub_FieldsList(1) = ""
                sub_FieldsList(2) = ""
                sub_FieldsList(3) = ""
                sub_FieldsList(4) = ""
                sub_FieldsList(5) = ""

                sub_FieldsList(0) = LTrim(CStr(MyRecordSet.Fields("vchno").Value)) '0 Gin No
                If AppGlobals.Comp_CompanyDateType = ModGlobal.CalendarDateType Then
                    sub_FieldsList(1) = ModGlobal.CalendarDate(CDate(MyRecordSet.Fields("dated").Value)) ' Strin DATE 
                Else
                    sub_FieldsList(1) = Format(MyRecordSet.Fields("Dated").Value, "dd-MM-yyyy")
                End If
                ' A NULL invoice number leaves the cell empty; the GST number at index 4 follows
                ' the same rule.
                If Not IsDBNull(MyRecordSet.Fields("PurcBillNO").Value) Then sub_FieldsList(2) = CStr(MyRecordSet.Fields("PurcBillNO").Value) ' Inv NO
                If AppGlobals.Comp_CompanyDateType = ModGlobal.CalendarDateType Then
                    sub_FieldsList(3) = ModGlobal.CalendarDate(CDate(MyRecordSet.Fields("PurcBillDate").Value)) ' Inv DATE
                Else
                    sub_FieldsList(3) = Format(MyRecordSet.Fields("PurcBillDate").Value, "dd-MM-yyyy")
                End If
                If Not IsDBNull(MyRecordSet.Fields("AGstNO").Value) Then sub_FieldsList(4) = CStr(MyRecordSet.Fields("AGstNO").Value) ' GST NNO
                ' The party name is looked up from the V1 code rather than read from the query.
                sub_FieldsList(5) = AppGlobals.MasterData.MasterCode2Name(MyRecordSet.Fields("V1").Value)
                ' Indexes 6 to 13 and 17 to 24 each hold the whole goods amount only when the name
                ' of the master referenced by V3 equals the literal text compared in that block. A
                ' voucher whose V3 name equals none of these texts shows its goods amount in no
                ' column. Example: V3 names "Purchase Threads 12% IGST" and GINAMT is 1500, so
                ' index 11 reads "1500" and every other goods column is blank.
                If AppGlobals.MasterData.MasterCode2Name(MyRecordSet.Fields("V3").Value) = "Packing Material IGST 5%" Then
                    sub_FieldsList(6) = CStr(GINAMT)
                    ' Footer slots are strings. A blank slot is first set to 0 so CDbl can parse
                    ' it, then the running total is stored back through NumberToWords.RoundFormat
                    ' with 2 as its second argument. Example: slot 6 is blank and GINAMT is
                    ' 1250.5, giving 0 + 1250.5; a later matching voucher of 500 adds to that
                    ' stored value.
                    If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                    Throw_Total_Footer(6) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(6)) + CDbl(GINAMT), 2)
                Else
                    sub_FieldsList(6) = ""
                    ' The non-matching branch still normalises and rewrites the slot, so after the
                    ' first voucher every footer slot from 6 to 30 has been set, even for columns
                    ' no voucher fills.
                    If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                    Throw_Total_Footer(6) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(6)) + CDbl(0), 2)
                End If

                If AppGlobals.MasterData.MasterCode2Name(MyRecordSet.Fields("V3").Value) = "Purchases Elastics 5% IGST" Then
                    sub_FieldsList(7) = CStr(GINAMT)
                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                    Throw_Total_Footer(7) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(7)) + CDbl(GINAMT), 2)
                Else
                    sub_FieldsList(7) = ""
                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                    Throw_Total_Footer(7) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(7)) + CDbl(0), 2)
                End If

                If AppGlobals.MasterData.MasterCode2Name(MyRecordSet.Fields("V3").Value) = "Purchases Fabrics 5% IGST" Then
                    sub_FieldsList(8) = CStr(GINAMT)
                    If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                    Throw_Total_Footer(8) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(8)) + CDbl(GINAMT), 2)
                Else
                    sub_FieldsList(8) = ""
                    If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                    Throw_Total_Footer(8) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(8)) + CDbl(0), 2)
                End If

                If AppGlobals.MasterData.MasterCode2Name(MyRecordSet.Fields("V3").Value) = "Purchase Label IGST 12%" Then
                    sub_FieldsList(9) = CStr(GINAMT)
                    If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                    Throw_Total_Footer(9) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(9)) + CDbl(GINAMT), 2)
                Else
                    sub_FieldsList(9) = ""
                    If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                    Throw_Total_Footer(9) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(9)) + CDbl(0), 2)
                End If

                If AppGlobals.MasterData.MasterCode2Name(MyRecordSet.Fields("V3").Value) = "Purchase Stores Tools and Spares IGST12%" Then
                    sub_FieldsList(10) = CStr(GINAMT)
                    If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                    Throw_Total_Footer(10) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(10)) + CDbl(GINAMT), 2)
                Else
                    sub_FieldsList(10) = ""
                    If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                    Throw_Total_Footer(10) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(10)) + CDbl(0), 2)
                End If

                If AppGlobals.MasterData.MasterCode2Name(MyRecordSet.Fields("V3").Value) = "Purchase Threads 12% IGST" Then
                    sub_FieldsList(11) = CStr(GINAMT)
                    If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                    Throw_Total_Footer(11) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(11)) + CDbl(GINAMT), 2)
                Else
                    sub_FieldsList(11) = ""
                    If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                    Throw_Total_Footer(11) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(11)) + CDbl(0), 2)
                End If

                If AppGlobals.MasterData.MasterCode2Name(MyRecordSet.Fields("V3").Value) = "Purchases Hooks & Eyes 18% IGST" Then
                    sub_FieldsList(12) = CStr(GINAMT)
                    If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                    Throw_Total_Footer(12) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(12)) + CDbl(GINAMT), 2)
                Else
                    sub_FieldsList(12) = ""
                    If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                    Throw_Total_Footer(12) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(12)) + CDbl(0), 2)
                End If

                If AppGlobals.MasterData.MasterCode2Name(MyRecordSet.Fields("V3").Value) = "Purchases Packing Material 18% IGST" Then
                    sub_FieldsList(13) = CStr(GINAMT)
                    If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                    Throw_Total_Footer(13) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(13)) + CDbl(GINAMT), 2)
                Else
                    sub_FieldsList(13) = ""
                    If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                    Throw_Total_Footer(13) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(13)) + CDbl(0), 2)
                End If


                ' Tax columns 14 to 16 show the IGST amount found for their rate; a zero amount is
                ' shown as an empty cell but still passes through the footer update.
                If IGST5Per <> 0 Then
                    sub_FieldsList(14) = CStr(IGST5Per)
                    If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                    Throw_Total_Footer(14) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(14)) + CDbl(IGST5Per), 2)
                Else
                    sub_FieldsList(14) = ""
                    If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                    Throw_Total_Footer(14) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(14)) + CDbl(0), 2)
                End If

                If IGST12Per <> 0 Then
                    sub_FieldsList(15) = CStr(IGST12Per)
                    If Len(Trim(Throw_Total_Footer(15))) = 0 Then Throw_Total_Footer(15) = 0
                    Throw_Total_Footer(15) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(15)) + CDbl(IGST12Per), 2)
                Else
                    sub_FieldsList(15) = ""
                    If Len(Trim(Throw_Total_Footer(15))) = 0 Then Throw_Total_Footer(15) = 0
                    Throw_Total_Footer(15) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(15)) + CDbl(0), 2)
                End If

                If IGST18Per <> 0 Then
                    sub_FieldsList(16) = CStr(IGST18Per)
                    If Len(Trim(Throw_Total_Footer(16))) = 0 Then Throw_Total_Footer(16) = 0
                    Throw_Total_Footer(16) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(16)) + CDbl(IGST18Per), 2)
                Else
                    sub_FieldsList(16) = ""
                    If Len(Trim(Throw_Total_Footer(16))) = 0 Then Throw_Total_Footer(16) = 0
                    Throw_Total_Footer(16) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(16)) + CDbl(0), 2)
                End If
                ' From here the goods-amount columns continue at index 17 with the same name rule,
                ' and their footer slots match the indexes.
                If AppGlobals.MasterData.MasterCode2Name(MyRecordSet.Fields("V3").Value) = "Purchases Fabrics 5% GST" Then
                    sub_FieldsList(17) = CStr(GINAMT)
                    If Len(Trim(Throw_Total_Footer(17))) = 0 Then Throw_Total_Footer(17) = 0
                    Throw_Total_Footer(17) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(17)) + CDbl(GINAMT), 2)
                Else
                    sub_FieldsList(17) = ""
                    If Len(Trim(Throw_Total_Footer(17))) = 0 Then Throw_Total_Footer(17) = 0
                    Throw_Total_Footer(17) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(17)) + CDbl(0), 2)
                End If
                If AppGlobals.MasterData.MasterCode2Name(MyRecordSet.Fields("V3").Value) = "Purchase Packing Materical 5% Gst" Then
                    sub_FieldsList(18) = CStr(GINAMT)
                    If Len(Trim(Throw_Total_Footer(18))) = 0 Then Throw_Total_Footer(18) = 0
                    Throw_Total_Footer(18) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(18)) + CDbl(GINAMT), 2)
                Else
                    sub_FieldsList(18) = ""
                    If Len(Trim(Throw_Total_Footer(18))) = 0 Then Throw_Total_Footer(18) = 0
                    Throw_Total_Footer(18) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(18)) + CDbl(0), 2)
                End If
                If AppGlobals.MasterData.MasterCode2Name(MyRecordSet.Fields("V3").Value) = "Purchases Packing Material 12% GST" Then
                    sub_FieldsList(19) = CStr(GINAMT)
                    If Len(Trim(Throw_Total_Footer(19))) = 0 Then Throw_Total_Footer(19) = 0
                    Throw_Total_Footer(19) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(19)) + CDbl(GINAMT), 2)
                Else
                    sub_FieldsList(19) = ""
                    If Len(Trim(Throw_Total_Footer(19))) = 0 Then Throw_Total_Footer(19) = 0
                    Throw_Total_Footer(19) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(19)) + CDbl(0), 2)
                End If
                If AppGlobals.MasterData.MasterCode2Name(MyRecordSet.Fields("V3").Value) = "Purchase Stores Tools and Spares GST 12%" Then
                    sub_FieldsList(20) = CStr(GINAMT)
                    If Len(Trim(Throw_Total_Footer(20))) = 0 Then Throw_Total_Footer(20) = 0
                    Throw_Total_Footer(20) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(20)) + CDbl(GINAMT), 2)
                Else
                    sub_FieldsList(20) = ""
                    If Len(Trim(Throw_Total_Footer(20))) = 0 Then Throw_Total_Footer(20) = 0
                    Throw_Total_Footer(20) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(20)) + CDbl(0), 2)
                End If
                If AppGlobals.MasterData.MasterCode2Name(MyRecordSet.Fields("V3").Value) = "Purchases Packing Material 18% GST" Then
                    sub_FieldsList(21) = CStr(GINAMT)
                    If Len(Trim(Throw_Total_Footer(21))) = 0 Then Throw_Total_Footer(21) = 0
                    Throw_Total_Footer(21) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(21)) + CDbl(GINAMT), 2)
                Else
                    sub_FieldsList(21) = ""
                    If Len(Trim(Throw_Total_Footer(21))) = 0 Then Throw_Total_Footer(21) = 0
                    Throw_Total_Footer(21) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(21)) + CDbl(0), 2)
                End If
                If AppGlobals.MasterData.MasterCode2Name(MyRecordSet.Fields("V3").Value) = "Purchase Stores Tools and Spares GST 18%" Then
                    sub_FieldsList(22) = CStr(GINAMT)
                    If Len(Trim(Throw_Total_Footer(22))) = 0 Then Throw_Total_Footer(22) = 0
                    Throw_Total_Footer(22) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(22)) + CDbl(GINAMT), 2)
                Else
                    sub_FieldsList(22) = ""
                    If Len(Trim(Throw_Total_Footer(22))) = 0 Then Throw_Total_Footer(22) = 0
                    Throw_Total_Footer(22) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(22)) + CDbl(0), 2)
                End If
                If AppGlobals.MasterData.MasterCode2Name(MyRecordSet.Fields("V3").Value) = "Purchases Label 18% GST" Then
                    sub_FieldsList(23) = CStr(GINAMT)
                    If Len(Trim(Throw_Total_Footer(23))) = 0 Then Throw_Total_Footer(23) = 0
                    Throw_Total_Footer(23) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(23)) + CDbl(GINAMT), 2)
                Else
                    sub_FieldsList(23) = ""
                    If Len(Trim(Throw_Total_Footer(23))) = 0 Then Throw_Total_Footer(23) = 0
                    Throw_Total_Footer(23) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(23)) + CDbl(0), 2)
                End If

                If AppGlobals.MasterData.MasterCode2Name(MyRecordSet.Fields("V3").Value) = "Purchases Foams 18% IGST" Then
                    sub_FieldsList(24) = CStr(GINAMT)
                    If Len(Trim(Throw_Total_Footer(24))) = 0 Then Throw_Total_Footer(24) = 0
                    Throw_Total_Footer(24) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(24)) + CDbl(GINAMT), 2)
                Else
                    sub_FieldsList(24) = ""
                    If Len(Trim(Throw_Total_Footer(24))) = 0 Then Throw_Total_Footer(24) = 0
                    Throw_Total_Footer(24) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(24)) + CDbl(0), 2)
                End If

                ' The 2.5 per cent SGST amount is written to both index 25 and index 26 and added
                ' to both footer slots, so the two columns always carry equal values. Example: an
                ' SGST line with V7 2.5 and V3 75 puts "75" in both cells and adds 75 to slots 25
                ' and 26.
                If SGST2_5Per <> 0 Then
                    sub_FieldsList(25) = CStr(SGST2_5Per)
                    If Len(Trim(Throw_Total_Footer(25))) = 0 Then Throw_Total_Footer(25) = 0
                    Throw_Total_Footer(25) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(25)) + CDbl(SGST2_5Per), 2)
                    sub_FieldsList(26) = CStr(SGST2_5Per)
                    If Len(Trim(Throw_Total_Footer(26))) = 0 Then Throw_Total_Footer(26) = 0
                    Throw_Total_Footer(26) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(26)) + CDbl(SGST2_5Per), 2)
                Else
                    sub_FieldsList(25) = ""
                    sub_FieldsList(26) = ""
                    If Len(Trim(Throw_Total_Footer(25))) = 0 Then Throw_Total_Footer(25) = 0
                    Throw_Total_Footer(25) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(25)) + CDbl(0), 2)
                    If Len(Trim(Throw_Total_Footer(26))) = 0 Then Throw_Total_Footer(26) = 0
                    Throw_Total_Footer(26) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(26)) + CDbl(0), 2)
                End If

                ' Same pairing for the 6 per cent rate at indexes 27 and 28.
                If SGST6Per <> 0 Then
                    sub_FieldsList(27) = CStr(SGST6Per)
                    sub_FieldsList(28) = CStr(SGST6Per)
                    If Len(Trim(Throw_Total_Footer(27))) = 0 Then Throw_Total_Footer(27) = 0
                    Throw_Total_Footer(27) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(27)) + CDbl(SGST6Per), 2)
                    If Len(Trim(Throw_Total_Footer(28))) = 0 Then Throw_Total_Footer(28) = 0
                    Throw_Total_Footer(28) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(28)) + CDbl(SGST6Per), 2)
                Else
                    sub_FieldsList(27) = ""
                    sub_FieldsList(28) = ""
                    If Len(Trim(Throw_Total_Footer(27))) = 0 Then Throw_Total_Footer(27) = 0
                    Throw_Total_Footer(27) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(27)) + CDbl(0), 2)
                    If Len(Trim(Throw_Total_Footer(28))) = 0 Then Throw_Total_Footer(28) = 0
                    Throw_Total_Footer(28) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(28)) + CDbl(0), 2)
                End If

                ' Same pairing for the 9 per cent rate at indexes 29 and 30.
                If SGST9Per <> 0 Then
                    sub_FieldsList(29) = CStr(SGST9Per)
                    sub_FieldsList(30) = CStr(SGST9Per)
                    If Len(Trim(Throw_Total_Footer(29))) = 0 Then Throw_Total_Footer(29) = 0
                    Throw_Total_Footer(29) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(29)) + CDbl(SGST9Per), 2)
                    If Len(Trim(Throw_Total_Footer(30))) = 0 Then Throw_Total_Footer(30) = 0
                    Throw_Total_Footer(30) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(30)) + CDbl(SGST9Per), 2)
                Else
                    sub_FieldsList(29) = ""
                    sub_FieldsList(30) = ""
                    If Len(Trim(Throw_Total_Footer(29))) = 0 Then Throw_Total_Footer(29) = 0
                    Throw_Total_Footer(29) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(29)) + CDbl(0), 2)
                    If Len(Trim(Throw_Total_Footer(30))) = 0 Then Throw_Total_Footer(30) = 0
                    Throw_Total_Footer(30) = NumberToWords.RoundFormat(CDbl(Throw_Total_Footer(30)) + CDbl(0), 2)
                End If

                ' Index 31 takes OP1 and index 32 takes OP2 from vchotherinfo; NULL gives an empty
                ' cell.
                If Not IsDBNull(MyRecordSet.Fields("OP1").Value) Then
                    sub_FieldsList(31) = CStr(MyRecordSet.Fields("OP1").Value)
                Else
                    sub_FieldsList(31) = ""
                End If
                If Not IsDBNull(MyRecordSet.Fields("OP2").Value) Then
                    sub_FieldsList(32) = CStr(MyRecordSet.Fields("OP2").Value)
                Else
                    sub_FieldsList(32) = ""
                End If
                ' Index 33, the last cell, holds the number found through VchItemRef.
                sub_FieldsList(33) = strPO
                ' The first string becomes the item text and the rest become its sub-items, in
                ' column order.
                Itm = New ListViewItem(sub_FieldsList)
                ' The tag stores the voucher code and series code, each followed by a semicolon;
                ' voucher 1045 in series 3 gives "1045;3;".
                Itm.Tag = MyRecordSet.Fields("Vchcode").Value & ";" & MyRecordSet.Fields("SeriesCode").Value & ";"

                MastList.Items.Add(Itm)
                ' Advancing is what ends the loop at EOF; an exit through the abort check skips
                ' it.
                MyRecordSet.MoveNext()
            End While
        End If
        ' Common exit for both paths: it sets both shared flags to True, hides the progress bar
        ' and lets pending UI messages run so the finished list and hidden bar are painted.
        ' Because reportAbort is left True, a later rebuild adds no rows unless the flag is set
        ' back to False first.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
