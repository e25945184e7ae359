' Builds a pending job charges list for one voucher number and date range, reading VchItemRef rows
' through two ADODB queries and filling a ListView. The columns are laid out first, driven by the
' quantity basis in ReportFilters(3) and the charges flag in ReportFilters(4). Two passes then
' follow: rows with vchtype 39 and method 1, then rows with vchtype 2 and method 2, the second
' pass drawn in red. Both passes fill one shared MainDet buffer through an advancing index coll
' and add every numeric cell into Throw_Total_Footer at that same index, so the footer totals line
' up with the list columns. AppGlobals.reportAbort and AppGlobals.tmpentercnt are shared with the
' rest of the program: each loop stops as soon as reportAbort is True, and the method sets both
' flags to True when it finishes.
Imports ADODB
Imports System.Drawing.Printing
Imports System.Math
Partial Public Class ProdRepModule

    ''' <summary>
    ''' ReportFilters is read by position: (0) and (1) are the from and to dates, (2) is the voucher
    ''' number, (3) is "Main", "Alternate" or "Sub", and (4) is "Y" when the charges column is
    ''' wanted. The per-column totals are added onto whatever Throw_Total_Footer holds after
    ''' rep_Heading runs, and this method never clears them itself. ReportReload is ByRef so the
    ''' caller sees it change to True.
    ''' </summary>
    Public Sub LoadPending_job_charges_statement3(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' This constant is compared with AppGlobals.Comp_CompanyDateType to choose between
        ' DisplayDate and a fixed dd-MM-yyyy format, in the header and in every row.
        Const CompDateEngDate As String = CompanyDateTypeAD
        Dim dw1, dw2, dw3, dw4, dw5 As String
        ' When the refresh box is ticked and ReportReload is already True, the call only ends the
        ' report. It sets the same flags as a normal finish, hides the progress bar and returns,
        ' leaving the current list untouched. Any other call sets ReportReload to True, so the
        ' next call with the box ticked takes this early exit.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the form repaint the hidden progress bar before control returns.
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
            LableHading.Text = "Pending Job Charges Statement(OUT)"
        End If

        ' Items and columns are both cleared because the columns are rebuilt below, and each row's
        ' cell index has to match the new column order.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' rep_Heading runs before the columns are added and receives the header labels, the footer
        ' labels and the totals array.
        Call rep_Heading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Type", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Party Name", 160, HorizontalAlignment.Left)
        MastList.Columns.Add("Item Name", 160, HorizontalAlignment.Left)

        ' The columns are 0 to 4 for date, voucher number, type, party and item. Columns 5 to 8
        ' hold quantity, pending, cleared and unit, but only when ReportFilters(3) exactly matches
        ' one of the three strings. Next comes an optional charges column, then Ref No. last. For
        ' example, "Main" with "Y" gives 11 columns with Ref No. at index 10, and an unmatched
        ' basis with "N" gives 6 columns with Ref No. at index 5. The row-filling code tests the
        ' same conditions in the same order, and the two must stay in step.
        If ReportFilters(3) = "Main" Then
            MastList.Columns.Add("Main Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Cleared Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Right)
        End If
        If ReportFilters(3) = "Alternate" Then
            MastList.Columns.Add("Alt Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Cleared Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Alt Unit", 100, HorizontalAlignment.Right)
        End If
        If ReportFilters(3) = "Sub" Then
            MastList.Columns.Add("Sub Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Cleared Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Sub Unit", 100, HorizontalAlignment.Right)
        End If

        If ReportFilters(4) = "Y" Then
            MastList.Columns.Add("Charges", 100, HorizontalAlignment.Right)
        End If
        MastList.Columns.Add("Ref No.", 100, HorizontalAlignment.Center)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' FieldsVisibility is called after every column exists and is keyed by this report's name
        ' string.
        Call FieldsVisibility("Pending_job_charges_statement3", MastList)
        If AppGlobals.Comp_CompanyDateType = CompDateEngDate Then
            Lbl_Header5.Text = "Date From : " & DisplayDate(CDate(ReportFilters(0))) & " To : " & DisplayDate(CDate(ReportFilters(1)))
        Else
            Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
        End If
        ' dw1 limits each correlated sum (alias ip) to rows whose due date falls in the report
        ' range. The row date itself is filtered separately, on dated.
        dw1 = " and ip.duedate>=" & dateconstr(CDate(ReportFilters(0)), 0, False) & "  and ip.duedate<=" & dateconstr(CDate(ReportFilters(1)), 0, False) & ""
        dw2 = " and v.duedate>=" & dateconstr(CDate(ReportFilters(0)), 0, False) & "  and v.duedate<=" & dateconstr(CDate(ReportFilters(1)), 0, False) & ""
        ' MainDet has 41 slots and ListViewItem(MainDet) makes a subitem from each one. At most
        ' indexes 0 to 10 are written, so slots past the last column stay empty.
        Dim MainDet(40) As String
        Dim sqlstring As String
        ' The voucher number is parsed as a decimal under the invariant culture and written back
        ' as text, so only numeric text is placed into the vchno comparison. Surrounding spaces, a
        ' leading sign and a decimal point are accepted, and anything else throws before any query
        ' runs. For example, " 00125 " becomes "125".
        Dim vchNoFilter As String = Decimal.Parse(CStr(ReportFilters(2)), System.Globalization.NumberStyles.AllowLeadingWhite Or System.Globalization.NumberStyles.AllowTrailingWhite Or System.Globalization.NumberStyles.AllowLeadingSign Or System.Globalization.NumberStyles.AllowDecimalPoint, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture)

        ' The inner select picks the matching VchItemRef rows and adds correlated lookups. The
        ' outer select * over the derived table v exists so the result can be ordered by dated.
        ' The series code comes from tran1, the party name from master1, and the item name from
        ' the tran2 line with trantype 1 whose srno and vchcode match the row.
        sqlstring = "   Select * from(select dated,vchno, refno,MarkupPrice,vchcode,vchtype,rectype,itemsrno,duedate,refcode,"
        sqlstring = sqlstring & "  (select seriescode from tran1 as t where t.vchcode=VchItemRef.vchcode ) as seriescode1,"
        sqlstring = sqlstring & " (select name from master1 as m where m.code=VchItemRef.partycode) as partyname,"
        'item name----------------------------------  
        sqlstring = sqlstring & "  (select name from master1 as m where m.code in"
        sqlstring = sqlstring & "  (select mastercode1 from tran2 as t where t.trantype=1 and t.srno=vchitemref.itemsrno and t.vchcode=vchitemref.vchcode)) as itemname,"
        'QTYS BALANCE QTY ------
        sqlstring = sqlstring & " (select sum(mainqty) from vchitemref as ip where ip.rectype = 59 and ip.refcode= vchitemref.refcode and ip.vchtype=39 " & dw1 & " ) as mainqty,"
        sqlstring = sqlstring & " (select sum(mainqty) from vchitemref as ip where ip.rectype = 59 and ip.refcode= vchitemref.refcode and ip.vchtype=39 " & dw1 & "  ) as M_Pqty,"
        sqlstring = sqlstring & " (select sum(mainqty) from vchitemref as ip where  ip.rectype = 59 and ip.refcode= vchitemref.refcode  and ip.vchtype=39 " & dw1 & " ) as M_clqty,"
        ' The unit name is found by taking the code held in v1 of the item's master1 row
        ' (mastertype 6) and looking that code up in master1. The alternate and sub units use v4
        ' and v8 in the same way.
        sqlstring = sqlstring & " (select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6 )) as M_unit,"
        ' Alt Qty  -----  > 
        sqlstring = sqlstring & " (select sum(Altqty) from vchitemref as ip where ip.rectype = 59 and ip.refcode= vchitemref.refcode  and ip.vchtype=39  " & dw1 & ") as Altqty,"
        sqlstring = sqlstring & " (select sum(Altqty) from vchitemref as ip where ip.rectype = 59 and ip.refcode= vchitemref.refcode  and ip.vchtype=39  " & dw1 & ") as A_Pqty,"
        sqlstring = sqlstring & " (select sum(Altqty) from vchitemref as ip where  ip.rectype = 59 and ip.refcode= vchitemref.refcode and ip.vchtype=39 " & dw1 & ") as A_clqty,"
        sqlstring = sqlstring & " (select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6 )) as A_unit,"
        'Sub  Qty---------------
        sqlstring = sqlstring & " (select sum(SubQty) from vchitemref as ip where ip.rectype = 59 and ip.refcode= vchitemref.refcode  and ip.vchtype=39 " & dw1 & " ) as SubQty,"
        sqlstring = sqlstring & " (select sum(SubQty) from vchitemref as ip where ip.rectype = 59 and ip.refcode= vchitemref.refcode  and ip.vchtype=39 " & dw1 & " ) as S_Pqty,"
        sqlstring = sqlstring & " (select sum(SubQty) from vchitemref as ip where  ip.rectype = 59 and ip.refcode= vchitemref.refcode  and ip.vchtype=39 " & dw1 & ") as S_clqty,"
        sqlstring = sqlstring & " (select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6 )) as S_unit,"
        'amount-------------
        sqlstring = sqlstring & " (select sum(MarkupPrice) from vchitemref as ip where ip.rectype = 59 and ip.refcode= vchitemref.refcode " & dw1 & ") as opamt ,"
        sqlstring = sqlstring & " (select sum(MarkupPrice)*-1 from vchitemref as ip where ip.rectype = 59 and ip.refcode= vchitemref.refcode  and ip.vchtype=39 and ip.method=1 " & dw1 & " ) as amt ,"
        sqlstring = sqlstring & " (select sum(MarkupPrice) from vchitemref as ip where  ip.rectype = 59 and ip.refcode= vchitemref.refcode  and ip.method=1  and ip.method=1 " & dw1 & ") as clamt   "
        ' The base rows are rectype 59, vchtype 39, method 1 with the given voucher number. The
        ' number is compared unquoted because vchNoFilter is numeric text.
        sqlstring = sqlstring & "  from VchItemRef where method=1 and vchtype in(39) and rectype in(59) and vchno=" & vchNoFilter & ""

        sqlstring = sqlstring & " and dated >= " & dateconstr(CDate(ReportFilters(0)), 0, False) & " and dated <= " & dateconstr(CDate(ReportFilters(1)), 0, False) & " "
        sqlstring = sqlstring & "  ) as v order by dated"

        Dim AL_Rsmaster As New ADODB.Recordset
        AL_Rsmaster = ExecuteQuery.RunSqlQueryReturn(sqlstring, 1)

        ' ProgressCounter is reset for each pass, so the bar runs up to 100 twice. With 3 records
        ' the values are 33, 67 and 100, because the division result is rounded when assigned to
        ' the Integer Value. An empty recordset starts at EOF, so the loop never divides by
        ' RecordCount.
        ProgressCounter = 1
        Do While AL_Rsmaster.EOF = False
            ' An abort returns at once, without hiding the progress bar or setting the finishing
            ' flags. Rows already added stay in the list.
            If AppGlobals.reportAbort = True Then Exit Sub
            PrgressBar.Value = (ProgressCounter) / AL_Rsmaster.RecordCount * 100
            ProgressCounter = ProgressCounter + 1

            ' Slots 0 to 15 are cleared on every row because the item name, unit and date are
            ' written only when present. Without this reset a blank field would show the previous
            ' row's value, since the same array is reused.
            MainDet(0) = "" 'date code
            MainDet(1) = "" 'vchno
            MainDet(2) = "" 'Vch_Typen
            MainDet(3) = "" 'Partyname
            MainDet(4) = "" 'itemname
            MainDet(5) = "" ''main qty
            MainDet(6) = "" 'M_PQty
            MainDet(7) = "" 'M_ClQty
            MainDet(8) = "" 'M_Unit
            MainDet(9) = ""  'Alt Qty
            MainDet(10) = ""  'Alt PQty
            MainDet(11) = ""  'AlTQty
            MainDet(12) = ""  'A unit
            MainDet(13) = ""  'SUB qty
            MainDet(14) = ""  'SUB PQty
            MainDet(15) = ""  'SUb unit
            Dim coll As Integer
            coll = 0
            ' Rows whose MarkupPrice is 0 produce no list item and add nothing to the totals.
            ' MoveNext sits outside this If, so the loop still advances and the progress bar still
            ' moves.
            If AL_Rsmaster.Fields("MarkupPrice").Value <> 0 Then

                If IsDBNull(AL_Rsmaster.Fields("Dated").Value) = False Then
                    If AppGlobals.Comp_CompanyDateType = CompDateEngDate Then
                        MainDet(coll) = DisplayDate(CDate(AL_Rsmaster.Fields("Dated").Value))
                    Else
                        MainDet(coll) = Format(AL_Rsmaster.Fields("Dated").Value, "dd-MM-yyyy")
                    End If
                End If
                ' coll advances even when the date is left blank, so the later cells keep their
                ' column positions.
                coll = coll + 1
                MainDet(coll) = Trim(AL_Rsmaster.Fields("vchno").Value)
                coll = coll + 1
                ' The numeric vchtype is shown as the short name returned by VchTypeHelper.
                MainDet(coll) = VchTypeHelper.Vchtype2ShortName(CLng(AL_Rsmaster.Fields("vchtype").Value))
                coll = coll + 1
                MainDet(coll) = AL_Rsmaster.Fields("Partyname").Value
                coll = coll + 1
                If Not IsDBNull(AL_Rsmaster.Fields("itemname").Value) Then MainDet(coll) = AL_Rsmaster.Fields("itemname").Value
                '---------------------------------------------------------------------
                coll = coll + 1
                ' With the "Main" basis, column 5 gets the summed main quantity and columns 6 and
                ' 7 get zero, which is still added so their footer slots hold a formatted zero
                ' rather than staying blank. The unit goes into column 8. For example, an empty
                ' footer slot 5 becomes 0, then 12.50 after a row of 12.5, then 20.00 after a row
                ' of 7.5.
                If ReportFilters(3) = "Main" Then
                    MainDet(coll) = FormatNum(ZeroIfNull(AL_Rsmaster.Fields("mainqty").Value), 2)
                    ' The empty-slot test seeds the slot with 0 before CDbl reads it, since CDbl
                    ' cannot convert an empty string.
                    If Len(Trim(Throw_Total_Footer(coll))) = 0 Then Throw_Total_Footer(coll) = 0
                    Throw_Total_Footer(coll) = FormatNum(CDbl(Throw_Total_Footer(coll)) + CDbl(ZeroIfNull(AL_Rsmaster.Fields("mainqty").Value)), 2)
                    coll = coll + 1
                    MainDet(coll) = FormatNum(0, 2)
                    If Len(Trim(Throw_Total_Footer(coll))) = 0 Then Throw_Total_Footer(coll) = 0
                    Throw_Total_Footer(coll) = FormatNum(CDbl(Throw_Total_Footer(coll)) + 0, 2)
                    coll = coll + 1
                    MainDet(coll) = FormatNum(0, 2)
                    If Len(Trim(Throw_Total_Footer(coll))) = 0 Then Throw_Total_Footer(coll) = 0
                    Throw_Total_Footer(coll) = FormatNum(CDbl(Throw_Total_Footer(coll)) + 0, 2)
                    coll = coll + 1
                    If Not IsDBNull(AL_Rsmaster.Fields("M_unit").Value) Then MainDet(coll) = AL_Rsmaster.Fields("M_unit").Value
                    coll = coll + 1
                End If
                '-----------------------------------------------------------------------
                If ReportFilters(3) = "Alternate" Then
                    MainDet(coll) = FormatNum(ZeroIfNull(AL_Rsmaster.Fields("Altqty").Value), 2)
                    If Len(Trim(Throw_Total_Footer(coll))) = 0 Then Throw_Total_Footer(coll) = 0
                    Throw_Total_Footer(coll) = FormatNum(CDbl(Throw_Total_Footer(coll)) + CDbl(ZeroIfNull(AL_Rsmaster.Fields("Altqty").Value)), 2)
                    coll = coll + 1
                    MainDet(coll) = FormatNum(0, 2)
                    If Len(Trim(Throw_Total_Footer(coll))) = 0 Then Throw_Total_Footer(coll) = 0
                    Throw_Total_Footer(coll) = FormatNum(CDbl(Throw_Total_Footer(coll)) + 0, 2)
                    coll = coll + 1
                    MainDet(coll) = FormatNum(0, 2)
                    If Len(Trim(Throw_Total_Footer(coll))) = 0 Then Throw_Total_Footer(coll) = 0
                    Throw_Total_Footer(coll) = FormatNum(CDbl(Throw_Total_Footer(coll)) + 0, 2)
                    coll = coll + 1
                    If Not IsDBNull(AL_Rsmaster.Fields("A_unit").Value) Then MainDet(coll) = AL_Rsmaster.Fields("A_unit").Value
                    coll = coll + 1
                End If
                '--------------------------------------------------------------
                If ReportFilters(3) = "Sub" Then
                    MainDet(coll) = FormatNum(ZeroIfNull(AL_Rsmaster.Fields("SubQty").Value), 2)
                    If Len(Trim(Throw_Total_Footer(coll))) = 0 Then Throw_Total_Footer(coll) = 0
                    Throw_Total_Footer(coll) = FormatNum(CDbl(Throw_Total_Footer(coll)) + CDbl(ZeroIfNull(AL_Rsmaster.Fields("SubQty").Value)), 2)
                    coll = coll + 1
                    MainDet(coll) = FormatNum(0, 2)
                    If Len(Trim(Throw_Total_Footer(coll))) = 0 Then Throw_Total_Footer(coll) = 0
                    Throw_Total_Footer(coll) = FormatNum(CDbl(Throw_Total_Footer(coll)) + 0, 2)
                    coll = coll + 1
                    MainDet(coll) = FormatNum(0, 2)
                    If Len(Trim(Throw_Total_Footer(coll))) = 0 Then Throw_Total_Footer(coll) = 0
                    Throw_Total_Footer(coll) = FormatNum(CDbl(Throw_Total_Footer(coll)) + 0, 2)
                    coll = coll + 1
                    If Not IsDBNull(AL_Rsmaster.Fields("S_unit").Value) Then MainDet(coll) = AL_Rsmaster.Fields("S_unit").Value
                    coll = coll + 1
                End If
                '-------------------------''-------------------------------
                If ReportFilters(4) = "Y" Then
                    ' The charges cell is this row's own MarkupPrice, not a summed figure. It
                    ' lands at index 9 when a quantity basis matched and at index 5 when none did,
                    ' and its footer slot follows the same index.
                    MainDet(coll) = FormatNum(AL_Rsmaster.Fields("MarkupPrice").Value, 2)
                    If Len(Trim(Throw_Total_Footer(coll))) = 0 Then Throw_Total_Footer(coll) = 0
                    Throw_Total_Footer(coll) = FormatNum(CDbl(Throw_Total_Footer(coll)) + CDbl(AL_Rsmaster.Fields("MarkupPrice").Value), 2)
                    coll = coll + 1
                End If
                ' Ref No. always takes the next free index after the optional columns, which keeps
                ' it under the last column header.
                MainDet(coll) = AL_Rsmaster.Fields("refno").Value
                coll = coll + 1

                Dim lvi As ListViewItem = New ListViewItem(MainDet)
                ' The tag joins vchcode, vchtype and seriescode1, each followed by a semicolon.
                ' For example, values 1520, 39 and 7 give "1520;39;7;".
                lvi.Tag = AL_Rsmaster.Fields("vchcode").Value & ";" & AL_Rsmaster.Fields("vchtype").Value & ";" & AL_Rsmaster.Fields("seriescode1").Value & ";"
                MastList.Items.Add(lvi)

            End If
            AL_Rsmaster.MoveNext()
        Loop
        Dim sqlstring1 As String

        ' The second query has the same shape as the first, but its base rows are method 2 with
        ' vchtype 2. Its quantity sums are split by method, so the pending and cleared columns
        ' carry real figures in this pass.
        sqlstring1 = "   Select * from(select dated,vchno, refno,MarkupPrice,vchcode,vchtype,rectype,itemsrno,duedate,"
        sqlstring1 = sqlstring1 & "  (select seriescode from tran1 as t where t.vchcode=VchItemRef.vchcode ) as seriescode1,"
        sqlstring1 = sqlstring1 & "  (select name from master1 as m where m.code=VchItemRef.partycode) as partyname,"
        'item name----------------------------------  
        sqlstring1 = sqlstring1 & "   (select name from master1 as m where m.code in"
        sqlstring1 = sqlstring1 & "   (select mastercode1 from tran2 as t where t.trantype=1 and t.srno=vchitemref.itemsrno and t.vchcode=vchitemref.vchcode)) as itemname,"
        'QTYS BALANCE QTY ------
        sqlstring1 = sqlstring1 & "    (select sum(mainqty) from vchitemref as ip where ip.rectype = 59 and ip.refcode= vchitemref.refcode and ip.vchtype=39 and ip.method=1  " & dw1 & "   ) as mainqty,"
        ' The pending sum adds method 1 and method 2 rows of any vchtype. The cleared sum takes
        ' only the vchtype 2, method 2 rows. For example, with 100 on the method 1 side and -40
        ' stored on the method 2 side, pending is 60 and cleared reads -40, which the loop
        ' displays as 40.
        sqlstring1 = sqlstring1 & "   (select sum(mainqty) from vchitemref as ip where ip.rectype = 59 and ip.refcode= vchitemref.refcode  and ip.method in(1,2)  " & dw1 & "  ) as M_Pqty, "
        sqlstring1 = sqlstring1 & "   (select sum(mainqty) from vchitemref as ip where  ip.rectype = 59 and ip.refcode= vchitemref.refcode  and ip.vchtype=2 and ip.method=2  " & dw1 & "  ) as M_clqty,  "
        sqlstring1 = sqlstring1 & "  (select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6 )) as M_unit,"
        ' Alt Qty  -----  > 
        sqlstring1 = sqlstring1 & "   (select sum(Altqty) from vchitemref as ip where ip.rectype = 59 and  ip.refcode= vchitemref.refcode  and ip.vchtype=39   and ip.method=1 " & dw1 & " ) as Altqty,"
        sqlstring1 = sqlstring1 & "   (select sum(Altqty) from vchitemref as ip where ip.rectype = 59 and  ip.refcode= vchitemref.refcode   and ip.method in(1,2)  " & dw1 & " ) as A_Pqty,"
        sqlstring1 = sqlstring1 & "  (select sum(Altqty) from vchitemref as ip where  ip.rectype = 59 and  ip.refcode= vchitemref.refcode and ip.vchtype=2 and ip.method=2 " & dw1 & " ) as A_clqty, "
        sqlstring1 = sqlstring1 & "  (select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6 )) as A_unit,"
        'Sub  Qty---------------
        sqlstring1 = sqlstring1 & "   (select sum(SubQty) from vchitemref as ip where ip.rectype = 59 and  ip.refcode= vchitemref.refcode  and ip.vchtype=39 and ip.method=1  " & dw1 & "  ) as SubQty, "
        sqlstring1 = sqlstring1 & "   (select sum(SubQty) from vchitemref as ip where ip.rectype = 59 and  ip.refcode= vchitemref.refcode   and ip.method in(1,2) " & dw1 & "  ) as S_Pqty, "
        sqlstring1 = sqlstring1 & "  (select sum(SubQty) from vchitemref as ip where  ip.rectype = 59 and  ip.refcode= vchitemref.refcode  and ip.vchtype=2 and ip.method=2 " & dw1 & " ) as S_clqty, "
        sqlstring1 = sqlstring1 & "  (select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6 )) as S_unit,"
        'amount-------------
        sqlstring1 = sqlstring1 & "  (select sum(MarkupPrice) from vchitemref as ip where ip.rectype = 59 and  ip.refcode= vchitemref.refcode " & dw1 & ") as opamt ,"
        sqlstring1 = sqlstring1 & "  (select sum(MarkupPrice)*-1 from vchitemref as ip where ip.rectype = 59 and ip.refcode= vchitemref.refcode  and ip.vchtype=2 and ip.method=2 " & dw1 & " ) as amt ,"
        sqlstring1 = sqlstring1 & "  (select sum(MarkupPrice) from vchitemref as ip where  ip.rectype = 59 and ip.refcode= vchitemref.refcode  and ip.method=2  and ip.method=2 " & dw1 & ") as clamt   "
        ' The base rows are rectype 59, vchtype 2, method 2 for the same voucher number and date
        ' range as the first pass.
        sqlstring1 = sqlstring1 & "   from VchItemRef where method=2 and vchtype in(2) and rectype in(59) and vchno=" & vchNoFilter & ""

        sqlstring1 = sqlstring1 & " and dated >= " & dateconstr(CDate(ReportFilters(0)), 0, False) & " and dated <= " & dateconstr(CDate(ReportFilters(1)), 0, False) & " "
        sqlstring1 = sqlstring1 & "  ) as v order by dated"

        Dim AL_Rsmaster1 As New ADODB.Recordset
        AL_Rsmaster1 = ExecuteQuery.RunSqlQueryReturn(sqlstring1, 1)

        ' The counter restarts so the bar shows this second pass's progress from the beginning.
        ProgressCounter = 1
        Do While AL_Rsmaster1.EOF = False
            If AppGlobals.reportAbort = True Then Exit Sub
            PrgressBar.Value = (ProgressCounter) / AL_Rsmaster1.RecordCount * 100
            ProgressCounter = ProgressCounter + 1

            ' This reset serves the same purpose as in the first pass, since the array is shared
            ' between the two loops.
            MainDet(0) = "" 'date code
            MainDet(1) = "" 'vchno
            MainDet(2) = "" 'Vch_Typen
            MainDet(3) = "" 'Partyname
            MainDet(4) = "" 'itemname
            MainDet(5) = "" ''main qty
            MainDet(6) = "" 'M_PQty
            MainDet(7) = "" 'M_ClQty
            MainDet(8) = "" 'M_Unit
            MainDet(9) = ""  'Alt Qty
            MainDet(10) = ""  'Alt PQty
            MainDet(11) = ""  'AlTQty
            MainDet(12) = ""  'A unit
            MainDet(13) = ""  'SUB qty
            MainDet(14) = ""  'SUB PQty
            MainDet(15) = ""  'SUb unit

            Dim coll As Integer
            coll = 0
            ' Unlike the first pass, these rows are not filtered on MarkupPrice, so every returned
            ' row becomes a list item.
            If AppGlobals.Comp_CompanyDateType = CompDateEngDate Then
                MainDet(coll) = DisplayDate(CDate(AL_Rsmaster1.Fields("Dated").Value))
            Else
                MainDet(coll) = Format(AL_Rsmaster1.Fields("Dated").Value, "dd-MM-yyyy")
            End If
            coll = coll + 1
            MainDet(coll) = Trim(AL_Rsmaster1.Fields("vchno").Value)
            coll = coll + 1
            MainDet(coll) = VchTypeHelper.Vchtype2ShortName(CLng(AL_Rsmaster1.Fields("vchtype").Value))
            coll = coll + 1
            MainDet(coll) = AL_Rsmaster1.Fields("Partyname").Value
            coll = coll + 1
            If Not IsDBNull(AL_Rsmaster1.Fields("itemname").Value) Then MainDet(coll) = AL_Rsmaster1.Fields("itemname").Value
            '---------------------------------------------------------------------
            coll = coll + 1
            ' The main-quantity cells are filled in the same positions as the first pass, so both
            ' passes add into the same footer slots.
            If ReportFilters(3) = "Main" Then
                MainDet(coll) = FormatNum(ZeroIfNull(AL_Rsmaster1.Fields("mainqty").Value), 2)
                If Len(Trim(Throw_Total_Footer(coll))) = 0 Then Throw_Total_Footer(coll) = 0
                Throw_Total_Footer(coll) = FormatNum(CDbl(Throw_Total_Footer(coll)) + CDbl(ZeroIfNull(AL_Rsmaster1.Fields("mainqty").Value)), 2)
                coll = coll + 1
                'pending rel.
                MainDet(coll) = FormatNum(ZeroIfNull(AL_Rsmaster1.Fields("M_Pqty").Value), 2)
                If Len(Trim(Throw_Total_Footer(coll))) = 0 Then Throw_Total_Footer(coll) = 0
                Throw_Total_Footer(coll) = FormatNum(CDbl(Throw_Total_Footer(coll)) + CDbl(ZeroIfNull(AL_Rsmaster1.Fields("M_Pqty").Value)), 2)
                coll = coll + 1
                'cleared rel.
                MainDet(coll) = FormatNum(ZeroIfNull(AL_Rsmaster1.Fields("M_clqty").Value) * -1, 2)
                If Len(Trim(Throw_Total_Footer(coll))) = 0 Then Throw_Total_Footer(coll) = 0
                Throw_Total_Footer(coll) = FormatNum(CDbl(Throw_Total_Footer(coll)) + CDbl(ZeroIfNull(AL_Rsmaster1.Fields("M_clqty").Value) * -1), 2)
                coll = coll + 1

                If Not IsDBNull(AL_Rsmaster1.Fields("M_unit").Value) Then MainDet(coll) = AL_Rsmaster1.Fields("M_unit").Value
                coll = coll + 1
            End If
            '-----------------------------------------------------------------------
            If ReportFilters(3) = "Alternate" Then
                MainDet(coll) = FormatNum(ZeroIfNull(AL_Rsmaster1.Fields("Altqty").Value), 2)
                If Len(Trim(Throw_Total_Footer(coll))) = 0 Then Throw_Total_Footer(coll) = 0
                Throw_Total_Footer(coll) = FormatNum(CDbl(Throw_Total_Footer(coll)) + CDbl(ZeroIfNull(AL_Rsmaster1.Fields("Altqty").Value)), 2)
                coll = coll + 1

                ' The alternate pending and cleared cells follow the same pattern as the main
                ' branch, including the negated cleared value.
                MainDet(coll) = FormatNum(ZeroIfNull(AL_Rsmaster1.Fields("A_Pqty").Value), 2)
                If Len(Trim(Throw_Total_Footer(coll))) = 0 Then Throw_Total_Footer(coll) = 0
                Throw_Total_Footer(coll) = FormatNum(CDbl(Throw_Total_Footer(coll)) + CDbl(ZeroIfNull(AL_Rsmaster1.Fields("A_Pqty").Value)), 2)
                coll = coll + 1
                MainDet(coll) = FormatNum(ZeroIfNull(AL_Rsmaster1.Fields("A_clqty").Value) * -1, 2)
                If Len(Trim(Throw_Total_Footer(coll))) = 0 Then Throw_Total_Footer(coll) = 0
                Throw_Total_Footer(coll) = FormatNum(CDbl(Throw_Total_Footer(coll)) + CDbl(ZeroIfNull(AL_Rsmaster1.Fields("A_clqty").Value) * -1), 2)
                coll = coll + 1

                If Not IsDBNull(AL_Rsmaster1.Fields("A_unit").Value) Then MainDet(coll) = AL_Rsmaster1.Fields("A_unit").Value
                coll = coll + 1
            End If
            '--------------------------------------------------------------
            If ReportFilters(3) = "Sub" Then
                ' The sub branch repeats the main and alternate layout using the SubQty, S_Pqty
                ' and S_clqty sums.
                MainDet(coll) = FormatNum(ZeroIfNull(AL_Rsmaster1.Fields("SubQty").Value), 2)
                If Len(Trim(Throw_Total_Footer(coll))) = 0 Then Throw_Total_Footer(coll) = 0
                Throw_Total_Footer(coll) = FormatNum(CDbl(Throw_Total_Footer(coll)) + CDbl(ZeroIfNull(AL_Rsmaster1.Fields("SubQty").Value)), 2)
                coll = coll + 1
                'pending rel.
                MainDet(coll) = FormatNum(ZeroIfNull(AL_Rsmaster1.Fields("S_Pqty").Value), 2)
                If Len(Trim(Throw_Total_Footer(coll))) = 0 Then Throw_Total_Footer(coll) = 0
                Throw_Total_Footer(coll) = FormatNum(CDbl(Throw_Total_Footer(coll)) + CDbl(ZeroIfNull(AL_Rsmaster1.Fields("S_Pqty").Value)), 2)
                coll = coll + 1
                'cleared rel.
                MainDet(coll) = FormatNum(ZeroIfNull(AL_Rsmaster1.Fields("S_clqty").Value) * -1, 2)
                If Len(Trim(Throw_Total_Footer(coll))) = 0 Then Throw_Total_Footer(coll) = 0
                Throw_Total_Footer(coll) = FormatNum(CDbl(Throw_Total_Footer(coll)) + CDbl(ZeroIfNull(AL_Rsmaster1.Fields("S_clqty").Value) * -1), 2)
                coll = coll + 1
                If Not IsDBNull(AL_Rsmaster1.Fields("S_unit").Value) Then MainDet(coll) = AL_Rsmaster1.Fields("S_unit").Value
                coll = coll + 1
            End If
            '-------------------------''-------------------------------
            If ReportFilters(4) = "Y" Then
                ' As in the first pass, the charges cell shows the row's own MarkupPrice and adds
                ' it into the same footer slot.
                MainDet(coll) = FormatNum(AL_Rsmaster1.Fields("MarkupPrice").Value, 2)
                If Len(Trim(Throw_Total_Footer(coll))) = 0 Then Throw_Total_Footer(coll) = 0
                Throw_Total_Footer(coll) = FormatNum(CDbl(Throw_Total_Footer(coll)) + CDbl(AL_Rsmaster1.Fields("MarkupPrice").Value), 2)
                coll = coll + 1
            End If
            MainDet(coll) = AL_Rsmaster1.Fields("refno").Value
            coll = coll + 1
            Dim lvi As ListViewItem = New ListViewItem(MainDet)
            lvi.Tag = AL_Rsmaster1.Fields("vchcode").Value & ";" & AL_Rsmaster1.Fields("vchtype").Value & ";" & AL_Rsmaster1.Fields("seriescode1").Value & ";"
            ' Red marks the rows from the second pass, so they can be told apart from the first
            ' pass's default-coloured rows.
            lvi.ForeColor = Color.Red
            MastList.Items.Add(lvi)
            AL_Rsmaster1.MoveNext()
        Loop
        ' A normal finish leaves both flags True and hides the bar, the same state the early exit
        ' at the top leaves.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ' An empty summed subquery comes back as DBNull and is read as 0.
    Private Function ZeroIfNull(ByVal value As Object) As Object
        ' A non-DBNull argument, including Nothing, is returned unchanged. DBNull becomes a boxed
        ' Integer 0, which FormatNum and CDbl then take as a number.
        If IsDBNull(value) Then Return 0
        Return value
    End Function

End Class
