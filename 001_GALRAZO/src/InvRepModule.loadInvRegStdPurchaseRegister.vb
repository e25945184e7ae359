Partial Public Class InvRepModule


    ''' <summary>
    ''' All arguments are ByRef, and ReportReload, Throw_Total_Footer and the header labels are
    ''' written back for the caller to see. ReportFilters is read by position: 0 is the item filter
    ''' mode, 1 to 4 hold the group, item or category name and the purchase-type mode and name, 5 is
    ''' the series, 6 and 7 are the inclusive date range, 8 is the item column to display, and 9 to
    ''' 18 are "Y" switches for extra columns, sub-rows and display behaviour, so the list needs at
    ''' least nineteen entries.
    ''' </summary>
    Sub loadInvRegStdPurchaseRegister(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Only QtyDecimal is taken from these settings, and it sets the decimal places for every
        ' quantity formatted below.
        Dim MainClass As ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        ' Filled only when a single series is chosen with optional fields on; its OptFld count and
        ' caption list drive the Chkopt flags and the Op headers.
        Dim OneWinOptionalFld As ConfigurationInfo.udtVoucherSeriesConfig
        Dim PrgCnt As Long
        Dim WhereStr As String
        Dim ParaRec As ADODB.Recordset
        Dim g() As String
        Dim i As Integer
        Dim ListItm1 As ListViewItem
        Dim ColNum As Integer

        ' These flags start False and are switched on only inside the optional-field block. When
        ' Item(16) is not "Y" they all stay False, so no option column, select expression or cell
        ' is produced.
        Dim Chkopt1, Chkopt2, Chkopt3, Chkopt4, Chkopt5, Chkopt6, Chkopt7, Chkopt8, Chkopt9, Chkopt10 As Boolean
        Dim Chkopt11, Chkopt12, Chkopt13, Chkopt14, Chkopt15, Chkopt16, Chkopt17, Chkopt18, Chkopt19, Chkopt20 As Boolean
        Dim Op1hd, Op2hd, Op3hd, Op4hd, Op5hd, Op6hd, Op7hd, Op8hd, Op9hd, Op10hd As String
        Dim Op11hd, Op12hd, Op13hd, Op14hd, Op15hd, Op16hd, Op17hd, Op18hd, Op19hd, Op20hd As String
        ' Declared for the whole procedure, so they keep their values from one line to the next
        ' and are reset only while a parameter configuration row is being read.
        Dim p1, p2, p3, p4, p5 As String

        ' When the refresh box is ticked and a reload is already flagged, nothing is rebuilt:
        ' control jumps straight to the shared cleanup and the list keeps its current contents.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo AfterReportShow
        End If

        ' The flag is raised before any work starts, so the caller sees it even if the build is
        ' later aborted, and the next call with RefreshReport ticked takes the early exit above.
        ReportReload = True
        LableHading.Text = "Purchase Register"

        ' Both items and columns are cleared because the column set depends on the filters and can
        ' differ from the previous run.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' The same call is made again after the second query is built, just before the header
        ' labels are overwritten with the filter text.
        ReportHeaderPart(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' The first query returns one row per distinct item code and srno pair, with the item's
        ' master1 name as pname, ordered by srno and then pname. Only pname is kept from it.
        WhereStr = "select * from (select mastercode1,srno,(select name from master1 where code=tran2.mastercode1) as pname"
        WhereStr = WhereStr & " from tran2 where trantype in (1,1001)   and vchtype=2 "
        ' Item(0) selects the item filter. ONE keeps the codes returned for the name in Item(2),
        ' GROUP keeps items whose parentgrp is among the codes for Item(1), SELECTED uses the raw
        ' list in AppGlobals.TempSelectedItem, CATEGORY links through mastercategory, and ALL adds
        ' nothing. Any other value also adds no item filter. In every mode, Item(3) = "ONE"
        ' further limits the result to vouchers whose tran1.v3 is among the codes for Item(4).
        If ReportFilters.Item(0) = "ONE" Then
            WhereStr = WhereStr & " and mastercode1 in (" & MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & ")"
            If ReportFilters.Item(3) = "ONE" Then
                WhereStr = WhereStr & " and vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters.Item(4), 14, 0) & "))"
            End If
        ElseIf ReportFilters.Item(0) = "ALL" Then
            WhereStr = WhereStr & " "
            If ReportFilters.Item(3) = "ONE" Then
                WhereStr = WhereStr & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters.Item(4), 14, 0) & "))"
            End If
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            WhereStr = WhereStr & " and mastercode1 in (select code from master1 as m where m.parentgrp in(" & MasterData.MasterName2Code(ReportFilters.Item(1), 5, 0) & ") and m.mastertype=6)"
            If ReportFilters.Item(3) = "ONE" Then
                WhereStr = WhereStr & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters.Item(4), 14, 0) & "))"
            End If
        ElseIf ReportFilters.Item(0) = "SELECTED" Then
            ' TempSelectedItem is placed inside IN (...) exactly as it stands, so it must already
            ' be a comma-separated list of item codes.
            WhereStr = WhereStr & " and mastercode1 in (" & AppGlobals.TempSelectedItem & ")"
            If ReportFilters.Item(3) = "ONE" Then
                WhereStr = WhereStr & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters.Item(4), 14, 0) & "))"
            End If
        ElseIf ReportFilters.Item(0) = "CATEGORY" Then
            WhereStr = WhereStr & " and mastercode1 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters.Item(2), 121, 0) & ")"
            If ReportFilters.Item(3) = "ONE" Then
                WhereStr = WhereStr & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters.Item(4), 14, 0) & "))"
            End If
        End If

        ' The series filter is skipped only for the exact text "--All Series--"; any other value
        ' becomes a seriescode equality through MasterSeriesName2Code.
        If ReportFilters.Item(5) = "--All Series--" Then
            WhereStr = WhereStr & ""
        Else
            WhereStr = WhereStr & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(5), 2) & "  "
        End If
        ' Both ends of the date range are inclusive and come from CDate on Items 6 and 7, so a
        ' string CDate cannot parse raises an error before any query runs.
        WhereStr = WhereStr & "  and dated >= " & SQLFormatDate(CDate(ReportFilters.Item(6)), 0, False) _
                & "  and dated <= " & SQLFormatDate(CDate(ReportFilters.Item(7)), 0, False) _
                & "  "
        ' Grouping makes each item and srno pair appear once, however many voucher lines carry it.
        WhereStr = WhereStr & " group by mastercode1,srno ) as v order by srno,pname"


        ParaRec = New ADODB.Recordset
        ParaRec = QueryExecutor.RunSqlQueryReturn(WhereStr, 1)
        ' VB array bounds are upper bounds, so a result of 3 rows gives mArr indices 0 to 3; the
        ' loop fills 0 to 2 and leaves the last slot as Nothing.
        Dim mArr(ParaRec.RecordCount) As String

        Dim iCnt As Integer = 0
        ' The loop counts up to RecordCount instead of testing EOF, so it depends on the recordset
        ' reporting a real row count.
        If ParaRec.RecordCount > 0 Then
            For iCnt = 0 To ParaRec.RecordCount - 1
                mArr(iCnt) = ParaRec.Fields("pname").Value
                ParaRec.MoveNext()
            Next
        End If

        ' The column order here fixes the index of every cell in g: Date 0, Vch No 1, Party Name 2
        ' and Item Name 3, then Location only when Item(9) is "Y", then Purchases Type, Quantity
        ' and Unit, then Price and Amount only when Item(10) is "Y". With both switches on,
        ' Quantity is at 6 and Amount at 9; with both off, Quantity is at 5 and Unit at 6.
        MastList.Columns.Add("Date", 150, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Party Name", 250, HorizontalAlignment.Left)
        MastList.Columns.Add("Item Name", 250, HorizontalAlignment.Left)
        If ReportFilters.Item(9) = "Y" Then MastList.Columns.Add("Location", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Purchases Type", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Quantity", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
        If ReportFilters.Item(10) = "Y" Then
            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If

        ' Optional-field columns exist only when Item(16) is "Y". For all series, every one of the
        ' twenty flags is switched on with the fixed headers Op1 to Op20, and no series
        ' configuration is read.
        If ReportFilters.Item(16) = "Y" Then
            If ReportFilters.Item(5) = "--All Series--" Then
                Chkopt1 = True
                Chkopt2 = True
                Chkopt3 = True
                Chkopt4 = True
                Chkopt5 = True
                Chkopt6 = True
                Chkopt7 = True
                Chkopt8 = True
                Chkopt9 = True
                Chkopt10 = True

                Chkopt11 = True
                Chkopt12 = True
                Chkopt13 = True
                Chkopt14 = True
                Chkopt15 = True
                Chkopt16 = True
                Chkopt17 = True
                Chkopt18 = True
                Chkopt19 = True
                Chkopt20 = True

                Op1hd = "Op1"
                Op2hd = "Op2"
                Op3hd = "Op3"
                Op4hd = "Op4"
                Op5hd = "Op5"
                Op6hd = "Op6"
                Op7hd = "Op7"
                Op8hd = "Op8"
                Op9hd = "Op9"
                Op10hd = "Op10"

                Op11hd = "Op11"
                Op12hd = "Op12"
                Op13hd = "Op13"
                Op14hd = "Op14"
                Op15hd = "Op15"
                Op16hd = "Op16"
                Op17hd = "Op17"
                Op18hd = "Op18"
                Op19hd = "Op19"
                Op20hd = "Op20"


            Else
                ' For a single series, the configuration's OptFld gives the count of optional
                ' fields: a value of N turns on flags 1 to N, so OptFld 3 enables Chkopt1 to
                ' Chkopt3 only. A value of 0, a negative value or anything above 20 matches no
                ' branch and leaves every flag off.
                OneWinOptionalFld = Configuration.LoadVoucherSeriesConfig(MasterData.MasterSeriesName2Code(ReportFilters.Item(5), 9), "OptionalWindow", 0)
                If OneWinOptionalFld.OptFld = 1 Then
                    Chkopt1 = True
                ElseIf OneWinOptionalFld.OptFld = 2 Then
                    Chkopt1 = True
                    Chkopt2 = True
                ElseIf OneWinOptionalFld.OptFld = 3 Then
                    Chkopt1 = True
                    Chkopt2 = True
                    Chkopt3 = True
                ElseIf OneWinOptionalFld.OptFld = 4 Then
                    Chkopt1 = True
                    Chkopt2 = True
                    Chkopt3 = True
                    Chkopt4 = True
                ElseIf OneWinOptionalFld.OptFld = 5 Then
                    Chkopt1 = True
                    Chkopt2 = True
                    Chkopt3 = True
                    Chkopt4 = True
                    Chkopt5 = True
                ElseIf OneWinOptionalFld.OptFld = 6 Then
                    Chkopt1 = True
                    Chkopt2 = True
                    Chkopt3 = True
                    Chkopt4 = True
                    Chkopt5 = True
                    Chkopt6 = True
                ElseIf OneWinOptionalFld.OptFld = 7 Then
                    Chkopt1 = True
                    Chkopt2 = True
                    Chkopt3 = True
                    Chkopt4 = True
                    Chkopt5 = True
                    Chkopt6 = True
                    Chkopt7 = True
                ElseIf OneWinOptionalFld.OptFld = 8 Then
                    Chkopt1 = True
                    Chkopt2 = True
                    Chkopt3 = True
                    Chkopt4 = True
                    Chkopt5 = True
                    Chkopt6 = True
                    Chkopt7 = True
                    Chkopt8 = True
                ElseIf OneWinOptionalFld.OptFld = 9 Then
                    Chkopt1 = True
                    Chkopt2 = True
                    Chkopt3 = True
                    Chkopt4 = True
                    Chkopt5 = True
                    Chkopt6 = True
                    Chkopt7 = True
                    Chkopt8 = True
                    Chkopt9 = True
                ElseIf OneWinOptionalFld.OptFld = 10 Then
                    Chkopt1 = True
                    Chkopt2 = True
                    Chkopt3 = True
                    Chkopt4 = True
                    Chkopt5 = True
                    Chkopt6 = True
                    Chkopt7 = True
                    Chkopt8 = True
                    Chkopt9 = True
                    Chkopt10 = True

                ElseIf OneWinOptionalFld.OptFld = 11 Then
                    Chkopt1 = True
                    Chkopt2 = True
                    Chkopt3 = True
                    Chkopt4 = True
                    Chkopt5 = True
                    Chkopt6 = True
                    Chkopt7 = True
                    Chkopt8 = True
                    Chkopt9 = True
                    Chkopt10 = True

                    Chkopt11 = True
                ElseIf OneWinOptionalFld.OptFld = 12 Then
                    Chkopt1 = True
                    Chkopt2 = True
                    Chkopt3 = True
                    Chkopt4 = True
                    Chkopt5 = True
                    Chkopt6 = True
                    Chkopt7 = True
                    Chkopt8 = True
                    Chkopt9 = True
                    Chkopt10 = True

                    Chkopt11 = True
                    Chkopt12 = True
                ElseIf OneWinOptionalFld.OptFld = 13 Then
                    Chkopt1 = True
                    Chkopt2 = True
                    Chkopt3 = True
                    Chkopt4 = True
                    Chkopt5 = True
                    Chkopt6 = True
                    Chkopt7 = True
                    Chkopt8 = True
                    Chkopt9 = True
                    Chkopt10 = True

                    Chkopt11 = True
                    Chkopt12 = True
                    Chkopt13 = True
                ElseIf OneWinOptionalFld.OptFld = 14 Then
                    Chkopt1 = True
                    Chkopt2 = True
                    Chkopt3 = True
                    Chkopt4 = True
                    Chkopt5 = True
                    Chkopt6 = True
                    Chkopt7 = True
                    Chkopt8 = True
                    Chkopt9 = True
                    Chkopt10 = True

                    Chkopt11 = True
                    Chkopt12 = True
                    Chkopt13 = True
                    Chkopt14 = True

                ElseIf OneWinOptionalFld.OptFld = 15 Then
                    Chkopt1 = True
                    Chkopt2 = True
                    Chkopt3 = True
                    Chkopt4 = True
                    Chkopt5 = True
                    Chkopt6 = True
                    Chkopt7 = True
                    Chkopt8 = True
                    Chkopt9 = True
                    Chkopt10 = True

                    Chkopt11 = True
                    Chkopt12 = True
                    Chkopt13 = True
                    Chkopt14 = True
                    Chkopt15 = True

                ElseIf OneWinOptionalFld.OptFld = 16 Then
                    Chkopt1 = True
                    Chkopt2 = True
                    Chkopt3 = True
                    Chkopt4 = True
                    Chkopt5 = True
                    Chkopt6 = True
                    Chkopt7 = True
                    Chkopt8 = True
                    Chkopt9 = True
                    Chkopt10 = True

                    Chkopt11 = True
                    Chkopt12 = True
                    Chkopt13 = True
                    Chkopt14 = True
                    Chkopt15 = True
                    Chkopt16 = True
                ElseIf OneWinOptionalFld.OptFld = 17 Then
                    Chkopt1 = True
                    Chkopt2 = True
                    Chkopt3 = True
                    Chkopt4 = True
                    Chkopt5 = True
                    Chkopt6 = True
                    Chkopt7 = True
                    Chkopt8 = True
                    Chkopt9 = True
                    Chkopt10 = True

                    Chkopt11 = True
                    Chkopt12 = True
                    Chkopt13 = True
                    Chkopt14 = True
                    Chkopt15 = True
                    Chkopt16 = True
                    Chkopt17 = True
                ElseIf OneWinOptionalFld.OptFld = 18 Then
                    Chkopt1 = True
                    Chkopt2 = True
                    Chkopt3 = True
                    Chkopt4 = True
                    Chkopt5 = True
                    Chkopt6 = True
                    Chkopt7 = True
                    Chkopt8 = True
                    Chkopt9 = True
                    Chkopt10 = True

                    Chkopt11 = True
                    Chkopt12 = True
                    Chkopt13 = True
                    Chkopt14 = True
                    Chkopt15 = True
                    Chkopt16 = True
                    Chkopt17 = True
                    Chkopt18 = True

                ElseIf OneWinOptionalFld.OptFld = 19 Then
                    Chkopt1 = True
                    Chkopt2 = True
                    Chkopt3 = True
                    Chkopt4 = True
                    Chkopt5 = True
                    Chkopt6 = True
                    Chkopt7 = True
                    Chkopt8 = True
                    Chkopt9 = True
                    Chkopt10 = True

                    Chkopt11 = True
                    Chkopt12 = True
                    Chkopt13 = True
                    Chkopt14 = True
                    Chkopt15 = True
                    Chkopt16 = True
                    Chkopt17 = True
                    Chkopt18 = True
                    Chkopt19 = True

                ElseIf OneWinOptionalFld.OptFld = 20 Then
                    Chkopt1 = True
                    Chkopt2 = True
                    Chkopt3 = True
                    Chkopt4 = True
                    Chkopt5 = True
                    Chkopt6 = True
                    Chkopt7 = True
                    Chkopt8 = True
                    Chkopt9 = True
                    Chkopt10 = True

                    Chkopt11 = True
                    Chkopt12 = True
                    Chkopt13 = True
                    Chkopt14 = True
                    Chkopt15 = True
                    Chkopt16 = True
                    Chkopt17 = True
                    Chkopt18 = True
                    Chkopt19 = True
                    Chkopt20 = True

                End If

                ' Captions are read from udtMasterOptionalFld by zero-based position, so flag N
                ' reads entry N-1, and the list must hold at least OptFld entries.
                If Chkopt1 = True Then
                    Op1hd = OneWinOptionalFld.udtMasterOptionalFld(0).Caption
                End If
                If Chkopt2 = True Then
                    Op2hd = OneWinOptionalFld.udtMasterOptionalFld(1).Caption
                End If
                If Chkopt3 = True Then
                    Op3hd = OneWinOptionalFld.udtMasterOptionalFld(2).Caption
                End If
                If Chkopt4 = True Then
                    Op4hd = OneWinOptionalFld.udtMasterOptionalFld(3).Caption
                End If
                If Chkopt5 = True Then
                    Op5hd = OneWinOptionalFld.udtMasterOptionalFld(4).Caption
                End If
                If Chkopt6 = True Then
                    Op6hd = OneWinOptionalFld.udtMasterOptionalFld(5).Caption
                End If
                If Chkopt7 = True Then
                    Op7hd = OneWinOptionalFld.udtMasterOptionalFld(6).Caption
                End If
                If Chkopt8 = True Then
                    Op8hd = OneWinOptionalFld.udtMasterOptionalFld(7).Caption
                End If
                If Chkopt9 = True Then
                    Op9hd = OneWinOptionalFld.udtMasterOptionalFld(8).Caption
                End If
                If Chkopt10 = True Then
                    Op10hd = OneWinOptionalFld.udtMasterOptionalFld(9).Caption
                End If

                If Chkopt11 = True Then
                    Op11hd = OneWinOptionalFld.udtMasterOptionalFld(10).Caption
                End If
                If Chkopt12 = True Then
                    Op12hd = OneWinOptionalFld.udtMasterOptionalFld(11).Caption
                End If
                If Chkopt13 = True Then
                    Op13hd = OneWinOptionalFld.udtMasterOptionalFld(12).Caption
                End If
                If Chkopt14 = True Then
                    Op14hd = OneWinOptionalFld.udtMasterOptionalFld(13).Caption
                End If
                If Chkopt15 = True Then
                    Op15hd = OneWinOptionalFld.udtMasterOptionalFld(14).Caption
                End If
                If Chkopt16 = True Then
                    Op16hd = OneWinOptionalFld.udtMasterOptionalFld(15).Caption
                End If
                If Chkopt17 = True Then
                    Op17hd = OneWinOptionalFld.udtMasterOptionalFld(16).Caption
                End If
                If Chkopt18 = True Then
                    Op18hd = OneWinOptionalFld.udtMasterOptionalFld(17).Caption
                End If
                If Chkopt19 = True Then
                    Op19hd = OneWinOptionalFld.udtMasterOptionalFld(18).Caption
                End If
                If Chkopt20 = True Then
                    Op20hd = OneWinOptionalFld.udtMasterOptionalFld(19).Caption
                End If

            End If

            ' Option columns are appended in flag order and only for flags that are on. With
            ' OptFld 3, the three option columns follow directly after Unit or Amount, which is
            ' the same order the row loop uses when filling cells.
            If Chkopt1 = True Then
                MastList.Columns.Add(Op1hd, 100, HorizontalAlignment.Left)
            End If
            If Chkopt2 = True Then
                MastList.Columns.Add(Op2hd, 100, HorizontalAlignment.Left)
            End If
            If Chkopt3 = True Then
                MastList.Columns.Add(Op3hd, 100, HorizontalAlignment.Left)
            End If
            If Chkopt4 = True Then
                MastList.Columns.Add(Op4hd, 100, HorizontalAlignment.Left)
            End If
            If Chkopt5 = True Then
                MastList.Columns.Add(Op5hd, 100, HorizontalAlignment.Left)
            End If
            If Chkopt6 = True Then
                MastList.Columns.Add(Op6hd, 100, HorizontalAlignment.Left)
            End If
            If Chkopt7 = True Then
                MastList.Columns.Add(Op7hd, 100, HorizontalAlignment.Left)
            End If
            If Chkopt8 = True Then
                MastList.Columns.Add(Op8hd, 100, HorizontalAlignment.Left)
            End If
            If Chkopt9 = True Then
                MastList.Columns.Add(Op9hd, 100, HorizontalAlignment.Left)
            End If
            If Chkopt10 = True Then
                MastList.Columns.Add(Op10hd, 100, HorizontalAlignment.Left)
            End If

            If Chkopt11 = True Then
                MastList.Columns.Add(Op11hd, 100, HorizontalAlignment.Left)
            End If
            If Chkopt12 = True Then
                MastList.Columns.Add(Op12hd, 100, HorizontalAlignment.Left)
            End If
            If Chkopt13 = True Then
                MastList.Columns.Add(Op13hd, 100, HorizontalAlignment.Left)
            End If
            If Chkopt14 = True Then
                MastList.Columns.Add(Op14hd, 100, HorizontalAlignment.Left)
            End If
            If Chkopt15 = True Then
                MastList.Columns.Add(Op15hd, 100, HorizontalAlignment.Left)
            End If
            If Chkopt16 = True Then
                MastList.Columns.Add(Op16hd, 100, HorizontalAlignment.Left)
            End If
            If Chkopt17 = True Then
                MastList.Columns.Add(Op17hd, 100, HorizontalAlignment.Left)
            End If
            If Chkopt18 = True Then
                MastList.Columns.Add(Op18hd, 100, HorizontalAlignment.Left)
            End If
            If Chkopt19 = True Then
                MastList.Columns.Add(Op19hd, 100, HorizontalAlignment.Left)
            End If
            If Chkopt20 = True Then
                MastList.Columns.Add(Op20hd, 100, HorizontalAlignment.Left)
            End If


        End If

        ' The three bill columns always come last, after any option columns, and the bill sub-rows
        ' below compute their position by the same count.
        If ReportFilters.Item(15) = "Y" Then
            MastList.Columns.Add("Purchase Bill Date", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Purchase Bill No.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Desc. Of Goods", 100, HorizontalAlignment.Right)
        End If

        ' Details view is needed for the column headers and subitems added above to be shown as a
        ' grid with full-row selection.
        ListViewNumericCol(MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ListViewAlignment("InvRegStdPurchaseRegister", MastList)


        ' g holds 51 cells, indices 0 to 50. The widest possible row needs 33 cells: four fixed,
        ' Location, three middle columns, Price and Amount, twenty option columns and three bill
        ' columns, so at most indices 0 to 32 are used.
        ReDim g(50)
        ColNum = 0
        ' As long as no voucher code equals -999999, the first row always prints its date, voucher
        ' number and party. The value changes only when Item(18) is "Y"; otherwise it stays at
        ' -999999 and every row repeats those three cells.
        Dim LastVchcode As Double = -999999
        ' The second query yields one row per grouped voucher line, each with summed qty and amt.
        ' Correlated subqueries supply the account name from tran1.v1, the item text from the
        ' column chosen in Item(8), mcname from mastercode2 (shown under Location), the unit from
        ' v4, the purchase type from tran1.v3 and the approval value from tran1.v40.
        WhereStr = "select dated,vchcode,vchno,mastercode1,mastercode2,sum(v145) as qty,sum(v151) as amt,seriescode,srno,(select name from master1 where code in(select v1 from tran1 as t where t.vchcode=tran2.vchcode)) as AccountName"
        ' The Item(8) value is used as a column name, so it goes through QuoteColumnName first.
        ' The unit subquery also requires the master row to have mastertype 8 and yields Null
        ' otherwise.
        WhereStr = WhereStr & ",(select " & QuoteColumnName(ReportFilters.Item(8)) & " from master1 where code=tran2.mastercode1) as IName,(select name from master1 where code=tran2.mastercode2) as mcname,(select name from master1 as m where m.code=tran2.v4 and m.mastertype=8) as unit "
        WhereStr = WhereStr & ",(select t.v3 from tran1 as t where t.vchcode=tran2.vchcode) as SalePurType"
        WhereStr = WhereStr & ",(select v40 from tran1 where vchcode = tran2.vchcode and seriescode = tran2.seriescode) as vchaproval"
        ' An opfN expression is selected only when ChkoptN is on, and the row loop reads opfN only
        ' under the same test. Reading a field that was never selected raises an error, so the two
        ' lists must change together.
        If Chkopt1 = True Then
            WhereStr = WhereStr & ",(select op1 from vchotherinfo where vchcode=tran2.vchcode) as opf1"
        End If
        If Chkopt2 = True Then
            WhereStr = WhereStr & ",(select op2 from vchotherinfo where vchcode=tran2.vchcode) as opf2"
        End If
        If Chkopt3 = True Then
            WhereStr = WhereStr & ",(select op3 from vchotherinfo where vchcode=tran2.vchcode) as opf3"
        End If
        If Chkopt4 = True Then
            WhereStr = WhereStr & ",(select op4 from vchotherinfo where vchcode=tran2.vchcode) as opf4"
        End If
        If Chkopt5 = True Then
            WhereStr = WhereStr & ",(select op5 from vchotherinfo where vchcode=tran2.vchcode) as opf5"
        End If
        If Chkopt6 = True Then
            WhereStr = WhereStr & ",(select op6 from vchotherinfo where vchcode=tran2.vchcode) as opf6"
        End If
        If Chkopt7 = True Then
            WhereStr = WhereStr & ",(select op7 from vchotherinfo where vchcode=tran2.vchcode) as opf7"
        End If
        If Chkopt8 = True Then
            WhereStr = WhereStr & ",(select op8 from vchotherinfo where vchcode=tran2.vchcode) as opf8"
        End If
        If Chkopt9 = True Then
            WhereStr = WhereStr & ",(select op9 from vchotherinfo where vchcode=tran2.vchcode) as opf9"
        End If
        If Chkopt10 = True Then
            WhereStr = WhereStr & ",(select op10 from vchotherinfo where vchcode=tran2.vchcode) as opf10"
        End If

        If Chkopt11 = True Then
            WhereStr = WhereStr & ",(select op11 from vchotherinfo where vchcode=tran2.vchcode) as opf11"
        End If
        If Chkopt12 = True Then
            WhereStr = WhereStr & ",(select op12 from vchotherinfo where vchcode=tran2.vchcode) as opf12"
        End If
        If Chkopt13 = True Then
            WhereStr = WhereStr & ",(select op13 from vchotherinfo where vchcode=tran2.vchcode) as opf13"
        End If
        If Chkopt14 = True Then
            WhereStr = WhereStr & ",(select op14 from vchotherinfo where vchcode=tran2.vchcode) as opf14"
        End If
        If Chkopt15 = True Then
            WhereStr = WhereStr & ",(select op15 from vchotherinfo where vchcode=tran2.vchcode) as opf15"
        End If
        If Chkopt16 = True Then
            WhereStr = WhereStr & ",(select op16 from vchotherinfo where vchcode=tran2.vchcode) as opf16"
        End If
        If Chkopt17 = True Then
            WhereStr = WhereStr & ",(select op17 from vchotherinfo where vchcode=tran2.vchcode) as opf17"
        End If
        If Chkopt18 = True Then
            WhereStr = WhereStr & ",(select op18 from vchotherinfo where vchcode=tran2.vchcode) as opf18"
        End If
        If Chkopt19 = True Then
            WhereStr = WhereStr & ",(select op19 from vchotherinfo where vchcode=tran2.vchcode) as opf19"
        End If
        If Chkopt20 = True Then
            WhereStr = WhereStr & ",(select op20 from vchotherinfo where vchcode=tran2.vchcode) as opf20"
        End If

        ' This WHERE clause repeats the first query's filters clause for clause: item mode,
        ' purchase type, series and date range.
        WhereStr = WhereStr & " from tran2 where trantype in (1,1001)    and vchtype=2 "
        If ReportFilters.Item(0) = "ONE" Then
            WhereStr = WhereStr & " and mastercode1 in (" & MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & ")"
            If ReportFilters.Item(3) = "ONE" Then
                WhereStr = WhereStr & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters.Item(4), 14, 0) & "))"
            End If
        ElseIf ReportFilters.Item(0) = "ALL" Then
            WhereStr = WhereStr & " "
            If ReportFilters.Item(3) = "ONE" Then
                WhereStr = WhereStr & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters.Item(4), 14, 0) & "))"
            End If
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            WhereStr = WhereStr & " and mastercode1 in (select code from master1 as m where m.parentgrp in(" & MasterData.MasterName2Code(ReportFilters.Item(1), 5, 0) & ") and m.mastertype=6)"
            If ReportFilters.Item(3) = "ONE" Then
                WhereStr = WhereStr & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters.Item(4), 14, 0) & "))"
            End If
        ElseIf ReportFilters.Item(0) = "SELECTED" Then
            WhereStr = WhereStr & " and mastercode1 in (" & AppGlobals.TempSelectedItem & ")"
            If ReportFilters.Item(3) = "ONE" Then
                WhereStr = WhereStr & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters.Item(4), 14, 0) & "))"
            End If
        ElseIf ReportFilters.Item(0) = "CATEGORY" Then
            WhereStr = WhereStr & " and mastercode1 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters.Item(2), 121, 0) & ")"
            If ReportFilters.Item(3) = "ONE" Then
                WhereStr = WhereStr & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters.Item(4), 14, 0) & "))"
            End If
        End If

        If ReportFilters.Item(5) = "--All Series--" Then
            WhereStr = WhereStr & ""
        Else
            WhereStr = WhereStr & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(5), 2) & "  "
        End If
        WhereStr = WhereStr & "   and dated >= " & SQLFormatDate(CDate(ReportFilters.Item(6)), 0, False) _
                & "  and dated <= " & SQLFormatDate(CDate(ReportFilters.Item(7)), 0, False) _
                & "  "
        ' Grouping includes v4 and srno, so the same item on two lines of one voucher, or in two
        ' units, stays as separate rows.
        WhereStr = WhereStr & "    group by dated,vchcode,vchno,mastercode1,seriescode ,mastercode2,v4,srno "

        ' Ordering by dated, vchno and vchcode keeps the lines of one voucher next to each other,
        ' which the LastVchcode comparison relies on to blank repeated header cells.
        WhereStr = WhereStr & " order by dated,vchno,vchcode"


        ReportHeaderPart(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' The header lines echo the filters in words. An Item(0) value outside the five modes
        ' leaves Lbl_Header2 as ReportHeaderPart left it.
        If ReportFilters.Item(0) = "ONE" Then
            Lbl_Header2.Text = "Item Name : " & ReportFilters.Item(2)
        ElseIf ReportFilters.Item(0) = "ALL" Then
            Lbl_Header2.Text = "Item Name   : All"
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            Lbl_Header2.Text = "Item Group : " & ReportFilters.Item(1)
        ElseIf ReportFilters.Item(0) = "SELECTED" Then
            Lbl_Header2.Text = "Item Name   : Selected"
        ElseIf ReportFilters.Item(0) = "CATEGORY" Then
            Lbl_Header2.Text = "Item Category  : " & ReportFilters.Item(2)
        End If
        If ReportFilters.Item(3) = "ONE" Then
            Lbl_Header3.Text = "Purchases Type : " & ReportFilters.Item(4)
        Else
            Lbl_Header3.Text = "Purchases Type : " & "All"
        End If
        Lbl_Header4.Text = "Series Name : " & ReportFilters.Item(5)
        ' With the English date type, both dates go through EnglishDate; otherwise they are shown
        ' as a two-digit day, a two-digit month and a four-digit year, separated by hyphens.
        If AppGlobals.Comp_CompanyDateType = EngDateFormat Then
            Lbl_Header5.Text = "From : " & EnglishDate(ReportFilters.Item(6)) & " To : " & EnglishDate(ReportFilters.Item(7))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(7)), "dd-MM-yyyy")
        End If


        ParaRec = New ADODB.Recordset
        ParaRec = QueryExecutor.RunSqlQueryReturn(WhereStr, 1)
        ' PrgCnt starts at 1 so that the bar reaches 100 on the last row: with 4 rows the values
        ' are 25, 50, 75 and 100.
        PrgCnt = 1
        ' Repainting is suspended while rows are added; the matching EndUpdate is at the cleanup
        ' label, which every exit from the loop passes through.
        MastList.BeginUpdate()
        Do While Not ParaRec.EOF
            ' The abort flag is checked once per line and again for each bill row. Jumping out
            ' here also skips the footer totals.
            If AppGlobals.reportAbort = True Then GoTo AfterReportShow
            PrgressBar.Value = CInt(PrgCnt / ParaRec.RecordCount * 100)
            PrgCnt = PrgCnt + 1

            ' Only cells that have a column are reset; cells beyond Columns.Count keep whatever an
            ' earlier row left in them.
            For i = 0 To MastList.Columns.Count - 1
                g(i) = ""
            Next

            ' When LastVchcode tracking is on and this line belongs to the same voucher as the
            ' previous one, the date, voucher number and party stay blank, so a multi-line voucher
            ' shows them only once.
            If LastVchcode <> ParaRec.Fields("vchcode").Value Then
                If AppGlobals.Comp_CompanyDateType = EngDateFormat Then
                    g(0) = EnglishDate(ParaRec.Fields("dated").Value)
                Else
                    g(0) = Format(ParaRec.Fields("dated").Value, "dd-MM-yyyy")
                End If
                g(1) = Trim(ParaRec.Fields("vchno").Value)
                g(2) = ParaRec.Fields("AccountName").Value
            End If

            ' Item Name is always cell 3 and is filled on every row, including the continuation
            ' lines of a voucher.
            g(3) = ParaRec.Fields("Iname").Value

            ColNum = 4
            If ReportFilters.Item(9) = "Y" Then
                ' mcname goes into the Location cell only when that column exists; otherwise
                ' Purchases Type takes cell 4.
                g(ColNum) = ParaRec.Fields("mcname").Value
                ColNum = ColNum + 1
            End If
            ' A voucher without a purchase type shows three underscores. The cell still takes a
            ' column, so later indices do not shift.
            If IsDBNull(ParaRec.Fields("SalePurType").Value) Then
                g(ColNum) = "___"
                ColNum = ColNum + 1
            Else
                g(ColNum) = MasterData.MasterCode2Name(ParaRec.Fields("SalePurType").Value)
                ColNum = ColNum + 1
            End If

            ' Each footer total sits at the same index as its column. It is kept as a formatted
            ' string: a blank is reset to 0, the value is converted with CDbl, increased and
            ' formatted again. For example, an empty footer followed by quantities 2.5 and 1.5
            ' gives 2.5 and then 4, at QtyDecimal places. The caller's array must be long enough
            ' for the highest index used.
            g(ColNum) = FormatQtyNumber(ParaRec.Fields("qty").Value, MainClass.QtyDecimal)
            If Len(Trim(Throw_Total_Footer(ColNum))) = 0 Then Throw_Total_Footer(ColNum) = 0
            Throw_Total_Footer(ColNum) = FormatIndianNumber(CDbl(Throw_Total_Footer(ColNum)) + CDbl(ParaRec.Fields("qty").Value), MainClass.QtyDecimal)
            ColNum = ColNum + 1

            ' Unit comes from the v4 lookup and is not totalled.
            g(ColNum) = ParaRec.Fields("unit").Value
            ColNum = ColNum + 1

            If ReportFilters.Item(10) = "Y" Then
                ' Unit price is amt divided by qty and is left blank when qty is 0; amt 500 over
                ' qty 4 shows 125. Its footer adds each row's unit price and skips zero-quantity
                ' rows.
                If ParaRec.Fields("qty").Value <> 0 Then g(ColNum) = FormatIndianNumber((ParaRec.Fields("amt").Value / ParaRec.Fields("qty").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(ColNum))) = 0 Then Throw_Total_Footer(ColNum) = 0
                If ParaRec.Fields("qty").Value <> 0 Then Throw_Total_Footer(ColNum) = FormatIndianNumber(CDbl(Throw_Total_Footer(ColNum)) + CDbl(ParaRec.Fields("amt").Value / ParaRec.Fields("qty").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                ColNum = ColNum + 1

                ' The amount total grows by each row's amt, formatted to the currency decimal
                ' places.
                g(ColNum) = FormatIndianNumber(ParaRec.Fields("amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(ColNum))) = 0 Then Throw_Total_Footer(ColNum) = 0
                Throw_Total_Footer(ColNum) = FormatIndianNumber(CDbl(Throw_Total_Footer(ColNum)) + CDbl(ParaRec.Fields("amt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                ColNum = ColNum + 1
            End If

            ' Each enabled option cell shows the name for its stored code, or stays blank when the
            ' value is Null. ColNum advances either way, so later option columns keep their
            ' places.
            If Chkopt1 = True Then
                If IsDBNull(ParaRec.Fields("opf1").Value) = False Then
                    g(ColNum) = MasterData.MasterOptFldCode2Name(ParaRec.Fields("opf1").Value)
                End If
                ColNum = ColNum + 1
            End If
            If Chkopt2 = True Then
                If IsDBNull(ParaRec.Fields("opf2").Value) = False Then
                    g(ColNum) = MasterData.MasterOptFldCode2Name(ParaRec.Fields("opf2").Value)
                End If
                ColNum = ColNum + 1
            End If
            If Chkopt3 = True Then
                If IsDBNull(ParaRec.Fields("opf3").Value) = False Then
                    g(ColNum) = MasterData.MasterOptFldCode2Name(ParaRec.Fields("opf3").Value)
                End If
                ColNum = ColNum + 1
            End If
            If Chkopt4 = True Then
                If IsDBNull(ParaRec.Fields("opf4").Value) = False Then
                    g(ColNum) = MasterData.MasterOptFldCode2Name(ParaRec.Fields("opf4").Value)
                End If
                ColNum = ColNum + 1
            End If
            If Chkopt5 = True Then
                If IsDBNull(ParaRec.Fields("opf5").Value) = False Then
                    g(ColNum) = MasterData.MasterOptFldCode2Name(ParaRec.Fields("opf5").Value)
                End If
                ColNum = ColNum + 1
            End If
            If Chkopt6 = True Then
                If IsDBNull(ParaRec.Fields("opf6").Value) = False Then
                    g(ColNum) = MasterData.MasterOptFldCode2Name(ParaRec.Fields("opf6").Value)
                End If
                ColNum = ColNum + 1
            End If

            If Chkopt7 = True Then
                If IsDBNull(ParaRec.Fields("opf7").Value) = False Then
                    g(ColNum) = MasterData.MasterOptFldCode2Name(ParaRec.Fields("opf7").Value)
                End If
                ColNum = ColNum + 1
            End If
            If Chkopt8 = True Then
                If IsDBNull(ParaRec.Fields("opf8").Value) = False Then
                    g(ColNum) = MasterData.MasterOptFldCode2Name(ParaRec.Fields("opf8").Value)
                End If
                ColNum = ColNum + 1
            End If
            If Chkopt9 = True Then
                If IsDBNull(ParaRec.Fields("opf9").Value) = False Then
                    g(ColNum) = MasterData.MasterOptFldCode2Name(ParaRec.Fields("opf9").Value)
                End If
                ColNum = ColNum + 1
            End If
            If Chkopt10 = True Then
                If IsDBNull(ParaRec.Fields("opf10").Value) = False Then
                    g(ColNum) = MasterData.MasterOptFldCode2Name(ParaRec.Fields("opf10").Value)
                End If
                ColNum = ColNum + 1
            End If

            If Chkopt11 = True Then
                If IsDBNull(ParaRec.Fields("opf11").Value) = False Then
                    g(ColNum) = MasterData.MasterOptFldCode2Name(ParaRec.Fields("opf11").Value)
                End If
                ColNum = ColNum + 1
            End If
            If Chkopt12 = True Then
                If IsDBNull(ParaRec.Fields("opf12").Value) = False Then
                    g(ColNum) = MasterData.MasterOptFldCode2Name(ParaRec.Fields("opf12").Value)
                End If
                ColNum = ColNum + 1
            End If
            If Chkopt13 = True Then
                If IsDBNull(ParaRec.Fields("opf13").Value) = False Then
                    g(ColNum) = MasterData.MasterOptFldCode2Name(ParaRec.Fields("opf13").Value)
                End If
                ColNum = ColNum + 1
            End If
            If Chkopt14 = True Then
                If IsDBNull(ParaRec.Fields("opf14").Value) = False Then
                    g(ColNum) = MasterData.MasterOptFldCode2Name(ParaRec.Fields("opf14").Value)
                End If
                ColNum = ColNum + 1
            End If

            If Chkopt15 = True Then
                If IsDBNull(ParaRec.Fields("opf15").Value) = False Then
                    g(ColNum) = MasterData.MasterOptFldCode2Name(ParaRec.Fields("opf15").Value)
                End If
                ColNum = ColNum + 1
            End If
            If Chkopt16 = True Then
                If IsDBNull(ParaRec.Fields("opf16").Value) = False Then
                    g(ColNum) = MasterData.MasterOptFldCode2Name(ParaRec.Fields("opf16").Value)
                End If
                ColNum = ColNum + 1
            End If
            If Chkopt17 = True Then
                If IsDBNull(ParaRec.Fields("opf17").Value) = False Then
                    g(ColNum) = MasterData.MasterOptFldCode2Name(ParaRec.Fields("opf17").Value)
                End If
                ColNum = ColNum + 1
            End If
            If Chkopt18 = True Then
                If IsDBNull(ParaRec.Fields("opf18").Value) = False Then
                    g(ColNum) = MasterData.MasterOptFldCode2Name(ParaRec.Fields("opf18").Value)
                End If
                ColNum = ColNum + 1
            End If

            If Chkopt19 = True Then
                If IsDBNull(ParaRec.Fields("opf19").Value) = False Then
                    g(ColNum) = MasterData.MasterOptFldCode2Name(ParaRec.Fields("opf19").Value)
                End If
                ColNum = ColNum + 1
            End If
            If Chkopt20 = True Then
                If IsDBNull(ParaRec.Fields("opf20").Value) = False Then
                    g(ColNum) = MasterData.MasterOptFldCode2Name(ParaRec.Fields("opf20").Value)
                End If
                ColNum = ColNum + 1
            End If

            ' With Item(17) set to "Y", lines whose tran1.v40 is 0 are drawn in maroon, and all
            ' other main rows keep the default colour. Every main row gets a Tag of voucher code,
            ' series code and a trailing semicolon, such as "120;3;". AddBlankSpaceListRow is
            ' called with the voucher code before the row is added.
            If ReportFilters.Item(17) = "Y" Then
                If ParaRec.Fields("vchaproval").Value = 0 Then
                    AddBlankSpaceListRow(MastList, g, ParaRec.Fields("Vchcode").Value, 1, 1, 1, 0)
                    ' The ListViewItem takes g as its text cells: cell 0 becomes the item text and
                    ' the rest become subitems.
                    ListItm1 = New ListViewItem(g)
                    ListItm1.Tag = ParaRec.Fields("Vchcode").Value & ";" & ParaRec.Fields("seriescode").Value & ";"
                    ListItm1.ForeColor = Color.Maroon
                    MastList.Items.Add(ListItm1)
                Else
                    AddBlankSpaceListRow(MastList, g, ParaRec.Fields("Vchcode").Value, 1, 1, 1, 0)
                    ListItm1 = New ListViewItem(g)
                    ListItm1.Tag = ParaRec.Fields("Vchcode").Value & ";" & ParaRec.Fields("seriescode").Value & ";"
                    MastList.Items.Add(ListItm1)
                End If
            Else
                AddBlankSpaceListRow(MastList, g, ParaRec.Fields("Vchcode").Value, 1, 1, 1, 0)
                ListItm1 = New ListViewItem(g)
                ListItm1.Tag = ParaRec.Fields("Vchcode").Value & ";" & ParaRec.Fields("seriescode").Value & ";"
                MastList.Items.Add(ListItm1)
            End If

            ' Serial sub-rows list the item's itemserialnumer entries for this voucher under the
            ' line. A green title row is added only when at least one entry exists. Then each
            ' entry whose vchtype is not 0 becomes a chocolate row, packed into the Item Name
            ' cell, holding the serial number, its quantity and, when prices are shown, v3 at two
            ' decimals.
            If ReportFilters.Item(11) = "Y" Then
                Dim MyBatchRecSet As ADODB.Recordset
                Dim BatchSqlStr As String

                BatchSqlStr = "select serialno,vchtype,mainqty,v3 from itemserialnumer where itemcode=" & ParaRec.Fields("mastercode1").Value & " and vchtype=" & 2 & " and vchcode=" & ParaRec.Fields("vchcode").Value & ""
                MyBatchRecSet = New ADODB.Recordset
                MyBatchRecSet = QueryExecutor.RunSqlQueryReturn(BatchSqlStr, 1)


                If MyBatchRecSet.RecordCount > 0 Then
                    g(0) = ""
                    g(1) = ""
                    g(2) = ""
                    g(3) = "***** serial no. wise details *****"
                    ' The remaining cells after Item Name are blanked by walking ColNum with the
                    ' same Location and price switches used to build the columns.
                    ColNum = 4
                    If ReportFilters.Item(9) = "Y" Then
                        g(ColNum) = ""
                        ColNum = ColNum + 1
                    End If
                    g(ColNum) = " "
                    ColNum = ColNum + 1
                    g(ColNum) = ""
                    ColNum = ColNum + 1
                    g(ColNum) = ""
                    ColNum = ColNum + 1
                    If ReportFilters.Item(10) = "Y" Then
                        g(ColNum) = ""
                        ColNum = ColNum + 1
                        g(ColNum) = ""
                        ColNum = ColNum + 1
                    End If

                    AddBlankSpaceListRow(MastList, g, ParaRec.Fields("Vchcode").Value, 1, 1, 1, 0)
                    ListItm1 = New ListViewItem(g)
                    ListItm1.ForeColor = Color.Green
                    MastList.Items.Add(ListItm1)
                End If

                ' Entries are matched by item code and voucher code only, so the same list appears
                ' under every line of that voucher that carries the item.
                Do While Not MyBatchRecSet.EOF
                    If MyBatchRecSet.Fields("vchtype").Value <> 0 Then

                        g(0) = ""
                        g(1) = ""
                        g(2) = ""
                        If MyBatchRecSet.Fields("mainqty").Value >= 0 Then
                            If ReportFilters.Item(10) = "Y" Then
                                g(3) = MyBatchRecSet.Fields("serialno").Value & " " & Space(5) & " " & FormatQtyNumber(MyBatchRecSet.Fields("mainqty").Value, MainClass.QtyDecimal) & " " & Space(5) & " " & FormatIndianNumber(MyBatchRecSet.Fields("v3").Value, 2)
                            Else
                                g(3) = MyBatchRecSet.Fields("serialno").Value & " " & Space(5) & " " & FormatQtyNumber(MyBatchRecSet.Fields("mainqty").Value, MainClass.QtyDecimal)
                            End If
                        Else
                            If ReportFilters.Item(10) = "Y" Then
                                g(3) = MyBatchRecSet.Fields("serialno").Value & " " & Space(5) & " " & FormatQtyNumber(MyBatchRecSet.Fields("mainqty").Value, MainClass.QtyDecimal) & " " & Space(5) & " " & FormatIndianNumber(MyBatchRecSet.Fields("v3").Value, 2)
                            Else
                                g(3) = MyBatchRecSet.Fields("serialno").Value & " " & Space(5) & " " & FormatQtyNumber(MyBatchRecSet.Fields("mainqty").Value, MainClass.QtyDecimal)
                            End If
                        End If

                        ColNum = 4
                        If ReportFilters.Item(9) = "Y" Then
                            g(ColNum) = ""
                            ColNum = ColNum + 1
                        End If
                        g(ColNum) = " "
                        ColNum = ColNum + 1
                        g(ColNum) = ""
                        ColNum = ColNum + 1
                        g(ColNum) = ""
                        ColNum = ColNum + 1
                        If ReportFilters.Item(10) = "Y" Then
                            g(ColNum) = ""
                            ColNum = ColNum + 1
                            g(ColNum) = ""
                            ColNum = ColNum + 1
                        End If

                        AddBlankSpaceListRow(MastList, g, ParaRec.Fields("Vchcode").Value, 1, 1, 1, 0)
                        ListItm1 = New ListViewItem(g)
                        ListItm1.ForeColor = Color.Chocolate
                        MastList.Items.Add(ListItm1)
                    End If

                    MyBatchRecSet.MoveNext()
                Loop

            End If

            If ReportFilters.Item(12) = "Y" Then
                Dim MyBatchRecSet As ADODB.Recordset
                Dim BatchSqlStr As String

                ' Batch sub-rows match the batch table's mastercode1 to the line's mastercode2,
                ' and its mastercode2 to the line's item code. They also match the voucher, the
                ' line's srno and the report date range, so each line lists only its own batches.
                BatchSqlStr = "select batchno,vchtype,mainqty,v3 from batchdetails where mastercode1=" & ParaRec.Fields("mastercode2").Value & " and mastercode2=" & ParaRec.Fields("mastercode1").Value & " and vchtype=" & 2 & " and vchcode=" & ParaRec.Fields("vchcode").Value & "  and itemsrno = " & ParaRec.Fields("srno").Value
                BatchSqlStr = BatchSqlStr & "  and dated >= " & SQLFormatDate(CDate(ReportFilters.Item(6)), 0, False) _
                & "  and dated <= " & SQLFormatDate(CDate(ReportFilters.Item(7)), 0, False) _
                & "  "
                MyBatchRecSet = New ADODB.Recordset
                MyBatchRecSet = QueryExecutor.RunSqlQueryReturn(BatchSqlStr, 1)


                If MyBatchRecSet.RecordCount > 0 Then
                    g(0) = ""
                    g(1) = ""
                    g(2) = ""
                    g(3) = "***** Batch wise details *****"
                    ColNum = 4
                    If ReportFilters.Item(9) = "Y" Then
                        g(ColNum) = ""
                        ColNum = ColNum + 1
                    End If
                    g(ColNum) = " "
                    ColNum = ColNum + 1
                    g(ColNum) = ""
                    ColNum = ColNum + 1
                    g(ColNum) = ""
                    ColNum = ColNum + 1
                    If ReportFilters.Item(10) = "Y" Then
                        g(ColNum) = ""
                        ColNum = ColNum + 1
                        g(ColNum) = ""
                        ColNum = ColNum + 1
                    End If

                    AddBlankSpaceListRow(MastList, g, ParaRec.Fields("Vchcode").Value, 1, 1, 1, 0)
                    ListItm1 = New ListViewItem(g)
                    ListItm1.ForeColor = Color.Green
                    MastList.Items.Add(ListItm1)
                End If

                ' Unlike the serial list, every batch entry becomes a row, with no vchtype test.
                Do While Not MyBatchRecSet.EOF

                    g(0) = ""
                    g(1) = ""
                    g(2) = ""
                    ' The quantity keeps its sign in these rows, unlike the parameter rows below,
                    ' which drop it.
                    If MyBatchRecSet.Fields("mainqty").Value >= 0 Then
                        If ReportFilters.Item(10) = "Y" Then
                            g(3) = MyBatchRecSet.Fields("batchno").Value & " " & Space(5) & " " & FormatQtyNumber(MyBatchRecSet.Fields("mainqty").Value, MainClass.QtyDecimal) & " " & Space(5) & " " & FormatIndianNumber(MyBatchRecSet.Fields("v3").Value, 2)
                        Else
                            g(3) = MyBatchRecSet.Fields("batchno").Value & " " & Space(5) & " " & FormatQtyNumber(MyBatchRecSet.Fields("mainqty").Value, MainClass.QtyDecimal)
                        End If
                    Else
                        If ReportFilters.Item(10) = "Y" Then
                            g(3) = MyBatchRecSet.Fields("batchno").Value & " " & Space(5) & " " & FormatQtyNumber(MyBatchRecSet.Fields("mainqty").Value, MainClass.QtyDecimal) & " " & Space(5) & " " & FormatIndianNumber(MyBatchRecSet.Fields("v3").Value, 2)
                        Else
                            g(3) = MyBatchRecSet.Fields("batchno").Value & " " & Space(5) & " " & FormatQtyNumber(MyBatchRecSet.Fields("mainqty").Value, MainClass.QtyDecimal)
                        End If
                    End If

                    ColNum = 4
                    If ReportFilters.Item(9) = "Y" Then
                        g(ColNum) = ""
                        ColNum = ColNum + 1
                    End If
                    g(ColNum) = " "
                    ColNum = ColNum + 1
                    g(ColNum) = ""
                    ColNum = ColNum + 1
                    g(ColNum) = ""
                    ColNum = ColNum + 1
                    If ReportFilters.Item(10) = "Y" Then
                        g(ColNum) = ""
                        ColNum = ColNum + 1
                        g(ColNum) = ""
                        ColNum = ColNum + 1
                    End If

                    AddBlankSpaceListRow(MastList, g, ParaRec.Fields("Vchcode").Value, 1, 1, 1, 0)
                    ListItm1 = New ListViewItem(g)
                    ListItm1.ForeColor = Color.Chocolate
                    MastList.Items.Add(ListItm1)

                    MyBatchRecSet.MoveNext()
                Loop

            End If

            ' Parameter sub-rows take their layout from parameterconfig. The row for itemgrpcode
            ' -1 is used when the item's group has ParameterConfigType 0; otherwise the row for
            ' the item's own parent group is used.
            If ReportFilters.Item(13) = "Y" Then
                Dim ObjRecordSet As ADODB.Recordset
                Dim SqlStr As String
                If MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(ParaRec.Fields("mastercode1").Value)).ParameterConfigType = 0 Then
                    SqlStr = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                Else
                    SqlStr = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & ParaRec.Fields("mastercode1").Value & ")"
                End If

                ObjRecordSet = New ADODB.Recordset
                ObjRecordSet = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)

                Dim NofPara As Integer = 0
                ' If several configuration rows match, the last one read supplies the names. If
                ' none match, NofPara stays 0 and the header and detail rows below get no
                ' parameter cells.
                Do While Not ObjRecordSet.EOF
                    p1 = ""
                    p2 = ""
                    p3 = ""
                    p4 = ""
                    p5 = ""
                    NofPara = ObjRecordSet.Fields("numberofparameter").Value
                    If IsDBNull(ObjRecordSet.Fields("p1").Value) = False Then p1 = ObjRecordSet.Fields("p1").Value
                    If IsDBNull(ObjRecordSet.Fields("p2").Value) = False Then p2 = ObjRecordSet.Fields("p2").Value
                    If IsDBNull(ObjRecordSet.Fields("p3").Value) = False Then p3 = ObjRecordSet.Fields("p3").Value
                    If IsDBNull(ObjRecordSet.Fields("p4").Value) = False Then p4 = ObjRecordSet.Fields("p4").Value
                    If IsDBNull(ObjRecordSet.Fields("p5").Value) = False Then p5 = ObjRecordSet.Fields("p5").Value
                    ObjRecordSet.MoveNext()
                Loop

                ' All 51 cells are cleared and the title is placed in column 2. The green title
                ' row is added without the AddBlankSpaceListRow call the other rows get, and it
                ' appears even when the item has no parameter entries.
                g(0) = ""
                g(1) = ""
                g(2) = ""
                g(3) = ""
                g(4) = ""
                g(5) = ""
                g(6) = ""
                g(7) = ""
                g(8) = ""
                g(9) = ""
                g(10) = ""
                g(11) = ""
                g(12) = ""
                g(13) = ""
                g(14) = ""
                g(15) = ""
                g(16) = ""
                For i = 17 To UBound(g)
                    g(i) = ""
                Next
                g(2) = "***** Parameter wise details *****"
                ListItm1 = New ListViewItem(g)
                ListItm1.ForeColor = Color.Green
                MastList.Items.Add(ListItm1)
                g(0) = ""
                g(1) = ""
                g(2) = ""
                g(3) = ""
                g(4) = ""
                g(5) = ""
                g(6) = ""
                g(7) = ""
                g(8) = ""
                g(9) = ""
                g(10) = ""
                g(11) = ""
                g(12) = ""
                g(13) = ""
                g(14) = ""
                g(15) = ""
                g(16) = ""
                ' The header names each parameter and then places Qty and Unit right after the
                ' last one. For example, two parameters give names in cells 1 and 2, Qty in 3 and
                ' Unit in 4. Only with five parameters does the run start at cell 0, ending with
                ' Unit in cell 6.
                If NofPara = 1 Then
                    g(1) = p1
                    g(2) = "Qty"
                    g(3) = "Unit"
                ElseIf NofPara = 2 Then
                    g(1) = p1
                    g(2) = p2
                    g(3) = "Qty"
                    g(4) = "Unit"
                ElseIf NofPara = 3 Then
                    g(1) = p1
                    g(2) = p2
                    g(3) = p3
                    g(4) = "Qty"
                    g(5) = "Unit"
                ElseIf NofPara = 4 Then
                    g(1) = p1
                    g(2) = p2
                    g(3) = p3
                    g(4) = p4
                    g(5) = "Qty"
                    g(6) = "Unit"
                ElseIf NofPara = 5 Then
                    g(0) = p1
                    g(1) = p2
                    g(2) = p3
                    g(3) = p4
                    g(4) = p5
                    g(5) = "Qty"
                    g(6) = "Unit"
                End If
                AddBlankSpaceListRow(MastList, g, ParaRec.Fields("Vchcode").Value, 1, 1, 1, 0)
                ListItm1 = New ListViewItem(g)
                ListItm1.ForeColor = Color.Blue
                MastList.Items.Add(ListItm1)

                Dim MyBatchRecSet As ADODB.Recordset
                Dim BatchSqlStr As String

                ' Detail entries are looked up by item, line srno, voucher and the report date
                ' range. munit is the name of the master that the item's own v1 points to.
                BatchSqlStr = "Select para1,para2,para3,para4,para5, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & ParaRec.Fields("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & ParaRec.Fields("mastercode1").Value & ""
                BatchSqlStr = BatchSqlStr & " and itemsrno=" & ParaRec.Fields("srno").Value & " and vchcode=" & ParaRec.Fields("Vchcode").Value _
                & " and vchtype=" & 2 & " "
                BatchSqlStr = BatchSqlStr & "  and dated >= " & SQLFormatDate(CDate(ReportFilters.Item(6)), 0, False) _
                & "  and dated <= " & SQLFormatDate(CDate(ReportFilters.Item(7)), 0, False) _
                & "  "
                MyBatchRecSet = New ADODB.Recordset
                MyBatchRecSet = QueryExecutor.RunSqlQueryReturn(BatchSqlStr, 1)
                If MyBatchRecSet.RecordCount > 0 Then
                    Do While Not MyBatchRecSet.EOF
                        ' Each entry fills the same cells as the header layout, with parameter
                        ' codes turned into names. A negative mainqty is shown without its sign,
                        ' so -3 displays as 3.
                        If NofPara = 1 Then
                            g(1) = MasterData.MasterParameterCode2Name(MyBatchRecSet.Fields("para1").Value)
                            g(2) = FormatQtyNumber(MyBatchRecSet.Fields("mainqty").Value, MainClass.QtyDecimal)
                            If MyBatchRecSet.Fields("mainqty").Value < 0 Then g(2) = FormatQtyNumber(MyBatchRecSet.Fields("mainqty").Value * -1, MainClass.QtyDecimal)
                            g(3) = MyBatchRecSet.Fields("munit").Value
                        ElseIf NofPara = 2 Then
                            g(1) = MasterData.MasterParameterCode2Name(MyBatchRecSet.Fields("para1").Value)
                            g(2) = MasterData.MasterParameterCode2Name(MyBatchRecSet.Fields("para2").Value)
                            g(3) = FormatQtyNumber(MyBatchRecSet.Fields("mainqty").Value, MainClass.QtyDecimal)
                            If MyBatchRecSet.Fields("mainqty").Value < 0 Then g(3) = FormatQtyNumber(MyBatchRecSet.Fields("mainqty").Value * -1, MainClass.QtyDecimal)
                            g(4) = MyBatchRecSet.Fields("munit").Value
                        ElseIf NofPara = 3 Then
                            g(1) = MasterData.MasterParameterCode2Name(MyBatchRecSet.Fields("para1").Value)
                            g(2) = MasterData.MasterParameterCode2Name(MyBatchRecSet.Fields("para2").Value)
                            g(3) = MasterData.MasterParameterCode2Name(MyBatchRecSet.Fields("para3").Value)
                            g(4) = FormatQtyNumber(MyBatchRecSet.Fields("mainqty").Value, MainClass.QtyDecimal)
                            If MyBatchRecSet.Fields("mainqty").Value < 0 Then g(4) = FormatQtyNumber(MyBatchRecSet.Fields("mainqty").Value * -1, MainClass.QtyDecimal)
                            g(5) = MyBatchRecSet.Fields("munit").Value
                        ElseIf NofPara = 4 Then
                            g(1) = MasterData.MasterParameterCode2Name(MyBatchRecSet.Fields("para1").Value)
                            g(2) = MasterData.MasterParameterCode2Name(MyBatchRecSet.Fields("para2").Value)
                            g(3) = MasterData.MasterParameterCode2Name(MyBatchRecSet.Fields("para3").Value)
                            g(4) = MasterData.MasterParameterCode2Name(MyBatchRecSet.Fields("para4").Value)
                            g(5) = FormatQtyNumber(MyBatchRecSet.Fields("mainqty").Value, MainClass.QtyDecimal)
                            If MyBatchRecSet.Fields("mainqty").Value < 0 Then g(5) = FormatQtyNumber(MyBatchRecSet.Fields("mainqty").Value * -1, MainClass.QtyDecimal)
                            g(6) = MyBatchRecSet.Fields("munit").Value
                        ElseIf NofPara = 5 Then
                            g(0) = MasterData.MasterParameterCode2Name(MyBatchRecSet.Fields("para1").Value)
                            g(1) = MasterData.MasterParameterCode2Name(MyBatchRecSet.Fields("para2").Value)
                            g(2) = MasterData.MasterParameterCode2Name(MyBatchRecSet.Fields("para3").Value)
                            g(3) = MasterData.MasterParameterCode2Name(MyBatchRecSet.Fields("para4").Value)
                            g(4) = MasterData.MasterParameterCode2Name(MyBatchRecSet.Fields("para5").Value)
                            g(5) = FormatQtyNumber(MyBatchRecSet.Fields("mainqty").Value, MainClass.QtyDecimal)
                            If MyBatchRecSet.Fields("mainqty").Value < 0 Then g(5) = FormatQtyNumber(MyBatchRecSet.Fields("mainqty").Value * -1, MainClass.QtyDecimal)
                            g(6) = MyBatchRecSet.Fields("munit").Value
                        End If
                        AddBlankSpaceListRow(MastList, g, ParaRec.Fields("Vchcode").Value, 1, 1, 1, 0)
                        ListItm1 = New ListViewItem(g)
                        ListItm1.ForeColor = Color.Chocolate
                        MastList.Items.Add(ListItm1)
                        MyBatchRecSet.MoveNext()
                    Loop
                End If

            End If

            ' MRP sub-rows follow the serial pattern, but each entry's MRP is prefixed with "MRP:"
            ' and entries are limited to the report date range.
            If ReportFilters.Item(14) = "Y" Then
                Dim MyBatchRecSet As ADODB.Recordset
                Dim BatchSqlStr As String

                BatchSqlStr = "select mrp,vchtype,mainqty,v3 from itemmrpwisedetails where itemcode=" & ParaRec.Fields("mastercode1").Value & " and vchtype=" & 2 & " and vchcode=" & ParaRec.Fields("vchcode").Value & " "
                BatchSqlStr = BatchSqlStr & "  and dated >= " & SQLFormatDate(CDate(ReportFilters.Item(6)), 0, False) _
                & "  and dated <= " & SQLFormatDate(CDate(ReportFilters.Item(7)), 0, False) _
                & "  "
                MyBatchRecSet = New ADODB.Recordset
                MyBatchRecSet = QueryExecutor.RunSqlQueryReturn(BatchSqlStr, 1)


                ' As with the serial and batch blocks, the title row is green and the entries are
                ' chocolate, which sets the sub-rows apart from the main rows.
                If MyBatchRecSet.RecordCount > 0 Then
                    g(0) = ""
                    g(1) = ""
                    g(2) = ""
                    g(3) = "***** MRP wise details *****"
                    ColNum = 4
                    If ReportFilters.Item(9) = "Y" Then
                        g(ColNum) = ""
                        ColNum = ColNum + 1
                    End If
                    g(ColNum) = " "
                    ColNum = ColNum + 1
                    g(ColNum) = ""
                    ColNum = ColNum + 1
                    g(ColNum) = ""
                    ColNum = ColNum + 1
                    If ReportFilters.Item(10) = "Y" Then
                        g(ColNum) = ""
                        ColNum = ColNum + 1
                        g(ColNum) = ""
                        ColNum = ColNum + 1
                    End If

                    AddBlankSpaceListRow(MastList, g, ParaRec.Fields("Vchcode").Value, 1, 1, 1, 0)
                    ListItm1 = New ListViewItem(g)
                    ListItm1.ForeColor = Color.Green
                    MastList.Items.Add(ListItm1)
                End If

                Do While Not MyBatchRecSet.EOF
                    If MyBatchRecSet.Fields("vchtype").Value <> 0 Then

                        g(0) = ""
                        g(1) = ""
                        g(2) = ""
                        If MyBatchRecSet.Fields("mainqty").Value >= 0 Then
                            If ReportFilters.Item(10) = "Y" Then
                                g(3) = "MRP:" & MyBatchRecSet.Fields("mrp").Value & " " & Space(5) & " " & FormatQtyNumber(MyBatchRecSet.Fields("mainqty").Value, MainClass.QtyDecimal) & " " & Space(5) & " " & FormatIndianNumber(MyBatchRecSet.Fields("v3").Value, 2)
                            Else
                                g(3) = "MRP:" & MyBatchRecSet.Fields("mrp").Value & " " & Space(5) & " " & FormatQtyNumber(MyBatchRecSet.Fields("mainqty").Value, MainClass.QtyDecimal)
                            End If
                        Else
                            If ReportFilters.Item(10) = "Y" Then
                                g(3) = "MRP:" & MyBatchRecSet.Fields("mrp").Value & " " & Space(5) & " " & FormatQtyNumber(MyBatchRecSet.Fields("mainqty").Value, MainClass.QtyDecimal) & " " & Space(5) & " " & FormatIndianNumber(MyBatchRecSet.Fields("v3").Value, 2)
                            Else
                                g(3) = "MRP:" & MyBatchRecSet.Fields("mrp").Value & " " & Space(5) & " " & FormatQtyNumber(MyBatchRecSet.Fields("mainqty").Value, MainClass.QtyDecimal)
                            End If
                        End If

                        ColNum = 4
                        If ReportFilters.Item(9) = "Y" Then
                            g(ColNum) = ""
                            ColNum = ColNum + 1
                        End If
                        g(ColNum) = " "
                        ColNum = ColNum + 1
                        g(ColNum) = ""
                        ColNum = ColNum + 1
                        g(ColNum) = ""
                        ColNum = ColNum + 1
                        If ReportFilters.Item(10) = "Y" Then
                            g(ColNum) = ""
                            ColNum = ColNum + 1
                            g(ColNum) = ""
                            ColNum = ColNum + 1
                        End If

                        AddBlankSpaceListRow(MastList, g, ParaRec.Fields("Vchcode").Value, 1, 1, 1, 0)
                        ListItm1 = New ListViewItem(g)
                        ListItm1.ForeColor = Color.Chocolate
                        MastList.Items.Add(ListItm1)
                    End If

                    MyBatchRecSet.MoveNext()
                Loop

            End If

            ' Bill sub-rows take the bill date, bill number and description from the tran1 rows
            ' for this voucher within the date range, and write them into the last three columns.
            ' The query runs for every line, so a voucher with several lines repeats its bill row
            ' under each one.
            If ReportFilters.Item(15) = "Y" Then
                ColNum = 0

                Dim BillSqlStr As String
                Dim MyBillRecptRecSet As ADODB.Recordset
                BillSqlStr = "select PurcBillNo,PurcBillDate,PurcDesofGoods from Tran1 " _
                            & " where vchtype=" & 2 & " and vchcode=" & ParaRec.Fields("vchcode").Value & ""
                BillSqlStr = BillSqlStr & "  and dated >= " & SQLFormatDate(CDate(ReportFilters.Item(6)), 0, False) _
                & "  and dated <= " & SQLFormatDate(CDate(ReportFilters.Item(7)), 0, False) _
                & "  "
                MyBillRecptRecSet = New ADODB.Recordset
                MyBillRecptRecSet = QueryExecutor.RunSqlQueryReturn(BillSqlStr, 1)
                Do While Not MyBillRecptRecSet.EOF
                    If AppGlobals.reportAbort = True Then GoTo AfterReportShow
                    ' ColNum is rebuilt from the same switches that built the columns, to reach
                    ' the first bill column.
                    ColNum = 0


                    g(ColNum) = ""
                    ColNum = ColNum + 1
                    g(ColNum) = ""
                    ColNum = ColNum + 1
                    g(ColNum) = ""
                    ColNum = ColNum + 1
                    g(ColNum) = ""
                    ColNum = ColNum + 1

                    If ReportFilters.Item(9) = "Y" Then
                        g(ColNum) = ""
                        ColNum = ColNum + 1
                    End If

                    ' The Purchases Type, Quantity and Unit cells are blanked, so bill rows show
                    ' nothing under the main figures.
                    g(ColNum) = ""
                    ColNum = ColNum + 1
                    g(ColNum) = ""
                    ColNum = ColNum + 1
                    g(ColNum) = ""
                    ColNum = ColNum + 1

                    If ReportFilters.Item(10) = "Y" Then
                        g(ColNum) = ""
                        ColNum = ColNum + 1
                        g(ColNum) = ""
                        ColNum = ColNum + 1
                    End If

                    ' Twenty cells are blanked here, then ColNum steps back for each optional field
                    ' without a column. Twenty is the number of optional-field columns
                    ' added when "--All Series--" is chosen.
                    If ReportFilters.Item(16) = "Y" Then
                        g(ColNum) = ""
                        ColNum = ColNum + 1
                        g(ColNum) = ""
                        ColNum = ColNum + 1
                        g(ColNum) = ""
                        ColNum = ColNum + 1
                        g(ColNum) = ""
                        ColNum = ColNum + 1
                        g(ColNum) = ""
                        ColNum = ColNum + 1
                        g(ColNum) = ""
                        ColNum = ColNum + 1
                        g(ColNum) = ""
                        ColNum = ColNum + 1
                        g(ColNum) = ""
                        ColNum = ColNum + 1
                        g(ColNum) = ""
                        ColNum = ColNum + 1
                        g(ColNum) = ""
                        ColNum = ColNum + 1
                        g(ColNum) = ""
                        ColNum = ColNum + 1
                        g(ColNum) = ""
                        ColNum = ColNum + 1
                        g(ColNum) = ""
                        ColNum = ColNum + 1
                        g(ColNum) = ""
                        ColNum = ColNum + 1
                        g(ColNum) = ""
                        ColNum = ColNum + 1
                        g(ColNum) = ""
                        ColNum = ColNum + 1
                        g(ColNum) = ""
                        ColNum = ColNum + 1
                        g(ColNum) = ""
                        ColNum = ColNum + 1
                        g(ColNum) = ""
                        ColNum = ColNum + 1
                        g(ColNum) = ""
                        ColNum = ColNum + 1
                        ' A worked example: with Location off, prices on and a series with OptFld
                        ' 3, the count is 4 + 3 + 2 = 9, plus 20 gives 29, and minus 17 off flags
                        ' gives 12. Column 12 is Purchase Bill Date, after the nine base columns
                        ' and three option columns. For all series no flag is off, so nothing is
                        ' taken back.
                        For Each OptOn As Boolean In New Boolean() {Chkopt1, Chkopt2, Chkopt3, Chkopt4, Chkopt5, Chkopt6, Chkopt7, Chkopt8, Chkopt9, Chkopt10, Chkopt11, Chkopt12, Chkopt13, Chkopt14, Chkopt15, Chkopt16, Chkopt17, Chkopt18, Chkopt19, Chkopt20}
                            If Not OptOn Then ColNum = ColNum - 1
                        Next
                    End If

                    g(ColNum) = MyBillRecptRecSet.Fields("PurcBillDate").Value
                    ColNum = ColNum + 1
                    g(ColNum) = MyBillRecptRecSet.Fields("PurcBillNo").Value
                    ColNum = ColNum + 1
                    g(ColNum) = MyBillRecptRecSet.Fields("PurcDesofGoods").Value
                    ColNum = ColNum + 1

                    ' Bill rows keep the default colour and carry no Tag.
                    AddBlankSpaceListRow(MastList, g, ParaRec.Fields("Vchcode").Value, 1, 1, 1, 0)
                    ListItm1 = New ListViewItem(g)
                    MastList.Items.Add(ListItm1)
                    MyBillRecptRecSet.MoveNext()
                Loop


            End If

            ' LastVchcode changes only when Item(18) is "Y", and that is what turns on the
            ' blanking of repeated header cells.
            If ReportFilters.Item(18) = "Y" Then
                LastVchcode = ParaRec.Fields("vchcode").Value
            End If

            ParaRec.MoveNext()
        Loop

        ' This is reached only when the loop runs to the end. GTotalFooter receives the list and
        ' the running totals, and its result replaces the caller's footer array.
        Throw_Total_Footer = GTotalFooter(MastList, Throw_Total_Footer)

AfterReportShow:
        MastList.EndUpdate()
        ' reportAbort is left True here. If it is still True when the next build reaches the row
        ' loop, the first check exits at once and no rows are listed. DoEvents lets the hidden
        ' progress bar and the finished list repaint before control returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Turns a column name into a bracketed identifier. The value is trimmed, one pair of
    ''' surrounding brackets is removed, any ] inside is doubled, and the result is wrapped in
    ''' brackets. For example, "name" gives [name] and "[a]b]" gives [a]]b].
    ''' </summary>
    Private Shared Function QuoteColumnName(ByVal ColumnName As Object) As String
        Dim NameText As String = Trim(CStr(ColumnName))
        ' Only one outer pair is removed, so "[[x]]" becomes "[x]" and then, after doubling and
        ' wrapping, "[[x]]]".
        If NameText.StartsWith("[") AndAlso NameText.EndsWith("]") AndAlso NameText.Length >= 2 Then
            NameText = NameText.Substring(1, NameText.Length - 2)
        End If
        Return "[" & NameText.Replace("]", "]]") & "]"
    End Function

End Class
