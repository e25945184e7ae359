' Builds the item-wise pending rent-in report in a ListView, or just stops when a refresh is
' requested after a load. On a load it lays out columns from the filter flags and the configured
' parameter count. It then runs one grouped SQL query over VchItemRef and writes one row per group
' whose pending quantity is non-zero. Each cell goes into ary at index num, so num must follow the
' same column order used when the columns were added; quantity and amount totals build up in
' Throw_Total_Footer at those same indexes. Both paths end by showing totals and setting
' tmpentercnt and reportAbort.
Partial Public Class ChallanRepModule

    Public Sub loadDeliveryRentInItem(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim reportCounter As Long

        ' A call with the refresh box checked after a load has already set ReportReload only sets
        ' the abort flag and hides the progress bar. It builds nothing, though totals are still
        ' recomputed after the If.
        If RefreshReport.Checked And ReportReload = True Then
            tmpentercnt = True : reportAbort = True
            PrgressBar.Visible = False
            Windows.Forms.Application.DoEvents()
        Else

            ' Marks that a load has happened, so the next call with RefreshReport checked takes
            ' the stop branch above.
            ReportReload = True
            LableHading.Text = "Pending Rent In (Item Wise)"

            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            subGetCaption(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Dim limitParam1 As Boolean = False
            Dim limitParam2 As Boolean = False
            Dim limitParam3 As Boolean = False
            Dim limitParam4 As Boolean = False
            Dim limitParam5 As Boolean = False
            Dim limitParam6 As Boolean = False
            Dim limitParam7 As Boolean = False
            Dim limitParam8 As Boolean = False
            Dim limitParam9 As Boolean = False
            Dim limitParam10 As Boolean = False
            Dim limitParam11 As Boolean = False
            Dim limitParam12 As Boolean = False
            ' The checks form a threshold, so NumberofParameter N turns on flags 1 through N. For
            ' example, 3 enables Param1–Param3. Values above 12 still cap at 12, and 0 or
            ' ParameterDetails = False enables none.
            If BPrtInfoOptions.ParameterDetails = True Then
                If BPrtInfoOptions.udtInvParameterDet.NumberofParameter >= 12 Then limitParam12 = True
                If BPrtInfoOptions.udtInvParameterDet.NumberofParameter >= 11 Then limitParam11 = True
                If BPrtInfoOptions.udtInvParameterDet.NumberofParameter >= 10 Then limitParam10 = True
                If BPrtInfoOptions.udtInvParameterDet.NumberofParameter >= 9 Then limitParam9 = True
                If BPrtInfoOptions.udtInvParameterDet.NumberofParameter >= 8 Then limitParam8 = True
                If BPrtInfoOptions.udtInvParameterDet.NumberofParameter >= 7 Then limitParam7 = True
                If BPrtInfoOptions.udtInvParameterDet.NumberofParameter >= 6 Then limitParam6 = True
                If BPrtInfoOptions.udtInvParameterDet.NumberofParameter >= 5 Then limitParam5 = True
                If BPrtInfoOptions.udtInvParameterDet.NumberofParameter >= 4 Then limitParam4 = True
                If BPrtInfoOptions.udtInvParameterDet.NumberofParameter >= 3 Then limitParam3 = True
                If BPrtInfoOptions.udtInvParameterDet.NumberofParameter >= 2 Then limitParam2 = True
                If BPrtInfoOptions.udtInvParameterDet.NumberofParameter >= 1 Then limitParam1 = True
            End If

            ' Column order fixes the ary indexes used in the row loop. For example, with party,
            ' parameters (2), unit and price on and MC off, the columns are Item 0, Party 1,
            ' Param1 2, Param2 3, Pen. Qty. 4, Unit 5, Price 6, Amount 7. Footer totals then land
            ' in slots 4 and 7.
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            If ReportFilters(8) = "Y" Then MastList.Columns.Add("Party Details", 330, HorizontalAlignment.Left)
            If ReportFilters(6) = "Y" Then MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
            If ReportFilters(10) = "Y" Then
                If limitParam1 = True Then MastList.Columns.Add("Param1", 100, HorizontalAlignment.Left)
                If limitParam2 = True Then MastList.Columns.Add("Param2", 100, HorizontalAlignment.Left)
                If limitParam3 = True Then MastList.Columns.Add("Param3", 100, HorizontalAlignment.Left)
                If limitParam4 = True Then MastList.Columns.Add("Param4", 100, HorizontalAlignment.Left)
                If limitParam5 = True Then MastList.Columns.Add("Param5", 100, HorizontalAlignment.Left)
                If limitParam6 = True Then MastList.Columns.Add("Param6", 100, HorizontalAlignment.Left)
                If limitParam7 = True Then MastList.Columns.Add("Param7", 100, HorizontalAlignment.Left)
                If limitParam8 = True Then MastList.Columns.Add("Param8", 100, HorizontalAlignment.Left)
                If limitParam9 = True Then MastList.Columns.Add("Param9", 100, HorizontalAlignment.Left)
                If limitParam10 = True Then MastList.Columns.Add("Param10", 100, HorizontalAlignment.Left)
                If limitParam11 = True Then MastList.Columns.Add("Param11", 100, HorizontalAlignment.Left)
                If limitParam12 = True Then MastList.Columns.Add("Param12", 100, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("Pen. Qty. ", 100, HorizontalAlignment.Right)
            If ReportFilters(7) = "Y" Then MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If

            purview(MastList)
            MastList.View = Windows.Forms.View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' ary has 31 slots. The widest row uses 19: item, party, MC, 12 parameters, quantity,
            ' unit, price and amount.
            Dim ary(30) As String : Dim lvt As Windows.Forms.ListViewItem
            Dim num As Integer = 0, itemgrp As String = ""
            Call clears("DeliveryRentInItem", MastList)
            MastList.BeginUpdate()
            Dim rsReport As New ADODB.Recordset, sqlstring As String
            ' The outer select sums pending and quantity per group. Party, MC and the
            ' price/unit/amount fields are added only when their filter flag is Y, which matches
            ' the extra GROUP BY terms added at the end.
            sqlstring = " select vv.Item_name as iname,vv.Item_name1 as iname1,SUM(Pending) AS PENDING1,SUM(qty)AS qty1,VV.Para1 AS Paraa1,VV.Para2 AS Paraa2,VV.Para3 AS Paraa3,VV.Para4 AS Paraa4,VV.Para5 AS Paraa5,VV.Para6 AS Paraa6,VV.Para7 AS Paraa7,VV.Para8 AS Paraa8,VV.Para9 AS Paraa9,VV.Para10 AS Paraa10,VV.Para11 AS Paraa11,VV.Para12 AS Paraa12 "
            If ReportFilters(8) = "Y" Then sqlstring = sqlstring & " ,vv.Party_name as pname "
            If ReportFilters(6) = "Y" Then sqlstring = sqlstring & " ,vv.Mc_name as mname "
            If ReportFilters(7) = "Y" Then sqlstring = sqlstring & " ,vv.price as pricee,vv.unit_name as uname,sum(Amountt) as amount1  "

            sqlstring = sqlstring & "  from( "
            sqlstring = sqlstring & " SELECT "
            sqlstring = sqlstring & "  VR.dated,  (select seriescode from tran1 as t where t.vchcode=vr.vchcode) as series,vr.VchCode as vchcodee,vr.VchType as vchtypee"
            ' ReportFilters(5) is placed in the SQL as a master1 column name and gives the
            ' displayed item name (iname). Item_name1 is always m2.name, which the row Tag uses.
            sqlstring = sqlstring & " , VR.VchNo as Vchnoo, m1.name as Party_name, m2." & ReportFilters(5) & " as Item_name,m2.name as Item_name1, m3.name as Mc_name, VR.MainQty as qty , "
            ' Pending adds the summed adjustment quantity to the row's own quantity. If adjustment
            ' rows for the same item and RefCode sum to -4 against MainQty 10, Pending is 6. With
            ' no matching adjustment the IIF gives 10.
            sqlstring = sqlstring & " (MainQty + IIF(A.AdjQty IS NULL, 0, A.AdjQty)) AS Pending, "
            ' The unit is found by taking the item master's v1 value and reading the name of the
            ' master1 row with that code.
            sqlstring = sqlstring & "  (SELECT name FROM master1 WHERE code IN ( SELECT v1 FROM master1 WHERE mastertype = 6 And code = VR.ItemCode )) As unit_name,"
            ' Price is Amount divided by MainQty for each voucher row, and it becomes a grouping
            ' key when the price columns are shown.
            sqlstring = sqlstring & " vr.Para1,vr.Para2,vr.Para3,vr.Para4,vr.Para5,vr.Para6,vr.Para7,vr.Para8,vr.Para9,vr.Para10,vr.Para11,vr.Para12,VR.Amount / VR.MainQty As price, VR.Amount As Amountt "
            sqlstring = sqlstring & " FROM ((((VchItemRef As VR"
            sqlstring = sqlstring & " LEFT JOIN master1 As m1 On VR.PartyCode = m1.Code)"
            sqlstring = sqlstring & " LEFT JOIN master1 As m2 On VR.ItemCode = m2.Code)"
            sqlstring = sqlstring & " LEFT JOIN master1 As m3 On VR.MCCode = m3.Code)"
            ' Adjustments are rows with Method 2 and VchType 11, summed per ItemCode and RefCode.
            ' They are joined back to the type 4, Method 1 source rows filtered below.
            sqlstring = sqlstring & " LEFT JOIN (SELECT ItemCode, RefCode, SUM(MainQty) AS AdjQty FROM VchItemRef WHERE Method = 2 AND VchType = 11 "
            sqlstring = sqlstring & "     GROUP BY ItemCode, RefCode ) A ON A.ItemCode = VR.ItemCode AND A.RefCode = VR.RefCode) "
            sqlstring = sqlstring & " WHERE VR.VchType = 4 And VR.Method = 1 And vr.RecType In(66) "
            ' Both dates come from the filter list through funcDateSaver, and BETWEEN includes
            ' both ends.
            sqlstring = sqlstring & " And  dated between " & funcDateSaver(CDate(ReportFilters(3)), 0, False) & " And " & funcDateSaver(CDate(ReportFilters(4)), 0, False)

            If ReportFilters(0) = "ALL" Then
                sqlstring = sqlstring & ""
            ElseIf ReportFilters(0) = "GROUP" Then
                ' GROUP keeps items (mastertype 6) whose parentgrp is in the list converted from
                ' ReportFilters(1), with -1 added at its end.
                sqlstring = sqlstring & " And vr.itemcode In (Select code from master1 where mastertype=6 And parentgrp In (" & cvrtMsytr2Text(ReportFilters(1)) & "-1))"
            ElseIf ReportFilters(0) = "ONE" Then
                ' ONE matches the item by name or alias. Single quotes are doubled so the name
                ' stays inside the SQL literal.
                sqlstring = sqlstring & " And vr.itemcode In (Select code from master1 where  mastertype=6  And (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "') )"
            ElseIf ReportFilters(0) = "SELECTED" Then
                ' SELECTED inserts TempSelectedItem as it stands into the IN list of item codes.
                sqlstring = sqlstring & " and vr.itemcode in (" & TempSelectedItem & ")"
            End If
            ' All twelve parameters are always grouping keys. So when the parameter columns are
            ' hidden, rows that differ only in parameters still appear separately with identical
            ' visible cells. Party and MC group only when shown, so hiding them merges their
            ' quantities.
            sqlstring = sqlstring & " )as vv group by vv.Item_name,vv.Item_name1,vv.Para1,vv.Para2,vv.Para3,vv.Para4,vv.Para5,vv.Para6,vv.Para7,vv.Para8,vv.Para9,vv.Para10,vv.Para11,vv.Para12 "
            If ReportFilters(6) = "Y" Then sqlstring = sqlstring & " ,vv.Mc_name "
            If ReportFilters(8) = "Y" Then sqlstring = sqlstring & " ,vv.Party_name "
            If ReportFilters(7) = "Y" Then sqlstring = sqlstring & " ,vv.price ,vv.unit_name"
            rsReport = QueryExecutor.RunSqlQueryReturn(sqlstring, 1)
            reportCounter = 1
            ' CATEGORY changes only this heading. The query adds an item condition only for GROUP,
            ' ONE and SELECTED.
            If ReportFilters(0) = "ONE" Then
                Lbl_Header2.Text = "Account Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "ALL" Then
                Lbl_Header2.Text = "Account Name   : All"
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header2.Text = "Account Group : " & ReportFilters(1)
            ElseIf ReportFilters(0) = "SELECTED" Then
                Lbl_Header2.Text = "Account Name   : Selected"
            ElseIf ReportFilters(0) = "CATEGORY" Then
                Lbl_Header2.Text = "Account Category : " & ReportFilters(2)
            End If
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            ' The loop exits at once unless reportAbort is False when it starts, and nothing in
            ' this method clears it.
            Do While rsReport.EOF = False
                If reportAbort = True Then
                    Exit Do
                End If

                ' The progress value is computed before the counter moves on. For example, the 3rd
                ' of 200 records gives 1.5, which CInt rounds to 2, and the last record gives 100.
                PrgressBar.Value = CInt((reportCounter / rsReport.RecordCount) * 100)
                reportCounter += 1
                num = 0
                num = 0
                ' Groups whose pending sum is zero add no row. They still reach MoveNext below.
                If rsReport("Pending1").Value <> 0 Then
                    ' Consecutive rows with the same item show the name only on the first one.
                    ' Later rows get a blank first cell, and both branches leave num at 1.
                    If CStr(itemgrp) <> rsReport("iname").Value Then
                        ary(num) = rsReport("iname").Value
                        num += 1
                    Else
                        ary(num) = ""
                        num = 1
                    End If
                    itemgrp = rsReport("iname").Value
                    If ReportFilters(8) = "Y" Then
                        ary(num) = rsReport("pname").Value
                        num += 1
                    End If
                    If ReportFilters(6) = "Y" Then
                        ary(num) = rsReport("mname").Value
                        num += 1
                    End If
                    If ReportFilters(10) = "Y" Then
                        If limitParam1 = True Then
                            ' A null parameter code gives an empty cell. Otherwise MasterData
                            ' turns the code into its display name.
                            If Not IsDBNull(rsReport("Paraa1").Value) Then ary(num) = MasterData.MasterParameterCode2Name(rsReport("Paraa1").Value) Else ary(num) = ""
                            num += 1
                        End If
                        If limitParam2 = True Then
                            If Not IsDBNull(rsReport("Paraa2").Value) Then ary(num) = MasterData.MasterParameterCode2Name(rsReport("Paraa2").Value) Else ary(num) = ""
                            num += 1
                        End If
                        If limitParam3 = True Then
                            If Not IsDBNull(rsReport("paraa3").Value) Then ary(num) = MasterData.MasterParameterCode2Name(rsReport("paraa3").Value) Else ary(num) = ""
                            num += 1
                        End If
                        If limitParam4 = True Then
                            If Not IsDBNull(rsReport("paraa4").Value) Then ary(num) = MasterData.MasterParameterCode2Name(rsReport("paraa4").Value) Else ary(num) = ""
                            num += 1
                        End If
                        If limitParam5 = True Then
                            If Not IsDBNull(rsReport("paraa5").Value) Then ary(num) = MasterData.MasterParameterCode2Name(rsReport("paraa5").Value) Else ary(num) = ""
                            num += 1
                        End If
                        If limitParam6 = True Then
                            If Not IsDBNull(rsReport("paraa6").Value) Then ary(num) = MasterData.MasterParameterCode2Name(rsReport("paraa6").Value) Else ary(num) = ""
                            num += 1
                        End If
                        If limitParam7 = True Then
                            If Not IsDBNull(rsReport("paraa7").Value) Then ary(num) = MasterData.MasterParameterCode2Name(rsReport("paraa7").Value) Else ary(num) = ""
                            num += 1
                        End If
                        If limitParam8 = True Then
                            If Not IsDBNull(rsReport("paraa8").Value) Then ary(num) = MasterData.MasterParameterCode2Name(rsReport("paraa8").Value) Else ary(num) = ""
                            num += 1
                        End If
                        If limitParam9 = True Then
                            If Not IsDBNull(rsReport("paraa9").Value) Then ary(num) = MasterData.MasterParameterCode2Name(rsReport("paraa9").Value) Else ary(num) = ""
                            num += 1
                        End If
                        If limitParam10 = True Then
                            If Not IsDBNull(rsReport("paraa10").Value) Then ary(num) = MasterData.MasterParameterCode2Name(rsReport("paraa10").Value) Else ary(num) = ""
                            num += 1
                        End If
                        If limitParam11 = True Then
                            If Not IsDBNull(rsReport("paraa11").Value) Then ary(num) = MasterData.MasterParameterCode2Name(rsReport("paraa11").Value) Else ary(num) = ""
                            num += 1
                        End If
                        If limitParam12 = True Then
                            If Not IsDBNull(rsReport("paraa12").Value) Then ary(num) = MasterData.MasterParameterCode2Name(rsReport("paraa12").Value) Else ary(num) = ""
                            num += 1
                        End If
                    End If
                    ary(num) = curFormat(rsReport("Pending1").Value, BPrtInfoOptions.QtyDecimal)
                    ' A blank footer slot is set to 0 first, because CDbl cannot convert an empty
                    ' string.
                    If Len(Trim(Throw_Total_Footer(num))) = 0 Then Throw_Total_Footer(num) = 0
                    ' Every displayed pending quantity adds to the footer slot for the Pen. Qty.
                    ' column, formatted with the quantity decimals.
                    Throw_Total_Footer(num) = fcurrency(CDbl(Throw_Total_Footer(num)) + CDbl(rsReport("Pending1").Value), BPrtInfoOptions.QtyDecimal)
                    num += 1
                    If ReportFilters(7) = "Y" Then
                        ' A null unit gives an empty cell, so the later cells keep their
                        ' positions.
                        If Not IsDBNull(rsReport("uname").Value) Then ary(num) = rsReport("uname").Value Else ary(num) = ""
                        num += 1
                    End If
                    If ReportFilters(7) = "Y" Then
                        ary(num) = fcurrency(CDbl(rsReport("pricee").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                        num += 1
                        ' The row shows the amount as a positive number. The footer below adds the
                        ' signed value, so negative amounts lower the total while appearing
                        ' positive in their rows.
                        If rsReport("amount1").Value < 0 Then
                            ary(num) = fcurrency(CDbl(rsReport("amount1").Value * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                        Else
                            ary(num) = fcurrency(CDbl(rsReport("amount1").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        If Len(Trim(Throw_Total_Footer(num))) = 0 Then Throw_Total_Footer(num) = 0
                        Throw_Total_Footer(num) = fcurrency(CDbl(Throw_Total_Footer(num)) + CDbl(rsReport("amount1").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                        num += 1
                    End If
                    Call filler(MastList, ary, 0, 1, 1, 1, 0)
                    ' The item is built from all of ary, including slots left from earlier rows
                    ' past the last column. The ListView shows only as many subitems as there are
                    ' columns.
                    lvt = New Windows.Forms.ListViewItem(ary)
                    ' The Tag is a semicolon-separated record: a report key, the party name (empty
                    ' when the party column is hidden), the item's master name, "ONE", two empty
                    ' fields, and the from and to dates.
                    If ReportFilters(8) = "Y" Then
                        lvt.Tag = "DeliveryRentInItemdl" & ";" & rsReport("pname").Value & ";" & rsReport("iname1").Value & ";" & "ONE" & ";" & "" & ";" & "" & ";" & ReportFilters(3) & ";" & ReportFilters(4)           'for passing voucher data
                    Else
                        lvt.Tag = "DeliveryRentInItemdl" & ";" & "" & ";" & rsReport("iname1").Value & ";" & "ONE" & ";" & "" & ";" & "" & ";" & ReportFilters(3) & ";" & ReportFilters(4) 'for passing voucher data
                    End If

                    MastList.Items.Add(lvt)
                End If

                ' Moves to the next record for every group, including skipped ones, so the loop
                ' cannot stall.
                rsReport.MoveNext()

            Loop
            rsReport.Close()
        End If
        ' The result of subshowTotal replaces the ByRef footer array, so the caller sees the final
        ' totals.
        Throw_Total_Footer = subshowTotal(MastList, Throw_Total_Footer)
        MastList.EndUpdate()
        ' Leaves reportAbort True after every call, so the caller must clear it before the next
        ' load can produce rows.
        tmpentercnt = True : reportAbort = True
        PrgressBar.Visible = False
        Windows.Forms.Application.DoEvents()

    End Sub

End Class
