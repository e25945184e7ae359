' Lists, for one item, machine and reference number, the method 1 and method 2 rows of vchitemref
' in a date range, each with quantity and amount sums, and fills the list view with them and with
' footer totals per column. Filters come by position in ReportFilters: item name at 0, machine
' name at 1, reference at 5, dates at 6 and 7, unit mode at 8, amount switch at 9, parameter names
' at 10 to 14. One SQL string is built from two halves of the same shape joined by UNION ALL. It
' is run once, and each result row is turned into a list item. The unit mode picks both the
' selected column names and the list columns, so the query and the reading loop must take matching
' branches. ReportReload and reportAbort link this call to a later one, so a ticked refresh can
' stop a load that is still running.
Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports System.Math
Imports ADODB.Recordset

Partial Public Class MixReport2


    ''' <summary>
    ''' Builds the columns, headers, query and rows in a single pass. The labels, the list view and
    ''' the footer array passed in are all changed in place.
    ''' </summary>
    Public Sub loadIndentwiseStatementReportParadet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' With refresh ticked and a load already started, this call only raises reportAbort and
        ' hides the progress bar. The loop of the earlier call sees the flag at its next row and
        ' stops, and no new rows are read.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Marked before any work starts, so a second call made while this one is still pumping
            ' messages takes the abort branch above and does not start a second load.
            ReportReload = True
            LableHading.Text = "Pending Indent Wise Statements Parameters Details"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            Call ClearLables(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Call ClearLables(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Dim DummyPrintStr_Length As Integer
            Dim HeadingFooting As String

            Dim SQLItemStr As String
            Dim SQLString1 As String
            Dim SQLString2 As String
            Dim SQLString3 As String
            Dim SQLString As String
            Dim DefaultGroupMaster As String
            Dim SqlStr As String
            Dim ItemGroupMast As MasterConfig.udtMasterItemGrp
            Dim DummyPrintStr() As String
            Dim mItem As ListViewItem

            Dim rs As ADODB.Recordset
            Dim Mastercode As String
            Dim Tmp As Integer, Tmp1 As Integer, TmpParaCode As Long, TmpPara2Code As Long
            Dim tmpstr As String, tmpstr1 As String
            Dim ParaCount As Long
            Dim DueConvAvgPurchRate As Double
            Dim AltConvAvgPurchRate As Double
            Dim subConvAvgPurchRate As Double
            Dim tmpcode As Integer

            ItemGroupMast = MFGRPMST.LoadItemGrpMaster(asItemmaster.MasterCode2ParGrpCode(asItemmaster.MasterName2Code(CStr(ReportFilters(0)), eMasterType.Item, Nothing)))

            ' The first four columns are the same in every layout: date at index 0, voucher number
            ' at 1, voucher type at 2 and item name at 3. Row cells are written in this same
            ' order.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("VchType", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Center)
            ' Only "All" gives three unit blocks (main, alternate and sub), each with unit,
            ' ordered and adjusted columns, which fills indexes 4 to 12. Any other value gives a
            ' single block at indexes 4 to 6. The row loop repeats this exact test, so the headers
            ' and the cells stay aligned.
            If ReportFilters(8) = "All" Then
                MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Main Ord. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Unit", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Alt. Ord. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Unit", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Sub. Ord. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Adj. Qty", 100, HorizontalAlignment.Right)

            Else
                MastList.Columns.Add("Unit", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Ord. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)

            End If
            ' The Amount column exists only when ReportFilters(9) is exactly "Y". It takes the
            ' next index after the quantity columns: 13 in the "All" layout and 7 otherwise. The
            ' row loop uses the same test before writing an amount.
            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            ' Remarks is always the last column. No row ever writes to it, so it shows blank.
            MastList.Columns.Add("Remarks", 100, HorizontalAlignment.Right)

            ' The five parameter labels are filled from ReportFilters(10) to (14) through
            ' MasterParameterCode2Name. The unit mode text is put in front of them.
            Lbl_Header2.Text = "Unit : " & ReportFilters(8) & "Para 1 : " & asItemmaster.MasterParameterCode2Name(CStr(ReportFilters(10))) & ",Para 2 : " & asItemmaster.MasterParameterCode2Name(CStr(ReportFilters(11))) & ",Para 3 : " & asItemmaster.MasterParameterCode2Name(CStr(ReportFilters(12))) & ",Para 4 : " & asItemmaster.MasterParameterCode2Name(CStr(ReportFilters(13))) & ",Para 5 : " & asItemmaster.MasterParameterCode2Name(CStr(ReportFilters(14)))
            ' The item header depends on a keyword in ReportFilters(0). "GROUP" shows entry 1,
            ' while "ONE" and "CATEGORY" show entry 2. If ReportFilters(0) matches none of these
            ' keywords, Lbl_Header4 keeps the text the label clearing gave it.
            If ReportFilters(0) = "ALL" Then
                Lbl_Header4.Text = "All Items"
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header4.Text = "Item Name : " & ReportFilters(1)
            ElseIf ReportFilters(0) = "ONE" Then
                Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "CATEGORY" Then
                Lbl_Header4.Text = "Item Category : " & ReportFilters(2)
            End If
            Lbl_Header3.Text = "MC Name : " & ReportFilters(1)
            ' For a company whose date type is DTypeAD, the range is passed through
            ' GetEnglishDate. Other companies get dd-MM-yyyy, which is the same format the rows
            ' use when that branch applies.
            If Comp_CompanyDateType = DTypeAD Then
                Lbl_Header5.Text = "From : " & GetEnglishDate(CDate(ReportFilters(6))) & " To : " & GetEnglishDate(CDate(ReportFilters(7)))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy")
            End If

            ' The row buffer holds 41 slots (0 to 40). The widest layout uses only 15 of them:
            ' four fixed columns, nine quantity columns, Amount and Remarks, at indexes 0 to 14.
            ReDim DummyPrintStr(40)
            Dim CurrLocation As Long = -1
            Dim CurrLocationCode As Long = -1
            DueConvAvgPurchRate = 0
            AltConvAvgPurchRate = 0
            subConvAvgPurchRate = 0
            Dim ParaSql As String = ""

            ' First half of the query. It selects method 1 rows, and correlated subqueries add the
            ' machine name (master type 11), the bin name (master type 130), the voucher's series
            ' from tran1 and the party name. Iname looks up the item code that is built into the
            ' SQL string, so it is the same on every row.
            SQLItemStr = "select * from(select " & _
                            "dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,para1,para2,para3,para4,para5," & _
                            "(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11) as mcname," & _
                            "(select name from master1 as m where m.code=vchitemref.bincode and m.mastertype=130) as binname," & _
                            "partycode,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname," & _
                            "(select name from master1 as m where m.code=" & _
                            asItemmaster.MasterName2Code(CStr(ReportFilters(0)), eMasterType.Item, Nothing) & ")as Iname,"

            ' Each quantity column is a sum over every method 1 item record with the same item,
            ' machine, reference and para1 to para5 in the date range, not over the outer row's
            ' voucher alone. For example, two vouchers that share a parameter set and hold 10 and
            ' 5 both show 15.
            If ReportFilters(8) = "All" Then
                SQLItemStr += " (select sum(Mainqty) from vchitemref as ip" & _
                            " where ip.itemcode=" & asItemmaster.MasterName2Code(CStr(ReportFilters(0)), eMasterType.Item, Nothing) & " and ip.rectype = " & VchRecdType.Item & ""
                SQLItemStr += "  and ip.dated>=" & FormatDateToText(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & FormatDateToText(CDate(ReportFilters(7)), 0, False) & "  "
                SQLItemStr += "  and ip.mccode=" & asItemmaster.MasterName2Code(CStr(ReportFilters(1)), eMasterType.Machine, Nothing) & " and ip.vchtype<>0  " & _
                                " and ip.method=" & 1 & "  and ip.refcode="
                ' Val reads the reference number from ReportFilters(5). It stops at the first
                ' character that is not numeric, so "12A" gives 12, and text with no leading
                ' digits gives 0.
                SQLItemStr += Val(ReportFilters(5)) & " and ip.para1=vchitemref.para1 " & _
                                "and ip.para2=vchitemref.para2 " & _
                                "and ip.para3=vchitemref.para3 " & _
                                "and ip.para4=vchitemref.para4 " & _
                                "and ip.para5=vchitemref.para5)as recmqty1,"
                ' The main unit name comes from the item master's v1 field. The alternate and sub
                ' blocks below use v4 and v8 in the same way.
                SQLItemStr += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=" & asItemmaster.MasterName2Code(CStr(ReportFilters(0)), eMasterType.Item, Nothing) & " and m.mastertype=6))as munit, "
                SQLItemStr += " (select sum(AltQty) from vchitemref as ip" & _
                            " where ip.itemcode=" & asItemmaster.MasterName2Code(CStr(ReportFilters(0)), eMasterType.Item, Nothing) & " and ip.rectype = " & VchRecdType.Item & " "
                SQLItemStr += "  and ip.dated>=" & FormatDateToText(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & FormatDateToText(CDate(ReportFilters(7)), 0, False) & "  "
                SQLItemStr += "  and ip.mccode=" & asItemmaster.MasterName2Code(CStr(ReportFilters(1)), eMasterType.Machine, Nothing) & " and ip.vchtype<>0  " & _
                                " and ip.method=" & 1 & "  and ip.refcode="
                SQLItemStr += Val(ReportFilters(5)) & " and ip.para1=vchitemref.para1 " & _
                                "and ip.para2=vchitemref.para2 " & _
                                "and ip.para3=vchitemref.para3 " & _
                                "and ip.para4=vchitemref.para4 " & _
                                "and ip.para5=vchitemref.para5)as recaqty1,"
                SQLItemStr += "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=" & asItemmaster.MasterName2Code(CStr(ReportFilters(0)), eMasterType.Item, Nothing) & " and m.mastertype=6))as aunit, "
                SQLItemStr += " (select sum(SubQty) from vchitemref as ip" & _
                            " where ip.itemcode=" & asItemmaster.MasterName2Code(CStr(ReportFilters(0)), eMasterType.Item, Nothing) & " and ip.rectype = " & VchRecdType.Item & ""
                SQLItemStr += "  and ip.dated>=" & FormatDateToText(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & FormatDateToText(CDate(ReportFilters(7)), 0, False) & "  "
                SQLItemStr += "  and ip.mccode=" & asItemmaster.MasterName2Code(CStr(ReportFilters(1)), eMasterType.Machine, Nothing) & " and ip.vchtype<>0  " & _
                                " and ip.method=" & 1 & "  and ip.refcode="
                SQLItemStr += Val(ReportFilters(5)) & " and ip.para1=vchitemref.para1 " & _
                                "and ip.para2=vchitemref.para2 " & _
                                "and ip.para3=vchitemref.para3 " & _
                                "and ip.para4=vchitemref.para4 " & _
                                "and ip.para5=vchitemref.para5)as recsqty1,"
                SQLItemStr += "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=" & asItemmaster.MasterName2Code(CStr(ReportFilters(0)), eMasterType.Item, Nothing) & " and m.mastertype=6))as sunit "
            ElseIf ReportFilters(8) = "Main" Then
                SQLItemStr += " (select sum(Mainqty) from vchitemref as ip" & _
                            " where ip.itemcode=" & asItemmaster.MasterName2Code(CStr(ReportFilters(0)), eMasterType.Item, Nothing) & " and ip.rectype = " & VchRecdType.Item & ""
                SQLItemStr += "  and ip.dated>=" & FormatDateToText(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & FormatDateToText(CDate(ReportFilters(7)), 0, False) & "  "
                SQLItemStr += "  and ip.mccode=" & asItemmaster.MasterName2Code(CStr(ReportFilters(1)), eMasterType.Machine, Nothing) & " and ip.vchtype<>0  " & _
                                " and ip.method=" & 1 & "  and ip.refcode="
                SQLItemStr += Val(ReportFilters(5)) & " and ip.para1=vchitemref.para1 " & _
                                "and ip.para2=vchitemref.para2 " & _
                                "and ip.para3=vchitemref.para3 " & _
                                "and ip.para4=vchitemref.para4 " & _
                                "and ip.para5=vchitemref.para5)as recqty1,"
                SQLItemStr += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=" & asItemmaster.MasterName2Code(CStr(ReportFilters(0)), eMasterType.Item, Nothing) & " and m.mastertype=6))as unit "
            ElseIf ReportFilters(8) = "Alternate" Then
                SQLItemStr += " (select sum(AltQty) from vchitemref as ip" & _
                            " where ip.itemcode=" & asItemmaster.MasterName2Code(CStr(ReportFilters(0)), eMasterType.Item, Nothing) & " and ip.rectype = " & VchRecdType.Item & ""
                SQLItemStr += "  and ip.dated>=" & FormatDateToText(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & FormatDateToText(CDate(ReportFilters(7)), 0, False) & "  "
                SQLItemStr += "  and ip.mccode=" & asItemmaster.MasterName2Code(CStr(ReportFilters(1)), eMasterType.Machine, Nothing) & " and ip.vchtype<>0  " & _
                                " and ip.method=" & 1 & "  and ip.refcode="
                SQLItemStr += Val(ReportFilters(5)) & " and ip.para1=vchitemref.para1 " & _
                                "and ip.para2=vchitemref.para2 " & _
                                "and ip.para3=vchitemref.para3 " & _
                                "and ip.para4=vchitemref.para4 " & _
                                "and ip.para5=vchitemref.para5)as recqty1,"
                SQLItemStr += "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=" & asItemmaster.MasterName2Code(CStr(ReportFilters(0)), eMasterType.Item, Nothing) & " and m.mastertype=6))as unit "
            ElseIf ReportFilters(8) = "Sub" Then
                SQLItemStr += " (select sum(SubQty) from vchitemref as ip" & _
                            " where ip.itemcode=" & asItemmaster.MasterName2Code(CStr(ReportFilters(0)), eMasterType.Item, Nothing) & " and ip.rectype = " & VchRecdType.Item & " "
                SQLItemStr += "  and ip.dated>=" & FormatDateToText(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & FormatDateToText(CDate(ReportFilters(7)), 0, False) & "  "
                SQLItemStr += "  and ip.mccode=" & asItemmaster.MasterName2Code(CStr(ReportFilters(1)), eMasterType.Machine, Nothing) & " and ip.vchtype<>0  " & _
                                " and ip.method=" & 1 & "  and ip.refcode="
                SQLItemStr += Val(ReportFilters(5)) & " and ip.para1=vchitemref.para1 " & _
                                "and ip.para2=vchitemref.para2 " & _
                                "and ip.para3=vchitemref.para3 " & _
                                "and ip.para4=vchitemref.para4 " & _
                                "and ip.para5=vchitemref.para5)as recqty1,"
                SQLItemStr += "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=" & asItemmaster.MasterName2Code(CStr(ReportFilters(0)), eMasterType.Item, Nothing) & " and m.mastertype=6))as unit "

            End If

            ' recamt sums the amount field over the same record set the quantity sums use. It
            ' feeds the Amount column and the per-unit rate in the loop.
            SQLItemStr += ",(select sum(amount) from vchitemref as ip" & _
                           " where ip.itemcode=" & asItemmaster.MasterName2Code(CStr(ReportFilters(0)), eMasterType.Item, Nothing) & " and ip.rectype = " & VchRecdType.Item & " "
            SQLItemStr += "  and ip.dated>=" & FormatDateToText(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & FormatDateToText(CDate(ReportFilters(7)), 0, False) & "  "
            SQLItemStr += "   and ip.mccode=" & asItemmaster.MasterName2Code(CStr(ReportFilters(1)), eMasterType.Machine, Nothing) & " and ip.vchtype<>0  " & _
                            " and ip.method=" & 1 & "  and ip.refcode="
            SQLItemStr += Val(ReportFilters(5)) & " and ip.para1=vchitemref.para1 " & _
                           "and ip.para2=vchitemref.para2 " & _
                            "and ip.para3=vchitemref.para3 " & _
                            "and ip.para4=vchitemref.para4 " & _
                            "and ip.para5=vchitemref.para5)as recamt"

            ' The outer rows are method 1 item records for the item code, machine code and
            ' reference. From and to dates are both included, because of the >= and <= tests
            ' below.
            SQLItemStr += "  from vchitemref where method=1 and rectype = " & VchRecdType.Item & " and itemcode=" & asItemmaster.MasterName2Code(CStr(ReportFilters(0)), eMasterType.Item, Nothing) & " and mccode=" & asItemmaster.MasterName2Code(CStr(ReportFilters(1)), eMasterType.Machine, Nothing) & " and refcode=" & Val(ReportFilters(5)) & " "

            SQLItemStr += "  and dated>=" & FormatDateToText(CDate(ReportFilters(6)), 0, False) & " and dated<=" & FormatDateToText(CDate(ReportFilters(7)), 0, False) & "  "
            SQLItemStr += " and itemcode = " & asItemmaster.MasterName2Code(CStr(ReportFilters(0)), eMasterType.Item, Nothing) & ""

            If ItemGroupMast.ParameterConfigType = 0 Then
                If ReportFilters(10) <> "" Then
                    tmpcode = asItemmaster.MasterParaName2Code(CStr(ReportFilters(10)), 1, 0, -1)
                    If tmpcode = 0 Then
                        ParaSql &= " and para1 = '" & CStr(ReportFilters(10)) & "'"
                    Else
                        ParaSql &= " and para1 = '@#@#@#" & CStr(tmpcode) & "'"
                    End If
                End If
                If ReportFilters(11) <> "" Then
                    tmpcode = asItemmaster.MasterParaName2Code(CStr(ReportFilters(11)), 2, 0, -1)
                    If tmpcode = 0 Then
                        ParaSql &= " and para2 = '" & CStr(ReportFilters(11)) & "'"
                    Else
                        ParaSql &= " and para2 = '@#@#@#" & CStr(tmpcode) & "'"
                    End If
                End If
                If ReportFilters(12) <> "" Then
                    tmpcode = asItemmaster.MasterParaName2Code(CStr(ReportFilters(12)), 3, 0, -1)
                    If tmpcode = 0 Then
                        ParaSql &= " and para3 = '" & CStr(ReportFilters(12)) & "'"
                    Else
                        ParaSql &= " and para3 = '@#@#@#" & CStr(tmpcode) & "'"
                    End If
                End If
                If ReportFilters(13) <> "" Then
                    tmpcode = asItemmaster.MasterParaName2Code(CStr(ReportFilters(13)), 4, 0, -1)
                    If tmpcode = 0 Then
                        ParaSql &= " and para4 = '" & CStr(ReportFilters(13)) & "'"
                    Else
                        ParaSql &= " and para4 = '@#@#@#" & CStr(tmpcode) & "'"
                    End If
                End If
                If ReportFilters(14) <> "" Then
                    tmpcode = asItemmaster.MasterParaName2Code(CStr(ReportFilters(14)), 5, 0, -1)
                    If tmpcode = 0 Then
                        ParaSql &= " and para5 = '" & CStr(ReportFilters(14)) & "'"
                    Else
                        ParaSql &= " and para5 = '@#@#@#" & CStr(tmpcode) & "'"
                    End If
                End If
            Else
                Dim TmpParaGrpCode As Long = asItemmaster.MasterCode2ParGrpCode(asItemmaster.MasterName2Code(CStr(ReportFilters(0)), eMasterType.Item, 0))
                If ReportFilters(10) <> "" Then
                    tmpcode = asItemmaster.MasterParaName2Code(CStr(ReportFilters(10)), 1, 0, TmpParaGrpCode)
                    If tmpcode = 0 Then
                        ParaSql &= " and para1 = '" & CStr(ReportFilters(10)) & "'"
                    Else
                        ParaSql &= " and para1 = '@#@#@#" & CStr(tmpcode) & "'"
                    End If
                End If
                If ReportFilters(11) <> "" Then
                    tmpcode = asItemmaster.MasterParaName2Code(CStr(ReportFilters(11)), 2, 0, TmpParaGrpCode)
                    If tmpcode = 0 Then
                        ParaSql &= " and para2 = '" & CStr(ReportFilters(11)) & "'"
                    Else
                        ParaSql &= " and para2 = '@#@#@#" & CStr(tmpcode) & "'"
                    End If
                End If
                If ReportFilters(12) <> "" Then
                    tmpcode = asItemmaster.MasterParaName2Code(CStr(ReportFilters(12)), 3, 0, TmpParaGrpCode)
                    If tmpcode = 0 Then
                        ParaSql &= " and para3 = '" & CStr(ReportFilters(12)) & "'"
                    Else
                        ParaSql &= " and para3 = '@#@#@#" & CStr(tmpcode) & "'"
                    End If
                End If
                If ReportFilters(13) <> "" Then
                    tmpcode = asItemmaster.MasterParaName2Code(CStr(ReportFilters(13)), 4, 0, TmpParaGrpCode)
                    If tmpcode = 0 Then
                        ParaSql &= " and para4 = '" & CStr(ReportFilters(13)) & "'"
                    Else
                        ParaSql &= " and para4 = '@#@#@#" & CStr(tmpcode) & "'"
                    End If
                End If
                If ReportFilters(14) <> "" Then
                    tmpcode = asItemmaster.MasterParaName2Code(CStr(ReportFilters(14)), 5, 0, TmpParaGrpCode)
                    If tmpcode = 0 Then
                        ParaSql &= " and para5 = '" & CStr(ReportFilters(14)) & "'"
                    Else
                        ParaSql &= " and para5 = '@#@#@#" & CStr(tmpcode) & "'"
                    End If
                End If
            End If
            ' Grouping on the voucher, date, reference, bin, machine, party and para1 to para5
            ' merges duplicate item records into one list row. The correlated subqueries above
            ' read vchitemref.para1 to para5 from each of these groups.
            SQLItemStr &= " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,partycode,para1,para2,para3,para4,para5) as v"

            ' The second half has the same shape but uses method 2, both in its outer rows and in
            ' every sum. UNION ALL needs both halves to give the same columns in the same order,
            ' and that holds only while both halves take the same ReportFilters(8) branch.
            SQLItemStr &= " union all "
            SQLItemStr &= " select * from(select " & _
                                                  "dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,para1,para2,para3,para4,para5," & _
                                                  "(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11) as mcname," & _
                                                  "(select name from master1 as m where m.code=vchitemref.bincode and m.mastertype=130) as binname," & _
                                                  "partycode,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname," & _
                                                  "(select name from master1 as m where m.code=" & asItemmaster.MasterName2Code(CStr(ReportFilters(0)), eMasterType.Item, Nothing) & ")as Iname,"

            ' The same unit-mode test as in the first half. Adding or renaming a column in one
            ' half means making the same change here, or the union no longer lines up.
            If ReportFilters(8) = "All" Then
                SQLItemStr += " (select sum(Mainqty) from vchitemref as ip" & _
                            " where ip.itemcode=" & asItemmaster.MasterName2Code(CStr(ReportFilters(0)), eMasterType.Item, Nothing) & " and ip.rectype = " & VchRecdType.Item & " "
                SQLItemStr += "  and ip.dated>=" & FormatDateToText(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & FormatDateToText(CDate(ReportFilters(7)), 0, False) & "  "
                SQLItemStr += "  and ip.mccode=" & asItemmaster.MasterName2Code(CStr(ReportFilters(1)), eMasterType.Machine, Nothing) & " and ip.vchtype<>0  " & _
                                " and ip.method=" & 2 & "  and ip.refcode="
                SQLItemStr += Val(ReportFilters(5)) & " and ip.para1=vchitemref.para1 " & _
                                "and ip.para2=vchitemref.para2 " & _
                                "and ip.para3=vchitemref.para3 " & _
                                "and ip.para4=vchitemref.para4 " & _
                                "and ip.para5=vchitemref.para5)as recmqty1,"
                SQLItemStr += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=" & asItemmaster.MasterName2Code(CStr(ReportFilters(0)), eMasterType.Item, Nothing) & " and m.mastertype=6))as munit, "
                SQLItemStr += " (select sum(AltQty) from vchitemref as ip" & _
                           " where ip.itemcode=" & asItemmaster.MasterName2Code(CStr(ReportFilters(0)), eMasterType.Item, Nothing) & " and ip.rectype = " & VchRecdType.Item & " "
                SQLItemStr += "  and ip.dated>=" & FormatDateToText(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & FormatDateToText(CDate(ReportFilters(7)), 0, False) & "  "
                SQLItemStr += "   and ip.mccode=" & asItemmaster.MasterName2Code(CStr(ReportFilters(1)), eMasterType.Machine, Nothing) & " and ip.vchtype<>0  " & _
                                " and ip.method=" & 2 & "  and ip.refcode="
                SQLItemStr += Val(ReportFilters(5)) & " and ip.para1=vchitemref.para1 " & _
                                "and ip.para2=vchitemref.para2 " & _
                                "and ip.para3=vchitemref.para3 " & _
                                "and ip.para4=vchitemref.para4 " & _
                                "and ip.para5=vchitemref.para5)as recaqty1,"
                SQLItemStr += "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=" & asItemmaster.MasterName2Code(CStr(ReportFilters(0)), eMasterType.Item, Nothing) & " and m.mastertype=6))as aunit, "
                SQLItemStr += " (select sum(SubQty) from vchitemref as ip" & _
                            " where ip.itemcode=" & asItemmaster.MasterName2Code(CStr(ReportFilters(0)), eMasterType.Item, Nothing) & " and ip.rectype = " & VchRecdType.Item & ""
                SQLItemStr += "  and ip.dated>=" & FormatDateToText(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & FormatDateToText(CDate(ReportFilters(7)), 0, False) & "  "
                SQLItemStr += "  and ip.mccode=" & asItemmaster.MasterName2Code(CStr(ReportFilters(1)), eMasterType.Machine, Nothing) & " and ip.vchtype<>0  " & _
                                " and ip.method=" & 2 & "  and ip.refcode="
                SQLItemStr += Val(ReportFilters(5)) & " and ip.para1=vchitemref.para1 " & _
                                "and ip.para2=vchitemref.para2 " & _
                                "and ip.para3=vchitemref.para3 " & _
                                "and ip.para4=vchitemref.para4 " & _
                                "and ip.para5=vchitemref.para5)as recsqty1,"
                SQLItemStr += "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=" & asItemmaster.MasterName2Code(CStr(ReportFilters(0)), eMasterType.Item, Nothing) & " and m.mastertype=6))as sunit "
            ElseIf ReportFilters(8) = "Main" Then
                SQLItemStr += " (select sum(Mainqty) from vchitemref as ip" & _
                           " where ip.itemcode=" & asItemmaster.MasterName2Code(CStr(ReportFilters(0)), eMasterType.Item, Nothing) & " and ip.rectype = " & VchRecdType.Item & " "
                SQLItemStr += "  and ip.dated>=" & FormatDateToText(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & FormatDateToText(CDate(ReportFilters(7)), 0, False) & "  "
                SQLItemStr += "  and ip.mccode=" & asItemmaster.MasterName2Code(CStr(ReportFilters(1)), eMasterType.Machine, Nothing) & " and ip.vchtype<>0  " & _
                                " and ip.method=" & 2 & "  and ip.refcode="
                SQLItemStr += Val(ReportFilters(5)) & " and ip.para1=vchitemref.para1 " & _
                                "and ip.para2=vchitemref.para2 " & _
                                "and ip.para3=vchitemref.para3 " & _
                                "and ip.para4=vchitemref.para4 " & _
                                "and ip.para5=vchitemref.para5)as recqty1,"
                SQLItemStr += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=" & asItemmaster.MasterName2Code(CStr(ReportFilters(0)), eMasterType.Item, Nothing) & " and m.mastertype=6))as unit "
            ElseIf ReportFilters(8) = "Alternate" Then
                SQLItemStr += " (select sum(AltQty) from vchitemref as ip" & _
                            " where ip.itemcode=" & asItemmaster.MasterName2Code(CStr(ReportFilters(0)), eMasterType.Item, Nothing) & " and ip.rectype = " & VchRecdType.Item & " "
                SQLItemStr += "  and ip.dated>=" & FormatDateToText(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & FormatDateToText(CDate(ReportFilters(7)), 0, False) & "  "
                SQLItemStr += "  and ip.mccode=" & asItemmaster.MasterName2Code(CStr(ReportFilters(1)), eMasterType.Machine, Nothing) & " and ip.vchtype<>0  " & _
                                " and ip.method=" & 2 & "  and ip.refcode="
                SQLItemStr += Val(ReportFilters(5)) & " and ip.para1=vchitemref.para1 " & _
                                "and ip.para2=vchitemref.para2 " & _
                                "and ip.para3=vchitemref.para3 " & _
                                "and ip.para4=vchitemref.para4 " & _
                                "and ip.para5=vchitemref.para5)as recqty1,"
                SQLItemStr += "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=" & asItemmaster.MasterName2Code(CStr(ReportFilters(0)), eMasterType.Item, Nothing) & " and m.mastertype=6))as unit "

            ElseIf ReportFilters(8) = "Sub" Then
                SQLItemStr += " (select sum(SubQty) from vchitemref as ip" & _
                          " where ip.itemcode=" & asItemmaster.MasterName2Code(CStr(ReportFilters(0)), eMasterType.Item, Nothing) & " and ip.rectype = " & VchRecdType.Item & ""
                SQLItemStr += "  and ip.dated>=" & FormatDateToText(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & FormatDateToText(CDate(ReportFilters(7)), 0, False) & "  "
                SQLItemStr += "   and ip.mccode=" & asItemmaster.MasterName2Code(CStr(ReportFilters(1)), eMasterType.Machine, Nothing) & " and ip.vchtype<>0  " & _
                                " and ip.method=" & 2 & "  and ip.refcode="
                SQLItemStr += Val(ReportFilters(5)) & " and ip.para1=vchitemref.para1 " & _
                                "and ip.para2=vchitemref.para2 " & _
                                "and ip.para3=vchitemref.para3 " & _
                                "and ip.para4=vchitemref.para4 " & _
                                "and ip.para5=vchitemref.para5)as recqty1,"

                SQLItemStr += "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=" & asItemmaster.MasterName2Code(CStr(ReportFilters(0)), eMasterType.Item, Nothing) & " and m.mastertype=6))as unit "
            End If

            SQLItemStr += ",(select sum(amount) from vchitemref as ip" & _
                          " where ip.itemcode=" & asItemmaster.MasterName2Code(CStr(ReportFilters(0)), eMasterType.Item, Nothing) & " and ip.rectype = " & VchRecdType.Item & " "
            SQLItemStr += "  and ip.dated>=" & FormatDateToText(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & FormatDateToText(CDate(ReportFilters(7)), 0, False) & "  "
            SQLItemStr += "   and ip.mccode=" & asItemmaster.MasterName2Code(CStr(ReportFilters(1)), eMasterType.Machine, Nothing) & " and ip.vchtype<>0  " & _
                           " and ip.method=" & 2 & "  and ip.refcode="
            SQLItemStr += Val(ReportFilters(5)) & " and ip.para1=vchitemref.para1 " & _
                          "and ip.para2=vchitemref.para2 " & _
                           "and ip.para3=vchitemref.para3 " & _
                           "and ip.para4=vchitemref.para4 " & _
                           "and ip.para5=vchitemref.para5)as recamt"


            ' Method 2 rows use the same item, machine, reference and date filters as the method 1
            ' rows above.
            SQLItemStr += "  from vchitemref where method=2 and rectype = " & VchRecdType.Item & " and itemcode=" & asItemmaster.MasterName2Code(CStr(ReportFilters(0)), eMasterType.Item, Nothing) & " and mccode=" & asItemmaster.MasterName2Code(CStr(ReportFilters(1)), eMasterType.Machine, Nothing) & " and refcode=" & Val(ReportFilters(5)) & ""

            SQLItemStr += "  and dated>=" & FormatDateToText(CDate(ReportFilters(6)), 0, False) & " and dated<=" & FormatDateToText(CDate(ReportFilters(7)), 0, False) & "  "
            SQLItemStr += " and itemcode = " & asItemmaster.MasterName2Code(CStr(ReportFilters(0)), eMasterType.Item, Nothing) & ""

            If ItemGroupMast.ParameterConfigType = 0 Then
                If ReportFilters(10) <> "" Then
                    tmpcode = asItemmaster.MasterParaName2Code(CStr(ReportFilters(10)), 1, 0, -1)
                    If tmpcode = 0 Then
                        ParaSql &= " and para1 = '" & CStr(ReportFilters(10)) & "'"
                    Else
                        ParaSql &= " and para1 = '@#@#@#" & CStr(tmpcode) & "'"
                    End If
                End If
                If ReportFilters(11) <> "" Then
                    tmpcode = asItemmaster.MasterParaName2Code(CStr(ReportFilters(11)), 2, 0, -1)
                    If tmpcode = 0 Then
                        ParaSql &= " and para2 = '" & CStr(ReportFilters(11)) & "'"
                    Else
                        ParaSql &= " and para2 = '@#@#@#" & CStr(tmpcode) & "'"
                    End If
                End If
                If ReportFilters(12) <> "" Then
                    tmpcode = asItemmaster.MasterParaName2Code(CStr(ReportFilters(12)), 3, 0, -1)
                    If tmpcode = 0 Then
                        ParaSql &= " and para3 = '" & CStr(ReportFilters(12)) & "'"
                    Else
                        ParaSql &= " and para3 = '@#@#@#" & CStr(tmpcode) & "'"
                    End If
                End If
                If ReportFilters(13) <> "" Then
                    tmpcode = asItemmaster.MasterParaName2Code(CStr(ReportFilters(13)), 4, 0, -1)
                    If tmpcode = 0 Then
                        ParaSql &= " and para4 = '" & CStr(ReportFilters(13)) & "'"
                    Else
                        ParaSql &= " and para4 = '@#@#@#" & CStr(tmpcode) & "'"
                    End If
                End If
                If ReportFilters(14) <> "" Then
                    tmpcode = asItemmaster.MasterParaName2Code(CStr(ReportFilters(14)), 5, 0, -1)
                    If tmpcode = 0 Then
                        ParaSql &= " and para5 = '" & CStr(ReportFilters(14)) & "'"
                    Else
                        ParaSql &= " and para5 = '@#@#@#" & CStr(tmpcode) & "'"
                    End If
                End If
            Else
                Dim TmpParaGrpCode As Long = asItemmaster.MasterCode2ParGrpCode(asItemmaster.MasterName2Code(CStr(ReportFilters(0)), eMasterType.Item, Nothing))
                If ReportFilters(10) <> "" Then
                    tmpcode = asItemmaster.MasterParaName2Code(CStr(ReportFilters(10)), 1, 0, TmpParaGrpCode)
                    If tmpcode = 0 Then
                        ParaSql &= " and para1 = '" & CStr(ReportFilters(10)) & "'"
                    Else
                        ParaSql &= " and para1 = '@#@#@#" & CStr(tmpcode) & "'"
                    End If
                End If
                If ReportFilters(11) <> "" Then
                    tmpcode = asItemmaster.MasterParaName2Code(CStr(ReportFilters(11)), 2, 0, TmpParaGrpCode)
                    If tmpcode = 0 Then
                        ParaSql &= " and para2 = '" & CStr(ReportFilters(11)) & "'"
                    Else
                        ParaSql &= " and para2 = '@#@#@#" & CStr(tmpcode) & "'"
                    End If
                End If
                If ReportFilters(12) <> "" Then
                    tmpcode = asItemmaster.MasterParaName2Code(CStr(ReportFilters(12)), 3, 0, TmpParaGrpCode)
                    If tmpcode = 0 Then
                        ParaSql &= " and para3 = '" & CStr(ReportFilters(12)) & "'"
                    Else
                        ParaSql &= " and para3 = '@#@#@#" & CStr(tmpcode) & "'"
                    End If
                End If
                If ReportFilters(13) <> "" Then
                    tmpcode = asItemmaster.MasterParaName2Code(CStr(ReportFilters(13)), 4, 0, TmpParaGrpCode)
                    If tmpcode = 0 Then
                        ParaSql &= " and para4 = '" & CStr(ReportFilters(13)) & "'"
                    Else
                        ParaSql &= " and para4 = '@#@#@#" & CStr(tmpcode) & "'"
                    End If
                End If
                If ReportFilters(14) <> "" Then
                    tmpcode = asItemmaster.MasterParaName2Code(CStr(ReportFilters(14)), 5, 0, TmpParaGrpCode)
                    If tmpcode = 0 Then
                        ParaSql &= " and para5 = '" & CStr(ReportFilters(14)) & "'"
                    Else
                        ParaSql &= " and para5 = '@#@#@#" & CStr(tmpcode) & "'"
                    End If
                End If
            End If
            ' The ORDER BY applies to the whole union. Iname and refcode are fixed for every row,
            ' so rows from the two methods end up mixed and sorted by date.
            SQLItemStr &= " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,partycode,para1,para2,para3,para4,para5) as v order by Iname,refcode,dated"

            rs = New ADODB.Recordset
            ' The query runs only once, after both halves have been fully built. Every value the
            ' loop reads comes from this recordset.
            rs = QueryExecutor.RunSqlQueryReturn(SQLItemStr, 1)
            Dim Counter As Integer
            Counter = 1
            TmpPara2Code = -1 : TmpParaCode = -1
            ' One list item is built per result row. An empty result adds no rows, but the list
            ' settings at the end are still applied.
            While Not rs.EOF = True
                ' reportAbort is tested before any row is read. If it is already True when this
                ' call starts, no rows load at all, so the caller has to clear it first.
                If reportAbort Then Exit While
                ' Progress is Counter / RecordCount * 100, rounded by CInt to the nearest even
                ' number on a tie. For example, row 1 of 8 gives 12.5, which shows as 12, and row
                ' 8 of 8 gives 100.
                PrgressBar.Value = CInt((Counter / rs.RecordCount) * 100)
                Counter = Counter + 1

                ' The buffer is shared by all rows. Clearing indexes 0 to 15 covers every column
                ' of both layouts, so a cell this row skips, such as Remarks, never keeps a value
                ' from the previous row.
                DummyPrintStr(0) = ""
                DummyPrintStr(1) = ""
                DummyPrintStr(2) = ""
                DummyPrintStr(3) = ""
                DummyPrintStr(4) = ""
                DummyPrintStr(5) = ""
                DummyPrintStr(6) = ""
                DummyPrintStr(7) = ""
                DummyPrintStr(8) = ""
                DummyPrintStr(9) = ""
                DummyPrintStr(10) = ""
                DummyPrintStr(11) = ""
                DummyPrintStr(12) = ""
                DummyPrintStr(13) = ""
                DummyPrintStr(14) = ""
                DummyPrintStr(15) = ""

                ' Because i is declared with an initializer inside the loop, it goes back to 0 on
                ' each pass. Cell indexes therefore start again at the Date column for every row.
                Dim i As Integer = 0
                If Comp_CompanyDateType = DTypeAD Then
                    DummyPrintStr(i) = GetEnglishDate(CDate(rs.Fields("dated").Value))

                Else
                    DummyPrintStr(i) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                End If
                i = i + 1
                DummyPrintStr(i) = Trim(CStr(rs.Fields("vchno").Value))
                i = i + 1
                ' The numeric voucher type is shown as its short name, and the same raw number
                ' goes into the tag further down.
                DummyPrintStr(i) = asItemmaster.Vchtype2ShortName(CLng(rs.Fields("vchtype").Value))
                i = i + 1
                DummyPrintStr(i) = CStr(rs.Fields("Iname").Value)
                i = i + 1
                ' This matches the "All" column layout from the header step. Each unit block
                ' writes its unit name, then its ordered cell, then its adjusted cell, and i moves
                ' on by three.
                If ReportFilters(8) = "All" Then
                    DummyPrintStr(i) = CStr(rs.Fields("munit").Value)
                    i = i + 1
                    ' The sign of the sum picks exactly one of the block's two quantity cells.
                    ' Zero or more fills the ordered cell and blanks the adjusted one. A negative
                    ' sum does the reverse.
                    If rs.Fields("recmqty1").Value >= 0 Then
                        ' The per-unit rate is recamt divided by the quantity sum. For example, an
                        ' amount of 500 over 20 gives 25.
                        DueConvAvgPurchRate = rs.Fields("recamt").Value / rs.Fields("recmqty1").Value

                        DummyPrintStr(i) = FormatDecimal(CDbl(rs.Fields("recmqty1").Value), 2)

                        ' Footer totals use the same indexes as the list columns. A blank slot is
                        ' set to 0 first, because Trim returns an empty string for Nothing, and
                        ' then the row's value is added.
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("recmqty1").Value), 2)
                        i = i + 1
                    Else
                        DummyPrintStr(i) = ""
                        i = i + 1
                    End If
                    ' A negative sum is shown and added to the footer as its size. For example,
                    ' -3.5 puts 3.5 in the adjusted cell and adds 3.5 to that column's footer.
                    If rs.Fields("recmqty1").Value < 0 Then
                        DummyPrintStr(i) = FormatDecimal(CDbl(rs.Fields("recmqty1").Value * -1), 2)

                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("recmqty1").Value * -1), 2)
                        i = i + 1
                    Else
                        DummyPrintStr(i) = ""
                        i = i + 1
                    End If
                    ' The alternate block starts right after the main block: unit at index 7,
                    ' ordered at 8 and adjusted at 9.
                    DummyPrintStr(i) = CStr(rs.Fields("aunit").Value)
                    i = i + 1
                    If rs.Fields("recaqty1").Value >= 0 Then
                        AltConvAvgPurchRate = rs.Fields("recamt").Value / rs.Fields("recaqty1").Value

                        DummyPrintStr(i) = FormatDecimal(CDbl(rs.Fields("recaqty1").Value), 2)

                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("recaqty1").Value), 2)
                        i = i + 1
                    Else
                        DummyPrintStr(i) = ""
                        i = i + 1
                    End If
                    If rs.Fields("recaqty1").Value < 0 Then
                        DummyPrintStr(i) = FormatDecimal(CDbl(rs.Fields("recaqty1").Value * -1), 2)

                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("recaqty1").Value * -1), 2)
                        i = i + 1
                    Else
                        DummyPrintStr(i) = ""
                        i = i + 1
                    End If

                    ' The sub block fills indexes 10, 11 and 12. After this, i is 13, ready for
                    ' the Amount column.
                    DummyPrintStr(i) = CStr(rs.Fields("sunit").Value)
                    i = i + 1
                    If rs.Fields("recsqty1").Value >= 0 Then
                        subConvAvgPurchRate = rs.Fields("recamt").Value / rs.Fields("recsqty1").Value

                        DummyPrintStr(i) = FormatDecimal(CDbl(rs.Fields("recsqty1").Value), 2)

                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("recsqty1").Value), 2)
                        i = i + 1
                    Else
                        DummyPrintStr(i) = ""
                        i = i + 1
                    End If
                    If rs.Fields("recsqty1").Value < 0 Then
                        DummyPrintStr(i) = FormatDecimal(CDbl(rs.Fields("recsqty1").Value * -1), 2)

                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("recsqty1").Value * -1), 2)
                        i = i + 1
                    Else
                        DummyPrintStr(i) = ""
                        i = i + 1
                    End If

                Else
                    ' In single-unit mode the block fills indexes 4, 5 and 6 from unit and
                    ' recqty1, so the next free index is 7.
                    DummyPrintStr(i) = CStr(rs.Fields("unit").Value)
                    i = i + 1
                    If rs.Fields("recqty1").Value >= 0 Then
                        ' DueConvAvgPurchRate is declared outside the loop, so it keeps its last
                        ' value from row to row. It is reset to 0 only once, before the loop
                        ' starts.
                        DueConvAvgPurchRate = rs.Fields("recamt").Value / rs.Fields("recqty1").Value

                        DummyPrintStr(i) = FormatDecimal(CDbl(rs.Fields("recqty1").Value), 2)

                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("recqty1").Value), 2)
                        i = i + 1
                    Else
                        DummyPrintStr(i) = ""
                        i = i + 1
                    End If
                    ' The ordered cell and the adjusted cell are tested separately, but the two
                    ' tests are exact opposites, so each row fills exactly one of them.
                    If rs.Fields("recqty1").Value < 0 Then
                        DummyPrintStr(i) = FormatDecimal(CDbl(rs.Fields("recqty1").Value * -1), 2)

                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("recqty1").Value * -1), 2)
                        i = i + 1
                    Else
                        DummyPrintStr(i) = ""
                        i = i + 1
                    End If
                End If

                ' A non-negative quantity shows recamt as it is. A negative quantity shows the
                ' held rate times the quantity's size. For example, if an earlier row gave a rate
                ' of 25 and this row has -4, the cell shows 100. If no earlier row set a rate, it
                ' shows 0. Either way the value is added to the footer at the same index.
                If ReportFilters(9) = "Y" Then
                    If rs.Fields("recqty1").Value < 0 Then
                        DummyPrintStr(i) = FormatDecimal(CDbl(DueConvAvgPurchRate * (rs.Fields("recqty1").Value * -1)), 2)

                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(DueConvAvgPurchRate * (rs.Fields("recqty1").Value * -1)), 2)
                        i = i + 1
                    Else
                        DummyPrintStr(i) = FormatDecimal(CDbl(rs.Fields("recamt").Value), 2)

                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("recamt").Value), 2)
                        i = i + 1
                    End If
                End If

                ' Cells past the last column are blank or unset. They do not add any visible
                ' columns.
                mItem = New ListViewItem(DummyPrintStr)
                ' The tag is built the same way as in the rent-out report: voucher code, series
                ' and voucher type, each followed by a semicolon. Code that opens a voucher from a
                ' list row depends on this order.
                mItem.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("series").Value & ";" & rs.Fields("vchtype").Value & ";"
                MastList.Items.Add(mItem)
                rs.MoveNext()
            End While
        End If
        ' These settings run on both the abort path and the load path. reportAbort is left raised
        ' once the load has ended.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
