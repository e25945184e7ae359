' Fills a ListView with a rent-out statement: voucher item lines of type 11, method 1 and record
' type 64 within a date range. Each line shows its reference quantity, the summed adjustments
' against the same item and reference, the pending balance, and optionally price and amount.
' loadDeliveryRentOut first lays out columns from the filter switches and the configured parameter
' count, then builds and runs one SQL query, then walks the recordset filling row arrays whose
' positions must match that layout. Quantity and amount totals build up in Throw_Total_Footer by
' column index and go to FooterCol after the loop. The early refresh path, an abort and normal
' completion all end at label 10, which ends the list update, closes the recordset and resets the
' shared report flags.
Imports System.Runtime.InteropServices
Imports ADODB
Imports System.Math
Imports System.Object
Imports VB = Microsoft.VisualBasic
Partial Public Class ChallanRepModule

    ''' <summary>
    ''' ReportFilters is read by position: 0 is the account scope, 1 the group list, 2 the account
    ''' or category name, 3 the series name, 4 and 5 the date bounds, 6 the Master1 column shown as
    ''' party name, and 7, 8 and 9 are Y/N switches for the material centre, price/amount and
    ''' parameter columns.
    ''' </summary>
    Public Sub loadDeliveryRentOut(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim CntRec As Long
        Dim SqlQry As String
        ' When a refresh is asked for while the report is already marked as loaded, the method
        ' only raises the abort flag, which the row loop below checks, hides the progress bar and
        ' skips to cleanup; otherwise it marks the report as loaded and builds it.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            ' MRec is still Nothing on this jump, which is why the cleanup checks it before
            ' calling Close.
            GoTo 10
        Else
            ReportReload = True
        End If
        LableHading.Text = "Rent Out Statement"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        controlVishisheader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim bfalse1 As Boolean = False
        Dim bfalse2 As Boolean = False
        Dim bfalse3 As Boolean = False
        Dim bfalse4 As Boolean = False
        Dim bfalse5 As Boolean = False
        Dim bfalse6 As Boolean = False
        Dim bfalse7 As Boolean = False
        Dim bfalse8 As Boolean = False
        Dim bfalse9 As Boolean = False
        Dim bfalse10 As Boolean = False
        Dim bfalse11 As Boolean = False
        Dim bfalse12 As Boolean = False
        ' The flags are cumulative, so a count of 3 turns on flags 1 to 3 and the Param columns
        ' are always a leading run Param1 to ParamN; a count above 12 still gives only 12, and no
        ' flags are set when parameter details are off.
        If con.ParameterDetails = True Then
            If con.udtInvParameterDet.NumberofParameter >= 12 Then bfalse12 = True
            If con.udtInvParameterDet.NumberofParameter >= 11 Then bfalse11 = True
            If con.udtInvParameterDet.NumberofParameter >= 10 Then bfalse10 = True
            If con.udtInvParameterDet.NumberofParameter >= 9 Then bfalse9 = True
            If con.udtInvParameterDet.NumberofParameter >= 8 Then bfalse8 = True
            If con.udtInvParameterDet.NumberofParameter >= 7 Then bfalse7 = True
            If con.udtInvParameterDet.NumberofParameter >= 6 Then bfalse6 = True
            If con.udtInvParameterDet.NumberofParameter >= 5 Then bfalse5 = True
            If con.udtInvParameterDet.NumberofParameter >= 4 Then bfalse4 = True
            If con.udtInvParameterDet.NumberofParameter >= 3 Then bfalse3 = True
            If con.udtInvParameterDet.NumberofParameter >= 2 Then bfalse2 = True
            If con.udtInvParameterDet.NumberofParameter >= 1 Then bfalse1 = True
        End If
        ' Column order here fixes the index of every value the row loop writes through items and
        ' the footer slot of every total, so any added, removed or reordered column needs the same
        ' change in the loop.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
        MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
        If ReportFilters.Item(7) = "Y" Then
            MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
        End If
        If ReportFilters.Item(9) = "Y" Then
            If bfalse1 = True Then MastList.Columns.Add("Param1", 100, HorizontalAlignment.Left)
            If bfalse2 = True Then MastList.Columns.Add("Param2", 100, HorizontalAlignment.Left)
            If bfalse3 = True Then MastList.Columns.Add("Param3", 100, HorizontalAlignment.Left)
            If bfalse4 = True Then MastList.Columns.Add("Param4", 100, HorizontalAlignment.Left)
            If bfalse5 = True Then MastList.Columns.Add("Param5", 100, HorizontalAlignment.Left)
            If bfalse6 = True Then MastList.Columns.Add("Param6", 100, HorizontalAlignment.Left)
            If bfalse7 = True Then MastList.Columns.Add("Param7", 100, HorizontalAlignment.Left)
            If bfalse8 = True Then MastList.Columns.Add("Param8", 100, HorizontalAlignment.Left)
            If bfalse9 = True Then MastList.Columns.Add("Param9", 100, HorizontalAlignment.Left)
            If bfalse10 = True Then MastList.Columns.Add("Param10", 100, HorizontalAlignment.Left)
            If bfalse11 = True Then MastList.Columns.Add("Param11", 100, HorizontalAlignment.Left)
            If bfalse12 = True Then MastList.Columns.Add("Param12", 100, HorizontalAlignment.Left)
        End If
        ' With material centre and parameters off, Ref. Qty. is index 4, Adj. Qty. 5, Pending 6,
        ' Unit 7, Price 8 and Amount 9; the material centre and each enabled parameter push these
        ' right by one.
        MastList.Columns.Add("Ref. Qty.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Adj. Qty.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Pending Qty. ", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
        If ReportFilters.Item(8) = "Y" Then
            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If
        columnsort(MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' 31 slots cover the widest layout of 23 columns: 4 fixed, material centre, 12 parameters,
        ' the three quantities with unit, and price with amount.
        Dim ItemArray(30) As String
        Dim Itm As ListViewItem
        Dim items As Integer = 0
        Dim MRec As Recordset
        TableName("Delivery_Rent_Out", MastList)
        MastList.BeginUpdate()
        ' Holds the previous row's voucher code; it starts at -99999 so the first row is treated
        ' as a new voucher.
        Dim TmpPrevCode As Long = -99999
        MRec = New Recordset
        ' SqlQry starts as Nothing, which string concatenation treats as an empty string.
        SqlQry = SqlQry & " SELECT VR.Dated,"
        SqlQry = SqlQry & "(SELECT SeriesCode FROM Tran1 t WHERE t.VchCode = VR.VchCode) AS Series, "
        SqlQry = SqlQry & " VR.VchCode AS vchcodee,VR.VchType AS vchtypee,VR.VchNo   AS Vchnoo,VR.PartyCode,VR.ItemCode,VR.MCCode, "
        ' The party name shown comes from the column named by filter 6, while m1.Name is kept
        ' separately as Party_name1 for the row tag.
        SqlQry = SqlQry & " m1." & ReportFilters.Item(6) & " AS Party_name,m1.Name AS Party_name1, m2.Name AS Item_name, m3.Name AS Mc_name,vr.RefCode as refcodee,VR.MainQty AS Qty, "
        ' Adj_qty is the MainQty sum of every method 2, type 4 row sharing this row's item and
        ' reference code, or 0 when none exist; Pending adds that sum to MainQty, so MainQty 10
        ' with a sum of -4 gives Pending 6.
        SqlQry = SqlQry & " IIF(A.AdjQty IS NULL, 0, A.AdjQty) AS Adj_qty, "
        SqlQry = SqlQry & " VR.MainQty + IIF(A.AdjQty IS NULL, 0, A.AdjQty) AS Pending, "
        ' The unit name is the Master1 row whose code is stored in the v1 column of the item's
        ' type 6 master record.
        SqlQry = SqlQry & " (SELECT Name FROM Master1 WHERE Code IN (SELECT v1 FROM Master1 WHERE MasterType = 6 AND Code = VR.ItemCode)) AS Unit_name, "
        SqlQry = SqlQry & "   VR.Para1, VR.Para2, VR.Para3, VR.Para4, VR.Para5, VR.Para6, VR.Para7, VR.Para8, VR.Para9, VR.Para10, VR.Para11, VR.Para12, "
        ' Price is Amount divided by MainQty, guarded to 0 for a null or zero quantity; Amount 500
        ' over MainQty 4 gives 125.
        SqlQry = SqlQry & " IIF(VR.MainQty IS NULL Or VR.MainQty = 0, 0, VR.Amount / VR.MainQty) AS Price ,"
        SqlQry = SqlQry & " VR.Amount AS Amountt"
        SqlQry = SqlQry & " FROM(((( VchItemRef AS VR"
        SqlQry = SqlQry & " LEFT JOIN Master1 AS m1 ON VR.PartyCode = m1.Code)"
        SqlQry = SqlQry & " LEFT JOIN Master1 AS m2 ON VR.ItemCode = m2.Code)"
        SqlQry = SqlQry & " LEFT JOIN Master1 AS m3 ON VR.MCCode   = m3.Code)"
        ' Grouping by item and reference makes each pair unique in A, so the join adds at most one
        ' match per row and never duplicates statement lines.
        SqlQry = SqlQry & " LEFT JOIN (SELECT ItemCode, RefCode, SUM(MainQty) AS AdjQty FROM VchItemRef WHERE Method = 2 AND VchType = 4"
        SqlQry = SqlQry & "    GROUP BY ItemCode, RefCode ) A ON A.ItemCode = VR.ItemCode AND A.RefCode = VR.RefCode)"
        SqlQry = SqlQry & " WHERE  VR.VchType = 11 AND VR.Method = 1 AND VR.RecType IN (64) AND VR.Dated BETWEEN  " & funcGetDate(CDate(ReportFilters.Item(4)), 0, False) & " and " & funcGetDate(CDate(ReportFilters.Item(5)), 0, False)
        ' Filter 0 picks the account scope; ALL adds nothing, and a value outside the listed ones
        ' also adds no party condition.
        If ReportFilters.Item(0) = "ALL" Then
            SqlQry = SqlQry + ""
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            ' GROUP keeps parties whose parent group is in the list from filter 1, with -1
            ' appended after the delStr text.
            SqlQry = SqlQry + " and partycode in (select code from master1 where mastertype=2 and parentgrp in (" & delStr(ReportFilters.Item(1), False) & "-1))"
        ElseIf ReportFilters.Item(0) = "ONE" Then
            ' Single quotes are doubled so a name with an apostrophe stays inside the SQL literal;
            ' a match on either name or alias is enough.
            SqlQry = SqlQry & " and partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(ReportFilters.Item(2), "'", "''") & "' or alias='" & Replace(ReportFilters.Item(2), "'", "''") & "') )"
        ElseIf ReportFilters.Item(0) = "SELECTED" Then
            ' SELECTED inserts the account list held in AppGlobals.TempSelectedAccount as it
            ' stands.
            SqlQry = SqlQry & " and partycode in (" + AppGlobals.TempSelectedAccount + ")"
        ElseIf ReportFilters.Item(0) = "CATEGORY" Then
            ' CATEGORY resolves the category name from filter 2 to a code with type 101 and keeps
            ' parties linked to it in mastercategory.
            SqlQry = SqlQry & " and partycode in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters.Item(2), 101, 0) & ")"
        End If
        ' Any series name other than the all-series text restricts the rows to vouchers of that
        ' series, resolved to a code for voucher type 11.
        If (ReportFilters.Item(3) = "--All Series--") Then
            SqlQry = SqlQry + ""
        Else
            SqlQry = SqlQry + " and vchcode in(select vchcode from tran1 where tran1.seriescode = " & MasterInfo.MasterSeriesName2Code(ReportFilters.Item(3), 11) & ")  "
        End If
        ' This order keeps each voucher's lines next to each other, which the row loop relies on
        ' to print date, number and party only on a voucher's first line.
        SqlQry = SqlQry & " order by VR.Dated, VR.VchNo, VR.VchCode, VR.ItemSrNo "

        MRec = QueryExecutor.RunSqlQueryReturn(SqlQry, 1)

        CntRec = 1
        ' Header labels repeat the chosen scope, series and date range; the dates are shown as
        ' day-month-year.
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
        Lbl_Header4.Text = "Series Name : " & (ReportFilters.Item(3))
        Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(5)), "dd-MM-yyyy")
        Do While MRec.EOF = False
            ' An abort raised by a later refresh request stops filling at the current row and
            ' jumps to cleanup.
            If AppGlobals.reportAbort = True Then
                GoTo 10
            End If
            ' CntRec starts at 1, so with 4 records the bar reads 25, 50, 75 and 100.
            PrgressBar.Value = CntRec / (MRec.RecordCount) * 100
            CntRec = CntRec + 1
            items = 0
            ' Every slot in use is reset, so columns skipped for a row (such as the voucher
            ' columns or null values) stay blank instead of keeping the previous row's text.
            For k As Object = 0 To MastList.Columns.Count - 1
                ItemArray(k) = ""
            Next k
            ' Only a change of voucher code fills date, number and party; later lines of the same
            ' voucher leave those three cells empty.
            If TmpPrevCode <> MRec.Fields("vchcodee").Value Then
                ItemArray(items) = MRec.Fields("dated").Value
                items = items + 1
                ItemArray(items) = MRec.Fields("Vchnoo").Value.trim
                items = items + 1
                ItemArray(items) = MRec.Fields("Party_name").Value
                items = items + 1
            Else
                ' Jumping to 3 skips the three voucher columns left blank for follow-on lines.
                items = 3
            End If
            TmpPrevCode = MRec.Fields("vchcodee").Value
            ItemArray(items) = MRec.Fields("Item_name").Value
            items = items + 1

            If ReportFilters.Item(7) = "Y" Then
                ' The slot is always advanced, even when the material centre is null, to keep
                ' later values in their columns.
                If Not IsDBNull(MRec.Fields("Mc_name").Value) Then ItemArray(items) = MRec.Fields("Mc_name").Value
                items = items + 1
            End If

            If ReportFilters.Item(9) = "Y" Then
                ' Each enabled parameter converts its code to a name through
                ' MasterParameterCode2Name; a null code leaves the cell blank but still takes its
                ' column.
                If bfalse1 = True Then
                    If Not IsDBNull(MRec.Fields("Para1").Value) Then
                        ItemArray(items) = MasterInfo.MasterParameterCode2Name(MRec.Fields("Para1").Value)
                    End If
                    items = items + 1
                End If
                If bfalse2 = True Then
                    If Not IsDBNull(MRec.Fields("Para2").Value) Then
                        ItemArray(items) = MasterInfo.MasterParameterCode2Name(MRec.Fields("Para2").Value)
                    End If
                    items = items + 1
                End If
                If bfalse3 = True Then
                    If Not IsDBNull(MRec.Fields("para3").Value) Then
                        ItemArray(items) = MasterInfo.MasterParameterCode2Name(MRec.Fields("para3").Value)
                    End If
                    items = items + 1
                End If
                If bfalse4 = True Then
                    If Not IsDBNull(MRec.Fields("para4").Value) Then
                        ItemArray(items) = MasterInfo.MasterParameterCode2Name(MRec.Fields("para4").Value)
                    End If
                    items = items + 1
                End If
                If bfalse5 = True Then
                    If Not IsDBNull(MRec.Fields("para5").Value) Then
                        ItemArray(items) = MasterInfo.MasterParameterCode2Name(MRec.Fields("para5").Value)
                    End If
                    items = items + 1
                End If
                If bfalse6 = True Then
                    If Not IsDBNull(MRec.Fields("para6").Value) Then
                        ItemArray(items) = MasterInfo.MasterParameterCode2Name(MRec.Fields("para6").Value)
                    End If
                    items = items + 1
                End If
                If bfalse7 = True Then
                    If Not IsDBNull(MRec.Fields("para7").Value) Then
                        ItemArray(items) = MasterInfo.MasterParameterCode2Name(MRec.Fields("para7").Value)
                    End If
                    items = items + 1
                End If
                If bfalse8 = True Then
                    If Not IsDBNull(MRec.Fields("para8").Value) Then
                        ItemArray(items) = MasterInfo.MasterParameterCode2Name(MRec.Fields("para8").Value)
                    End If
                    items = items + 1
                End If
                If bfalse9 = True Then
                    If Not IsDBNull(MRec.Fields("para9").Value) Then
                        ItemArray(items) = MasterInfo.MasterParameterCode2Name(MRec.Fields("para9").Value)
                    End If
                    items = items + 1
                End If
                If bfalse10 = True Then
                    If Not IsDBNull(MRec.Fields("para10").Value) Then
                        ItemArray(items) = MasterInfo.MasterParameterCode2Name(MRec.Fields("para10").Value)
                    End If
                    items = items + 1
                End If
                If bfalse11 = True Then
                    If Not IsDBNull(MRec.Fields("para11").Value) Then
                        ItemArray(items) = MasterInfo.MasterParameterCode2Name(MRec.Fields("para11").Value)
                    End If
                    items = items + 1
                End If
                If bfalse12 = True Then
                    If Not IsDBNull(MRec.Fields("para12").Value) Then
                        ItemArray(items) = MasterInfo.MasterParameterCode2Name(MRec.Fields("para12").Value)
                    End If
                    items = items + 1
                End If
            End If
            ' At this point items equals the Ref. Qty. column index, which is also that column's
            ' slot in Throw_Total_Footer.
            ItemArray(items) = fgShowQty(MRec.Fields("qty").Value, con.QtyDecimal)
            ' Footer totals are indexed by column position. An empty slot starts from 0, and every
            ' quantity total is rounded to the quantity decimal places, the amount total to the currency ones.
            If Len(Trim(Throw_Total_Footer(items))) = 0 Then Throw_Total_Footer(items) = 0
            Throw_Total_Footer(items) = funcGetCurrency(CDbl(Throw_Total_Footer(items)) + CDbl(MRec.Fields("qty").Value), con.QtyDecimal)
            items = items + 1

            ' The adjustment sum is negated for both the cell and its total, so a sum of -4 shows
            ' and totals as 4.
            ItemArray(items) = fgShowQty(MRec.Fields("Adj_qty").Value * -1, con.QtyDecimal)
            If Len(Trim(Throw_Total_Footer(items))) = 0 Then Throw_Total_Footer(items) = 0
            Throw_Total_Footer(items) = funcGetCurrency(CDbl(Throw_Total_Footer(items)) + CDbl(MRec.Fields("Adj_qty").Value) * -1, con.QtyDecimal)
            items = items + 1

            ItemArray(items) = fgShowQty(MRec.Fields("Pending").Value, con.QtyDecimal)
            If Len(Trim(Throw_Total_Footer(items))) = 0 Then Throw_Total_Footer(items) = 0
            Throw_Total_Footer(items) = funcGetCurrency(CDbl(Throw_Total_Footer(items)) + CDbl(MRec.Fields("Pending").Value), con.QtyDecimal)
            items = items + 1

            ' The unit column gets no total.
            ItemArray(items) = MRec.Fields("unit_name").Value
            items = items + 1
            ' Price is shown per row but not totalled; only Amount adds into its footer slot,
            ' rounded to the currency decimal places.
            If ReportFilters.Item(8) = "Y" Then
                ItemArray(items) = funcGetCurrency(MRec.Fields("price").Value, CompanyInfo.CurrencyDecimalPlace)
                items = items + 1
                ItemArray(items) = funcGetCurrency(MRec.Fields("Amountt").Value, CompanyInfo.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(items))) = 0 Then Throw_Total_Footer(items) = 0
                Throw_Total_Footer(items) = funcGetCurrency(CDbl(Throw_Total_Footer(items)) + CDbl(MRec.Fields("Amountt").Value), CompanyInfo.CurrencyDecimalPlace)
                items = items + 1
            End If
            ListFill(MastList, ItemArray, 0, 1, 1, 1, 0)

            Itm = New ListViewItem(ItemArray)
            ' The tag is a semicolon-separated string: the DeliveryRentOutDet marker, the party's
            ' Name, the item name, ONE, an empty field, the material centre, both date filters,
            ' the material centre switch and the reference code, with a trailing separator.
            Itm.Tag = "DeliveryRentOutDet;" & MRec.Fields("Party_name1").Value & ";" & MRec.Fields("Item_name").Value & ";" & "ONE" & ";" & "" & ";" & MRec.Fields("Mc_name").Value & ";" & ReportFilters.Item(4) & ";" & ReportFilters.Item(5) & ";" & ReportFilters.Item(7) & ";" & MRec.Fields("refcodee").Value & ";"
            MastList.Items.Add(Itm)

            MRec.MoveNext()
        Loop

        ' FooterCol receives the totals gathered by column index, and its result replaces the
        ' array handed back to the caller.
        Throw_Total_Footer = FooterCol(MastList, Throw_Total_Footer)
10:     MastList.EndUpdate()
        ' MRec is Nothing when reached from the early refresh path, so both the Nothing check and
        ' the open-state check are needed before Close.
        If Not MRec Is Nothing AndAlso MRec.State = ObjectStateEnum.adStateOpen Then MRec.Close()
        ' These flags are set on every path through cleanup, whether the report finished, was
        ' aborted or was skipped.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
