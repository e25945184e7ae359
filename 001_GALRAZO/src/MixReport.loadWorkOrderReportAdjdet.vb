' Builds the "Work Order Report with Adj. Details" in a ListView. It rebuilds the columns, fills
' the header labels from ReportFilters, composes one SQL query over vchitemref from those filters,
' then writes one row per result and adds each quantity cell into Throw_Total_Footer at the same
' column index. ReportFilters(11) selects the layout: the detailed layout adds up to five
' parameter columns and lists method 2 rows only, while the summary layout unions method 1 and
' method 2 rows. The row loops check the shared AppGlobals.reportAbort flag before every row. Both
' layouts finish at ExitNow, which hides the progress bar.
Imports ADODB
Partial Public Class MixReport

    ''' <summary>
    ''' Throw_Total_Footer gets a running total at the same index as the cell it sums, so it needs
    ''' an element for every quantity column. In the detailed layout with five parameters that
    ''' reaches index 12 (5 fixed columns, 5 parameters, then order at 10, adjusted at 11, pending
    ''' at 12); in the summary layout it reaches index 7. Its elements are read back through Trim
    ''' and CDbl, so they must start blank or numeric.
    ''' </summary>
    Public Sub loadWorkOrderReportAdjdet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, _
  ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, _
  ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, _
  ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, _
  ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, _
  ByRef ReportReload As Boolean)
        ' NumberofParameter from these settings decides both how many parameter columns are added
        ' and how many parameter cells each row gets, so headers and cells stay aligned.
        Dim G_ObjCreate As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Dim gDataBaseMaster As GALRAZO.MasterService = AppGlobals.MasterData
        ' Counts rows from 1 to drive the progress bar; each query path resets it before its loop.
        Dim rowscount As Long

        ' A checked RefreshReport together with ReportReload already True means an earlier call
        ' built the report. This branch leaves MastList untouched and only repeats the
        ' end-of-report reset done at ExitNow. To force a rebuild while RefreshReport is checked,
        ' the caller must set ReportReload back to False.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before any building and written back through the ByRef parameter, so the next
            ' call with RefreshReport checked takes the first branch.
            ReportReload = True

            LableHading.Text = "Work Order Report with Adj. Details"

            ' Both items and columns are cleared because each run adds its own columns; without
            ' this, the new columns would follow those of whatever report was shown before.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ListViewColumnSorter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            '//applying column finding
            ListViewColumnSorter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' ReportFilters is positional. 0 item name, 1 refcode, 2 range mode, 3 and 5 work
            ' order range, 4 and 6 date range, 7 a master1 column name, 8 quantity kind, 9 date
            ' field choice, 10 goods type, 11 detail switch, 12 wastage switch, 13 process name. Y
            ' at index 11 selects the detailed layout with parameter columns; any other value
            ' selects the summary layout below.
            If ReportFilters(11) = "Y" Then
                Dim TmpQuery As String
                Dim Rs As ADODB.Recordset
                Dim processed As String
                Dim j_TotalCount As Integer
                Dim selstring, FromSelstring, str1, str2 As String
                Dim ListSubItem As ListViewItem
                Dim TmpStr As String
                Dim SNo As Integer
                Dim j As Integer
                Dim itemid, tmpitemid As Long
                Dim dum As ADODB.Recordset
                Dim pQty, wQty, aAqty, Atotalqty, mainqty, Altqty, Aqty As Double

                ' The parameter header names come from p1 to p5 of the parameterconfig row with
                ' itemgrpcode -1. The whole column build and row fill runs inside the loop over
                ' this recordset, so if no such row exists the list gets no columns, no header
                ' text and no rows.
                TmpQuery = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode=-1"
                Rs = New ADODB.Recordset
                Rs = QueryExecutor.RunSqlQueryReturn(TmpQuery, 1)
                Do While Rs.EOF = False
                    MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("W.O No.", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("VchType", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Type", 150, HorizontalAlignment.Left)

                    ' The count is taken from the loaded settings, not from the numberofparameter
                    ' column of this recordset. Values 1 to 5 add that many P columns, each titled
                    ' with its configured name, for example P1(name). Any other value adds none,
                    ' and the matching test in the row loop then fills no parameter cells.
                    If G_ObjCreate.udtInvParameterDet.NumberofParameter = 1 Then
                        MastList.Columns.Add("P1(" & Rs.Fields.Item("p1").Value & ")", 100, HorizontalAlignment.Left)
                    ElseIf G_ObjCreate.udtInvParameterDet.NumberofParameter = 2 Then
                        MastList.Columns.Add("P1(" & Rs.Fields.Item("p1").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & Rs.Fields.Item("p2").Value & ")", 100, HorizontalAlignment.Left)
                    ElseIf G_ObjCreate.udtInvParameterDet.NumberofParameter = 3 Then
                        MastList.Columns.Add("P1(" & Rs.Fields.Item("p1").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & Rs.Fields.Item("p2").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & Rs.Fields.Item("p3").Value & ")", 100, HorizontalAlignment.Left)
                    ElseIf G_ObjCreate.udtInvParameterDet.NumberofParameter = 4 Then
                        MastList.Columns.Add("P1(" & Rs.Fields.Item("p1").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & Rs.Fields.Item("p2").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & Rs.Fields.Item("p3").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P4(" & Rs.Fields.Item("p4").Value & ")", 100, HorizontalAlignment.Left)
                    ElseIf G_ObjCreate.udtInvParameterDet.NumberofParameter = 5 Then
                        MastList.Columns.Add("P1(" & Rs.Fields.Item("p1").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & Rs.Fields.Item("p2").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & Rs.Fields.Item("p3").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P4(" & Rs.Fields.Item("p4").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P5(" & Rs.Fields.Item("p5").Value & ")", 100, HorizontalAlignment.Left)
                    End If

                    ' These quantity headers follow the fixed and parameter columns in the same
                    ' order the row loop fills its cells: order, adjusted, pending.
                    MastList.Columns.Add("Ord. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending. Qty", 100, HorizontalAlignment.Right)

                    ' The wastage column exists only when ReportFilters(12) is Y. The row loop
                    ' writes the wastage cell under the same test, so header and cell always
                    ' appear together.
                    If ReportFilters(12) = "Y" Then
                        MastList.Columns.Add("Wastage Qty", 100, HorizontalAlignment.Right)
                    End If

                    ' Runs after every column has been added, so whatever is stored under the
                    ' WorkOrderReportAdjdet key is applied to the final column set.
                    LoadListViewColumnSetting("WorkOrderReportAdjdet", MastList)
                    MastList.View = View.Details
                    MastList.GridLines = True
                    MastList.FullRowSelect = True

                    ' //heading
                    If ReportFilters(2) = "Date-Wise" Then
                        '//trancationdate
                        If AppGlobals.Comp_CompanyDateType = gEnglishDateType Then
                            ' When filter 2 is Date-Wise, header line two shows the date range
                            ' from filters 4 and 6. It uses ConvDateFormat for the English date
                            ' type and dd-MM-yyyy otherwise. The CDate calls require both filters
                            ' to hold parseable dates in this mode.
                            Lbl_Header2.Text = "Date From : " & ConvDateFormat(CDate(ReportFilters(4))) & " To : " & ConvDateFormat(CDate(ReportFilters(6)))
                        Else
                            Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy")
                        End If
                    Else
                        ' Outside date mode the header shows the trimmed work order range from
                        ' filters 3 and 5; the same two values bound the vchno filter built below.
                        Lbl_Header2.Text = "From Work Order : " & Trim(CStr(ReportFilters(3))) & " To : " & Trim(CStr(ReportFilters(5)))
                    End If

                    Lbl_Header3.Text = "Item Name : " & ReportFilters(0) & ""
                    If G_ObjCreate.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
                        processed = "vchtype not in(12,13,26,27,30,31,32,36)"
                    Else
                        processed = "vchtype not in(12,13,26,27,30,31,32,39,36)"
                    End If

                    ' Cell buffer for one row, indexes 0 to 20. A row uses at most 14 of them (5
                    ' fixed, 5 parameters, 4 quantities), and the loop clears 0 to 19 before each
                    ' row.
                    Dim TempArr(20) As String
                    j_TotalCount = 0
                    ' //first blank rows allocation
                    str1 = "para1,para2,para3,para4,para5,"
                    str2 = ""
                    ' Each branch builds two copies of the same condition. selstring prefixes
                    ' columns with v. for the correlated subqueries that read vchitemref as v;
                    ' FromSelstring leaves them bare for the outer vchitemref query. Keeping the
                    ' two identical makes the subquery sums cover the same rows as the outer
                    ' selection. Every variant excludes rows whose t3 is '1'.
                    If ReportFilters(2) = "Date-Wise" Then

                        ' The goods type in filter 10 maps to v6: Output Goods 1, Input Goods 2,
                        ' Issued 3, Received 4. Any other value leaves v6 unfiltered.
                        If ReportFilters(10) = "Output Goods" Then

                            ' When filter 9 is Due the range applies to duedate, otherwise to
                            ' dated. Both ends are inclusive, and ConvertDateStringAMPM renders
                            ' each date into the SQL text.
                            If ReportFilters(9) = "Due" Then
                                selstring = " and v.t3<>'1' and v.duedate>=" & ConvertDateStringAMPM(CDate(ReportFilters(4)), 0, False) & _
                                     "  and v.duedate<=" & ConvertDateStringAMPM(CDate(ReportFilters(6)), 0, False) & "  and v.v6=1 "
                                FromSelstring = " and t3<>'1' and duedate>=" & ConvertDateStringAMPM(CDate(ReportFilters(4)), 0, False) & _
                                   "  and duedate<=" & ConvertDateStringAMPM(CDate(ReportFilters(6)), 0, False) & "  and v6=1 "
                            Else
                                selstring = " and v.t3<>'1' and v.dated>=" & ConvertDateStringAMPM(CDate(ReportFilters(4)), 0, False) & _
                                      "  and v.dated<=" & ConvertDateStringAMPM(CDate(ReportFilters(6)), 0, False) & "  and v.v6=1 "
                                FromSelstring = " and t3<>'1' and dated>=" & ConvertDateStringAMPM(CDate(ReportFilters(4)), 0, False) & _
                                    "  and dated<=" & ConvertDateStringAMPM(CDate(ReportFilters(6)), 0, False) & "  and v6=1 "
                            End If

                        ElseIf ReportFilters(10) = "Input Goods" Then
                            If ReportFilters(9) = "Due" Then
                                selstring = " and v.t3<>'1' and v.duedate>=" & ConvertDateStringAMPM(CDate(ReportFilters(4)), 0, False) & _
                                       "  and v.duedate<=" & ConvertDateStringAMPM(CDate(ReportFilters(6)), 0, False) & "  and v.v6=2 "
                                FromSelstring = " and t3<>'1' and duedate>=" & ConvertDateStringAMPM(CDate(ReportFilters(4)), 0, False) & _
                                       "  and duedate<=" & ConvertDateStringAMPM(CDate(ReportFilters(6)), 0, False) & "  and v6=2 "
                            Else
                                selstring = " and v.t3<>'1' and v.dated>=" & ConvertDateStringAMPM(CDate(ReportFilters(4)), 0, False) & _
                                      "  and v.dated<=" & ConvertDateStringAMPM(CDate(ReportFilters(6)), 0, False) & "  and v.v6=2 "
                                FromSelstring = " and t3<>'1' and dated>=" & ConvertDateStringAMPM(CDate(ReportFilters(4)), 0, False) & _
                                      "  and dated<=" & ConvertDateStringAMPM(CDate(ReportFilters(6)), 0, False) & "  and v6=2 "
                            End If

                        ElseIf ReportFilters(10) = "Issued" Then
                            If ReportFilters(9) = "Due" Then
                                selstring = " and v.t3<>'1' and v.duedate>=" & ConvertDateStringAMPM(CDate(ReportFilters(4)), 0, False) & _
                                       "  and v.duedate<=" & ConvertDateStringAMPM(CDate(ReportFilters(6)), 0, False) & "  and v.v6=3 "
                                FromSelstring = " and t3<>'1' and duedate>=" & ConvertDateStringAMPM(CDate(ReportFilters(4)), 0, False) & _
                                 "  and duedate<=" & ConvertDateStringAMPM(CDate(ReportFilters(6)), 0, False) & "  and v6=3 "
                            Else
                                selstring = " and v.t3<>'1' and v.dated>=" & ConvertDateStringAMPM(CDate(ReportFilters(4)), 0, False) & _
                                      "  and v.dated<=" & ConvertDateStringAMPM(CDate(ReportFilters(6)), 0, False) & "  and v.v6=3 "
                                FromSelstring = " and t3<>'1' and dated>=" & ConvertDateStringAMPM(CDate(ReportFilters(4)), 0, False) & _
                                      "  and dated<=" & ConvertDateStringAMPM(CDate(ReportFilters(6)), 0, False) & "  and v6=3 "
                            End If
                        ElseIf ReportFilters(10) = "Received" Then
                            If ReportFilters(9) = "Due" Then
                                selstring = " and v.t3<>'1' and v.duedate>=" & ConvertDateStringAMPM(CDate(ReportFilters(4)), 0, False) & _
                                       "  and v.duedate<=" & ConvertDateStringAMPM(CDate(ReportFilters(6)), 0, False) & "  and v.v6=4 "
                                FromSelstring = " and t3<>'1' and duedate>=" & ConvertDateStringAMPM(CDate(ReportFilters(4)), 0, False) & _
                                       "  and duedate<=" & ConvertDateStringAMPM(CDate(ReportFilters(6)), 0, False) & "  and v6=4 "
                            Else
                                selstring = " and v.t3<>'1' and v.dated>=" & ConvertDateStringAMPM(CDate(ReportFilters(4)), 0, False) & _
                                      "  and v.dated<=" & ConvertDateStringAMPM(CDate(ReportFilters(6)), 0, False) & "  and v.v6=4 "
                                FromSelstring = " and t3<>'1' and dated>=" & ConvertDateStringAMPM(CDate(ReportFilters(4)), 0, False) & _
                                      "  and dated<=" & ConvertDateStringAMPM(CDate(ReportFilters(6)), 0, False) & "  and v6=4 "
                            End If
                        Else
                            ' No goods type matched, so only the t3 and date range conditions
                            ' apply.
                            If ReportFilters(9) = "Due" Then
                                selstring = " and v.t3<>'1' and v.duedate>=" & ConvertDateStringAMPM(CDate(ReportFilters(4)), 0, False) & _
                                       "  and v.duedate<=" & ConvertDateStringAMPM(CDate(ReportFilters(6)), 0, False) & "  "
                                FromSelstring = " and t3<>'1' and duedate>=" & ConvertDateStringAMPM(CDate(ReportFilters(4)), 0, False) & _
                                       "  and duedate<=" & ConvertDateStringAMPM(CDate(ReportFilters(6)), 0, False) & "  "
                            Else
                                selstring = " and v.t3<>'1' and v.dated>=" & ConvertDateStringAMPM(CDate(ReportFilters(4)), 0, False) & _
                                      "  and v.dated<=" & ConvertDateStringAMPM(CDate(ReportFilters(6)), 0, False) & "  "
                                FromSelstring = " and t3<>'1' and dated>=" & ConvertDateStringAMPM(CDate(ReportFilters(4)), 0, False) & _
                                      "  and dated<=" & ConvertDateStringAMPM(CDate(ReportFilters(6)), 0, False) & "  "
                            End If

                        End If
                    Else
                        ' In work order mode the range is compared on vchno as strings. Each bound
                        ' is trimmed and left-padded with spaces to 20 characters, so WO5 becomes
                        ' 17 spaces followed by WO5. Because a space sorts before digits, padded 9
                        ' compares below padded 10, whereas unpadded '9' would compare above '10'.
                        If ReportFilters(10) = "Output Goods" Then
                            ' Single quotes in the bounds are doubled so each value stays inside
                            ' its SQL string literal.
                            selstring = " and v.t3<>'1' and v.vchno>='" & Trim(CStr(ReportFilters(3))).PadLeft(20, " ").Replace("'", "''") & _
                               "' and v.vchno<='" & Trim(CStr(ReportFilters(5))).PadLeft(20, " ").Replace("'", "''") & "'  and v.v6=1 "
                            FromSelstring = " and t3<>'1' and vchno>='" & Trim(CStr(ReportFilters(3))).PadLeft(20, " ").Replace("'", "''") & _
                              "' and vchno<='" & Trim(CStr(ReportFilters(5))).PadLeft(20, " ").Replace("'", "''") & "'  and v6=1 "

                        ElseIf ReportFilters(10) = "Input Goods" Then
                            selstring = " and v.t3<>'1' and v.vchno>='" & Trim(CStr(ReportFilters(3))).PadLeft(20, " ").Replace("'", "''") & _
                           "' and v.vchno<='" & Trim(CStr(ReportFilters(5))).PadLeft(20, " ").Replace("'", "''") & "'  and v.v6=2 "
                            FromSelstring = " and t3<>'1' and vchno>='" & Trim(CStr(ReportFilters(3))).PadLeft(20, " ").Replace("'", "''") & _
                          "' and vchno<='" & Trim(CStr(ReportFilters(5))).PadLeft(20, " ").Replace("'", "''") & "'  and v6=2 "
                        ElseIf ReportFilters(10) = "Issued" Then
                            selstring = " and v.t3<>'1' and v.vchno>='" & Trim(CStr(ReportFilters(3))).PadLeft(20, " ").Replace("'", "''") & _
              "' and v.vchno<='" & Trim(CStr(ReportFilters(5))).PadLeft(20, " ").Replace("'", "''") & "'  and v.v6=3 "
                            FromSelstring = " and t3<>'1' and vchno>='" & Trim(CStr(ReportFilters(3))).PadLeft(20, " ").Replace("'", "''") & _
                           "' and vchno<='" & Trim(CStr(ReportFilters(5))).PadLeft(20, " ").Replace("'", "''") & "'  and v6=3 "
                        ElseIf ReportFilters(10) = "Received" Then
                            selstring = " and v.t3<>'1' and v.vchno>='" & Trim(CStr(ReportFilters(3))).PadLeft(20, " ").Replace("'", "''") & _
           "' and v.vchno<='" & Trim(CStr(ReportFilters(5))).PadLeft(20, " ").Replace("'", "''") & "'  and v.v6=4 "
                            FromSelstring = " and t3<>'1' and vchno>='" & Trim(CStr(ReportFilters(3))).PadLeft(20, " ").Replace("'", "''") & _
                          "' and vchno<='" & Trim(CStr(ReportFilters(5))).PadLeft(20, " ").Replace("'", "''") & "'  and v6=4 "
                        Else
                            selstring = " and v.t3<>'1' and v.vchno>='" & Trim(CStr(ReportFilters(3))).PadLeft(20, " ").Replace("'", "''") & _
        "' and v.vchno<='" & Trim(CStr(ReportFilters(5))).PadLeft(20, " ").Replace("'", "''") & "'  "
                            FromSelstring = " and t3<>'1' and vchno>='" & Trim(CStr(ReportFilters(3))).PadLeft(20, " ").Replace("'", "''") & _
                         "' and vchno<='" & Trim(CStr(ReportFilters(5))).PadLeft(20, " ").Replace("'", "''") & "'  "

                        End If
                    End If

                    ListSubItem = New ListViewItem

                    ' str1 adds para1 to para5 to the select list (and to the group by below) so
                    ' the row loop can show parameter names. The series subquery fetches
                    ' tran1.seriescode for the voucher, and that value ends up in each row's Tag.
                    ' Filter 7 is spliced in as a master1 column name, and MasterName2Code turns
                    ' the item name into codes placed inside in (...).
                    TmpStr = "select dated,refno,refcode,vchcode,vchno,vchtype," & str1 & "(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series," & _
                    "v4 as process,v6,itemcode,mccode,(select " & ReportFilters(7) & " from master1 where code in (" & _
                    gDataBaseMaster.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & ")) as Iname"
                    TmpStr = TmpStr & ",(select name from master1 where code =vchitemref.mccode) as mcname"

                    ' Filter 8 decides which quantity column is summed (Mainqty, Altqty or Subqty)
                    ' and which master1 field supplies the unit (v1, v4 or v8). The row loop reads
                    ' qty, aqty, pqty, wqty and unit, so this filter must be one of the three
                    ' values handled here.
                    If ReportFilters(8) = "Main" Then

                        ' Order quantity is the sum over method 1 rows with the same process (v4)
                        ' and refcode inside the filter. It is not tied to the current voucher, so
                        ' every row of the process shows the same order figure. Filter 1 is used
                        ' with = here and with in (...) in the outer query, so a single code suits
                        ' both.
                        TmpStr = TmpStr & " ,(select sum(Mainqty) from vchitemref as v where v.itemcode in (" & gDataBaseMaster.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & _
                         ") and v.rectype=" & 41 & selstring & " and v.v4=vchitemref.v4 and v.refcode=" & _
                         ReportFilters(1) & " and v.method=1)as qty"
                        ' Adjusted quantity covers this voucher only: method 2 rows with the same
                        ' vchcode, with the sign of the sum flipped. For example, method 2 rows
                        ' summing to -30 display 30.
                        TmpStr = TmpStr & " ,(select sum(Mainqty)*-1 from vchitemref as v where v.itemcode in (" & gDataBaseMaster.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & _
                         ") and v.rectype=" & 41 & selstring & " and v.v4=vchitemref.v4 and v.vchcode=vchitemref.vchcode and v.refcode=" & _
                         ReportFilters(1) & " and v.method=2)as aqty"
                        ' Pending quantity sums all methods for the same process and refcode, so
                        ' order and adjustment rows net off. If method 1 rows sum to 100 and
                        ' method 2 rows to -30, then qty is 100, aqty is 30 and pqty is 70.
                        ' Because the sum is not limited to the voucher, each row of the process
                        ' repeats 70, and the pending footer adds it once per row.
                        TmpStr = TmpStr & " ,(select sum(Mainqty) from vchitemref as v where v.itemcode in (" & gDataBaseMaster.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & _
                     ") and v.rectype=" & 41 & selstring & " and v.v4=vchitemref.v4 and v.refcode=" & _
                     ReportFilters(1) & ")as pqty"
                        ' Wastage is the sum of v1 for this voucher and process; the row loop
                        ' reads it only when filter 12 is Y.
                        TmpStr = TmpStr & " ,(select sum(v1) from vchitemref as v where v.itemcode in (" & gDataBaseMaster.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & _
                     ") and v.rectype=" & 41 & selstring & " and v.v4=vchitemref.v4 and v.vchcode=vchitemref.vchcode and v.refcode=" & _
                     ReportFilters(1) & ")as wqty,"
                        ' The unit name is found in two steps: the item's master1 v1 field holds a
                        ' code, and the name of the master1 record with that code is returned.
                        TmpStr = TmpStr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code in (" & _
                               gDataBaseMaster.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & "))) as unit "

                    ElseIf ReportFilters(8) = "Alternate" Then

                        ' Alternate builds the same four sums over Altqty, and the unit comes from
                        ' the item's v4 field.
                        TmpStr = TmpStr & " ,(select sum(Altqty) from vchitemref as v where v.itemcode in (" & gDataBaseMaster.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & _
                      ") and v.rectype=" & 41 & selstring & " and v.v4=vchitemref.v4 and v.refcode=" & _
                      ReportFilters(1) & " and v.method=1)as qty"

                        TmpStr = TmpStr & " ,(select sum(Altqty)*-1 from vchitemref as v where v.itemcode in (" & gDataBaseMaster.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & _
                      ") and v.rectype=" & 41 & selstring & " and v.v4=vchitemref.v4 and v.vchcode=vchitemref.vchcode and v.refcode=" & _
                      ReportFilters(1) & " and v.method=2)as aqty"
                        TmpStr = TmpStr & " ,(select sum(Altqty) from vchitemref as v where v.itemcode in (" & gDataBaseMaster.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & _
                      ") and v.rectype=" & 41 & selstring & " and v.v4=vchitemref.v4 and v.refcode=" & _
                      ReportFilters(1) & ")as pqty"
                        TmpStr = TmpStr & " ,(select sum(v1) from vchitemref as v where v.itemcode in (" & gDataBaseMaster.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & _
                                    ") and v.rectype=" & 41 & selstring & " and v.v4=vchitemref.v4 and v.vchcode=vchitemref.vchcode and v.refcode=" & _
                                    ReportFilters(1) & ")as wqty,"
                        TmpStr = TmpStr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code in (" & _
                                     gDataBaseMaster.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & "))) as unit "

                    ElseIf ReportFilters(8) = "Sub" Then

                        ' Sub builds the same sums over Subqty, and the unit comes from the item's
                        ' v8 field.
                        TmpStr = TmpStr & " ,(select sum(Subqty) from vchitemref as v where v.itemcode in (" & gDataBaseMaster.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & _
                     ") and v.rectype=" & 41 & selstring & " and v.v4=vchitemref.v4 and v.refcode=" & _
                     ReportFilters(1) & " and v.method=1)as qty"

                        TmpStr = TmpStr & " ,(select sum(Subqty)*-1 from vchitemref as v where v.itemcode in (" & gDataBaseMaster.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & _
                                 ") and v.rectype=" & 41 & selstring & " and v.v4=vchitemref.v4 and v.vchcode=vchitemref.vchcode and v.refcode=" & _
                                 ReportFilters(1) & " and v.method=2)as aqty"
                        TmpStr = TmpStr & " ,(select sum(Subqty) from vchitemref as v where v.itemcode in (" & gDataBaseMaster.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & _
                                 ") and v.rectype=" & 41 & selstring & " and v.v4=vchitemref.v4 and v.refcode=" & _
                                 ReportFilters(1) & ")as pqty"
                        TmpStr = TmpStr & " ,(select sum(v1) from vchitemref as v where v.itemcode in (" & gDataBaseMaster.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & _
                                                   ") and v.rectype=" & 41 & selstring & " and v.v4=vchitemref.v4 and v.vchcode=vchitemref.vchcode and v.refcode=" & _
                                                   ReportFilters(1) & ")as wqty,"
                        TmpStr = TmpStr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code in (" & _
                                 gDataBaseMaster.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & "))) as unit "
                    End If

                    ' The outer query lists only method 2 rows of rectype 41 for the process named
                    ' in filter 13, which MasterName2Code converts to a code. Each such row then
                    ' carries its process's order, adjusted and pending figures from the
                    ' subqueries.
                    TmpStr = TmpStr & " from vchitemref where rectype=" & 41 & " and method=2 and v4=" & gDataBaseMaster.MasterName2Code(CStr(ReportFilters(13)), 206, 0) & " " & FromSelstring

                    TmpStr = TmpStr & ""
                    TmpStr = TmpStr & " and refcode in(" & ReportFilters(1) & ")"
                    TmpStr = TmpStr & " and itemcode in (" & gDataBaseMaster.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & ")"

                    ' Every non-aggregated column is grouped, including the para columns added
                    ' through str1. This gives one row per voucher, item, mccode, date, reference,
                    ' process and parameter set. The rows are ordered by dated, then refno, then
                    ' v4.
                    TmpStr = TmpStr & " group by vchcode,vchno,itemcode,mccode,dated,refno,refcode,vchtype,v4," & str1 & "v6 order by dated,refno,v4"

                    SNo = 0
                    j = 0
                    tmpitemid = -1
                    itemid = 999999999999999999
                    dum = New ADODB.Recordset

                    dum = QueryExecutor.RunSqlQueryReturn(TmpStr, 1)
                    ' Progress counting starts at row 1, so the first row already shows 1/N of the
                    ' bar.
                    rowscount = 1
                    pQty = 0
                    wQty = 0
                    aAqty = 0
                    Atotalqty = 0
                    mainqty = 0
                    Altqty = 0
                    Aqty = 0
                    ' The loop only runs when RecordCount is positive. A recordset reporting 0 or
                    ' -1 therefore leaves the headers with no rows, and the progress division
                    ' never divides by zero.
                    If dum.RecordCount > 0 Then
                        Do While dum.EOF = False

                            ' The shared abort flag is checked before every row. On abort, both
                            ' recordsets are closed here and control jumps to ExitNow, bypassing
                            ' the closes that follow the loops. ExitNow leaves reportAbort True,
                            ' so it must be set False before this method is called, or the loop
                            ' stops at its first row.
                            If AppGlobals.reportAbort = True Then
                                dum.Close()
                                Rs.Close()
                                GoTo ExitNow
                            End If
                            'writing data
                            PrgressBar.Value = (rowscount / dum.RecordCount) * 100
                            ' rowscount is increased only after the bar is set, so with 4 rows the
                            ' bar reads 25, 50, 75 and 100.
                            rowscount = rowscount + 1

                            ' The buffer is reused across rows, so every slot is cleared first.
                            ' Otherwise a cell the current row skips, such as a null unit at index
                            ' 3, would show the previous row's value.
                            TempArr(0) = ""
                            TempArr(1) = ""
                            TempArr(2) = ""
                            TempArr(3) = ""
                            TempArr(4) = ""
                            TempArr(5) = ""
                            TempArr(6) = ""
                            TempArr(7) = ""
                            TempArr(8) = ""
                            TempArr(9) = ""
                            TempArr(10) = ""
                            TempArr(11) = ""
                            TempArr(12) = ""
                            TempArr(13) = ""
                            TempArr(14) = ""
                            TempArr(15) = ""
                            TempArr(16) = ""
                            TempArr(17) = ""
                            TempArr(18) = ""
                            TempArr(19) = ""
                            ' j is the column cursor. Each block below writes one cell and
                            ' advances j once, so cells land under their headers, and the same j
                            ' indexes Throw_Total_Footer.
                            j = 0

                            If IsDBNull(dum.Fields.Item("aqty").Value) = False Then
                                Aqty = dum.Fields.Item("aqty").Value
                            End If

                            itemid = dum.Fields.Item("itemcode").Value

                            ' Dates follow the company setting: ConvDateFormat for the English
                            ' date type, dd-MM-yyyy otherwise.
                            If AppGlobals.Comp_CompanyDateType = gEnglishDateType Then
                                TempArr(j) = ConvDateFormat(CDate(dum.Fields.Item("dated").Value))
                            Else
                                TempArr(j) = Format((dum.Fields.Item("dated").Value), "dd-MM-yyyy")
                            End If
                            j = j + 1

                            TempArr(j) = Trim(dum.Fields.Item("vchno").Value)

                            j = j + 1
                            ' vchtype is converted to Long and mapped to its short display name.
                            TempArr(j) = gDataBaseMaster.Vchtype2ShortName(CLng(dum.Fields.Item("vchtype").Value))
                            j = j + 1

                            ' A null unit leaves the cleared cell blank, but j still advances so
                            ' later cells keep their positions.
                            If IsDBNull(dum.Fields.Item("unit").Value) = False Then
                                TempArr(j) = dum.Fields.Item("unit").Value
                            End If
                            j = j + 1

                            ' Only v6 = 1 is labelled Output Goods; every other v6 value,
                            ' including 3 and 4, is labelled Input Goods.
                            If dum.Fields.Item("v6").Value = 1 Then
                                TempArr(j) = "Output Goods"
                                j = j + 1
                            Else
                                TempArr(j) = "Input Goods"
                                j = j + 1
                            End If

                            ' Parameter cells are filled under the same NumberofParameter test
                            ' that added the P columns. MasterParameterCode2Name turns each code
                            ' into its display name.
                            If G_ObjCreate.udtInvParameterDet.NumberofParameter = 1 Then
                                TempArr(j) = gDataBaseMaster.MasterParameterCode2Name(dum.Fields.Item("para1").Value)
                                j = j + 1
                            ElseIf G_ObjCreate.udtInvParameterDet.NumberofParameter = 2 Then
                                TempArr(j) = gDataBaseMaster.MasterParameterCode2Name(dum.Fields.Item("para1").Value)
                                j = j + 1
                                TempArr(j) = gDataBaseMaster.MasterParameterCode2Name(dum.Fields.Item("para2").Value)
                                j = j + 1
                            ElseIf G_ObjCreate.udtInvParameterDet.NumberofParameter = 3 Then
                                TempArr(j) = gDataBaseMaster.MasterParameterCode2Name(dum.Fields.Item("para1").Value)
                                j = j + 1
                                TempArr(j) = gDataBaseMaster.MasterParameterCode2Name(dum.Fields.Item("para2").Value)
                                j = j + 1
                                TempArr(j) = gDataBaseMaster.MasterParameterCode2Name(dum.Fields.Item("para3").Value)
                                j = j + 1
                            ElseIf G_ObjCreate.udtInvParameterDet.NumberofParameter = 4 Then
                                TempArr(j) = gDataBaseMaster.MasterParameterCode2Name(dum.Fields.Item("para1").Value)
                                j = j + 1
                                TempArr(j) = gDataBaseMaster.MasterParameterCode2Name(dum.Fields.Item("para2").Value)
                                j = j + 1
                                TempArr(j) = gDataBaseMaster.MasterParameterCode2Name(dum.Fields.Item("para3").Value)
                                j = j + 1
                                TempArr(j) = gDataBaseMaster.MasterParameterCode2Name(dum.Fields.Item("para4").Value)
                                j = j + 1
                            ElseIf G_ObjCreate.udtInvParameterDet.NumberofParameter = 5 Then
                                TempArr(j) = gDataBaseMaster.MasterParameterCode2Name(dum.Fields.Item("para1").Value)
                                j = j + 1
                                TempArr(j) = gDataBaseMaster.MasterParameterCode2Name(dum.Fields.Item("para2").Value)
                                j = j + 1
                                TempArr(j) = gDataBaseMaster.MasterParameterCode2Name(dum.Fields.Item("para3").Value)
                                j = j + 1
                                TempArr(j) = gDataBaseMaster.MasterParameterCode2Name(dum.Fields.Item("para4").Value)
                                j = j + 1
                                TempArr(j) = gDataBaseMaster.MasterParameterCode2Name(dum.Fields.Item("para5").Value)
                                j = j + 1
                            End If

                            'fill quantity
                            If IsDBNull(dum.Fields.Item("qty").Value) = True Then
                                ' A null order sum leaves the cell blank and the footer unchanged,
                                ' but still advances j so later cells stay under their headers.
                                TempArr(j) = ""
                                j = j + 1
                            ElseIf dum.Fields.Item("qty").Value > 0 Then
                                ' A positive order quantity is shown as is and added to the footer
                                ' at the same index.
                                TempArr(j) = fgNumDisplayFormat(dum.Fields.Item("qty").Value, 2)

                                ' A blank footer slot is seeded with 0, so the CDbl below has a
                                ' number to parse on the first row that contributes to it.
                                If Trim(Throw_Total_Footer(j)) = "" Then
                                    Throw_Total_Footer(j) = 0
                                End If
                                ' The running total is kept as text formatted to 2 decimals and
                                ' parsed back with CDbl on the next row. For example, 10.00 plus
                                ' 2.50 is stored as 12.50. This works only while
                                ' fgNumDisplayFormat produces text that CDbl can read.
                                Throw_Total_Footer(j) = fgNumDisplayFormat(CDbl(Throw_Total_Footer(j)) + CDbl(dum.Fields.Item("qty").Value), 2)
                                j = j + 1
                            Else
                                ' Zero or negative order sums are shown negated. For example, -25
                                ' displays 25 and adds 25 to the footer, while 0 stays 0.
                                TempArr(j) = fgNumDisplayFormat(dum.Fields.Item("qty").Value * -1, 2)

                                If Trim(Throw_Total_Footer(j)) = "" Then
                                    Throw_Total_Footer(j) = 0
                                End If
                                Throw_Total_Footer(j) = fgNumDisplayFormat(CDbl(Throw_Total_Footer(j)) + CDbl(dum.Fields.Item("qty").Value * -1), 2)
                                j = j + 1
                            End If

                            ' The adjusted cell is filled and totalled only when the subquery
                            ' found method 2 rows for the voucher; otherwise it is blank.
                            If IsDBNull(dum.Fields.Item("aqty").Value) = False Then
                                TempArr(j) = fgNumDisplayFormat(dum.Fields.Item("aqty").Value, 2)

                                If Trim(Throw_Total_Footer(j)) = "" Then
                                    Throw_Total_Footer(j) = 0
                                End If
                                Throw_Total_Footer(j) = fgNumDisplayFormat(CDbl(Throw_Total_Footer(j)) + CDbl(dum.Fields.Item("aqty").Value), 2)
                                j = j + 1
                            Else
                                TempArr(j) = ""
                                j = j + 1
                            End If

                            ' Pending follows the same null handling and is added into its own
                            ' footer slot.
                            If IsDBNull(dum.Fields.Item("pqty").Value) = False Then
                                TempArr(j) = fgNumDisplayFormat(dum.Fields.Item("pqty").Value, 2)

                                If Trim(Throw_Total_Footer(j)) = "" Then
                                    Throw_Total_Footer(j) = 0
                                End If
                                Throw_Total_Footer(j) = fgNumDisplayFormat(CDbl(Throw_Total_Footer(j)) + CDbl(dum.Fields.Item("pqty").Value), 2)
                                j = j + 1
                            Else
                                TempArr(j) = ""
                                j = j + 1
                            End If
                            ' The wastage cell comes last, so j is not advanced after it, and it
                            ' is not added to any footer total.
                            If ReportFilters(12) = "Y" Then
                                TempArr(j) = fgNumDisplayFormat(dum.Fields.Item("wqty").Value, 2)
                            End If

                            ' The item is built from the whole buffer: the first entry becomes the
                            ' item text (the date), and the rest become subitems in column order.
                            ListSubItem = New ListViewItem(TempArr)
                            ' Tag holds vchcode, series and vchtype, each followed by a semicolon,
                            ' for example 1001;5;7;, so it can be split on the separator.
                            ListSubItem.Tag = dum.Fields.Item("Vchcode").Value & ";" & dum.Fields.Item("series").Value & ";" & dum.Fields.Item("vchtype").Value & ";"
                            MastList.Items.Add(ListSubItem)

                            dum.MoveNext()

                        Loop
                    End If
                    ' dum is closed before Rs moves to the next parameterconfig row.
                    dum.Close()
                    Rs.MoveNext()
                Loop
                ' This close runs only on normal completion; the abort path closed Rs before
                ' jumping.
                Rs.Close()
            Else
                '  // for without detail
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
                ' The summary layout has fixed columns only: indexes 0 to 4, then order at 5,
                ' adjusted at 6, pending at 7 and wastage at 8.
                MastList.Columns.Add("W.O No.", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("VchType", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Type", 150, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending. Qty", 100, HorizontalAlignment.Right)

                ' As in the detailed layout, both the wastage header and the wastage cell depend
                ' on filter 12.
                If ReportFilters(12) = "Y" Then
                    MastList.Columns.Add("Wastage Qty", 100, HorizontalAlignment.Right)

                End If

                ' Saved column settings are applied after the last column is added.
                LoadListViewColumnSetting("WorkOrderReportAdjdet", MastList)
                MastList.View = View.Details

                MastList.GridLines = True
                MastList.FullRowSelect = True

                ' //heading
                If ReportFilters(2) = "Date-Wise" Then

                    '//trancationdate
                    If AppGlobals.Comp_CompanyDateType = gEnglishDateType Then
                        ' The header text matches the detailed layout: the date range from filters
                        ' 4 and 6, or the work order range from filters 3 and 5.
                        Lbl_Header2.Text = "Date From : " & ConvDateFormat(CDate(ReportFilters(4))) & " To : " & ConvDateFormat(CDate(ReportFilters(6)))
                    Else
                        Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy")
                    End If
                    '//end
                Else
                    Lbl_Header2.Text = "From Work Order : " & Trim(CStr(ReportFilters(3))) & " To : " & Trim(CStr(ReportFilters(5)))
                End If

                Lbl_Header3.Text = "Item Name : " & ReportFilters(0) & ""
                Dim processed As String
                If G_ObjCreate.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
                    processed = "vchtype not in(12,13,26,27,30,31,32,36)"
                Else
                    processed = "vchtype not in(12,13,26,27,30,31,32,39,36)"
                End If
                ' Summary rows use at most 9 cells of this buffer.
                Dim TempArr(20) As String
                Dim j_TotalCount As Integer = 0
                Dim str1, str2, selstring, FromSelstring As String

                ' //first blank rows allocation
                str1 = ""
                str2 = ""
                ' The filter strings are built exactly as in the detailed layout: selstring for
                ' the aliased subqueries and FromSelstring for the outer selects, with the same v6
                ' mapping and the same date or vchno range.
                If ReportFilters(2) = "Date-Wise" Then

                    If ReportFilters(10) = "Output Goods" Then

                        If ReportFilters(9) = "Due" Then
                            selstring = " and v.t3<>'1' and v.duedate>=" & ConvertDateStringAMPM(CDate(ReportFilters(4)), 0, False) & _
                                 "  and v.duedate<=" & ConvertDateStringAMPM(CDate(ReportFilters(6)), 0, False) & "  and v.v6=1 "
                            FromSelstring = " and t3<>'1' and duedate>=" & ConvertDateStringAMPM(CDate(ReportFilters(4)), 0, False) & _
                               "  and duedate<=" & ConvertDateStringAMPM(CDate(ReportFilters(6)), 0, False) & "  and v6=1 "
                        Else
                            selstring = " and v.t3<>'1' and v.dated>=" & ConvertDateStringAMPM(CDate(ReportFilters(4)), 0, False) & _
                                  "  and v.dated<=" & ConvertDateStringAMPM(CDate(ReportFilters(6)), 0, False) & "  and v.v6=1 "
                            FromSelstring = " and t3<>'1' and dated>=" & ConvertDateStringAMPM(CDate(ReportFilters(4)), 0, False) & _
                                "  and dated<=" & ConvertDateStringAMPM(CDate(ReportFilters(6)), 0, False) & "  and v6=1 "
                        End If

                    ElseIf ReportFilters(10) = "Input Goods" Then
                        If ReportFilters(9) = "Due" Then
                            selstring = " and v.t3<>'1' and v.duedate>=" & ConvertDateStringAMPM(CDate(ReportFilters(4)), 0, False) & _
                                   "  and v.duedate<=" & ConvertDateStringAMPM(CDate(ReportFilters(6)), 0, False) & "  and v.v6=2 "
                            FromSelstring = " and t3<>'1' and duedate>=" & ConvertDateStringAMPM(CDate(ReportFilters(4)), 0, False) & _
                                   "  and duedate<=" & ConvertDateStringAMPM(CDate(ReportFilters(6)), 0, False) & "  and v6=2 "
                        Else
                            selstring = " and v.t3<>'1' and v.dated>=" & ConvertDateStringAMPM(CDate(ReportFilters(4)), 0, False) & _
                                  "  and v.dated<=" & ConvertDateStringAMPM(CDate(ReportFilters(6)), 0, False) & "  and v.v6=2 "
                            FromSelstring = " and t3<>'1' and dated>=" & ConvertDateStringAMPM(CDate(ReportFilters(4)), 0, False) & _
                                  "  and dated<=" & ConvertDateStringAMPM(CDate(ReportFilters(6)), 0, False) & "  and v6=2 "
                        End If

                    ElseIf ReportFilters(10) = "Issued" Then
                        If ReportFilters(9) = "Due" Then
                            selstring = " and v.t3<>'1' and v.duedate>=" & ConvertDateStringAMPM(CDate(ReportFilters(4)), 0, False) & _
                                   "  and v.duedate<=" & ConvertDateStringAMPM(CDate(ReportFilters(6)), 0, False) & "  and v.v6=3 "
                            FromSelstring = " and t3<>'1' and duedate>=" & ConvertDateStringAMPM(CDate(ReportFilters(4)), 0, False) & _
                             "  and duedate<=" & ConvertDateStringAMPM(CDate(ReportFilters(6)), 0, False) & "  and v6=3 "
                        Else
                            selstring = " and v.t3<>'1' and v.dated>=" & ConvertDateStringAMPM(CDate(ReportFilters(4)), 0, False) & _
                                  "  and v.dated<=" & ConvertDateStringAMPM(CDate(ReportFilters(6)), 0, False) & "  and v.v6=3 "
                            FromSelstring = " and t3<>'1' and dated>=" & ConvertDateStringAMPM(CDate(ReportFilters(4)), 0, False) & _
                                  "  and dated<=" & ConvertDateStringAMPM(CDate(ReportFilters(6)), 0, False) & "  and v6=3 "
                        End If
                    ElseIf ReportFilters(10) = "Received" Then
                        If ReportFilters(9) = "Due" Then
                            selstring = " and v.t3<>'1' and v.duedate>=" & ConvertDateStringAMPM(CDate(ReportFilters(4)), 0, False) & _
                                   "  and v.duedate<=" & ConvertDateStringAMPM(CDate(ReportFilters(6)), 0, False) & "  and v.v6=4 "
                            FromSelstring = " and t3<>'1' and duedate>=" & ConvertDateStringAMPM(CDate(ReportFilters(4)), 0, False) & _
                                   "  and duedate<=" & ConvertDateStringAMPM(CDate(ReportFilters(6)), 0, False) & "  and v6=4 "
                        Else
                            selstring = " and v.t3<>'1' and v.dated>=" & ConvertDateStringAMPM(CDate(ReportFilters(4)), 0, False) & _
                                  "  and v.dated<=" & ConvertDateStringAMPM(CDate(ReportFilters(6)), 0, False) & "  and v.v6=4 "
                            FromSelstring = " and t3<>'1' and dated>=" & ConvertDateStringAMPM(CDate(ReportFilters(4)), 0, False) & _
                                  "  and dated<=" & ConvertDateStringAMPM(CDate(ReportFilters(6)), 0, False) & "  and v6=4 "
                        End If
                    Else
                        If ReportFilters(9) = "Due" Then
                            selstring = " and v.t3<>'1' and v.duedate>=" & ConvertDateStringAMPM(CDate(ReportFilters(4)), 0, False) & _
                                   "  and v.duedate<=" & ConvertDateStringAMPM(CDate(ReportFilters(6)), 0, False) & "  "
                            FromSelstring = " and t3<>'1' and duedate>=" & ConvertDateStringAMPM(CDate(ReportFilters(4)), 0, False) & _
                                   "  and duedate<=" & ConvertDateStringAMPM(CDate(ReportFilters(6)), 0, False) & "  "
                        Else
                            selstring = " and v.t3<>'1' and v.dated>=" & ConvertDateStringAMPM(CDate(ReportFilters(4)), 0, False) & _
                                  "  and v.dated<=" & ConvertDateStringAMPM(CDate(ReportFilters(6)), 0, False) & "  "
                            FromSelstring = " and t3<>'1' and dated>=" & ConvertDateStringAMPM(CDate(ReportFilters(4)), 0, False) & _
                                  "  and dated<=" & ConvertDateStringAMPM(CDate(ReportFilters(6)), 0, False) & "  "
                        End If

                    End If
                Else
                    If ReportFilters(10) = "Output Goods" Then
                        ' Work order bounds are trimmed, padded to 20 characters and have their
                        ' quotes doubled, as in the detailed branch.
                        selstring = " and v.t3<>'1' and v.vchno>='" & Trim(CStr(ReportFilters(3))).PadLeft(20, " ").Replace("'", "''") & _
                           "' and v.vchno<='" & Trim(CStr(ReportFilters(5))).PadLeft(20, " ").Replace("'", "''") & "'  and v.v6=1 "
                        FromSelstring = " and t3<>'1' and vchno>='" & Trim(CStr(ReportFilters(3))).PadLeft(20, " ").Replace("'", "''") & _
                          "' and vchno<='" & Trim(CStr(ReportFilters(5))).PadLeft(20, " ").Replace("'", "''") & "'  and v6=1 "
                    ElseIf ReportFilters(10) = "Input Goods" Then
                        selstring = " and v.t3<>'1' and v.vchno>='" & Trim(CStr(ReportFilters(3))).PadLeft(20, " ").Replace("'", "''") & _
                       "' and v.vchno<='" & Trim(CStr(ReportFilters(5))).PadLeft(20, " ").Replace("'", "''") & "'  and v.v6=2 "
                        FromSelstring = " and t3<>'1' and vchno>='" & Trim(CStr(ReportFilters(3))).PadLeft(20, " ").Replace("'", "''") & _
                      "' and vchno<='" & Trim(CStr(ReportFilters(5))).PadLeft(20, " ").Replace("'", "''") & "'  and v6=2 "
                    ElseIf ReportFilters(10) = "Issued" Then
                        selstring = " and v.t3<>'1' and v.vchno>='" & Trim(CStr(ReportFilters(3))).PadLeft(20, " ").Replace("'", "''") & _
    "' and v.vchno<='" & Trim(CStr(ReportFilters(5))).PadLeft(20, " ").Replace("'", "''") & "'  and v.v6=3 "
                        FromSelstring = " and t3<>'1' and vchno>='" & Trim(CStr(ReportFilters(3))).PadLeft(20, " ").Replace("'", "''") & _
                       "' and vchno<='" & Trim(CStr(ReportFilters(5))).PadLeft(20, " ").Replace("'", "''") & "'  and v6=3 "
                    ElseIf ReportFilters(10) = "Received" Then
                        selstring = " and v.t3<>'1' and v.vchno>='" & Trim(CStr(ReportFilters(3))).PadLeft(20, " ").Replace("'", "''") & _
    "' and v.vchno<='" & Trim(CStr(ReportFilters(5))).PadLeft(20, " ").Replace("'", "''") & "'  and v.v6=4 "
                        FromSelstring = " and t3<>'1' and vchno>='" & Trim(CStr(ReportFilters(3))).PadLeft(20, " ").Replace("'", "''") & _
                      "' and vchno<='" & Trim(CStr(ReportFilters(5))).PadLeft(20, " ").Replace("'", "''") & "'  and v6=4 "
                    Else
                        selstring = " and v.t3<>'1' and v.vchno>='" & Trim(CStr(ReportFilters(3))).PadLeft(20, " ").Replace("'", "''") & _
    "' and v.vchno<='" & Trim(CStr(ReportFilters(5))).PadLeft(20, " ").Replace("'", "''") & "'  "
                        FromSelstring = " and t3<>'1' and vchno>='" & Trim(CStr(ReportFilters(3))).PadLeft(20, " ").Replace("'", "''") & _
                      "' and vchno<='" & Trim(CStr(ReportFilters(5))).PadLeft(20, " ").Replace("'", "''") & "'  "

                    End If
                End If

                Dim ListSubItem As ListViewItem
                ListSubItem = New ListViewItem

                Dim TmpStr As String
                ' The summary query unions two selects with identical column lists. The first
                ' returns method 1 rows with the order quantity; the second returns method 2 rows
                ' with adjusted, pending and wastage figures. The method column is selected so the
                ' row loop can tell the halves apart. No para columns are selected or grouped
                ' here.
                TmpStr = "select dated,refno,refcode,vchcode,vchno,vchtype,method,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series," & _
                "v4 as process,v6,itemcode,mccode,(select " & ReportFilters(7) & " from master1 where code in (" & _
                gDataBaseMaster.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & ")) as Iname"
                TmpStr = TmpStr & ",(select name from master1 where code =vchitemref.mccode) as mcname"

                If ReportFilters(8) = "Main" Then

                    ' Unlike the detailed layout, this order sum is tied to the current voucher
                    ' through vchcode, so each method 1 row shows its own order quantity.
                    TmpStr = TmpStr & " ,(select sum(Mainqty) from vchitemref as v where v.itemcode in (" & gDataBaseMaster.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & _
                     ") and v.rectype=" & 41 & selstring & " and v.v4=vchitemref.v4 and v.vchcode=vchitemref.vchcode and v.refcode=" & _
                     ReportFilters(1) & " and v.method=1)as qty"
                    ' Constant zeros keep the column count and order equal to the second select,
                    ' as UNION ALL requires; the row loop ignores these columns for method 1 rows.
                    TmpStr = TmpStr & " ,0 as aqty"
                    TmpStr = TmpStr & " ,0 as pqty"
                    TmpStr = TmpStr & " ,0 as wqty,"
                    TmpStr = TmpStr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code in (" & _
                           gDataBaseMaster.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & "))) as unit "

                ElseIf ReportFilters(8) = "Alternate" Then

                    TmpStr = TmpStr & " ,(select sum(Altqty) from vchitemref as v where v.itemcode in (" & gDataBaseMaster.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & _
                                  ") and v.rectype=" & 41 & selstring & " and v.v4=vchitemref.v4 and v.vchcode=vchitemref.vchcode and v.refcode=" & _
                                  ReportFilters(1) & " and v.method=1)as qty"
                    TmpStr = TmpStr & " ,0 as aqty"
                    TmpStr = TmpStr & " ,0 as pqty"
                    TmpStr = TmpStr & " ,0 as wqty,"
                    TmpStr = TmpStr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code in (" & _
                               gDataBaseMaster.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & "))) as unit "

                ElseIf ReportFilters(8) = "Sub" Then
                    TmpStr = TmpStr & " ,(select sum(Subqty) from vchitemref as v where v.itemcode in (" & gDataBaseMaster.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & _
                                  ") and v.rectype=" & 41 & selstring & " and v.v4=vchitemref.v4 and v.vchcode=vchitemref.vchcode and v.refcode=" & _
                                  ReportFilters(1) & " and v.method=1)as qty"
                    TmpStr = TmpStr & " ,0 as aqty"
                    TmpStr = TmpStr & " ,0 as pqty"
                    TmpStr = TmpStr & " ,0 as wqty,"
                    TmpStr = TmpStr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code in (" & _
                                    gDataBaseMaster.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & "))) as unit "
                End If
                ' The first half keeps only method 1 rows of rectype 41 for the process in filter
                ' 13, with the same date or vchno, refcode and item restrictions as the second
                ' half.
                TmpStr = TmpStr & " from vchitemref where rectype=" & 41 & " and method=1 and v4=" & gDataBaseMaster.MasterName2Code(CStr(ReportFilters(13)), 206, 0) & " " & FromSelstring
                TmpStr = TmpStr & ""
                TmpStr = TmpStr & " and refcode in(" & ReportFilters(1) & ")"
                TmpStr = TmpStr & " and itemcode in (" & gDataBaseMaster.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & ")"

                ' method is part of the grouping, and each half yields one row per voucher, item,
                ' mccode, date, reference, process and v6.
                TmpStr = TmpStr & " group by vchcode,vchno,itemcode,mccode,dated,refno,refcode,vchtype,v4,v6,method"

                ' UNION ALL appends the two halves without removing duplicates; the single order
                ' by at the end sorts the combined result.
                TmpStr = TmpStr & " union all "

                TmpStr = TmpStr & " select dated,refno,refcode,vchcode,vchno,vchtype,method,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series," & _
                "v4 as process,v6,itemcode,mccode,(select " & ReportFilters(7) & " from master1 where code in (" & _
                gDataBaseMaster.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & ")) as Iname"
                TmpStr = TmpStr & ",(select name from master1 where code =vchitemref.mccode) as mcname"

                If ReportFilters(8) = "Main" Then
                    ' A zero order quantity keeps the second half aligned with the first.
                    TmpStr = TmpStr & " ,0 as qty"
                    ' Adjusted quantity for the voucher, with the sign flipped, as in the detailed
                    ' layout.
                    TmpStr = TmpStr & " ,(select sum(Mainqty)*-1 from vchitemref as v where v.itemcode in (" & gDataBaseMaster.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & _
                                    ") and v.rectype=" & 41 & selstring & " and v.v4=vchitemref.v4 and v.vchcode=vchitemref.vchcode and v.refcode=" & _
                                    ReportFilters(1) & " and v.method=2)as aqty"

                    ' Pending is summed across all methods for the process and refcode, not per
                    ' voucher. Every method 2 row of the process therefore repeats it, and the
                    ' footer adds it per row: two adjustment rows with pending 70 give a pending
                    ' footer of 140.
                    TmpStr = TmpStr & " ,(select sum(Mainqty) from vchitemref as v where v.itemcode in (" & gDataBaseMaster.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & _
                                   ") and v.rectype=" & 41 & selstring & " and v.v4=vchitemref.v4 and v.refcode=" & _
                                   ReportFilters(1) & ")as pqty"
                    TmpStr = TmpStr & " ,(select sum(v1) from vchitemref as v where v.itemcode in (" & gDataBaseMaster.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & _
                                  ") and v.rectype=" & 41 & selstring & " and v.v4=vchitemref.v4 and v.vchcode=vchitemref.vchcode and v.refcode=" & _
                                  ReportFilters(1) & ")as wqty,"
                    TmpStr = TmpStr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code in (" & _
                           gDataBaseMaster.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & "))) as unit "

                ElseIf ReportFilters(8) = "Alternate" Then
                    TmpStr = TmpStr & " ,0 as qty"

                    TmpStr = TmpStr & " ,(select sum(Altqty)*-1 from vchitemref as v where v.itemcode in (" & gDataBaseMaster.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & _
                                    ") and v.rectype=" & 41 & selstring & " and v.v4=vchitemref.v4 and v.vchcode=vchitemref.vchcode and v.refcode=" & _
                                    ReportFilters(1) & " and v.method=2)as aqty"

                    TmpStr = TmpStr & " ,(select sum(Altqty) from vchitemref as v where v.itemcode in (" & gDataBaseMaster.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & _
                                   ") and v.rectype=" & 41 & selstring & " and v.v4=vchitemref.v4 and v.refcode=" & _
                                   ReportFilters(1) & ")as pqty"
                    TmpStr = TmpStr & " ,(select sum(v1) from vchitemref as v where v.itemcode in (" & gDataBaseMaster.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & _
                                  ") and v.rectype=" & 41 & selstring & " and v.v4=vchitemref.v4 and v.vchcode=vchitemref.vchcode and v.refcode=" & _
                                  ReportFilters(1) & ")as wqty,"
                    TmpStr = TmpStr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code in (" & _
                           gDataBaseMaster.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & "))) as unit "

                ElseIf ReportFilters(8) = "Sub" Then
                    TmpStr = TmpStr & " ,0 as qty"
                    TmpStr = TmpStr & " ,(select sum(Subqty)*-1 from vchitemref as v where v.itemcode in (" & gDataBaseMaster.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & _
                                    ") and v.rectype=" & 41 & selstring & " and v.v4=vchitemref.v4 and v.vchcode=vchitemref.vchcode and v.refcode=" & _
                                    ReportFilters(1) & " and v.method=2)as aqty"

                    TmpStr = TmpStr & " ,(select sum(Subqty) from vchitemref as v where v.itemcode in (" & gDataBaseMaster.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & _
                                   ") and v.rectype=" & 41 & selstring & " and v.v4=vchitemref.v4 and v.refcode=" & _
                                   ReportFilters(1) & ")as pqty"
                    TmpStr = TmpStr & " ,(select sum(v1) from vchitemref as v where v.itemcode in (" & gDataBaseMaster.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & _
                                  ") and v.rectype=" & 41 & selstring & " and v.v4=vchitemref.v4 and v.vchcode=vchitemref.vchcode and v.refcode=" & _
                                  ReportFilters(1) & ")as wqty,"
                    TmpStr = TmpStr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code in (" & _
                           gDataBaseMaster.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & "))) as unit "
                End If
                ' The second half selects method 2 rows under the same restrictions as the first.
                TmpStr = TmpStr & " from vchitemref where rectype=" & 41 & " and method=2 and v4=" & gDataBaseMaster.MasterName2Code(CStr(ReportFilters(13)), 206, 0) & " " & FromSelstring
                TmpStr = TmpStr & ""
                TmpStr = TmpStr & " and refcode in(" & ReportFilters(1) & ")"
                TmpStr = TmpStr & " and itemcode in (" & gDataBaseMaster.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & ")"

                ' The final order by applies to the whole union, so order rows and adjustment rows
                ' interleave by date and then voucher number.
                TmpStr = TmpStr & " group by vchcode,vchno,itemcode,mccode,dated,refno,refcode,vchtype,v4,v6,method order by dated,vchno"

                Dim i As Integer
                i = 0
                Dim j As Integer = 0
                Dim ob As Long
                Dim iid As Long
                ob = -1
                iid = 999999999999999999

                Dim dumo As ADODB.Recordset
                dumo = New ADODB.Recordset

                dumo = QueryExecutor.RunSqlQueryReturn(TmpStr, 1)
                ' Progress restarts from 1 for this query.
                rowscount = 1
                Dim ostotalqty As Double
                Dim ostotalmainqty As Double
                Dim aoStotalqty As Double
                Dim poStotalqty As Double
                Dim woStotalqty As Double
                Dim soaltqty As Double
                Dim assqty As Double
                ostotalqty = 0
                ostotalmainqty = 0
                aoStotalqty = 0
                poStotalqty = 0
                woStotalqty = 0
                soaltqty = 0
                assqty = 0

                ' Rows are read only when RecordCount is positive; dumo is closed after this block
                ' either way.
                If dumo.RecordCount > 0 Then
                    Do While dumo.EOF = False

                        ' An abort leaves the loop with Exit Do, so dumo is still closed below
                        ' before ExitNow is reached.
                        If AppGlobals.reportAbort = True Then
                            Exit Do
                        End If
                        'writing data
                        PrgressBar.Value = (rowscount / dumo.RecordCount) * 100
                        rowscount = rowscount + 1

                        ' Every slot is cleared, so a cell this row leaves untouched, such as a
                        ' null unit, does not keep the previous row's value.
                        TempArr(0) = ""
                        TempArr(1) = ""
                        TempArr(2) = ""
                        TempArr(3) = ""
                        TempArr(4) = ""
                        TempArr(5) = ""
                        TempArr(6) = ""
                        TempArr(7) = ""
                        TempArr(8) = ""
                        TempArr(9) = ""
                        TempArr(10) = ""
                        TempArr(11) = ""
                        TempArr(12) = ""
                        TempArr(13) = ""
                        TempArr(14) = ""
                        TempArr(15) = ""
                        TempArr(16) = ""
                        TempArr(17) = ""
                        TempArr(18) = ""
                        TempArr(19) = ""
                        j = 0

                        If IsDBNull(dumo.Fields.Item("aqty").Value) = False Then
                            assqty = dumo.Fields.Item("aqty").Value
                        End If

                        iid = dumo.Fields.Item("itemcode").Value

                        ' Date cell formatted by the company date setting, as in the detailed
                        ' layout.
                        If AppGlobals.Comp_CompanyDateType = gEnglishDateType Then
                            TempArr(j) = ConvDateFormat(CDate(dumo.Fields.Item("dated").Value))
                        Else
                            TempArr(j) = Format((dumo.Fields.Item("dated").Value), "dd-MM-yyyy")
                        End If
                        j = j + 1

                        TempArr(j) = Trim(dumo.Fields.Item("vchno").Value)

                        j = j + 1
                        TempArr(j) = gDataBaseMaster.Vchtype2ShortName(CLng(dumo.Fields.Item("vchtype").Value))
                        j = j + 1

                        If IsDBNull(dumo.Fields.Item("unit").Value) = False Then
                            TempArr(j) = dumo.Fields.Item("unit").Value
                        End If
                        j = j + 1

                        ' Only v6 = 1 is labelled Output Goods; every other value is labelled
                        ' Input Goods.
                        If dumo.Fields.Item("v6").Value = 1 Then
                            TempArr(j) = "Output Goods"
                            j = j + 1
                        Else
                            TempArr(j) = "Input Goods"
                            j = j + 1
                        End If

                        'fill quantity
                        If dumo.Fields.Item("method").Value = 1 Then
                            ' Method 1 rows carry only the order quantity at index 5. A positive
                            ' sum is shown as is, anything else is negated, and the displayed
                            ' value is added to the footer.
                            If dumo.Fields.Item("qty").Value > 0 Then
                                TempArr(j) = fgNumDisplayFormat(dumo.Fields.Item("qty").Value, 2)

                                If Trim(Throw_Total_Footer(j)) = "" Then
                                    Throw_Total_Footer(j) = 0
                                End If
                                Throw_Total_Footer(j) = fgNumDisplayFormat(CDbl(Throw_Total_Footer(j)) + CDbl(dumo.Fields.Item("qty").Value), 2)
                                j = j + 1
                            Else
                                TempArr(j) = fgNumDisplayFormat(dumo.Fields.Item("qty").Value * -1, 2)

                                If Trim(Throw_Total_Footer(j)) = "" Then
                                    Throw_Total_Footer(j) = 0
                                End If
                                Throw_Total_Footer(j) = fgNumDisplayFormat(CDbl(Throw_Total_Footer(j)) + CDbl(dumo.Fields.Item("qty").Value * -1), 2)
                                j = j + 1
                            End If
                            ' The adjusted, pending and wastage slots are set blank, so an order
                            ' row shows only its order figure.
                            TempArr(j) = ""
                            j = j + 1
                            TempArr(j) = ""
                            j = j + 1
                            TempArr(j) = ""
                            j = j + 1
                        Else
                            ' Method 2 rows leave the order cell blank and fill the adjusted and
                            ' pending cells, each added to its footer slot when not null.
                            TempArr(j) = ""
                            j = j + 1

                            If IsDBNull(dumo.Fields.Item("aqty").Value) = False Then
                                TempArr(j) = fgNumDisplayFormat(dumo.Fields.Item("aqty").Value, 2)

                                If Trim(Throw_Total_Footer(j)) = "" Then
                                    Throw_Total_Footer(j) = 0
                                End If
                                Throw_Total_Footer(j) = fgNumDisplayFormat(CDbl(Throw_Total_Footer(j)) + CDbl(dumo.Fields.Item("aqty").Value), 2)
                                j = j + 1
                            Else
                                TempArr(j) = ""
                                j = j + 1
                            End If
                            If IsDBNull(dumo.Fields.Item("pqty").Value) = False Then
                                TempArr(j) = fgNumDisplayFormat(dumo.Fields.Item("pqty").Value, 2)

                                If Trim(Throw_Total_Footer(j)) = "" Then
                                    Throw_Total_Footer(j) = 0
                                End If
                                Throw_Total_Footer(j) = fgNumDisplayFormat(CDbl(Throw_Total_Footer(j)) + CDbl(dumo.Fields.Item("pqty").Value), 2)
                                j = j + 1
                            Else
                                TempArr(j) = ""
                                j = j + 1
                            End If
                            ' Wastage is written only when its column exists, and it is not
                            ' totalled.
                            If ReportFilters(12) = "Y" Then
                                TempArr(j) = fgNumDisplayFormat(dumo.Fields.Item("wqty").Value, 2)
                            End If

                        End If

                        ListSubItem = New ListViewItem(TempArr)
                        ' Tag uses the same vchcode;series;vchtype; layout as the detailed rows.
                        ListSubItem.Tag = dumo.Fields.Item("Vchcode").Value & ";" & dumo.Fields.Item("series").Value & ";" & dumo.Fields.Item("vchtype").Value & ";"
                        MastList.Items.Add(ListSubItem)

                        dumo.MoveNext()

                    Loop
                End If
                ' Closed after normal completion and after Exit Do alike.
                dumo.Close()

            End If

' Both layouts fall through to this label after their loops, and the detailed layout also jumps
' here on abort.
ExitNow:

            ' These flags are left True after every run, finished or aborted. reportAbort must
            ' therefore be reset before the next fill, since both row loops stop on it.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            ' The progress bar is hidden, and DoEvents lets the form repaint with the rows added
            ' so far.
            PrgressBar.Visible = False
            Application.DoEvents()
        End If
    End Sub
End Class
