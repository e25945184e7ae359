' Builds a rent-in statement in a ListView from voucher item references, with each reference's
' adjusted and pending quantities joined in. The method first decides whether to rebuild at all.
' It then lays out columns from the report filters and the configured number of inventory
' parameters, queries the matching rows, and writes one list row per record while adding running
' totals into footer slots. ReportFilters is read by position: 0 is account scope, 1 group, 2 name
' or category, 3 series, 4 and 5 the date range, 6 the Master1 column shown as party name, and 7,
' 8 and 9 the "Y" flags for material centre, price and parameter columns. The column layout and
' the per-row filling of Values are driven by the same flags, so each value lands under its own
' header. At the end, AppGlobals.reportAbort and AppGlobals.tmpentercnt are set to True.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports ADODB
Partial Public Class ChallanRepModule

    ''' <summary>
    ''' ReportReload and Throw_Total_Footer are ByRef, so the caller sees both the reload mark and
    ''' the footer totals this call produces.
    ''' </summary>
    Public Sub loadDeliveryRentIn(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim TempIdx As Long

        Dim K As Object

        ' A second call with the refresh box checked skips the whole build and jumps to the shared
        ' finishing code, which sets the abort flags and hides the progress bar.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo L2
        End If

        ' Marks the report as loaded, so a later call with the refresh box checked takes the early
        ' exit above.
        ReportReload = True

        LableHading.Text = "Rent In Statement"

        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        clear_Labels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim Param1 As Boolean = False
        Dim Param2 As Boolean = False
        Dim Param3 As Boolean = False
        Dim Param4 As Boolean = False
        Dim Param5 As Boolean = False
        Dim Param6 As Boolean = False
        Dim Param7 As Boolean = False
        Dim Param8 As Boolean = False
        Dim Param9 As Boolean = False
        Dim Param10 As Boolean = False
        Dim Param11 As Boolean = False
        Dim Param12 As Boolean = False

        ' The descending >= checks switch on a prefix of the flags. For example, NumberofParameter
        ' = 3 sets Param1 to Param3 and leaves Param4 to Param12 False. When ParameterDetails is
        ' False, every flag stays False, so no parameter columns appear even if filter 9 is "Y".
        If InventorySettings.ParameterDetails = True Then
            If InventorySettings.udtInvParameterDet.NumberofParameter >= 12 Then Param12 = True
            If InventorySettings.udtInvParameterDet.NumberofParameter >= 11 Then Param11 = True
            If InventorySettings.udtInvParameterDet.NumberofParameter >= 10 Then Param10 = True
            If InventorySettings.udtInvParameterDet.NumberofParameter >= 9 Then Param9 = True
            If InventorySettings.udtInvParameterDet.NumberofParameter >= 8 Then Param8 = True
            If InventorySettings.udtInvParameterDet.NumberofParameter >= 7 Then Param7 = True
            If InventorySettings.udtInvParameterDet.NumberofParameter >= 6 Then Param6 = True
            If InventorySettings.udtInvParameterDet.NumberofParameter >= 5 Then Param5 = True
            If InventorySettings.udtInvParameterDet.NumberofParameter >= 4 Then Param4 = True
            If InventorySettings.udtInvParameterDet.NumberofParameter >= 3 Then Param3 = True
            If InventorySettings.udtInvParameterDet.NumberofParameter >= 2 Then Param2 = True
            If InventorySettings.udtInvParameterDet.NumberofParameter >= 1 Then Param1 = True
        End If

        ' The first four columns always exist, which fixes Item Details at index 3. The row loop
        ' relies on this when it jumps straight to index 3 for a repeated voucher.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
        MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
        ' With Option Strict Off, the Object items of ReportFilters are compared to "Y" as
        ' strings.
        If ReportFilters.Item(7) = "Y" Then
            MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
        End If

        If ReportFilters.Item(9) = "Y" Then
            If Param1 = True Then
                MastList.Columns.Add("Param1", 100, HorizontalAlignment.Left)
            End If
            If Param2 = True Then
                MastList.Columns.Add("Param2", 100, HorizontalAlignment.Left)
            End If
            If Param3 = True Then
                MastList.Columns.Add("Param3", 100, HorizontalAlignment.Left)
            End If
            If Param4 = True Then
                MastList.Columns.Add("Param4", 100, HorizontalAlignment.Left)
            End If
            If Param5 = True Then
                MastList.Columns.Add("Param5", 100, HorizontalAlignment.Left)
            End If
            If Param6 = True Then
                MastList.Columns.Add("Param6", 100, HorizontalAlignment.Left)
            End If
            If Param7 = True Then
                MastList.Columns.Add("Param7", 100, HorizontalAlignment.Left)
            End If
            If Param8 = True Then
                MastList.Columns.Add("Param8", 100, HorizontalAlignment.Left)
            End If
            If Param9 = True Then
                MastList.Columns.Add("Param9", 100, HorizontalAlignment.Left)
            End If
            If Param10 = True Then
                MastList.Columns.Add("Param10", 100, HorizontalAlignment.Left)
            End If
            If Param11 = True Then
                MastList.Columns.Add("Param11", 100, HorizontalAlignment.Left)
            End If
            If Param12 = True Then
                MastList.Columns.Add("Param12", 100, HorizontalAlignment.Left)
            End If
        End If

        ' Quantity columns follow the optional ones, so their positions shift. With the material
        ' centre column and three parameters, Ref. Qty. sits at 4 + 1 + 3 = 8.
        MastList.Columns.Add("Ref.  Qty.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Adj. Qty.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Pen. Qty. ", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
        If ReportFilters.Item(8) = "Y" Then
            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If

        CreateHeader(MastList)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True


        ' Values has 31 slots (0 to 30). The widest layout is 4 + 1 + 12 + 4 + 2 = 23 columns, so
        ' every index the loop reaches fits.
        Dim Values(30) As String
        Dim NewItem As ListViewItem
        Dim I1 As Integer = 0

        RsetIdx("DeliveryRentIn", MastList)

        MastList.BeginUpdate()

        ' Starting LastCode at -99999 ensures the first record always prints its date, voucher
        ' number and party.
        Dim DeliveryRentIn As String : Dim LastCode As Long : LastCode = -99999
        Dim vch_list As New Recordset
        ' The query is assembled as one string. Parenthesised join chains and IIF are Access SQL
        ' syntax.
        DeliveryRentIn = "  Select  VR.Dated, "
        DeliveryRentIn = DeliveryRentIn & " (SELECT SeriesCode FROM Tran1 t WHERE t.VchCode = VR.VchCode) As Series "
        DeliveryRentIn = DeliveryRentIn & " ,VR.VchCode AS vchcodee,VR.VchType AS vchtypee,VR.VchNo   AS Vchnoo,VR.PartyCode,VR.ItemCode,VR.MCCode "
        ' ReportFilters.Item(6) is pasted in as a column name of m1 and becomes Party_name.
        ' Party_name1 is always m1.Name and is used only in the row Tag.
        DeliveryRentIn = DeliveryRentIn & " ," & "m1" & "." & ReportFilters.Item(6) & " AS Party_name,m1.Name AS Party_name1, m2.Name AS Item_name, m3.Name AS Mc_name "

        DeliveryRentIn = DeliveryRentIn & " ,vr.RefCode as refcodee "
        DeliveryRentIn = DeliveryRentIn & " ,VR.MainQty AS Qty "
        DeliveryRentIn = DeliveryRentIn & " ,IIF(A.AdjQty Is NULL, 0, A.AdjQty) AS Adj_qty "
        ' Pending is MainQty plus the summed adjustments. For MainQty 10 and AdjQty -4 it gives 6,
        ' and a reference with no adjustments gets 10 + 0 = 10.
        DeliveryRentIn = DeliveryRentIn & " ,VR.MainQty + IIF(A.AdjQty Is NULL, 0, A.AdjQty) AS Pending "
        ' Unit names come from the item's Master1 row (MasterType 6): v1 gives the main unit name,
        ' v4 the alternate unit and v8 the sub unit.
        DeliveryRentIn = DeliveryRentIn & " ,(SELECT Name FROM Master1 WHERE Code IN (SELECT v1 FROM Master1 WHERE MasterType = 6 AND Code = VR.ItemCode)) AS Unit_name "
        DeliveryRentIn = DeliveryRentIn & " ,VR.AltQty AS AltQty "
        DeliveryRentIn = DeliveryRentIn & " ,IIF(AQ.AdjQty Is NULL, 0, AQ.AdjQty) AS Alt_Adj_qty "
        DeliveryRentIn = DeliveryRentIn & " ,VR.MainQty + IIF(AQ.AdjQty Is NULL, 0, AQ.AdjQty) AS A_Pending "
        DeliveryRentIn = DeliveryRentIn & " ,(SELECT Name FROM Master1 WHERE Code IN (SELECT v4 FROM Master1 WHERE MasterType = 6 AND Code = VR.ItemCode)) AS Alt_Unit_name "
        DeliveryRentIn = DeliveryRentIn & " ,VR.SubQty AS SubQty "
        DeliveryRentIn = DeliveryRentIn & " ,IIF(SQ.AdjQty Is NULL, 0, SQ.AdjQty) AS Sub_Adj_qty "
        DeliveryRentIn = DeliveryRentIn & " ,VR.MainQty + IIF(SQ.AdjQty Is NULL, 0, SQ.AdjQty) AS S_Pending "
        DeliveryRentIn = DeliveryRentIn & " ,(SELECT Name FROM Master1 WHERE Code IN (SELECT v8 FROM Master1 WHERE MasterType = 6 AND Code = VR.ItemCode)) AS Sub_Unit_name "
        DeliveryRentIn = DeliveryRentIn & " ,VR.Para1, VR.Para2, VR.Para3, VR.Para4, VR.Para5, VR.Para6, VR.Para7, VR.Para8, VR.Para9, VR.Para10, VR.Para11, VR.Para12 "
        ' Price is Amount divided by MainQty, returning 0 when the quantity is null or zero so the
        ' query does not divide by zero. For example, Amount 500 and MainQty 20 give 25.
        DeliveryRentIn = DeliveryRentIn & " ,IIF(VR.MainQty Is NULL Or VR.MainQty = 0, 0, VR.Amount / VR.MainQty) AS Price , VR.Amount AS Amountt "
        DeliveryRentIn = DeliveryRentIn & " FROM((((((VchItemRef AS VR "
        DeliveryRentIn = DeliveryRentIn & " Left Join Master1 AS m1 ON VR.PartyCode = m1.Code) "
        DeliveryRentIn = DeliveryRentIn & " Left Join Master1 AS m2 ON VR.ItemCode = m2.Code) "
        DeliveryRentIn = DeliveryRentIn & " Left Join Master1 AS m3 ON VR.MCCode   = m3.Code) "
        ' Each derived table sums Method 2, VchType 11 rows per ItemCode and RefCode and matches
        ' them to the source row's item and reference. Because it is a left join, references with
        ' no adjustments get NULL, which the IIF turns into 0.
        DeliveryRentIn = DeliveryRentIn & " Left Join(SELECT ItemCode, RefCode, SUM(MainQty) As AdjQty FROM VchItemRef WHERE Method = 2 And VchType = 11    GROUP BY ItemCode, RefCode) AS A ON A.ItemCode = VR.ItemCode And A.RefCode = VR.RefCode) "
        DeliveryRentIn = DeliveryRentIn & " Left Join(SELECT ItemCode, RefCode, SUM(AltQty) As AdjQty FROM VchItemRef WHERE Method = 2 And VchType = 11    GROUP BY ItemCode, RefCode) AS AQ ON AQ.ItemCode = VR.ItemCode And AQ.RefCode = VR.RefCode) "
        DeliveryRentIn = DeliveryRentIn & " Left Join(SELECT ItemCode, RefCode, SUM(SubQty) As AdjQty FROM VchItemRef WHERE Method = 2 And VchType = 11    GROUP BY ItemCode, RefCode) AS SQ ON SQ.ItemCode = VR.ItemCode And SQ.RefCode = VR.RefCode) "

        ' Source rows are VchType 4, Method 1, RecType 66, with a date between filters 4 and 5
        ' inclusive, converted through DateToSql.
        DeliveryRentIn = DeliveryRentIn & " WHERE  VR.VchType = 4 And VR.Method = 1 And VR.RecType IN (66) And VR.Dated BETWEEN  " & DateToSql(CDate(ReportFilters.Item(4)), 0, False) & " and " & DateToSql(CDate(ReportFilters.Item(5)), 0, False)

        ' Scope "ALL" and any unrecognised scope add no party filter. For "GROUP", the text from
        ' GetSelectedGroup is followed directly by -1 inside the IN list.
        If ReportFilters.Item(0) = "ALL" Then
            DeliveryRentIn = DeliveryRentIn & ""
        ElseIf ReportFilters.Item(0) = "GROUP" Then ' for account group
            DeliveryRentIn = DeliveryRentIn & " and partycode in (select code from master1 where mastertype=2 and parentgrp in (" & GetSelectedGroup(ReportFilters.Item(1), False) & "-1))"
        ElseIf ReportFilters.Item(0) = "ONE" Then
            DeliveryRentIn = DeliveryRentIn & " and partycode in (select code from master1 where code = " & MasterData.MasterName2Code((ReportFilters.Item(2)), 2, 0) & " ) "
        ElseIf ReportFilters.Item(0) = "SELECTED" Then
            ' For "SELECTED", AppGlobals.TempSelectedAccount must already hold the party codes as
            ' text that can sit inside IN ( ).
            DeliveryRentIn = DeliveryRentIn & " and partycode in (" & AppGlobals.TempSelectedAccount & ")"
        ElseIf ReportFilters.Item(0) = "CATEGORY" Then
            DeliveryRentIn = DeliveryRentIn & " and partycode in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters.Item(2), 101, 0) & ")"
        End If

        ' Any series name other than "--All Series--" is turned into a series code and restricts
        ' the result to vouchers in that series.
        If ReportFilters.Item(3) = "--All Series--" Then
            DeliveryRentIn = DeliveryRentIn & ""
        Else
            DeliveryRentIn = DeliveryRentIn & " and vchcode in(select vchcode from tran1 where tran1.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(3), 4) & ")  "
        End If

        ' Ordering by date, voucher number and voucher code keeps all items of one voucher on
        ' consecutive rows, which the LastCode check needs in order to blank repeated headers.
        DeliveryRentIn = DeliveryRentIn & " order by VR.Dated, VR.VchNo, VR.VchCode, VR.ItemSrNo "

        vch_list = exe.RunSqlQueryReturn(DeliveryRentIn, 1)

        ' TempIdx starts at 1, so with 200 records the bar shows CInt(0.5) = 0 after the first row
        ' and 100 after the last.
        TempIdx = 1
        ' The account header text mirrors the scope filter applied to the query.
        If ReportFilters.Item(0) = "ONE" Then
            Lbl_Header2.Text = "Account Name : " & ReportFilters.Item(2)
        ElseIf ReportFilters.Item(0) = "ALL" Then
            Lbl_Header2.Text = "Account Name   : All"
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            Lbl_Header2.Text = "Account Group : " & ReportFilters.Item(1)
        ElseIf ReportFilters.Item(0) = "SELECTED" Then
            Lbl_Header2.Text = "Account Name   : Selected"
        ElseIf ReportFilters.Item(0) = "CATEGORY" Then
            Lbl_Header2.Text = "Account Category : " & ReportFilters.Item(2)
        End If

        Lbl_Header4.Text = "Series Name : " & ReportFilters.Item(3)
        Lbl_Header3.Text = "From : " & VB.Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy") & " To : " & VB.Format(CDate(ReportFilters.Item(5)), "dd-MM-yyyy")

        While vch_list.EOF <> True
            ' Another part of the program can set reportAbort while DoEvents runs. Leaving here
            ' skips the rest of the rows and the footer recalculation.
            If AppGlobals.reportAbort = True Then GoTo L2
            PrgressBar.Value = CInt((TempIdx / vch_list.RecordCount) * 100)
            TempIdx = TempIdx + 1

            I1 = 0
            ' Only as many slots as there are columns are cleared, and only those are read for the
            ' row.
            For K = 0 To MastList.Columns.Count - 1
                Values(K) = ""
            Next

            ' For a new voucher code, the date, voucher number and party are filled. For a repeat,
            ' I1 jumps to 3, leaving those three cells blank.
            If LastCode <> vch_list.Fields("vchcodee").Value Then
                Values(I1) = VB.Format(vch_list.Fields("dated").Value, "dd-MM-yyyy")
                I1 = I1 + 1
                Values(I1) = vch_list.Fields("Vchnoo").Value.trim
                I1 = I1 + 1
                Values(I1) = vch_list.Fields("Party_name").Value
                I1 = I1 + 1
            Else
                I1 = 3
            End If
            LastCode = vch_list.Fields("vchcodee").Value
            Values(I1) = vch_list.Fields("Item_name").Value
            I1 = I1 + 1

            If ReportFilters.Item(7) = "Y" Then
                ' A null material centre leaves the cell blank, but I1 still advances so the later
                ' values stay under their own columns.
                If Not IsDBNull(vch_list.Fields("Mc_name").Value) Then Values(I1) = vch_list.Fields("Mc_name").Value
                I1 = I1 + 1
            End If
            If ReportFilters.Item(9) = "Y" Then
                If Param1 = True Then
                    ' Parameter fields hold codes, which MasterParameterCode2Name turns into names
                    ' for display. Null codes leave the cell blank but still use the column.
                    If Not IsDBNull(vch_list.Fields("Para1").Value) Then Values(I1) = MasterData.MasterParameterCode2Name(vch_list.Fields("Para1").Value)
                    I1 = I1 + 1
                End If
                If Param2 = True Then
                    If Not IsDBNull(vch_list.Fields("Para2").Value) Then Values(I1) = MasterData.MasterParameterCode2Name(vch_list.Fields("Para2").Value)
                    I1 = I1 + 1
                End If
                If Param3 = True Then
                    If Not IsDBNull(vch_list.Fields("para3").Value) Then Values(I1) = MasterData.MasterParameterCode2Name(vch_list.Fields("para3").Value)
                    I1 = I1 + 1
                End If
                If Param4 = True Then
                    If Not IsDBNull(vch_list.Fields("para4").Value) Then Values(I1) = MasterData.MasterParameterCode2Name(vch_list.Fields("para4").Value)
                    I1 = I1 + 1
                End If
                If Param5 = True Then
                    If Not IsDBNull(vch_list.Fields("para5").Value) Then Values(I1) = MasterData.MasterParameterCode2Name(vch_list.Fields("para5").Value)
                    I1 = I1 + 1
                End If
                If Param6 = True Then
                    If Not IsDBNull(vch_list.Fields("para6").Value) Then Values(I1) = MasterData.MasterParameterCode2Name(vch_list.Fields("para6").Value)
                    I1 = I1 + 1
                End If
                If Param7 = True Then
                    If Not IsDBNull(vch_list.Fields("para7").Value) Then Values(I1) = MasterData.MasterParameterCode2Name(vch_list.Fields("para7").Value)
                    I1 = I1 + 1
                End If
                If Param8 = True Then
                    If Not IsDBNull(vch_list.Fields("para8").Value) Then Values(I1) = MasterData.MasterParameterCode2Name(vch_list.Fields("para8").Value)
                    I1 = I1 + 1
                End If
                If Param9 = True Then
                    If Not IsDBNull(vch_list.Fields("para9").Value) Then Values(I1) = MasterData.MasterParameterCode2Name(vch_list.Fields("para9").Value)
                    I1 = I1 + 1
                End If
                If Param10 = True Then
                    If Not IsDBNull(vch_list.Fields("para10").Value) Then Values(I1) = MasterData.MasterParameterCode2Name(vch_list.Fields("para10").Value)
                    I1 = I1 + 1
                End If
                If Param11 = True Then
                    If Not IsDBNull(vch_list.Fields("para11").Value) Then Values(I1) = MasterData.MasterParameterCode2Name(vch_list.Fields("para11").Value)
                    I1 = I1 + 1
                End If
                If Param12 = True Then
                    If Not IsDBNull(vch_list.Fields("para12").Value) Then Values(I1) = MasterData.MasterParameterCode2Name(vch_list.Fields("para12").Value)
                    I1 = I1 + 1
                End If
            End If
            ' Each quantity total is kept in Throw_Total_Footer at the same index as its column,
            ' so footer positions follow the shifting layout.
            Values(I1) = FormatQty(vch_list.Fields("qty").Value, InventorySettings.QtyDecimal)
            ' An empty footer slot is seeded with 0 before the add. Each running total is stored
            ' back as a string, a quantity rounded to the quantity decimal places, the amount to the currency ones.
            If VB.Len(VB.Trim(Throw_Total_Footer(I1))) = 0 Then Throw_Total_Footer(I1) = 0
            Throw_Total_Footer(I1) = FormatAmount(CDbl(Throw_Total_Footer(I1)) + CDbl(vch_list.Fields("qty").Value), InventorySettings.QtyDecimal)
            I1 = I1 + 1
            ' The adjustment is shown and totalled with its sign flipped. An Adj_qty of -4
            ' displays 4 and adds 4 to that column's total.
            Values(I1) = FormatQty(vch_list.Fields("Adj_qty").Value * -1, InventorySettings.QtyDecimal)
            If VB.Len(VB.Trim(Throw_Total_Footer(I1))) = 0 Then Throw_Total_Footer(I1) = 0
            Throw_Total_Footer(I1) = FormatAmount(CDbl(Throw_Total_Footer(I1)) + CDbl(vch_list.Fields("Adj_qty").Value) * -1#, InventorySettings.QtyDecimal)
            I1 = I1 + 1
            ' For Pending, the row shows the query's value and adds it to the footer total
            ' unchanged.
            Values(I1) = FormatQty(vch_list.Fields("Pending").Value, InventorySettings.QtyDecimal)
            If VB.Len(VB.Trim(Throw_Total_Footer(I1))) = 0 Then Throw_Total_Footer(I1) = 0
            Throw_Total_Footer(I1) = FormatAmount(CDbl(Throw_Total_Footer(I1)) + CDbl(vch_list.Fields("Pending").Value), InventorySettings.QtyDecimal)
            I1 = I1 + 1
            ' Unit name has no footer total.
            Values(I1) = vch_list.Fields("unit_name").Value
            I1 = I1 + 1
            If ReportFilters.Item(8) = "Y" Then
                ' Price is shown but not totalled. Only Amount is added to a footer slot, rounded
                ' to currency decimal places.
                Values(I1) = FormatAmount(CDbl(vch_list.Fields("price").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                I1 = I1 + 1
                Values(I1) = FormatAmount(CDbl(vch_list.Fields("Amountt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                If VB.Len(VB.Trim(Throw_Total_Footer(I1))) = 0 Then Throw_Total_Footer(I1) = 0
                Throw_Total_Footer(I1) = FormatAmount(CDbl(Throw_Total_Footer(I1)) + CDbl(vch_list.Fields("Amountt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                I1 = I1 + 1
            End If

            AddToList(MastList, Values, 0, 1, 1, 1, 0)

            NewItem = New System.Windows.Forms.ListViewItem(Values)
            ' The Tag holds semicolon-separated row context in a fixed order: a
            ' "DeliveryRentInDet" marker, party name, item, "ONE", an empty field, material
            ' centre, the date range, the material centre flag and the reference code. Anything
            ' that splits it depends on those positions.
            NewItem.Tag = "DeliveryRentInDet" & ";" & vch_list.Fields("Party_name1").Value & ";" & vch_list.Fields("Item_name").Value & ";" & "ONE" & ";" & "" & ";" & vch_list.Fields("Mc_name").Value & ";" & ReportFilters.Item(4) & ";" & ReportFilters.Item(5) & ";" & ReportFilters.Item(7) & ";" & vch_list.Fields("refcodee").Value & ";"

            MastList.Items.Add(NewItem)
            vch_list.MoveNext()
        End While

        ' The footer array built in the loop is passed to CalculateFromListView, and the returned
        ' array replaces it. Both the early exit and the abort jump bypass this line.
        Throw_Total_Footer = CalculateFromListView(MastList, Throw_Total_Footer)
' L2 is reached by the early refresh exit, by an abort, and after normal completion alike.
L2:

        MastList.EndUpdate()

        ' Whatever path led here, both global flags end True and the progress bar is hidden.
        ' DoEvents lets the form repaint before control returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
