' Builds a report of pending sale quotations and their adjustments into a ListView. It first adds
' columns chosen by the report filters and by the configured item parameters. It then reads the
' quotation lines (method 1) from vchitemref, and under each one lists the lines (method 2) that
' share its refcode, with a running pending quantity and pending amount. Running totals go into
' Throw_Total_Footer, where the slot index is the column position of the cell just written, so
' each total belongs to whatever cell sits at that position. If RefreshReport is checked and
' ReportReload is already True, the call only raises the abort flags and hides the progress bar
' instead of rebuilding.
Imports System.Drawing.Printing
Imports System.Data.SQLite
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports System.IO.StringReader
Imports ADODB

Partial Public Class MixReport2

    ''' <summary>
    ''' ReportFilters is read by position: 0 party, 1 item, 2 MC and 3 bin names; 4 vchcode; 5 and 6
    ''' the from and to dates; 7 the master1 column selected as the party name; 8 the unit ("All",
    ''' "Main", "Alternate", "Sub"); 9 "Y" to show prices; 10 the rectype; 11 "Y" to show parameter
    ''' columns.
    ''' </summary>
    Public Sub loadSalesQuotationdet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim totamount As Double = 0
        Dim totqty As Double = 0
        Dim paragrp As Long
        Dim paramast As MasterConfig.udtMasterItemGrp

        ' This branch does not rebuild the list, but the view settings at the end of the method
        ' still run.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else

            ' Marking the report as loaded means a later call, made with RefreshReport checked,
            ' takes the abort branch above.
            ReportReload = True

            totamount = 0
            totqty = 0
            LableHading.Text = "Pending Sale Quotation Statements - Adjustment Details"
            ' Both rows and columns are removed, because the column set below depends on the
            ' filters and can differ from the previous run.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            AppGlobals.ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            AppGlobals.ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            paragrp = -1
            ' The parameter group comes from the name in filter 2, resolved with master type 6 and
            ' then mapped to its group code.
            paragrp = master_s.MasterCode2ParGrpCode(master_s.MasterName2Code(ReportFilters(2), 6, 0))
            paramast = mGrpMaster_S.LoadItemGrpMaster(paragrp)
            ' A group whose ParameterConfigType is 0 is replaced by -1, so LoadConfigParameter is
            ' asked for -1 rather than that group.
            If paramast.ParameterConfigType = 0 Then
                paragrp = -1
            End If
            ' The loaded configuration is kept in the shared AppGlobals.parameter_BL, and the
            ' captions and SrNo below are read from it.
            AppGlobals.parameter_BL = ConfigPara_S.LoadConfigParameter(paragrp)

            Dim Par1 As Boolean
            Dim Par2 As Boolean
            Dim Par3 As Boolean
            Dim Par4 As Boolean
            Dim Par5 As Boolean
            ' SrNo n switches on the first n parameters, so SrNo 3 gives P1 to P3. Any value
            ' outside 1 to 5 switches none on, and then no parameter columns appear even when
            ' filter 11 is "Y".
            If AppGlobals.parameter_BL.SrNo = 1 Then
                Par1 = True
            ElseIf AppGlobals.parameter_BL.SrNo = 2 Then
                Par1 = True
                Par2 = True
            ElseIf AppGlobals.parameter_BL.SrNo = 3 Then
                Par1 = True
                Par2 = True
                Par3 = True
            ElseIf AppGlobals.parameter_BL.SrNo = 4 Then
                Par1 = True
                Par2 = True
                Par3 = True
                Par4 = True
            ElseIf AppGlobals.parameter_BL.SrNo = 5 Then
                Par1 = True
                Par2 = True
                Par3 = True
                Par4 = True
                Par5 = True
            End If

            ' These four columns come first in every layout, and each row writes its first four
            ' cells in the same order.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 100, HorizontalAlignment.Center)

            ' A row writes one cell for each enabled parameter under the same filter 11 test.
            ' Example: with price on, unit "All" and two parameters, the header count is 4 + 2 + 3
            ' × 4 + 2 = 20.
            If ReportFilters(11) = "Y" Then
                If Par1 = True Then
                    MastList.Columns.Add("P1(" & AppGlobals.parameter_BL.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                End If
                If Par2 = True Then
                    MastList.Columns.Add("P2(" & AppGlobals.parameter_BL.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                End If
                If Par3 = True Then
                    MastList.Columns.Add("P3(" & AppGlobals.parameter_BL.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                End If
                If Par4 = True Then
                    MastList.Columns.Add("P4(" & AppGlobals.parameter_BL.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                End If
                If Par5 = True Then
                    MastList.Columns.Add("P5(" & AppGlobals.parameter_BL.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                End If
            End If

            ' "All" shows an ordered, adjusted and pending column for each of the main, alternate
            ' and sub units. Each group is followed by its own Price column when filter 9 is "Y".
            If ReportFilters(8) = "All" Then

                MastList.Columns.Add("Main Ord. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pen. Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(9) = "Y" Then
                    MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Alt. Ord. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Pen. Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(9) = "Y" Then
                    MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Sub. Ord. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Pen. Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(9) = "Y" Then
                    MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                End If
            Else
                ' A single unit gets just one ordered, adjusted and pending triple. The rows fill
                ' it from the tqty1 alias.
                MastList.Columns.Add("Ord. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pen. Qty", 100, HorizontalAlignment.Right)
            End If


            ' Price and Amount are always the last two columns, whatever the unit.
            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If

            Lbl_Header2.Text = "Unit : " & ReportFilters(8)
            Lbl_Header4.Text = "Item Name : " & ReportFilters(1)
            ' The company date type decides between FormatCompanyDate and a plain dd-MM-yyyy
            ' format. Rows use the same test for their date cell.
            If AppGlobals.Comp_CompanyDateType = AppGlobals.CompanyDateTypeAD Then
                Lbl_Header5.Text = "From : " & FormatCompanyDate(ReportFilters(5)) & " " & "To : " & FormatCompanyDate(ReportFilters(6))
            Else
                Lbl_Header5.Text = "From : " & VB.Format(CDate(ReportFilters(5)), "dd-MM-yyyy") & " " & "To : " & VB.Format(CDate(ReportFilters(6)), "dd-MM-yyyy")
            End If

            ' The bin name is shown only when bins are enabled, but the query below filters on the
            ' bin code in both cases.
            If BinService_S.EnableBin = True Then
                Lbl_Header3.Text = "MC Name : " & ReportFilters(2) & " , " & "Bin Name : " & ReportFilters(3)
            Else
                Lbl_Header3.Text = "MC Name : " & ReportFilters(2)
            End If

            Dim SqlQuery As String

            ' A single buffer is refilled for every row. Each ListViewItem is built from its
            ' contents at that moment, so the buffer can be reused for the next row.
            Dim Myitem(40) As String
            Dim srno As Long = -1

            Dim tqty As Double = 0
            Dim taqty As Double = 0
            Dim tsqty As Double = 0
            Dim tamt As Double = 0

            Dim Par1Val As String = ""
            Dim Par2val As String = ""
            Dim Par3val As String = ""
            Dim par4val As String = ""
            Dim par5val As String = ""
            Dim t1 As Long = -1

            Dim Export_WhereCondition As String = " and ip.dated>=" & SqlFormatter.FromDateStore(CDate(ReportFilters(5)), 0, False) & "  and ip.dated<=" & SqlFormatter.FromDateStore(CDate(ReportFilters(6)), 0, False) & ""

            Dim srno1 As Long = -1

            ' The text of filter 7 is placed directly into the subquery as the master1 column that
            ' yields the party name. The series comes from tran1 for the same vchcode.
            SqlQuery = "select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,para1,para2,para3,para4,para5,mccode,method,partycode,(select " & ReportFilters(7) & _
                       " from master1 as m where m.code=vchitemref.partycode and m.mastertype=2) as pname,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"

            ' "All" yields three sums aliased tmqty1, taqty1 and tsqty1. A single unit yields one
            ' sum aliased tqty1, which is what the row code reads.
            If ReportFilters(8) = "All" Then
                SqlQuery = SqlQuery & "sum(Mainqty) as tmqty1,sum(AltQty) as taqty1,sum(SubQty) as tsqty1"
            ElseIf ReportFilters(8) = "Main" Then
                SqlQuery = SqlQuery & "sum(Mainqty) as tqty1"
            ElseIf ReportFilters(8) = "Alternate" Then
                SqlQuery = SqlQuery & "sum(AltQty) as tqty1"
            ElseIf ReportFilters(8) = "Sub" Then
                SqlQuery = SqlQuery & "sum(SubQty) as tqty1"
            End If

            SqlQuery = SqlQuery & ",sum(amount) as amt"

            ' Only quotation lines (method 1) of the rectype in filter 10, for the vchcode in
            ' filter 4, are read here.
            SqlQuery = SqlQuery & "  from vchitemref where rectype=" & ReportFilters(10) & " and method=1 and vchcode=" & ReportFilters(4) & ""

            SqlQuery = SqlQuery & "  and dated>=" & SqlFormatter.FromDateStore(CDate(ReportFilters(5)), 0, False) & "  and dated<=" & SqlFormatter.FromDateStore(CDate(ReportFilters(6)), 0, False) & ""
            ' Names are turned into codes with master types 6 (item), 2 (party), 11 (MC) and 130
            ' (bin).
            SqlQuery = SqlQuery & "  and itemcode=" & master_s.MasterName2Code(ReportFilters(1), 6, 0) _
                                & " and partycode=" & master_s.MasterName2Code(ReportFilters(0), 2, 0) _
                                & " and mccode=" & master_s.MasterName2Code(ReportFilters(2), 11, 0) _
                                & " and bincode=" & master_s.MasterName2Code(ReportFilters(3), 130, 0) & ""
            ' Grouping gives one row per distinct reference, voucher, parameter and location
            ' combination, with its quantities and amount summed.
            SqlQuery = SqlQuery & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,para1,para2,para3,para4,para5,dated,bincode,mccode,method,partycode"
            SqlQuery = SqlQuery & " order by dated,vchcode,vchno,refcode"

            Dim rsItemMaster As ADODB.Recordset = New ADODB.Recordset
            rsItemMaster = ExecQuery_S.RunSqlQueryReturn(SqlQuery, 1)

            Dim OrdQty As Double = 0
            Dim ordmqty As Double = 0
            Dim ordaqty As Double = 0
            Dim ordsqty As Double = 0
            Dim ItemRate As Double = 0
            Dim PenAmt As Double = 0


            ' The counter starts at 1, so with 4 records the bar reads 25, 50, 75 and then 100.
            AppGlobals.ProgressCounter = 1

            Do While rsItemMaster.EOF = False
                ' The loop exits on the first row if AppGlobals.reportAbort is already True on
                ' entry. This method itself only ever sets it to True, so it must be False when a
                ' rebuild starts.
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If
                PrgressBar.Value = AppGlobals.ProgressCounter / rsItemMaster.RecordCount * 100
                AppGlobals.ProgressCounter = AppGlobals.ProgressCounter + 1

                Myitem(0) = ""
                Myitem(1) = ""
                Myitem(2) = ""
                Myitem(3) = ""
                Myitem(4) = ""
                Myitem(5) = ""
                Myitem(6) = ""
                Myitem(7) = ""
                Myitem(8) = ""
                Myitem(9) = ""
                Myitem(10) = ""
                Myitem(11) = ""
                Myitem(12) = ""
                Myitem(13) = ""
                Myitem(14) = ""
                Myitem(15) = ""

                ' isql is the column cursor. Every cell write is followed by an increment, so the
                ' cursor always points at the next column and at its footer slot.
                Dim isql As Integer = 0
                ' These balances are reset for each quotation line. The adjustment rows under it
                ' subtract from them.
                OrdQty = 0
                ordmqty = 0
                ordaqty = 0
                ordsqty = 0
                ItemRate = 0

                Par1Val = ""
                Par2val = ""
                Par3val = ""
                par4val = ""
                par5val = ""

                If AppGlobals.Comp_CompanyDateType = AppGlobals.CompanyDateTypeAD Then
                    Myitem(isql) = FormatCompanyDate(rsItemMaster.Fields("dated").Value)
                Else
                    Myitem(isql) = VB.Format(rsItemMaster.Fields("dated").Value, "dd-MM-yyyy")
                End If
                isql = isql + 1
                Myitem(isql) = VB.Trim(rsItemMaster.Fields("vchno").Value)
                isql = isql + 1
                Myitem(isql) = rsItemMaster.Fields("pname").Value
                isql = isql + 1
                Myitem(isql) = master_s.Vchtype2ShortName(rsItemMaster.Fields("vchtype").Value)
                isql = isql + 1
                ' The cursor advances even when a parameter is DBNull. The cell stays blank, and
                ' later cells keep their positions.
                If ReportFilters(11) = "Y" Then
                    If Par1 = True Then
                        If IsDBNull(rsItemMaster.Fields("Para1").Value) = False Then
                            Par1Val = rsItemMaster.Fields("Para1").Value
                            Myitem(isql) = Par1Val
                        End If
                        isql = isql + 1
                    End If

                    If Par2 = True Then
                        If IsDBNull(rsItemMaster.Fields("Para2").Value) = False Then
                            Par2val = rsItemMaster.Fields("Para2").Value
                            Myitem(isql) = Par2val
                        End If
                        isql = isql + 1
                    End If


                    If Par3 = True Then
                        If IsDBNull(rsItemMaster.Fields("Para3").Value) = False Then
                            Par3val = rsItemMaster.Fields("Para3").Value
                            Myitem(isql) = Par3val
                        End If
                        isql = isql + 1
                    End If

                    If Par4 = True Then
                        If IsDBNull(rsItemMaster.Fields("Para4").Value) = False Then
                            par4val = rsItemMaster.Fields("Para4").Value
                            Myitem(isql) = par4val
                        End If
                        isql = isql + 1
                    End If

                    If Par5 = True Then
                        If IsDBNull(rsItemMaster.Fields("Para5").Value) = False Then
                            par5val = rsItemMaster.Fields("Para5").Value
                            Myitem(isql) = par5val
                        End If
                        isql = isql + 1
                    End If
                End If

                If ReportFilters(8) = "All" Then

                    ' Footer slots hold formatted text. A blank slot counts as 0, the quantity is
                    ' added, and the sum is reformatted. Example: "12.50" plus 7.25 gives 19.75.
                    Myitem(isql) = Format_Renamed(rsItemMaster.Fields("tmqty1").Value, 2)
                    If VB.Len(VB.Trim(Throw_Total_Footer(isql))) = 0 Then
                        Throw_Total_Footer(isql) = 0
                    End If
                    Throw_Total_Footer(isql) = Format_Renamed(Throw_Total_Footer(isql) + CDbl(rsItemMaster.Fields("tmqty1").Value), 2)
                    ' On a quotation line the adjusted and pending cells are left blank. Only the
                    ' adjustment rows below fill them.
                    isql = isql + 1
                    Myitem(isql) = ""
                    isql = isql + 1
                    Myitem(isql) = ""
                    isql = isql + 1
                    If ReportFilters(9) = "Y" Then
                        ' The price for each unit is the line amount divided by that unit's summed
                        ' quantity. Example: 500 over 50 gives 10.
                        Myitem(isql) = Format_Renamed(rsItemMaster.Fields("amt").Value / rsItemMaster.Fields("tmqty1").Value, 2)
                        isql = isql + 1
                    End If


                    Myitem(isql) = Format_Renamed(rsItemMaster.Fields("taqty1").Value, 2)
                    If VB.Len(VB.Trim(Throw_Total_Footer(isql))) = 0 Then
                        Throw_Total_Footer(isql) = 0
                    End If
                    Throw_Total_Footer(isql) = Format_Renamed(Throw_Total_Footer(isql) + CDbl(rsItemMaster.Fields("taqty1").Value), 2)
                    isql = isql + 1
                    Myitem(isql) = ""
                    isql = isql + 1
                    Myitem(isql) = ""
                    isql = isql + 1

                    If ReportFilters(9) = "Y" Then
                        Myitem(isql) = Format_Renamed(rsItemMaster.Fields("amt").Value / rsItemMaster.Fields("taqty1").Value, 2)
                        isql = isql + 1
                    End If


                    Myitem(isql) = Format_Renamed(rsItemMaster.Fields("tsqty1").Value, 2)
                    If VB.Len(VB.Trim(Throw_Total_Footer(isql))) = 0 Then
                        Throw_Total_Footer(isql) = 0
                    End If
                    Throw_Total_Footer(isql) = Format_Renamed(Throw_Total_Footer(isql) + CDbl(rsItemMaster.Fields("tsqty1").Value), 2)
                    isql = isql + 1
                    Myitem(isql) = ""
                    isql = isql + 1
                    Myitem(isql) = ""
                    isql = isql + 1


                    If ReportFilters(9) = "Y" Then
                        Myitem(isql) = Format_Renamed(rsItemMaster.Fields("amt").Value / rsItemMaster.Fields("tsqty1").Value, 2)
                        isql = isql + 1
                    End If

                    ' These values seed the running balances for the adjustment rows. In "All"
                    ' mode the rate is taken against the main quantity only.
                    totamount = rsItemMaster.Fields("amt").Value
                    ordmqty = rsItemMaster.Fields("tmqty1").Value
                    ordaqty = rsItemMaster.Fields("taqty1").Value
                    ordsqty = rsItemMaster.Fields("tsqty1").Value
                    ItemRate = totamount / ordmqty
                Else
                    Myitem(isql) = Format_Renamed(rsItemMaster.Fields("tqty1").Value, 2)
                    If VB.Len(VB.Trim(Throw_Total_Footer(isql))) = 0 Then
                        Throw_Total_Footer(isql) = 0
                    End If
                    Throw_Total_Footer(isql) = Format_Renamed(Throw_Total_Footer(isql) + CDbl(rsItemMaster.Fields("tqty1").Value), 2)
                    isql = isql + 1
                    Myitem(isql) = ""
                    isql = isql + 1
                    Myitem(isql) = ""
                    isql = isql + 1
                    totamount = rsItemMaster.Fields("amt").Value
                    OrdQty = rsItemMaster.Fields("tqty1").Value
                    ' Example: amount 500 over quantity 50 gives a rate of 10. That rate later
                    ' prices the remaining quantity.
                    ItemRate = totamount / OrdQty
                End If

                ' The rate fills the Price column. The Amount column shows the absolute amount, so
                ' -500 displays as 500, and the same positive value is added to the footer.
                If ReportFilters(9) = "Y" Then
                    Myitem(isql) = Format_Renamed(ItemRate, 2)
                    isql = isql + 1

                    If totamount < 0 Then
                        Myitem(isql) = Format_Renamed(totamount * -1, 2)
                        If VB.Len(VB.Trim(Throw_Total_Footer(isql))) = 0 Then
                            Throw_Total_Footer(isql) = 0
                        End If
                        Throw_Total_Footer(isql) = Format_Renamed(Throw_Total_Footer(isql) + (totamount * -1), 2)
                        isql = isql + 1
                    Else
                        Myitem(isql) = Format_Renamed(totamount, 2)
                        If VB.Len(VB.Trim(Throw_Total_Footer(isql))) = 0 Then
                            Throw_Total_Footer(isql) = 0
                        End If
                        Throw_Total_Footer(isql) = Format_Renamed(Throw_Total_Footer(isql) + (totamount), 2)
                        isql = isql + 1
                    End If
                End If


                Dim Item As New ListViewItem(Myitem)
                ' The tag holds vchcode, series and vchtype, each followed by a semicolon, so it
                ' can be split on ';' to find the voucher behind the row.
                Item.Tag = rsItemMaster.Fields("vchcode").Value & ";" & rsItemMaster.Fields("series").Value & ";" & rsItemMaster.Fields("vchtype").Value & ";"

                MastList.Items.Add(Item)

                Dim SqlQuery1 As String

                ' The quantities are negated with *-1, but the summed amount is not. So the sign
                ' of the price cells on adjustment rows follows the stored amount divided by the
                ' negated quantity.
                SqlQuery1 = "select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,para1,para2,para3,para4,para5,method,partycode,sum(amount) as amt ,(select " & ReportFilters(7) & _
                            " from master1 as m where m.code=vchitemref.partycode and m.mastertype=2) as pname,vchcode,(select seriescode from tran1 as t" & _
                            " where t.vchcode=vchitemref.vchcode) as series,"

                If ReportFilters(8) = "All" Then
                    SqlQuery1 = SqlQuery1 & "sum(Mainqty)*-1 as tmqty1,sum(AltQty)*-1 as taqty1,sum(SubQty)*-1 as tsqty1"
                ElseIf ReportFilters(8) = "Main" Then
                    SqlQuery1 = SqlQuery1 & "sum(Mainqty)*-1 as tqty1"
                ElseIf ReportFilters(8) = "Alternate" Then
                    SqlQuery1 = SqlQuery1 & "sum(AltQty)*-1 as tqty1"
                ElseIf ReportFilters(8) = "Sub" Then
                    SqlQuery1 = SqlQuery1 & "sum(SubQty)*-1 as tqty1"
                End If


                ' Adjustments are matched only by method 2, refcode, rectype and the date range.
                ' The item, party, MC and bin filters of the outer query are not applied here.
                SqlQuery1 = SqlQuery1 & "  from vchitemref where rectype=" & ReportFilters(10) & " and method=2 and refcode=" & _
                            rsItemMaster.Fields("refcode").Value & " "
                SqlQuery1 = SqlQuery1 & "  and dated>=" & SqlFormatter.FromDateStore(CDate(ReportFilters(5)), 0, False) & "" & _
                            "  and dated<=" & SqlFormatter.FromDateStore(CDate(ReportFilters(6)), 0, False) & ""
                ' Amount is part of the grouping, so lines that differ only in amount stay as
                ' separate rows.
                SqlQuery1 = SqlQuery1 & " group by itemcode,refcode,amount,refno,vchcode,vchno,vchtype,duedate,dated,para1,para2,para3,para4,para5,bincode,mccode,method,partycode"
                SqlQuery1 = SqlQuery1 & " order by dated,vchcode,vchno,refcode"

                Dim rsItemMaster1 As ADODB.Recordset = New ADODB.Recordset
                rsItemMaster1 = ExecQuery_S.RunSqlQueryReturn(SqlQuery1, 1)
                ' Every adjustment row is added directly under its quotation line. This inner loop
                ' does not check the abort flag or move the progress bar.
                Do While rsItemMaster1.EOF = False
                    Myitem(0) = ""
                    Myitem(1) = ""
                    Myitem(2) = ""
                    Myitem(3) = ""
                    Myitem(4) = ""
                    Myitem(5) = ""
                    Myitem(6) = ""
                    Myitem(7) = ""
                    Myitem(8) = ""
                    Myitem(9) = ""
                    Myitem(10) = ""
                    Myitem(11) = ""
                    Myitem(12) = ""
                    Myitem(13) = ""
                    Myitem(14) = ""
                    Myitem(15) = ""

                    ' The adjustment row has its own cursor. It writes the same leading cells as
                    ' the quotation line, from its own record.
                    Dim isql_j As Integer = 0
                    If AppGlobals.Comp_CompanyDateType = AppGlobals.CompanyDateTypeAD Then
                        Myitem(isql_j) = FormatCompanyDate(rsItemMaster1.Fields("dated").Value)
                    Else
                        Myitem(isql_j) = VB.Format(rsItemMaster1.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    isql_j = isql_j + 1
                    Myitem(isql_j) = VB.Trim(rsItemMaster1.Fields("vchno").Value)
                    isql_j = isql_j + 1
                    Myitem(isql_j) = rsItemMaster1.Fields("pname").Value
                    isql_j = isql_j + 1
                    Myitem(isql_j) = master_s.Vchtype2ShortName(rsItemMaster1.Fields("vchtype").Value)
                    isql_j = isql_j + 1
                    If ReportFilters(11) = "Y" Then
                        If Par1 = True Then
                            If IsDBNull(rsItemMaster1.Fields("Para1").Value) = False Then
                                Par1Val = rsItemMaster1.Fields("Para1").Value
                                Myitem(isql_j) = Par1Val
                            End If
                            isql_j = isql_j + 1
                        End If

                        If Par2 = True Then
                            If IsDBNull(rsItemMaster1.Fields("Para2").Value) = False Then
                                Par2val = rsItemMaster1.Fields("Para2").Value
                                Myitem(isql_j) = Par2val
                            End If
                            isql_j = isql_j + 1
                        End If


                        If Par3 = True Then
                            If IsDBNull(rsItemMaster1.Fields("Para3").Value) = False Then
                                Par3val = rsItemMaster1.Fields("Para3").Value
                                Myitem(isql_j) = Par3val
                            End If
                            isql_j = isql_j + 1
                        End If

                        If Par4 = True Then
                            If IsDBNull(rsItemMaster1.Fields("Para4").Value) = False Then
                                par4val = rsItemMaster1.Fields("Para4").Value
                                Myitem(isql_j) = par4val
                            End If
                            isql_j = isql_j + 1
                        End If

                        If Par5 = True Then
                            If IsDBNull(rsItemMaster1.Fields("Para5").Value) = False Then
                                par5val = rsItemMaster1.Fields("Para5").Value
                                Myitem(isql_j) = par5val
                            End If
                            isql_j = isql_j + 1
                        End If
                    End If
                    ' For the main unit, the ordered cell is left blank, then the adjusted
                    ' quantity is written, then the remaining balance.
                    If ReportFilters(8) = "All" Then
                        Myitem(isql_j) = ""
                        isql_j = isql_j + 1
                        Myitem(isql_j) = Format_Renamed(rsItemMaster1.Fields("tmqty1").Value, 2)
                        If VB.Len(VB.Trim(Throw_Total_Footer(isql_j))) = 0 Then
                            Throw_Total_Footer(isql_j) = 0
                        End If
                        Throw_Total_Footer(isql_j) = Format_Renamed(Throw_Total_Footer(isql_j) + CDbl(rsItemMaster1.Fields("tmqty1").Value), 2)
                        isql_j = isql_j + 1
                        ' The balance shrinks with each adjustment. Example: ordered 100, then
                        ' adjustments of 30 and 20, show pending 70 and then 50.
                        ordmqty = ordmqty - rsItemMaster1.Fields("tmqty1").Value
                        Myitem(isql_j) = Format_Renamed(ordmqty, 2)
                        isql_j = isql_j + 1
                        Myitem(isql_j) = ""
                        isql_j = isql_j + 1
                        If ReportFilters(9) = "Y" Then
                            Myitem(isql_j) = Format_Renamed(rsItemMaster1.Fields("amt").Value / rsItemMaster1.Fields("tmqty1").Value, 2)
                            isql_j = isql_j + 1
                        End If

                        Myitem(isql_j) = Format_Renamed(rsItemMaster1.Fields("taqty1").Value, 2)
                        If VB.Len(VB.Trim(Throw_Total_Footer(isql_j))) = 0 Then
                            Throw_Total_Footer(isql_j) = 0
                        End If
                        Throw_Total_Footer(isql_j) = Format_Renamed(Throw_Total_Footer(isql_j) + CDbl(rsItemMaster1.Fields("taqty1").Value), 2)
                        isql_j = isql_j + 1
                        ordaqty = ordaqty - rsItemMaster1.Fields("taqty1").Value
                        Myitem(isql_j) = Format_Renamed(ordaqty, 2)
                        isql_j = isql_j + 1
                        Myitem(isql_j) = ""
                        isql_j = isql_j + 1
                        If ReportFilters(9) = "Y" Then
                            Myitem(isql_j) = Format_Renamed(rsItemMaster1.Fields("amt").Value / rsItemMaster1.Fields("taqty1").Value, 2)
                            isql_j = isql_j + 1
                        End If

                        Myitem(isql_j) = Format_Renamed(rsItemMaster1.Fields("tsqty1").Value, 2)
                        If VB.Len(VB.Trim(Throw_Total_Footer(isql_j))) = 0 Then
                            Throw_Total_Footer(isql_j) = 0
                        End If
                        Throw_Total_Footer(isql_j) = Format_Renamed(Throw_Total_Footer(isql_j) + CDbl(rsItemMaster1.Fields("tsqty1").Value), 2)
                        isql_j = isql_j + 1
                        ordsqty = ordsqty - rsItemMaster1.Fields("tsqty1").Value
                        Myitem(isql_j) = Format_Renamed(ordsqty, 2)
                        isql_j = isql_j + 1
                        ' In "All" mode the pending amount is priced from the main balance only.
                        ' Example: a rate of 10 times 50 remaining gives 500.
                        PenAmt = ItemRate * ordmqty
                        If ReportFilters(9) = "Y" Then
                            Myitem(isql_j) = Format_Renamed(rsItemMaster1.Fields("amt").Value / rsItemMaster1.Fields("tsqty1").Value, 2)
                            isql_j = isql_j + 1
                        End If
                    Else
                        ' For a single unit the layout is: ordered cell blank, adjusted quantity,
                        ' then the pending balance left after this adjustment.
                        Myitem(isql_j) = ""
                        isql_j = isql_j + 1
                        Myitem(isql_j) = Format_Renamed(rsItemMaster1.Fields("tqty1").Value, 2)
                        If VB.Len(VB.Trim(Throw_Total_Footer(isql_j))) = 0 Then
                            Throw_Total_Footer(isql_j) = 0
                        End If
                        Throw_Total_Footer(isql_j) = Format_Renamed(Throw_Total_Footer(isql_j) + CDbl(rsItemMaster1.Fields("tqty1").Value), 2)
                        isql_j = isql_j + 1
                        OrdQty = OrdQty - rsItemMaster1.Fields("tqty1").Value
                        Myitem(isql_j) = Format_Renamed(OrdQty, 2)
                        isql_j = isql_j + 1
                        ' Example: a rate of 10 with 70 left gives a pending amount of 700.
                        PenAmt = ItemRate * OrdQty
                    End If

                    If ReportFilters(9) = "Y" Then
                        ' The adjustment price is the row's amount divided by the main quantity in
                        ' "All" mode, or by the single unit's quantity otherwise.
                        Myitem(isql_j) = Format_Renamed(rsItemMaster1.Fields("amt").Value / rsItemMaster1.Fields(If(ReportFilters(8) = "All", "tmqty1", "tqty1")).Value, 2)
                        isql_j = isql_j + 1

                        ' The pending amount is shown and totalled as a positive value. So the
                        ' footer Amount slot sums quotation amounts and pending amounts together.
                        If PenAmt < 0 Then
                            Myitem(isql_j) = Format_Renamed(PenAmt * -1, 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(isql_j))) = 0 Then
                                Throw_Total_Footer(isql_j) = 0
                            End If
                            Throw_Total_Footer(isql_j) = Format_Renamed(Throw_Total_Footer(isql_j) + (PenAmt * -1), 2)
                            isql_j = isql_j + 1
                        Else
                            Myitem(isql_j) = Format_Renamed(PenAmt, 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(isql_j))) = 0 Then
                                Throw_Total_Footer(isql_j) = 0
                            End If
                            Throw_Total_Footer(isql_j) = Format_Renamed(Throw_Total_Footer(isql_j) + PenAmt, 2)
                            isql_j = isql_j + 1
                        End If
                    End If

                    Dim Item1 As New ListViewItem(Myitem)
                    Item1.Tag = rsItemMaster1.Fields("vchcode").Value & ";" & rsItemMaster1.Fields("series").Value & ";" & rsItemMaster1.Fields("vchtype").Value & ";"
                    MastList.Items.Add(Item1)
                    ' The inner cursor must advance, or this loop would never reach EOF.
                    rsItemMaster1.MoveNext()

                Loop

                ' The outer record advances only after all its adjustment rows are listed, which
                ' keeps each quotation directly above its own adjustments.
                rsItemMaster.MoveNext()
            Loop
        End If
        ' These settings run on both branches, so the list is left in details view even after an
        ' abort.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Column widths are applied under the "SalesQuotationdet" key after all columns exist.
        setColumnWidth("SalesQuotationdet", MastList)
        ' The flag is set to True when the method finishes, whichever branch ran. DoEvents then
        ' lets the form repaint the hidden progress bar and the filled list.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
