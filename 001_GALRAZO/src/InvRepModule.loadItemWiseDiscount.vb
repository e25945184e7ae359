' Builds the item wise discount report in a ListView. It resets the list and header labels, writes
' the date, party and item filters into the headers, then assembles one grouped SQL query over
' tran2 from the branch, voucher type, date, party and item filters held in ReportFilters and
' AppGlobals. Each recordset row becomes a list row of quantity, the v22 to v26 discount pattern,
' an effective discount percent, gross amount and discount amount, while columns 4 to 8 are summed
' into Throw_Total_Footer and passed to Add_Grid_Footer_EditMode. The ReportReload and
' RefreshReport pair lets a repeat call skip the rebuild, and DiscountPercent supplies the percent
' with a guard against a zero base.
Imports ADODB
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.Math

Partial Public Class InvRepModule

    ''' <summary>
    ''' ReportFilters is read by position: 0 and 1 are the from and to dates, 2 to 4 the item mode,
    ''' group and name or category, and 5 to 7 the party mode, group and name or category.
    ''' Throw_Total_Footer needs at least nine elements, because indexes 4 to 8 hold running totals
    ''' as strings.
    ''' </summary>
    Public Sub loadItemWiseDiscount(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Const NEPALI As String = CompanyDateTypeAD
        ' When RefreshReport is ticked and an earlier call has already set ReportReload, nothing
        ' is reloaded. Only the abort flags are set and the progress bar hidden, so the existing
        ' rows stay in the list.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False : Application.DoEvents()
        Else
            ' Marks the report as loaded, so the next call with RefreshReport ticked takes the
            ' skip branch above.
            ReportReload = True
            LableHading.Text = "Item Wise Discount"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            Call Re_Initialise_Labels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Dim CommanStr As String = ""
            ' The branch filter narrows rows by seriescode, and the helper's output is spliced
            ' directly inside the in list. Its second argument is False for a single branch and
            ' True for a branch group. With ReportBranchName ALL, or a group mode other than ONE
            ' or GROUP, CommanStr stays empty.
            If AppGlobals.ReportBranchName <> "ALL" Then
                If AppGlobals.ReportBranchGroup = "ONE" Then
                    CommanStr = CommanStr + " and seriescode in (" & ConnectionString_ForSelectedBranch_READONLY(AppGlobals.ReportBranchName, False) & " ) "
                ElseIf AppGlobals.ReportBranchGroup = "GROUP" Then
                    CommanStr = CommanStr + " and seriescode in (" & ConnectionString_ForSelectedBranch_READONLY(AppGlobals.ReportBranchName, True) & " ) "
                End If
            End If

            ' Nine columns are added, so each list row uses TempStr indexes 0 to 8. The footer
            ' totals use the same indexes, starting at 4 for Qty.
            MastList.Columns.Add("Vch. Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("@Discount", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Effective Discount", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount Before Discount", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Discount Amount", 120, HorizontalAlignment.Right)


            Call Resize_ListView(MastList)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' The date range heading is converted to BS through Convert_AD_2_BS when the company
            ' date type matches NEPALI, and is otherwise shown as dd-MM-yyyy. A mode not listed in
            ' the party or item chains below leaves that label unchanged.
            If AppGlobals.Comp_CompanyDateType = NEPALI Then
                Lbl_Header2.Text = "From : " & Convert_AD_2_BS(CDate(ReportFilters.Item(0))) & " To : " & Convert_AD_2_BS(CDate(ReportFilters.Item(1)))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters.Item(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy")
            End If
            If ReportFilters.Item(5) = "ONE" Then
                Lbl_Header5.Text = "Party Name : " & ReportFilters.Item(7)
            ElseIf ReportFilters.Item(5) = "GROUP" Then
                Lbl_Header5.Text = "Party Group : " & ReportFilters.Item(6)
            ElseIf ReportFilters.Item(5) = "ALL" Then
                Lbl_Header5.Text = "All Parties"
            ElseIf ReportFilters.Item(5) = "SELECTED" Then
                Lbl_Header5.Text = "Party Selected : " & AppGlobals.TempSelectedAccount
            ElseIf ReportFilters.Item(5) = "CATEGORY" Then
                Lbl_Header5.Text = "Party Category : " & ReportFilters.Item(7)
            End If
            If ReportFilters.Item(2) = "ONE" Then
                Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(4)
            ElseIf ReportFilters.Item(2) = "GROUP" Then
                Lbl_Header4.Text = "Item Group : " & ReportFilters.Item(3)
            ElseIf ReportFilters.Item(2) = "ALL" Then
                Lbl_Header4.Text = "All Items"
            ElseIf ReportFilters.Item(2) = "SELECTED" Then
                Lbl_Header4.Text = "Item Selected : " & AppGlobals.TempSelectedItem
            ElseIf ReportFilters.Item(2) = "CATEGORY" Then
                Lbl_Header4.Text = "Item Category : " & ReportFilters.Item(4)
            End If
            ' TempStr has eleven slots, but only 0 to 8 are filled for each row. Slots 0 to 4 are
            ' cleared at the top of each loop pass.
            Dim TempStr(10) As String
            Call CREATE_LISTVIEW_SELECTED_COLUMNS("ItemWiseDiscount", MastList)
            Dim s As String
            ' The two exclusion lists differ only in vchtype 39, which stays in the report when
            ' EnableJobWorkOut_JobTranfQty is on.
            If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
                s = " vchtype not in(12,13,26,27,30,31,32,2,9,36)"
            Else
                s = " vchtype not in(12,13,26,27,30,31,32,39,2,9,36) "
            End If

            Dim IDiscAmt As Double = 0
            Dim IVcode As Long = -1
            Dim IvcodePrior As Long = -1
            ' price is the quantity-weighted average of v2, so price times qty gives back
            ' sum(v2*v145). For v2 of 10 on qty 2 and 16 on qty 1, price is 36/3 = 12 and the
            ' gross is 36. When the qty sum is zero, price falls back to sum(v2), but the gross
            ' then comes to 0. disamt sums discountamount1 over the whole voucher, so every
            ' grouped row of one voucher carries the same discount figure.
            Dim tmp3qry As String = "select vchno,vchcode,dated,seriescode,vchtype,v22,v23,v24,v25,v26,sum(v145) as qty,sum(v151) as amt,iif(sum(v145)=0, sum(v2), sum(v2*v145)/sum(v145)) as price, (select sum(discountamount1) from DiscountMarkup where DiscountMarkup.vchcode = m1.vchcode) as disamt ,mastercode1,v80 as partycode, "
            tmp3qry = tmp3qry & " (select name from master1 as m where m.code=m1.mastercode1 and m.mastertype=6) as iname,"
            ' pname is the master1 name whose code appears as v1 in the voucher's tran1 rows. It
            ' can come back null, and the loop then leaves the party blank.
            tmp3qry = tmp3qry & " (select name from master1 as mt where mt.code in (select v1 from tran1 where vchcode=m1.vchcode) ) as pname"
            ' In SQL, AND binds tighter than OR. The excluded vouchers are therefore those with
            ' tran1 rows that have adjrectype 25 or 8 together with vchtype 9 or 2, plus any
            ' voucher in the listed series codes. Only trantype 1 rows within the inclusive from
            ' and to dates pass.
            tmp3qry = tmp3qry & "  from tran2 as m1 where " & s & " " & CommanStr & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) "
            tmp3qry = tmp3qry & "   and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and m1.trantype=1 "
            tmp3qry = tmp3qry & "  and m1.dated>=" & FromDateForDB(CDate(ReportFilters.Item(0)), 0, False) & " and m1.dated<=" & FromDateForDB(CDate(ReportFilters.Item(1)), 0, False)

            ' Party filters work through tran1.v1 of the voucher, so a voucher qualifies when any
            ' of its tran1 rows names a matching party. ALL adds no condition. For GROUP, a
            ' literal -1 is appended as the last element of the converted group list.
            If ReportFilters.Item(5) = "ONE" Then
                tmp3qry = tmp3qry & "     and  m1.vchcode in (select vchcode from tran1 as t where t.v1=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(7)), 2, 0) & ") "
            ElseIf ReportFilters.Item(5) = "GROUP" Then
                tmp3qry = tmp3qry & "  and m1.vchcode in (select vchcode from tran1 as t where t.v1 in (select code from master1 where mastertype=2 and parentgrp in (" & ConvertStringToModuleLevelAdv(CStr(ReportFilters.Item(6)), False) & "-1))) "
            ElseIf ReportFilters.Item(5) = "ALL" Then
                tmp3qry = tmp3qry & ""
            ElseIf ReportFilters.Item(5) = "SELECTED" Then
                tmp3qry = tmp3qry & "  and m1.vchcode in (select vchcode from tran1 as t where t.v1 in (" & AppGlobals.TempSelectedAccount & " )) "
            ElseIf ReportFilters.Item(5) = "CATEGORY" Then
                tmp3qry = tmp3qry & "  and m1.vchcode in (select vchcode from tran1 as t where t.v1 in (select mastercode from mastercategory where catecode = " & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(7)), 101, 0) & ")) "
            End If

            ' Item filters test mastercode1 directly. ONE matches the item by name or alias and
            ' doubles single quotes, so a name such as Men's Shirt stays inside the SQL literal.
            ' SELECTED splices the AppGlobals code list as it stands, the same way as the party
            ' SELECTED case.
            If ReportFilters.Item(2) = "ONE" Then
                tmp3qry = tmp3qry & " and m1.mastercode1 in (select code from master1 where  mastertype=6  and (name='" & Replace(CStr(ReportFilters.Item(4)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters.Item(4)), "'", "''") & "') ) "
            ElseIf ReportFilters.Item(2) = "GROUP" Then
                tmp3qry = tmp3qry & " and m1.mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & ConvertStockGroupToItem(CStr(ReportFilters.Item(3))) & "-1)) "
            ElseIf ReportFilters.Item(2) = "ALL" Then
                tmp3qry = tmp3qry & ""
            ElseIf ReportFilters.Item(2) = "SELECTED" Then
                tmp3qry = tmp3qry & " and m1.mastercode1 in (" & AppGlobals.TempSelectedItem & ") "
            ElseIf ReportFilters.Item(2) = "CATEGORY" Then
                tmp3qry = tmp3qry & " and m1.mastercode1 in (select mastercode from mastercategory where  catecode = " & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(4)), 121, 0) & ")"
            End If
            ' Grouping by voucher, series, date, type, the five discount fields, party and item
            ' means one row per distinct item and discount scheme within a voucher. Qty and amount
            ' are summed across that group, and price is the qty-weighted average.
            tmp3qry = tmp3qry & " group by vchno,vchcode,seriescode,dated,vchtype,v22,v23,v24,v25,v26,v80,mastercode1"
            Dim RES As ADODB.Recordset = New ADODB.Recordset
            RES = AppGlobals.RunSqlQueryReturn(tmp3qry, 1)
            Dim totaldiscamt As Double = 0
            Dim finaldiscAmt As Double = 0
            ' BeginUpdate suspends redrawing while the rows are added. It is paired with the
            ' EndUpdate after the branch.
            MastList.BeginUpdate()
            Dim cntr As Integer = 0
            ' Each recordset row yields one list row. IvcodePrior starts at -1, so the first row
            ' always takes the full branch.
            Do While RES.EOF = False
                TempStr(0) = ""
                TempStr(1) = ""
                TempStr(2) = ""
                TempStr(3) = ""
                TempStr(4) = ""

                ' A voucher with no DiscountMarkup rows gives a null disamt, which is treated as
                ' 0. Its effective discount then shows 0%.
                IDiscAmt = 0
                If IsDBNull(RES!disamt.Value) = False Then
                    IDiscAmt = RES!disamt.Value
                End If
                ' A row whose vchcode differs from the previous row shows the date, voucher number
                ' and party. A following row of the same voucher shows only the item and figures,
                ' so a voucher reads as one block when its rows arrive together.
                If IvcodePrior <> RES!vchcode.Value Then
                    If AppGlobals.Comp_CompanyDateType = NEPALI Then
                        TempStr(0) = Convert_AD_2_BS(CDate(RES!dated.Value))
                    Else
                        TempStr(0) = Format(RES!dated.Value, "dd-MM-yyyy")
                    End If
                    TempStr(1) = Trim(RES!vchno.Value)
                    If IsDBNull(RES!pname.Value) = False Then
                        TempStr(2) = RES!pname.Value
                    End If
                    If IsDBNull(RES!iname.Value) = False Then
                        TempStr(3) = RES!iname.Value
                    End If
                    cntr = 4
                    ' Negative quantities are shown and totalled as positive: a qty of -5 displays
                    ' as 5 and adds 5 to Throw_Total_Footer(4). A blank footer slot is seeded with
                    ' 0 first, because CDbl of an empty string throws.
                    If RES!qty.Value < 0 Then
                        TempStr(cntr) = Get_Rounded_Qty(RES!qty.Value * -1, InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(cntr))) = 0 Then
                            Throw_Total_Footer(cntr) = 0
                        End If
                        Throw_Total_Footer(cntr) = Get_Rounded_Value_With_Refondment_check(CDbl(Throw_Total_Footer(cntr)) + CDbl(RES!qty.Value * -1), InventorySettings.QtyDecimal)
                        cntr = cntr + 1
                    Else
                        TempStr(cntr) = Get_Rounded_Qty(RES!qty.Value, InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(cntr))) = 0 Then
                            Throw_Total_Footer(cntr) = 0
                        End If
                        Throw_Total_Footer(cntr) = Get_Rounded_Value_With_Refondment_check(CDbl(Throw_Total_Footer(cntr)) + CDbl(RES!qty.Value), InventorySettings.QtyDecimal)
                        cntr = cntr + 1
                    End If
                    ' The @Discount column joins v22 to v26 with plus signs without rounding, for
                    ' example 10+5+0+0+0.
                    TempStr(cntr) = RES!v22.Value & "+" & RES!v23.Value & "+" & RES!v24.Value & "+" & RES!v25.Value & "+" & RES!v26.Value
                    cntr = cntr + 1


                    ' The effective discount is the voucher discount divided by the row's gross.
                    ' With disamt 50, price 100 and qty -5, the gross is (100 * -5) * -1 = 500 and
                    ' the column shows 10%. Footer slot 6 adds these percentages row by row.
                    If RES!qty.Value < 0 Then
                        TempStr(cntr) = Get_Rounded_Value_With_Refondment_check(DiscountPercent(IDiscAmt, (RES!price.Value * RES!qty.Value) * -1), DefaultInfoSettings.CurrencyDecimalPlace) & "%"
                        If Len(Trim(Throw_Total_Footer(cntr))) = 0 Then
                            Throw_Total_Footer(cntr) = 0
                        End If

                        Throw_Total_Footer(cntr) = Get_Rounded_Value_With_Refondment_check(CDbl(Throw_Total_Footer(cntr)) + DiscountPercent(IDiscAmt, (RES!price.Value * RES!qty.Value) * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                        cntr = cntr + 1
                    Else
                        TempStr(cntr) = Get_Rounded_Value_With_Refondment_check(DiscountPercent(IDiscAmt, RES!price.Value * RES!qty.Value), DefaultInfoSettings.CurrencyDecimalPlace) & "%"
                        If Len(Trim(Throw_Total_Footer(cntr))) = 0 Then
                            Throw_Total_Footer(cntr) = 0
                        End If

                        Throw_Total_Footer(cntr) = Get_Rounded_Value_With_Refondment_check(CDbl(Throw_Total_Footer(cntr)) + DiscountPercent(IDiscAmt, RES!price.Value * RES!qty.Value), DefaultInfoSettings.CurrencyDecimalPlace)
                        cntr = cntr + 1
                    End If

                    If RES!qty.Value < 0 Then
                        ' The gross amount is price times qty for the grouped row, which is
                        ' sum(v2*v145), made positive when qty is negative.
                        TempStr(cntr) = Get_Rounded_Value_With_Refondment_check((RES!price.Value * RES!qty.Value) * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(cntr))) = 0 Then
                            Throw_Total_Footer(cntr) = 0
                        End If
                        Throw_Total_Footer(cntr) = Get_Rounded_Value_With_Refondment_check(CDbl(Throw_Total_Footer(cntr)) + CDbl((RES!price.Value * RES!qty.Value) * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                        cntr = cntr + 1
                    Else
                        TempStr(cntr) = Get_Rounded_Value_With_Refondment_check((RES!price.Value * RES!qty.Value), DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(cntr))) = 0 Then
                            Throw_Total_Footer(cntr) = 0
                        End If
                        Throw_Total_Footer(cntr) = Get_Rounded_Value_With_Refondment_check(CDbl(Throw_Total_Footer(cntr)) + CDbl(RES!price.Value * RES!qty.Value), DefaultInfoSettings.CurrencyDecimalPlace)
                        cntr = cntr + 1
                    End If


                    ' The discount amount is rounded only for display and for each step of the
                    ' running total. The total is re-rounded to the currency decimal places after
                    ' every addition.
                    TempStr(cntr) = Get_Rounded_Value_With_Refondment_check(IDiscAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(cntr))) = 0 Then
                        Throw_Total_Footer(cntr) = 0
                    End If
                    Throw_Total_Footer(cntr) = Get_Rounded_Value_With_Refondment_check(CDbl(Throw_Total_Footer(cntr)) + CDbl(IDiscAmt), DefaultInfoSettings.CurrencyDecimalPlace)
                    cntr = cntr + 1

                Else
                    ' Continuation rows of the same voucher blank the first three columns but
                    ' compute columns 4 to 8 exactly as the first row does. The voucher-level
                    ' discount is therefore added to the footer once for each of its rows.
                    TempStr(0) = ""
                    TempStr(1) = ""
                    TempStr(2) = ""
                    If IsDBNull(RES!iname.Value) = False Then
                        TempStr(3) = RES!iname.Value
                    End If
                    cntr = 4

                    If RES!qty.Value < 0 Then
                        TempStr(cntr) = Get_Rounded_Qty(RES!qty.Value * -1, InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(cntr))) = 0 Then
                            Throw_Total_Footer(cntr) = 0
                        End If
                        Throw_Total_Footer(cntr) = Get_Rounded_Value_With_Refondment_check(CDbl(Throw_Total_Footer(cntr)) + CDbl(RES!qty.Value * -1), InventorySettings.QtyDecimal)
                        cntr = cntr + 1
                    Else
                        TempStr(cntr) = Get_Rounded_Qty(RES!qty.Value, InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(cntr))) = 0 Then
                            Throw_Total_Footer(cntr) = 0
                        End If
                        Throw_Total_Footer(cntr) = Get_Rounded_Value_With_Refondment_check(CDbl(Throw_Total_Footer(cntr)) + CDbl(RES!qty.Value), InventorySettings.QtyDecimal)
                        cntr = cntr + 1
                    End If

                    TempStr(cntr) = RES!v22.Value & "+" & RES!v23.Value & "+" & RES!v24.Value & "+" & RES!v25.Value & "+" & RES!v26.Value
                    cntr = cntr + 1

                    If RES!qty.Value < 0 Then
                        TempStr(cntr) = Get_Rounded_Value_With_Refondment_check(DiscountPercent(IDiscAmt, (RES!price.Value * RES!qty.Value) * -1), DefaultInfoSettings.CurrencyDecimalPlace) & "%"
                        If Len(Trim(Throw_Total_Footer(cntr))) = 0 Then
                            Throw_Total_Footer(cntr) = 0
                        End If
                        Throw_Total_Footer(cntr) = Get_Rounded_Value_With_Refondment_check(CDbl(Throw_Total_Footer(cntr)) + DiscountPercent(IDiscAmt, (RES!price.Value * RES!qty.Value) * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                        cntr = cntr + 1
                    Else
                        TempStr(cntr) = Get_Rounded_Value_With_Refondment_check(DiscountPercent(IDiscAmt, RES!price.Value * RES!qty.Value), DefaultInfoSettings.CurrencyDecimalPlace) & "%"
                        If Len(Trim(Throw_Total_Footer(cntr))) = 0 Then
                            Throw_Total_Footer(cntr) = 0
                        End If
                        Throw_Total_Footer(cntr) = Get_Rounded_Value_With_Refondment_check(CDbl(Throw_Total_Footer(cntr)) + DiscountPercent(IDiscAmt, RES!price.Value * RES!qty.Value), DefaultInfoSettings.CurrencyDecimalPlace)
                        cntr = cntr + 1
                    End If

                    If RES!qty.Value < 0 Then
                        TempStr(cntr) = Get_Rounded_Value_With_Refondment_check((RES!price.Value * RES!qty.Value) * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(cntr))) = 0 Then
                            Throw_Total_Footer(cntr) = 0
                        End If
                        Throw_Total_Footer(cntr) = Get_Rounded_Value_With_Refondment_check(CDbl(Throw_Total_Footer(cntr)) + CDbl((RES!price.Value * RES!qty.Value) * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                        cntr = cntr + 1
                    Else
                        TempStr(cntr) = Get_Rounded_Value_With_Refondment_check((RES!price.Value * RES!qty.Value), DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(cntr))) = 0 Then
                            Throw_Total_Footer(cntr) = 0
                        End If
                        Throw_Total_Footer(cntr) = Get_Rounded_Value_With_Refondment_check(CDbl(Throw_Total_Footer(cntr)) + CDbl(RES!price.Value * RES!qty.Value), DefaultInfoSettings.CurrencyDecimalPlace)
                        cntr = cntr + 1
                    End If


                    TempStr(cntr) = Get_Rounded_Value_With_Refondment_check(IDiscAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(cntr))) = 0 Then
                        Throw_Total_Footer(cntr) = 0
                    End If
                    Throw_Total_Footer(cntr) = Get_Rounded_Value_With_Refondment_check(CDbl(Throw_Total_Footer(cntr)) + CDbl(IDiscAmt), DefaultInfoSettings.CurrencyDecimalPlace)
                    cntr = cntr + 1

                End If


                Call AddItemToListBox(MastList, TempStr, CLng(RES!Vchcode.Value), 1, 1, 1, CLng(RES!seriescode.Value))
                Dim LI As ListViewItem = New ListViewItem(TempStr)
                ' The tag stores vchcode, seriescode and vchtype separated by semicolons, with a
                ' trailing semicolon, for example 1520;12;5;.
                LI.Tag = RES!vchcode.Value & ";" & RES!seriescode.Value & ";" & RES!vchtype.Value & ";"
                MastList.Items.Add(LI)
                ' This is recorded after the row is added, so the next pass can tell whether its
                ' row continues this voucher.
                IvcodePrior = RES!vchcode.Value
                RES.MoveNext()
            Loop
            RES.Close()
            ' The footer helper receives the accumulated totals, and its result replaces the ByRef
            ' array, so the caller sees whatever it returns.
            Throw_Total_Footer = Add_Grid_Footer_EditMode(MastList, Throw_Total_Footer)
        End If

        MastList.EndUpdate()
        ' These flags and the hidden progress bar are set on both the skip path and the reload
        ' path. DoEvents lets the form repaint before the sub returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False : Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Returns DiscAmt as a percentage of GrossAmt, so 25 on 200 gives 12.5. A zero gross, as when
    ''' a grouped qty sums to zero, returns 0 instead of the infinite or NaN result that Double
    ''' division would give.
    ''' </summary>
    Private Function DiscountPercent(ByVal DiscAmt As Double, ByVal GrossAmt As Double) As Double
        If GrossAmt = 0 Then Return 0
        Return (DiscAmt / GrossAmt) * 100
    End Function

End Class
