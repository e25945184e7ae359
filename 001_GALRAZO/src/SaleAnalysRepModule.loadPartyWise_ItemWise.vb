' Builds the party-wise, item-wise sale analysis in a ListView. The method first checks the reload
' flags, lays out the columns from the flag filters and writes filter captions into the header
' labels. It then builds one SQL statement from the same filters and walks the returned recordset.
' Each record becomes one list row whose cells are filled left to right by a running column index,
' so the cell order must match the order in which the columns were added. Totals are added into
' Throw_Total_Footer by that same index, and AppGlobals.reportAbort is polled on every record so
' that setting it elsewhere stops the loop.
Imports System.Resources

Imports System.Data.SqlClient
Imports System.Math
Imports ADODB

Partial Public Class SaleAnalysRepModule


    ''' <summary>
    ''' Fills MastList with one row per party, item and unit combination of sales in
    ''' the date range. ReportFilters is read by index: 0–2 party mode, group and name; 3–5 item
    ''' mode, group and name or category; 6–8 cost centre mode, group and name; 9–10 from and to
    ''' dates; 11–13 price, alternate-unit and sub-unit flags; 15 amount basis.
    ''' </summary>
    Public Sub loadPartyWise_ItemWise( _
             ByRef LableHading As Label _
            , ByRef PrgressBar As ProgressBar _
            , ByRef MastList As ListView _
            , ByRef ReportFilters As ArrayList _
            , ByRef Throw_Total_Footer() As String _
            , ByRef Lbl_Header2 As Label _
            , ByRef Lbl_Header3 As Label _
            , ByRef Lbl_Header4 As Label _
            , ByRef Lbl_Header5 As Label _
            , ByRef Lbl_Footer1 As Label _
            , ByRef Lbl_Footer2 As Label _
            , ByRef Lbl_Footer3 As Label _
            , ByRef Lbl_Footer4 As Label _
            , ByRef SelectedMaster() As String _
            , ByRef RefreshReport As CheckBox _
            , ByRef ReportReload As Boolean _
        )
        ' Counts records processed, starting at 1 so that the last record brings the progress bar
        ' to exactly 100.
        Dim PrgCounter As Long

        Dim ItemPartyTranItm As ListViewItem

        ' When the refresh box is checked and the caller's ReportReload is already True, nothing
        ' is rebuilt. The flags are set as at a normal finish, and the method returns with the
        ' list as it was.
        If (RefreshReport.Checked = True) And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' ReportReload is ByRef, so this marks the caller's variable as loaded, and a later call
        ' with the refresh box checked takes the early exit above.
        ReportReload = True

        LableHading.Text = " Party Wise - Item Wise Sale Analysis"


        ' Columns are cleared and rebuilt on every run because the column set depends on the flags
        ' at 11 to 13.
        MastList.Items.Clear()

        MastList.Columns.Clear()
        MastList.Refresh()

        SetReportName_sChangeColumns(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


        ' This column order is what the row loop relies on: Party, Item, Qty, Unit, then optional
        ' Price, Alt Qty, Alt Unit, Price, Sub Qty, Sub Unit, Price and Amount. With all three
        ' flags set to "Y" that makes 12 columns, which is exactly the size of ItmArr (indices 0
        ' to 11).
        MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 60, HorizontalAlignment.Left)
        ' With prices on, each unit group gets its own Price column right after it, so up to three
        ' Price columns can appear.
        If ReportFilters(11) = "Y" Then
            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
        End If

        If ReportFilters(12) = "Y" Then
            MastList.Columns.Add("Alt Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Alt Unit", 60, HorizontalAlignment.Left)
            If ReportFilters(11) = "Y" Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            End If
        End If
        If ReportFilters(13) = "Y" Then
            MastList.Columns.Add("Sub Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Sub Unit", 60, HorizontalAlignment.Left)
            If ReportFilters(11) = "Y" Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            End If
        End If
        ' Amount is added last, so it matches the final cell the loop writes.
        If ReportFilters(11) = "Y" Then
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If

        SetColumnWidth(MastList)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        FurnishViewCols("SalesPartyWiseItemWise", MastList)
        Dim Unit1price As Double
        Dim Unit2Price As Double
        Dim Unit3Price As Double
        ' Holds one cell per possible column; it is cleared for each record so that a null field
        ' leaves its cell blank instead of keeping the previous row's text.
        Dim ItmArr(11) As String

        ' Index of the next cell to fill; it also indexes Throw_Total_Footer, so each total sits
        ' under its own column.
        Dim ColArray As Integer = 0

        ' Only the listed mode strings set a caption; any other value leaves the label unchanged.
        If ReportFilters(0) = "ONE" Then
            Lbl_Header2.Text = "Party Name : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "ALL" Then
            Lbl_Header2.Text = "Party Name : All "

        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header2.Text = "Party Group- " & ReportFilters(1)
        ElseIf ReportFilters(0) = "SELECTED" Then
            Lbl_Header2.Text = "Party Name : Selected "
        End If

        If ReportFilters(6) = "ONE" Then
            Lbl_Header3.Text = "MC : " & ReportFilters(8)
        ElseIf ReportFilters(6) = "ALL" Then
            Lbl_Header3.Text = "MC : All "
        ElseIf ReportFilters(6) = "GROUP" Then
            Lbl_Header3.Text = "MC Group- " & ReportFilters(7)
        ElseIf ReportFilters(6) = "SELECTED" Then
            Lbl_Header3.Text = "MC Name : Selected "
        End If


        If ReportFilters(3) = "ONE" Then
            Lbl_Header4.Text = "Item Name : " & ReportFilters(5)
        ElseIf ReportFilters(3) = "ALL" Then
            Lbl_Header4.Text = "Item Name : All "
        ElseIf ReportFilters(3) = "GROUP" Then
            Lbl_Header4.Text = "Item Group- " & ReportFilters(4)
        ElseIf ReportFilters(3) = "SELECTED" Then
            Lbl_Header4.Text = "Item Name : Selected "
        ElseIf ReportFilters(3) = "CATEGORY" Then
            Lbl_Header4.Text = "Item Category : " & ReportFilters(5)
        End If

        ' One company date type goes through FormatDate; every other type is shown as dd-MM-yyyy.
        If AppGlobals.Comp_CompanyDateType = CompanyDateARM Then
            Lbl_Header5.Text = "From : " + FormatDate(ReportFilters(9)) + " To : " + FormatDate(ReportFilters(10))
        Else
            Lbl_Header5.Text = "From : " + Format(CDate(ReportFilters(9)), "dd-MM-yyyy") + " To : " + Format(CDate(ReportFilters(10)), "dd-MM-yyyy")
        End If

        ' The outer select sums cost amount, basic amount and main-unit quantity for each
        ' combination of item, main unit and party.
        Dim tmpqrystring As String = " select mastercode1,TranType,Iname,pCode,Pname"
        tmpqrystring = tmpqrystring & " ,sum(v151) as CostAmt,sum(v11) as BaseAmt "
        tmpqrystring = tmpqrystring & " ,v4,MUnit,sum(v145) as Mqty"
        ' Alternate-unit columns are selected only under flag 12, and the same flag adds them to
        ' the inner select and the group by. All three must change together.
        If ReportFilters(12) = "Y" Then
            tmpqrystring = tmpqrystring & " ,v7,AUnit,sum(v146) as Aqty"
        End If
        If ReportFilters(13) = "Y" Then
            tmpqrystring = tmpqrystring & " ,v10,SUnit,sum(v147) as Sqty"
        End If
        tmpqrystring = tmpqrystring & " from ( "
        ' The inner query returns one row per tran2 line, with unit, item and cost-centre names
        ' looked up in master1 by code.
        tmpqrystring = tmpqrystring & " select mastercode1,TranType,mastercode2,v11,v151,vchcode"
        tmpqrystring = tmpqrystring & " ,v145,v4,(select name from master1 where code =tran2.v4) as MUnit"
        If ReportFilters(12) = "Y" Then
            tmpqrystring = tmpqrystring & " ,v146,v7,(select name from master1 where code =tran2.v7) as AUnit"
        End If
        If ReportFilters(13) = "Y" Then
            tmpqrystring = tmpqrystring & " ,v147,v10,(select name from master1 where code =tran2.v10) as SUnit"
        End If


        tmpqrystring = tmpqrystring & " ,(select name from master1 where code =tran2.mastercode1) as Iname"
        tmpqrystring = tmpqrystring & " ,(select name from master1 where code =tran2.mastercode2) as MCname"

        ' The party comes from tran1.v1 of the same voucher (vchcode), and Pname resolves that
        ' code to a name.
        tmpqrystring = tmpqrystring & " ,(select v1 from tran1 where vchcode=tran2.vchcode) as pCode"
        tmpqrystring = tmpqrystring & " ,(select name from master1 where code in (select v1 from tran1 where vchcode=tran2.vchcode)) as Pname"


        ' Only lines with vchtype 9 or 3 and TranType 1 are taken, with dated inside the inclusive
        ' range from filters 9 and 10.
        tmpqrystring = tmpqrystring & " from tran2 where vchtype in (9,3) and TranType=1"

        tmpqrystring = tmpqrystring & " and dated >= " & DateToSql(CDate(ReportFilters(9)), 0, False) & "  and dated <= " & DateToSql(CDate(ReportFilters(10)), 0, False) & " "

        ' The filters that follow work on the derived table v, because pCode and the name columns
        ' only exist after the subquery.
        tmpqrystring = tmpqrystring & " ) as v where TranType=1 "

        ' Party filter on pCode. The mode "ALL" adds no clause, and master type 2 appears in both
        ' the name lookup and the group subquery.
        If ReportFilters(0) = "ONE" Then
            tmpqrystring = tmpqrystring & " and pCode in (" & _
              ms.MasterName2Code(ReportFilters(2), 2, 0) & ")   "
        ElseIf ReportFilters(0) = "GROUP" Then
            tmpqrystring = tmpqrystring & " and pCode in (select code from master1 where mastertype=2 and parentgrp in (" & FindUnder(ReportFilters(1), False) & "-1))   "
        ElseIf ReportFilters(0) = "SELECTED" Then
            tmpqrystring = tmpqrystring & " and pCode in (" & AppGlobals.TempSelectedAccount & ")   "
        End If

        ' Item filter on mastercode1. CATEGORY goes through the mastercategory table, matching
        ' catecode to the code looked up for the name in filter 5.
        If ReportFilters(3) = "ONE" Then ' ITEM NAME 
            tmpqrystring = tmpqrystring & " and mastercode1 in (" & _
           ms.MasterName2Code(ReportFilters(5), 6, 0) & ")   "
        ElseIf ReportFilters(3) = "GROUP" Then
            tmpqrystring = tmpqrystring & " and mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & FindInHierarchy(ReportFilters(4)) & "-1))  "

        ElseIf ReportFilters(3) = "SELECTED" Then
            tmpqrystring = tmpqrystring & " and mastercode1 in (" & AppGlobals.TempSelectedItem & ")  "

        ElseIf ReportFilters(3) = "CATEGORY" Then
            tmpqrystring = tmpqrystring & " and mastercode1 in (select mastercode from mastercategory where " & _
              " catecode = " & ms.MasterName2Code(ReportFilters(5), 121, 0) & _
              ")"
        End If
        ' Cost-centre filter on mastercode2, again using one master type (11) for both the name
        ' lookup and the group subquery.
        If ReportFilters(6) = "ONE" Then
            tmpqrystring = tmpqrystring & " and mastercode2 in (" & _
            ms.MasterName2Code(ReportFilters(8), 11, 0) & ")   "
        ElseIf ReportFilters(6) = "GROUP" Then
            tmpqrystring = tmpqrystring & " and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & FindMCHierarchy(ReportFilters(7)) & "-1))    "

        ElseIf ReportFilters(6) = "SELECTED" Then
            tmpqrystring = tmpqrystring & " and  mastercode2 in (" & AppGlobals.TempSelectedMC & ")    "
        End If

        ' The group by must list every column of the outer select that is not aggregated. That is
        ' why v7/AUnit and v10/SUnit are added under the same flags as in the select; otherwise
        ' the server rejects the query.
        tmpqrystring = tmpqrystring & "  group by mastercode1,Iname,v4,MUnit,pCode,Pname,TranType"

        If ReportFilters(12) = "Y" Then
            tmpqrystring = tmpqrystring & ",v7,AUnit"
        End If
        If ReportFilters(13) = "Y" Then
            tmpqrystring = tmpqrystring & ",v10,SUnit"
        End If

        ' Sorting by party name keeps each party's rows together, so the blanking of repeated
        ' party names further down groups them visually.
        tmpqrystring = tmpqrystring & " order by Pname,Iname"

        Dim tmprs As ADODB.Recordset
        tmprs = New ADODB.Recordset
        tmprs = QueryExecutor.RunSqlQueryReturn(tmpqrystring, 1)

        Dim BaseAmt As Double

        Dim tmpGroupOldName As Long

        PrgCounter = 1

        BaseAmt = 0
        Unit1price = 0

        ' Holds the previous record's party code. Unless a party has the code -99999, the first
        ' record always shows its party name.
        tmpGroupOldName = -99999

        MastList.BeginUpdate()
        Do While tmprs.EOF = False
            If AppGlobals.reportAbort = True Then
                MastList.EndUpdate()
                tmprs.Close()
                PrgressBar.Visible = False
                Exit Sub
            End If

            ' The bar shows the share of records done. For example, the 3rd record of 12 gives 3 /
            ' 12 * 100 = 25.
            PrgressBar.Value = (PrgCounter / tmprs.RecordCount) * 100
            PrgCounter = PrgCounter + 1

            ItmArr(0) = ""
            ItmArr(1) = ""
            ItmArr(2) = ""
            ItmArr(3) = ""
            ItmArr(4) = ""
            ItmArr(5) = ""
            ItmArr(6) = ""
            ItmArr(7) = ""
            ItmArr(8) = ""
            ItmArr(9) = ""
            ItmArr(10) = ""
            ItmArr(11) = ""
            ColArray = 0

            Unit1price = 0

            BaseAmt = 0
            ' Picks the amount basis. Any other text leaves BaseAmt at 0, so every price and
            ' Amount cell shows 0 for that run.
            If ReportFilters(15) = "Item Basic Amount" Then
                BaseAmt = tmprs.Fields("BaseAmt").Value
            ElseIf ReportFilters(15) = "Item Cost Amount" Then
                BaseAmt = tmprs.Fields("CostAmt").Value
            End If

            ' The party name is written only when pCode changes, so later rows of the same party
            ' leave that cell blank. ColArray moves on in both cases to keep the item name in
            ' column 1.
            If tmpGroupOldName <> tmprs.Fields("pCode").Value Then
                If (tmprs.Fields("Pname").Value Is DBNull.Value = False) Then
                    ItmArr(ColArray) = tmprs.Fields("Pname").Value
                End If
                ColArray = ColArray + 1
            Else
                ItmArr(ColArray) = ""
                ColArray = ColArray + 1

            End If
            tmpGroupOldName = tmprs.Fields("pCode").Value


            If (tmprs.Fields("Iname").Value Is DBNull.Value = False) Then
                ItmArr(ColArray) = tmprs.Fields("Iname").Value
            End If
            ColArray = ColArray + 1

            If (tmprs.Fields("Mqty").Value Is DBNull.Value = False) Then
                ' Quantities are shown with the sign reversed, so a summed Mqty of -20 is shown as
                ' 20 and adds 20 to the Qty total.
                ItmArr(ColArray) = GetDblUpto((tmprs.Fields("Mqty").Value * -1), 2)


                ' A blank footer slot starts at "0". VB converts the string for the addition, so
                ' "12.5" plus 20 gives 32.5, which is stored back rounded to 2 decimals.
                If Len(Trim(Throw_Total_Footer(ColArray))) = 0 Then
                    Throw_Total_Footer(ColArray) = "0"
                End If
                Throw_Total_Footer(ColArray) = GetDblUpto((Throw_Total_Footer(ColArray) + ((tmprs.Fields("Mqty").Value * -1))), 2)
                ColArray = ColArray + 1
            Else
                ' A null quantity leaves its cell blank and the total unchanged, but the index
                ' still moves on so the following cells stay under their headings.
                ColArray = ColArray + 1
            End If
            If (tmprs.Fields("MUnit").Value Is DBNull.Value = False) Then
                ItmArr(ColArray) = tmprs.Fields("MUnit").Value
            End If

            ColArray = ColArray + 1


            If ReportFilters(11) = "Y" Then
                Unit1price = 0
                ' Price is the amount divided by the quantity, with a zero quantity leaving it at
                ' 0 instead of dividing. The sign is then dropped, so BaseAmt 500 and Mqty -20
                ' give -25, shown as 25.00.
                If tmprs.Fields("Mqty").Value <> 0 Then Unit1price = (BaseAmt) / tmprs.Fields("Mqty").Value
                If Unit1price < 0 Then Unit1price = Unit1price * -1
                ItmArr(ColArray) = GetDblUpto(Unit1price, 2)
                ColArray = ColArray + 1
            End If

            ' The alternate-unit block follows the same pattern as the main unit: quantity, unit
            ' name, then an optional price based on the same BaseAmt, which gives the price per
            ' alternate unit.
            If ReportFilters(12) = "Y" Then
                If (tmprs.Fields("Aqty").Value Is DBNull.Value = False) Then
                    ItmArr(ColArray) = GetDblUpto((tmprs.Fields("Aqty").Value * -1), 2)

                    If Len(Trim(Throw_Total_Footer(ColArray))) = 0 Then
                        Throw_Total_Footer(ColArray) = "0"
                    End If
                    Throw_Total_Footer(ColArray) = GetDblUpto((Throw_Total_Footer(ColArray) + ((tmprs.Fields("Aqty").Value * -1))), 2)
                    ColArray = ColArray + 1
                Else
                    ColArray = ColArray + 1
                End If

                If (tmprs.Fields("AUnit").Value Is DBNull.Value = False) Then
                    ItmArr(ColArray) = tmprs.Fields("AUnit").Value
                End If
                ColArray = ColArray + 1
                If ReportFilters(11) = "Y" Then
                    Unit2Price = 0
                    If tmprs.Fields("Aqty").Value <> 0 Then Unit2Price = (BaseAmt) / tmprs.Fields("Aqty").Value
                    If Unit2Price < 0 Then Unit2Price = Unit2Price * -1
                    ItmArr(ColArray) = GetDblUpto(Unit2Price, 2)
                    ColArray = ColArray + 1
                End If
            End If

            ' The sub-unit block uses the same steps on Sqty and SUnit, filling the cells that
            ' come after the alternate-unit group.
            If ReportFilters(13) = "Y" Then
                If (tmprs.Fields("Sqty").Value Is DBNull.Value = False) Then
                    ItmArr(ColArray) = GetDblUpto((tmprs.Fields("Sqty").Value * -1), 2)

                    If Len(Trim(Throw_Total_Footer(ColArray))) = 0 Then
                        Throw_Total_Footer(ColArray) = "0"
                    End If
                    Throw_Total_Footer(ColArray) = GetDblUpto((Throw_Total_Footer(ColArray) + ((tmprs.Fields("Sqty").Value * -1))), 2)
                    ColArray = ColArray + 1
                Else
                    ColArray = ColArray + 1
                End If
                If (tmprs.Fields("SUnit").Value Is DBNull.Value = False) Then
                    ItmArr(ColArray) = tmprs.Fields("SUnit").Value
                End If
                ColArray = ColArray + 1
                If ReportFilters(11) = "Y" Then
                    Unit3Price = 0
                    If tmprs.Fields("Sqty").Value <> 0 Then Unit3Price = (BaseAmt) / tmprs.Fields("Sqty").Value
                    If Unit3Price < 0 Then Unit3Price = Unit3Price * -1
                    ItmArr(ColArray) = GetDblUpto(Unit3Price, 2)

                    ColArray = ColArray + 1
                End If

            End If
            ' The Amount cell and its total use the same BaseAmt that the price cells were divided
            ' from, so a price times its quantity gives back this amount.
            If ReportFilters(11) = "Y" Then
                ItmArr(ColArray) = GetDblUpto(BaseAmt, 2)

                If Len(Trim(Throw_Total_Footer(ColArray))) = 0 Then
                    Throw_Total_Footer(ColArray) = "0"
                End If
                Throw_Total_Footer(ColArray) = GetDblUpto((Throw_Total_Footer(ColArray) + ((BaseAmt))), 2)
                ColArray = ColArray + 1
            End If

            AddToListView(MastList, ItmArr, 0, 1, 1, 1, tmprs.Fields("mastercode1").Value)

            ' The ListViewItem constructor makes its subitems from the strings, so clearing ItmArr
            ' for the next record does not change this row.
            ItemPartyTranItm = New ListViewItem(ItmArr)
            ' The Tag is a ";"-separated string: a marker, party name, item name, cost-centre
            ' filters 6 to 8, dates 9 and 10, flags 11 to 13 and amount basis 15 (index 14 is
            ' skipped). Any code that splits it by position depends on this order.
            ItemPartyTranItm.Tag = "ItemPartyTransactionSaleAnalys" & ";"
            ItemPartyTranItm.Tag = ItemPartyTranItm.Tag & tmprs.Fields("Pname").Value & ";"
            ItemPartyTranItm.Tag = ItemPartyTranItm.Tag & tmprs.Fields("Iname").Value & ";"

            ItemPartyTranItm.Tag = ItemPartyTranItm.Tag & ReportFilters(6) & ";"
            ItemPartyTranItm.Tag = ItemPartyTranItm.Tag & ReportFilters(7) & ";"
            ItemPartyTranItm.Tag = ItemPartyTranItm.Tag & ReportFilters(8) & ";"

            ItemPartyTranItm.Tag = ItemPartyTranItm.Tag & ReportFilters(9) & ";"
            ItemPartyTranItm.Tag = ItemPartyTranItm.Tag & ReportFilters(10) & ";"
            ItemPartyTranItm.Tag = ItemPartyTranItm.Tag & ReportFilters(11) & ";"
            ItemPartyTranItm.Tag = ItemPartyTranItm.Tag & ReportFilters(12) & ";"
            ItemPartyTranItm.Tag = ItemPartyTranItm.Tag & ReportFilters(13) & ";"

            ItemPartyTranItm.Tag = ItemPartyTranItm.Tag & ReportFilters(15) & ";"


            MastList.Items.Add(ItemPartyTranItm)


            ' Moves to the next record; without this the loop would never reach EOF.
            tmprs.MoveNext()

        Loop
        ' On a normal finish, painting resumes, the recordset is closed and both shared flags are
        ' set True. DoEvents lets the hidden progress bar and the filled list repaint before
        ' control returns.
        MastList.EndUpdate()
        tmprs.Close()
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
