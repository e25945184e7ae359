' Builds the "Parameterized Opening Stock Status Columnar" report into a ListView, with one row
' per item and combination of parameter values, and one column for each distinct value of a chosen
' pivot parameter. Control passes through a reload guard and then through filter strings for
' voucher types and the MC split. It then reads parameterconfig, and every row of that result
' drives one full pass of header building and data loading. In each pass the columns are laid out
' first. One SQL statement then returns the item's quantity sums up to the report date, and each
' returned row becomes cells in the same column order. Running column totals go into the caller's
' Throw_Total_Footer array at the same index as their cells, and both exit points reset the
' AppGlobals flags and hide the progress bar.
Imports System.Data.SQLite
Imports ADODB

Partial Public Class MixReport3
    ''' <summary>
    ''' ReportFilters is read by position: 0 is the item mode (ALL, GROUP, ONE, SELECTED or
    ''' CATEGORY), 1 the item group name, 2 the item or category name, 3 the MC mode, 4 the MC group
    ''' name, 5 the MC name, 6 the report date as text, 7 the number of the parameter spread across
    ''' columns, 9 a date compared with the financial year start, and 10 "Y" to add amount columns.
    ''' Throw_Total_Footer receives per-column totals as text and needs a slot for every cell index
    ''' a row reaches.
    ''' </summary>
    Public Sub loadOpAutoConfigured2(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' The voucher-type exclusion is written without a table prefix, so the same text can
        ' follow "ip." inside the correlated subqueries and can also stand bare in the outer WHERE
        ' clause.
        Dim VchTypeFilter As String
        ' A call builds only when RefreshReport is unchecked or ReportReload is still False, and
        ' either way ReportReload ends up True. A later call with the box still checked therefore
        ' returns at once and leaves the existing list untouched.
        If RefreshReport.Checked And ReportReload = True Then
            ' This early exit sets the same flags and hides the progress bar just as the normal
            ' end does, so the caller sees the report as finished even though nothing was rebuilt.
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents() : Exit Sub
        Else
            ReportReload = True
        End If
        Dim Qry As String
        Dim eqn As String = ""
        Dim eqn2 As String = ""
        Dim Cntr As Integer
        Dim tmpParamConfig As String
        Dim TmpItmGrp As MasterConfig.udtMasterItemGrp
        ' Both the items and the columns are emptied because every pass below adds its columns
        ' with Columns.Add, which would otherwise append to the previous layout and shift every
        ' cell index.
        LableHading.Text = "Parameterized Opening Stock Status Columnar"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' ClearLbl receives the header and footer labels and the Throw_Total_Footer array before
        ' any totals are added to it. The same call is repeated after the MC join strings are set.
        Call ClearLbl(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Voucher type 39 is excluded only when the job-work transfer-quantity option is off. The
        ' other seven listed types are excluded in both cases.
        If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
            VchTypeFilter = "vchtype not in(12,13,26,27,30,31,32,36)"
        Else
            VchTypeFilter = "vchtype not in(12,13,26,27,30,31,32,39,36)"
        End If


        ' When an MC filter is active, eqn adds mastercode1 to the select and group-by lists, and
        ' eqn2 ties every correlated sum to the outer row's mastercode1, so figures are split per
        ' item and MC. With ALL both strings are empty and the sums run across every MC. The
        ' costing calls in the row loop read the mastercode1 field under the same test, so these
        ' two strings and that test must change together.
        If ReportFilters(3) <> "ALL" Then
            eqn = "mastercode1,"
            eqn2 = " and ip.mastercode1=itemparameterdetails.mastercode1"
        Else
            eqn = ""
            eqn2 = ""
        End If
        Call ClearLbl(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' TmpItmGrp is loaded from the group code that MasterName2Code (master type 6) and
        ' MasterCode2ParGrpCode derive from ReportFilters(0). For GROUP, ONE and CATEGORY, its
        ' ParameterConfigType decides whether parameterconfig is read for code -1 or for the
        ' matching item groups.
        TmpItmGrp = MastConfig.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(0), 6, 0)))
        ' ALL and SELECTED always read the parameterconfig row for item group -1. The other modes
        ' do the same when the group's config type is udtMasterItemGrp_ItemGrp. The p1 to p5
        ' values selected here later become the header labels of the parameter columns.
        If ReportFilters(0) = "ALL" Or ReportFilters(0) = "SELECTED" Then
            tmpParamConfig = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
        ElseIf ReportFilters(0) = "GROUP" Then
            If TmpItmGrp.ParameterConfigType = MasterConfig.ItemConfigType.udtMasterItemGrp_ItemGrp Then
                tmpParamConfig = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
            Else
                ' GROUP with a per-group config reads the parameterconfig rows for the parent
                ' group code derived as above.
                tmpParamConfig = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(" & MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(0), 6, 0)) & ")"
            End If
        ElseIf ReportFilters(0) = "ONE" Then
            If TmpItmGrp.ParameterConfigType = MasterConfig.ItemConfigType.udtMasterItemGrp_ItemGrp Then
                tmpParamConfig = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
            Else
                ' For ONE the query also returns itemgrpcode, taken from the parent group of the
                ' named item. Fields are later read by name, so the extra leading column does not
                ' disturb how p1 to p5 are found.
                tmpParamConfig = "select itemgrpcode,numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & ")"
            End If
        ElseIf ReportFilters(0) = "CATEGORY" Then
            If TmpItmGrp.ParameterConfigType = MasterConfig.ItemConfigType.udtMasterItemGrp_ItemGrp Then
                tmpParamConfig = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
            Else
                ' CATEGORY reads the configs of every item group that is the parent of an item in
                ' the named category (looked up with master type 121), so more than one config row
                ' can come back.
                tmpParamConfig = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code in (select mastercode from mastercategory where catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & "))"
            End If
        End If

        ' RunSqlQueryReturn hands back an ADODB Recordset that replaces the one created on the
        ' declaration.
        Dim Rs = New Recordset
        Rs = AppGlobals.RunSqlQueryReturn(tmpParamConfig, 1)
        ' Each parameterconfig row drives one complete pass: header columns are added and the
        ' whole data query is run and listed again. No config rows means an empty list with no
        ' columns. Two rows mean two sets of columns and two passes of rows, with the footer
        ' totals summed over both.
        While Rs.EOF = False

            ' Item Details is left out for ONE because the single item is named in the header
            ' label instead. The row loop uses the same test, so cells stay in step with the
            ' columns.
            If ReportFilters(0) = "ALL" Or ReportFilters(0) = "GROUP" Or ReportFilters(0) = "SELECTED" Or ReportFilters(0) = "CATEGORY" Then
                MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
            End If
            ' Cl.qty and Unit are always present, and Cl.Amt only when ReportFilters(10) is "Y".
            ' This gives two or three columns after the optional Item Details, matching the cells
            ' written for the first row of each item.
            MastList.Columns.Add("Cl.qty", 100, HorizontalAlignment.Left)
            If ReportFilters(10) = "Y" Then
                MastList.Columns.Add("Cl.Amt.", 100, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)

            ' ReportFilters(7) picks the pivot parameter, and each distinct value of it gets a
            ' column. The other configured parameters get one plain column each, titled by their p
            ' label. With one parameter configured, any pivot number from 0 to 5 spreads para1.
            If InventorySettings.udtInvParameterDet.NumberofParameter = 1 And (ReportFilters(7) = 0 Or ReportFilters(7) = 1 Or ReportFilters(7) = 2 Or ReportFilters(7) = 3 Or ReportFilters(7) = 4 Or ReportFilters(7) = 5) Then
                Dim PE1 As String = "select para1,para2,para3,para4,para5 from itemparameterdetails group by para1,para2,para3,para4,para5"
                Dim PE1R As New Recordset
                PE1R = AppGlobals.RunSqlQueryReturn(PE1, 1)
                ' PE1C holds the previous para1 value. It is seeded with a string that no
                ' parameter code is expected to equal, so the first value always opens a column.
                ' Only consecutive repeats are skipped, so equal para1 values must arrive
                ' together. Rows (3,1), (3,2), (5,1) add two columns, for 3 and 5.
                Dim PE1C As String = "9999999999999999999999"
                While PE1R.EOF = False
                    If PE1C <> PE1R.Fields("para1").Value Then
                        ' Each column title joins the p1 label from parameterconfig with the
                        ' value's name. A label Size with values S and M gives Size(S) and
                        ' Size(M).
                        MastList.Columns.Add(Rs.Fields("p1").Value & "(" & MasterData.MasterParameterCode2Name(PE1R.Fields("para1").Value) & ")", 100, HorizontalAlignment.Left)
                    End If
                    ' PE1C is updated after the check, so each row is compared only with the row
                    ' just before it.
                    PE1C = PE1R.Fields("para1").Value
                    PE1R.MoveNext()
                End While
            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 And (ReportFilters(7) = 1 Or ReportFilters(7) = 0 Or ReportFilters(7) = 3 Or ReportFilters(7) = 4 Or ReportFilters(7) = 5) Then
                ' With two parameters and a pivot of 0, 1, 3, 4 or 5, p2 becomes a fixed column
                ' placed before the para1 value columns.
                MastList.Columns.Add(Rs.Fields("p2").Value, 100, HorizontalAlignment.Left)

                Dim PE1 As String = "select para1,para2,para3,para4,para5 from itemparameterdetails group by para1,para2,para3,para4,para5"
                Dim PE1R As New Recordset
                PE1R = AppGlobals.RunSqlQueryReturn(PE1, 1)
                Dim PE1C As String = "9999999999999999999999"
                While PE1R.EOF = False
                    If PE1C <> PE1R.Fields("para1").Value Then
                        MastList.Columns.Add(Rs.Fields("p1").Value & "(" & MasterData.MasterParameterCode2Name(PE1R.Fields("para1").Value) & ")", 100, HorizontalAlignment.Left)
                    End If
                    PE1C = PE1R.Fields("para1").Value
                    PE1R.MoveNext()
                End While

            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 And ReportFilters(7) = 2 Then

                ' Pivoting on the second parameter swaps the roles: p1 is the fixed column and
                ' para2 values are spread.
                MastList.Columns.Add(Rs.Fields("p1").Value, 100, HorizontalAlignment.Left)

                Dim PE1 As String = "select para1,para2,para3,para4,para5 from itemparameterdetails group by para1,para2,para3,para4,para5"
                Dim PE1R As New Recordset
                PE1R = AppGlobals.RunSqlQueryReturn(PE1, 1)
                Dim PE1C As String = "9999999999999999999999"
                While PE1R.EOF = False
                    ' The dedupe now tracks para2, and the header titles use the p2 label.
                    If PE1C <> PE1R.Fields("para2").Value Then
                        MastList.Columns.Add(Rs.Fields("p2").Value & "(" & MasterData.MasterParameterCode2Name(PE1R.Fields("para2").Value) & ")", 100, HorizontalAlignment.Left)
                    End If
                    PE1C = PE1R.Fields("para2").Value
                    PE1R.MoveNext()
                End While
            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 And (ReportFilters(7) = 1 Or ReportFilters(7) = 0 Or ReportFilters(7) = 4 Or ReportFilters(7) = 5) Then
                ' Three parameters with pivot 0, 1, 4 or 5 spread para1, keeping p2 and p3 as
                ' fixed columns in that order.
                MastList.Columns.Add(Rs.Fields("p2").Value, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(Rs.Fields("p3").Value, 100, HorizontalAlignment.Left)

                Dim PE1 As String = "select para1,para2,para3,para4,para5 from itemparameterdetails group by para1,para2,para3,para4,para5"
                Dim PE1R As New Recordset
                PE1R = AppGlobals.RunSqlQueryReturn(PE1, 1)
                Dim PE1C As String = "9999999999999999999999"
                While PE1R.EOF = False
                    If PE1C <> PE1R.Fields("para1").Value Then
                        MastList.Columns.Add(Rs.Fields("p1").Value & "(" & MasterData.MasterParameterCode2Name(PE1R.Fields("para1").Value) & ")", 100, HorizontalAlignment.Left)
                    End If
                    PE1C = PE1R.Fields("para1").Value
                    PE1R.MoveNext()
                End While

            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 And ReportFilters(7) = 2 Then
                ' Fixed columns list the non-pivot parameters in ascending order. Here p1 and p3
                ' surround the para2 pivot, and the row loop writes the parameter names in that
                ' same order.
                MastList.Columns.Add(Rs.Fields("p1").Value, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(Rs.Fields("p3").Value, 100, HorizontalAlignment.Left)

                ' This query groups on para2 alone, so each distinct value comes back in a single
                ' row.
                Dim PE1 As String = "select para2 from itemparameterdetails group by para2"
                Dim PE1R As New Recordset
                PE1R = AppGlobals.RunSqlQueryReturn(PE1, 1)
                Dim PE1C As String = "9999999999999999999999"
                While PE1R.EOF = False
                    If PE1C <> PE1R.Fields("para2").Value Then
                        MastList.Columns.Add(Rs.Fields("p2").Value & "(" & MasterData.MasterParameterCode2Name(PE1R.Fields("para2").Value) & ")", 100, HorizontalAlignment.Left)
                    End If
                    PE1C = PE1R.Fields("para2").Value
                    PE1R.MoveNext()
                End While
            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 And ReportFilters(7) = 3 Then
                ' Pivot 3 on three parameters keeps p1 and p2 fixed and spreads para3 values.
                MastList.Columns.Add(Rs.Fields("p1").Value, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(Rs.Fields("p2").Value, 100, HorizontalAlignment.Left)

                Dim PE1 As String = "select para3 from itemparameterdetails group by para3"
                Dim PE1R As New Recordset
                PE1R = AppGlobals.RunSqlQueryReturn(PE1, 1)
                Dim PE1C As String = "9999999999999999999999"
                While PE1R.EOF = False
                    If PE1C <> PE1R.Fields("para3").Value Then
                        MastList.Columns.Add(Rs.Fields("p3").Value & "(" & MasterData.MasterParameterCode2Name(PE1R.Fields("para3").Value) & ")", 100, HorizontalAlignment.Left)
                    End If
                    PE1C = PE1R.Fields("para3").Value
                    PE1R.MoveNext()
                End While
            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 And (ReportFilters(7) = 1 Or ReportFilters(7) = 0 Or ReportFilters(7) = 5) Then
                ' Four parameters with pivot 0, 1 or 5 keep p2, p3 and p4 fixed and spread para1.
                MastList.Columns.Add(Rs.Fields("p2").Value, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(Rs.Fields("p3").Value, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(Rs.Fields("p4").Value, 100, HorizontalAlignment.Left)

                Dim PE1 As String = "select para1,para2,para3,para4,para5 from itemparameterdetails group by para1,para2,para3,para4,para5"
                Dim PE1R As New Recordset
                PE1R = AppGlobals.RunSqlQueryReturn(PE1, 1)
                Dim PE1C As String = "9999999999999999999999"
                While PE1R.EOF = False
                    If PE1C <> PE1R.Fields("para1").Value Then
                        MastList.Columns.Add(Rs.Fields("p1").Value & "(" & MasterData.MasterParameterCode2Name(PE1R.Fields("para1").Value) & ")", 100, HorizontalAlignment.Left)
                    End If
                    PE1C = PE1R.Fields("para1").Value
                    PE1R.MoveNext()
                End While

            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 And ReportFilters(7) = 2 Then
                ' Pivot 2 on four parameters keeps p1, p3 and p4 fixed and spreads para2.
                MastList.Columns.Add(Rs.Fields("p1").Value, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(Rs.Fields("p3").Value, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(Rs.Fields("p4").Value, 100, HorizontalAlignment.Left)

                Dim PE1 As String = "select para2 from itemparameterdetails group by para2"
                Dim PE1R As New Recordset
                PE1R = AppGlobals.RunSqlQueryReturn(PE1, 1)
                Dim PE1C As String = "9999999999999999999999"
                While PE1R.EOF = False
                    If PE1C <> PE1R.Fields("para2").Value Then
                        MastList.Columns.Add(Rs.Fields("p2").Value & "(" & MasterData.MasterParameterCode2Name(PE1R.Fields("para2").Value) & ")", 100, HorizontalAlignment.Left)
                    End If
                    PE1C = PE1R.Fields("para2").Value
                    PE1R.MoveNext()
                End While
            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 And ReportFilters(7) = 3 Then
                ' Pivot 3 on four parameters keeps p1, p2 and p4 fixed and spreads para3.
                MastList.Columns.Add(Rs.Fields("p1").Value, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(Rs.Fields("p2").Value, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(Rs.Fields("p4").Value, 100, HorizontalAlignment.Left)

                Dim PE1 As String = "select para3 from itemparameterdetails group by para3"
                Dim PE1R As New Recordset
                PE1R = AppGlobals.RunSqlQueryReturn(PE1, 1)
                Dim PE1C As String = "9999999999999999999999"
                While PE1R.EOF = False
                    If PE1C <> PE1R.Fields("para3").Value Then
                        MastList.Columns.Add(Rs.Fields("p3").Value & "(" & MasterData.MasterParameterCode2Name(PE1R.Fields("para3").Value) & ")", 100, HorizontalAlignment.Left)
                    End If
                    PE1C = PE1R.Fields("para3").Value
                    PE1R.MoveNext()
                End While
            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 And ReportFilters(7) = 4 Then
                ' Pivot 4 on four parameters keeps p1, p2 and p3 fixed and spreads para4.
                MastList.Columns.Add(Rs.Fields("p1").Value, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(Rs.Fields("p2").Value, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(Rs.Fields("p3").Value, 100, HorizontalAlignment.Left)

                Dim PE1 As String = "select para4 from itemparameterdetails group by para4"
                Dim PE1R As New Recordset
                PE1R = AppGlobals.RunSqlQueryReturn(PE1, 1)
                Dim PE1C As String = "9999999999999999999999"
                While PE1R.EOF = False
                    If PE1C <> PE1R.Fields("para4").Value Then
                        MastList.Columns.Add(Rs.Fields("p4").Value & "(" & MasterData.MasterParameterCode2Name(PE1R.Fields("para4").Value) & ")", 100, HorizontalAlignment.Left)
                    End If
                    PE1C = PE1R.Fields("para4").Value
                    PE1R.MoveNext()
                End While
            ElseIf (InventorySettings.udtInvParameterDet.NumberofParameter = 5 And ReportFilters(7) = 1) Or ReportFilters(7) = 0 Then
                ' This layout keeps p2 to p5 fixed and spreads para1, the widest fixed block of
                ' all the layouts.
                MastList.Columns.Add(Rs.Fields("p2").Value, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(Rs.Fields("p3").Value, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(Rs.Fields("p4").Value, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(Rs.Fields("p5").Value, 100, HorizontalAlignment.Left)

                Dim PE1 As String = "select para1,para2,para3,para4,para5 from itemparameterdetails group by para1,para2,para3,para4,para5"
                Dim PE1R As New Recordset
                PE1R = AppGlobals.RunSqlQueryReturn(PE1, 1)
                Dim PE1C As String = "9999999999999999999999"
                While PE1R.EOF = False
                    If PE1C <> PE1R.Fields("para1").Value Then
                        MastList.Columns.Add(Rs.Fields("p1").Value & "(" & MasterData.MasterParameterCode2Name(PE1R.Fields("para1").Value) & ")", 100, HorizontalAlignment.Left)
                    End If
                    PE1C = PE1R.Fields("para1").Value
                    PE1R.MoveNext()
                End While
            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 And ReportFilters(7) = 2 Then
                ' Pivot 2 on five parameters keeps p1, p3, p4 and p5 fixed and spreads para2.
                MastList.Columns.Add(Rs.Fields("p1").Value, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(Rs.Fields("p3").Value, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(Rs.Fields("p4").Value, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(Rs.Fields("p5").Value, 100, HorizontalAlignment.Left)

                Dim PE1 As String = "select para2 from itemparameterdetails group by para2"
                Dim PE1R As New Recordset
                PE1R = AppGlobals.RunSqlQueryReturn(PE1, 1)
                Dim PE1C As String = "9999999999999999999999"
                While PE1R.EOF = False
                    If PE1C <> PE1R.Fields("para2").Value Then
                        MastList.Columns.Add(Rs.Fields("p2").Value & "(" & MasterData.MasterParameterCode2Name(PE1R.Fields("para2").Value) & ")", 100, HorizontalAlignment.Left)
                    End If
                    PE1C = PE1R.Fields("para2").Value
                    PE1R.MoveNext()
                End While
            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 And ReportFilters(7) = 3 Then
                ' Pivot 3 on five parameters keeps p1, p2, p4 and p5 fixed and spreads para3.
                MastList.Columns.Add(Rs.Fields("p1").Value, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(Rs.Fields("p2").Value, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(Rs.Fields("p4").Value, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(Rs.Fields("p5").Value, 100, HorizontalAlignment.Left)

                Dim PE1 As String = "select para3 from itemparameterdetails group by para3"
                Dim PE1R As New Recordset
                PE1R = AppGlobals.RunSqlQueryReturn(PE1, 1)
                Dim PE1C As String = "9999999999999999999999"
                While PE1R.EOF = False
                    If PE1C <> PE1R.Fields("para3").Value Then
                        MastList.Columns.Add(Rs.Fields("p3").Value & "(" & MasterData.MasterParameterCode2Name(PE1R.Fields("para3").Value) & ")", 100, HorizontalAlignment.Left)
                    End If
                    PE1C = PE1R.Fields("para3").Value
                    PE1R.MoveNext()
                End While
            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 And ReportFilters(7) = 4 Then
                ' Pivot 4 on five parameters keeps p1, p2, p3 and p5 fixed and spreads para4.
                MastList.Columns.Add(Rs.Fields("p1").Value, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(Rs.Fields("p2").Value, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(Rs.Fields("p3").Value, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(Rs.Fields("p5").Value, 100, HorizontalAlignment.Left)

                Dim PE1 As String = "select para4 from itemparameterdetails group by para4"
                Dim PE1R As New Recordset
                PE1R = AppGlobals.RunSqlQueryReturn(PE1, 1)
                Dim PE1C As String = "9999999999999999999999"
                While PE1R.EOF = False
                    If PE1C <> PE1R.Fields("para4").Value Then
                        MastList.Columns.Add(Rs.Fields("p4").Value & "(" & MasterData.MasterParameterCode2Name(PE1R.Fields("para4").Value) & ")", 100, HorizontalAlignment.Left)
                    End If
                    PE1C = PE1R.Fields("para4").Value
                    PE1R.MoveNext()
                End While
            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 And ReportFilters(7) = 5 Then
                ' This is the only layout that spreads para5, with p1 to p4 kept fixed.
                MastList.Columns.Add(Rs.Fields("p1").Value, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(Rs.Fields("p2").Value, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(Rs.Fields("p3").Value, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(Rs.Fields("p4").Value, 100, HorizontalAlignment.Left)

                Dim PE1 As String = "select para5 from itemparameterdetails group by para5"
                Dim PE1R As New Recordset
                PE1R = AppGlobals.RunSqlQueryReturn(PE1, 1)
                Dim PE1C As String = "9999999999999999999999"
                While PE1R.EOF = False
                    If PE1C <> PE1R.Fields("para5").Value Then
                        MastList.Columns.Add(Rs.Fields("p5").Value & "(" & MasterData.MasterParameterCode2Name(PE1R.Fields("para5").Value) & ")", 100, HorizontalAlignment.Left)
                    End If
                    PE1C = PE1R.Fields("para5").Value
                    PE1R.MoveNext()
                End While
            End If
            ' Total Qty follows the pivot columns, and Total Amt is added after it when amounts
            ' are on. The row loop writes these last, in the same order.
            MastList.Columns.Add("Total Qty.", 100, HorizontalAlignment.Left)
            If ReportFilters(10) = "Y" Then
                MastList.Columns.Add("Total Amt.", 100, HorizontalAlignment.Right)
            End If

            ' tmpItemCostingValue feeds Cl.Amt and TotAmt feeds Total Amt. Both are recomputed for
            ' every data row; TotAmt is also reset to 0 at the start of each row.
            Dim tmpItemCostingValue As Double = 0
            Dim TotAmt As Double = 0

            ' The costing date is one day before the report date, so a report date of the 10th is
            ' costed as of the 9th. It is used unless ReportFilters(9) equals the formatted
            ' financial year start.
            Dim DumItemCostingDate As Date = DateAdd(DateInterval.Day, -1, ReportFilters(6))
            Dim ItemDetIndex As Integer
            ' row has 21 slots (0 to 20). They must cover Item Details, the two or three item
            ' columns, the fixed parameter columns, one slot per pivot value from the row query
            ' and the one or two totals. For example, 1 + 3 + 4 fixed + 2 totals leaves room for
            ' 11 pivot values.
            Dim row(20) As String

            ' When the company date type is dtFormat_English, the label shows the report date
            ' passed through EngToNepDate. Otherwise it shows the date formatted as dd-MM-yyyy.
            If AppGlobals.Comp_CompanyDateType = dtFormat_English Then
                Lbl_Header2.Text = "Report Date As On : " & EngToNepDate(ReportFilters(6))
            Else
                Lbl_Header2.Text = "Report Date As On : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy")
            End If

            ' Header 4 names the item scope. ONE, SELECTED and CATEGORY all fall into the last
            ' branch and show ReportFilters(2).
            If ReportFilters(0) = "ALL" Then
                Lbl_Header4.Text = "All Items"
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header4.Text = "Group Name : " & ReportFilters(1)
            Else
                Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
            End If

            ' Header 5 names the MC scope the same way. Both ONE and SELECTED show the MC name
            ' from ReportFilters(5).
            If ReportFilters(3) = "ALL" Then
                Lbl_Header5.Text = "All MCs"
            ElseIf ReportFilters(3) = "GROUP" Then
                Lbl_Header5.Text = "MC Group Name : " & ReportFilters(4)
            Else
                Lbl_Header5.Text = "MC Name : " & ReportFilters(5)
            End If

            ' The report date is compared as text with the financial year start formatted as
            ' dd-MM-yyyy, so the test matches only when ReportFilters(6) uses exactly that form.
            ' Both branches currently build the same statement, so a change to one must be copied
            ' to the other.
            If ReportFilters(6) = Format(AppGlobals.Comp_FYBegin, "dd-MM-yyyy") Then

                ' The outer query returns one row per item and parameter combination, plus MC when
                ' eqn is set. Each row carries the item's name from master1 and the correlated
                ' sums that follow.
                Qry = "select itemcode,(select name from master1 as m where m.code=itemparameterdetails.itemcode)as Iname," & eqn & ""
                ' Unit is the name of the master whose code is the item's v1 value; top 1 keeps
                ' the inner lookup to a single code.
                Qry &= "(select name from master1 as m where m.code in(select top 1 v1 from master1 as m where m.code=itemparameterdetails.itemcode))as unit,"
                ' clqty sums mainqty for the whole item up to the report date, across all
                ' combinations. It applies the same voucher, tran2 and rectype exclusions as the
                ' outer WHERE, and also matches mastercode1 when eqn2 is set. It is shown only on
                ' the first row of each item.
                Qry &= "(select sum(mainqty) from itemparameterdetails as ip where ip." & VchTypeFilter & " " & eqn2 & " and ip.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and ip.rectype<>16 and ip.itemcode=itemparameterdetails.itemcode "
                Qry &= "and vchdate<=" & toSelStore(CDate(ReportFilters(6)), 0, False) & ""

                Qry &= ")as clqty,para1,para2,para3,para4,para5,"
                ' qty1 narrows the same sum to records whose five parameters all equal the outer
                ' row's, giving the stock of that one combination. For an item holding 4 on one
                ' combination and 6 on another, clqty is 10 on both rows, while qty1 is 4 and 6.
                Qry &= "(select sum(mainqty) from itemparameterdetails as ip where ip." & VchTypeFilter & " " & eqn2 & " and ip.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and ip.rectype<>16 and ip.itemcode=itemparameterdetails.itemcode and ip.para1=itemparameterdetails.para1 and ip.para2=itemparameterdetails.para2 and ip.para3=itemparameterdetails.para3 and ip.para4=itemparameterdetails.para4 and ip.para5=itemparameterdetails.para5 "
                Qry &= "and vchdate<=" & toSelStore(CDate(ReportFilters(6)), 0, False) & ""
                Qry &= ")as qty1,"

                ' amt sums v5 for the whole item, and amt1 sums it for the one combination, under
                ' exactly the same filters as clqty and qty1.
                Qry &= "(select sum(v5) from itemparameterdetails as ip where ip." & VchTypeFilter & " " & eqn2 & " and ip.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and ip.rectype<>16 and ip.itemcode=itemparameterdetails.itemcode "
                Qry &= "and vchdate<=" & toSelStore(CDate(ReportFilters(6)), 0, False) & ""

                Qry &= ")as amt,(select sum(v5) from itemparameterdetails as ip where ip." & VchTypeFilter & " " & eqn2 & " and ip.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and ip.rectype<>16 and ip.itemcode=itemparameterdetails.itemcode and ip.para1=itemparameterdetails.para1 and ip.para2=itemparameterdetails.para2 and ip.para3=itemparameterdetails.para3 and ip.para4=itemparameterdetails.para4 and ip.para5=itemparameterdetails.para5 "
                Qry &= "and vchdate<=" & toSelStore(CDate(ReportFilters(6)), 0, False) & ""
                Qry &= ")as amt1"

                ' The outer WHERE drops vouchers listed in tran2 with adjrectype 25 or 8 and
                ' vchtype 9 or 2. It also drops records with rectype 16 and anything dated after
                ' the report date, which is converted by toSelStore.
                Qry &= " from itemparameterdetails where " & VchTypeFilter & " and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and rectype<>16 "
                Qry &= "and vchdate<=" & toSelStore(CDate(ReportFilters(6)), 0, False) & ""
                Qry &= ""
                If ReportFilters(0) = "ALL" Then
                    Qry &= ""
                ElseIf ReportFilters(0) = "GROUP" Then
                    ' The text from fmStockGrpToSelect is followed directly by -1, so it must be
                    ' empty or end with a comma. "4,9," gives parentgrp in (4,9,-1), and an empty
                    ' result gives in (-1).
                    Qry &= " and  itemcode in (select code from master1 where parentgrp in (" & fmStockGrpToSelect(ReportFilters(1)) & "-1))"
                ElseIf ReportFilters(0) = "ONE" Then
                    ' ONE narrows the rows to the single item code found from its name with master
                    ' type 6.
                    Qry &= " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & ""
                ElseIf ReportFilters(0) = "SELECTED" Then
                    ' AppGlobals.TempSelectedItem goes into the IN list as it stands. It must hold
                    ' at least one code, separated by commas.
                    Qry &= " and itemcode in ( " & AppGlobals.TempSelectedItem & ") "
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    ' CATEGORY keeps the items mapped in mastercategory to the category code found
                    ' with master type 121.
                    Qry &= " and itemcode in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & "))"
                End If
                If ReportFilters(3) = "ALL" Then
                    Qry &= ""
                ElseIf ReportFilters(3) = "GROUP" Then
                    ' MC GROUP keeps mastertype 11 codes under the listed parent groups. The text
                    ' from fmMCGrpToSelect follows the same trailing-comma rule as the item group
                    ' list.
                    Qry &= " and mastercode1 in (select code from master1 where mastertype=11 and parentgrp in (" & fmMCGrpToSelect(ReportFilters(4)) & "-1))"
                ElseIf ReportFilters(3) = "ONE" Then
                    ' MC ONE matches on name or alias, with single quotes doubled, so a name like
                    ' A'B stays inside the SQL literal.
                    Qry &= " and mastercode1 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(ReportFilters(5)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(5)), "'", "''") & "') )"
                ElseIf ReportFilters(3) = "SELECTED" Then
                    ' AppGlobals.TempSelectedMC goes into the IN list as it stands, and must hold
                    ' at least one code separated by commas.
                    Qry &= " and  mastercode1 in (" & AppGlobals.TempSelectedMC & ")"
                End If

                ' Grouping is by itemcode, the five parameters and, when eqn is set, mastercode1.
                ' eqn carries its own trailing comma so it can sit just before para5.
                Qry &= " group by itemcode,para1,para2,para3,para4," & eqn & "para5"
            Else
                ' This mirrors the statement above and runs when the report date is not the
                ' financial year start.
                Qry = "select itemcode,(select name from master1 as m where m.code=itemparameterdetails.itemcode)as Iname," & eqn & ""
                Qry &= "(select name from master1 as m where m.code in(select top 1 v1 from master1 as m where m.code=itemparameterdetails.itemcode))as unit,"
                Qry &= "(select sum(mainqty) from itemparameterdetails as ip where ip." & VchTypeFilter & " " & eqn2 & " and ip.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and ip.rectype<>16 and ip.itemcode=itemparameterdetails.itemcode "
                Qry &= "and vchdate<=" & toSelStore(CDate(ReportFilters(6)), 0, False) & ""

                Qry &= ")as clqty,para1,para2,para3,para4,para5,"
                Qry &= "(select sum(mainqty) from itemparameterdetails as ip where ip." & VchTypeFilter & " " & eqn2 & " and ip.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and ip.rectype<>16 and ip.itemcode=itemparameterdetails.itemcode and ip.para1=itemparameterdetails.para1 and ip.para2=itemparameterdetails.para2 and ip.para3=itemparameterdetails.para3 and ip.para4=itemparameterdetails.para4 and ip.para5=itemparameterdetails.para5 "
                Qry &= "and vchdate<=" & toSelStore(CDate(ReportFilters(6)), 0, False) & ""
                Qry &= ")as qty1,"

                Qry &= "(select sum(v5) from itemparameterdetails as ip where ip." & VchTypeFilter & " " & eqn2 & " and ip.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and ip.rectype<>16 and ip.itemcode=itemparameterdetails.itemcode "
                Qry &= "and vchdate<=" & toSelStore(CDate(ReportFilters(6)), 0, False) & ""

                Qry &= ")as amt,(select sum(v5) from itemparameterdetails as ip where ip." & VchTypeFilter & " " & eqn2 & " and ip.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and ip.rectype<>16 and ip.itemcode=itemparameterdetails.itemcode and ip.para1=itemparameterdetails.para1 and ip.para2=itemparameterdetails.para2 and ip.para3=itemparameterdetails.para3 and ip.para4=itemparameterdetails.para4 and ip.para5=itemparameterdetails.para5 "
                Qry &= "and vchdate<=" & toSelStore(CDate(ReportFilters(6)), 0, False) & ""
                Qry &= ")as amt1"

                Qry &= " from itemparameterdetails where " & VchTypeFilter & " and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and rectype<>16 "
                Qry &= "and vchdate<=" & toSelStore(CDate(ReportFilters(6)), 0, False) & ""
                Qry &= ""
                If ReportFilters(0) = "ALL" Then
                    Qry &= ""
                ElseIf ReportFilters(0) = "GROUP" Then
                    Qry &= " and  itemcode in (select code from master1 where parentgrp in (" & fmStockGrpToSelect(ReportFilters(1)) & "-1))"
                ElseIf ReportFilters(0) = "ONE" Then
                    Qry &= " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & ""
                ElseIf ReportFilters(0) = "SELECTED" Then
                    Qry &= " and itemcode in ( " & AppGlobals.TempSelectedItem & ") "
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    Qry &= " and itemcode in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & "))"
                End If
                If ReportFilters(3) = "ALL" Then
                    Qry &= ""
                ElseIf ReportFilters(3) = "GROUP" Then
                    Qry &= " and mastercode1 in (select code from master1 where mastertype=11 and parentgrp in (" & fmMCGrpToSelect(ReportFilters(4)) & "-1))"
                ElseIf ReportFilters(3) = "ONE" Then
                    Qry &= " and mastercode1 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(ReportFilters(5)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(5)), "'", "''") & "') )"
                ElseIf ReportFilters(3) = "SELECTED" Then
                    Qry &= " and  mastercode1 in (" & AppGlobals.TempSelectedMC & ")"
                End If

                Qry &= " group by itemcode,para1,para2,para3,para4," & eqn & "para5"
            End If

            ' Rs1 is re-run inside the config loop, so the same data rows are listed once for
            ' every parameterconfig row.
            Dim Rs1 = New Recordset
            Rs1 = AppGlobals.RunSqlQueryReturn(Qry, 1)
            ' tempItemcode starts at -1 so that the first data row always counts as a new item.
            Dim tempItemcode As Long = -1


            While Rs1.EOF = False
                ' Only slots 0 to 11 are blanked for each row. Slots 12 to 20 keep whatever an
                ' earlier row wrote unless this row overwrites them.
                row(0) = "" : row(1) = "" : row(2) = "" : row(3) = "" : row(4) = "" : row(5) = "" : row(6) = "" : row(7) = "" : row(8) = ""
                row(9) = "" : row(10) = "" : row(11) = ""

                ' ItemDetIndex is both the next free cell and the matching footer slot, so every
                ' cell and its running total stay aligned by position.
                ItemDetIndex = 0 : TotAmt = 0
                ' With an MC filter, the costing calls take the row's mastercode1 field, which
                ' exists only because eqn added it to the query. Without one, the WithoutMC
                ' variants are used.
                If ReportFilters(3) <> "ALL" Then

                    ' When ReportFilters(9) equals the formatted financial year start, values are
                    ' costed at the report date itself. Otherwise they are costed at
                    ' DumItemCostingDate, the day before.
                    If ReportFilters(9) = Format(AppGlobals.Comp_FYBegin, "dd-MM-yyyy") Then
                        ' tmpItemCostingValue is the item-level value shown in Cl.Amt. TotAmt is
                        ' the value for the row's five parameters and is shown in Total Amt.
                        tmpItemCostingValue = MasterData.ItemCostingValue(Rs1.Fields("itemcode").Value, Rs1.Fields("mastercode1").Value, ReportFilters(6))
                        TotAmt = MasterData.ItemParamCostingValue(Rs1.Fields("itemcode").Value, Rs1.Fields("mastercode1").Value, ReportFilters(6), 0, Rs1.Fields("para1").Value, Rs1.Fields("para2").Value, Rs1.Fields("para3").Value, Rs1.Fields("para4").Value, Rs1.Fields("para5").Value, 0, "", "", "", "", "", "", "", "", "", "")
                    Else
                        tmpItemCostingValue = MasterData.ItemCostingValue(Rs1.Fields("itemcode").Value, Rs1.Fields("mastercode1").Value, DumItemCostingDate)
                        TotAmt = MasterData.ItemParamCostingValue(Rs1.Fields("itemcode").Value, Rs1.Fields("mastercode1").Value, DumItemCostingDate, 0, Rs1.Fields("para1").Value, Rs1.Fields("para2").Value, Rs1.Fields("para3").Value, Rs1.Fields("para4").Value, Rs1.Fields("para5").Value, 0, "", "", "", "", "", "", "", "", "", "")
                    End If
                Else

                    If ReportFilters(9) = Format(AppGlobals.Comp_FYBegin, "dd-MM-yyyy") Then
                        tmpItemCostingValue = MasterData.ItemCostingValueWithoutMC(Rs1.Fields("itemcode").Value, ReportFilters(6))
                        TotAmt = MasterData.ItemParamCostingValueWithoutMC(Rs1.Fields("itemcode").Value, ReportFilters(6), 0, Rs1.Fields("para1").Value, Rs1.Fields("para2").Value, Rs1.Fields("para3").Value, Rs1.Fields("para4").Value, Rs1.Fields("para5").Value, 0, "", "", "", "", "", "", "", "", "", "")
                    Else
                        tmpItemCostingValue = MasterData.ItemCostingValueWithoutMC(Rs1.Fields("itemcode").Value, DumItemCostingDate)
                        TotAmt = MasterData.ItemParamCostingValueWithoutMC(Rs1.Fields("itemcode").Value, DumItemCostingDate, 0, Rs1.Fields("para1").Value, Rs1.Fields("para2").Value, Rs1.Fields("para3").Value, Rs1.Fields("para4").Value, Rs1.Fields("para5").Value, 0, "", "", "", "", "", "", "", "", "", "")
                    End If

                End If

                ' A row whose item differs from the previous row's gets the item name, clqty, the
                ' costing value and the unit. A repeated item gets blanks in the same cells, so
                ' each item block shows its details once. This relies on rows of one item arriving
                ' together, since only the previous itemcode is remembered.
                If tempItemcode <> Rs1.Fields("itemcode").Value Then

                    If ReportFilters(0) = "ALL" Or ReportFilters(0) = "GROUP" Or ReportFilters(0) = "SELECTED" Or ReportFilters(0) = "CATEGORY" Then
                        row(ItemDetIndex) = Rs1.Fields("Iname").Value
                        ItemDetIndex = ItemDetIndex + 1
                    End If

                    row(ItemDetIndex) = NumberFormat(Rs1.Fields("clqty").Value, 2)
                    ' Footer slots may hold empty text, so they are set to 0 first, because
                    ' converting a blank string for the addition would fail. The sum is stored
                    ' back as formatted text and converted again on the next addition.
                    If Len(Trim(Throw_Total_Footer(ItemDetIndex))) = 0 Then
                        Throw_Total_Footer(ItemDetIndex) = 0
                    End If
                    ' For example, if the footer slot holds "10" and clqty is 2.5, the slot
                    ' becomes NumberFormat(12.5, 2).
                    Throw_Total_Footer(ItemDetIndex) = NumberFormat(Throw_Total_Footer(ItemDetIndex) + CDbl(Rs1.Fields("clqty").Value), 2)
                    ItemDetIndex = ItemDetIndex + 1

                    ' The Cl.Amt cell and its total exist only when amounts are on, so the index
                    ' moves only inside this test, matching the optional header column.
                    If ReportFilters(10) = "Y" Then
                        row(ItemDetIndex) = NumberFormat(tmpItemCostingValue, 2)
                        If Len(Trim(Throw_Total_Footer(ItemDetIndex))) = 0 Then
                            Throw_Total_Footer(ItemDetIndex) = 0
                        End If
                        Throw_Total_Footer(ItemDetIndex) = NumberFormat(Throw_Total_Footer(ItemDetIndex) + tmpItemCostingValue, 2)
                        ItemDetIndex = ItemDetIndex + 1
                    End If
                    ' After the unit cell, the index sits just past the fixed item columns, where
                    ' the parameter cells begin.
                    row(ItemDetIndex) = Rs1.Fields("unit").Value
                    ItemDetIndex = ItemDetIndex + 1

                Else

                    ' The blanks mirror the first-row layout cell for cell, so the parameter cells
                    ' start at the same index on every row of the item.
                    If ReportFilters(0) = "ALL" Or ReportFilters(0) = "GROUP" Or ReportFilters(0) = "SELECTED" Or ReportFilters(0) = "CATEGORY" Then
                        row(ItemDetIndex) = ""
                        ItemDetIndex = ItemDetIndex + 1
                    End If
                    row(ItemDetIndex) = ""
                    ItemDetIndex = ItemDetIndex + 1
                    If ReportFilters(10) = "Y" Then
                        row(ItemDetIndex) = ""
                        ItemDetIndex = ItemDetIndex + 1
                    End If
                    row(ItemDetIndex) = ""
                    ItemDetIndex = ItemDetIndex + 1
                End If
                ' This is updated after the cells are written, so the comparison above always sees
                ' the previous row's item.
                tempItemcode = Rs1.Fields("itemcode").Value


                ' Parameter cells follow the header layout for the same setting and pivot: the
                ' plain parameter names come first, then one cell per pivot value.
                If InventorySettings.udtInvParameterDet.NumberofParameter = 1 And (ReportFilters(7) = 1 Or ReportFilters(7) = 0 Or ReportFilters(7) = 2 Or ReportFilters(7) = 3 Or ReportFilters(7) = 4 Or ReportFilters(7) = 5) Then
                    ' The pivot values are re-read for every data row, filtered only by voucher
                    ' type and date. Every row therefore gets the same number of pivot cells,
                    ' whichever item it belongs to.
                    Dim PE1 As String = "select para1 from itemparameterdetails"
                    PE1 &= " where " & VchTypeFilter & " "
                    PE1 &= "and vchdate<=" & toSelStore(CDate(ReportFilters(6)), 0, False) & ""
                    PE1 &= " group by para1"
                    Dim PE1R As New Recordset
                    PE1R = AppGlobals.RunSqlQueryReturn(PE1, 1)
                    Dim tmppara1 = ""
                    While PE1R.EOF = False
                        ' At most one pivot value can equal the row's para1, and that cell gets
                        ' qty1. With pivot values 3, 5 and 8 and a row with para1 5 and qty1 12,
                        ' the cells are "", NumberFormat(12, 2) and "".
                        If Rs1.Fields("para1").Value = PE1R.Fields("para1").Value Then
                            row(ItemDetIndex) = NumberFormat(Rs1.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ItemDetIndex))) = 0 Then
                                Throw_Total_Footer(ItemDetIndex) = 0
                            End If
                            Throw_Total_Footer(ItemDetIndex) = NumberFormat(Throw_Total_Footer(ItemDetIndex) + CDbl(Rs1.Fields("qty1").Value), 2)
                            ItemDetIndex = ItemDetIndex + 1
                        Else
                            row(ItemDetIndex) = ""
                            ItemDetIndex = ItemDetIndex + 1
                        End If
                        PE1R.MoveNext()
                    End While
                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 And (ReportFilters(7) = 1 Or ReportFilters(7) = 0 Or ReportFilters(7) = 3 Or ReportFilters(7) = 4 Or ReportFilters(7) = 5) Then

                    ' The para2 name goes first, matching the p2 header column, and the para1
                    ' value cells follow.
                    row(ItemDetIndex) = MasterData.MasterParameterCode2Name(Rs1.Fields("para2").Value)
                    ItemDetIndex = ItemDetIndex + 1

                    Dim PE1 As String = "select para1 from itemparameterdetails"
                    PE1 &= " where " & VchTypeFilter & " "
                    PE1 &= "and vchdate<=" & toSelStore(CDate(ReportFilters(6)), 0, False) & ""
                    PE1 &= " group by para1"

                    Dim PE1R As New Recordset
                    PE1R = AppGlobals.RunSqlQueryReturn(PE1, 1)
                    Dim tmppara1 = ""
                    While PE1R.EOF = False
                        If Rs1.Fields("para1").Value = PE1R.Fields("para1").Value Then
                            row(ItemDetIndex) = NumberFormat(Rs1.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ItemDetIndex))) = 0 Then
                                Throw_Total_Footer(ItemDetIndex) = 0
                            End If
                            Throw_Total_Footer(ItemDetIndex) = NumberFormat(Throw_Total_Footer(ItemDetIndex) + CDbl(Rs1.Fields("qty1").Value), 2)
                            ItemDetIndex = ItemDetIndex + 1
                        Else
                            row(ItemDetIndex) = ""
                            ItemDetIndex = ItemDetIndex + 1
                        End If
                        PE1R.MoveNext()
                    End While

                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 And ReportFilters(7) = 2 Then

                    ' For the para2 pivot, the single fixed cell holds para1's name.
                    row(ItemDetIndex) = MasterData.MasterParameterCode2Name(Rs1.Fields("para1").Value)
                    ItemDetIndex = ItemDetIndex + 1

                    Dim PE1 As String = "select para2 from itemparameterdetails"
                    PE1 &= " where " & VchTypeFilter & " "
                    PE1 &= "and vchdate<=" & toSelStore(CDate(ReportFilters(6)), 0, False) & ""
                    PE1 &= " group by para2"

                    Dim PE1R As New Recordset
                    PE1R = AppGlobals.RunSqlQueryReturn(PE1, 1)
                    Dim tmppara1 = ""
                    While PE1R.EOF = False
                        If Rs1.Fields("para2").Value = PE1R.Fields("para2").Value Then
                            row(ItemDetIndex) = NumberFormat(Rs1.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ItemDetIndex))) = 0 Then
                                Throw_Total_Footer(ItemDetIndex) = 0
                            End If
                            Throw_Total_Footer(ItemDetIndex) = NumberFormat(Throw_Total_Footer(ItemDetIndex) + CDbl(Rs1.Fields("qty1").Value), 2)
                            ItemDetIndex = ItemDetIndex + 1
                        Else
                            row(ItemDetIndex) = ""
                            ItemDetIndex = ItemDetIndex + 1
                        End If
                        PE1R.MoveNext()
                    End While

                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 And (ReportFilters(7) = 1 Or ReportFilters(7) = 0 Or ReportFilters(7) = 4 Or ReportFilters(7) = 5) Then

                    ' Fixed cells follow the header order, para2 then para3, before the para1
                    ' value cells.
                    row(ItemDetIndex) = MasterData.MasterParameterCode2Name(Rs1.Fields("para2").Value)
                    ItemDetIndex = ItemDetIndex + 1
                    row(ItemDetIndex) = MasterData.MasterParameterCode2Name(Rs1.Fields("para3").Value)
                    ItemDetIndex = ItemDetIndex + 1
                    Dim PE1 As String = "select para1 from itemparameterdetails"
                    PE1 &= " where"
                    PE1 &= "and vchdate<=" & toSelStore(CDate(ReportFilters(6)), 0, False) & ""
                    PE1 &= " group by para1"
                    Dim PE1R As New Recordset
                    PE1R = AppGlobals.RunSqlQueryReturn(PE1, 1)
                    Dim tmppara1 = ""
                    While PE1R.EOF = False
                        If Rs1.Fields("para1").Value = PE1R.Fields("para1").Value Then
                            row(ItemDetIndex) = NumberFormat(Rs1.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ItemDetIndex))) = 0 Then
                                Throw_Total_Footer(ItemDetIndex) = 0
                            End If
                            Throw_Total_Footer(ItemDetIndex) = NumberFormat(Throw_Total_Footer(ItemDetIndex) + CDbl(Rs1.Fields("qty1").Value), 2)
                            ItemDetIndex = ItemDetIndex + 1
                        Else
                            row(ItemDetIndex) = ""
                            ItemDetIndex = ItemDetIndex + 1
                        End If
                        PE1R.MoveNext()
                    End While

                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 And ReportFilters(7) = 2 Then

                    ' The para1 and para3 names are fixed cells here, followed by the para2 value
                    ' cells.
                    row(ItemDetIndex) = MasterData.MasterParameterCode2Name(Rs1.Fields("para1").Value)
                    ItemDetIndex = ItemDetIndex + 1
                    row(ItemDetIndex) = MasterData.MasterParameterCode2Name(Rs1.Fields("para3").Value)
                    ItemDetIndex = ItemDetIndex + 1
                    Dim PE1 As String = "select para2 from itemparameterdetails"
                    PE1 &= " where"
                    PE1 &= "and vchdate<=" & toSelStore(CDate(ReportFilters(6)), 0, False) & ""
                    PE1 &= " group by para2"
                    Dim PE1R As New Recordset
                    PE1R = AppGlobals.RunSqlQueryReturn(PE1, 1)
                    Dim tmppara1 = ""
                    While PE1R.EOF = False
                        If Rs1.Fields("para2").Value = PE1R.Fields("para2").Value Then
                            row(ItemDetIndex) = NumberFormat(Rs1.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ItemDetIndex))) = 0 Then
                                Throw_Total_Footer(ItemDetIndex) = 0
                            End If
                            Throw_Total_Footer(ItemDetIndex) = NumberFormat(Throw_Total_Footer(ItemDetIndex) + CDbl(Rs1.Fields("qty1").Value), 2)
                            ItemDetIndex = ItemDetIndex + 1
                        Else
                            row(ItemDetIndex) = ""
                            ItemDetIndex = ItemDetIndex + 1
                        End If
                        PE1R.MoveNext()
                    End While
                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 And ReportFilters(7) = 3 Then

                    ' The para1 and para2 names are fixed cells, followed by the para3 value
                    ' cells.
                    row(ItemDetIndex) = MasterData.MasterParameterCode2Name(Rs1.Fields("para1").Value)
                    ItemDetIndex = ItemDetIndex + 1
                    row(ItemDetIndex) = MasterData.MasterParameterCode2Name(Rs1.Fields("para2").Value)
                    ItemDetIndex = ItemDetIndex + 1
                    Dim PE1 As String = "select para3 from itemparameterdetails"
                    PE1 &= " where"
                    PE1 &= "and vchdate<=" & toSelStore(CDate(ReportFilters(6)), 0, False) & ""
                    PE1 &= " group by para3"
                    Dim PE1R As New Recordset
                    PE1R = AppGlobals.RunSqlQueryReturn(PE1, 1)
                    Dim tmppara1 = ""
                    While PE1R.EOF = False
                        If Rs1.Fields("para3").Value = PE1R.Fields("para3").Value Then
                            row(ItemDetIndex) = NumberFormat(Rs1.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ItemDetIndex))) = 0 Then
                                Throw_Total_Footer(ItemDetIndex) = 0
                            End If
                            Throw_Total_Footer(ItemDetIndex) = NumberFormat(Throw_Total_Footer(ItemDetIndex) + CDbl(Rs1.Fields("qty1").Value), 2)
                            ItemDetIndex = ItemDetIndex + 1
                        Else
                            row(ItemDetIndex) = ""
                            ItemDetIndex = ItemDetIndex + 1
                        End If
                        PE1R.MoveNext()
                    End While
                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 And (ReportFilters(7) = 1 Or ReportFilters(7) = 0 Or ReportFilters(7) = 5) Then

                    ' With four parameters and pivot 0, 1 or 5, the para2 to para4 names come
                    ' before the para1 value cells.
                    row(ItemDetIndex) = MasterData.MasterParameterCode2Name(Rs1.Fields("para2").Value)
                    ItemDetIndex = ItemDetIndex + 1
                    row(ItemDetIndex) = MasterData.MasterParameterCode2Name(Rs1.Fields("para3").Value)
                    ItemDetIndex = ItemDetIndex + 1
                    row(ItemDetIndex) = MasterData.MasterParameterCode2Name(Rs1.Fields("para4").Value)
                    ItemDetIndex = ItemDetIndex + 1

                    Dim PE1 As String = "select para1 from itemparameterdetails"
                    PE1 &= " where " & VchTypeFilter & " "
                    PE1 &= "and vchdate<=" & toSelStore(CDate(ReportFilters(6)), 0, False) & ""
                    PE1 &= " group by para1"

                    Dim PE1R As New Recordset
                    PE1R = AppGlobals.RunSqlQueryReturn(PE1, 1)
                    Dim tmppara1 = ""
                    While PE1R.EOF = False
                        If Rs1.Fields("para1").Value = PE1R.Fields("para1").Value Then
                            row(ItemDetIndex) = NumberFormat(Rs1.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ItemDetIndex))) = 0 Then
                                Throw_Total_Footer(ItemDetIndex) = 0
                            End If
                            Throw_Total_Footer(ItemDetIndex) = NumberFormat(Throw_Total_Footer(ItemDetIndex) + CDbl(Rs1.Fields("qty1").Value), 2)
                            ItemDetIndex = ItemDetIndex + 1
                        Else
                            row(ItemDetIndex) = ""
                            ItemDetIndex = ItemDetIndex + 1
                        End If
                        PE1R.MoveNext()
                    End While
                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 And ReportFilters(7) = 2 Then

                    ' The para1, para3 and para4 names come before the para2 value cells.
                    row(ItemDetIndex) = MasterData.MasterParameterCode2Name(Rs1.Fields("para1").Value)
                    ItemDetIndex = ItemDetIndex + 1
                    row(ItemDetIndex) = MasterData.MasterParameterCode2Name(Rs1.Fields("para3").Value)
                    ItemDetIndex = ItemDetIndex + 1
                    row(ItemDetIndex) = MasterData.MasterParameterCode2Name(Rs1.Fields("para4").Value)
                    ItemDetIndex = ItemDetIndex + 1

                    Dim PE1 As String = "select para2 from itemparameterdetails"
                    PE1 &= " where"
                    PE1 &= "and vchdate<=" & toSelStore(CDate(ReportFilters(6)), 0, False) & ""
                    PE1 &= " group by para2"

                    Dim PE1R As New Recordset
                    PE1R = AppGlobals.RunSqlQueryReturn(PE1, 1)
                    Dim tmppara1 = ""
                    While PE1R.EOF = False
                        If Rs1.Fields("para2").Value = PE1R.Fields("para2").Value Then
                            row(ItemDetIndex) = NumberFormat(Rs1.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ItemDetIndex))) = 0 Then
                                Throw_Total_Footer(ItemDetIndex) = 0
                            End If
                            Throw_Total_Footer(ItemDetIndex) = NumberFormat(Throw_Total_Footer(ItemDetIndex) + CDbl(Rs1.Fields("qty1").Value), 2)
                            ItemDetIndex = ItemDetIndex + 1
                        Else
                            row(ItemDetIndex) = ""
                            ItemDetIndex = ItemDetIndex + 1
                        End If
                        PE1R.MoveNext()
                    End While
                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 And ReportFilters(7) = 3 Then

                    ' The para1, para2 and para4 names come before the para3 value cells.
                    row(ItemDetIndex) = MasterData.MasterParameterCode2Name(Rs1.Fields("para1").Value)
                    ItemDetIndex = ItemDetIndex + 1
                    row(ItemDetIndex) = MasterData.MasterParameterCode2Name(Rs1.Fields("para2").Value)
                    ItemDetIndex = ItemDetIndex + 1
                    row(ItemDetIndex) = MasterData.MasterParameterCode2Name(Rs1.Fields("para4").Value)
                    ItemDetIndex = ItemDetIndex + 1

                    Dim PE1 As String = "select para3 from itemparameterdetails"
                    PE1 &= " where " & VchTypeFilter & " "
                    PE1 &= "and vchdate<=" & toSelStore(CDate(ReportFilters(6)), 0, False) & ""
                    PE1 &= " group by para3"

                    Dim PE1R As New Recordset
                    PE1R = AppGlobals.RunSqlQueryReturn(PE1, 1)
                    Dim tmppara1 = ""
                    While PE1R.EOF = False
                        If Rs1.Fields("para3").Value = PE1R.Fields("para3").Value Then
                            row(ItemDetIndex) = NumberFormat(Rs1.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ItemDetIndex))) = 0 Then
                                Throw_Total_Footer(ItemDetIndex) = 0
                            End If
                            Throw_Total_Footer(ItemDetIndex) = NumberFormat(Throw_Total_Footer(ItemDetIndex) + CDbl(Rs1.Fields("qty1").Value), 2)
                            ItemDetIndex = ItemDetIndex + 1
                        Else
                            row(ItemDetIndex) = ""
                            ItemDetIndex = ItemDetIndex + 1
                        End If
                        PE1R.MoveNext()
                    End While
                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 And ReportFilters(7) = 4 Then

                    ' The para1 to para3 names come before the para4 value cells.
                    row(ItemDetIndex) = MasterData.MasterParameterCode2Name(Rs1.Fields("para1").Value)
                    ItemDetIndex = ItemDetIndex + 1
                    row(ItemDetIndex) = MasterData.MasterParameterCode2Name(Rs1.Fields("para2").Value)
                    ItemDetIndex = ItemDetIndex + 1
                    row(ItemDetIndex) = MasterData.MasterParameterCode2Name(Rs1.Fields("para3").Value)
                    ItemDetIndex = ItemDetIndex + 1
                    Dim PE1 As String = "select para4 from itemparameterdetails"
                    PE1 &= " where"
                    PE1 &= "and vchdate<=" & toSelStore(CDate(ReportFilters(6)), 0, False) & ""
                    PE1 &= " group by para4"
                    Dim PE1R As New Recordset
                    PE1R = AppGlobals.RunSqlQueryReturn(PE1, 1)
                    Dim tmppara1 = ""
                    While PE1R.EOF = False
                        If Rs1.Fields("para4").Value = PE1R.Fields("para4").Value Then
                            row(ItemDetIndex) = NumberFormat(Rs1.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ItemDetIndex))) = 0 Then
                                Throw_Total_Footer(ItemDetIndex) = 0
                            End If
                            Throw_Total_Footer(ItemDetIndex) = NumberFormat(Throw_Total_Footer(ItemDetIndex) + CDbl(Rs1.Fields("qty1").Value), 2)
                            ItemDetIndex = ItemDetIndex + 1
                        Else
                            row(ItemDetIndex) = ""
                            ItemDetIndex = ItemDetIndex + 1
                        End If
                        PE1R.MoveNext()
                    End While
                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 And (ReportFilters(7) = 1 Or ReportFilters(7) = 0) Then

                    ' With five parameters and pivot 0 or 1, the para2 to para5 names come before
                    ' the para1 value cells.
                    row(ItemDetIndex) = MasterData.MasterParameterCode2Name(Rs1.Fields("para2").Value)
                    ItemDetIndex = ItemDetIndex + 1
                    row(ItemDetIndex) = MasterData.MasterParameterCode2Name(Rs1.Fields("para3").Value)
                    ItemDetIndex = ItemDetIndex + 1
                    row(ItemDetIndex) = MasterData.MasterParameterCode2Name(Rs1.Fields("para4").Value)
                    ItemDetIndex = ItemDetIndex + 1
                    row(ItemDetIndex) = MasterData.MasterParameterCode2Name(Rs1.Fields("para5").Value)
                    ItemDetIndex = ItemDetIndex + 1

                    Dim PE1 As String = "select para1 from itemparameterdetails"
                    PE1 &= " where " & VchTypeFilter & " "
                    PE1 &= "and vchdate<=" & toSelStore(CDate(ReportFilters(6)), 0, False) & ""
                    PE1 &= " group by para1"

                    Dim PE1R As New Recordset
                    PE1R = AppGlobals.RunSqlQueryReturn(PE1, 1)
                    Dim tmppara1 = ""
                    While PE1R.EOF = False
                        If Rs1.Fields("para1").Value = PE1R.Fields("para1").Value Then
                            row(ItemDetIndex) = NumberFormat(Rs1.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ItemDetIndex))) = 0 Then
                                Throw_Total_Footer(ItemDetIndex) = 0
                            End If
                            Throw_Total_Footer(ItemDetIndex) = NumberFormat(Throw_Total_Footer(ItemDetIndex) + CDbl(Rs1.Fields("qty1").Value), 2)
                            ItemDetIndex = ItemDetIndex + 1
                        Else
                            row(ItemDetIndex) = ""
                            ItemDetIndex = ItemDetIndex + 1
                        End If
                        PE1R.MoveNext()
                    End While
                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 And ReportFilters(7) = 2 Then
                    ' The para1 and para3 to para5 names come before the para2 value cells.
                    row(ItemDetIndex) = MasterData.MasterParameterCode2Name(Rs1.Fields("para1").Value)
                    ItemDetIndex = ItemDetIndex + 1
                    row(ItemDetIndex) = MasterData.MasterParameterCode2Name(Rs1.Fields("para3").Value)
                    ItemDetIndex = ItemDetIndex + 1
                    row(ItemDetIndex) = MasterData.MasterParameterCode2Name(Rs1.Fields("para4").Value)
                    ItemDetIndex = ItemDetIndex + 1
                    row(ItemDetIndex) = MasterData.MasterParameterCode2Name(Rs1.Fields("para5").Value)
                    ItemDetIndex = ItemDetIndex + 1

                    Dim PE1 As String = "select para2 from itemparameterdetails"
                    PE1 &= " where " & VchTypeFilter & " "
                    PE1 &= "and vchdate<=" & toSelStore(CDate(ReportFilters(6)), 0, False) & ""
                    PE1 &= " group by para2"

                    Dim PE1R As New Recordset
                    PE1R = AppGlobals.RunSqlQueryReturn(PE1, 1)
                    Dim tmppara1 = ""
                    While PE1R.EOF = False
                        If Rs1.Fields("para2").Value = PE1R.Fields("para2").Value Then
                            row(ItemDetIndex) = NumberFormat(Rs1.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ItemDetIndex))) = 0 Then
                                Throw_Total_Footer(ItemDetIndex) = 0
                            End If
                            Throw_Total_Footer(ItemDetIndex) = NumberFormat(Throw_Total_Footer(ItemDetIndex) + CDbl(Rs1.Fields("qty1").Value), 2)
                            ItemDetIndex = ItemDetIndex + 1
                        Else
                            row(ItemDetIndex) = ""
                            ItemDetIndex = ItemDetIndex + 1
                        End If
                        PE1R.MoveNext()
                    End While
                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 And ReportFilters(7) = 3 Then
                    ' The para1, para2, para4 and para5 names come before the para3 value cells.
                    row(ItemDetIndex) = MasterData.MasterParameterCode2Name(Rs1.Fields("para1").Value)
                    ItemDetIndex = ItemDetIndex + 1
                    row(ItemDetIndex) = MasterData.MasterParameterCode2Name(Rs1.Fields("para2").Value)
                    ItemDetIndex = ItemDetIndex + 1
                    row(ItemDetIndex) = MasterData.MasterParameterCode2Name(Rs1.Fields("para4").Value)
                    ItemDetIndex = ItemDetIndex + 1
                    row(ItemDetIndex) = MasterData.MasterParameterCode2Name(Rs1.Fields("para5").Value)
                    ItemDetIndex = ItemDetIndex + 1

                    Dim PE1 As String = "select para3 from itemparameterdetails"
                    PE1 &= " where"
                    PE1 &= "and vchdate<=" & toSelStore(CDate(ReportFilters(6)), 0, False) & ""
                    PE1 &= " group by para3"

                    Dim PE1R As New Recordset
                    PE1R = AppGlobals.RunSqlQueryReturn(PE1, 1)
                    Dim tmppara1 = ""
                    While PE1R.EOF = False
                        If Rs1.Fields("para3").Value = PE1R.Fields("para3").Value Then
                            row(ItemDetIndex) = NumberFormat(Rs1.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ItemDetIndex))) = 0 Then
                                Throw_Total_Footer(ItemDetIndex) = 0
                            End If
                            Throw_Total_Footer(ItemDetIndex) = NumberFormat(Throw_Total_Footer(ItemDetIndex) + CDbl(Rs1.Fields("qty1").Value), 2)
                            ItemDetIndex = ItemDetIndex + 1
                        Else
                            row(ItemDetIndex) = ""
                            ItemDetIndex = ItemDetIndex + 1
                        End If
                        PE1R.MoveNext()
                    End While
                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 And ReportFilters(7) = 4 Then
                    ' The para1 to para3 and para5 names come before the para4 value cells.
                    row(ItemDetIndex) = MasterData.MasterParameterCode2Name(Rs1.Fields("para1").Value)
                    ItemDetIndex = ItemDetIndex + 1
                    row(ItemDetIndex) = MasterData.MasterParameterCode2Name(Rs1.Fields("para2").Value)
                    ItemDetIndex = ItemDetIndex + 1
                    row(ItemDetIndex) = MasterData.MasterParameterCode2Name(Rs1.Fields("para3").Value)
                    ItemDetIndex = ItemDetIndex + 1
                    row(ItemDetIndex) = MasterData.MasterParameterCode2Name(Rs1.Fields("para5").Value)
                    ItemDetIndex = ItemDetIndex + 1

                    Dim PE1 As String = "select para4 from itemparameterdetails"
                    PE1 &= " where " & VchTypeFilter & " "
                    PE1 &= "and vchdate<=" & toSelStore(CDate(ReportFilters(6)), 0, False) & ""
                    PE1 &= " group by para4"

                    Dim PE1R As New Recordset
                    PE1R = AppGlobals.RunSqlQueryReturn(PE1, 1)
                    Dim tmppara1 = ""
                    While PE1R.EOF = False
                        If Rs1.Fields("para4").Value = PE1R.Fields("para4").Value Then
                            row(ItemDetIndex) = NumberFormat(Rs1.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ItemDetIndex))) = 0 Then
                                Throw_Total_Footer(ItemDetIndex) = 0
                            End If
                            Throw_Total_Footer(ItemDetIndex) = NumberFormat(Throw_Total_Footer(ItemDetIndex) + CDbl(Rs1.Fields("qty1").Value), 2)
                            ItemDetIndex = ItemDetIndex + 1
                        Else
                            row(ItemDetIndex) = ""
                            ItemDetIndex = ItemDetIndex + 1
                        End If
                        PE1R.MoveNext()
                    End While
                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 And ReportFilters(7) = 5 Then
                    ' The para1 to para4 names come before the para5 value cells.
                    row(ItemDetIndex) = MasterData.MasterParameterCode2Name(Rs1.Fields("para1").Value)
                    ItemDetIndex = ItemDetIndex + 1
                    row(ItemDetIndex) = MasterData.MasterParameterCode2Name(Rs1.Fields("para2").Value)
                    ItemDetIndex = ItemDetIndex + 1
                    row(ItemDetIndex) = MasterData.MasterParameterCode2Name(Rs1.Fields("para3").Value)
                    ItemDetIndex = ItemDetIndex + 1
                    row(ItemDetIndex) = MasterData.MasterParameterCode2Name(Rs1.Fields("para4").Value)
                    ItemDetIndex = ItemDetIndex + 1

                    Dim PE1 As String = "select para5 from itemparameterdetails"
                    PE1 &= " where " & VchTypeFilter & " "
                    PE1 &= "and vchdate<=" & toSelStore(CDate(ReportFilters(6)), 0, False) & ""
                    PE1 &= " group by para5"

                    Dim PE1R As New Recordset
                    PE1R = AppGlobals.RunSqlQueryReturn(PE1, 1)
                    Dim tmppara1 = ""
                    While PE1R.EOF = False
                        If Rs1.Fields("para5").Value = PE1R.Fields("para5").Value Then
                            row(ItemDetIndex) = NumberFormat(Rs1.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ItemDetIndex))) = 0 Then
                                Throw_Total_Footer(ItemDetIndex) = 0
                            End If
                            Throw_Total_Footer(ItemDetIndex) = NumberFormat(Throw_Total_Footer(ItemDetIndex) + CDbl(Rs1.Fields("qty1").Value), 2)
                            ItemDetIndex = ItemDetIndex + 1
                        Else
                            row(ItemDetIndex) = ""
                            ItemDetIndex = ItemDetIndex + 1
                        End If
                        PE1R.MoveNext()
                    End While
                End If

                ' Total Qty repeats qty1, the quantity of this row's own combination, so it equals
                ' the one filled pivot cell. Its footer slot sums qty1 over all rows.
                row(ItemDetIndex) = NumberFormat(Rs1.Fields("qty1").Value, 2)
                If Len(Trim(Throw_Total_Footer(ItemDetIndex))) = 0 Then
                    Throw_Total_Footer(ItemDetIndex) = 0
                End If
                Throw_Total_Footer(ItemDetIndex) = NumberFormat(Throw_Total_Footer(ItemDetIndex) + CDbl(Rs1.Fields("qty1").Value), 2)
                ItemDetIndex = ItemDetIndex + 1


                ' Total Amt shows TotAmt and adds it to its footer only when amounts are on,
                ' keeping the index in step with the optional header column.
                If ReportFilters(10) = "Y" Then
                    row(ItemDetIndex) = NumberFormat(TotAmt, 2)
                    If Len(Trim(Throw_Total_Footer(ItemDetIndex))) = 0 Then
                        Throw_Total_Footer(ItemDetIndex) = 0
                    End If
                    Throw_Total_Footer(ItemDetIndex) = NumberFormat(Throw_Total_Footer(ItemDetIndex) + TotAmt, 2)
                    ItemDetIndex = ItemDetIndex + 1
                End If


                ' ListViewItem takes the whole 21-slot array: the first string becomes the item
                ' text and the rest become subitems.
                Dim list As New ListViewItem(row)

                MastList.Items.Add(list)
                Rs1.MoveNext()
            End While
            ' This moves to the next parameterconfig row, which repeats both the header pass and
            ' the data pass.
            Rs.MoveNext()
        End While

        ' The details view, grid lines and full-row selection are set once, after all passes have
        ' finished.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ReportViewTimeCal("OpAutoConfigured2", MastList)

        ' These are the same flag settings and progress-bar hide as the early exit. DoEvents lets
        ' the form repaint before control returns.
        AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
    End Sub

End Class
