' Builds a party-wise list of pending rent-in quantities in a ListView, with optional item,
' material centre, parameter, unit and price columns chosen by ReportFilters. One SQL statement is
' built from the filters and run through QueryExecutor. Each grouped row is written cell by cell
' into Tmpstr, whose slot order must match the order in which the columns were added. Column
' totals gather in Throw_Total_Footer at the same slot indexes and go to TotalTitleDecilerList
' after the last row. Every exit, whether normal, aborted or skipped, passes through the EndReport
' label, which ends the list update, sets the shared tmpentercnt and reportAbort flags and hides
' the progress bar.
Imports ADODB
Imports System.Math
Imports System.Convert
Imports System.Data.SQLite

Partial Public Class ChallanRepModule

    ''' <summary>
    ''' ReportFilters is read by position: 0 is the account mode, 1 the group, 2 the account or
    ''' category name, 3 and 4 the from and to dates, and 5 the master1 column shown as party name.
    ''' Positions 6, 7, 8 and 10 are Y/N switches for material centre, item details, price and
    ''' parameters, and 9 is the unit choice. Throw_Total_Footer and ReportReload are ByRef, so the
    ''' totals and the loaded state come back to the caller.
    ''' </summary>
    Public Sub loadDeliveryRentInParty(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim recCount As Long


        ' These unit flags are set from ReportFilters(9) below. They decide which quantity and
        ' unit columns appear and which pending and unit-name fields each row reads.
        Dim Main_Unit As Boolean
        Dim Alter_Unit As Boolean
        Dim Sub_Unit As Boolean

        ' With the refresh box ticked and a report already loaded, nothing is rebuilt and control
        ' jumps straight to the shared cleanup at EndReport. Setting ReportReload right after this
        ' test means that a later call with the box still ticked takes this path.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            GoTo EndReport
        End If
        ReportReload = True

        LableHading.Text = "Pending Rent In (Party Wise)"

        ' Rows and columns are both cleared because the column set depends on the filters and may
        ' differ from the previous run.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        Call FormatHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Param1 to Param12 mark which item parameters are in use. They gate both the parameter
        ' columns and the Paraa fields read for each row.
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

        ' The cascade turns on every flag up to NumberofParameter. A count of 3 sets Param1 to
        ' Param3 and leaves the rest False, and any count of 12 or more sets all twelve. A count
        ' of zero, or ParameterDetails being off, leaves all of them False.
        If InventorySettings.ParameterDetails Then

            If InventorySettings.udtInvParameterDet.NumberofParameter >= 12 Then
                Param12 = True
            End If
            If InventorySettings.udtInvParameterDet.NumberofParameter >= 11 Then
                Param11 = True
            End If
            If InventorySettings.udtInvParameterDet.NumberofParameter >= 10 Then
                Param10 = True
            End If
            If InventorySettings.udtInvParameterDet.NumberofParameter >= 9 Then
                Param9 = True
            End If
            If InventorySettings.udtInvParameterDet.NumberofParameter >= 8 Then
                Param8 = True
            End If
            If InventorySettings.udtInvParameterDet.NumberofParameter >= 7 Then
                Param7 = True
            End If
            If InventorySettings.udtInvParameterDet.NumberofParameter >= 6 Then
                Param6 = True
            End If
            If InventorySettings.udtInvParameterDet.NumberofParameter >= 5 Then
                Param5 = True
            End If
            If InventorySettings.udtInvParameterDet.NumberofParameter >= 4 Then
                Param4 = True
            End If
            If InventorySettings.udtInvParameterDet.NumberofParameter >= 3 Then
                Param3 = True
            End If
            If InventorySettings.udtInvParameterDet.NumberofParameter >= 2 Then
                Param2 = True
            End If
            If InventorySettings.udtInvParameterDet.NumberofParameter >= 1 Then
                Param1 = True
            End If
        End If

        Dim Unit_All As Boolean
        ' All shows the main quantity plus whichever alternate and sub quantities the inventory
        ' settings enable, and Main shows only the main quantity. Alternate and Sub each set just
        ' their own flag, so for them exactly one of Alter_Unit or Sub_Unit is True. Any other
        ' value leaves every flag False, and the main pending quantity is shown.
        If ReportFilters(9) = "All" Then

            Unit_All = True
            If InventorySettings.AltUnit = True Then
                Alter_Unit = True
            End If
            If InventorySettings.SubUnit = True Then
                Sub_Unit = True
            End If
        ElseIf ReportFilters(9) = "Main" Then
            Unit_All = True
        ElseIf ReportFilters(9) = "Alternate" Then
            Alter_Unit = True
        ElseIf ReportFilters(9) = "Sub" Then
            Sub_Unit = True
        End If
        ' Columns are added in a fixed order: party, item, material centre, parameters, pending
        ' quantities, units, then price and amount. The row loop fills Tmpstr in that same order.
        ' Adding or moving a column here needs the same change in the loop, or values and totals
        ' land under the wrong headers.
        MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
        If ReportFilters(7) = "Y" Then
            MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
        End If
        If ReportFilters(6) = "Y" Then
            MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
        End If
        If ReportFilters(10) = "Y" Then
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
        ' Under All, up to three pending columns appear; with both alternate and sub units enabled
        ' they are Pen. Qty., Pen. Alt. Qty. and Pen. Sub. Qty. Any other unit choice gives a
        ' single Pen. Qty. column.
        If ReportFilters(9) = "All" Then
            MastList.Columns.Add("Pen. Qty. ", 100, HorizontalAlignment.Right)
            If Alter_Unit = True Then
                MastList.Columns.Add("Pen. Alt. Qty. ", 100, HorizontalAlignment.Right)
            End If
            If Sub_Unit = True Then
                MastList.Columns.Add("Pen. Sub. Qty. ", 100, HorizontalAlignment.Right)
            End If
        Else
            MastList.Columns.Add("Pen. Qty. ", 100, HorizontalAlignment.Right)
        End If
        ' Unit, price and amount columns are added only when item details are shown, since the
        ' query returns unit names and price only in that case. Price and amount also need
        ' ReportFilters(8) set to Y.
        If ReportFilters(7) = "Y" Then
            If ReportFilters(9) = "All" Then
                MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
                If Alter_Unit = True Then
                    MastList.Columns.Add("Alt. Unit", 100, HorizontalAlignment.Right)
                End If
                If Sub_Unit = True Then
                    MastList.Columns.Add("Sub. Unit", 100, HorizontalAlignment.Right)
                End If
            Else
                MastList.Columns.Add("Unit", 100, HorizontalAlignment.Right)
            End If
            If ReportFilters(8) = "Y" Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
        End If
        setListViewHeader(MastList)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Tmpstr holds one row's cell texts and is reused for every row. Its 31 slots exceed the
        ' most columns this method can add, which is 23: party, item, material centre, twelve
        ' parameters, three quantities, three units, price and amount.
        Dim Tmpstr(30) As String
        Dim itmx As ListViewItem
        Dim Cnt As Integer = 0

        PopRepView_Report("DeliveryRentInParty", MastList)

        ' BeginUpdate holds back repainting while rows are added. The matching EndUpdate sits
        ' after EndReport, so it also runs when the loop is aborted.
        MastList.BeginUpdate()

        Dim LMcode As String
        ' Pre_Mcode keeps the previous row's party name, so a party's name is printed only on the
        ' first of its consecutive rows.
        Dim Pre_Mcode As String = ""
        Dim Bil_Name As String

        Dim RsTmp As New Recordset

        ' Without item details, the outer select keeps the party and parameter fields, plus
        ' material centre when that column is shown. With item details it also keeps item,
        ' material centre, price and the three unit names, which the loop reads by these alias
        ' names.
        If ReportFilters(7) = "N" Then
            LMcode = " select v.Party_name,v.Party_name1,V.Para1 AS Paraa1,V.Para2 AS Paraa2,V.Para3 AS Paraa3,V.Para4 AS Paraa4,V.Para5 AS Paraa5,V.Para6 AS Paraa6,V.Para7 AS Paraa7,V.Para8 AS Paraa8,V.Para9 AS Paraa9,V.Para10 AS Paraa10,V.Para11 AS Paraa11,V.Para12 AS Paraa12 "
            If ReportFilters(6) = "Y" Then
                LMcode = LMcode & " ,v.Mc_name "
            End If
        Else
            LMcode = " Select v.Party_name,v.Party_name1,v.Item_name,v.Mc_name,v.price ,v.unit_name ,v.A_unit_name,v.S_unit_name,V.Para1 AS Paraa1,V.Para2 AS Paraa2,V.Para3 AS Paraa3,V.Para4 AS Paraa4,V.Para5 AS Paraa5,V.Para6 AS Paraa6,V.Para7 AS Paraa7,V.Para8 AS Paraa8,V.Para9 AS Paraa9,V.Para10 AS Paraa10,V.Para11 AS Paraa11,V.Para12 AS Paraa12 "
        End If

        ' The outer query sums ordered quantity, pending quantity and amount, for each unit,
        ' across all inner rows that fall into one group.
        LMcode = LMcode & " ,sum(qty) as qty1 ,sum(Pending)as Pending1"
        LMcode = LMcode & " ,sum(Alt_qty) as Alt_qty1 ,sum(A_Pending)as Alt_Pending1 "
        LMcode = LMcode & " ,sum(Sub_qty) as Sub_qty1 ,sum(S_Pending)as Sub_Pending1,sum(amountt) as amountt1  "
        LMcode = LMcode & " from(  SELECT "
        LMcode = LMcode & " VR.dated, "
        LMcode = LMcode & "(select seriescode from tran1 as t where t.vchcode=vr.vchcode) As series "
        ' Each inner row is one VchItemRef line, and its series code is fetched from tran1 by
        ' voucher code. The party display name uses the master1 column named in ReportFilters(5),
        ' while Party_name1 always uses m1.name and is what the row tag carries.
        LMcode = LMcode & " ,vr.VchCode As vchcodee,vr.VchType As vchtypee , VR.VchNo As Vchnoo, m1." & ReportFilters(5) & " As Party_name "
        LMcode = LMcode & " ,m1.name As Party_name1, m2.name As Item_name, m3.name As Mc_name "
        LMcode = LMcode & " , VR.MainQty As qty "
        ' Pending is the line's quantity plus the summed quantity of adjusting lines (Method 2,
        ' VchType 11) that share its item and reference code; when there are none, IIF turns NULL
        ' into 0. For example, MainQty 10 with adjustments summing to -4 gives 6. Adjustments
        ' summing to -10 give 0, and the outer filter then drops the line.
        LMcode = LMcode & " ,    vr.MainQty + IIF(A.AdjQty Is NULL, 0, A.AdjQty) As Pending "
        ' Unit names come from the item's own master1 row of mastertype 6. Its v1, v4 and v8
        ' fields hold the codes of the main, alternate and sub units, and each code is looked up
        ' again in master1 to get its name.
        LMcode = LMcode & " ,   (Select name FROM master1 WHERE code In ( Select v1 FROM master1 WHERE mastertype = 6 And code = VR.ItemCode )) As unit_name "
        LMcode = LMcode & " , VR.AltQty as Alt_qty  "
        LMcode = LMcode & "  ,    vr.AltQty + IIF(AA.A_AdjQty Is NULL, 0, AA.A_AdjQty) AS A_Pending "
        LMcode = LMcode & " ,   (SELECT name FROM master1 WHERE code IN ( SELECT v4 FROM master1 WHERE mastertype = 6 And code = VR.ItemCode )) AS A_unit_name "
        LMcode = LMcode & " , VR.SubQty as Sub_qty "
        LMcode = LMcode & " ,    vr.SubQty + IIF(SA.S_AdjQty Is NULL, 0, SA.S_AdjQty) AS S_Pending "
        LMcode = LMcode & " ,   (SELECT name FROM master1 WHERE code IN ( SELECT v8 FROM master1 WHERE mastertype = 6 And code = VR.ItemCode )) AS S_unit_name "
        LMcode = LMcode & " , vr.Para1,vr.Para2,vr.Para3,vr.Para4,vr.Para5,vr.Para6,vr.Para7,vr.Para8,vr.Para9,vr.Para10,vr.Para11,vr.Para12 "
        ' Price is the line amount divided by its main quantity, so 500 over 20 gives 25. With
        ' item details it is also a group key, so lines of one item at different prices stay on
        ' separate rows.
        LMcode = LMcode & " ,VR.Amount / VR.MainQty AS price, VR.Amount as Amountt "
        ' Left joins keep a line even when its party, item or material centre code has no master1
        ' row; the matching name then comes back NULL.
        LMcode = LMcode & "  FROM((((((VchItemRef AS VR "
        LMcode = LMcode & " Left Join master1 AS m1 ON VR.PartyCode = m1.Code) "
        LMcode = LMcode & " Left Join master1 AS m2 ON VR.ItemCode = m2.Code) "
        LMcode = LMcode & " Left Join master1 AS m3 ON VR.MCCode = m3.Code) "
        ' The three derived tables repeat the same adjustment grouping, one per unit. Each is
        ' summed by item and reference code, so a line matches at most one adjustment row per unit
        ' and is not multiplied by the joins.
        LMcode = LMcode & " Left Join(SELECT ItemCode, RefCode, SUM(MainQty) As AdjQty FROM VchItemRef WHERE Method = 2 And VchType = 11    GROUP BY ItemCode, RefCode) as A ON A.ItemCode = VR.ItemCode And A.RefCode = VR.RefCode) "
        LMcode = LMcode & " Left Join(SELECT ItemCode, RefCode, SUM(AltQty) As A_AdjQty FROM VchItemRef WHERE Method = 2 And VchType = 11    GROUP BY ItemCode, RefCode) as AA ON AA.ItemCode = VR.ItemCode And AA.RefCode = VR.RefCode) "
        LMcode = LMcode & " Left Join(SELECT ItemCode, RefCode, SUM(SubQty) As S_AdjQty FROM VchItemRef WHERE Method = 2 And VchType = 11    GROUP BY ItemCode, RefCode) as SA ON SA.ItemCode = VR.ItemCode And SA.RefCode = VR.RefCode) "
        ' Only rent-in lines (VchType 4, Method 1, RecType 66) of the chosen parties dated between
        ' the two filter dates are read, and BETWEEN includes both ends. The outer Pending<>0 test
        ' drops each line whose main quantity is fully adjusted, before any grouping. Alternate
        ' and sub pending are not tested here.
        LMcode = LMcode & " WHERE VR.VchType = 4 And VR.Method = 1 And vr.RecType in(66)  And  dated between  " & SqlDateFormat(CDate(ReportFilters(3)), 0, False) & " and " & SqlDateFormat(CDate(ReportFilters(4)), 0, False)
        ' ReportFilters(0) picks the party restriction. GROUP keeps mastertype 2 rows whose parent
        ' group is in the list from GetSelectedGroup, with -1 added to that list. ONE matches name
        ' or alias, doubling single quotes so the text stays a valid SQL literal. SELECTED uses
        ' the code list held in AppGlobals.TempSelectedAccount, CATEGORY uses the code
        ' MasterName2Code returns, and ALL adds no condition.
        If ReportFilters(0) = "GROUP" Then
            LMcode = LMcode & " and partycode in (select code from master1 where mastertype=2 and parentgrp in (" & GetSelectedGroup(ReportFilters(1), False) & "-1))"
        ElseIf ReportFilters(0) = "ONE" Then
            LMcode = LMcode & " and partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(ReportFilters(2), "'", "''") & "' or alias='" & Replace(ReportFilters(2), "'", "''") & "') )"
        ElseIf ReportFilters(0) = "SELECTED" Then
            LMcode = LMcode & " and partycode in (" & AppGlobals.TempSelectedAccount & ")"
        ElseIf ReportFilters(0) = "CATEGORY" Then
            LMcode = LMcode & " and partycode in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters(2), 101, 0) & ")"
        End If
        LMcode = LMcode & " ) as v where Pending<>0 "

        ' The group keys must cover every non-summed field in the outer select. That is why
        ' material centre is added here whenever the select above includes it.
        If ReportFilters(7) = "N" Then
            LMcode = LMcode & " group by v.Party_name,v.Party_name1,v.Para1,v.Para2,v.Para3,v.Para4,v.Para5,v.Para6,v.Para7,v.Para8,v.Para9,v.Para10,v.Para11,v.Para12  "
            If ReportFilters(6) = "Y" Then
                LMcode = LMcode & " ,v.Mc_name "
            End If
        Else
            LMcode = LMcode & " group by v.Party_name,v.Party_name1,v.Item_name,v.Mc_name,v.unit_name,v.A_unit_name,v.S_unit_name,v.price,v.A_unit_name,v.S_unit_name,v.Para1,v.Para2,v.Para3,v.Para4,v.Para5,v.Para6,v.Para7,v.Para8,v.Para9,v.Para10,v.Para11,v.Para12  "
        End If

        ' The whole statement runs once. RecordCount of the returned recordset is then read on
        ' every row to drive the progress bar.
        RsTmp = QueryExecutor.RunSqlQueryReturn(LMcode, 1)

        Dim Brk_Tmp As String

        ' recCount starts at 1, so with 4 rows the bar shows 25, 50, 75 and then 100.
        recCount = 1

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

        ' Both filter dates are shown as day-month-year, whatever form they have in ReportFilters,
        ' so CDate must be able to parse them.
        Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")

        Do While Not RsTmp.EOF

            ' reportAbort is checked before each row. When it is set, the remaining rows and the
            ' totals step are skipped, and the rows already added stay in the list.
            If AppGlobals.reportAbort Then GoTo EndReport
            PrgressBar.Value = (recCount / RsTmp.RecordCount) * 100
            recCount = recCount + 1
            Cnt = 0

            ' When the party matches the previous row, the first cell is left blank and Cnt is set
            ' to 1 so that later cells keep their columns. Either branch leaves Cnt at 1.
            If Pre_Mcode <> RsTmp.Fields("Party_name").Value Then
                Tmpstr(Cnt) = RsTmp.Fields("Party_name").Value
                Cnt = Cnt + 1
            Else
                Tmpstr(Cnt) = ""
                Cnt = 1
            End If
            Pre_Mcode = RsTmp.Fields("Party_name").Value


            ' The cells below fill the same positions as the columns added above and are guarded
            ' by the same filters, so each cell lines up under its header.
            If ReportFilters(7) = "Y" Then
                Tmpstr(Cnt) = RsTmp.Fields("Item_name").Value
                Cnt = Cnt + 1
            End If

            If ReportFilters(6) = "Y" Then

                If Not IsDBNull(RsTmp.Fields("Mc_name").Value) Then Tmpstr(Cnt) = RsTmp.Fields("Mc_name").Value
                Cnt = Cnt + 1
            End If

            ' Each enabled parameter code is turned into its name by MasterParameterCode2Name. A
            ' NULL code gives an empty cell, so the number of cells per row still equals the
            ' number of columns.
            If ReportFilters(10) = "Y" Then
                If Param1 = True Then
                    If IsDBNull(RsTmp.Fields("Paraa1").Value) = False Then
                        Tmpstr(Cnt) = MastFunc.MasterParameterCode2Name(RsTmp.Fields("Paraa1").Value)
                    Else
                        Tmpstr(Cnt) = ""
                    End If
                    Cnt = Cnt + 1
                End If
                If Param2 = True Then
                    If IsDBNull(RsTmp.Fields("Paraa2").Value) = False Then
                        Tmpstr(Cnt) = MastFunc.MasterParameterCode2Name(RsTmp.Fields("Paraa2").Value)
                    Else
                        Tmpstr(Cnt) = ""
                    End If
                    Cnt = Cnt + 1
                End If
                If Param3 = True Then
                    If IsDBNull(RsTmp.Fields("paraa3").Value) = False Then
                        Tmpstr(Cnt) = MastFunc.MasterParameterCode2Name(RsTmp.Fields("paraa3").Value)
                    Else
                        Tmpstr(Cnt) = ""
                    End If
                    Cnt = Cnt + 1
                End If
                If Param4 = True Then
                    If IsDBNull(RsTmp.Fields("paraa4").Value) = False Then
                        Tmpstr(Cnt) = MastFunc.MasterParameterCode2Name(RsTmp.Fields("paraa4").Value)
                    Else
                        Tmpstr(Cnt) = ""
                    End If
                    Cnt = Cnt + 1
                End If
                If Param5 = True Then
                    If IsDBNull(RsTmp.Fields("paraa5").Value) = False Then
                        Tmpstr(Cnt) = MastFunc.MasterParameterCode2Name(RsTmp.Fields("paraa5").Value)
                    Else
                        Tmpstr(Cnt) = ""
                    End If
                    Cnt = Cnt + 1
                End If
                If Param6 = True Then
                    If IsDBNull(RsTmp.Fields("paraa6").Value) = False Then
                        Tmpstr(Cnt) = MastFunc.MasterParameterCode2Name(RsTmp.Fields("paraa6").Value)
                    Else
                        Tmpstr(Cnt) = ""
                    End If
                    Cnt = Cnt + 1
                End If
                If Param7 = True Then
                    If IsDBNull(RsTmp.Fields("paraa7").Value) = False Then
                        Tmpstr(Cnt) = MastFunc.MasterParameterCode2Name(RsTmp.Fields("paraa7").Value)
                    Else
                        Tmpstr(Cnt) = ""
                    End If
                    Cnt = Cnt + 1
                End If
                If Param8 = True Then
                    If IsDBNull(RsTmp.Fields("paraa8").Value) = False Then
                        Tmpstr(Cnt) = MastFunc.MasterParameterCode2Name(RsTmp.Fields("paraa8").Value)
                    Else
                        Tmpstr(Cnt) = ""
                    End If
                    Cnt = Cnt + 1
                End If
                If Param9 = True Then
                    If IsDBNull(RsTmp.Fields("paraa9").Value) = False Then
                        Tmpstr(Cnt) = MastFunc.MasterParameterCode2Name(RsTmp.Fields("paraa9").Value)
                    Else
                        Tmpstr(Cnt) = ""
                    End If
                    Cnt = Cnt + 1
                End If
                If Param10 = True Then
                    If IsDBNull(RsTmp.Fields("paraa10").Value) = False Then
                        Tmpstr(Cnt) = MastFunc.MasterParameterCode2Name(RsTmp.Fields("paraa10").Value)
                    Else
                        Tmpstr(Cnt) = ""
                    End If
                    Cnt = Cnt + 1
                End If
                If Param11 = True Then
                    If IsDBNull(RsTmp.Fields("paraa11").Value) = False Then
                        Tmpstr(Cnt) = MastFunc.MasterParameterCode2Name(RsTmp.Fields("paraa11").Value)
                    Else
                        Tmpstr(Cnt) = ""
                    End If
                    Cnt = Cnt + 1
                End If
                If Param12 = True Then
                    If IsDBNull(RsTmp.Fields("paraa12").Value) = False Then
                        Tmpstr(Cnt) = MastFunc.MasterParameterCode2Name(RsTmp.Fields("paraa12").Value)
                    Else
                        Tmpstr(Cnt) = ""
                    End If
                    Cnt = Cnt + 1
                End If
            End If

            ' Each quantity cell also adds its raw value to Throw_Total_Footer at the same index.
            ' A blank slot is first seeded with 0, and the sum is rounded to the currency decimals
            ' after each addition; a running 12.5 plus 3 gives 15.5.
            If ReportFilters(9) = "All" Then
                Tmpstr(Cnt) = GetQtyDeci(RsTmp.Fields("Pending1").Value, InventorySettings.QtyDecimal)
                If Len(Trim(Throw_Total_Footer(Cnt))) = 0 Then
                    Throw_Total_Footer(Cnt) = 0
                End If
                Throw_Total_Footer(Cnt) = CurrencyDecimals(CDbl(Throw_Total_Footer(Cnt)) + CDbl(RsTmp.Fields("Pending1").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                Cnt = Cnt + 1
                If Alter_Unit = True Then
                    Tmpstr(Cnt) = GetQtyDeci(RsTmp.Fields("Alt_Pending1").Value, InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(Cnt))) = 0 Then
                        Throw_Total_Footer(Cnt) = 0
                    End If
                    Throw_Total_Footer(Cnt) = CurrencyDecimals(CDbl(Throw_Total_Footer(Cnt)) + CDbl(RsTmp.Fields("Alt_Pending1").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    Cnt = Cnt + 1
                End If
                If Sub_Unit = True Then
                    Tmpstr(Cnt) = GetQtyDeci(RsTmp.Fields("Sub_Pending1").Value, InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(Cnt))) = 0 Then
                        Throw_Total_Footer(Cnt) = 0
                    End If
                    Throw_Total_Footer(Cnt) = CurrencyDecimals(CDbl(Throw_Total_Footer(Cnt)) + CDbl(RsTmp.Fields("Sub_Pending1").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    Cnt = Cnt + 1
                End If
            Else
                ' Main, Alternate or Sub shows the pending quantity of that unit alone.
                Dim PendingField As String = "Pending1"
                ' With neither flag set, as for Main or an unmatched unit choice, Pending1 is
                ' kept.
                If Alter_Unit = True Then PendingField = "Alt_Pending1"
                If Sub_Unit = True Then PendingField = "Sub_Pending1"
                Tmpstr(Cnt) = GetQtyDeci(RsTmp.Fields(PendingField).Value, InventorySettings.QtyDecimal)
                If Len(Trim(Throw_Total_Footer(Cnt))) = 0 Then
                    Throw_Total_Footer(Cnt) = 0
                End If
                Throw_Total_Footer(Cnt) = CurrencyDecimals(CDbl(Throw_Total_Footer(Cnt)) + CDbl(RsTmp.Fields(PendingField).Value), DefaultInfoSettings.CurrencyDecimalPlace)
                Cnt = Cnt + 1
            End If

            If ReportFilters(7) = "Y" Then
                If ReportFilters(9) = "All" Then
                    ' Under All, unit names are written in the same main, alternate, sub order as
                    ' the quantity columns, each guarded by its own flag.
                    Tmpstr(Cnt) = RsTmp.Fields("unit_name").Value
                    Cnt = Cnt + 1
                    If Alter_Unit = True Then
                        Tmpstr(Cnt) = RsTmp.Fields("A_unit_name").Value
                        Cnt = Cnt + 1
                    End If
                    If Sub_Unit = True Then
                        Tmpstr(Cnt) = RsTmp.Fields("S_unit_name").Value
                        Cnt = Cnt + 1
                    End If
                Else
                    ' The unit name follows the same choice as the pending field above, and a NULL
                    ' name is shown as an empty cell.
                    Dim UnitField As String = "unit_name"
                    If Alter_Unit = True Then UnitField = "A_unit_name"
                    If Sub_Unit = True Then UnitField = "S_unit_name"
                    If IsDBNull(RsTmp.Fields(UnitField).Value) = False Then Tmpstr(Cnt) = RsTmp.Fields(UnitField).Value Else Tmpstr(Cnt) = ""
                    Cnt = Cnt + 1
                End If
                If ReportFilters(8) = "Y" Then
                    ' Price is shown but not totalled. Only the summed amount, Amountt1, feeds
                    ' Throw_Total_Footer.
                    Tmpstr(Cnt) = CurrencyDecimals(RsTmp.Fields("price").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    Cnt = Cnt + 1
                    Tmpstr(Cnt) = CurrencyDecimals(RsTmp.Fields("Amountt1").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(Cnt))) = 0 Then
                        Throw_Total_Footer(Cnt) = 0
                    End If
                    Throw_Total_Footer(Cnt) = CurrencyDecimals(CDbl(Throw_Total_Footer(Cnt)) + CDbl(RsTmp.Fields("Amountt1").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    Cnt = Cnt + 1
                End If
            End If
            PopRepView(MastList, Tmpstr, 0, 1, 1, 1, 0)
            itmx = New ListViewItem(Tmpstr)
            ' The tag is a semicolon-separated string of eight fields: the report key, the party's
            ' m1 name, the item name or empty, ONE, an empty field, the material centre or empty,
            ' and the two filter dates as given. Without item details, the material centre field
            ' is filled only when its column is shown.
            If ReportFilters(7) = "N" Then
                If ReportFilters(6) = "N" Then
                    itmx.Tag = "DeliveryRentInPartydl" & ";" & RsTmp.Fields("Party_name1").Value & ";" & "" & ";" & "ONE" & ";" & "" & ";" & "" & ";" & ReportFilters(3) & ";" & ReportFilters(4)
                Else
                    itmx.Tag = "DeliveryRentInPartydl" & ";" & RsTmp.Fields("Party_name1").Value & ";" & "" & ";" & "ONE" & ";" & "" & ";" & RsTmp.Fields("Mc_name").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4)
                End If
            Else
                itmx.Tag = "DeliveryRentInPartydl" & ";" & RsTmp.Fields("Party_name1").Value & ";" & RsTmp.Fields("Item_name").Value & ";" & "ONE" & ";" & "" & ";" & RsTmp.Fields("Mc_name").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4)
            End If
            MastList.Items.Add(itmx)
            RsTmp.MoveNext()
        Loop
        ' After the last row, the gathered totals are passed with the list to
        ' TotalTitleDecilerList, and its returned array replaces the caller's footer array.
        Throw_Total_Footer = TotalTitleDecilerList(MastList, Throw_Total_Footer)

' Every path ends here, including the early refresh exit and an abort. The list update is closed,
' both global flags are left True and the progress bar is hidden, and DoEvents lets the form
' repaint before the method returns.
EndReport:
        MastList.EndUpdate()
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
