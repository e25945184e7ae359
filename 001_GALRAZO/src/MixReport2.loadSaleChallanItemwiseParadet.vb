' Builds a ListView report of pending sales challan quantities for one item, party and reference,
' broken down by up to five item parameters. It first reads the parameter configuration for the
' item's group, which decides how many parameter columns appear. It then runs one UNION ALL query:
' the first half gives ordered quantities (method 1 rows), and the second half gives adjustments
' against them (method 2 rows). Each result row becomes one ListView row. Adjustment rows carry a
' running pending balance. Per-column totals collect in Throw_Total_Footer, and the shared flags
' AppGlobals.reportAbort and tmpentercnt control abort and completion.
Option Strict Off
Option Explicit On
Partial Public Class MixReport2
    ''' <summary>
    ''' ReportFilters is read by position. 0 is the party name and 1 is the reference number. 2 is
    ''' the item name. 3 and 4 are the from and to dates. 5 picks the date field, and 6 is the unit
    ''' mode ("ALL", "Main", "Alternate" or "Sub"). 7 is "Y" to add price and amount columns. 8 and
    ''' 9 become refcode and rectype through CLng. 10 and 11 are names converted to mccode and
    ''' bincode. 12 to 16 are the five parameter values. Throw_Total_Footer is indexed by the same
    ''' column positions as MastList.
    ''' </summary>
    Public Sub loadSaleChallanItemwiseParadet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Every query in this routine runs through this executor, using RunSqlQueryReturn with
        ' mode 1.
        Dim execute As GALRAZO.ExecuteQuery = QueryExecutor
        Dim tlSrno As Integer

        ' When the refresh box is ticked and a report has already been loaded, nothing is rebuilt.
        ' The method only marks itself finished and hides the progress bar. Otherwise it sets
        ' ReportReload so the next refreshed call takes this short path.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the hidden progress bar repaint before control returns.
            Application.DoEvents()
        Else
            ReportReload = True
        Dim NoOfRows As Int64
        Dim NoOfColumns As Int32


        ' The list is emptied of both items and columns. The column set depends on the parameter
        ' count and the unit mode, so it is rebuilt from scratch on every load.
        LableHading.Text = "Pending Sales Challan (Item Wise)-Details with Parameters"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' The header and footer labels and the footer totals array are handed to
        ' blankallfotterandheader before any totals are added. The code below treats a blank
        ' footer slot as a starting value of zero.
        blankallfotterandheader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        blankallfotterandheader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim udtMasterItemGrp As MasterConfig.udtMasterItemGrp
        Dim para As Integer
        Dim sql As String = ""
        Dim SelectedMasterRS As ADODB.Recordset
        SelectedMasterRS = New ADODB.Recordset

        ' The item name is turned into a master code (type argument 6). Its parent group code is
        ' then used to load the group settings. Only ParameterConfigType is read from the result;
        ' it picks the parameter-config lookup and the para code lookups further down.
        udtMasterItemGrp = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6, 0)))

        ' When ParameterConfigType is 0, the configuration stored under item group code -1 is
        ' used. Otherwise the configuration of the item's parent group is used, found through
        ' master1.parentgrp.
        If udtMasterItemGrp.ParameterConfigType = 0 Then
            sql = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
        Else
            sql = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & ")"
        End If

        ' The columns numberofparameter and p1..p5 drive both the parameter column headings and
        ' how many paraN fields each row copies. If this query returns no rows, the outer loop
        ' never runs and the list stays empty, with no columns.
        SelectedMasterRS = execute.RunSqlQueryReturn(sql, 1)


        Do While Not SelectedMasterRS.EOF
            ' These six fixed columns match Throw positions 0 to 5 filled for each row: ref no,
            ' date, due date, voucher no, type short name and party name.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
            If SelectedMasterRS.Fields("numberofparameter").Value = 1 Then
                MastList.Columns.Add("P1(" & SelectedMasterRS.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf SelectedMasterRS.Fields("numberofparameter").Value = 2 Then
                MastList.Columns.Add("P1(" & SelectedMasterRS.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & SelectedMasterRS.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf SelectedMasterRS.Fields("numberofparameter").Value = 3 Then
                MastList.Columns.Add("P1(" & SelectedMasterRS.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & SelectedMasterRS.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & SelectedMasterRS.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf SelectedMasterRS.Fields("numberofparameter").Value = 4 Then
                MastList.Columns.Add("P1(" & SelectedMasterRS.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & SelectedMasterRS.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & SelectedMasterRS.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & SelectedMasterRS.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf SelectedMasterRS.Fields("numberofparameter").Value = 5 Then
                MastList.Columns.Add("P1(" & SelectedMasterRS.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & SelectedMasterRS.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & SelectedMasterRS.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & SelectedMasterRS.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P5(" & SelectedMasterRS.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
            End If
            ' In "ALL" mode three unit blocks (main, alternate, sub) sit side by side, each with
            ' four columns. Any other mode gets a single block. The row fill follows the same
            ' order, so these headings must stay in step with the Throw index sequence below.
            If ReportFilters(6) = "ALL" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                ' With ReportFilters(7) = "Y", each unit block gets its own Price and Amount pair.
                ' For example, in "ALL" mode with 2 parameters that makes 6 + 2 + 3 × 6 = 26
                ' columns in total.
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If


                MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If

                MastList.Columns.Add("Sub Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Sub Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            Else
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If
            ' The date-range header uses Anni2Bsdate when the company date type equals
            ' CompanyDateType_AD. Otherwise the filter strings go through CDate and are shown as
            ' dd-MM-yyyy.
            If AppGlobals.Comp_CompanyDateType = CompanyDateType_AD Then
                Lbl_Header2.Text = "From : " & Anni2Bsdate(ReportFilters(3)) & " To : " & Anni2Bsdate(ReportFilters(4))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If


            ' All five parameter filters are shown, even empty ones, so the header reads "Para 1 :
            ' ,Para 2 : ..." when no filter is set.
            Lbl_Header3.Text = "Para 1 : " & ReportFilters(12) & ",Para 2 : " & ReportFilters(13) & ",Para 3 : " & ReportFilters(14) & ",Para 4 : " & ReportFilters(15) & ",Para 5 : " & ReportFilters(16)
            Lbl_Header4.Text = "Item Name : " & ReportFilters(2)

            Lbl_Header5.Text = "MC Name : " & ReportFilters(10)

            ' Throw holds one row's cell texts, indexed 0 to 40. It is reused for every data row
            ' and passed straight to the ListViewItem constructor, so every filled slot becomes a
            ' sub-item.
            Dim [Throw](40) As String

            Dim ParaFilter As String = ""
            Dim FilterMasterType As Integer
            Dim MasterGroup As Long
            Dim sql1 As String
            Dim InvItemRS As ADODB.Recordset

            ' The first SELECT of the UNION ALL reads method 1 rows. The series code comes from
            ' tran1, and the item and party names come from master1, through correlated
            ' subqueries.
            sql1 = "select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,para1,para2,para3,para4,para5,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"

            sql1 = sql1 & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"

            ' In the first half each quantity column is a correlated SUM over all method 1
            ' vchitemref rows with the same item, MC, bin, refcode, rectype and all five para
            ' values. There is no voucher condition, so every order row of one parameter
            ' combination shows the same combined ordered quantity. The tl* and p* columns are
            ' filled with constant 0 only so that the column list lines up position by position
            ' with the second SELECT.
            If ReportFilters(6) = "ALL" Then
                sql1 = sql1 & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & CLng(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & CLng(ReportFilters(8)) & "  and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' The unit name is looked up in two steps. Column v1 of the item's master row
                ' (mastertype 6) gives a master code, and that code's name is taken. The alternate
                ' and sub units use v4 and v8 the same way.
                sql1 = sql1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                sql1 = sql1 & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & CLng(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & CLng(ReportFilters(8)) & "  and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as aqty1,0 as tlaqty1,0 as paqty1,"
                sql1 = sql1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                sql1 = sql1 & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & CLng(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & CLng(ReportFilters(8)) & "  and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as sqty1,0 as tlsqty1,0 as psqty1,"
                sql1 = sql1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                ' The single-unit modes use the neutral aliases qty1, tlqty1, pqty1 and unit, so
                ' the row fill under the non-ALL branch reads the same field names for Main,
                ' Alternate and Sub.
                sql1 = sql1 & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & CLng(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & CLng(ReportFilters(8)) & "  and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,0 as tlqty1,0 as pqty1,"
                sql1 = sql1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                sql1 = sql1 & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & CLng(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & CLng(ReportFilters(8)) & "  and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,0 as tlqty1,0 as pqty1,"
                sql1 = sql1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                sql1 = sql1 & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & CLng(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & CLng(ReportFilters(8)) & "  and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,0 as tlqty1,0 as pqty1,"
                sql1 = sql1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If

            ' The amount is summed with the same matching rules as the quantities. The row fill
            ' divides it by the quantity to get the price. For example, an amt of 500 over a qty1
            ' of 50 shows a price of 10.00.
            sql1 = sql1 & " (select sum(amount) from vchitemref as ip where ip.rectype = " & CLng(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & CLng(ReportFilters(8)) & "  and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt,0 as tlamt"

            ' When ReportFilters(5) is "Due", the date range is tested against duedate, otherwise
            ' against dated. Order rows are further limited to vchtype 11. The adjustment half
            ' below has no vchtype limit.
            If ReportFilters(5) = "Due" Then
                sql1 = sql1 & "  from vchitemref where  method=1 and rectype = " & CLng(ReportFilters(9)) & "  and vchtype in(11)  " & "   and duedate >= " & GetSQLDate(ReportFilters(3), 0, False) & " and duedate <= " & GetSQLDate(ReportFilters(4), 0, False) & ""
            Else
                sql1 = sql1 & "  from vchitemref where  method=1 and rectype = " & CLng(ReportFilters(9)) & "  and vchtype in(11)  " & "   and dated >= " & GetSQLDate(ReportFilters(3), 0, False) & " and dated <= " & GetSQLDate(ReportFilters(4), 0, False) & ""
            End If


            ' The item, MC and bin names are each converted to codes (type arguments 6, 11 and
            ' 130). The same conversions are repeated inside every correlated subquery, so the
            ' outer rows and the sums agree on the same codes.
            sql1 = sql1 & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & " and mccode = " & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " "

            ' Each non-empty parameter filter is matched against its paraN column. If
            ' MasterParaName2Code returns 0 for the text, the raw text is compared. Otherwise the
            ' stored value compared is the string '@#@#@#' followed by the returned code. For
            ' example, if the code returned is 12, the filter becomes para1 = '@#@#@#12'.
            If udtMasterItemGrp.ParameterConfigType = 0 Then


                If ReportFilters(12) <> "" Then
                    para = MasterData.MasterParaName2Code(ReportFilters(12), 1, 0, -1)
                    If para = 0 Then
                        ParaFilter = ParaFilter & " and para1 = '" & ReportFilters(12) & "'"
                    Else
                        ParaFilter = ParaFilter & " and para1 = '@#@#@#" & para & "'"

                    End If
                End If

                If ReportFilters(13) <> "" Then
                    para = MasterData.MasterParaName2Code(ReportFilters(13), 2, 0, -1)
                    If para = 0 Then
                        ParaFilter = ParaFilter & " and para2 = '" & ReportFilters(13) & "'"
                    Else
                        ParaFilter = ParaFilter & " and para2 = '@#@#@#" & para & "'"

                    End If
                End If

                If ReportFilters(14) <> "" Then
                    para = MasterData.MasterParaName2Code(ReportFilters(14), 3, 0, -1)
                    If para = 0 Then
                        ParaFilter = ParaFilter & " and para3 = '" & ReportFilters(14) & "'"
                    Else
                        ParaFilter = ParaFilter & " and para3 = '@#@#@#" & para & "'"

                    End If
                End If

                If ReportFilters(15) <> "" Then
                    para = MasterData.MasterParaName2Code(ReportFilters(15), 4, 0, -1)
                    If para = 0 Then
                        ParaFilter = ParaFilter & " and para4 = '" & ReportFilters(15) & "'"
                    Else
                        ParaFilter = ParaFilter & " and para4 = '@#@#@#" & para & "'"

                    End If
                End If

                If ReportFilters(16) <> "" Then
                    para = MasterData.MasterParaName2Code(ReportFilters(16), 5, 0, -1)
                    If para = 0 Then
                        ParaFilter = ParaFilter & " and para5 = '" & ReportFilters(16) & "'"
                    Else
                        ParaFilter = ParaFilter & " and para5 = '@#@#@#" & para & "'"

                    End If
                End If

            Else
                ' The parent group is worked out again from the item name so that each para lookup
                ' is done within that group.
                MasterGroup = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6, 0))
                If ReportFilters(12) <> "" Then
                    para = MasterData.MasterParaName2Code(ReportFilters(12), 1, 0, MasterGroup)
                    If para = 0 Then
                        ParaFilter = ParaFilter & " and para1 = '" & ReportFilters(12) & "'"
                    Else
                        ParaFilter = ParaFilter & " and para1 = '@#@#@#" & para & "'"

                    End If
                End If

                If ReportFilters(13) <> "" Then
                    para = MasterData.MasterParaName2Code(ReportFilters(13), 2, 0, MasterGroup)
                    If para = 0 Then
                        ParaFilter = ParaFilter & " and para2 = '" & ReportFilters(13) & "'"
                    Else
                        ParaFilter = ParaFilter & " and para2 = '@#@#@#" & para & "'"

                    End If
                End If

                If ReportFilters(14) <> "" Then
                    para = MasterData.MasterParaName2Code(ReportFilters(14), 3, 0, MasterGroup)
                    If para = 0 Then
                        ParaFilter = ParaFilter & " and para3 = '" & ReportFilters(14) & "'"
                    Else
                        ParaFilter = ParaFilter & " and para3 = '@#@#@#" & para & "'"

                    End If
                End If

                If ReportFilters(15) <> "" Then
                    para = MasterData.MasterParaName2Code(ReportFilters(15), 4, 0, MasterGroup)
                    If para = 0 Then
                        ParaFilter = ParaFilter & " and para4 = '" & ReportFilters(15) & "'"
                    Else
                        ParaFilter = ParaFilter & " and para4 = '@#@#@#" & para & "'"

                    End If
                End If

                If ReportFilters(16) <> "" Then
                    para = MasterData.MasterParaName2Code(ReportFilters(16), 5, 0, MasterGroup)
                    If para = 0 Then
                        ParaFilter = ParaFilter & " and para5 = '" & ReportFilters(16) & "'"
                    Else
                        ParaFilter = ParaFilter & " and para5 = '@#@#@#" & para & "'"

                    End If
                End If
            End If


            ' The party name is converted with type argument 2. Together with refno, refcode and
            ' rectype, this narrows the rows to one reference of one party.
            sql1 = sql1 & ParaFilter & " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ""
            ' Single quotes in the reference number are doubled so the value stays inside its SQL
            ' string literal. Appending "" first turns a Nothing filter value into an empty
            ' string.
            sql1 = sql1 & " and refno = '" & Replace(ReportFilters(1) & "", "'", "''") & "' and refcode =" & CLng(ReportFilters(8)) & "  and rectype = " & CLng(ReportFilters(9)) & ""

            ' Every selected base column is grouped, so rows that are exact duplicates on these
            ' keys fold into one output row.
            sql1 = sql1 & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,para1,para2,para3,para4,para5,vchcode,vchno,vchtype"

            ' UNION ALL keeps every row from both halves. The second SELECT must list its columns
            ' in the same order and number as the first, because the union pairs them by position,
            ' not by alias.
            sql1 = sql1 & " union all "
            sql1 = sql1 & " select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,para1,para2,para3,para4,para5,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            sql1 = sql1 & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"


            If ReportFilters(6) = "ALL" Then
                ' In the adjustment half the quantity column is limited to the current voucher
                ' (ip.vchcode = vchitemref.vchcode) and to method 2, then multiplied by -1.
                ' tlmqty1 repeats the first half's total ordered quantity for the same parameter
                ' combination, which serves as the starting point of the running pending balance.
                ' pmqty1 sums the voucher's rows for both methods.
                sql1 = sql1 & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & CLng(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & CLng(ReportFilters(8)) & "  and ip.method=2 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mqty1,"
                sql1 = sql1 & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & CLng(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & CLng(ReportFilters(8)) & "  and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as tlmqty1,"
                sql1 = sql1 & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & CLng(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & CLng(ReportFilters(8)) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as pmqty1,"
                sql1 = sql1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                sql1 = sql1 & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & CLng(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & CLng(ReportFilters(8)) & "  and ip.method=2 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as aqty1,"
                sql1 = sql1 & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & CLng(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & CLng(ReportFilters(8)) & "  and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as tlaqty1,"
                sql1 = sql1 & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & CLng(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & CLng(ReportFilters(8)) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as paqty1,"
                sql1 = sql1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                sql1 = sql1 & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & CLng(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & CLng(ReportFilters(8)) & "  and ip.method=2 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as sqty1,"
                sql1 = sql1 & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & CLng(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & CLng(ReportFilters(8)) & "  and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as tlsqty1,"
                sql1 = sql1 & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & CLng(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & CLng(ReportFilters(8)) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as psqty1,"
                sql1 = sql1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                ' The single-unit modes build the same three sums (voucher adjustment × -1, total
                ' ordered, voucher all-methods) under the neutral aliases.
                sql1 = sql1 & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & CLng(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & CLng(ReportFilters(8)) & "  and ip.method=2 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,"
                sql1 = sql1 & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & CLng(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & CLng(ReportFilters(8)) & "  and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as tlqty1,"
                sql1 = sql1 & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & CLng(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & CLng(ReportFilters(8)) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as pqty1,"
                sql1 = sql1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                sql1 = sql1 & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & CLng(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & CLng(ReportFilters(8)) & "  and ip.method=2 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,"
                sql1 = sql1 & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & CLng(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & CLng(ReportFilters(8)) & "  and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as tlqty1,"
                sql1 = sql1 & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & CLng(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & CLng(ReportFilters(8)) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as pqty1,"
                sql1 = sql1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                sql1 = sql1 & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & CLng(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & CLng(ReportFilters(8)) & "  and ip.method=2 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,"
                sql1 = sql1 & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & CLng(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & CLng(ReportFilters(8)) & "  and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as tlqty1,"
                sql1 = sql1 & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & CLng(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & CLng(ReportFilters(8)) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as pqty1,"
                sql1 = sql1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If

            ' amt is the voucher's method 2 amount negated, like the quantities. tlamt is the
            ' total ordered amount. The row fill works out the order's price as tlamt divided by
            ' the total ordered quantity.
            sql1 = sql1 & " (select sum(amount)*-1 from vchitemref as ip where ip.rectype = " & CLng(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & CLng(ReportFilters(8)) & "  and ip.method=2 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt,"
            sql1 = sql1 & " (select sum(amount) from vchitemref as ip where ip.rectype = " & CLng(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & CLng(ReportFilters(8)) & "  and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as tlamt"
            ' Adjustment rows use the same date-field choice as the order half, but keep only
            ' method 2 rows.
            If ReportFilters(5) = "Due" Then
                sql1 = sql1 & "  from vchitemref where method=2 and rectype = " & CLng(ReportFilters(9)) & " " & "   and duedate >= " & GetSQLDate(ReportFilters(3), 0, False) & " and duedate <= " & GetSQLDate(ReportFilters(4), 0, False) & ""
            Else
                sql1 = sql1 & "  from vchitemref where method=2 and rectype = " & CLng(ReportFilters(9)) & " " & "   and dated >= " & GetSQLDate(ReportFilters(3), 0, False) & " and dated <= " & GetSQLDate(ReportFilters(4), 0, False) & ""
            End If


            sql1 = sql1 & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & " and mccode = " & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " "

            ' This block appends the parameter conditions to ParaFilter again for the second
            ' SELECT. ParaFilter still holds the text added for the first SELECT, so every chosen
            ' condition appears twice in this half's WHERE clause.
            If udtMasterItemGrp.ParameterConfigType = 0 Then


                If ReportFilters(12) <> "" Then
                    para = MasterData.MasterParaName2Code(ReportFilters(12), 1, 0, -1)
                    If para = 0 Then
                        ParaFilter = ParaFilter & " and para1 = '" & ReportFilters(12) & "'"
                    Else
                        ParaFilter = ParaFilter & " and para1 = '@#@#@#" & para & "'"

                    End If
                End If

                If ReportFilters(13) <> "" Then
                    para = MasterData.MasterParaName2Code(ReportFilters(13), 2, 0, -1)
                    If para = 0 Then
                        ParaFilter = ParaFilter & " and para2 = '" & ReportFilters(13) & "'"
                    Else
                        ParaFilter = ParaFilter & " and para2 = '@#@#@#" & para & "'"

                    End If
                End If

                If ReportFilters(14) <> "" Then
                    para = MasterData.MasterParaName2Code(ReportFilters(14), 3, 0, -1)
                    If para = 0 Then
                        ParaFilter = ParaFilter & " and para3 = '" & ReportFilters(14) & "'"
                    Else
                        ParaFilter = ParaFilter & " and para3 = '@#@#@#" & para & "'"

                    End If
                End If

                If ReportFilters(15) <> "" Then
                    para = MasterData.MasterParaName2Code(ReportFilters(15), 4, 0, -1)
                    If para = 0 Then
                        ParaFilter = ParaFilter & " and para4 = '" & ReportFilters(15) & "'"
                    Else
                        ParaFilter = ParaFilter & " and para4 = '@#@#@#" & para & "'"

                    End If
                End If

                If ReportFilters(16) <> "" Then
                    para = MasterData.MasterParaName2Code(ReportFilters(16), 5, 0, -1)
                    If para = 0 Then
                        ParaFilter = ParaFilter & " and para5 = '" & ReportFilters(16) & "'"
                    Else
                        ParaFilter = ParaFilter & " and para5 = '@#@#@#" & para & "'"

                    End If
                End If

            Else
                MasterGroup = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6, 0))
                If ReportFilters(12) <> "" Then
                    para = MasterData.MasterParaName2Code(ReportFilters(12), 1, 0, MasterGroup)
                    If para = 0 Then
                        ParaFilter = ParaFilter & " and para1 = '" & ReportFilters(12) & "'"
                    Else
                        ParaFilter = ParaFilter & " and para1 = '@#@#@#" & para & "'"

                    End If
                End If

                If ReportFilters(13) <> "" Then
                    para = MasterData.MasterParaName2Code(ReportFilters(13), 2, 0, MasterGroup)
                    If para = 0 Then
                        ParaFilter = ParaFilter & " and para2 = '" & ReportFilters(13) & "'"
                    Else
                        ParaFilter = ParaFilter & " and para2 = '@#@#@#" & para & "'"

                    End If
                End If

                If ReportFilters(14) <> "" Then
                    para = MasterData.MasterParaName2Code(ReportFilters(14), 3, 0, MasterGroup)
                    If para = 0 Then
                        ParaFilter = ParaFilter & " and para3 = '" & ReportFilters(14) & "'"
                    Else
                        ParaFilter = ParaFilter & " and para3 = '@#@#@#" & para & "'"

                    End If
                End If

                If ReportFilters(15) <> "" Then
                    para = MasterData.MasterParaName2Code(ReportFilters(15), 4, 0, MasterGroup)
                    If para = 0 Then
                        ParaFilter = ParaFilter & " and para4 = '" & ReportFilters(15) & "'"
                    Else
                        ParaFilter = ParaFilter & " and para4 = '@#@#@#" & para & "'"

                    End If
                End If

                If ReportFilters(16) <> "" Then
                    para = MasterData.MasterParaName2Code(ReportFilters(16), 5, 0, MasterGroup)
                    If para = 0 Then
                        ParaFilter = ParaFilter & " and para5 = '" & ReportFilters(16) & "'"
                    Else
                        ParaFilter = ParaFilter & " and para5 = '@#@#@#" & para & "'"

                    End If
                End If
            End If


            sql1 = sql1 & ParaFilter & " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ""
            sql1 = sql1 & " and refno = '" & Replace(ReportFilters(1) & "", "'", "''") & "' and refcode =" & CLng(ReportFilters(8)) & "  and rectype = " & CLng(ReportFilters(9)) & ""

            ' The final ORDER BY applies to the whole union. Rows come out by date, then voucher,
            ' then item and serial numbers, and the running balances below build up in this order.
            sql1 = sql1 & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,para1,para2,para3,para4,para5,vchcode,vchno,vchtype order by dated,vchcode,itemsrno,srno,refcode"

            ' These are running-balance state for adjustment rows. qty1, fmqty1, fatqty1 and
            ' fstqty1 carry the pending balance for the single, main, alternate and sub units.
            ' fqty1, fmflag, faflag and fsflag mark that the first adjustment row has seeded the
            ' balance. They are reset only when a new configuration row starts, so one balance
            ' runs across every adjustment row of the result.
            Dim qty1 As Double = 0
            Dim fqty1 As Double = 0
            Dim ftlqty1 As Double = 0
            Dim ftqty1 As Double = 0
            Dim fmqty1 As Double = 0
            Dim fmflag As Double = 0
            Dim ftlmqty1 As Double = 0
            Dim ftmqty1 As Double = 0
            Dim fatqty1 As Double = 0
            Dim faflag As Double = 0
            Dim fataqty1 As Double = 0
            Dim ftaqty1 As Double = 0
            Dim fstqty1 As Double = 0
            Dim fsflag As Double = 0
            Dim fasqty1 As Double = 0
            Dim ftsqty1 As Double = 0

            InvItemRS = New ADODB.Recordset
            ' The combined order-and-adjustment query is run once per configuration row.
            InvItemRS = execute.RunSqlQueryReturn(sql1, 1)
            ' tlSrno starts at 1 so that the first row already shows some progress.
            tlSrno = 1


            ' Each result row is either an order row (method 1) or an adjustment row (any other
            ' method). Both kinds fill Throw in the same column order as the headers built above.
            Do While Not InvItemRS.EOF()
                ' Rows are only added while AppGlobals.reportAbort is False. The jump skips
                ' straight to the list formatting at ReportEnd, and rows already added stay in the
                ' list.
                If AppGlobals.reportAbort Then GoTo ReportEnd

                ' Progress is the share of rows handled so far, counted from 1. For example, with
                ' 200 rows the 50th row sets the bar to 25.
                PrgressBar.Value = CInt((tlSrno / InvItemRS.RecordCount) * 100)
                tlSrno = tlSrno + 1

                ' Slots 0 to 37 are blanked before each row, because Throw is shared across rows
                ' and a shorter row would otherwise keep values from the row before.
                [Throw](0) = ""
                [Throw](1) = ""
                [Throw](2) = ""
                [Throw](3) = ""
                [Throw](4) = ""
                [Throw](5) = ""
                [Throw](6) = ""
                [Throw](7) = ""
                [Throw](8) = ""
                [Throw](9) = ""
                [Throw](10) = ""
                [Throw](11) = ""
                [Throw](12) = ""
                [Throw](13) = ""
                [Throw](14) = ""
                [Throw](15) = ""
                [Throw](16) = ""
                [Throw](17) = ""
                [Throw](18) = ""
                [Throw](19) = ""
                [Throw](20) = ""
                [Throw](21) = ""
                [Throw](22) = ""
                [Throw](23) = ""
                [Throw](24) = ""
                [Throw](25) = ""
                [Throw](26) = ""
                [Throw](27) = ""
                [Throw](28) = ""
                [Throw](29) = ""
                [Throw](30) = ""
                [Throw](31) = ""
                [Throw](32) = ""
                [Throw](33) = ""
                [Throw](34) = ""
                [Throw](35) = ""
                [Throw](36) = ""
                [Throw](37) = ""

                ' NoOfColumns is both the write position in Throw and the index into
                ' Throw_Total_Footer. Each cell advances it by exactly one, so footer totals land
                ' under the matching column.
                NoOfColumns = 0
                ' For an order row, the ordered quantity goes in the Ord. Qty column. Adj. Qty and
                ' Pending Qty are left blank, and the price is amt / quantity.
                If InvItemRS.Fields("method").Value = 1 Then

                    [Throw](NoOfColumns) = InvItemRS.Fields("refno").Value
                    NoOfColumns = NoOfColumns + 1

                    If AppGlobals.Comp_CompanyDateType = CompanyDateType_AD Then
                        [Throw](NoOfColumns) = Anni2Bsdate(InvItemRS.Fields("dated").Value)
                    Else
                        [Throw](NoOfColumns) = Format(InvItemRS.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    NoOfColumns = NoOfColumns + 1

                    If AppGlobals.Comp_CompanyDateType = CompanyDateType_AD Then
                        [Throw](NoOfColumns) = Anni2Bsdate(InvItemRS.Fields("duedate").Value)
                    Else
                        [Throw](NoOfColumns) = Format(InvItemRS.Fields("duedate").Value, "dd-MM-yyyy")
                    End If
                    NoOfColumns = NoOfColumns + 1


                    ' Rows with a negative vchcode show the reference number instead of a voucher
                    ' number in the Vch. No. column.
                    If InvItemRS.Fields("vchcode").Value < 0 Then
                        [Throw](NoOfColumns) = Trim(InvItemRS.Fields("refno").Value)
                        NoOfColumns = NoOfColumns + 1
                    Else
                        [Throw](NoOfColumns) = Trim(InvItemRS.Fields("vchno").Value)
                        NoOfColumns = NoOfColumns + 1
                    End If

                    ' The voucher type code is shown as the short name returned by
                    ' Vchtype2ShortName.
                    [Throw](NoOfColumns) = MasterData.Vchtype2ShortName(InvItemRS.Fields("vchtype").Value)
                    NoOfColumns = NoOfColumns + 1
                    [Throw](NoOfColumns) = InvItemRS.Fields("pname").Value
                    NoOfColumns = NoOfColumns + 1
                    For ParaNo As Integer = 1 To SelectedMasterRS.Fields("numberofparameter").Value
                        [Throw](NoOfColumns) = InvItemRS.Fields("para" & ParaNo).Value
                        NoOfColumns = NoOfColumns + 1
                    Next

                    ' Order rows in "ALL" mode fill three blocks in the order main, alternate,
                    ' sub. Each block has unit, ordered quantity, two blank cells and optionally
                    ' price and amount.
                    If ReportFilters(6) = "ALL" Then
                        [Throw](NoOfColumns) = InvItemRS.Fields("munit").Value
                        NoOfColumns = NoOfColumns + 1

                        ' A NULL sum, meaning no matching method 1 rows, leaves the cell blank and
                        ' adds nothing to the footer. The position still moves by one.
                        If IsDBNull(InvItemRS.Fields("mqty1").Value) Then
                            [Throw](NoOfColumns) = ""
                            NoOfColumns = NoOfColumns + 1
                        Else
                            [Throw](NoOfColumns) = FormatValue(InvItemRS.Fields("mqty1").Value, 2)
                            ' Footer slots start as blank strings. A slot is set to 0 the first
                            ' time it is used, so the CDbl on the next line has a number to add
                            ' to. The running total is stored back as formatted text.
                            If Len(Trim(Throw_Total_Footer(NoOfColumns))) = 0 Then
                                Throw_Total_Footer(NoOfColumns) = 0
                            End If
                            Throw_Total_Footer(NoOfColumns) = FormatValue(CDbl(Throw_Total_Footer(NoOfColumns)) + CDbl(InvItemRS.Fields("mqty1").Value), 2)
                            NoOfColumns = NoOfColumns + 1
                        End If

                        [Throw](NoOfColumns) = ""
                        NoOfColumns = NoOfColumns + 1
                        [Throw](NoOfColumns) = ""
                        NoOfColumns = NoOfColumns + 1
                        ' The price is worked out per row as amt divided by this block's quantity.
                        ' For example, an amt of 600 over a quantity of 40 gives 15.00. The amount
                        ' cell is added to the footer in its own column.
                        If ReportFilters(7) = "Y" Then
                            If IsDBNull(InvItemRS.Fields("mqty1").Value) Then
                                [Throw](NoOfColumns) = ""
                                NoOfColumns = NoOfColumns + 1
                            Else
                                [Throw](NoOfColumns) = FormatValue(CDbl(InvItemRS.Fields("amt").Value / InvItemRS.Fields("mqty1").Value), 2)
                                NoOfColumns = NoOfColumns + 1
                            End If
                            ' The same amt is shown in each unit block's Amount column. In "ALL"
                            ' mode each block's footer therefore adds the same amount separately.
                            [Throw](NoOfColumns) = FormatValue(CDbl(InvItemRS.Fields("amt").Value), 2)
                            If Len(Trim(Throw_Total_Footer(NoOfColumns))) = 0 Then
                                Throw_Total_Footer(NoOfColumns) = 0
                            End If
                            Throw_Total_Footer(NoOfColumns) = FormatValue(CDbl(Throw_Total_Footer(NoOfColumns)) + CDbl(InvItemRS.Fields("amt").Value), 2)
                            NoOfColumns = NoOfColumns + 1
                        End If

                        ' The alternate unit block repeats the main block's layout, using aqty1
                        ' for the quantity and the price divisor.
                        [Throw](NoOfColumns) = InvItemRS.Fields("aunit").Value
                        NoOfColumns = NoOfColumns + 1
                        If IsDBNull(InvItemRS.Fields("aqty1").Value) Then
                            [Throw](NoOfColumns) = ""
                            NoOfColumns = NoOfColumns + 1
                        Else
                            [Throw](NoOfColumns) = FormatValue(InvItemRS.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(NoOfColumns))) = 0 Then
                                Throw_Total_Footer(NoOfColumns) = 0
                            End If
                            Throw_Total_Footer(NoOfColumns) = FormatValue(CDbl(Throw_Total_Footer(NoOfColumns)) + CDbl(InvItemRS.Fields("aqty1").Value), 2)
                            NoOfColumns = NoOfColumns + 1
                        End If

                        [Throw](NoOfColumns) = ""
                        NoOfColumns = NoOfColumns + 1
                        [Throw](NoOfColumns) = ""
                        NoOfColumns = NoOfColumns + 1
                        If ReportFilters(7) = "Y" Then
                            If IsDBNull(InvItemRS.Fields("aqty1").Value) Then
                                [Throw](NoOfColumns) = ""
                                NoOfColumns = NoOfColumns + 1
                            Else
                                [Throw](NoOfColumns) = FormatValue(CDbl(InvItemRS.Fields("amt").Value / InvItemRS.Fields("aqty1").Value), 2)
                                NoOfColumns = NoOfColumns + 1
                            End If
                            [Throw](NoOfColumns) = FormatValue(CDbl(InvItemRS.Fields("amt").Value), 2)
                            If Len(Trim(Throw_Total_Footer(NoOfColumns))) = 0 Then
                                Throw_Total_Footer(NoOfColumns) = 0
                            End If
                            Throw_Total_Footer(NoOfColumns) = FormatValue(CDbl(Throw_Total_Footer(NoOfColumns)) + CDbl(InvItemRS.Fields("amt").Value), 2)
                            NoOfColumns = NoOfColumns + 1
                        End If

                        ' The sub unit block repeats the main block's layout, using sqty1.
                        [Throw](NoOfColumns) = InvItemRS.Fields("sunit").Value
                        NoOfColumns = NoOfColumns + 1
                        If IsDBNull(InvItemRS.Fields("sqty1").Value) Then
                            [Throw](NoOfColumns) = ""
                            NoOfColumns = NoOfColumns + 1
                        Else
                            [Throw](NoOfColumns) = FormatValue(InvItemRS.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(NoOfColumns))) = 0 Then
                                Throw_Total_Footer(NoOfColumns) = 0
                            End If
                            Throw_Total_Footer(NoOfColumns) = FormatValue(CDbl(Throw_Total_Footer(NoOfColumns)) + CDbl(InvItemRS.Fields("sqty1").Value), 2)
                            NoOfColumns = NoOfColumns + 1
                        End If

                        [Throw](NoOfColumns) = ""
                        NoOfColumns = NoOfColumns + 1
                        [Throw](NoOfColumns) = ""
                        NoOfColumns = NoOfColumns + 1
                        If ReportFilters(7) = "Y" Then
                            If IsDBNull(InvItemRS.Fields("sqty1").Value) Then
                                [Throw](NoOfColumns) = ""
                                NoOfColumns = NoOfColumns + 1
                            Else
                                [Throw](NoOfColumns) = FormatValue(CDbl(InvItemRS.Fields("amt").Value / InvItemRS.Fields("sqty1").Value), 2)
                                NoOfColumns = NoOfColumns + 1
                            End If
                            [Throw](NoOfColumns) = FormatValue(CDbl(InvItemRS.Fields("amt").Value), 2)
                            If Len(Trim(Throw_Total_Footer(NoOfColumns))) = 0 Then
                                Throw_Total_Footer(NoOfColumns) = 0
                            End If
                            Throw_Total_Footer(NoOfColumns) = FormatValue(CDbl(Throw_Total_Footer(NoOfColumns)) + CDbl(InvItemRS.Fields("amt").Value), 2)
                            NoOfColumns = NoOfColumns + 1
                        End If
                    Else
                        ' Single-unit modes fill one block from the neutral qty1 and unit fields,
                        ' with the same null handling and footer totals as above.
                        [Throw](NoOfColumns) = InvItemRS.Fields("unit").Value
                        NoOfColumns = NoOfColumns + 1
                        If IsDBNull(InvItemRS.Fields("qty1").Value) Then
                            [Throw](NoOfColumns) = ""
                            NoOfColumns = NoOfColumns + 1
                        Else
                            [Throw](NoOfColumns) = FormatValue(InvItemRS.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(NoOfColumns))) = 0 Then
                                Throw_Total_Footer(NoOfColumns) = 0
                            End If
                            Throw_Total_Footer(NoOfColumns) = FormatValue(CDbl(Throw_Total_Footer(NoOfColumns)) + CDbl(InvItemRS.Fields("qty1").Value), 2)
                            NoOfColumns = NoOfColumns + 1
                        End If

                        [Throw](NoOfColumns) = ""
                        NoOfColumns = NoOfColumns + 1
                        [Throw](NoOfColumns) = ""
                        NoOfColumns = NoOfColumns + 1
                        If ReportFilters(7) = "Y" Then
                            If IsDBNull(InvItemRS.Fields("qty1").Value) Then
                                [Throw](NoOfColumns) = ""
                                NoOfColumns = NoOfColumns + 1
                            Else
                                [Throw](NoOfColumns) = FormatValue(CDbl(InvItemRS.Fields("amt").Value / InvItemRS.Fields("qty1").Value), 2)
                                NoOfColumns = NoOfColumns + 1
                            End If
                            [Throw](NoOfColumns) = FormatValue(CDbl(InvItemRS.Fields("amt").Value), 2)
                            If Len(Trim(Throw_Total_Footer(NoOfColumns))) = 0 Then
                                Throw_Total_Footer(NoOfColumns) = 0
                            End If
                            Throw_Total_Footer(NoOfColumns) = FormatValue(CDbl(Throw_Total_Footer(NoOfColumns)) + CDbl(InvItemRS.Fields("amt").Value), 2)
                            NoOfColumns = NoOfColumns + 1
                        End If
                    End If

                    ' The row is built from the whole Throw array. The tag packs vchcode, series
                    ' and vchtype as semicolon-ended text ("vchcode;series;vchtype;") for use when
                    ' a row is picked.
                    Dim Item As New ListViewItem([Throw])
                    Item.Tag = InvItemRS.Fields("vchcode").Value & ";" & InvItemRS.Fields("series").Value & ";" & InvItemRS.Fields("vchtype").Value & ";"
                    MastList.Items.Add(Item)

                Else

                    ' For an adjustment row, Ord. Qty is left blank. Adj. Qty shows the size of
                    ' this voucher's adjustment. Pending Qty shows the running balance. Price
                    ' comes from the order totals (tlamt / tl quantity).
                    [Throw](NoOfColumns) = InvItemRS.Fields("refno").Value
                    NoOfColumns = NoOfColumns + 1

                    If AppGlobals.Comp_CompanyDateType = CompanyDateType_AD Then
                        [Throw](NoOfColumns) = Anni2Bsdate(InvItemRS.Fields("dated").Value)
                    Else
                        [Throw](NoOfColumns) = Format(InvItemRS.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    NoOfColumns = NoOfColumns + 1

                    If AppGlobals.Comp_CompanyDateType = CompanyDateType_AD Then
                        [Throw](NoOfColumns) = Anni2Bsdate(InvItemRS.Fields("duedate").Value)
                    Else
                        [Throw](NoOfColumns) = Format(InvItemRS.Fields("duedate").Value, "dd-MM-yyyy")
                    End If
                    NoOfColumns = NoOfColumns + 1


                    If InvItemRS.Fields("vchcode").Value < 0 Then
                        [Throw](NoOfColumns) = Trim(InvItemRS.Fields("refno").Value)
                        NoOfColumns = NoOfColumns + 1
                    Else
                        [Throw](NoOfColumns) = Trim(InvItemRS.Fields("vchno").Value)
                        NoOfColumns = NoOfColumns + 1
                    End If

                    [Throw](NoOfColumns) = MasterData.Vchtype2ShortName(InvItemRS.Fields("vchtype").Value)
                    NoOfColumns = NoOfColumns + 1
                    [Throw](NoOfColumns) = InvItemRS.Fields("pname").Value
                    NoOfColumns = NoOfColumns + 1
                    For ParaNo As Integer = 1 To SelectedMasterRS.Fields("numberofparameter").Value
                        [Throw](NoOfColumns) = InvItemRS.Fields("para" & ParaNo).Value
                        NoOfColumns = NoOfColumns + 1
                    Next

                    ' Order and adjustment rows share the "ALL" column layout. Here the blank cell
                    ' sits in the Ord. Qty column instead of the Adj. and Pending columns.
                    If ReportFilters(6) = "ALL" Then
                        [Throw](NoOfColumns) = InvItemRS.Fields("munit").Value
                        NoOfColumns = NoOfColumns + 1
                        [Throw](NoOfColumns) = ""
                        NoOfColumns = NoOfColumns + 1
                        ' The adjusted quantity is always shown and totalled as a positive number.
                        ' A negative value is flipped, and zero or positive values are used as
                        ' they are.
                        If InvItemRS.Fields("mqty1").Value < 0 Then
                            [Throw](NoOfColumns) = FormatValue(InvItemRS.Fields("mqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(NoOfColumns))) = 0 Then
                                Throw_Total_Footer(NoOfColumns) = 0
                            End If
                            Throw_Total_Footer(NoOfColumns) = FormatValue(CDbl(Throw_Total_Footer(NoOfColumns)) + CDbl(InvItemRS.Fields("mqty1").Value * -1), 2)
                            NoOfColumns = NoOfColumns + 1
                        Else
                            [Throw](NoOfColumns) = FormatValue(InvItemRS.Fields("mqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(NoOfColumns))) = 0 Then
                                Throw_Total_Footer(NoOfColumns) = 0
                            End If
                            Throw_Total_Footer(NoOfColumns) = FormatValue(CDbl(Throw_Total_Footer(NoOfColumns)) + CDbl(InvItemRS.Fields("mqty1").Value), 2)
                            NoOfColumns = NoOfColumns + 1
                        End If
                        ' The total ordered quantity for this parameter combination is used only
                        ' when the running balance is seeded. A NULL total counts as 0.
                        If IsDBNull(InvItemRS.Fields("tlmqty1").Value) Then
                            ftmqty1 = 0
                        Else
                            ftmqty1 = InvItemRS.Fields("tlmqty1").Value
                        End If

                        ' The field is negated again, which undoes the -1 applied in SQL. It now
                        ' holds the voucher's plain sum of method 2 quantities, and the balance
                        ' below adds that value.
                        InvItemRS.Fields("mqty1").Value = InvItemRS.Fields("mqty1").Value * -1
                        ' The first adjustment row seeds the balance as total ordered plus this
                        ' row's value. Later rows add only their own value. For example, a total
                        ' of 100 with rows of -30 and then -20 gives pending values of 70 and then
                        ' 50.
                        If fmflag = 0 Then
                            fmqty1 = ftmqty1 + InvItemRS.Fields("mqty1").Value
                            fmflag = 1
                        Else
                            ftlmqty1 = fmqty1 + InvItemRS.Fields("mqty1").Value
                            fmqty1 = ftlmqty1
                        End If

                        ' The pending balance is displayed as a positive size, whatever its sign.
                        ' It is not added to the footer.
                        If fmqty1 < 0 Then
                            [Throw](NoOfColumns) = FormatValue(fmqty1 * -1, 2)
                            NoOfColumns = NoOfColumns + 1
                        Else
                            [Throw](NoOfColumns) = FormatValue(fmqty1, 2)
                            NoOfColumns = NoOfColumns + 1
                        End If


                        If ReportFilters(7) = "Y" Then
                            [Throw](NoOfColumns) = FormatValue(CDbl(InvItemRS.Fields("tlamt").Value / InvItemRS.Fields("tlmqty1").Value), 2)
                            NoOfColumns = NoOfColumns + 1
                            [Throw](NoOfColumns) = FormatValue((InvItemRS.Fields("tlamt").Value / InvItemRS.Fields("tlmqty1").Value) * (InvItemRS.Fields("mqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(NoOfColumns))) = 0 Then
                                Throw_Total_Footer(NoOfColumns) = 0
                            End If
                            Throw_Total_Footer(NoOfColumns) = FormatValue(CDbl(Throw_Total_Footer(NoOfColumns)) + CDbl((InvItemRS.Fields("tlamt").Value / InvItemRS.Fields("tlmqty1").Value) * (InvItemRS.Fields("mqty1").Value * -1)), 2)
                            NoOfColumns = NoOfColumns + 1
                        End If

                        ' The alternate block follows the same pattern, with its own seed flag and
                        ' running balance (faflag, fatqty1) seeded from tlaqty1.
                        [Throw](NoOfColumns) = InvItemRS.Fields("aunit").Value
                        NoOfColumns = NoOfColumns + 1
                        [Throw](NoOfColumns) = ""
                        NoOfColumns = NoOfColumns + 1
                        If InvItemRS.Fields("aqty1").Value < 0 Then
                            [Throw](NoOfColumns) = FormatValue(InvItemRS.Fields("aqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(NoOfColumns))) = 0 Then
                                Throw_Total_Footer(NoOfColumns) = 0
                            End If
                            Throw_Total_Footer(NoOfColumns) = FormatValue(CDbl(Throw_Total_Footer(NoOfColumns)) + CDbl(InvItemRS.Fields("aqty1").Value * -1), 2)
                            NoOfColumns = NoOfColumns + 1
                        Else
                            [Throw](NoOfColumns) = FormatValue(InvItemRS.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(NoOfColumns))) = 0 Then
                                Throw_Total_Footer(NoOfColumns) = 0
                            End If
                            Throw_Total_Footer(NoOfColumns) = FormatValue(CDbl(Throw_Total_Footer(NoOfColumns)) + CDbl(InvItemRS.Fields("aqty1").Value), 2)
                            NoOfColumns = NoOfColumns + 1
                        End If

                        If IsDBNull(InvItemRS.Fields("tlaqty1").Value) Then
                            ftaqty1 = 0
                        Else
                            ftaqty1 = InvItemRS.Fields("tlaqty1").Value
                        End If

                        ' The field is negated back as for the main unit, then folded into the
                        ' alternate running balance.
                        InvItemRS.Fields("aqty1").Value = InvItemRS.Fields("aqty1").Value * -1
                        If faflag = 0 Then
                            fatqty1 = ftaqty1 + InvItemRS.Fields("aqty1").Value
                            faflag = 1
                        Else
                            fataqty1 = fatqty1 + InvItemRS.Fields("aqty1").Value
                            fatqty1 = fataqty1
                        End If

                        If fatqty1 < 0 Then
                            [Throw](NoOfColumns) = FormatValue(fatqty1 * -1, 2)
                            NoOfColumns = NoOfColumns + 1
                        Else
                            [Throw](NoOfColumns) = FormatValue(fatqty1, 2)
                            NoOfColumns = NoOfColumns + 1
                        End If


                        If ReportFilters(7) = "Y" Then
                            [Throw](NoOfColumns) = FormatValue(CDbl(InvItemRS.Fields("tlamt").Value / InvItemRS.Fields("tlaqty1").Value), 2)
                            NoOfColumns = NoOfColumns + 1
                            [Throw](NoOfColumns) = FormatValue((InvItemRS.Fields("tlamt").Value / InvItemRS.Fields("tlaqty1").Value) * (InvItemRS.Fields("aqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(NoOfColumns))) = 0 Then
                                Throw_Total_Footer(NoOfColumns) = 0
                            End If
                            Throw_Total_Footer(NoOfColumns) = FormatValue(CDbl(Throw_Total_Footer(NoOfColumns)) + CDbl((InvItemRS.Fields("tlamt").Value / InvItemRS.Fields("tlaqty1").Value) * (InvItemRS.Fields("aqty1").Value * -1)), 2)
                            NoOfColumns = NoOfColumns + 1
                        End If


                        ' The sub block follows the same pattern, with sqty1, tlsqty1 and the
                        ' running balance fstqty1.
                        [Throw](NoOfColumns) = InvItemRS.Fields("sunit").Value
                        NoOfColumns = NoOfColumns + 1
                        [Throw](NoOfColumns) = ""
                        NoOfColumns = NoOfColumns + 1
                        If InvItemRS.Fields("sqty1").Value < 0 Then
                            [Throw](NoOfColumns) = FormatValue(InvItemRS.Fields("sqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(NoOfColumns))) = 0 Then
                                Throw_Total_Footer(NoOfColumns) = 0
                            End If
                            Throw_Total_Footer(NoOfColumns) = FormatValue(CDbl(Throw_Total_Footer(NoOfColumns)) + CDbl(InvItemRS.Fields("sqty1").Value * -1), 2)
                            NoOfColumns = NoOfColumns + 1
                        Else
                            [Throw](NoOfColumns) = FormatValue(InvItemRS.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(NoOfColumns))) = 0 Then
                                Throw_Total_Footer(NoOfColumns) = 0
                            End If
                            Throw_Total_Footer(NoOfColumns) = FormatValue(CDbl(Throw_Total_Footer(NoOfColumns)) + CDbl(InvItemRS.Fields("sqty1").Value), 2)
                            NoOfColumns = NoOfColumns + 1
                        End If

                        If IsDBNull(InvItemRS.Fields("tlsqty1").Value) Then
                            ftsqty1 = 0
                        Else
                            ftsqty1 = InvItemRS.Fields("tlsqty1").Value
                        End If

                        ' The field is negated back and added to the sub-unit running balance. The
                        ' seed from tlsqty1 applies only on the first adjustment row (fsflag).
                        InvItemRS.Fields("sqty1").Value = InvItemRS.Fields("sqty1").Value * -1
                        If fsflag = 0 Then
                            fstqty1 = ftsqty1 + InvItemRS.Fields("sqty1").Value
                            fsflag = 1
                        Else
                            fasqty1 = fstqty1 + InvItemRS.Fields("sqty1").Value
                            fstqty1 = fasqty1
                        End If

                        If fstqty1 < 0 Then
                            [Throw](NoOfColumns) = FormatValue(fstqty1 * -1, 2)
                            NoOfColumns = NoOfColumns + 1
                        Else
                            [Throw](NoOfColumns) = FormatValue(fstqty1, 2)
                            NoOfColumns = NoOfColumns + 1
                        End If

                        If ReportFilters(7) = "Y" Then
                            [Throw](NoOfColumns) = FormatValue(CDbl(InvItemRS.Fields("tlamt").Value / InvItemRS.Fields("tlsqty1").Value), 2)
                            NoOfColumns = NoOfColumns + 1
                            [Throw](NoOfColumns) = FormatValue((InvItemRS.Fields("tlamt").Value / InvItemRS.Fields("tlsqty1").Value) * (InvItemRS.Fields("sqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(NoOfColumns))) = 0 Then
                                Throw_Total_Footer(NoOfColumns) = 0
                            End If
                            Throw_Total_Footer(NoOfColumns) = FormatValue(CDbl(Throw_Total_Footer(NoOfColumns)) + CDbl((InvItemRS.Fields("tlamt").Value / InvItemRS.Fields("tlsqty1").Value) * (InvItemRS.Fields("sqty1").Value * -1)), 2)
                            NoOfColumns = NoOfColumns + 1
                        End If
                    Else
                        ' Single-unit modes use the neutral fields. Here fqty1 is the seed flag
                        ' and qty1 holds the running pending balance.
                        [Throw](NoOfColumns) = InvItemRS.Fields("unit").Value
                        NoOfColumns = NoOfColumns + 1
                        [Throw](NoOfColumns) = ""
                        NoOfColumns = NoOfColumns + 1
                        If InvItemRS.Fields("qty1").Value < 0 Then
                            [Throw](NoOfColumns) = FormatValue(InvItemRS.Fields("qty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(NoOfColumns))) = 0 Then
                                Throw_Total_Footer(NoOfColumns) = 0
                            End If
                            Throw_Total_Footer(NoOfColumns) = FormatValue(CDbl(Throw_Total_Footer(NoOfColumns)) + CDbl(InvItemRS.Fields("qty1").Value * -1), 2)
                            NoOfColumns = NoOfColumns + 1
                        Else
                            [Throw](NoOfColumns) = FormatValue(InvItemRS.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(NoOfColumns))) = 0 Then
                                Throw_Total_Footer(NoOfColumns) = 0
                            End If
                            Throw_Total_Footer(NoOfColumns) = FormatValue(CDbl(Throw_Total_Footer(NoOfColumns)) + CDbl(InvItemRS.Fields("qty1").Value), 2)
                            NoOfColumns = NoOfColumns + 1
                        End If
                        If IsDBNull(InvItemRS.Fields("tlqty1").Value) Then
                            ftqty1 = 0
                        Else
                            ftqty1 = InvItemRS.Fields("tlqty1").Value
                        End If

                        ' The field is negated back, then the seed-or-add step works as in the
                        ' main-unit example: the first row takes tlqty1 plus the value, and each
                        ' later row adds only its value.
                        InvItemRS.Fields("qty1").Value = InvItemRS.Fields("qty1").Value * -1
                        If fqty1 = 0 Then
                            qty1 = ftqty1 + InvItemRS.Fields("qty1").Value
                            fqty1 = 1
                        Else
                            ftlqty1 = qty1 + InvItemRS.Fields("qty1").Value
                            qty1 = ftlqty1
                        End If

                        If qty1 < 0 Then
                            [Throw](NoOfColumns) = FormatValue(qty1 * -1, 2)
                            NoOfColumns = NoOfColumns + 1
                        Else
                            [Throw](NoOfColumns) = FormatValue(qty1, 2)
                            NoOfColumns = NoOfColumns + 1
                        End If


                        ' The price and amount come from the order totals tlamt / tlqty1, times
                        ' the adjusted quantity with its sign flipped back.
                        If ReportFilters(7) = "Y" Then
                            [Throw](NoOfColumns) = FormatValue(CDbl(InvItemRS.Fields("tlamt").Value / InvItemRS.Fields("tlqty1").Value), 2)
                            NoOfColumns = NoOfColumns + 1
                            [Throw](NoOfColumns) = FormatValue((InvItemRS.Fields("tlamt").Value / InvItemRS.Fields("tlqty1").Value) * (InvItemRS.Fields("qty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(NoOfColumns))) = 0 Then
                                Throw_Total_Footer(NoOfColumns) = 0
                            End If
                            Throw_Total_Footer(NoOfColumns) = FormatValue(CDbl(Throw_Total_Footer(NoOfColumns)) + CDbl((InvItemRS.Fields("tlamt").Value / InvItemRS.Fields("tlqty1").Value) * (InvItemRS.Fields("qty1").Value * -1)), 2)
                            NoOfColumns = NoOfColumns + 1
                        End If
                    End If

                    ' The adjustment row is tagged in the same vchcode;series;vchtype; format as
                    ' order rows.
                    Dim Item As New ListViewItem([Throw])
                    Item.Tag = InvItemRS.Fields("vchcode").Value & ";" & InvItemRS.Fields("series").Value & ";" & InvItemRS.Fields("vchtype").Value & ";"
                    MastList.Items.Add(Item)
                End If

                ' The next data row is processed. The balances and flags carry over to it.
                InvItemRS.MoveNext()
            Loop

            ' The next configuration row repeats the column build and the query, so more columns
            ' and rows are appended after the first set.
            SelectedMasterRS.MoveNext()
        Loop

        End If

' Normal completion, an abort and the skipped refresh path all reach this point. Setting
' reportAbort to True here means the caller must clear it before the next load, or the row loop
' stops at its first row.
ReportEnd:
        ' Details view with grid lines and full-row selection is applied on every exit path, so
        ' the column headers are visible even when the load was aborted.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
