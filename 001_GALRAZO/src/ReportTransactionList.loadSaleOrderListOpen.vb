' Builds an on-screen list of open sale order vouchers (voucher type 12, series code 1289) for a
' date range and fills a ListView with one row per item line. A count query first finds how many
' vouchers are in range, and a second query returns item lines from tran2 together with cancelled
' voucher headers from tran1, sorted so that lines of one voucher arrive together. A running
' voucher code decides whether a row shows the voucher's date, number and party or only its item
' columns. Qty, price and amount are added into the shared footer array at the same column index
' they occupy. When flags in ReportFilters are set, optional columns, parameter detail rows and
' cancelled-voucher rows are added. AppGlobals.reportAbort is checked on every row, and the method
' sets it to True again when it finishes.
Imports DEGLIB

Partial Public Class ReportTransactionList


            ''' <summary>
            ''' ReportFilters is read by position: 0 and 1 are the from and to dates, 2 and 3 are
            ''' the master1 column names used for party and item labels, and 4 to 8 are "Y" flags.
            ''' Flag 4 adds the material centre column, 5 adds price and amount, 6 adds the
            ''' tax-number column, 7 adds parameter rows and 8 adds cancelled rows. ReportReload is
            ''' set to True on every full run, so the next call with RefreshReport checked stops
            ''' early.
            ''' </summary>
            Public Sub loadSaleOrderListOpen(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, _
                                   ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, _
                               ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, _
                               ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, _
                               ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, _
                               ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim gcMasterService As GALRAZO.MasterService = AppGlobals.MasterData
        Dim SQLConn As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim gcMasterConfig As GALRAZO.MasterConfig = AppGlobals.MasterSettings
        Dim MainDb As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        Dim gcCompSettings As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Dim gcBAL As GALRAZO.ConfigurationInfo.udtDefaultInfoConfiguration = AppGlobals.DefaultInfoSettings
        ' Compared with AppGlobals.Comp_CompanyDateType to choose between ConvertDateToExternalRep
        ' and a plain dd-MM-yyyy format, both for the header and for each row's date.
        Const ENGLISH_CONSTANT As String = CompanyDateTypeAD
        ' One-based row counter that drives the progress bar.
        Dim TItem As Long
                ' Early exit when refresh is requested but the report has already loaded once: it
                ' sets the same globals as the normal end of the method and hides the progress bar
                ' without rebuilding the list.
                If RefreshReport.Checked And ReportReload = True Then
                    AppGlobals.tmpentercnt = True
                    AppGlobals.reportAbort = True
                    PrgressBar.Visible = False
                    Application.DoEvents()
                    Exit Sub
                End If

                ' A String set from the number -1, so it holds "-1" unless the tag series lookup
                ' below finds a row.
                Dim vTagSerCode As String = -1
                ' Nothing is looked up when the tag series group option is off.
                If Not MainDb.GeneralDetails.EnableTagSeriesGroup = True Then
                Else
                    Dim TagSerRST As ADODB.Recordset = New ADODB.Recordset
                    TagSerRST.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                    Dim TagSerSQLStr As String
                    ' The group code is placed straight into the SQL text, and "top 1" keeps only
                    ' the first matching p1.
                    TagSerSQLStr = "select top 1 p1 from master1  where mastertype=51 and code =" & MainDb.GeneralDetails.TagSeriesGroup & " "
                    TagSerRST = SQLConn.RunSqlQueryReturn(TagSerSQLStr, 1)
                    If TagSerRST.RecordCount > 0 Then
                        vTagSerCode = TagSerRST.Fields("p1").Value
                    End If
                End If

                ' Set before the list is rebuilt, so a later call with RefreshReport checked takes
                ' the early exit above.
                ReportReload = True
                LableHading.Text = "List of Sale Order Vouchers Open"

                ' Columns and items are cleared because the column set changes with the filter
                ' flags, and the row arrays built below must line up with the columns added here.
                MastList.Columns.Clear()
                MastList.Items.Clear()
                MastList.Refresh()

                Const MaxNumber As String = "99999999999.99"
                ' Sentinel start value for the running voucher code, so the first fetched item
                ' line is treated as the start of a new voucher.
                Dim CurVchCode As Double = MaxNumber
                ' Next free index in ArrFields, which is also the column index a value lands in
                ' and the slot used in Throw_Total_Footer.
                Dim ActFlds As Double


                ' Column order here fixes the index layout used for every row. Date, Vch No and
                ' Party Name are always at 0 to 2, followed by the optional tax number and
                ' material centre, then Item Name, Qty and Unit, and then the optional Price and
                ' Amount.
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
                MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)

                ' The country only changes the heading text, because the cell always takes
                ' master1.t10 of the party.
                If ReportFilters.Item(6) = "Y" Then
                    If AppGlobals.Comp_Country <> "India" Then
                        MastList.Columns.Add("TIN/ITPAN No.", 120, HorizontalAlignment.Left)
                    Else
                        MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
                    End If
                End If

                If ReportFilters.Item(4) = "Y" Then
                    MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
                End If

                MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
                MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)

                If ReportFilters.Item(5) = "Y" Then
                    MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If


                MastList.View = View.Details
                MastList.GridLines = True
                MastList.FullRowSelect = True
                MastList.MultiSelect = True

                ' Called with the report key once every column for this run exists.
                SetListSize("SaleOrderListOpen", MastList)

                ' The widest layout has 10 columns (3 fixed, 2 optional, 3 item, 2 price), so
                ' indexes 0 to 9 are the ones in use.
                Dim ArrFields(90) As String

                Dim EntryCount As Long = 0
                Dim EntryCounter As Long = 0
                Dim SQLStr As String
                ' Counts voucher groups: the first half groups tran2 lines by vchcode and the
                ' second half groups cancelled tran1 headers. "union all" keeps both, so
                ' EntryCount is the sum of the two group counts and is later put into each row's
                ' Tag.
                SQLStr = " select count(vchcode) as entryno from(select vchcode from tran2 where trantype=1 " & _
                         " and vchtype=" & 12 & " "
                SQLStr = SQLStr & " and seriescode = 1289  "
                ' Both date bounds are inclusive and are placed into the SQL as formatted by
                ' FormatDateTime.
                SQLStr = SQLStr & " and dated >= " & FormatDateTime(ReportFilters.Item(0), 0, False) & "  and dated <= " & FormatDateTime(ReportFilters.Item(1), 0, False) & " "
                SQLStr = SQLStr & "  group by vchcode "
                SQLStr = SQLStr & " union all "
                SQLStr = SQLStr & " select vchcode from tran1 where vchtype=" & 12 & " and cancelled<>0"
                SQLStr = SQLStr & " and seriescode = 1289  "
                SQLStr = SQLStr & " and dated >= " & FormatDateTime(ReportFilters.Item(0), 0, False) & "  and dated <= " & FormatDateTime(ReportFilters.Item(1), 0, False) & " "
                SQLStr = SQLStr & "  group by vchcode ) as v  "

                Dim cntRST As ADODB.Recordset
                cntRST = New ADODB.Recordset
                cntRST = SQLConn.RunSqlQueryReturn(SQLStr, 1)
                ' EntryCount stays 0 if the count query returns no row.
                If cntRST.RecordCount > 0 Then
                    EntryCount = cntRST.Fields("entryno").Value
                End If

                ' Each tran2 item line pulls its voucher's cancelled flag from tran1 through a
                ' subquery. A nonzero value therefore sends even ordinary item lines of a
                ' cancelled voucher into the cancelled branch of the loop.
                SQLStr = " select SeriesCode ,dated ,vchcode , vchno ,mastercode1,(select top 1 cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel,  "
                ' The column named in ReportFilters(2) is spliced in as the selected expression,
                ' so the caller decides which master1 field labels the party. The party code is
                ' taken from tran2.v80.
                SQLStr = SQLStr & " (select " & ReportFilters.Item(2) & " from master1 where code in (tran2.v80)) as partyName,"
                ' Unit is returned as a code (master1.v1 of the item) and is turned into a name
                ' later through MasterCode2Name.
                SQLStr = SQLStr & " (select " & ReportFilters.Item(3) & " from master1 where code in (tran2.mastercode1)) as itemName ,(Select v1 from master1 as m  where m.code=tran2.mastercode1) as unit,"
                SQLStr = SQLStr & " (select name from master1 where code in (tran2.mastercode2)) as MC,"
                SQLStr = SQLStr & " (select t10 from master1 where code = tran2.v80) as gstno,"
                ' Qty, price and amount come from tran2 columns v1, v43 and v151. Their sign is
                ' handled in the loop.
                SQLStr = SQLStr & " v1  as qty , v43 as price,v151  as amount"
                SQLStr = SQLStr & " from tran2 "
                SQLStr = SQLStr & " where trantype=1  and vchtype=" & 12
                SQLStr = SQLStr & " and seriescode = 1289  "
                SQLStr = SQLStr & " and dated >= " & FormatDateTime(ReportFilters.Item(0), 0, False) & "  and dated <= " & FormatDateTime(ReportFilters.Item(1), 0, False) & " "
                SQLStr = SQLStr & " union all "
                ' The tran1 half pads item columns with 0 or '0' so its column list matches the
                ' tran2 half for "union all". These rows only appear when cancelled is nonzero.
                SQLStr = SQLStr & " select SeriesCode ,dated ,vchcode , vchno ,0 as mastercode1,cancelled as cancel,   "
                SQLStr = SQLStr & " (select " & ReportFilters.Item(2) & " from master1 where code=tran1.v1) as partyName,"
                SQLStr = SQLStr & " '0' as itemName ,0 as unit,"
                SQLStr = SQLStr & " (select name from master1 where code=tran1.v2) as MC,"
                SQLStr = SQLStr & "   (select t10 from master1 where code = tran1.v1) as gstno,"
                SQLStr = SQLStr & " 0 as qty , 0 as price,0  as amount"
                SQLStr = SQLStr & " from tran1 "
                SQLStr = SQLStr & " where vchtype=" & 12 & " and cancelled<>0 "
                SQLStr = SQLStr & " and seriescode = 1289  "
                SQLStr = SQLStr & " and dated >= " & FormatDateTime(ReportFilters.Item(0), 0, False) & "  and dated <= " & FormatDateTime(ReportFilters.Item(1), 0, False) & " "
                ' The ORDER BY applies to the whole union. Sorting by date, then voucher number,
                ' then voucher code keeps the lines of one voucher next to each other, which the
                ' running voucher-code comparison in the loop relies on.
                SQLStr = SQLStr & "  order by dated,vchno,vchcode "

                Dim Transact As ADODB.Recordset
                Transact = New ADODB.Recordset
                Transact = SQLConn.RunSqlQueryReturn(SQLStr, 1)

                Dim Vch_CurGrp As String = ""
                ' Shared headings and footers are set first, so the date-range text written to
                ' Lbl_Header5 below replaces whatever that call put there.
                Call SetLabelHeadingsOnReports(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

                ''''Updating Header 5 with Fromdate and To Date'''
                If AppGlobals.Comp_CompanyDateType = ENGLISH_CONSTANT Then
                    Lbl_Header5.Text = "From : " & ConvertDateToExternalRep(ReportFilters.Item(0)) & " To : " & ConvertDateToExternalRep(ReportFilters.Item(1))
                Else
                    Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy")
                End If

                TItem = 1
                ' Rows are processed only while AppGlobals.reportAbort is False, so it must be
                ' False when this loop starts or the method returns on the first row. An abort
                ' exits here without hiding the progress bar.
                While Not Transact.EOF
                    If AppGlobals.reportAbort = True Then Exit Sub

                    ' TItem is advanced after use, so the last row gives exactly 100. With 200
                    ' rows, row 1 gives CInt(0.5) = 0 and row 3 gives CInt(1.5) = 2 under banker's
                    ' rounding.
                    PrgressBar.Value = CInt((TItem / Transact.RecordCount) * 100)
                    TItem = TItem + 1


                    ' Slots 0 to 9 are reset because ArrFields is reused for every row, and the
                    ' ListViewItem is built from the whole array.
                    ArrFields(0) = ""
                    ArrFields(1) = ""
                    ArrFields(2) = ""
                    ArrFields(3) = ""
                    ArrFields(4) = ""
                    ArrFields(5) = ""
                    ArrFields(6) = ""
                    ArrFields(7) = ""
                    ArrFields(8) = ""
                    ArrFields(9) = ""
                    ActFlds = 0
                    ' Zero means the voucher is not cancelled: this branch renders a normal item
                    ' line, and any other value goes to the cancelled template below.
                    If Transact.Fields("cancel").Value = 0 Then

                        ' A change of voucher code starts a new voucher, which is numbered by
                        ' EntryCounter and shown with its date, number, party and optional
                        ' columns. Further lines of the same voucher leave those cells blank.
                        If CurVchCode <> Transact.Fields("vchcode").Value Then
                            EntryCounter = EntryCounter + 1

                            If AppGlobals.Comp_CompanyDateType = ENGLISH_CONSTANT Then
                                ArrFields(0) = ConvertDateToExternalRep(Transact.Fields("dated").Value)
                            Else
                                ArrFields(0) = Format((Transact.Fields("dated").Value), "dd-MM-yyyy")
                            End If
                            ArrFields(1) = Trim(Transact.Fields("vchno").Value)
                            ActFlds = 2

                            ' A NULL party name, such as a missing master1 row, becomes an empty
                            ' cell. The column is still taken so later cells keep their positions.
                            If Not IsDBNull(Transact.Fields("partyName").Value) Then
                                ArrFields(ActFlds) = Transact.Fields("partyName").Value
                                ActFlds = ActFlds + 1
                            Else
                                ArrFields(ActFlds) = ""
                                ActFlds = ActFlds + 1
                            End If

                            If ReportFilters.Item(6) = "Y" Then
                                If IsDBNull(Transact.Fields("gstno").Value) Then
                                    ArrFields(ActFlds) = ""
                                    ActFlds = ActFlds + 1
                                Else
                                    ArrFields(ActFlds) = Transact.Fields("gstno").Value
                                    ActFlds = ActFlds + 1
                                End If
                            End If

                            If ReportFilters.Item(4) = "Y" Then
                                ' Appending "" turns a NULL material centre name into an empty
                                ' string.
                                ArrFields(ActFlds) = Transact.Fields("MC").Value & ""
                                ActFlds = ActFlds + 1
                            End If
                        Else
                            ' Continuation line: the first three cells are blank, and single
                            ' spaces fill the optional columns so the item values still land under
                            ' their headings.
                            ArrFields(0) = ""
                            ArrFields(1) = ""
                            ArrFields(2) = ""
                            ActFlds = 3

                            If ReportFilters.Item(6) = "Y" Then
                                ArrFields(ActFlds) = " "
                                ActFlds = ActFlds + 1
                            End If

                            If ReportFilters.Item(4) = "Y" Then
                                ArrFields(ActFlds) = " "
                                ActFlds = ActFlds + 1
                            End If
                        End If
                        ' Updated only for non-cancelled rows, so a cancelled row in between does
                        ' not end the current voucher group.
                        CurVchCode = Transact.Fields("vchcode").Value
                        ArrFields(ActFlds) = Transact.Fields("itemName").Value
                        ActFlds = ActFlds + 1

                        ' The shown value and the footer total both use the absolute quantity. A
                        ' qty of -3.5 is shown as 3.5, and a blank footer slot becomes 0 and then
                        ' 3.5.
                        If Transact.Fields("qty").Value > 0 Then
                            ArrFields(ActFlds) = ReduceDecimals((Transact.Fields("qty").Value), gcCompSettings.QtyDecimal)
                            ' Blank footer slots are set to 0 first so CDbl does not fail on an
                            ' empty string.
                            If Len(Trim(Throw_Total_Footer(ActFlds))) = 0 Then Throw_Total_Footer(ActFlds) = 0
                            Throw_Total_Footer(ActFlds) = RoundDoubles(CDbl(Throw_Total_Footer(ActFlds)) + CDbl(Transact.Fields("qty").Value), 2)
                            ActFlds = ActFlds + 1
                        Else
                            ArrFields(ActFlds) = ReduceDecimals((Transact.Fields("qty").Value * -1), gcCompSettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(ActFlds))) = 0 Then Throw_Total_Footer(ActFlds) = 0
                            Throw_Total_Footer(ActFlds) = RoundDoubles(CDbl(Throw_Total_Footer(ActFlds)) + CDbl(Transact.Fields("qty").Value * -1), 2)
                            ActFlds = ActFlds + 1
                        End If

                        ' Converts the unit code from the query into a display name.
                        ArrFields(ActFlds) = gcMasterService.MasterCode2Name(Transact.Fields("unit").Value)
                        ActFlds = ActFlds + 1
                        If ReportFilters.Item(5) = "Y" Then
                            ' The cell is rounded to the item price decimals, but the footer sum
                            ' of prices is always rounded to 2 places.
                            ArrFields(ActFlds) = RoundDoubles(Transact.Fields("price").Value, gcCompSettings.ItemPriceDecimal)
                            If Len(Trim(Throw_Total_Footer(ActFlds))) = 0 Then Throw_Total_Footer(ActFlds) = 0
                            Throw_Total_Footer(ActFlds) = RoundDoubles(CDbl(Throw_Total_Footer(ActFlds)) + CDbl(Transact.Fields("price").Value), 2)
                            ActFlds = ActFlds + 1
                            ' The amount cell uses the currency decimal places, and its signed
                            ' value goes into the footer total.
                            ArrFields(ActFlds) = RoundDoubles(Transact.Fields("amount").Value, gcBAL.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(ActFlds))) = 0 Then Throw_Total_Footer(ActFlds) = 0
                            Throw_Total_Footer(ActFlds) = RoundDoubles(CDbl(Throw_Total_Footer(ActFlds)) + CDbl(Transact.Fields("amount").Value), 2)
                            ActFlds = ActFlds + 1
                        End If

                        Dim DispLst As ListViewItem
                        DispLst = New ListViewItem(ArrFields)
                        ' Packs vchcode, series code, voucher type 12, this voucher's running
                        ' number and the total voucher count into one string separated and ended
                        ' by ";". Only item rows built here carry a Tag.
                        DispLst.Tag = Transact.Fields("Vchcode").Value & ";" & Transact.Fields("SeriesCode").Value & ";" & 12 & ";" & EntryCounter & ";" & EntryCount & ";"
                        MastList.Items.Add(DispLst)


                        ' Parameter details: for each parameter configuration row that matches the
                        ' item, the voucher's parameter lines for that item are listed under a
                        ' green heading row.
                        If ReportFilters.Item(7) = "Y" Then
                            Dim ItemType1RST As ADODB.Recordset
                            Dim ItemType1SQLStr As String
                            Dim I_NoPara As Object
                            Dim PrmCFUDT As MasterConfig.udtMasterItemGrp
                            ' The item's parent group decides where the configuration comes from.
                            ' ParameterConfigType 0 uses the entry stored under item group code
                            ' -1, and any other value uses the entry for the item's own parent
                            ' group.
                            PrmCFUDT = gcMasterConfig.LoadItemGrpMaster(gcMasterService.MasterCode2ParGrpCode(Transact.Fields("mastercode1").Value))
                            If PrmCFUDT.ParameterConfigType = 0 Then
                                ItemType1SQLStr = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                            Else
                                ItemType1SQLStr = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & Transact.Fields("mastercode1").Value & ")"
                            End If
                            ItemType1RST = New ADODB.Recordset
                            ItemType1RST = SQLConn.RunSqlQueryReturn(ItemType1SQLStr, 1)
                            ' Each configuration row runs its own detail query, so several
                            ' matching configuration rows repeat the heading and detail block.
                            Do While ItemType1RST.EOF = False
                                ' Only slots 0 to 8 are cleared here. Every cell the parameter
                                ' rows use is written again below.
                                ArrFields(0) = ""
                                ArrFields(1) = ""
                                ArrFields(2) = ""
                                ArrFields(3) = ""
                                ArrFields(4) = ""
                                ArrFields(5) = ""
                                ArrFields(6) = ""
                                ArrFields(7) = ""
                                ArrFields(8) = ""

                                ' Sets how many of the P1 to P5 labels and values are joined into
                                ' the description cell below.
                                I_NoPara = ItemType1RST.Fields("numberofparameter").Value

                                Dim ItemType1ParaSQLStr As String

                                ' munit is the name of the item's unit (master1.v1 of the item)
                                ' and is appended to each quantity. The filter limits the lines to
                                ' this item, this voucher, voucher type 12 and the report's date
                                ' range.
                                ItemType1ParaSQLStr = "Select para1,para2,para3,para4,para5, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & Transact.Fields("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & Transact.Fields("mastercode1").Value & ""
                                ItemType1ParaSQLStr = ItemType1ParaSQLStr & " and vchcode=" & Transact.Fields("Vchcode").Value & " and vchtype=" & 12 & " "
                                ItemType1ParaSQLStr = ItemType1ParaSQLStr & " and dated >= " & FormatDateTime(ReportFilters.Item(0), 0, False) & "  and dated <= " & FormatDateTime(ReportFilters.Item(1), 0, False) & " "
                                Dim ItemType1PRST As ADODB.Recordset
                                ItemType1PRST = New ADODB.Recordset
                                ItemType1PRST = SQLConn.RunSqlQueryReturn(ItemType1ParaSQLStr, 1)
                                ' The heading row is added only when at least one parameter line
                                ' exists, and it uses the same column layout as the item rows,
                                ' with its text in the Item Name column.
                                If ItemType1PRST.RecordCount > 0 Then
                                    ArrFields(0) = ""
                                    ArrFields(1) = ""
                                    ArrFields(2) = ""
                                    ActFlds = 3

                                    If ReportFilters.Item(6) = "Y" Then
                                        ArrFields(ActFlds) = " "
                                        ActFlds = ActFlds + 1
                                    End If

                                    If ReportFilters.Item(4) = "Y" Then
                                        ArrFields(ActFlds) = " "
                                        ActFlds = ActFlds + 1
                                    End If
                                    ArrFields(ActFlds) = "***** Parameters wise details *****"
                                    ActFlds = ActFlds + 1
                                    ArrFields(ActFlds) = ""
                                    ActFlds = ActFlds + 1
                                    ArrFields(ActFlds) = ""
                                    ActFlds = ActFlds + 1

                                    If ReportFilters.Item(5) = "Y" Then
                                        ArrFields(ActFlds) = ""
                                        ActFlds = ActFlds + 1
                                        ArrFields(ActFlds) = ""
                                        ActFlds = ActFlds + 1
                                    End If
                                    Dim ParaList As ListViewItem
                                    ParaList = New ListViewItem(ArrFields)
                                    ParaList.ForeColor = Color.Green
                                    MastList.Items.Add(ParaList)
                                    Do While ItemType1PRST.EOF = False

                                        ArrFields(0) = ""
                                        ArrFields(1) = ""
                                        ArrFields(2) = ""
                                        ActFlds = 3

                                        If ReportFilters.Item(6) = "Y" Then
                                            ArrFields(ActFlds) = " "
                                            ActFlds = ActFlds + 1
                                        End If

                                        If ReportFilters.Item(4) = "Y" Then
                                            ArrFields(ActFlds) = " "
                                            ActFlds = ActFlds + 1
                                        End If

                                        ' The quantity is shown as an absolute value. A mainqty of
                                        ' -4 with one parameter gives "P1(label) : name , Qty :
                                        ' 4(unit)". Parameter codes are turned into names through
                                        ' MasterParameterCode2Name.
                                        If ItemType1PRST.Fields("mainqty").Value >= 0 Then
                                            ' Only counts 1 to 5 produce a description. For any
                                            ' other count ActFlds does not move, so the blank
                                            ' values below fill the Item Name column instead.
                                            If I_NoPara = 1 Then
                                                ArrFields(ActFlds) = "P1(" & ItemType1RST.Fields("p1").Value & ")" & " : " & gcMasterService.MasterParameterCode2Name(ItemType1PRST.Fields("para1").Value) & " , Qty : " & RoundDoubles((ItemType1PRST.Fields("mainqty").Value), 2) & "(" & ItemType1PRST.Fields("munit").Value & ")"
                                                ActFlds = ActFlds + 1
                                            ElseIf I_NoPara = 2 Then
                                                ArrFields(ActFlds) = "P1(" & ItemType1RST.Fields("p1").Value & ")" & " : " & gcMasterService.MasterParameterCode2Name(ItemType1PRST.Fields("para1").Value) & " , P2(" & ItemType1RST.Fields("p2").Value & ")" & " : " & gcMasterService.MasterParameterCode2Name(ItemType1PRST.Fields("para2").Value) & " , Qty : " & RoundDoubles((ItemType1PRST.Fields("mainqty").Value), 2) & "(" & ItemType1PRST.Fields("munit").Value & ")"
                                                ActFlds = ActFlds + 1
                                            ElseIf I_NoPara = 3 Then
                                                ArrFields(ActFlds) = "P1(" & ItemType1RST.Fields("p1").Value & ")" & " : " & gcMasterService.MasterParameterCode2Name(ItemType1PRST.Fields("para1").Value) & " , P2(" & ItemType1RST.Fields("p2").Value & ")" & " : " & gcMasterService.MasterParameterCode2Name(ItemType1PRST.Fields("para2").Value) & " , P3(" & ItemType1RST.Fields("p3").Value & ")" & " : " & gcMasterService.MasterParameterCode2Name(ItemType1PRST.Fields("para3").Value) & " , Qty : " & RoundDoubles((ItemType1PRST.Fields("mainqty").Value), 2) & "(" & ItemType1PRST.Fields("munit").Value & ")"
                                                ActFlds = ActFlds + 1
                                            ElseIf I_NoPara = 4 Then
                                                ArrFields(ActFlds) = "P1(" & ItemType1RST.Fields("p1").Value & ")" & " : " & gcMasterService.MasterParameterCode2Name(ItemType1PRST.Fields("para1").Value) & " , P2(" & ItemType1RST.Fields("p2").Value & ")" & " : " & gcMasterService.MasterParameterCode2Name(ItemType1PRST.Fields("para2").Value) & " , P3(" & ItemType1RST.Fields("p3").Value & ")" & " : " & gcMasterService.MasterParameterCode2Name(ItemType1PRST.Fields("para3").Value) & " , P4(" & ItemType1RST.Fields("p4").Value & ")" & " : " & gcMasterService.MasterParameterCode2Name(ItemType1PRST.Fields("para4").Value) & " , Qty : " & RoundDoubles((ItemType1PRST.Fields("mainqty").Value), 2) & "(" & ItemType1PRST.Fields("munit").Value & ")"
                                                ActFlds = ActFlds + 1
                                            ElseIf I_NoPara = 5 Then
                                                ArrFields(ActFlds) = "P1(" & ItemType1RST.Fields("p1").Value & ")" & " : " & gcMasterService.MasterParameterCode2Name(ItemType1PRST.Fields("para1").Value) & " , P2(" & ItemType1RST.Fields("p2").Value & ")" & " : " & gcMasterService.MasterParameterCode2Name(ItemType1PRST.Fields("para2").Value) & " , P3(" & ItemType1RST.Fields("p3").Value & ")" & " : " & gcMasterService.MasterParameterCode2Name(ItemType1PRST.Fields("para3").Value) & " , P4(" & ItemType1RST.Fields("p4").Value & ")" & " : " & gcMasterService.MasterParameterCode2Name(ItemType1PRST.Fields("para4").Value) & " , P5(" & ItemType1RST.Fields("p5").Value & ")" & " : " & gcMasterService.MasterParameterCode2Name(ItemType1PRST.Fields("para5").Value) & " , Qty : " & RoundDoubles((ItemType1PRST.Fields("mainqty").Value), 2) & "(" & ItemType1PRST.Fields("munit").Value & ")"
                                                ActFlds = ActFlds + 1
                                            End If
                                        Else
                                            If I_NoPara = 1 Then
                                                ArrFields(ActFlds) = "P1(" & ItemType1RST.Fields("p1").Value & ")" & " : " & gcMasterService.MasterParameterCode2Name(ItemType1PRST.Fields("para1").Value) & " , Qty : " & RoundDoubles((ItemType1PRST.Fields("mainqty").Value * -1), 2) & "(" & ItemType1PRST.Fields("munit").Value & ")"
                                                ActFlds = ActFlds + 1
                                            ElseIf I_NoPara = 2 Then
                                                ArrFields(ActFlds) = "P1(" & ItemType1RST.Fields("p1").Value & ")" & " : " & gcMasterService.MasterParameterCode2Name(ItemType1PRST.Fields("para1").Value) & " , P2(" & ItemType1RST.Fields("p2").Value & ")" & " : " & gcMasterService.MasterParameterCode2Name(ItemType1PRST.Fields("para2").Value) & " , Qty : " & RoundDoubles((ItemType1PRST.Fields("mainqty").Value * -1), 2) & "(" & ItemType1PRST.Fields("munit").Value & ")"
                                                ActFlds = ActFlds + 1
                                            ElseIf I_NoPara = 3 Then
                                                ArrFields(ActFlds) = "P1(" & ItemType1RST.Fields("p1").Value & ")" & " : " & gcMasterService.MasterParameterCode2Name(ItemType1PRST.Fields("para1").Value) & " , P2(" & ItemType1RST.Fields("p2").Value & ")" & " : " & gcMasterService.MasterParameterCode2Name(ItemType1PRST.Fields("para2").Value) & " , P3(" & ItemType1RST.Fields("p3").Value & ")" & " : " & gcMasterService.MasterParameterCode2Name(ItemType1PRST.Fields("para3").Value) & " , Qty : " & RoundDoubles((ItemType1PRST.Fields("mainqty").Value * -1), 2) & "(" & ItemType1PRST.Fields("munit").Value & ")"
                                                ActFlds = ActFlds + 1
                                            ElseIf I_NoPara = 4 Then
                                                ArrFields(ActFlds) = "P1(" & ItemType1RST.Fields("p1").Value & ")" & " : " & gcMasterService.MasterParameterCode2Name(ItemType1PRST.Fields("para1").Value) & " , P2(" & ItemType1RST.Fields("p2").Value & ")" & " : " & gcMasterService.MasterParameterCode2Name(ItemType1PRST.Fields("para2").Value) & " , P3(" & ItemType1RST.Fields("p3").Value & ")" & " : " & gcMasterService.MasterParameterCode2Name(ItemType1PRST.Fields("para3").Value) & " , P4(" & ItemType1RST.Fields("p4").Value & ")" & " : " & gcMasterService.MasterParameterCode2Name(ItemType1PRST.Fields("para4").Value) & " , Qty : " & RoundDoubles((ItemType1PRST.Fields("mainqty").Value * -1), 2) & "(" & ItemType1PRST.Fields("munit").Value & ")"
                                                ActFlds = ActFlds + 1
                                            ElseIf I_NoPara = 5 Then
                                                ArrFields(ActFlds) = "P1(" & ItemType1RST.Fields("p1").Value & ")" & " : " & gcMasterService.MasterParameterCode2Name(ItemType1PRST.Fields("para1").Value) & " , P2(" & ItemType1RST.Fields("p2").Value & ")" & " : " & gcMasterService.MasterParameterCode2Name(ItemType1PRST.Fields("para2").Value) & " , P3(" & ItemType1RST.Fields("p3").Value & ")" & " : " & gcMasterService.MasterParameterCode2Name(ItemType1PRST.Fields("para3").Value) & " , P4(" & ItemType1RST.Fields("p4").Value & ")" & " : " & gcMasterService.MasterParameterCode2Name(ItemType1PRST.Fields("para4").Value) & " , P5(" & ItemType1RST.Fields("p5").Value & ")" & " : " & gcMasterService.MasterParameterCode2Name(ItemType1PRST.Fields("para5").Value) & " , Qty : " & RoundDoubles((ItemType1PRST.Fields("mainqty").Value * -1), 2) & "(" & ItemType1PRST.Fields("munit").Value & ")"
                                                ActFlds = ActFlds + 1
                                            End If
                                        End If
                                        ' Blank Qty and Unit cells, plus Price and Amount when
                                        ' shown. Parameter quantities are not added to the footer
                                        ' totals.
                                        ArrFields(ActFlds) = ""
                                        ActFlds = ActFlds + 1
                                        ArrFields(ActFlds) = ""
                                        ActFlds = ActFlds + 1
                                        If ReportFilters.Item(5) = "Y" Then
                                            ArrFields(ActFlds) = ""
                                            ActFlds = ActFlds + 1
                                            ArrFields(ActFlds) = ""
                                            ActFlds = ActFlds + 1
                                        End If

                                        Dim ParaTypeList As ListViewItem
                                        ParaTypeList = New ListViewItem(ArrFields)
                                        ParaTypeList.ForeColor = Color.Chocolate
                                        MastList.Items.Add(ParaTypeList)
                                        ' Advances the detail lines. The configuration cursor
                                        ' moves in the outer loop.
                                        ItemType1PRST.MoveNext()
                                    Loop
                                End If
                                ItemType1RST.MoveNext()
                            Loop
                        End If
                    Else
                        '''''''''''''' Canceled Tammplate code Write from here
                        If ReportFilters.Item(8) = "Y" Then
                            If AppGlobals.Comp_CompanyDateType = ENGLISH_CONSTANT Then
                                ArrFields(0) = ConvertDateToExternalRep(Transact.Fields("dated").Value)
                            Else
                                ArrFields(0) = Format((Transact.Fields("dated").Value), "dd-MM-yyyy")
                            End If
                            ArrFields(1) = Trim(Transact.Fields("vchno").Value)
                            ' "Cancelled" goes in the Party Name column. Five blank cells follow
                            ' as a fixed padding whatever the tax-number and material-centre flags
                            ' are, so those columns do not change the padding here.
                            ArrFields(2) = "Cancelled"
                            ActFlds = 3
                            ArrFields(ActFlds) = ""
                            ActFlds = ActFlds + 1
                            ArrFields(ActFlds) = ""
                            ActFlds = ActFlds + 1
                            ArrFields(ActFlds) = ""
                            ActFlds = ActFlds + 1
                            ArrFields(ActFlds) = ""
                            ActFlds = ActFlds + 1
                            ArrFields(ActFlds) = ""
                            ActFlds = ActFlds + 1

                            If ReportFilters.Item(5) = "Y" Then
                                ArrFields(ActFlds) = ""
                                ActFlds = ActFlds + 1
                                ArrFields(ActFlds) = ""
                                ActFlds = ActFlds + 1
                            End If

                            Dim DispLst As ListViewItem
                            DispLst = New ListViewItem(ArrFields)
                            DispLst.ForeColor = Color.Chocolate
                            MastList.Items.Add(DispLst)

                        End If
                    End If
                    ' The row cursor moves for both the normal and the cancelled branch. If it did
                    ' not, the While loop would never end.
                    Transact.MoveNext()
                End While
                ' Normal end: sets the same globals as the early-exit path, so reportAbort is True
                ' again once the method returns.
                AppGlobals.tmpentercnt = True
                AppGlobals.reportAbort = True
                PrgressBar.Visible = False
                Application.DoEvents()
                Exit Sub

    End Sub

End Class
