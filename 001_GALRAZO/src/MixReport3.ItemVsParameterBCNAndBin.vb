' Both report loaders fill a ListView with stock rows whose quantities disagree, working from a
' single SQL query each. Each starts with the same guard: if RefreshReport is checked and
' ReportReload is already True, it hides the progress bar, sets the global flags and returns.
' Otherwise it sets ReportReload, resets the list and headings, and runs its query through
' QueryExecutor.RunSqlQueryReturn. It then walks the recordset, updating the progress bar, and
' stops early once AppGlobals.reportAbort turns True. Each row's Tag packs voucher identifiers
' separated by semicolons, and both loaders end by setting tmpentercnt and reportAbort to True.
Imports ADODB
Partial Public Class MixReport3
    ''' <summary>
    ''' Lists outward parameter entries (mainqty below zero) whose item and BCN pair has no inward
    ''' entry (mainqty above zero) anywhere in itemparameterdetails.
    ''' </summary>
    Public Sub loadItemVsParameterBCN(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, _
                            ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, _
                            ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, _
                            ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, _
                            ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, _
                            ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, _
                            ByRef SelectedMaster() As String, _
                            ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim slno As Integer

        ' VB's And evaluates both sides; the exit happens only when refresh is ticked and a load
        ' has already run, so the list keeps its current rows.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If

        ' Marks the report as loaded, so a later call with RefreshReport ticked returns at the
        ' guard above instead of reloading.
        ReportReload = True

        LableHading.Text = "MisMatch Item Parameter BCN"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        SetHeadings(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        MastList.Columns.Add("Dated", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Vchno", 150, HorizontalAlignment.Center)
        MastList.Columns.Add("VchType", 150, HorizontalAlignment.Left)

        MastList.Columns.Add("Item Name", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("BCN", 150, HorizontalAlignment.Left)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ColumnSorting("ItemVsParameterBCN", MastList)
        Dim ColCount As Integer = 150
        ' The array has 151 slots but only indexes 0 to 4 receive values per row; the ListViewItem
        ' is built from the whole array.
        Dim AryIndex(ColCount) As String
        Dim Itm As ListViewItem
        Dim ColIndex As Integer = 0
        ' The derived table takes every row with mainqty below zero and adds its series from
        ' tran1. Its correlated subquery i1 returns the itemcode of any row with the same item and
        ' BCN and mainqty above zero, grouped so at most one value comes back. Keeping i1 is null
        ' leaves only unmatched outward rows. For example, item 5 with BCN "A" at -2 and no
        ' positive row is listed; add a +3 row for the same pair and i1 becomes 5, so the row is
        ' dropped.
        Dim Query As String = "    select * from ("
        Query = Query + "  select m1.itemcode,m1.bcn ,m1.vchno,m1.vchtype,m1.vchcode,m1.vchdate,(select seriescode from tran1 where vchcode=m1.vchcode) as seriescode,"
        Query = Query + "  (select itemcode from  itemparameterdetails as m2  where  m2.itemcode=m1.itemcode and  m2.bcn= m1.bcn and m2.mainqty>0  group by   itemcode) as i1"
        Query = Query + "  from itemparameterdetails   as m1"
        Query = Query + "  where m1.mainqty<0    ) as v where i1 is null"

        Dim RsPrint As New ADODB.Recordset

        RsPrint = QueryExecutor.RunSqlQueryReturn(Query, 1)


        slno = 1
        Do While RsPrint.EOF <> True
            If AppGlobals.reportAbort = True Then Exit Do
            ' Percentage of rows reached; with 50 records and slno 10 this gives 20. The loop body
            ' runs only when a record exists, so RecordCount is not zero here.
            PrgressBar.Value = slno / RsPrint.RecordCount * 100
            slno = slno + 1
            AryIndex(0) = ""
            AryIndex(1) = ""
            AryIndex(2) = ""
            AryIndex(3) = ""
            AryIndex(4) = ""


            AryIndex(5) = ""

            ColIndex = 0

            ' Nepali-dated companies get the date converted by as_Nepali; otherwise an empty
            ' format string gives the default general date text.
            If AppGlobals.Comp_CompanyDateType = NepaliCompStr Then
                AryIndex(ColIndex) = as_Nepali(RsPrint.Fields("vchdate").Value)
            Else
                AryIndex(ColIndex) = Format(RsPrint.Fields("vchdate").Value, "")
            End If


            ColIndex = ColIndex + 1
            AryIndex(ColIndex) = RsPrint.Fields("vchno").Value
            ColIndex = ColIndex + 1
            AryIndex(ColIndex) = AppGlobals.Vchtype2ShortName(RsPrint.Fields("vchtype").Value)

            ColIndex = ColIndex + 1
            AryIndex(ColIndex) = AppGlobals.MasterCode2Name(RsPrint.Fields("itemcode").Value)

            ColIndex = ColIndex + 1
            AryIndex(ColIndex) = RsPrint.Fields("bcn").Value

            ColIndex = ColIndex + 1
            Itm = New ListViewItem(AryIndex)
            ' Tag layout is vchcode;vchtype;seriescode; with a trailing semicolon.
            Itm.Tag = RsPrint.Fields("vchcode").Value & ";" & RsPrint.Fields("vchtype").Value & ";" & RsPrint.Fields("seriescode").Value & ";"
            MastList.Items.Add(Itm)

            RsPrint.MoveNext()

        Loop
        RsPrint.Close()

        ' Both globals are set True whether the loop finished or was aborted.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()


    End Sub
    ''' <summary>
    ''' Lists voucher and item rows, plus each item's opening row, where the item quantity (sum of
    ''' v145), the parameter quantity (sum of MainQty) and the bin quantity (sum of v1) disagree.
    ''' </summary>
    Public Sub loadItemVsParameterVsBin(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, _
                                  ByRef MastList As ListView, ByRef ReportFilters As ArrayList, _
                                  ByRef Throw_Total_Footer() As String, _
                                  ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, _
                                  ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, _
                                  ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, _
                                  ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, _
                                  ByRef SelectedMaster() As String, _
                                  ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim slno As Integer
        Dim WhereClause As String

        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If

        ReportReload = True

        SetHeadings(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


        LableHading.Text = "Stock Value Reconcilation Item v/s Parameter v/s Bin"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        MastList.Columns.Add("Dated", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Series", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch Type", 100, HorizontalAlignment.Left)

        MastList.Columns.Add("Item Name", 200)

        MastList.Columns.Add("Item Qty.", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Parameter Qty.", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Bin Qty.", 150, HorizontalAlignment.Right)


        'Set Report Filter 
        If ReportFilters(0) = "ALL" Then
            Lbl_Header4.Text = "All Items"
        End If

        If ReportFilters(0) = "GROUP" Then
            Lbl_Header4.Text = "Group Name : " & ReportFilters(1)
        End If

        If ReportFilters(0) = "ONE" Then
            Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
        End If

        If ReportFilters(0) = "CATEGORY" Then
            Lbl_Header4.Text = "Category Name : " & ReportFilters(2)
        End If

        If ReportFilters(0) = "SELECTED" Then
            Lbl_Header4.Text = "Selected Item"
        End If

        Dim ColCount As Integer = 40
        Dim AryIndex(ColCount) As String
        Dim Itm As ListViewItem

        ' The two exclusion lists differ only in 39, which is excluded only when
        ' EnableJobWorkOut_JobTranfQty is False.
        If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
            WhereClause = "   vchtype not in (12,13,26,27,30,31,32,2,9,36)"
        ElseIf InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = False Then
            WhereClause = "   vchtype not in (12,13,26,27,30,31,32,39,2,9,36)"
        End If

        ' The first union branch groups tran2 rows with TranType 1 by voucher and item. Correlated
        ' subqueries fetch the item name, the item's B6 flag as pEnable, the series name, and the
        ' print name of the master with mastertype 21 whose v1 equals the voucher type. They also
        ' fetch parameter and bin sums for the same item and voucher.
        Dim Query As String = "select * from ( select vchno,dated,seriescode,vchtype,mastercode1 "
        Query += ",(select name from master1 where code=tran2.mastercode1) as itmName"
        Query += ",(select B6 from master1 where code=tran2.mastercode1) as pEnable"
        Query += ",(select name from master1 where code=tran2.seriescode) as ScName"
        Query += ",(select top 1 PrintName  from master1 where mastertype=21 and  v1=tran2.vchtype) as vtype"

        Query += ",vchcode,sum(v145) as Itmqty"

        Query += ",(select sum(MainQty) from itemparameterdetails where itemcode=tran2.mastercode1 and vchcode =tran2.vchcode ) as Parameterqty"
        Query += ",(select sum(v1) from MasterBinItem where mastercode=tran2.mastercode1 and vchcode =tran2.vchcode ) as binqty"

        Query += " from tran2 where " & WhereClause & " and TranType =1 "

        ' Both date bounds are inclusive; the filter values are converted with CDate and then
        ' rendered by as_Date.
        Query += " and dated>=" & as_Date(CDate(ReportFilters(3)), 0, False) & " and dated<=" & as_Date(CDate(ReportFilters(4)), 0, False) & " "
        ' ALL adds no item condition. Each other mode narrows mastercode1 the same way in both
        ' union branches.
        If ReportFilters(0) = "GROUP" Then
            Query = Query & " and  mastercode1 in (select code from master1 where parentgrp in (" & Quote(ReportFilters(1)) & "-1))"
        End If

        If ReportFilters(0) = "ONE" Then
            Query = Query & " and mastercode1 = " & AppGlobals.MasterName2Code(ReportFilters(2), 6, 0) & ""
        End If

        If ReportFilters(0) = "SELECTED" Then
            ' TempSelectedItem is inserted as-is inside IN (...), so it must already hold a
            ' comma-separated list of item codes.
            Query = Query & " and mastercode1 in ( " & (AppGlobals.TempSelectedItem) & ") "
        End If

        If ReportFilters(0) = "CATEGORY" Then
            Query = Query & " and mastercode1 in (select mastercode from mastercategory where catecode in (" & AppGlobals.MasterName2Code(ReportFilters(2), 121, 0) & "))"
        End If

        Query += " group by vchno,dated,seriescode,vchtype,vchcode,mastercode1 "
        ' The second branch gives one opening row per item from MasterOpnItem. Its columns must
        ' match the first branch in count and order: empty vchno and dated, zero series and type,
        ' 'Opening' names, vchcode 0, and parameter and bin sums limited to vchcode 0.
        Query += " union all"
        Query += " select '','',0,0,mastercode1"

        Query += " ,(select name from master1 where code=MasterOpnItem.mastercode1) as itmName"

        Query += " ,(select B6 from master1 where code=MasterOpnItem.mastercode1) as pEnable"


        Query += " ,'Opening' as ScName,'Opening' as vtype"
        Query += " ,0,sum(v1) as Itmqty"
        Query += " ,(select sum(MainQty) from itemparameterdetails where itemcode=MasterOpnItem.mastercode1 and vchcode =0) as Parameterqty"
        Query += " ,(select sum(v1) from MasterBinItem where mastercode=MasterOpnItem.mastercode1 and vchcode =0) as binqty"
        Query += " from MasterOpnItem"

        ' WHERE is used here instead of AND because this branch has no other condition.
        If ReportFilters(0) = "GROUP" Then
            Query = Query & " where  mastercode1 in (select code from master1 where parentgrp in (" & Quote(ReportFilters(1)) & "-1))"
        End If

        If ReportFilters(0) = "ONE" Then
            Query = Query & " where mastercode1 = " & AppGlobals.MasterName2Code(ReportFilters(2), 6, 0) & ""
        End If

        If ReportFilters(0) = "SELECTED" Then
            Query = Query & " where mastercode1 in ( " & (AppGlobals.TempSelectedItem) & ") "
        End If

        If ReportFilters(0) = "CATEGORY" Then
            Query = Query & " where mastercode1 in (select mastercode from mastercategory where catecode in (" & AppGlobals.MasterName2Code(ReportFilters(2), 121, 0) & "))"
        End If

        Query += " group by mastercode1 "

        ' Sorting by item name first keeps each item's opening and voucher rows together.
        Query += " ) as v order by itmName,dated,vchno,vchcode"

        Dim RsPrint As New ADODB.Recordset
        Dim ColIndex As Integer = 0
        RsPrint = QueryExecutor.RunSqlQueryReturn(Query, 1)


        slno = 1
        Dim Itmqty As Double = 0
        Dim Parameterqty As Double = 0
        Dim Binqty As Double = 0
        ' Set per row when the compared quantities differ; only flagged rows are added to the
        ' list.
        Dim IsCellOpen As Boolean = False


        ' Skips the loop for an empty result, which also keeps the progress division away from a
        ' zero count.
        If RsPrint.RecordCount > 0 Then
            Do While RsPrint.EOF <> True
                If AppGlobals.reportAbort = True Then Exit Do
                PrgressBar.Value = slno / RsPrint.RecordCount * 100
                slno = slno + 1
                Itmqty = 0
                Parameterqty = 0
                Binqty = 0
                ' Indexes 0 to 15 are reset per row, while only 0 to 7 are filled below.
                AryIndex(0) = ""
                AryIndex(1) = ""
                AryIndex(2) = ""
                AryIndex(3) = ""
                AryIndex(4) = ""


                AryIndex(5) = ""
                AryIndex(6) = ""
                AryIndex(7) = ""
                AryIndex(8) = ""
                AryIndex(9) = ""
                AryIndex(10) = ""
                AryIndex(11) = ""
                AryIndex(12) = ""
                AryIndex(13) = ""
                AryIndex(14) = ""
                AryIndex(15) = ""
                ColIndex = 0

                IsCellOpen = False

                ' A missing sum (no parameter or bin rows) counts as 0, and negatives are flipped
                ' so outward and inward quantities compare by size. For example, Itmqty -5,
                ' Parameterqty -5 and null binqty become 5, 5 and 0, which is a mismatch.
                If IsDBNull(RsPrint.Fields("Itmqty").Value) = False Then
                    Itmqty = RsPrint.Fields("Itmqty").Value
                End If
                If Itmqty < 0 Then
                    Itmqty = Itmqty * (-1)
                End If

                If IsDBNull(RsPrint.Fields("Parameterqty").Value) = False Then
                    Parameterqty = RsPrint.Fields("Parameterqty").Value
                End If
                If Parameterqty < 0 Then
                    Parameterqty = Parameterqty * (-1)
                End If

                If IsDBNull(RsPrint.Fields("binqty").Value) = False Then
                    Binqty = RsPrint.Fields("binqty").Value
                End If
                If Binqty < 0 Then
                    Binqty = Binqty * (-1)
                End If

                ' With pEnable nonzero, all three quantities must agree; otherwise only item
                ' against bin is checked. Values are compared as the Val2Str text at
                ' InventorySettings.QtyDecimal, the same text shown in the list, so quantities
                ' that display alike count as equal.
                If RsPrint.Fields("pEnable").Value <> 0 Then
                    If Val2Str(Itmqty, InventorySettings.QtyDecimal) <> Val2Str(Parameterqty, InventorySettings.QtyDecimal) Or Val2Str(Itmqty, InventorySettings.QtyDecimal) <> Val2Str(Binqty, InventorySettings.QtyDecimal) Or Val2Str(Parameterqty, InventorySettings.QtyDecimal) <> Val2Str(Binqty, InventorySettings.QtyDecimal) Then
                        IsCellOpen = True
                    End If
                Else
                    If Val2Str(Itmqty, InventorySettings.QtyDecimal) <> Val2Str(Binqty, InventorySettings.QtyDecimal) Then
                        IsCellOpen = True
                    End If
                End If

                If IsCellOpen = True Then
                    ' A null field leaves its cell empty; this report formats dates as dd-MM-yyyy.
                    If IsDBNull(RsPrint.Fields("dated").Value) = False Then
                        If AppGlobals.Comp_CompanyDateType = NepaliCompStr Then
                            AryIndex(ColIndex) = as_Nepali(RsPrint.Fields("dated").Value)
                        Else
                            AryIndex(ColIndex) = Format(RsPrint.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                    End If
                    ColIndex = ColIndex + 1

                    If IsDBNull(RsPrint.Fields("vchno").Value) = False Then
                        AryIndex(ColIndex) = Trim(RsPrint.Fields("vchno").Value)
                    End If
                    ColIndex = ColIndex + 1


                    If IsDBNull(RsPrint.Fields("ScName").Value) = False Then
                        AryIndex(ColIndex) = RsPrint.Fields("ScName").Value
                    End If
                    ColIndex = ColIndex + 1
                    If IsDBNull(RsPrint.Fields("vtype").Value) = False Then
                        AryIndex(ColIndex) = RsPrint.Fields("vtype").Value
                    End If
                    ColIndex = ColIndex + 1

                    If IsDBNull(RsPrint.Fields("itmName").Value) = False Then
                        AryIndex(ColIndex) = RsPrint.Fields("itmName").Value
                    End If
                    ColIndex = ColIndex + 1


                    ' The quantities shown are the absolute values used in the comparison.
                    AryIndex(ColIndex) = Val2Str(Itmqty, InventorySettings.QtyDecimal)
                    ColIndex = ColIndex + 1

                    AryIndex(ColIndex) = Val2Str(Parameterqty, InventorySettings.QtyDecimal)
                    ColIndex = ColIndex + 1

                    AryIndex(ColIndex) = Val2Str(Binqty, InventorySettings.QtyDecimal)
                    ColIndex = ColIndex + 1

                    Itm = New ListViewItem(AryIndex)
                    ' Tag adds the item code after vchcode;vchtype;seriescode. Opening rows carry
                    ' 0 for vchcode, vchtype and seriescode.
                    Itm.Tag = RsPrint.Fields("vchcode").Value & ";" & RsPrint.Fields("vchtype").Value & ";" & RsPrint.Fields("seriescode").Value & ";" & RsPrint.Fields("mastercode1").Value & ";"
                    MastList.Items.Add(Itm)
                End If

                RsPrint.MoveNext()
            Loop
        End If
        RsPrint.Close()

        ' Both globals are set True whether the loop completed, was aborted, or had no rows.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub



End Class
