' Two report builders fill a ListView with rent-in quantities: one lists the individual receipt
' and return rows for one party, item and reference, and the other sums receipts per party, item,
' unit and MC. Each first checks the refresh checkbox and the ByRef ReportReload flag, and only
' rebuilds when they are not both set. A rebuild clears the list, adds columns, builds an
' Access-style SQL string from positional ReportFilters slots and runs it through QueryExecutor.
' It then walks the recordset, adding one ListViewItem per row and adding quantities into
' Throw_Total_Footer by column index. Both loops stop early when AppGlobals.reportAbort is True,
' and both methods set that flag to True and hide the progress bar when they finish.
Imports VB = Microsoft.VisualBasic
Partial Public Class MixReport2

    ''' <summary>
    ''' Lists the rent-in rows for a single party, item and reference code within a date range.
    ''' Receipts are VchType 4, method 1, RecType 66, and returns are VchType 11, method 2, RecType
    ''' 67. Positive MainQty goes under Ref. Qty and negative MainQty under Adj. Qty.
    ''' </summary>
    Sub loadDeliveryRentInDet(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)

        Dim xx As CheckBox = RefreshReport
        If xx.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
            LableHading.Text = "Rent In (Party Wise)- details "
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            loaddate2grid(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            loaddate2grid(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Called with this report's key before any columns exist. The columns added next must
            ' match the listCol positions used in the loop.
            ExpandableColNoTotalArray("DeliveryRentInDet", MastList)

            ' Column indices are Date 0, Due Date 1, Vch. No. 2, Type 3, Item Name 4, Unit 5, Ref.
            ' Qty. 6 and Adj. Qty 7. The footer totals below are stored at indices 6 and 7, so
            ' adding or reordering columns shifts them.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)


            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Type", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)

            MastList.Columns.Add("Ref. Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)

            ' One buffer is reused for every row. Slots 0 to 15 are blanked at the top of each
            ' pass so that a row with a null MainQty does not show the previous row's unit or
            ' quantities.
            Dim Item(40) As String
            Dim ListItm As ListViewItem
            Dim listCol As Integer
            Dim vchcode As Long = -1
            Dim vchtype As Long = -1
            Dim refcode As Long = -1
            Dim SqlStr As String



            ' ReportFilters is positional: 0 is the party name, 1 the item name, 5 and 6 the from
            ' and to dates, and 8 the reference code.
            Lbl_Header2.Text = "Party Name : " & ReportFilters.Item(0)
            Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(1)


            ' Company date type decides the format: EnglishDate goes through DateFromulate,
            ' anything else is shown as dd-MM-yyyy. The row loop uses the same rule.
            If AppGlobals.Comp_CompanyDateType = EnglishDate Then
                Lbl_Header5.Text = "From : " & DateFromulate(CDate(ReportFilters(5))) & " To : " & DateFromulate(CDate(ReportFilters(6)))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy")
            End If
            ' =================================

            SqlStr = "select * from ("
            ' The first branch holds receipts. Pending is MainQty plus the summed MainQty of
            ' VchType 4, method 2 rows with the same item and reference code. The IIF turns a
            ' missing LEFT JOIN match into 0, so a receipt with no adjustments has Pending equal
            ' to MainQty.
            SqlStr = SqlStr & " select Dated,DueDate,VchNo,vchcode,VchType,m1.Name as iname,vr.ItemCode,vr.refcode,"
            ' Correlated lookup of the voucher's series code from Tran1; it ends up in the row
            ' Tag.
            SqlStr = SqlStr & "(SELECT SeriesCode FROM Tran1 t WHERE t.VchCode = VR.VchCode) AS Series, "
            ' The unit name comes from the Master1 row whose code sits in the item master's v1
            ' field (MasterType 6).
            SqlStr = SqlStr & " (SELECT Name FROM Master1 WHERE Code IN "
            SqlStr = SqlStr & "(SELECT v1 FROM Master1 WHERE MasterType = 6 AND Code = vr.ItemCode)) AS Unit_name,MainQty,MainQty + IIF(A.AdjQty IS NULL, 0, A.AdjQty) AS Pending,RefNo from"
            SqlStr = SqlStr & " ((VchItemRef as vr LEFT JOIN Master1 AS m1 ON VR.ItemCode = m1.Code) "
            SqlStr = SqlStr & " LEFT JOIN (SELECT ItemCode, RefCode, SUM(MainQty) AS AdjQty FROM VchItemRef WHERE Method = 2 AND VchType = 4"
            SqlStr = SqlStr & "    GROUP BY ItemCode, RefCode ) A ON A.ItemCode = VR.ItemCode AND A.RefCode = VR.RefCode) "

            ' Names are turned into codes with MasterName2Code, using type 6 for items and 2 for
            ' parties. Val makes a non-numeric reference filter 0.
            SqlStr = SqlStr & " where VchType = 4 And vr.ItemCode =" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0)
            SqlStr = SqlStr & " And method = 1 And RecType = 66 "
            SqlStr = SqlStr & " and PartyCode =" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "  and vr.refcode =" & Val(ReportFilters.Item(8)) & " "
            ' BETWEEN includes both end dates.
            SqlStr = SqlStr & " and dated between " & Date2StrQuery(CDate(ReportFilters(5)), 0, False) & "  and " & Date2StrQuery(CDate(ReportFilters(6)), 0, False)

            ' UNION ALL keeps every row from both branches without removing duplicates.
            SqlStr = SqlStr & "   union all "

            SqlStr = SqlStr & " select Dated,DueDate,VchNo,vchcode,VchType,m1.Name as iname,vr.ItemCode,vr.refcode,"
            SqlStr = SqlStr & "(SELECT SeriesCode FROM Tran1 t WHERE t.VchCode = VR.VchCode) AS Series, "
            SqlStr = SqlStr & " (SELECT Name FROM Master1 WHERE Code IN "
            SqlStr = SqlStr & "(SELECT v1 FROM Master1 WHERE MasterType = 6 AND Code = vr.ItemCode)) AS Unit_name,MainQty,MainQty + IIF(A.AdjQty IS NULL, 0, A.AdjQty) AS Pending,RefNo from"
            SqlStr = SqlStr & " (( VchItemRef as vr LEFT JOIN Master1 AS m1 ON VR.ItemCode = m1.Code) "
            ' The second branch holds returns (VchType 11). Its adjustment subquery sums VchType
            ' 11, method 1 rows, mirroring the receipt branch with the methods swapped.
            SqlStr = SqlStr & " LEFT JOIN (SELECT ItemCode, RefCode, SUM(MainQty) AS AdjQty FROM VchItemRef WHERE Method = 1 AND VchType = 11"
            SqlStr = SqlStr & "      GROUP BY ItemCode, RefCode ) A ON A.ItemCode = VR.ItemCode AND A.RefCode = VR.RefCode)"

            SqlStr = SqlStr & " where VchType = 11 And vr.ItemCode =" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0)
            SqlStr = SqlStr & " And method = 2 And RecType = 67  "
            SqlStr = SqlStr & " and PartyCode =" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "  and vr.refcode =" & Val(ReportFilters.Item(8)) & ""
            ' Zero quantities are dropped after the union. Every remaining row therefore has a
            ' nonzero MainQty and fills exactly one of the two quantity columns.
            SqlStr = SqlStr & " and dated between " & Date2StrQuery(CDate(ReportFilters(5)), 0, False) & "  and " & Date2StrQuery(CDate(ReportFilters(6)), 0, False) & ") as v where MainQty <>0 "


            Dim rs As New ADODB.Recordset
            rs = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
            Dim tmpentercnt As Long
            tmpentercnt = 1
            Do While rs.EOF = False
                If AppGlobals.reportAbort = True Then Exit Do
                ' Percentage of rows processed. The counter starts at 1, so with 12 records the
                ' third row sets 3/12*100 = 25 and the last row reaches 100.
                PrgressBar.Value = (tmpentercnt / rs.RecordCount) * 100
                tmpentercnt = tmpentercnt + 1
                Item(0) = ""
                Item(1) = ""
                Item(2) = ""
                Item(3) = ""
                Item(4) = ""
                Item(5) = ""
                Item(6) = ""
                Item(7) = ""
                Item(8) = ""
                Item(9) = ""
                Item(10) = ""
                Item(11) = ""
                Item(12) = ""
                Item(13) = ""
                Item(14) = ""
                Item(15) = ""


                listCol = 0
                If AppGlobals.Comp_CompanyDateType = EnglishDate Then
                    Item(listCol) = DateFromulate(CDate(rs("Dated").Value))
                Else
                    Item(listCol) = Format(rs("Dated").Value, "dd-MM-yyyy")
                End If
                listCol = listCol + 1
                If AppGlobals.Comp_CompanyDateType = EnglishDate Then
                    Item(listCol) = DateFromulate(CDate(rs("DueDate").Value))
                Else
                    Item(listCol) = Format(rs("DueDate").Value, "dd-MM-yyyy")
                End If
                listCol = listCol + 1

                ' A negative voucher code shows the stored reference number instead of a voucher
                ' number.
                If rs.Fields("vchcode").Value < 0 Then
                    Item(listCol) = Trim(rs.Fields("refno").Value)
                    listCol = listCol + 1
                Else
                    Item(listCol) = Trim(rs.Fields("VchNo").Value)
                    listCol = listCol + 1
                End If



                Item(listCol) = MasterData.Vchtype2ShortName(rs.Fields("vchtype").Value)
                listCol = listCol + 1
                vchcode = rs.Fields("vchcode").Value
                refcode = rs.Fields("refcode").Value

                Item(listCol) = rs("iname").Value
                listCol = listCol + 1

                ' When MainQty is null, the unit and both quantity cells keep the blanks set
                ' above.
                If IsDBNull(rs.Fields("MainQty").Value) = False Then
                    Item(listCol) = rs.Fields("Unit_name").Value
                    listCol = listCol + 1

                    ' Footer cells are strings; a blank cell is first set to 0, and the sum is
                    ' re-rounded to 2 places after each addition. For example, a row with MainQty
                    ' -3.5 shows 3.5 under Adj. Qty and raises footer cell 7 from 10 to 13.5.
                    If rs("MainQty").Value > 0 Then
                        Item(listCol) = RoundValue(rs("MainQty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(listCol))) = 0 Then Throw_Total_Footer(listCol) = 0
                        Throw_Total_Footer(listCol) = RoundValue(CDbl(Throw_Total_Footer(listCol)) + CDbl((rs("MainQty").Value)), 2)
                        listCol = listCol + 1
                    Else
                        Item(listCol) = ""
                        listCol = listCol + 1
                    End If
                    If rs("MainQty").Value < 0 Then
                        Item(listCol) = RoundValue((rs("MainQty").Value) * -1, 2)
                        If Len(Trim(Throw_Total_Footer(listCol))) = 0 Then Throw_Total_Footer(listCol) = 0
                        Throw_Total_Footer(listCol) = RoundValue(CDbl(Throw_Total_Footer(listCol)) + CDbl((rs("MainQty").Value * -1)), 2)
                        listCol = listCol + 1
                    Else
                        Item(listCol) = ""
                        listCol = listCol + 1
                    End If
                End If

                ListItm = New ListViewItem(Item)
                ' The Tag has the form vchcode;series;vchtype; and keeps a trailing semicolon.
                ListItm.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("series").Value & ";" & rs.Fields("vchtype").Value & ";"

                MastList.Items.Add(ListItm)
                rs.MoveNext()
            Loop
        End If


        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' The loops exit on their first pass while this flag is True, so it must be False before
        ' another build can list any rows.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False

        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Summarises rent-in receipts (VchType 4, method 1, RecType 66) by party, item, unit and MC
    ''' name. It shows the summed quantity and the summed pending quantity, where pending is reduced
    ''' by VchType 11, method 2 adjustments on the same item and reference code.
    ''' </summary>
    Sub loadDeliveryRentInPartydl(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim xx As CheckBox = RefreshReport
        If xx.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else

            ReportReload = True
            LableHading.Text = "Pending Rent In Details(Party Wise)"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            loaddate2grid(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' Column indices are Party Name 0, Item Name 1, Unit 2, Ref. Qty. 3 and Pen. Qty 4;
            ' the footer totals use indices 3 and 4.
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Ref. Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pen. Qty", 100, HorizontalAlignment.Right)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True


            Dim Item(30) As String
            Dim ListItm As ListViewItem
            Dim listCol As Integer = 0
            Dim grp As String = ""

            ExpandableColNoTotalArray("DeliveryRentInPartydl", MastList)
            ' Repainting stays suspended until EndUpdate, which sits after the If and therefore
            ' runs on both paths.
            MastList.BeginUpdate()
            Dim sqlStr As String
            Dim RsSumGp As New ADODB.Recordset
            ' The outer query sums quantity and pending per party, item, unit and MC group taken
            ' from the inner per-row select.
            sqlStr = " Select v.party_name as pname,v.Item_name as iname,v.unit_name as uname,sum(qty)as qty1,sum(Pending) as pending1 ,v.Mc_name as mcname from( "
            sqlStr = sqlStr & " SELECT "
            sqlStr = sqlStr & "  vr.RefNo as refnoo,VR.dated,  (select seriescode from tran1 as t where t.vchcode=vr.vchcode) as series,vr.VchCode as vchcodee,vr.VchType as vchtypee"
            sqlStr = sqlStr & " , VR.VchNo as Vchnoo, m1.name as Party_name, m2.name as Item_name, m3.name as Mc_name, VR.MainQty as qty , "
            ' A receipt with no matching adjustment rows keeps its full MainQty as pending,
            ' because the IIF replaces the null join result with 0.
            sqlStr = sqlStr & "   vr.MainQty + IIF(A.AdjQty IS NULL, 0, A.AdjQty) AS Pending, "
            sqlStr = sqlStr & "  (SELECT name FROM master1 WHERE code IN ( SELECT v1 FROM master1 WHERE mastertype = 6 AND code = VR.ItemCode )) AS unit_name,"
            sqlStr = sqlStr & " vr.Para1,vr.Para2,vr.Para3,vr.Para4,vr.Para5,vr.Para6,vr.Para7,vr.Para8,vr.Para9,vr.Para10,vr.Para11,vr.Para12,VR.Amount / VR.MainQty AS price, VR.Amount as Amountt "
            sqlStr = sqlStr & " FROM ((((VchItemRef AS VR"
            sqlStr = sqlStr & " LEFT JOIN master1 AS m1 ON VR.PartyCode = m1.Code) "
            sqlStr = sqlStr & " LEFT JOIN master1 AS m2 ON VR.ItemCode = m2.Code)"
            sqlStr = sqlStr & " LEFT JOIN master1 AS m3 ON VR.MCCode = m3.Code)"
            sqlStr = sqlStr & " LEFT JOIN (SELECT ItemCode, RefCode, SUM(MainQty) AS AdjQty FROM VchItemRef WHERE Method = 2 AND VchType = 11 " &
                        "   GROUP BY ItemCode, RefCode ) as A ON A.ItemCode = VR.ItemCode AND A.RefCode = VR.RefCode) "
            sqlStr = sqlStr & " WHERE VR.VchType = 4 AND VR.Method = 1 and vr.RecType in(66) "
            sqlStr = sqlStr & " and  dated between " & Date2StrQuery(CDate(ReportFilters(5)), 0, False) & " and " & Date2StrQuery(CDate(ReportFilters(6)), 0, False)
            ' Slot 0 is either a concrete party name or one of the mode keywords. Only a real name
            ' is turned into a party code here; the keywords are handled below.
            If ReportFilters.Item(0) <> "" AndAlso Array.IndexOf(New String() {"ALL", "GROUP", "ONE", "SELECTED", "CATEGORY"}, CStr(ReportFilters.Item(0))) < 0 Then
                sqlStr = sqlStr & " and vr.PartyCode = " & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0)
            End If
            ' In GROUP mode, slot 1 holds the group name rather than an item, so the item filter
            ' is skipped.
            If ReportFilters.Item(1) <> "" AndAlso CStr(ReportFilters.Item(0)) <> "GROUP" Then
                sqlStr = sqlStr & " and vr.itemCode = " & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0)
            End If
            ' Slot 4 is an MC name, resolved with master type 11.
            If ReportFilters.Item(4) <> "" Then
                sqlStr = sqlStr & " and vr.mccode = " & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0)
            End If


            ' ALL adds no condition, and CATEGORY adds none in the SQL either, only a heading.
            If ReportFilters.Item(0) = "ALL" Then
                sqlStr = sqlStr + ""
            ElseIf ReportFilters.Item(0) = "GROUP" Then
                ' The literal -1 is appended as the last entry of the parentgrp IN list.
                sqlStr = sqlStr + " and partycode in (select code from master1 where mastertype=2 and parentgrp in (" + ConvertedVchType(ReportFilters.Item(1), False) + "-1))"
            ElseIf ReportFilters.Item(0) = "ONE" Then
                ' Single quotes in the name are doubled, and the party matches on either its name
                ' or its alias.
                sqlStr = sqlStr + " and partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(CStr(ReportFilters.Item(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters.Item(2)), "'", "''") & "') )"
            ElseIf ReportFilters.Item(0) = "SELECTED" Then
                sqlStr = sqlStr + " and partycode in (" & AppGlobals.TempSelectedAccount & ")"
            End If

            sqlStr = sqlStr + " ) as v  group by v.Item_name,v.unit_name,v.Mc_name,v.Party_name "
            RsSumGp = QueryExecutor.RunSqlQueryReturn(sqlStr, 1)
            Dim tmpentercnt As Long
            tmpentercnt = 1
            ' Heading text follows the same mode keyword that chose the SQL filter.
            If ReportFilters.Item(0) = "ONE" Then
                Lbl_Header2.Text = "Account Name : " & ReportFilters(2)
            ElseIf ReportFilters.Item(0) = "ALL" Then
                Lbl_Header2.Text = "Account Name   : All"
            ElseIf ReportFilters.Item(0) = "GROUP" Then
                Lbl_Header2.Text = "Account Group : " & ReportFilters.Item(1)
            ElseIf ReportFilters.Item(0) = "SELECTED" Then
                Lbl_Header2.Text = "Account Name   : Selected"
            ElseIf ReportFilters.Item(0) = "CATEGORY" Then
                Lbl_Header2.Text = "Account Category : " & ReportFilters.Item(2)
            End If
            ' Unlike the detail report, this heading always uses dd-MM-yyyy regardless of the
            ' company date type.
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy")

            Do While RsSumGp.EOF = False
                If AppGlobals.reportAbort = True Then Exit Do



                PrgressBar.Value = (tmpentercnt / RsSumGp.RecordCount) * 100
                tmpentercnt = tmpentercnt + 1
                listCol = 0
                ' The party name is blanked only when the same party arrives in consecutive rows,
                ' so repeated names appear only if the recordset interleaves parties.
                If grp <> RsSumGp.Fields("pname").Value Then
                    Item(listCol) = RsSumGp.Fields("pname").Value
                    listCol = listCol + 1
                Else
                    Item(listCol) = ""
                    listCol = 1
                End If
                grp = RsSumGp.Fields("pname").Value
                Item(listCol) = RsSumGp.Fields("iname").Value
                listCol = listCol + 1
                Item(listCol) = RsSumGp.Fields("uname").Value
                listCol = listCol + 1
                ' The cell is formatted with the quantity decimal setting, while the footer sum is
                ' rounded to the currency decimal places. The displayed total can therefore carry
                ' a different precision than the rows.
                Item(listCol) = FormatQuantity(RsSumGp.Fields("qty1").Value, objQtySettings.QtyDecimal)
                If Len(Trim(Throw_Total_Footer(listCol))) = 0 Then Throw_Total_Footer(listCol) = 0
                Throw_Total_Footer(listCol) = RoundValue(CDbl(Throw_Total_Footer(listCol)) + CDbl(RsSumGp.Fields("qty1").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                listCol = listCol + 1
                Item(listCol) = FormatQuantity(RsSumGp.Fields("Pending1").Value, objQtySettings.QtyDecimal)
                If Len(Trim(Throw_Total_Footer(listCol))) = 0 Then Throw_Total_Footer(listCol) = 0
                Throw_Total_Footer(listCol) = RoundValue(CDbl(Throw_Total_Footer(listCol)) + CDbl(RsSumGp.Fields("Pending1").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                listCol = listCol + 1

                loaditemstoExpandableListview(MastList, Item, 0, 1, 1, 1, 0)
                ListItm = New ListViewItem(Item)
                ' The Tag has the form key;item;party;ONE;;mcname;from;to; and contains the
                ' report's own from and to date filters.
                ListItm.Tag = "DeliveryRentInPartyDet;" & RsSumGp.Fields("iname").Value & ";" & RsSumGp.Fields("pname").Value & ";" & "ONE" & ";" & "" & ";" & RsSumGp.Fields("mcname").Value & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";"
                MastList.Items.Add(ListItm)
                RsSumGp.MoveNext()
            Loop
        End If
        MastList.EndUpdate()

        ' These resets run on both paths, so a skipped rebuild also hides the progress bar and
        ' leaves the abort flag set.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False

        Application.DoEvents()
    End Sub

End Class
