' Runs an inventory-voucher search and shows the result in a ListView. The method clears the list,
' writes header labels, builds the columns and assembles one SQL string from ReportFilters, read
' by position. Most filters pair a "Y" flag index with a value index, and the same indexes must be
' used the same way in the header, the query and the row loop. Rows go into the list one by one
' while running totals build up in Throw_Total_Footer. The shared ReportState flags are set at
' both exits. SqlNumber and SqlColumnName turn filter values into SQL text.
Imports System.Globalization
Imports GALRAZO.Utility

Partial Public Class MixReport3
    Public Sub LoadQuickSearchInventoryVch(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ReportReload = True
        LableHading.Text = "Search On Inventory Voucher"
        ' The columns are removed as well as the rows because the column set changes with flag 78.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' Items 76 and 77 give the date range, and the same two values bound t1.dated in the
        ' query. CDate throws if either is not a date.
        Lbl_Header4.Text = "Date : " & Format(CDate(ReportFilters.Item(76)), "dd-MM-yyyy") & " To " & Format(CDate(ReportFilters.Item(77)), "dd-MM-yyyy")
        Lbl_Header2.Text = "Search On Account : "
        ' Boolean flags 50 to 61 each select one voucher type. The short names are added in the
        ' same order the type codes are added to the IN list and the series list below, so the
        ' three blocks must be kept in step.
        If ReportFilters.Item(50) = True Then
            Lbl_Header2.Text = Lbl_Header2.Text & MasterData.Vchtype2ShortName(26) & " ,"
        End If
        If ReportFilters.Item(51) = True Then
            Lbl_Header2.Text = Lbl_Header2.Text & MasterData.Vchtype2ShortName(12) & " ,"
        End If
        If ReportFilters.Item(52) = True Then
            Lbl_Header2.Text = Lbl_Header2.Text & MasterData.Vchtype2ShortName(11) & " ,"
        End If
        If ReportFilters.Item(53) = True Then
            Lbl_Header2.Text = Lbl_Header2.Text & MasterData.Vchtype2ShortName(9) & " ,"
        End If
        If ReportFilters.Item(54) = True Then
            Lbl_Header2.Text = Lbl_Header2.Text & MasterData.Vchtype2ShortName(3) & " ,"
        End If
        If ReportFilters.Item(55) = True Then
            Lbl_Header2.Text = Lbl_Header2.Text & MasterData.Vchtype2ShortName(29) & " ,"
        End If
        If ReportFilters.Item(56) = True Then
            Lbl_Header2.Text = Lbl_Header2.Text & MasterData.Vchtype2ShortName(27) & " ,"
        End If
        If ReportFilters.Item(57) = True Then
            Lbl_Header2.Text = Lbl_Header2.Text & MasterData.Vchtype2ShortName(13) & " ,"
        End If
        If ReportFilters.Item(58) = True Then
            Lbl_Header2.Text = Lbl_Header2.Text & MasterData.Vchtype2ShortName(4) & " ,"
        End If
        If ReportFilters.Item(59) = True Then
            Lbl_Header2.Text = Lbl_Header2.Text & MasterData.Vchtype2ShortName(2) & " ,"
        End If
        If ReportFilters.Item(60) = True Then
            Lbl_Header2.Text = Lbl_Header2.Text & MasterData.Vchtype2ShortName(10) & " ,"
        End If
        If ReportFilters.Item(61) = True Then
            Lbl_Header2.Text = Lbl_Header2.Text & MasterData.Vchtype2ShortName(28) & " ,"
        End If


        ' Drops the last character, which is the comma after the final type name. With "X"
        ' selected, "Search On Account : X ," becomes "Search On Account : X ". With nothing
        ' selected it drops the trailing space of the prefix.
        Lbl_Header2.Text = Lbl_Header2.Text.Substring(0, Lbl_Header2.Text.Length - 1)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' With flag 78 "Y" there are 11 columns (Gross Amount, Price and Amount added); otherwise
        ' there are 8. The row loop uses the same flag to move its cell index, so cell positions
        ' match this order.
        MastList.Columns.Add("Date", 100)
        MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch Type", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("PartyName", 300, HorizontalAlignment.Left)
        If ReportFilters.Item(78) = "Y" Then
            MastList.Columns.Add("Gross Amount", 100, HorizontalAlignment.Right)
        End If
        MastList.Columns.Add("Item Name", 200, HorizontalAlignment.Left)
        MastList.Columns.Add("Qty. In", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Qty. Out", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
        If ReportFilters.Item(78) = "Y" Then
            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
        End If
        If ReportFilters.Item(78) = "Y" Then
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If

        ' Called only after every column exists, so it receives the final column set under the
        ' "SearchOnInvVch" key.
        Call showcolumnsetting("SearchOnInvVch", MastList)

        Dim MastCount As Integer
        ' Reused for every row. Slots 0 to 9 are blanked per row, and a full 11-column row writes
        ' up to index 10.
        Dim Item(15) As String
        Dim i As Integer
        Dim li As ListViewItem
        Dim Sql As String
        Dim records As ADODB.Recordset
        Dim Columnindex As Integer
        MastCount = 1
        Dim masterstring As String
        masterstring = ""
        Dim recordindex As Integer
        Dim FieldCount As Integer
        Dim j As Long
        ' Holds the previous row's vchcode. The sentinel differs from any real code, so the first
        ' row is treated as the start of a voucher.
        j = -99999
        Dim TmpStr As String
        ' Filters 1, 11, 15, 8 and 9 test the computed aliases Grandamt, GrandQty and parentcode*.
        ' These aliases can only be referenced from an outer select. The wrapper opened here is
        ' closed by ")as v" at the matching test below, so both conditions must stay identical.
        If ReportFilters.Item(1) = "Y" Or ReportFilters.Item(11) = "Y" Or ReportFilters.Item(15) = "Y" Or ReportFilters.Item(8) = "Y" Or ReportFilters.Item(9) = "Y" Then
            Sql = "select * from("
        End If
        ' Party and item names come from the master1 column named by items 74 and 75.
        ' SqlColumnName brackets that name before it is spliced in.
        Sql = Sql + "select top 99999999 t1.Dated,t1.VchNo,t1.vchcode,t1.VchType,t1.SeriesCode,t1.V2,t1.V43,t1.V45,(select " + SqlColumnName(ReportFilters.Item(74)) + " from master1 where code = t1.v80 )as partyname "
        Sql = Sql + ",(select " + SqlColumnName(ReportFilters.Item(75)) + " from master1 where code = t1.Mastercode1) as Item_name"
        ' Item 109 chooses the unit basis. Each branch selects only its own quantity and unit
        ' aliases, and the row loop reads those same aliases under the same test. v145 is always
        ' selected as qty because the price step divides by it.
        If ReportFilters.Item(109) = "Main" Then
            Sql = Sql + ",t1.v145 as qty "
            Sql = Sql + ",(select name from master1 where code = t1.v4)as unit  "
        ElseIf ReportFilters.Item(109) = "Alternate" Then
            Sql = Sql + ",t1.v146 as aqty,t1.v145 as qty "
            Sql = Sql + ",(select name from master1 where code = t1.v7)as aunit  "
        ElseIf ReportFilters.Item(109) = "Sub" Then
            Sql = Sql + ",t1.v147 as sqty,t1.v145 as qty "
            Sql = Sql + ",(select name from master1 where code = t1.v10)as sunit  "
        End If
        ' GrandQty and Grandamt are sums of absolute values over every tran2 row that shares the
        ' voucher's vchcode. For example, v11 values of 100 and -40 give Grandamt 140. Every line
        ' of a voucher therefore carries the same totals.
        Sql = Sql + ",t1.V45 as Amount,(select sum(iif (v145<0,V145*-1,v145)) from tran2 as tt where vchcode = t1.vchcode)as GrandQty,(select  sum(iif (v11<0,v11*-1,v11)) from tran2 as tt where vchcode = t1.vchcode)as Grandamt "
        ' These parent groups of the party, mastercode2 and the item are used only by the group
        ' filters on the outer select.
        Sql = Sql + ", (select ParentGrp from master1 where code =t1.v80) as parentcode,(select ParentGrp from master1 where code =t1.mastercode2) as parentcode1 "
        Sql = Sql + ",(select ParentGrp from master1 where code =t1.mastercode1) as parentcode2 from  "
        ' One "(" is opened here for each optional join. Together with the one before tran2 this
        ' gives nested joins, such as "( ( (tran2 as t1 left join t2 …) left join vt …) left join
        ' master1 …)". Each join closes its own parenthesis, so an open and its join must always
        ' be added under the same flag.
        If ReportFilters.Item(6) = "Y" Then
            Sql = Sql + " ("
        End If
        If ReportFilters.Item(7) = "Y" Then
            Sql = Sql + " ("
        End If
        If ReportFilters.Item(155) = "Y" Then
            Sql = Sql + " ("
        End If
        Sql = Sql + " (tran2 as t1 "
        If ReportFilters.Item(6) = "Y" Then
            Sql = Sql + " left join tran2 as t2 on (t1.vchcode = t2.vchcode and t2.TranType = 2)) "
        End If
        If ReportFilters.Item(7) = "Y" Then
            Sql = Sql + " left join VchTransport as vt on (t1.vchcode = vt.Vchcode))"
        End If
        If ReportFilters.Item(155) = "Y" Then
            Sql = Sql + " left join VchOtherInfo as vchInfo on vchInfo.Vchcode = t1.vchcode)"
        End If
        ' Only TranType 1 rows in the inclusive date range are kept. The master1 join closes the
        ' outermost parenthesis.
        Sql = Sql + " left join master1 as m on( t1.Mastercode1 = m.code )) where t1.TranType = 1 and t1.dated between " + FormatSqlDate(CDate(ReportFilters.Item(76)), 0, False) + "and " + FormatSqlDate(CDate(ReportFilters.Item(77)), 0, False)
        ' A voucher passes only if one of its TranType 2 rows has mastercode1 equal to the code
        ' resolved from item 26.
        If ReportFilters.Item(6) = "Y" Then
            Sql = Sql + " and t2.Mastercode1 =" & MasterData.MasterName2Code(ReportFilters.Item(26), 9, 0)
        End If

        ' Here a flag at index n pairs with a value at n + 20 (0→20, 4→24, 5→25, 10→30, 14→34,
        ' 16→36). The numeric argument to MasterName2Code differs per filter. Flags 4 and 5 both
        ' test t1.v81, so with both on, v81 must equal both codes.
        If ReportFilters.Item(0) = "Y" Then
            Sql = Sql + " and t1.v80 = " & MasterData.MasterName2Code(ReportFilters.Item(20), 2, 0)
        End If
        If ReportFilters.Item(4) = "Y" Then
            Sql = Sql + " and t1.v81 = " & MasterData.MasterName2Code(ReportFilters.Item(24), 13, 0)
        End If
        If ReportFilters.Item(5) = "Y" Then
            Sql = Sql + " and t1.v81 = " & MasterData.MasterName2Code(ReportFilters.Item(25), 14, 0)
        End If
        If ReportFilters.Item(10) = "Y" Then
            Sql = Sql + " and t1.mastercode1 = " & MasterData.MasterName2Code(ReportFilters.Item(30), 6, 0)
        End If
        If ReportFilters.Item(14) = "Y" Then
            Sql = Sql + " and t1.mastercode2 = " & MasterData.MasterName2Code(ReportFilters.Item(34), 11, 0)
        End If
        If ReportFilters.Item(16) = "Y" Then
            ' mastercode2 must equal the v1 column of the type-130 master row whose code matches
            ' item 36.
            Sql = Sql + " and t1.Mastercode2 in ( SELECT v1 FROM master1 as mc WHERE MasterType = 130 and code = " & MasterData.MasterName2Code(ReportFilters.Item(36), 130, 0) & ") "
        End If
        If ReportFilters.Item(2) = "Y" Then
            ' The "<<---None--->>" choice adds no condition, even when flag 2 is on.
            If ReportFilters.Item(22) <> "<<---None--->>" Then
                Sql = Sql + " and t1.v80 in ( SELECT MasterCode FROM MasterCategory as mc WHERE catecode = " & MasterData.MasterName2Code(ReportFilters.Item(22), 101, 0) & ") "
            End If
        End If
        If ReportFilters.Item(12) = "Y" Then
            If ReportFilters.Item(32) <> "<<---None--->>" Then
                Sql = Sql + " and t1.mastercode1 in ( SELECT MasterCode FROM MasterCategory as mc WHERE catecode = " & MasterData.MasterName2Code(ReportFilters.Item(32), 121, 0) & ") "
            End If
        End If
        ' Each selected type adds its code and a comma. The closing "-1)" absorbs the last comma,
        ' so flags 50 and 59 give "in(  26 ,2, -1)". With no type selected the list holds only -1.
        Sql = Sql + " and t1.Vchtype in( "
        If ReportFilters.Item(50) = True Then
            Sql = Sql + " 26 ,"
        End If
        If ReportFilters.Item(51) = True Then
            Sql = Sql + " 12, "
        End If
        If ReportFilters.Item(52) = True Then
            Sql = Sql + "  11, "
        End If
        If ReportFilters.Item(53) = True Then
            Sql = Sql + "  9, "
        End If
        If ReportFilters.Item(54) = True Then
            Sql = Sql + " 3, "
        End If
        If ReportFilters.Item(55) = True Then
            Sql = Sql + "  29, "
        End If
        If ReportFilters.Item(56) = True Then
            Sql = Sql + " 27, "
        End If
        If ReportFilters.Item(57) = True Then
            Sql = Sql + "13, "
        End If
        If ReportFilters.Item(58) = True Then
            Sql = Sql + "  4, "
        End If
        If ReportFilters.Item(59) = True Then
            Sql = Sql + "2, "
        End If
        If ReportFilters.Item(60) = True Then
            Sql = Sql + " 10, "
        End If
        If ReportFilters.Item(61) = True Then
            Sql = Sql + " 28, "
        End If
        Sql = Sql + "-1)"
        ' Items 62 to 73 hold the chosen series for each voucher type, in the same flag order as
        ' above. Each fragment from GetSeriescode is followed only by later fragments and then
        ' "-1)".
        Sql = Sql + " and t1.Seriescode in( "
        If ReportFilters.Item(50) = True Then
            Sql = Sql & GetSeriescode(ReportFilters.Item(62), 26)

        End If
        If ReportFilters.Item(51) = True Then
            Sql = Sql & GetSeriescode(ReportFilters.Item(63), 12)
        End If
        If ReportFilters.Item(52) = True Then
            Sql = Sql & GetSeriescode(ReportFilters.Item(64), 11)
        End If
        If ReportFilters.Item(53) = True Then
            Sql = Sql & GetSeriescode(ReportFilters.Item(65), 9)
        End If
        If ReportFilters.Item(54) = True Then
            Sql = Sql & GetSeriescode(ReportFilters.Item(66), 3)
        End If
        If ReportFilters.Item(55) = True Then
            Sql = Sql & GetSeriescode(ReportFilters.Item(67), 29)
        End If
        If ReportFilters.Item(56) = True Then
            Sql = Sql & GetSeriescode(ReportFilters.Item(68), 27)
        End If
        If ReportFilters.Item(57) = True Then
            Sql = Sql & GetSeriescode(ReportFilters.Item(69), 13)
        End If
        If ReportFilters.Item(58) = True Then
            Sql = Sql & GetSeriescode(ReportFilters.Item(70), 4)
        End If
        If ReportFilters.Item(59) = True Then
            Sql = Sql & GetSeriescode(ReportFilters.Item(71), 2)
        End If
        If ReportFilters.Item(60) = True Then
            Sql = Sql & GetSeriescode(ReportFilters.Item(72), 10)
        End If
        If ReportFilters.Item(61) = True Then
            Sql = Sql & GetSeriescode(ReportFilters.Item(73), 28)
        End If
        Sql = Sql & "-1)"

        ' These filters apply only when the VchOtherInfo join (flag 155) is present, because they
        ' reference its vchInfo alias. Flags 135 to 154 enable op1 to op20, and each value sits 20
        ' below its flag (115 to 134).
        If ReportFilters.Item(155) = "Y" Then
            If ReportFilters.Item(135) = "Y" Then
                Sql = Sql & " and  vchInfo.op1 =" & FixNull(ReportFilters.Item(115))
            End If
            If ReportFilters.Item(136) = "Y" Then
                Sql = Sql & " and  vchInfo.op2 =" & FixNull(ReportFilters.Item(116))
            End If
            If ReportFilters.Item(137) = "Y" Then
                Sql = Sql & " and  vchInfo.op3 =" & FixNull(ReportFilters.Item(117))
            End If
            If ReportFilters.Item(138) = "Y" Then
                Sql = Sql & " and  vchInfo.op4 =" & FixNull(ReportFilters.Item(118))
            End If
            If ReportFilters.Item(139) = "Y" Then
                Sql = Sql & " and  vchInfo.op5 =" & FixNull(ReportFilters.Item(119))
            End If
            If ReportFilters.Item(140) = "Y" Then
                Sql = Sql & " and  vchInfo.op6 =" & FixNull(ReportFilters.Item(120))
            End If
            If ReportFilters.Item(141) = "Y" Then
                Sql = Sql & " and  vchInfo.op7 =" & FixNull(ReportFilters.Item(121))
            End If
            If ReportFilters.Item(142) = "Y" Then
                Sql = Sql & " and  vchInfo.op8 =" & FixNull(ReportFilters.Item(122))
            End If
            If ReportFilters.Item(143) = "Y" Then
                Sql = Sql & " and  vchInfo.op9 =" & FixNull(ReportFilters.Item(123))
            End If
            If ReportFilters.Item(144) = "Y" Then
                Sql = Sql & "  and vchInfo.op10 =" & FixNull(ReportFilters.Item(124))
            End If
            If ReportFilters.Item(145) = "Y" Then
                Sql = Sql & "  and vchInfo.op11 =" & FixNull(ReportFilters.Item(125))
            End If
            If ReportFilters.Item(146) = "Y" Then
                Sql = Sql & "  and vchInfo.op12 =" & FixNull(ReportFilters.Item(126))
            End If
            If ReportFilters.Item(147) = "Y" Then
                Sql = Sql & "  and vchInfo.op13 =" & FixNull(ReportFilters.Item(127))
            End If
            If ReportFilters.Item(148) = "Y" Then
                Sql = Sql & "  and vchInfo.op14 =" & FixNull(ReportFilters.Item(128))
            End If
            If ReportFilters.Item(149) = "Y" Then
                Sql = Sql & "  and vchInfo.op15 =" & FixNull(ReportFilters.Item(129))
            End If
            If ReportFilters.Item(150) = "Y" Then
                Sql = Sql & "  and vchInfo.op16 =" & FixNull(ReportFilters.Item(130))
            End If
            If ReportFilters.Item(151) = "Y" Then
                Sql = Sql & "  and vchInfo.op17 =" & FixNull(ReportFilters.Item(131))
            End If
            If ReportFilters.Item(152) = "Y" Then
                Sql = Sql & "  and vchInfo.op18 =" & FixNull(ReportFilters.Item(132))
            End If
            If ReportFilters.Item(153) = "Y" Then
                Sql = Sql & "  and vchInfo.op19 =" & FixNull(ReportFilters.Item(133))
            End If
            If ReportFilters.Item(154) = "Y" Then
                Sql = Sql & "  and vchInfo.op20 =" & FixNull(ReportFilters.Item(134))
            End If
        End If

        ' Flags 17, 18 and 19 compare t1.V2, V43 and V45. The operator text is in 37/38/39, the
        ' value in 42/43/44 and the Inbetween upper bound in 47/48/49. The operator must match one
        ' of the four strings exactly, or no condition is added.
        If ReportFilters.Item(17) = "Y" Then
            If ReportFilters.Item(37) = "Equal To" Then
                Sql = Sql + "  and t1.V2  = " & SqlNumber(ReportFilters.Item(42))
            ElseIf ReportFilters.Item(37) = "Greater Then" Then
                Sql = Sql + "  and t1.V2  > " & SqlNumber(ReportFilters.Item(42))
            ElseIf ReportFilters.Item(37) = "Lower Then" Then
                Sql = Sql + "   and t1.V2  < " & SqlNumber(ReportFilters.Item(42))
            ElseIf ReportFilters.Item(37) = "Inbetween" Then
                Sql = Sql + "   and t1.V2  between " & SqlNumber(ReportFilters.Item(42)) & " and " & SqlNumber(ReportFilters.Item(47))
            End If
        End If
        If ReportFilters.Item(18) = "Y" Then

            If ReportFilters.Item(38) = "Equal To" Then
                Sql = Sql + "  and t1.V43  = " & SqlNumber(ReportFilters.Item(43))
            ElseIf ReportFilters.Item(38) = "Greater Then" Then
                Sql = Sql + "  and t1.V43  > " & SqlNumber(ReportFilters.Item(43))
            ElseIf ReportFilters.Item(38) = "Lower Then" Then
                Sql = Sql + "   and t1.V43  < " & SqlNumber(ReportFilters.Item(43))
            ElseIf ReportFilters.Item(38) = "Inbetween" Then
                Sql = Sql + "   and t1.V43  between " & SqlNumber(ReportFilters.Item(43)) & " and " & SqlNumber(ReportFilters.Item(48))

            End If
        End If
        If ReportFilters.Item(19) = "Y" Then
            If ReportFilters.Item(39) = "Equal To" Then
                Sql = Sql + "  and t1.V45  = " & SqlNumber(ReportFilters.Item(44))
            ElseIf ReportFilters.Item(39) = "Greater Then" Then
                Sql = Sql + "  and t1.V45 > " & SqlNumber(ReportFilters.Item(44))
            ElseIf ReportFilters.Item(39) = "Lower Then" Then
                Sql = Sql + "   and t1.V45  < " & SqlNumber(ReportFilters.Item(44))
            ElseIf ReportFilters.Item(39) = "Inbetween" Then
                Sql = Sql + "   and t1.V45 between " & SqlNumber(ReportFilters.Item(44)) & " and " & SqlNumber(ReportFilters.Item(49))
            End If
        End If
        ' These need the VchTransport join from flag 7 for the vt alias. Flags 79 to 90 pair with
        ' values 94 to 105, an offset of 15. Date values go through FormatSqlDate instead of
        ' FixNull.
        If ReportFilters.Item(7) = "Y" Then
            If ReportFilters.Item(79) = "Y" Then
                Sql = Sql & " and trim(vt.Transport) = " & FixNull(ReportFilters.Item(94))
            End If
            If ReportFilters.Item(80) = "Y" Then
                Sql = Sql & " and vt.GRNo =" & FixNull(ReportFilters.Item(95))
            End If
            If ReportFilters.Item(81) = "Y" Then
                Sql = Sql & " and vt.Station=" & FixNull(ReportFilters.Item(96))
            End If
            If ReportFilters.Item(82) = "Y" Then
                Sql = Sql & " and vt.TransportID=" & FixNull(ReportFilters.Item(97))
            End If
            If ReportFilters.Item(83) = "Y" Then
                Sql = Sql & " and vt.Dated =" & FormatSqlDate(CDate(ReportFilters.Item(98)), 0, False)
            End If
            If ReportFilters.Item(84) = "Y" Then
                Sql = Sql & " and vt.Vechile =" & FixNull(ReportFilters.Item(99))
            End If
            If ReportFilters.Item(85) = "Y" Then
                Sql = Sql & " and vt.PinNo = " & FixNull(ReportFilters.Item(100))
            End If
            If ReportFilters.Item(86) = "Y" Then
                Sql = Sql & " and vt.EWayBillNo=" & FixNull(ReportFilters.Item(101))
            End If
            If ReportFilters.Item(87) = "Y" Then
                Sql = Sql & " and vt.EWayBillDate =" & FormatSqlDate(CDate(ReportFilters.Item(102)), 0, False)
            End If
            If ReportFilters.Item(88) = "Y" Then
                Sql = Sql & " and vt.EInvAckNo =" & FixNull(ReportFilters.Item(103))
            End If
            If ReportFilters.Item(89) = "Y" Then
                Sql = Sql & " and vt.EWayBillDate =" & FormatSqlDate(CDate(ReportFilters.Item(104)), 0, False)
            End If
            If ReportFilters.Item(90) = "Y" Then
                Sql = Sql & " and vt.EInvIRN =" & FixNull(ReportFilters.Item(105))
            End If
        End If
        If ReportFilters.Item(111) = "Y" Then
            ' Single quotes are doubled so the text stays inside the literal, and % on both sides
            ' makes it a contains match. For example, O'Neil becomes '%O''Neil%'.
            Sql = Sql + " and (select Narration1 from tran1 where vchcode = t1.vchcode) like '%" & Replace(ReportFilters.Item(113), "'", "''") & "%'  "
        End If
        If ReportFilters.Item(112) = "Y" Then
            Sql = Sql + " and (select Narration2 from tran1 where vchcode = t1.vchcode) like '%" & Replace(ReportFilters.Item(114), "'", "''") & "%'  "
        End If

        ' Grouping folds the duplicate rows that the left join to t2 produces when a voucher has
        ' several TranType 2 rows. Every non-aggregate column selected above is listed here, so a
        ' new selected column must be added here too.
        Sql = Sql + " group by  t1.Dated,t1.VchNo,t1.vchcode,t1.VchType,t1.SeriesCode,t1.V2,t1.V43,t1.V45,t1.v80,t1.Mastercode1,t1.v145,t1.v4,t1.v146,t1.v7,t1.v147,t1.v10,t1.V45,t1.mastercode2 "
        ' Must match the test that opened "select * from(". Otherwise the parentheses are
        ' unbalanced and the v alias does not exist.
        If ReportFilters.Item(1) = "Y" Or ReportFilters.Item(11) = "Y" Or ReportFilters.Item(15) = "Y" Or ReportFilters.Item(8) = "Y" Or ReportFilters.Item(9) = "Y" Then
            Sql = Sql + ")as v where 1 = 1 "
            ' Grandamt and GrandQty use operator items 28/29, value items 40/41 and upper bounds
            ' 45/46. Their other items follow the same pattern as the line-level tests.
            If ReportFilters.Item(8) = "Y" Then
                If ReportFilters.Item(28) = "Equal To" Then
                    Sql = Sql + "  and v.Grandamt  = " & SqlNumber(ReportFilters.Item(40))
                ElseIf ReportFilters.Item(28) = "Greater Then" Then
                    Sql = Sql + "  and v.Grandamt > " & SqlNumber(ReportFilters.Item(40))
                ElseIf ReportFilters.Item(28) = "Lower Then" Then
                    Sql = Sql + "   and v.Grandamt < " & SqlNumber(ReportFilters.Item(40))
                ElseIf ReportFilters.Item(28) = "Inbetween" Then
                    Sql = Sql + "   and v.Grandamt between " & SqlNumber(ReportFilters.Item(40)) & " and " & SqlNumber(ReportFilters.Item(45))
                End If
            End If
            If ReportFilters.Item(9) = "Y" Then
                If ReportFilters.Item(29) = "Equal To" Then
                    Sql = Sql + "  and v.GrandQty  = " & SqlNumber(ReportFilters.Item(41))
                ElseIf ReportFilters.Item(29) = "Greater Then" Then
                    Sql = Sql + "  and v.GrandQty > " & SqlNumber(ReportFilters.Item(41))
                ElseIf ReportFilters.Item(29) = "Lower Then" Then
                    Sql = Sql + "   and v.GrandQty < " & SqlNumber(ReportFilters.Item(41))
                ElseIf ReportFilters.Item(29) = "Inbetween" Then
                    Sql = Sql + "   and v.GrandQty between " & SqlNumber(ReportFilters.Item(41)) & " and " & SqlNumber(ReportFilters.Item(46))
                End If
            End If
            ' Each helper returns a list of group codes for the chosen group, and "-1)" closes the
            ' IN list after it.
            If ReportFilters.Item(1) = "Y" Then
                Sql = Sql + " and v.parentcode in( " & getsubgroupsMix(ReportFilters.Item(21), False) + "-1)"
            End If
            If ReportFilters.Item(11) = "Y" Then
                Sql = Sql + " and v.parentcode2 in ( " & getsubgroups(ReportFilters.Item(31)) & "-1)"
            End If
            If ReportFilters.Item(15) = "Y" Then
                Sql = Sql + "  and v.parentcode1 in (" & getsubgroupsmix1(ReportFilters.Item(35)) & "-1)"
            End If
        End If

        records = New ADODB.Recordset
        Dim tmprecordcnt As Integer
        tmprecordcnt = 0
        ' The recordset made just above is replaced by the one returned here.
        records = QueryExecutor.RunSqlQueryReturn(Sql, 1)
        ' The Finally block closes the recordset even if reading a row throws.
        Try
        ProgressCounter = 1

        MastList.BeginUpdate()
        While (records.EOF = False)
            ' Checked once per row, so setting reportAbort elsewhere stops the load early. Rows
            ' already added stay in the list.
            If ReportState.reportAbort = True Then
                Exit While
            End If
            ' ProgressCounter starts at 1 and grows after use, so row 3 of 12 shows 3/12*100 = 25.
            PrgressBar.Value = (ProgressCounter / records.RecordCount) * 100
            ProgressCounter = ProgressCounter + 1
            ' The array carries values from the previous row, so these cells are blanked first.
            ' Cells skipped for a repeated voucher then show empty.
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
            tmprecordcnt = 0
            ' Item 110 "N" shows the voucher cells only on a voucher's first line. A new voucher
            ' is detected by comparing with the previous row's vchcode, so lines group together
            ' only when they arrive one after another.
            If ReportFilters.Item(110) = "N" Then
                If j <> records.Fields("vchcode").Value Then

                    Item(tmprecordcnt) = Format(CDate(records.Fields("Dated").Value), "dd-MM-yyyy")
                    tmprecordcnt = tmprecordcnt + 1
                    Item(tmprecordcnt) = Trim(records.Fields("VchNo").Value)
                    tmprecordcnt = tmprecordcnt + 1
                    Item(tmprecordcnt) = MasterData.Vchtype2ShortName(records.Fields("VchType").Value)
                    tmprecordcnt = tmprecordcnt + 1
                    If (IsDBNull(records.Fields("partyname").Value) = False) Then
                        Item(tmprecordcnt) = records.Fields("partyname").Value
                    End If
                    tmprecordcnt = tmprecordcnt + 1

                    ' The gross amount is written and added to its footer slot only on a voucher's
                    ' first line. Every line carries the same Grandamt, so this counts it once.
                    If ReportFilters.Item(78) = "Y" Then

                        Item(tmprecordcnt) = Rupee(records.Fields("Grandamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        ' An empty footer slot is seeded with 0 so CDbl can read it. Totals are
                        ' kept as formatted text and re-parsed on each row: 0 plus a Grandamt of
                        ' 1250 stores the formatted 1250.
                        If Len(Trim(Throw_Total_Footer(tmprecordcnt))) = 0 Then Throw_Total_Footer(tmprecordcnt) = 0
                        Throw_Total_Footer(tmprecordcnt) = Rupee(CDbl(Throw_Total_Footer(tmprecordcnt)) + CDbl(records.Fields("Grandamt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                        tmprecordcnt = tmprecordcnt + 1

                    End If
                Else
                    ' A later line of the same voucher skips the leading cells, which stay
                    ' blank.
                    tmprecordcnt = 4
                    ' Index 4, or 5 with the Gross Amount column, is where Item Name sits in the
                    ' column order built above.
                    If ReportFilters.Item(78) = "Y" Then tmprecordcnt = 5
                End If

                ' Updated on every row in this mode, whether or not the voucher changed.
                j = records.Fields("vchcode").Value

            Else
                ' In this mode every line repeats the voucher cells and the gross amount. The
                ' footer still adds Grandamt only when vchcode differs from the previous row, so
                ' each run of consecutive lines adds it once.
                Item(tmprecordcnt) = Format(CDate(records.Fields("Dated").Value), "dd-MM-yyyy")
                tmprecordcnt = tmprecordcnt + 1
                Item(tmprecordcnt) = Trim(records.Fields("VchNo").Value)
                tmprecordcnt = tmprecordcnt + 1
                Item(tmprecordcnt) = MasterData.Vchtype2ShortName(records.Fields("VchType").Value)
                tmprecordcnt = tmprecordcnt + 1
                If (IsDBNull(records.Fields("partyname").Value) = False) Then
                    Item(tmprecordcnt) = records.Fields("partyname").Value
                End If
                tmprecordcnt = tmprecordcnt + 1
                If ReportFilters.Item(78) = "Y" Then

                    Item(tmprecordcnt) = Rupee(records.Fields("Grandamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If j <> records.Fields("vchcode").Value Then
                        If Len(Trim(Throw_Total_Footer(tmprecordcnt))) = 0 Then Throw_Total_Footer(tmprecordcnt) = 0
                        Throw_Total_Footer(tmprecordcnt) = Rupee(CDbl(Throw_Total_Footer(tmprecordcnt)) + CDbl(records.Fields("Grandamt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    End If
                    tmprecordcnt = tmprecordcnt + 1

                End If
                j = records.Fields("vchcode").Value
            End If
            ' Unlike the party name, this value is assigned without a DBNull check.
            Item(tmprecordcnt) = records.Fields("Item_name").Value
            tmprecordcnt = tmprecordcnt + 1
            ' A positive quantity goes to Qty In, and the index then jumps two to the Unit column.
            ' Zero or negative goes to Qty Out as a positive value. For example, with flag 78 on,
            ' Item Name is 5, In is 6, Out is 7 and Unit is 8, so qty -3 shows 3 at index 7 and
            ' adds 3 to footer slot 7.
            If ReportFilters.Item(109) = "Main" Then
                If records.Fields("qty").Value > 0 Then
                    Item(tmprecordcnt) = Qty2Text(records.Fields("qty").Value, ObjQtySetting.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(tmprecordcnt))) = 0 Then Throw_Total_Footer(tmprecordcnt) = 0
                    Throw_Total_Footer(tmprecordcnt) = Qty2Text(CDbl(Throw_Total_Footer(tmprecordcnt)) + CDbl(records.Fields("qty").Value), ObjQtySetting.QtyDecimal)
                    tmprecordcnt = tmprecordcnt + 2
                Else
                    tmprecordcnt = tmprecordcnt + 1
                    Item(tmprecordcnt) = Qty2Text(records.Fields("qty").Value * -1, ObjQtySetting.QtyDecimal)

                    If Len(Trim(Throw_Total_Footer(tmprecordcnt))) = 0 Then Throw_Total_Footer(tmprecordcnt) = 0
                    Throw_Total_Footer(tmprecordcnt) = Qty2Text(CDbl(Throw_Total_Footer(tmprecordcnt)) + CDbl(records.Fields("qty").Value * -1), ObjQtySetting.QtyDecimal)

                    tmprecordcnt = tmprecordcnt + 1
                End If
                If (IsDBNull(records.Fields("unit").Value) = False) Then
                    Item(tmprecordcnt) = records.Fields("unit").Value
                End If
                tmprecordcnt = tmprecordcnt + 1
            ElseIf ReportFilters.Item(109) = "Alternate" Then
                ' Same In/Out split on the alternate quantity. Only the shown quantity and unit
                ' change, and the price below still divides by the main qty.
                If records.Fields("aqty").Value > 0 Then
                    Item(tmprecordcnt) = Qty2Text(records.Fields("aqty").Value, ObjQtySetting.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(tmprecordcnt))) = 0 Then Throw_Total_Footer(tmprecordcnt) = 0
                    Throw_Total_Footer(tmprecordcnt) = Qty2Text(CDbl(Throw_Total_Footer(tmprecordcnt)) + CDbl(records.Fields("aqty").Value), ObjQtySetting.QtyDecimal)
                    tmprecordcnt = tmprecordcnt + 2
                Else
                    tmprecordcnt = tmprecordcnt + 1
                    Item(tmprecordcnt) = Qty2Text(records.Fields("aqty").Value * -1, ObjQtySetting.QtyDecimal)

                    If Len(Trim(Throw_Total_Footer(tmprecordcnt))) = 0 Then Throw_Total_Footer(tmprecordcnt) = 0
                    Throw_Total_Footer(tmprecordcnt) = Qty2Text(CDbl(Throw_Total_Footer(tmprecordcnt)) + CDbl(records.Fields("aqty").Value * -1), ObjQtySetting.QtyDecimal)

                    tmprecordcnt = tmprecordcnt + 1
                End If
                If (IsDBNull(records.Fields("aunit").Value) = False) Then
                    Item(tmprecordcnt) = records.Fields("aunit").Value
                End If
                tmprecordcnt = tmprecordcnt + 1
            ElseIf ReportFilters.Item(109) = "Sub" Then
                ' Same In/Out split on the sub quantity, with the same main-qty price below.
                If records.Fields("sqty").Value > 0 Then
                    Item(tmprecordcnt) = Qty2Text(records.Fields("sqty").Value, ObjQtySetting.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(tmprecordcnt))) = 0 Then Throw_Total_Footer(tmprecordcnt) = 0
                    Throw_Total_Footer(tmprecordcnt) = Qty2Text(CDbl(Throw_Total_Footer(tmprecordcnt)) + CDbl(records.Fields("sqty").Value), ObjQtySetting.QtyDecimal)

                    tmprecordcnt = tmprecordcnt + 2
                Else
                    tmprecordcnt = tmprecordcnt + 1
                    Item(tmprecordcnt) = Qty2Text(records.Fields("sqty").Value * -1, ObjQtySetting.QtyDecimal)

                    If Len(Trim(Throw_Total_Footer(tmprecordcnt))) = 0 Then Throw_Total_Footer(tmprecordcnt) = 0
                    Throw_Total_Footer(tmprecordcnt) = Qty2Text(CDbl(Throw_Total_Footer(tmprecordcnt)) + CDbl(records.Fields("sqty").Value * -1), ObjQtySetting.QtyDecimal)

                    tmprecordcnt = tmprecordcnt + 1
                End If
                If (IsDBNull(records.Fields("sunit").Value) = False) Then
                    Item(tmprecordcnt) = records.Fields("sunit").Value
                End If
                tmprecordcnt = tmprecordcnt + 1
            End If

            If ReportFilters.Item(78) = "Y" Then
                ' A zero qty leaves Price blank, so no division by zero happens. Otherwise the
                ' price is shown positive: Amount 500 with qty -4 gives a ratio of -125, so -500 /
                ' -4 = 125 is shown.
                If records.Fields("qty").Value = 0 Then
                    Item(tmprecordcnt) = ""
                    tmprecordcnt = tmprecordcnt + 1
                Else
                    If records.Fields("Amount").Value / records.Fields("qty").Value < 0 Then
                        Item(tmprecordcnt) = Rupee(((records.Fields("Amount").Value * -1) / records.Fields("qty").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                        tmprecordcnt = tmprecordcnt + 1
                    Else
                        Item(tmprecordcnt) = Rupee((records.Fields("Amount").Value / records.Fields("qty").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                        tmprecordcnt = tmprecordcnt + 1
                    End If
                End If
            End If
            If ReportFilters.Item(78) = "Y" Then
                ' Each line's V45 amount is shown and added to the Amount footer, so this total
                ' counts every line. The gross footer counts each voucher once.
                Item(tmprecordcnt) = Rupee(records.Fields("Amount").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(tmprecordcnt))) = 0 Then Throw_Total_Footer(tmprecordcnt) = 0
                Throw_Total_Footer(tmprecordcnt) = Rupee(CDbl(Throw_Total_Footer(tmprecordcnt)) + CDbl(records.Fields("Amount").Value), DefaultInfoSettings.CurrencyDecimalPlace)

                tmprecordcnt = tmprecordcnt + 1
            End If

            Dim MastListitem As ListViewItem
            ' The first array element becomes the item text, and the remaining elements become its
            ' subitems in column order.
            MastListitem = New ListViewItem(Item)

            ' vchcode, vchtype and SeriesCode are joined with semicolons in that order.
            MastListitem.Tag = records.Fields("vchcode").Value & ";" & records.Fields("vchtype").Value & ";" & records.Fields("SeriesCode").Value
            MastList.Items.Add(MastListitem)
            records.MoveNext()
        End While
        MastList.EndUpdate()
        Finally
            ' The recordset is closed only if it is still open.
            If records.State = ADODB.ObjectStateEnum.adStateOpen Then records.Close()
        End Try

        ' Leaves the same flag and progress-bar state as the early exit at the top, so callers see
        ' a finished load either way.
        ReportState.tmpentercnt = True
        ReportState.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' CDec converts the filter value, and the invariant culture writes it with a dot decimal and
    ''' no grouping, so 1234.5 becomes "1234.5". A value CDec cannot convert throws before the SQL
    ''' runs.
    ''' </summary>
    Private Shared Function SqlNumber(ByVal value As Object) As String
        Return CDec(value).ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Trims the name, doubles any "]" and wraps it in brackets. For example, "Print Name" becomes
    ''' "[Print Name]" and "a]b" becomes "[a]]b]".
    ''' </summary>
    Private Shared Function SqlColumnName(ByVal value As Object) As String
        Return "[" & Trim(CStr(value)).Replace("]", "]]") & "]"
    End Function
End Class
