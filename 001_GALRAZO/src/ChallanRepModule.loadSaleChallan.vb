' Builds the sales challan statement in a ListView by running one SQL query over challan reference
' rows and writing one row per challan line, with optional adjustment detail rows beneath each
' line. Before the query it works out which item parameter configuration applies. It then adds
' columns according to the report filter flags. A single cursor index walks the row array in the
' same conditional order used to add those columns, and the same index picks the slot in the
' footer totals array, so all three must stay aligned. A call made with the refresh box checked
' after a previous build does no querying; it only raises the shared abort flag and tidies the UI.
' Option Strict Off is what lets ArrayList entries be compared as strings and lets footer strings
' be added to numbers below.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite
Imports ADODB
Imports System.Drawing.Printing

Partial Public Class ChallanRepModule
    '/////////////////////////////////////////////////////////////////////////// SALE CHALLEN REPORTS ///////////////////////////////////////////////////////////////////////////////
    Public Sub loadSaleChallan(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Compared with AppGlobals.Comp_CompanyDateType to choose how the From/To range in the
        ' fifth header label is formatted.
        Const Comp_CurrentAccDate As String = CompanyDateTypeAD
        Dim ConfigPara As ConfigurationInfo.udtInvParameterSetting
        ' One-based count of challan rows read so far; it drives the progress bar and nothing
        ' else.
        Dim tmpRecCnt As Long

        ' All start False and are switched on as a prefix (Para1 up to ParaN) from
        ' ConfigPara.SrNo; each True flag adds one parameter column and takes one cell in every
        ' row, main or detail.
        Dim Para1, Para2, Para3, Para4, Para5, Para6, Para7, Para8, Para9, Para10, Para11, Para12 As Boolean


        ' Second-call path: once an earlier call has set ReportReload, a checked refresh box means
        ' "stop" rather than "rebuild". Nothing is queried; the flags are raised and control falls
        ' through to ReportExit.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' ReportReload is ByRef, so setting it here makes the caller's next call with the
            ' refresh box checked take the stop path above.
            ReportReload = True
            LableHading.Text = "Sales Challan Statement"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            Call SetVisibilityHeadersFooters(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' ReportFilters slots as read in this method: 0 is the selection mode (ONE, ALL,
            ' GROUP, SELECTED, CATEGORY), 1 is the group name, 2 is the account or category name,
            ' 3 is the series name, 4 and 5 are the from and to dates, 6 is the item master column
            ' shown as item name, 7 is material centre, 8 is price and amount, 9 is adjustment
            ' details and 10 is parameter columns. Lcode stays -1 for ALL, SELECTED and CATEGORY.
            Dim Lcode As Long = -1


            'Execute Query on the basis of filters
            If ReportFilters(0) = "ONE" Then
                ' ONE mode resolves the name in slot 2 with master type 6, then maps that code to
                ' its parent group code, which is what the parameter configuration is keyed on.
                Lcode = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6, 0))
            ElseIf ReportFilters(0) = "GROUP" Then
                ' GROUP mode resolves the group name in slot 1 directly with master type 5.
                Lcode = MasterData.MasterName2Code(ReportFilters(1), 5, 0)
            End If
            Dim master_itemgrp As New udtMasterItemGrp

            master_itemgrp = ItemGroupSrv.LoadItemGrpMaster(Lcode)
            ' A group whose ParameterConfigType is 0 is treated like no group at all: Lcode drops
            ' back to -1 before the configuration is loaded.
            If master_itemgrp.ParameterConfigType = 0 Then
                Lcode = -1
            End If
            ' ConfigPara supplies both SrNo, which sets how many parameter columns appear, and the
            ' captions ParaCaption1 to ParaCaption12 used in their headers.
            ConfigPara = Configuration.LoadConfigParameter(Lcode)

            ' SrNo N enables Para1 through ParaN. For example, SrNo = 3 gives Para1, Para2 and
            ' Para3, so three parameter columns appear when slot 10 is "Y". Any SrNo outside 1 to
            ' 12 leaves every flag False, and no parameter columns appear even if slot 10 is "Y".
            If ConfigPara.SrNo = 1 Then
                Para1 = True
            ElseIf ConfigPara.SrNo = 2 Then
                Para1 = True
                Para2 = True
            ElseIf ConfigPara.SrNo = 3 Then
                Para1 = True
                Para2 = True
                Para3 = True
            ElseIf ConfigPara.SrNo = 4 Then
                Para1 = True
                Para2 = True
                Para3 = True
                Para4 = True
            ElseIf ConfigPara.SrNo = 5 Then
                Para1 = True
                Para2 = True
                Para3 = True
                Para4 = True
                Para5 = True
            ElseIf ConfigPara.SrNo = 6 Then
                Para1 = True
                Para2 = True
                Para3 = True
                Para4 = True
                Para5 = True
                Para6 = True
            ElseIf ConfigPara.SrNo = 7 Then
                Para1 = True
                Para2 = True
                Para3 = True
                Para4 = True
                Para5 = True
                Para6 = True
                Para7 = True
            ElseIf ConfigPara.SrNo = 8 Then
                Para1 = True
                Para2 = True
                Para3 = True
                Para4 = True
                Para5 = True
                Para6 = True
                Para7 = True
                Para8 = True
            ElseIf ConfigPara.SrNo = 9 Then
                Para1 = True
                Para2 = True
                Para3 = True
                Para4 = True
                Para5 = True
                Para6 = True
                Para7 = True
                Para8 = True
                Para9 = True
            ElseIf ConfigPara.SrNo = 10 Then
                Para1 = True
                Para2 = True
                Para3 = True

                Para4 = True
                Para5 = True
                Para6 = True
                Para7 = True
                Para8 = True
                Para9 = True
                Para10 = True
            ElseIf ConfigPara.SrNo = 11 Then
                Para1 = True
                Para2 = True
                Para3 = True

                Para4 = True
                Para5 = True
                Para6 = True
                Para7 = True
                Para8 = True
                Para9 = True
                Para10 = True
                Para11 = True
            ElseIf ConfigPara.SrNo = 12 Then
                Para1 = True
                Para2 = True
                Para3 = True

                Para4 = True
                Para5 = True
                Para6 = True
                Para7 = True
                Para8 = True
                Para9 = True
                Para10 = True
                Para11 = True
                Para12 = True
            End If

            ' Column order fixes each cell index. Example with slots 7, 8, 9 and 10 all "Y" and
            ' SrNo = 2: 0 Date, 1 Ref No., 2 Party Name, 3 Item Details, 4 Material Centre, 5 P1,
            ' 6 P2, 7 Challan Qty., 8 Adj. Qty., 9 Pending Qty., 10 Unit, 11 Price, 12 Amount, 13
            ' to 16 the adjustment Date, Adj. By, Adj. Qty and Adj. Amt. Reordering these adds
            ' means reordering the row fill below to match.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Ref No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
            End If
            If ReportFilters(10) = "Y" Then

                If Para1 = True Then
                    MastList.Columns.Add("P1" & "(" & ConfigPara.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                End If
                If Para2 = True Then
                    MastList.Columns.Add("P2" & "(" & ConfigPara.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                End If
                If Para3 = True Then
                    MastList.Columns.Add("P3" & "(" & ConfigPara.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                End If
                If Para4 = True Then
                    MastList.Columns.Add("P4" & "(" & ConfigPara.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                End If
                If Para5 = True Then
                    MastList.Columns.Add("P5" & "(" & ConfigPara.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                End If
                If Para6 = True Then
                    MastList.Columns.Add("P6" & "(" & ConfigPara.ParaCaption6 & ")", 100, HorizontalAlignment.Left)
                End If
                If Para7 = True Then
                    MastList.Columns.Add("P7" & "(" & ConfigPara.ParaCaption7 & ")", 100, HorizontalAlignment.Left)
                End If
                If Para8 = True Then
                    MastList.Columns.Add("P8" & "(" & ConfigPara.ParaCaption8 & ")", 100, HorizontalAlignment.Left)
                End If
                If Para9 = True Then
                    MastList.Columns.Add("P9" & "(" & ConfigPara.ParaCaption9 & ")", 100, HorizontalAlignment.Left)
                End If
                If Para10 = True Then
                    MastList.Columns.Add("P10" & "(" & ConfigPara.ParaCaption10 & ")", 100, HorizontalAlignment.Left)
                End If
                If Para11 = True Then
                    MastList.Columns.Add("P11" & "(" & ConfigPara.ParaCaption11 & ")", 100, HorizontalAlignment.Left)
                End If
                If Para12 = True Then
                    MastList.Columns.Add("P12" & "(" & ConfigPara.ParaCaption12 & ")", 100, HorizontalAlignment.Left)
                End If


            End If


            ' The three quantity columns and Unit are always present, whatever the filters say.
            MastList.Columns.Add("Challan Qty. ", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Qty. ", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty. ", 100, HorizontalAlignment.Right)

            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
            If ReportFilters(8) = "Y" Then

                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)

            End If
            ' These four columns are written only by the adjustment detail rows added under each
            ' challan line; main rows stop filling cells before reaching them.
            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Adj. By", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Amt.", 100, HorizontalAlignment.Right)
            End If

            ' Both helpers run only after every column has been added, so they work on the final
            ' column set for this filter combination.
            Call SetLvwHdrText(MastList)

            MastList.View = View.Details
            MastList.GridLines = True
            ' Paired with EndUpdate at ReportExit, which every exit from this branch reaches,
            ' including an abort part-way through.
            MastList.BeginUpdate()
            MastList.FullRowSelect = True
            Call showHideColHdr("SaleChallan", MastList)

            ' Holds one row's cell texts and is reused for every row; its index is the column
            ' position advanced by srno.
            Dim Lvw(100) As String
            Dim Billno As Long = -1
            Dim bill_dgn As String = ""
            Dim bill_adjdoc As String = ""
            Dim doc_new As String = ""
            Dim Adjqty As Double = 0
            Dim adjamount As Double = 0
            Dim adjamt_new As Double = 0
            Dim p1 As String = ""
            Dim p2 As String = ""
            Dim p3 As String = ""
            Dim p4 As String = ""
            Dim p5 As String = ""
            Dim p6 As String = ""
            Dim p7 As String = ""
            Dim p8 As String = ""
            Dim p9 As String = ""
            Dim p10 As String = ""
            Dim p11 As String = ""
            Dim p12 As String = ""
            ' Column cursor for the row being built; it is reset to 0 at the start of each main
            ' and detail row.
            Dim srno As Integer = 0
            ' CATEGORY shows the name from slot 2 in the header, but the SQL below adds no party
            ' condition for it, the same as ALL.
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
            Lbl_Header4.Text = "Series Name : " & ReportFilters(3)

            ' When the company date type matches the constant, the raw filter dates go through
            ' funcConvertSystemDate. Otherwise they are parsed with CDate and shown as dd-MM-yyyy.
            If AppGlobals.Comp_CompanyDateType = Comp_CurrentAccDate Then
                Lbl_Header5.Text = "From : " & funcConvertSystemDate(ReportFilters(4)) & " To : " & funcConvertSystemDate(ReportFilters(5))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
            End If


            Dim tQString As String
            Dim rsChallan As Recordset


            ' The inner select lists challan reference rows and attaches correlated lookups to
            ' each one: series code, party name, GST and mobile fields, item, material centre,
            ' unit and per-reference sums. The outer select only wraps it so the grouped result
            ' can be ordered.
            tQString = " select * from(select dated,refcode,refno,duedate,itemcode,bincode,mccode,partycode,vchno,vchcode,vchtype,para1,para2,para3,para4,para5,para6,para7,para8,para9,para10,para11,para12,"

            tQString += " (select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"

            tQString += " (select name from master1 as m where m.code=vchitemref.partycode) as pname,"
            tQString += " (select t10 from master1 where code=vchitemref.partycode and mastertype=2) as GstNo,"
            tQString += " (select t18 from master1 where code=vchitemref.partycode and mastertype=2) as MobileNo,"

            ' Slot 6 is spliced in as a column name, so it must name a real master1 column for the
            ' item (master type 6).
            tQString += " (select " & ReportFilters(6) & " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname,"
            tQString += " (select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11)as mcname, "

            ' challnqty sums Mainqty of method 1 rows with voucher type 11 for the same item and
            ' reference number within the date range.
            tQString += " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype in(8) and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   "
            tQString += " and ip.refcode=vchitemref.refcode and ip.method=1  and ip.dated>=" & FormatField(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & FormatField(CDate(ReportFilters(5)), 0, False) & "  ) as challnqty, "

            ' adjqty sums Mainqty of method 2 rows for the same item and reference within the
            ' range, for any non-zero voucher type.
            tQString += " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(8) and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   "
            tQString += " and ip.refcode=vchitemref.refcode and ip.method=2  and ip.dated>=" & FormatField(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & FormatField(CDate(ReportFilters(5)), 0, False) & "  ) as adjqty, "

            ' pendingqty sums every rectype 8 row for the item and reference in the range, with no
            ' method or voucher type condition. This adds the method 1 and method 2 quantities
            ' together in a single total.
            tQString += " (select sum(Mainqty) from vchitemref as ip where  ip.rectype in(8) and ip.itemcode=vchitemref.itemcode  and ip.refcode=vchitemref.refcode "
            tQString += " and ip.dated>=" & FormatField(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & FormatField(CDate(ReportFilters(5)), 0, False) & " ) as pendingqty,"
            ' Unit is the name of the master whose code is stored in the item's v1 field.
            tQString += " (select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit ,"
            tQString += " (select sum(amount) from vchitemref as ip where ip.vchtype=0  and ip.rectype in(8) and ip.itemcode=vchitemref.itemcode   "
            tQString += " and ip.dated>=" & FormatField(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & FormatField(CDate(ReportFilters(5)), 0, False) & " ) as opamt ,"
            tQString += " (select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype in(8) and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0  "
            tQString += " and ip.refcode=vchitemref.refcode   and ip.dated>=" & FormatField(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & FormatField(CDate(ReportFilters(5)), 0, False) & " ) as amt ,"
            ' clamt sums the method 1 amounts for the item and reference; it becomes the Amount
            ' cell and the dividend for Price.
            tQString += " (select sum(amount)  from vchitemref as ip where  ip.rectype in(8) and ip.itemcode=vchitemref.itemcode and ip.method=1"
            tQString += " and ip.refcode=vchitemref.refcode  and ip.dated>=" & FormatField(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & FormatField(CDate(ReportFilters(5)), 0, False) & "  ) as clamt "
            ' Only method 1 rectype 8 rows dated inside the range become report lines, so each
            ' line starts from a challan entry and never from an adjustment.
            tQString += " from vchitemref where rectype in(8) and method=1 "
            tQString += " and dated>=" & FormatField(CDate(ReportFilters(4)), 0, False) & " and dated<=" & FormatField(CDate(ReportFilters(5)), 0, False) & "  "

            If ReportFilters(0) = "ALL" Then

            ElseIf ReportFilters(0) = "GROUP" Then

                ' The -1 is concatenated directly after whatever GetGroupChildCodes returns, so
                ' that text must end with a separator for the IN list to parse.
                tQString += " and partycode in (select code from master1 where mastertype=2 and parentgrp in (" & GetGroupChildCodes(ReportFilters(1), False) & "-1))"
            ElseIf ReportFilters(0) = "ONE" Then
                tQString += " and partycode in (select code from master1 where  mastertype=2 "
                ' Matches the account by name or alias. Doubling single quotes keeps a name such
                ' as O'Neil inside the SQL literal.
                tQString += " and (name='" & Replace(ReportFilters(2), "'", "''") & "' or "
                tQString += "alias='" & Replace(ReportFilters(2), "'", "''") & "') )"

            ElseIf ReportFilters(0) = "SELECTED" Then
                ' TempSelectedAccount is inserted as-is, so it must already be a comma-separated
                ' list of party codes.
                tQString += " and partycode in (" & AppGlobals.TempSelectedAccount & ")"

            End If

            ' The literal "--All Series--" means no series filter. Any other name is resolved with
            ' MasterSeriesName2Code and matched through tran1.seriescode.
            If ReportFilters(3) = "--All Series--" Then
            Else
                tQString += " and vchcode in(select vchcode from tran1 where tran1.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(3), 11) & ")  "
            End If

            ' Grouping on every listed column collapses identical reference rows into one line.
            ' Ordering by date, then voucher code, type and number keeps the lines of one voucher
            ' together.
            tQString += " group by itemcode,refcode,refno,vchcode,vchtype,vchno,duedate,dated,bincode,mccode,partycode,para1,para2,para3,para4,para5,para6,para7,para8,para9,para10,para11,para12) as v order by dated,vchcode,vchtype,vchno,refcode"

            rsChallan = New Recordset
            rsChallan = QueryExecutor.RunSqlQueryReturn(tQString, 1)

            tmpRecCnt = 1

            While (Not rsChallan.EOF)
                ' An abort between rows closes the recordset and jumps straight to ReportExit,
                ' skipping SetLvwFtrText, so footer totals gathered so far are not written to the
                ' list.
                If AppGlobals.reportAbort = True Then
                    rsChallan.Close()
                    GoTo ReportExit
                End If

                ' Example with 4 rows: the bar shows 25, 50, 75 and then 100, because the counter
                ' starts at 1 and is compared with RecordCount.
                PrgressBar.Value = ((tmpRecCnt / rsChallan.RecordCount) * 100)
                tmpRecCnt = tmpRecCnt + 1
                Lvw(0) = ""
                Lvw(1) = ""
                Lvw(2) = ""
                Lvw(3) = ""
                Lvw(4) = ""
                Lvw(5) = ""
                Lvw(6) = ""
                Lvw(7) = ""
                Lvw(8) = ""
                Lvw(9) = ""
                Lvw(10) = ""
                Lvw(11) = ""
                Lvw(12) = ""
                Lvw(13) = ""
                Lvw(14) = ""
                Lvw(15) = ""
                Lvw(16) = ""
                Lvw(17) = ""
                Lvw(18) = ""
                Lvw(19) = ""
                Lvw(20) = ""

                p1 = ""
                p2 = ""
                p3 = ""
                p4 = ""
                p5 = ""
                p6 = ""
                p7 = ""
                p8 = ""
                p9 = ""
                p10 = ""
                p11 = ""
                p12 = ""
                adjamount = 0
                srno = 0
                ' adjamount holds this line's adjqty sum here and stays 0 when the sum is null. It
                ' later decides which Tag shape the row gets; the detail loop reuses it for
                ' adjustment amounts.
                If Not (IsDBNull(rsChallan.Fields("adjqty").Value)) Then
                    adjamount = rsChallan.Fields("adjqty").Value
                End If
                ' The date cell has no null check, unlike the cells that follow it.
                Lvw(srno) = Format(rsChallan.Fields("dated").Value, "dd-MM-yyyy")
                srno = srno + 1
                If Not (IsDBNull(rsChallan.Fields("refno").Value)) Then
                    Lvw(srno) = Trim(rsChallan.Fields("refno").Value)
                End If
                srno = srno + 1
                If Not (IsDBNull(rsChallan.Fields("pname").Value)) Then
                    Lvw(srno) = (rsChallan.Fields("pname").Value)

                End If
                srno = srno + 1
                If Not (IsDBNull(rsChallan.Fields("Iname").Value)) Then
                    Lvw(srno) = (rsChallan.Fields("Iname").Value)
                End If

                srno = srno + 1

                If ReportFilters(7) = "Y" Then

                    If Not (IsDBNull(rsChallan.Fields("mcname").Value)) Then
                        Lvw(srno) = (rsChallan.Fields("mcname").Value)
                    End If
                    srno = srno + 1
                End If


                ' Each enabled parameter takes a cell even when its value is null, so the later
                ' columns keep their positions. Non-null codes are turned into display names with
                ' MasterParameterCode2Name.
                If ReportFilters(10) = "Y" Then
                    If Para1 = True Then
                        If Not (IsDBNull(rsChallan.Fields("Para1").Value)) Then
                            p1 = rsChallan.Fields("para1").Value
                        End If
                        If Not (IsDBNull(rsChallan.Fields("Para1").Value)) Then
                            Lvw(srno) = MasterData.MasterParameterCode2Name(rsChallan.Fields("para1").Value)
                        End If

                        srno = srno + 1
                    End If
                    If Para2 = True Then
                        If Not (IsDBNull(rsChallan.Fields("Para2").Value)) Then
                            p2 = (rsChallan.Fields("Para2").Value)
                        End If
                        If Not (IsDBNull(rsChallan.Fields("Para2").Value)) Then
                            Lvw(srno) = MasterData.MasterParameterCode2Name(rsChallan.Fields("Para2").Value)
                        End If
                        srno = srno + 1
                    End If
                    If Para3 = True Then
                        If Not (IsDBNull(rsChallan.Fields("Para3").Value)) Then
                            p3 = (rsChallan.Fields("Para3").Value)
                        End If

                        If Not (IsDBNull(rsChallan.Fields("Para3").Value)) Then
                            Lvw(srno) = MasterData.MasterParameterCode2Name(rsChallan.Fields("Para3").Value)
                        End If

                        srno = srno + 1
                    End If

                    If Para4 = True Then
                        If Not (IsDBNull(rsChallan.Fields("Para4").Value)) Then
                            p4 = (rsChallan.Fields("Para4").Value)
                        End If
                        If Not (IsDBNull(rsChallan.Fields("Para4").Value)) Then
                            Lvw(srno) = MasterData.MasterParameterCode2Name(rsChallan.Fields("Para4").Value)
                        End If

                        srno = srno + 1
                    End If

                    If Para5 = True Then
                        If Not (IsDBNull(rsChallan.Fields("Para5").Value)) Then
                            p5 = (rsChallan.Fields("Para5").Value)
                        End If
                        If Not (IsDBNull(rsChallan.Fields("Para5").Value)) Then
                            Lvw(srno) = MasterData.MasterParameterCode2Name(rsChallan.Fields("Para5").Value)
                        End If

                        srno = srno + 1
                    End If

                    If Para6 = True Then
                        If Not (IsDBNull(rsChallan.Fields("Para6").Value)) Then
                            p6 = (rsChallan.Fields("Para6").Value)
                        End If
                        If Not (IsDBNull(rsChallan.Fields("Para6").Value)) Then
                            Lvw(srno) = MasterData.MasterParameterCode2Name(rsChallan.Fields("Para6").Value)
                        End If

                        srno = srno + 1
                    End If

                    If Para7 = True Then
                        If Not (IsDBNull(rsChallan.Fields("Para7").Value)) Then
                            p7 = (rsChallan.Fields("Para7").Value)
                        End If
                        If Not (IsDBNull(rsChallan.Fields("Para7").Value)) Then
                            Lvw(srno) = MasterData.MasterParameterCode2Name(rsChallan.Fields("Para7").Value)
                        End If

                        srno = srno + 1
                    End If

                    If Para8 = True Then
                        If Not (IsDBNull(rsChallan.Fields("Para8").Value)) Then
                            p8 = (rsChallan.Fields("Para8").Value)
                        End If
                        If Not (IsDBNull(rsChallan.Fields("Para8").Value)) Then
                            Lvw(srno) = MasterData.MasterParameterCode2Name(rsChallan.Fields("Para8").Value)
                        End If

                        srno = srno + 1
                    End If

                    If Para9 = True Then
                        If Not (IsDBNull(rsChallan.Fields("Para9").Value)) Then
                            p9 = (rsChallan.Fields("Para9").Value)
                        End If
                        If Not (IsDBNull(rsChallan.Fields("Para9").Value)) Then
                            Lvw(srno) = MasterData.MasterParameterCode2Name(rsChallan.Fields("Para9").Value)
                        End If

                        srno = srno + 1
                    End If

                    If Para10 = True Then
                        If Not (IsDBNull(rsChallan.Fields("Para10").Value)) Then
                            p10 = (rsChallan.Fields("Para10").Value)
                        End If
                        If Not (IsDBNull(rsChallan.Fields("Para10").Value)) Then
                            Lvw(srno) = MasterData.MasterParameterCode2Name(rsChallan.Fields("Para10").Value)
                        End If

                        srno = srno + 1
                    End If

                    If Para11 = True Then
                        If Not (IsDBNull(rsChallan.Fields("Para11").Value)) Then
                            p11 = (rsChallan.Fields("Para11").Value)
                        End If
                        If Not (IsDBNull(rsChallan.Fields("Para11").Value)) Then
                            Lvw(srno) = MasterData.MasterParameterCode2Name(rsChallan.Fields("Para11").Value)
                        End If

                        srno = srno + 1
                    End If

                    If Para12 = True Then
                        If Not (IsDBNull(rsChallan.Fields("Para12").Value)) Then
                            p12 = (rsChallan.Fields("Para12").Value)
                        End If
                        If Not (IsDBNull(rsChallan.Fields("Para12").Value)) Then
                            Lvw(srno) = MasterData.MasterParameterCode2Name(rsChallan.Fields("Para12").Value)

                        End If

                        srno = srno + 1

                    End If

                End If


                ' Footer totals are kept as formatted strings indexed by column. A blank slot is
                ' seeded with 0, and the stored text is added to the new value and reformatted.
                ' Example: "12.00" plus a challnqty of 3 stores 15 formatted to
                ' CurrencyDecimalPlace.
                If (Not IsDBNull(rsChallan.Fields("challnqty").Value)) Then
                    Lvw(srno) = GetFormattedStringForNumbers(rsChallan.Fields("challnqty").Value, ResultantCurrRec.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(srno))) = 0 Then
                        Throw_Total_Footer(srno) = 0
                    End If
                    Throw_Total_Footer(srno) = GetFormattedStringForNumbers(Throw_Total_Footer(srno) + CDbl(rsChallan.Fields("challnqty").Value), ResultantCurrRec.CurrencyDecimalPlace)
                End If
                srno = srno + 1

                ' Always written, even when adjqty was null (it then shows 0). The sign is flipped
                ' for display and for the total, so an adjqty of -5 shows as 5.
                Lvw(srno) = GetFormattedStringForNumbers(adjamount * -1, ResultantCurrRec.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(srno))) = 0 Then
                    Throw_Total_Footer(srno) = 0
                End If
                Throw_Total_Footer(srno) = GetFormattedStringForNumbers(Throw_Total_Footer(srno) + (adjamount * -1), ResultantCurrRec.CurrencyDecimalPlace)

                srno = srno + 1

                ' A null pendingqty leaves the cell empty and adds nothing to its footer total,
                ' but the cursor still advances.
                If (Not IsDBNull(rsChallan.Fields("pendingqty").Value)) Then
                    Lvw(srno) = GetFormattedStringForNumbers(rsChallan.Fields("pendingqty").Value, ResultantCurrRec.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(srno))) = 0 Then
                        Throw_Total_Footer(srno) = 0
                    End If
                    Throw_Total_Footer(srno) = GetFormattedStringForNumbers(Throw_Total_Footer(srno) + CDbl(rsChallan.Fields("pendingqty").Value), ResultantCurrRec.CurrencyDecimalPlace)
                End If
                srno = srno + 1

                If Not (IsDBNull(rsChallan.Fields("unit").Value)) Then
                    Lvw(srno) = (rsChallan.Fields("unit").Value)
                End If
                srno = srno + 1
                If ReportFilters(8) = "Y" Then

                    ' Price is clamt divided by challnqty, computed only when both are present and
                    ' the quantity is non-zero, and it is not run through the number formatter.
                    ' Example: clamt 500 and challnqty 4 give 125.
                    If Not IsDBNull(rsChallan.Fields("clamt").Value) AndAlso Not IsDBNull(rsChallan.Fields("challnqty").Value) AndAlso CDbl(rsChallan.Fields("challnqty").Value) <> 0 Then
                        Lvw(srno) = rsChallan.Fields("clamt").Value / rsChallan.Fields("challnqty").Value
                    End If
                    srno = srno + 1

                    ' Amount is totalled in the footer in the same way as the quantity columns;
                    ' Price gets no footer total.
                    If (Not IsDBNull(rsChallan.Fields("clamt").Value)) Then
                        Lvw(srno) = GetFormattedStringForNumbers(rsChallan.Fields("clamt").Value, ResultantCurrRec.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(srno))) = 0 Then
                            Throw_Total_Footer(srno) = 0
                        End If
                        Throw_Total_Footer(srno) = GetFormattedStringForNumbers(Throw_Total_Footer(srno) + CDbl(rsChallan.Fields("clamt").Value), ResultantCurrRec.CurrencyDecimalPlace)
                    End If
                    srno = srno + 1
                End If

                ' Called with the finished row array before the ListViewItem is built from it, so
                ' any change the helper makes to Lvw shows up in this row.
                Call GetOrderWise_SubTotal(MastList, Lvw, rsChallan.Fields("Vchcode").Value, 1, 1, 1, 0)


                Dim lvm As New ListViewItem(Lvw)
                ' Two Tag shapes are used. Lines with a non-zero adjustment get a marker word
                ' followed by the party, material centre, filter values, item name and reference
                ' code, plus the first five parameter codes when slot 10 is not "N". Other lines
                ' get "vchcode;vchtype;series;". The first field tells the two shapes apart.
                If ReportFilters(10) = "N" Then
                    If adjamount <> 0 Then
                        lvm.Tag = "SaleChallandet" & ";" & rsChallan.Fields("pname").Value & ";" & "Y" & ";" & rsChallan.Fields("mcname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & rsChallan.Fields("Iname").Value & ";" & ReportFilters(8) & ";" & rsChallan.Fields("refcode").Value & ";"
                    Else
                        lvm.Tag = rsChallan.Fields("vchcode").Value & ";" & rsChallan.Fields("vchtype").Value & ";" & rsChallan.Fields("series").Value & ";"
                    End If
                Else
                    If adjamount <> 0 Then

                        lvm.Tag = "SaleChallanParadet" & ";" & rsChallan.Fields("pname").Value & ";" & "Y" & ";" & rsChallan.Fields("mcname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & rsChallan.Fields("iname").Value & ";" & ReportFilters(8) & ";" & rsChallan.Fields("refcode").Value & ";" & rsChallan.Fields("para1").Value & ";" & rsChallan.Fields("para2").Value & ";" & rsChallan.Fields("para3").Value & ";" & rsChallan.Fields("para4").Value & ";" & rsChallan.Fields("para5").Value & ";"

                    Else
                        lvm.Tag = rsChallan.Fields("vchcode").Value & ";" & rsChallan.Fields("vchtype").Value & ";" & rsChallan.Fields("series").Value & ";"
                    End If
                End If
                MastList.Items.Add(lvm)

                ' With slot 9 "Y", every adjustment against this line's reference is listed as its
                ' own row directly below the line.
                If ReportFilters(9) = "Y" Then
                    ' The reference code is concatenated unquoted, so it must be numeric. Unlike
                    ' adjqty in the main query, this lookup is not limited by item or date range.
                    Dim strgcode As String = "     select vchno as adjvchno,vchcode as adjvchcode,vchtype as adjvchtype,dated as adjdated,mainqty as adjqty,amount as adjamt,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series from vchitemref where method=2 and rectype=8 and refcode=" & rsChallan.Fields("refcode").Value & ""
                    Dim rssale As New Recordset
                    rssale = QueryExecutor.RunSqlQueryReturn(strgcode, 1)
                    While (Not rssale.EOF)
                        ' An abort here must close both recordsets, because the jump leaves the
                        ' outer loop as well.
                        If AppGlobals.reportAbort = True Then
                            rssale.Close()
                            rsChallan.Close()
                            GoTo ReportExit
                        End If
                        Lvw(0) = ""
                        Lvw(1) = ""
                        Lvw(2) = ""
                        Lvw(3) = ""
                        Lvw(4) = ""
                        Lvw(5) = ""
                        Lvw(6) = ""
                        Lvw(7) = ""
                        Lvw(8) = ""
                        Lvw(9) = ""
                        Lvw(10) = ""
                        Lvw(11) = ""
                        Lvw(12) = ""
                        Lvw(13) = ""
                        Lvw(14) = ""
                        Lvw(15) = ""
                        Lvw(16) = ""
                        Lvw(17) = ""
                        Lvw(18) = ""
                        Lvw(19) = ""
                        Lvw(20) = ""
                        Lvw(21) = ""
                        ' A detail row starts again from column 0, with every value from the
                        ' previous adjustment cleared.
                        srno = 0
                        bill_dgn = ""
                        bill_adjdoc = ""
                        doc_new = ""
                        Adjqty = 0
                        adjamount = 0
                        If Not (IsDBNull(rssale.Fields("adjdated").Value)) Then
                            bill_dgn = (rssale.Fields("adjdated").Value)
                        End If
                        If Not (IsDBNull(rssale.Fields("adjvchno").Value)) Then
                            bill_adjdoc = (rssale.Fields("adjvchno").Value)
                        End If
                        If Not (IsDBNull(rssale.Fields("adjvchtype").Value)) Then
                            doc_new = (rssale.Fields("adjvchtype").Value)
                        End If
                        If Not (IsDBNull(rssale.Fields("adjqty").Value)) Then

                            Adjqty = GetFormattedStringForNumbers(rssale.Fields("adjqty").Value, ResultantCurrRec.CurrencyDecimalPlace)

                        End If
                        If Not (IsDBNull(rssale.Fields("adjamt").Value)) Then
                            adjamount = rssale.Fields("adjamt").Value
                        End If
                        ' Blank cells are emitted under the same conditions, in the same order, as
                        ' the headers. Example: with the mapping shown at the column setup, cells
                        ' 0 to 12 stay blank and the adjustment values land in 13 to 16.
                        Lvw(srno) = ""
                        srno = srno + 1
                        Lvw(srno) = ""
                        srno = srno + 1
                        Lvw(srno) = ""
                        srno = srno + 1
                        Lvw(srno) = ""
                        srno = srno + 1
                        If ReportFilters(7) = "Y" Then
                            Lvw(srno) = ""
                            srno = srno + 1

                        End If
                        If ReportFilters(10) = "Y" Then
                            If Para1 = True Then
                                Lvw(srno) = ""
                                srno = srno + 1
                            End If
                            If Para2 = True Then
                                Lvw(srno) = ""

                                srno = srno + 1
                            End If

                            If Para3 = True Then
                                Lvw(srno) = ""
                                srno = srno + 1
                            End If

                            If Para4 = True Then
                                Lvw(srno) = ""
                                srno = srno + 1
                            End If


                            If Para5 = True Then
                                Lvw(srno) = ""
                                srno = srno + 1
                            End If


                            If Para6 = True Then
                                Lvw(srno) = ""
                                srno = srno + 1
                            End If

                            If Para7 = True Then
                                Lvw(srno) = ""
                                srno = srno + 1
                            End If

                            If Para8 = True Then
                                Lvw(srno) = ""
                                srno = srno + 1
                            End If

                            If Para9 = True Then
                                Lvw(srno) = ""
                                srno = srno + 1
                            End If

                            If Para10 = True Then
                                Lvw(srno) = ""
                                srno = srno + 1
                            End If

                            If Para11 = True Then
                                Lvw(srno) = ""
                                srno = srno + 1
                            End If

                            If Para12 = True Then
                                Lvw(srno) = ""

                                srno = srno + 1

                            End If

                        End If
                        Lvw(srno) = ""
                        srno = srno + 1
                        Lvw(srno) = ""
                        srno = srno + 1
                        Lvw(srno) = ""
                        srno = srno + 1
                        Lvw(srno) = ""
                        srno = srno + 1
                        If ReportFilters(8) = "Y" Then
                            Lvw(srno) = ""
                            srno = srno + 1
                            Lvw(srno) = ""
                            srno = srno + 1
                        End If

                        ' The adjustment date is copied as the raw value converted to text, not
                        ' reformatted to dd-MM-yyyy like the main row date.
                        Lvw(srno) = bill_dgn
                        srno = srno + 1
                        ' Adj. By is the trimmed voucher number, a slash, and the short name of
                        ' the voucher type from Vchtype2ShortName.
                        Lvw(srno) = Trim(bill_adjdoc) & "/" & MasterData.Vchtype2ShortName(doc_new)
                        srno = srno + 1
                        ' Adjqty is a Double filled from the formatter's string, so it is already
                        ' rounded to CurrencyDecimalPlace. Its sign is flipped just as on the main
                        ' row, and it is totalled under the detail Adj. Qty column.
                        Lvw(srno) = GetFormattedStringForNumbers(Adjqty * -1, ResultantCurrRec.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(srno))) = 0 Then
                            Throw_Total_Footer(srno) = 0
                        End If
                        Throw_Total_Footer(srno) = GetFormattedStringForNumbers(Throw_Total_Footer(srno) + (Adjqty * -1), ResultantCurrRec.CurrencyDecimalPlace)
                        srno = srno + 1

                        Lvw(srno) = GetFormattedStringForNumbers(adjamount * -1, ResultantCurrRec.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(srno))) = 0 Then
                            Throw_Total_Footer(srno) = 0
                        End If
                        Throw_Total_Footer(srno) = GetFormattedStringForNumbers(Throw_Total_Footer(srno) + (adjamount * -1), ResultantCurrRec.CurrencyDecimalPlace)

                        srno = srno + 1
                        ' The helper is called with the adjusting voucher's code, not the
                        ' challan's code.
                        Call GetOrderWise_SubTotal(MastList, Lvw, rssale.Fields("adjvchcode").Value, 1, 1, 1, 0)
                        lvm = New ListViewItem(Lvw)
                        MastList.Items.Add(lvm)
                        ' The Tag is set after the item has been added to the list. This still
                        ' takes effect, because lvm refers to the same item object.
                        lvm.Tag = rssale.Fields("adjvchcode").Value & ";" & rssale.Fields("adjvchtype").Value & ";" & rssale.Fields("series").Value & ";"
                        rssale.MoveNext()

                    End While
                    rssale.Close()

                End If



                rsChallan.MoveNext()
            End While
            rsChallan.Close()

            ' The helper's return value replaces the caller's footer array, because
            ' Throw_Total_Footer is ByRef.
            Throw_Total_Footer = SetLvwFtrText(MastList, Throw_Total_Footer)

        End If

ReportExit:
        ' Closes the BeginUpdate from the build path. On the stop path no BeginUpdate ran in this
        ' call.
        MastList.EndUpdate()
        AppGlobals.tmpentercnt = True
        ' reportAbort is left True on every exit. A later call's row loops would therefore stop at
        ' their first row unless the flag is cleared before that call.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
