' Builds a voucher register report inside a ListView. After a reload guard, it picks the voucher
' type, the series filter and the sign handling from NewMasterType. It then adds columns according
' to the Y/N switches in ReportFilters, builds one SQL string from the same switches, runs it, and
' turns each returned record into a row. Columns, SELECT items, GROUP BY additions in AddVch and
' AMTARR slots are produced by the same switches in the same sequence. Running footer totals are
' kept as text in Throw_Total_Footer under the column index they belong to. State that outlives
' the call is ReportOptions.reportAbort and tmpentercnt, the _voucherSeriesConfig field and
' ProgressCounter.
Partial Public Class AccRepModule




    ''' <summary>
    ''' Fills MastList from the database as described by ReportFilters, an ArrayList read by fixed
    ''' positions 0 to 25. Positions 0 and 3 hold selection modes, 1, 2 and 4 hold names, 5 a series
    ''' name, 6 and 7 the date range, and 8 a master1 column name. The remaining positions, 9 to 25,
    ''' hold "Y"/"N" switches. NewMasterType picks the register kind. ReportReload is written back
    ''' to the caller, and Throw_Total_Footer receives column totals as text, indexed by column
    ''' position.
    ''' </summary>
    Public Sub loadAccountRegister_Old(ByRef LableHading As Windows.Forms.Label, ByVal PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean, ByRef NewMasterType As String)
        ' Early exit when the refresh checkbox is ticked and ReportReload is already True from an
        ' earlier call. Both ReportOptions flags are set, the progress bar is hidden and nothing
        ' is reloaded. If ReportReload arrives False, the load proceeds and the flag is set True
        ' just below, so the next call with the box ticked takes this exit.
        If RefreshReport.Checked And ReportReload = True Then
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents pumps pending window messages so the hidden progress bar is repainted
            ' before the method returns to its caller.
            Application.DoEvents()
            Exit Sub
        End If
        ' Set before any work, so a later call with RefreshReport ticked takes the exit above.
        ' Nothing in this method sets it back to False; that is left to the caller.
        ReportReload = True
        ' RetInd is a numeric sign multiplier, 1 or -1, used on bill totals in the row loop. CV1
        ' is the matching SQL text "* -1 " appended after quantity and tax sums in the query, so
        ' the PurchaseReturnRegister and SaleRegister branches flip both sides together. The VP
        ' and OP Booleans mark which of twenty optional voucher fields are shown, and the strings
        ' ending in D hold their captions.
        Dim CV1 As String = "", AbsolutePur As String = "", AbsoluteSales As String = "", RetInd As Integer = 1, VP1 As Boolean, VP2 As Boolean, VP3 As Boolean, VP4 As Boolean, VP5 As Boolean, VP6 As Boolean, VP7 As Boolean, VP8 As Boolean, VP9 As Boolean, VP10 As Boolean, VP11 As Boolean, VP12 As Boolean, VP13 As Boolean, VP14 As Boolean, VP15 As Boolean, VP16 As Boolean, VP17 As Boolean, VP18 As Boolean
        Dim VP1D As String = "", VP2D As String = "", VP3D As String = "", VP4D As String = "", VP5D As String = "", VP6D As String = "", VP7D As String = "", VP8D As String = "", VP9D As String = "", VP18D As String = "", VP19D As String = ""
        Dim OP1 As Boolean, OP2 As Boolean
        Dim OP1D As String = "", OP2D As String = "", OP3D As String = "", OP4D As String = "", OP5D As String = "", OP6D As String = "", OP7D As String = "", OP8D As String = "", OP9D As String = ""
        ' AMTARR has 56 slots, indexes 0 to 55, and holds one ListView row; slot n ends up as
        ' column n. A filter combination that writes past slot 55 would raise
        ' IndexOutOfRangeException. SimpleQryStr is reused for the two per-voucher account queries
        ' in the loop.
        Dim AMTARR(55) As String, SimpleQryStr As String = "", OtherAmt5 As Double
        Dim CACT As Double
        Dim TaxAc As String
        Dim SalAmt, TaxAmt As Double
        Dim ItemTax As Double
        Dim vchtype As String = ""
        Dim VchCodeS As String = ""
        Dim ChkVType As Integer = 0
        ' Per-register settings. AbsolutePur is a series filter using the t2 alias, for the Tran2
        ' part of the query. AbsoluteSales is the same filter without an alias, for the
        ' cancelled-voucher part read from tran1. VchCodeS is the comparison text placed after
        ' vchtype, vchtype is the label used in headings and captions, and ChkVType is the master
        ' type used to resolve a single selected type name. A NewMasterType matching none of the
        ' four names leaves these strings empty.
        If NewMasterType = "PurchaseReturnRegister" Then
            ' "--All Series--" is the sentinel for no series restriction. Any other text is a
            ' series name, converted to its code with type argument 10; a code of 17, for example,
            ' yields " and t2.seriescode = 17". The unaliased twin below carries the same code.
            If ReportFilters(5) <> "--All Series--" Then
                AbsolutePur = " and t2.seriescode = " & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters(5), 10) & "  "
            End If
            If ReportFilters(5) <> "--All Series--" Then
                AbsoluteSales = " and seriescode = " & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters(5), 10) & "  "
            End If
            VchCodeS = " = 10 "
            vchtype = " Purchase Return "
            ' Return-style settings: quantities and GST sums are negated inside SQL through CV1,
            ' and RetInd scales the bill totals of voucher type 3 and the ItemTax term of the
            ' computed other amount in the loop.
            CV1 = "* -1 "
            RetInd = -1
            ChkVType = 14
        ElseIf NewMasterType = "SaleRegister" Then
            If ReportFilters(5) <> "--All Series--" Then
                AbsolutePur = " and t2.seriescode = " & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters(5), 10) & "  "
            End If
            If ReportFilters(5) <> "--All Series--" Then
                AbsoluteSales = " and seriescode = " & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters(5), 10) & "  "
            End If
            VchCodeS = " = 10 "
            vchtype = " Purchase Return "
            CV1 = "* -1 "
            RetInd = -1
            ChkVType = 13
        ElseIf NewMasterType = "SalesReturnRegister" Then
            If ReportFilters(5) <> "--All Series--" Then
                AbsolutePur = " and t2.seriescode = " & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters(5), 3) & "  "
            End If
            If ReportFilters(5) <> "--All Series--" Then
                AbsoluteSales = " and seriescode = " & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters(5), 3) & "  "
            End If
            VchCodeS = " = 3 "
            vchtype = " Sales Return "
            ChkVType = 13
        ElseIf NewMasterType = "PurchaseRegister" Then
            ' With ReportFilters(23) = "N", only voucher type 2 is read. Otherwise types 2 and 10
            ' are read together through IN lists, and the series name is resolved once per type so
            ' either code matches. The same switch adds the Vchtype column, so rows of the two
            ' types can be told apart.
            If ReportFilters(23) = "N" Then
                If ReportFilters(5) <> "--All Series--" Then
                    AbsolutePur = " and t2.seriescode = " & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters(5), 2) & "  "
                End If
                If ReportFilters(5) <> "--All Series--" Then
                    AbsoluteSales = " and seriescode = " & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters(5), 2) & "  "
                End If
                VchCodeS = " = 2 "

            Else
                If ReportFilters(5) <> "--All Series--" Then
                    ' Both looked-up codes go into one IN list. For example, codes 17 and 42 give
                    ' " and t2.seriescode  in ( 17,42  )". The unaliased copy for the tran1 part
                    ' follows.
                    AbsolutePur = " and t2.seriescode  in ( " & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters(5), 2) & "," & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters(5), 10) & "  )  "
                End If
                If ReportFilters(5) <> "--All Series--" Then
                    AbsoluteSales = " and seriescode  in ( " & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters(5), 2) & "," & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters(5), 10) & "  )  "
                End If
                VchCodeS = " in ( 2,10 )"
            End If
            ChkVType = 14
            vchtype = " Purchase "
        End If
        ' The label carries its own spaces: " Purchase " gives " Purchase Register". The same
        ' label prefixes the type header line and the type and account column captions further
        ' down.
        LableHading.Text = vchtype & "Register"
        ' Items and columns are both cleared, because the column set depends on the current
        ' filters and is rebuilt from nothing on every load.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        loadHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        CACT = CDbl("99999999999.99")
        Dim rowcnt As Integer = 0


        ' Header columns are added in the order the row loop fills AMTARR slots. For example, with
        ' only switches 23 and 20 on and a company outside Pakistan, Date, Vch No, Vchtype, Party
        ' Name, City, State and Bill Amount become columns 0 to 6. The loop writes slots 0 to 6 in
        ' that same order.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
        ' The Vchtype column is tied to the same switch that makes the purchase register read two
        ' voucher types. It sits between Vch No and Party Name, and the loop writes the short type
        ' name into this slot.
        If ReportFilters(23) = "Y" Then
            MastList.Columns.Add("Vchtype", 100, HorizontalAlignment.Center)
        End If
        MastList.Columns.Add("Party Name", 230, HorizontalAlignment.Left)
        ' City and State are governed by one switch and are added as a pair, so the loop advances
        ' two slots whenever switch 20 is on.
        If ReportFilters(20) = "Y" Then
            MastList.Columns.Add("City", 100, HorizontalAlignment.Left)
        End If
        If ReportFilters(20) = "Y" Then
            MastList.Columns.Add("State", 100, HorizontalAlignment.Left)
        End If
        ' Switch 9 adds one column in both regimes; only the caption changes. The query reads
        ' master1 field t10 or t7 to match the caption chosen here.
        If ReportOptions.Comp_GSTType <> "VAT" Then
            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
            End If
        Else
            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("TRN/TIN No.", 100, HorizontalAlignment.Left)
            End If

        End If

        ' Switch 10 adds the mobile number. The loop fills it from bill-and-ship data when switch
        ' 15 is on, otherwise from the party master.
        If ReportFilters(10) = "Y" Then
            MastList.Columns.Add("Mobile No.", 100, HorizontalAlignment.Left)
        End If
        ' The sale or purchase type column is captioned with the register label and is filled from
        ' the type master referenced by t2.V81.
        If ReportFilters(21) = "Y" Then
            MastList.Columns.Add(vchtype & "  Type", 150, HorizontalAlignment.Left)
        End If
        ' For Pakistan, the bill amount goes here only when the tax breakdown (switch 11) is "N".
        ' With the breakdown at "Y", a Bill Amount column is added at the end of the tax block
        ' instead, so it appears at most once. Other countries get it here unconditionally.
        If ReportOptions.Comp_Country = "Pakistan" Then
            If ReportFilters(11) = "N" Then
                MastList.Columns.Add("Bill Amount", 150, HorizontalAlignment.Right)
            End If
        Else
            MastList.Columns.Add("Bill Amount", 150, HorizontalAlignment.Right)
        End If
        ' The material centre column follows the bill amount. The loop fills it on every row, not
        ' just the first line of a voucher.
        If ReportFilters(22) = "Y" Then
            MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
        End If
        ' Item details turn the report from one row per voucher into one row per voucher line. The
        ' List Price and discount or markup columns then depend on further switches and on the
        ' inventory settings, tested the same way in the loop.
        If ReportFilters(12) = "Y" Then
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
            If ReportFilters(18) = "Y" Then
                MastList.Columns.Add("List Price", 100, HorizontalAlignment.Right)
            End If
            ' Each of the two columns needs both switch 19 and its own inventory setting. The loop
            ' repeats this double test so that cell count matches column count.
            If ReportFilters(19) = "Y" Then
                If AppGlobals.InventorySettings.EnableItemWiseDiscount = True Then
                    MastList.Columns.Add("Comp. Discount", 100, HorizontalAlignment.Right)
                End If
                If AppGlobals.InventorySettings.EnableItemWiseMarkup = True Then
                    MastList.Columns.Add("Comp. Markup", 100, HorizontalAlignment.Right)
                End If
            End If
            MastList.Columns.Add("Rate", 100, HorizontalAlignment.Right)
        End If

        ' The tax breakdown layout depends on the company country. Pakistan gets taxable, tax,
        ' other and bill amount. India gets taxable, IGST, CGST, then UTGST or SGST, optional cess
        ' columns and other. Every other country gets taxable, VAT, import tax, optional cess
        ' columns and other. The loop fills these in the same country order.
        If ReportFilters(11) = "Y" Then


            If ReportOptions.Comp_Country = "Pakistan" Then

                MastList.Columns.Add("Taxable Amt", 140, HorizontalAlignment.Right)

                MastList.Columns.Add("Tax Amt", 120, HorizontalAlignment.Right)

                MastList.Columns.Add("Other Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Bill Amount", 150, HorizontalAlignment.Right)
            ElseIf Not ReportOptions.Comp_Country = "India" Then

                MastList.Columns.Add("Taxable Amt", 140, HorizontalAlignment.Right)
                MastList.Columns.Add("VAT Amt", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Import Tax", 120, HorizontalAlignment.Right)
                ' Each cess column appears when either the company flag or the GST settings flag
                ' is on; the loop applies the identical Or test before filling it.
                If ReportOptions.Comp_EnableCess = True Or AppGlobals.GstInfoSettings.EnableCess = True Then
                    MastList.Columns.Add("Cess Amt", 100, HorizontalAlignment.Right)
                End If
                If ReportOptions.Comp_EnableACess = True Or AppGlobals.GstInfoSettings.EnableAddCess = True Then
                    MastList.Columns.Add("Acess Amt", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Other Amt", 100, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Taxable Amount", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("IGST Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("CGST Amt", 100, HorizontalAlignment.Right)

                ' Exactly one of UTGST or SGST is added, and the loop writes the SGST total into
                ' whichever one exists.
                If ReportOptions.Comp_UTState = True Then
                    MastList.Columns.Add("UTGST Amt", 100, HorizontalAlignment.Right)

                Else
                    MastList.Columns.Add("SGST Amt", 100, HorizontalAlignment.Right)

                End If

                If ReportOptions.Comp_EnableCess = True Or AppGlobals.GstInfoSettings.EnableCess = True Then
                    MastList.Columns.Add("Cess Amt", 100, HorizontalAlignment.Right)
                End If
                If ReportOptions.Comp_EnableACess = True Or AppGlobals.GstInfoSettings.EnableAddCess = True Then
                    MastList.Columns.Add("Acess Amt", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Other Amt", 100, HorizontalAlignment.Right)

            End If
        End If

        ' Account breakdown: an account name and amount pair captioned with the register label,
        ' then a tax account pair. Both are filled from two extra per-voucher queries in the loop.
        If ReportFilters(13) = "Y" Then
            MastList.Columns.Add(vchtype & "  Acc.", 200, HorizontalAlignment.Left)
            MastList.Columns.Add(vchtype & "  Amt.", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Tax Acc.", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Tax Amt.", 120, HorizontalAlignment.Right)
        End If

        If ReportFilters(24) = "Y" Then
            ' The user name and entry date come from CheckList rows for the voucher. They are
            ' filled on rows where vchchange is True.
            MastList.Columns.Add("User Name", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Entry Date Time", 120, HorizontalAlignment.Left)
        End If

        ' AddVch collects plain column expressions to append to the GROUP BY. Every plain column
        ' in the SELECT has to be grouped, so adding a selected column means appending it here
        ' too. The text starts with a space, so the first ",col" joins the base list cleanly.
        Dim AddVch As String = " "

        ' Optional voucher fields. With no series chosen, all twenty flags are set and the
        ' captions are the raw field names Op1 to Op20. With a series chosen, its configuration is
        ' loaded and its OptFld count switches on the first OptFld flags in the fixed order OP1,
        ' VP1, VP3 to VP9, OP2, VP2, VP10 to VP18.
        If ReportFilters(14) = "Y" Then
            If ReportFilters(5) = "--All Series--" Then
                ' This is the same flag order as the ladder below, with captions Op1 to Op20
                ' assigned to VP1D to VP9D, OP1D to OP9D, VP18D and VP19D respectively.
                OP1 = True : VP1 = True : VP3 = True : VP4 = True : VP5 = True : VP6 = True : VP7 = True : VP8 = True : VP9 = True : OP2 = True : VP2 = True : VP10 = True : VP11 = True : VP12 = True : VP13 = True : VP14 = True : VP15 = True : VP16 = True : VP17 = True : VP18 = True
                VP1D = "Op1" : VP2D = "Op2" : VP3D = "Op3" : VP4D = "Op4" : VP5D = "Op5" : VP6D = "Op6" : VP7D = "Op7" : VP8D = "Op8" : VP9D = "Op9" : OP1D = "Op10" : OP2D = "Op11" : OP3D = "Op12" : OP4D = "Op13" : OP5D = "Op14" : OP6D = "Op15" : OP7D = "Op16" : OP8D = "Op17" : OP9D = "Op18" : VP18D = "Op19" : VP19D = "Op20"

            Else

                ' Overwrites the class field _voucherSeriesConfig with the configuration for the
                ' chosen series, whose code is looked up with type argument 9. Its OptFld and
                ' udtMasterOptionalFld captions drive the flags and column headings below.
                _voucherSeriesConfig = AppGlobals.Configuration.LoadVoucherSeriesConfig(AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters(5), 9), "OptionalWindow", 0)
                ' A cumulative ladder: OptFld = 3 sets OP1, VP1 and VP3, giving three columns read
                ' from vch1.Op1 to Op3. A value outside 1 to 20 matches no line, so no optional
                ' column is added for that series.
                If _voucherSeriesConfig.OptFld = 1 Then OP1 = True
                If _voucherSeriesConfig.OptFld = 2 Then OP1 = True : VP1 = True
                If _voucherSeriesConfig.OptFld = 3 Then OP1 = True : VP1 = True : VP3 = True
                If _voucherSeriesConfig.OptFld = 4 Then OP1 = True : VP1 = True : VP3 = True : VP4 = True
                If _voucherSeriesConfig.OptFld = 5 Then OP1 = True : VP1 = True : VP3 = True : VP4 = True : VP5 = True
                If _voucherSeriesConfig.OptFld = 6 Then OP1 = True : VP1 = True : VP3 = True : VP4 = True : VP5 = True : VP6 = True
                If _voucherSeriesConfig.OptFld = 7 Then OP1 = True : VP1 = True : VP3 = True : VP4 = True : VP5 = True : VP6 = True : VP7 = True
                If _voucherSeriesConfig.OptFld = 8 Then OP1 = True : VP1 = True : VP3 = True : VP4 = True : VP5 = True : VP6 = True : VP7 = True : VP8 = True
                If _voucherSeriesConfig.OptFld = 9 Then OP1 = True : VP1 = True : VP3 = True : VP4 = True : VP5 = True : VP6 = True : VP7 = True : VP8 = True : VP9 = True
                If _voucherSeriesConfig.OptFld = 10 Then OP1 = True : VP1 = True : VP3 = True : VP4 = True : VP5 = True : VP6 = True : VP7 = True : VP8 = True : VP9 = True : OP2 = True
                If _voucherSeriesConfig.OptFld = 11 Then OP1 = True : VP1 = True : VP3 = True : VP4 = True : VP5 = True : VP6 = True : VP7 = True : VP8 = True : VP9 = True : OP2 = True : VP2 = True
                If _voucherSeriesConfig.OptFld = 12 Then OP1 = True : VP1 = True : VP3 = True : VP4 = True : VP5 = True : VP6 = True : VP7 = True : VP8 = True : VP9 = True : OP2 = True : VP2 = True : VP10 = True
                If _voucherSeriesConfig.OptFld = 13 Then OP1 = True : VP1 = True : VP3 = True : VP4 = True : VP5 = True : VP6 = True : VP7 = True : VP8 = True : VP9 = True : OP2 = True : VP2 = True : VP10 = True : VP11 = True
                If _voucherSeriesConfig.OptFld = 14 Then OP1 = True : VP1 = True : VP3 = True : VP4 = True : VP5 = True : VP6 = True : VP7 = True : VP8 = True : VP9 = True : OP2 = True : VP2 = True : VP10 = True : VP11 = True : VP12 = True
                If _voucherSeriesConfig.OptFld = 15 Then OP1 = True : VP1 = True : VP3 = True : VP4 = True : VP5 = True : VP6 = True : VP7 = True : VP8 = True : VP9 = True : OP2 = True : VP2 = True : VP10 = True : VP11 = True : VP12 = True : VP13 = True
                If _voucherSeriesConfig.OptFld = 16 Then OP1 = True : VP1 = True : VP3 = True : VP4 = True : VP5 = True : VP6 = True : VP7 = True : VP8 = True : VP9 = True : OP2 = True : VP2 = True : VP10 = True : VP11 = True : VP12 = True : VP13 = True : VP14 = True
                If _voucherSeriesConfig.OptFld = 17 Then OP1 = True : VP1 = True : VP3 = True : VP4 = True : VP5 = True : VP6 = True : VP7 = True : VP8 = True : VP9 = True : OP2 = True : VP2 = True : VP10 = True : VP11 = True : VP12 = True : VP13 = True : VP14 = True : VP15 = True
                If _voucherSeriesConfig.OptFld = 18 Then OP1 = True : VP1 = True : VP3 = True : VP4 = True : VP5 = True : VP6 = True : VP7 = True : VP8 = True : VP9 = True : OP2 = True : VP2 = True : VP10 = True : VP11 = True : VP12 = True : VP13 = True : VP14 = True : VP15 = True : VP16 = True
                If _voucherSeriesConfig.OptFld = 19 Then OP1 = True : VP1 = True : VP3 = True : VP4 = True : VP5 = True : VP6 = True : VP7 = True : VP8 = True : VP9 = True : OP2 = True : VP2 = True : VP10 = True : VP11 = True : VP12 = True : VP13 = True : VP14 = True : VP15 = True : VP16 = True : VP17 = True
                If _voucherSeriesConfig.OptFld = 20 Then OP1 = True : VP1 = True : VP3 = True : VP4 = True : VP5 = True : VP6 = True : VP7 = True : VP8 = True : VP9 = True : OP2 = True : VP2 = True : VP10 = True : VP11 = True : VP12 = True : VP13 = True : VP14 = True : VP15 = True : VP16 = True : VP17 = True : VP18 = True

                ' The k-th flag in ladder order takes its caption from udtMasterOptionalFld(k-1),
                ' so the caption array must hold at least OptFld entries. With OptFld = 3, entries
                ' 0, 1 and 2 are read.
                If OP1 = True Then VP1D = _voucherSeriesConfig.udtMasterOptionalFld(0).Caption
                If VP1 = True Then VP2D = _voucherSeriesConfig.udtMasterOptionalFld(1).Caption
                If VP3 = True Then VP3D = _voucherSeriesConfig.udtMasterOptionalFld(2).Caption
                If VP4 = True Then VP4D = _voucherSeriesConfig.udtMasterOptionalFld(3).Caption
                If VP5 = True Then VP5D = _voucherSeriesConfig.udtMasterOptionalFld(4).Caption
                If VP6 = True Then VP6D = _voucherSeriesConfig.udtMasterOptionalFld(5).Caption
                If VP7 = True Then VP7D = _voucherSeriesConfig.udtMasterOptionalFld(6).Caption
                If VP8 = True Then VP8D = _voucherSeriesConfig.udtMasterOptionalFld(7).Caption
                If VP9 = True Then VP9D = _voucherSeriesConfig.udtMasterOptionalFld(8).Caption
                If OP2 = True Then OP1D = _voucherSeriesConfig.udtMasterOptionalFld(9).Caption
                If VP2 = True Then OP2D = _voucherSeriesConfig.udtMasterOptionalFld(10).Caption
                If VP10 = True Then OP3D = _voucherSeriesConfig.udtMasterOptionalFld(11).Caption
                If VP11 = True Then OP4D = _voucherSeriesConfig.udtMasterOptionalFld(12).Caption
                If VP12 = True Then OP5D = _voucherSeriesConfig.udtMasterOptionalFld(13).Caption
                If VP13 = True Then OP6D = _voucherSeriesConfig.udtMasterOptionalFld(14).Caption
                If VP14 = True Then OP7D = _voucherSeriesConfig.udtMasterOptionalFld(15).Caption
                If VP15 = True Then OP8D = _voucherSeriesConfig.udtMasterOptionalFld(16).Caption
                If VP16 = True Then OP9D = _voucherSeriesConfig.udtMasterOptionalFld(17).Caption
                If VP17 = True Then VP18D = _voucherSeriesConfig.udtMasterOptionalFld(18).Caption
                If VP18 = True Then VP19D = _voucherSeriesConfig.udtMasterOptionalFld(19).Caption
            End If


            ' For each flag, in ladder order, a column is added and vch1.OpN is appended to the
            ' GROUP BY text. The SELECT list and the row loop walk the same flags in the same
            ' order, which keeps opf1 to opf20 under these columns.
            If OP1 = True Then
                MastList.Columns.Add(VP1D, 100, HorizontalAlignment.Left)
                AddVch += ",vch1.Op1 "
            End If
            If VP1 = True Then
                MastList.Columns.Add(VP2D, 100, HorizontalAlignment.Left)
                AddVch += ",vch1.Op2 "
            End If
            If VP3 = True Then
                MastList.Columns.Add(VP3D, 100, HorizontalAlignment.Left)
                AddVch += ",vch1.Op3 "
            End If
            If VP4 = True Then
                MastList.Columns.Add(VP4D, 100, HorizontalAlignment.Left)
                AddVch += ",vch1.Op4 "
            End If
            If VP5 = True Then
                MastList.Columns.Add(VP5D, 100, HorizontalAlignment.Left)
                AddVch += ",vch1.Op5 "
            End If
            If VP6 = True Then
                MastList.Columns.Add(VP6D, 100, HorizontalAlignment.Left)
                AddVch += ",vch1.Op6 "
            End If
            If VP7 = True Then
                MastList.Columns.Add(VP7D, 100, HorizontalAlignment.Left)
                AddVch += ",vch1.Op7 "
            End If
            If VP8 = True Then
                MastList.Columns.Add(VP8D, 100, HorizontalAlignment.Left)
                AddVch += ",vch1.Op8 "
            End If
            If VP9 = True Then
                MastList.Columns.Add(VP9D, 100, HorizontalAlignment.Left)
                AddVch += ",vch1.Op9 "
            End If
            If OP2 = True Then
                MastList.Columns.Add(OP1D, 100, HorizontalAlignment.Left)
                AddVch += ",vch1.Op10 "
            End If
            If VP2 = True Then
                MastList.Columns.Add(OP2D, 100, HorizontalAlignment.Left)
                AddVch += ",vch1.Op11 "
            End If
            If VP10 = True Then
                MastList.Columns.Add(OP3D, 100, HorizontalAlignment.Left)
                AddVch += ",vch1.Op12 "
            End If
            If VP11 = True Then
                MastList.Columns.Add(OP4D, 100, HorizontalAlignment.Left)
                AddVch += ",vch1.Op13 "
            End If
            If VP12 = True Then
                MastList.Columns.Add(OP5D, 100, HorizontalAlignment.Left)
                AddVch += ",vch1.Op14 "
            End If
            If VP13 = True Then
                MastList.Columns.Add(OP6D, 100, HorizontalAlignment.Left)
                AddVch += ",vch1.Op15 "
            End If
            If VP14 = True Then
                MastList.Columns.Add(OP7D, 100, HorizontalAlignment.Left)
                AddVch += ",vch1.Op16 "
            End If
            If VP15 = True Then
                MastList.Columns.Add(OP8D, 100, HorizontalAlignment.Left)
                AddVch += ",vch1.Op17 "
            End If
            If VP16 = True Then
                MastList.Columns.Add(OP9D, 100, HorizontalAlignment.Left)
                AddVch += ",vch1.Op18 "
            End If
            If VP17 = True Then
                MastList.Columns.Add(VP18D, 100, HorizontalAlignment.Left)
                AddVch += ",vch1.Op19 "
            End If
            If VP18 = True Then
                MastList.Columns.Add(VP19D, 100, HorizontalAlignment.Left)
                AddVch += ",vch1.Op20 "
            End If
        End If

        grd(MastList)
        ' Details view is what shows column headers and subitems. In other views only the item
        ' text of each row would be visible.
        MastList.View = System.Windows.Forms.View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ShowMastColoums(NewMasterType, MastList)

        Dim AcctQry As String
        Dim Rst1, Rst2 As ADODB.Recordset

        Dim salesaccounts As String = ""
        ' ReportVchType is placed into "t2.trantype in (...)". It is "1" by default and "1,1001"
        ' when unapproved entries are included through switch 25.
        Dim ReportVchType As String = "1"


        If ReportFilters(25) = "Y" Then

            ReportVchType = "1,1001"
        End If

        loadHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Header line two shows the account selection mode from ReportFilters(0). The same mode
        ' picks the V80 or V1 filter later in the query, so the two lists of modes have to stay in
        ' step. A mode outside these five leaves the label unchanged here and adds no account
        ' filter.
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


        ' A single selected type is named in the header. Otherwise "All" is shown, matching the
        ' query, which filters on t1.v3 only in the ONE case.
        If ReportFilters(3) = "ONE" Then
            Lbl_Header3.Text = vchtype & " Type : " & ReportFilters(4)
        Else
            Lbl_Header3.Text = vchtype & " Type : All"
        End If

        ' The series header shows the raw ReportFilters(5) text, so an unrestricted report reads
        ' "Series Name : --All Series--".
        Lbl_Header4.Text = "Series Name : " & ReportFilters(5)

        ' Dates in ReportFilters(6) and (7) are parsed with CDate, which follows the current
        ' culture. They are shown through Date1ToString when the company date type equals
        ' DateFormatTag, and as two-digit day, two-digit month and four-digit year otherwise.
        If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
            Lbl_Header5.Text = "From : " & Date1ToString(CDate(ReportFilters(6))) & " To : " & Date1ToString(CDate(ReportFilters(7)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy")
        End If

        ' The query has the shape select * from (select * from (Tran2 part) as vv2 [union all
        ' cancelled part from tran1]) as v order by. In the Tran2 part, each group is one Tran2
        ' row and CCVch is 0. GrandTotal is the voucher's tran1 amount, and vchaproval and
        ' vchaproval1 carry t1.v40 and ApprovalStatus for the colouring test at the end of the
        ' loop.
        AcctQry = " select * from (select * from ( select t2.dated,t2.vchno,t2.vchcode,t2.srno, 0 as CCVch,t2.vchtype, t1.v40   as vchaproval, t1.ApprovalStatus   as vchaproval1"
        AcctQry = AcctQry & ",(select amount   from tran1 where vchcode=t2.vchcode) as GrandTotal"
        AcctQry = AcctQry & ",t2.seriescode,(select    name from master1  where  code=t2.seriescode) as seriescode1"
        ' ReportFilters(8) is inserted as a master1 column name, which decides which master field
        ' appears as the party name. It goes into the SQL text unquoted, so it has to be a valid
        ' column of master1.
        AcctQry = AcctQry & ",t2.V80,(select    " & ReportFilters(8) & " from master1   where  code = t2.V80) as AccountName "

        ' With items on, qty is t2.v145 followed by CV1, so return-style registers get negated
        ' quantities. price (v2) feeds List Price, and netamount (v43) is what the Rate column
        ' displays.
        If ReportFilters(12) = "Y" Then
            AcctQry = AcctQry & ",t2.mastercode1,(select name from master1 where code=t2.mastercode1) as ItemName"
            AcctQry = AcctQry & ",t2.v145 " & CV1 & "  as qty ,t2.v2 as price,t2.v43 as netamount,t2.v45 as netamount1"
            AddVch = AddVch & ",t2.mastercode1,t2.v145,t2.v2,t2.v43,t2.v45"
        End If

        If ReportFilters(22) = "Y" Then
            ' The material centre name is looked up from t2.mastercode2, and that code is added to
            ' the grouping so the correlated lookup stays valid.
            AcctQry = AcctQry & ",t2.mastercode2,(select Name from master1 where code =t2.mastercode2) as MaterialCentre"
            AddVch = AddVch & ",t2.mastercode2"
        End If

        ' City and state names are looked up through mm1, the party's master1 row joined on
        ' t2.v80. mm1.v18 and v19 are grouped so these correlated subqueries stay legal.
        If ReportFilters(20) = "Y" Then
            AcctQry = AcctQry & ",(select  name from master1  where code = mm1.v18) as CityName  "
            AcctQry = AcctQry & ",(select  name from master1   where code  = mm1.v19) as StateName "
            AddVch = AddVch & ",mm1.v18,mm1.v19"
        End If

        ' The sale or purchase type comes from t2.V81, with its name looked up from master1 for
        ' the type column.
        If ReportFilters(21) = "Y" Then
            AcctQry = AcctQry & ",t2.V81,(select name from master1   where  code = t2.V81) as SalePurType "
            AddVch = AddVch & ",t2.V81"
        End If

        ' The party's tax number field is grouped even when switch 9 is off, so only the SELECT
        ' item depends on that switch.
        If ReportOptions.Comp_GSTType <> "VAT" Then
            If ReportFilters(9) = "Y" Then
                AcctQry = AcctQry & ",mm1.t10   as GstNo"
            End If
            AddVch = AddVch & ",mm1.t10"
        Else
            If ReportFilters(9) = "Y" Then
                AcctQry = AcctQry & ",mm1.t7    as GstNo"
            End If
            AddVch = AddVch & ",mm1.t7"
        End If

        If ReportFilters(10) = "Y" Then
            AcctQry = AcctQry & ", mm1.t18 as MobileNo"
            AddVch = AddVch & ",mm1.t18"
        End If

        ' Tax totals are SUMs over the voucher's gstsummary rows joined by vchcode, each followed
        ' by CV1 so that return-style registers get negated totals. The join is by voucher, so
        ' line rows of one voucher carry voucher-wide figures, not per-line amounts. The loop
        ' takes them from the first line.
        If ReportFilters(11) = "Y" Then

            AcctQry = AcctQry & ",  sum(gst1.taxamt)" & CV1 & "   as TotalTaxableAmt "
            AcctQry = AcctQry & ",  sum(gst1.igstamt)" & CV1 & "   as TotalIgstAmt "
            AcctQry = AcctQry & ",  sum(gst1.cgstamt)" & CV1 & "   as TotalCgstAmt  "
            AcctQry = AcctQry & ",  sum(gst1.sgstamt)" & CV1 & "   as TotalSgstAmt "
            AcctQry = AcctQry & ",  sum(gst1.surchargeamt)" & CV1 & "  as TotalCessAmt "
            AcctQry = AcctQry & ",  sum(gst1.acessamt)" & CV1 & "   as TotalAcessAmt "
        End If

        ' Bill-and-ship details come from BillSettlement. When switch 15 is on, the loop prefers
        ' them for party name, state, tax number and mobile. These columns are grouped in a
        ' separate block right after the base GROUP BY list.
        If ReportFilters(15) = "Y" Then
            AcctQry = AcctQry & "   ,b1.PartyName  AS PartyBillShip"
            AcctQry = AcctQry & "       ,b1.Add1  AS add1BillShip"
            AcctQry = AcctQry & "       ,b1.Add2  AS add2BillShip"
            AcctQry = AcctQry & "      ,b1.Add3  AS add3BillShip"
            AcctQry = AcctQry & "      ,b1.Add4  AS add4BillShip"
            ' The bill-and-ship state is stored as a code in b1.StateName and is turned into a
            ' name here; b1.StateName is grouped as well.
            AcctQry = AcctQry & "      ,( select  Name FROM            Master1 WHERE        Code = b1.StateName ) AS statenameBillShip"
            AcctQry = AcctQry & "       ,b1.StateCode             AS statecodeBillShip"
            AcctQry = AcctQry & "       ,b1.MobileNo  AS mobilenoBillShip"
            AcctQry = AcctQry & "      ,b1.EmailID  AS emailidBillShip"
            AcctQry = AcctQry & "      ,b1.ITPAN  AS itpanBillShip"
            AcctQry = AcctQry & "     , b1.GSTTIN AS gsttinBillShip"
            AcctQry = AcctQry & "      ,b1.AadharNo  AS aadharnoBillShip"
        End If


        ' v22 to v31 hold up to five discount and five markup components. disfields and markfields
        ' read master1.v1 for the codes in v82 and v83. The loop uses that value as the number of
        ' components to join.
        If ReportFilters(19) = "Y" Then
            AcctQry = AcctQry & ",t2.v22,t2.v23,t2.v24,t2.v25,t2.v26,t2.v27,t2.v28,t2.v29,t2.v30,t2.v31 "
            AcctQry = AcctQry & ",t2.v82,(select v1 from master1 where code = t2.v82) as disfields"
            AcctQry = AcctQry & ",t2.v83,(select v1 from master1 where code = t2.v83) as markfields"
            AddVch = AddVch & ",t2.v22,t2.v23,t2.v24,t2.v25,t2.v26,t2.v27,t2.v28,t2.v29,t2.v30,t2.v31,t2.v82,t2.v83"
        End If
        ' OtherAmt5 is a correlated sum of v3 over the voucher's tran2 rows with trantype 2. It is
        ' selected on every run because the cancelled part supplies a matching 0.
        AcctQry = AcctQry & ",(select sum(t3.v3) from tran2 as t3 where t3.vchcode=t2.vchcode  and t3.trantype=2) as OtherAmt5"

        ' The user name and entry date come from the first CheckList row that matches the voucher
        ' code, method 1, type 2 and the voucher type.
        If ReportFilters(24) = "Y" Then
            AcctQry = AcctQry & ",(select top 1 UserName from CheckList where Vchcode = t2.vchcode and method=1 and Type=2 and TranMastType=t2.vchtype) as uname"
            AcctQry = AcctQry & ",(select top 1 EntryDate from CheckList where Vchcode = t2.vchcode and method=1 and Type=2 and TranMastType=t2.vchtype) as EntryDate1"
        End If

        ' Optional field values are selected as opf1 to opf20 under the same flags that added
        ' their columns and their GROUP BY entries.
        If ReportFilters(14) = "Y" Then
            If OP1 = True Then
                AcctQry = AcctQry & ",vch1.op1  as  opf1"
            End If
            If VP1 = True Then
                AcctQry = AcctQry & ",vch1.op2  as   opf2"
            End If
            If VP3 = True Then
                AcctQry = AcctQry & ",vch1.op3  as   opf3"
            End If
            If VP4 = True Then
                AcctQry = AcctQry & ",vch1.op4  as  opf4"
            End If
            If VP5 = True Then
                AcctQry = AcctQry & ",vch1.op5  as  opf5"
            End If
            If VP6 = True Then
                AcctQry = AcctQry & ",vch1.op6  as   opf6"
            End If
            If VP7 = True Then
                AcctQry = AcctQry & ",vch1.op7  as  opf7"
            End If
            If VP8 = True Then
                AcctQry = AcctQry & ",vch1.op8  as  opf8"
            End If
            If VP9 = True Then
                AcctQry = AcctQry & ",vch1.op9  as   opf9"
            End If
            If OP2 = True Then
                AcctQry = AcctQry & ",vch1.op10  as  opf10"
            End If
            If VP2 = True Then
                AcctQry = AcctQry & ",vch1.op11 as   opf11"
            End If
            If VP10 = True Then
                AcctQry = AcctQry & ",vch1.op12 as   opf12"
            End If
            If VP11 = True Then
                AcctQry = AcctQry & ",vch1.op13 as   opf13"
            End If
            If VP12 = True Then
                AcctQry = AcctQry & ",vch1.op14  as  opf14"
            End If
            If VP13 = True Then
                AcctQry = AcctQry & ",vch1.op15  as   opf15"
            End If
            If VP14 = True Then
                AcctQry = AcctQry & ",vch1.op16  as  opf16"
            End If
            If VP15 = True Then
                AcctQry = AcctQry & ",vch1.op17  as  opf17"
            End If
            If VP16 = True Then
                AcctQry = AcctQry & ",vch1.op18  as  opf18"
            End If
            If VP17 = True Then
                AcctQry = AcctQry & ",vch1.op19  as  opf19"
            End If
            If VP18 = True Then
                AcctQry = AcctQry & ",vch1.op20  as  opf20"
            End If
        End If

        ' Five left joins from Tran2 keep voucher lines that lack a header, settlement,
        ' other-info, GST summary or party row. The missing side comes back as NULL, and the loop
        ' tests IsDBNull before reading those fields.
        AcctQry = AcctQry & "  FROM            (((((Tran2 as t2"
        AcctQry = AcctQry & "   left join Tran1 as t1 on t1.vchcode = t2.vchcode)"
        AcctQry = AcctQry & "   left join BillSettlement as b1 on b1.vchcode = t2.vchcode)  "
        AcctQry = AcctQry & "   left join VchOtherInfo as vch1 on vch1.vchcode = t2.vchcode) "
        AcctQry = AcctQry & "   left join gstsummary as gst1 on gst1.vchcode = t2.vchcode) "
        AcctQry = AcctQry & "   left join master1 as mm1 on mm1.code = t2.v80) "
        AcctQry = AcctQry & " where t2.trantype in (" & ReportVchType & ") "
        ' Both ends of the range are inclusive (>= and <=). FormatDateLiteral renders the two
        ' parsed dates as SQL literals.
        AcctQry = AcctQry & " and t2.dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(6)), 0, False) & "  and t2.dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(7)), 0, False) & "  "
        If ReportFilters(25) = "N" Then
            ' Unless unapproved entries are requested, a voucher is kept when ApprovalStatus is 0
            ' or v40 is non-zero. The rows this drops are exactly the ones coloured maroon when
            ' switch 25 is "Y".
            AcctQry = AcctQry & "  and ((t1.ApprovalStatus = 0) OR (t1.V40 <> 0)) "
        End If
        ' Appends the register's voucher-type comparison and series filter, for example " and
        ' t2.vchtype = 10  and t2.seriescode = 17".
        AcctQry = AcctQry & "  and t2.vchtype" & VchCodeS & AbsolutePur & "  "
        ' Account filter on the party code V80, by selection mode. ONE resolves the account name
        ' with type 2. GROUP takes accounts whose parentgrp is in the converted group list, with
        ' -1 appended. SELECTED uses the code list held in ReportOptions.TempSelectedAccount, and
        ' CATEGORY goes through mastercategory with type 101. ALL adds nothing.
        If ReportFilters(0) = "ONE" Then
            AcctQry = AcctQry & " and t2.V80 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 2, 0) & ")"
        ElseIf ReportFilters(0) = "ALL" Then
        ElseIf ReportFilters(0) = "GROUP" Then
            AcctQry = AcctQry & " and t2.V80 in ( select code from master1 where parentgrp in (" & ConvStr2List(ReportFilters(1), False) & "-1))"
        ElseIf ReportFilters(0) = "SELECTED" Then
            ' ReportOptions.TempSelectedAccount is spliced as-is between the parentheses, so it
            ' must already hold a comma-separated list of account codes before this method runs.
            AcctQry = AcctQry & " and t2.V80 in (" & ReportOptions.TempSelectedAccount & ")"
        ElseIf ReportFilters(0) = "CATEGORY" Then
            AcctQry = AcctQry & " and t2.V80 in (select mastercode from mastercategory where catecode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 101, 0) & ")"
        End If
        ' A single sale or purchase type is matched on t1.v3 after its name is resolved with
        ' ChkVType, which the register branch set.
        If ReportFilters(3) = "ONE" Then
            AcctQry = AcctQry & " and t1.v3 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), ChkVType, 0) & ") "
        End If

        ' Without item details, only srno 1 of each voucher is read, giving one row per voucher.
        If ReportFilters(12) = "N" Then
            AcctQry = AcctQry & " and t2.srno = 1"
        End If
        ' The base GROUP BY list. Bill-and-ship fields and the AddVch list follow, and together
        ' they have to cover every plain column in the SELECT above.
        AcctQry = AcctQry & "  group by t2.dated,t2.vchno,t2.vchcode,t2.srno,t2.VchType,t1.v40,t1.ApprovalStatus,t2.SeriesCode,t2.v80"

        If ReportFilters(15) = "Y" Then
            AcctQry = AcctQry & "  ,b1.partyname,  b1.Add1 , b1.Add2 , b1.Add3 , b1.Add4, b1.StateName,b1.MobileNo,b1.EmailID,  b1.ITPAN , b1.GSTTIN , b1.AadharNo ,b1.StateCode "
        End If

        AcctQry = AcctQry & AddVch
        AcctQry = AcctQry & "  ) as vv2 "
        ' Cancelled vouchers (Cancelled <> 0 in tran1) are appended with UNION ALL, which needs
        ' the same number and order of columns as the Tran2 part. Each switch block below
        ' therefore emits constants, 0 or '', in the same position as its counterpart above. These
        ' rows carry CCVch = 1, srno 0 and GrandTotal 0.
        If ReportFilters(17) = "Y" Then
            AcctQry = AcctQry & " union all "
            AcctQry = AcctQry & " select dated,vchno,vchcode,0 as srno , 1 as CCVch,vchtype , v40 as vchaproval,ApprovalStatus as vchaproval1"
            AcctQry = AcctQry & ",0 as GrandTotal"
            AcctQry = AcctQry & ",seriescode,(select top 1 m1.name from master1 as m1 where m1.code=tran1.seriescode) as seriescode1"
            ' The party name for cancelled rows uses the same ReportFilters(8) column, read from
            ' the master1 row of tran1.V1, so both halves show the same field.
            AcctQry = AcctQry & ",V1,(select top 1 m1." & ReportFilters(8) & " from master1 as m1 where m1.code = tran1.V1) as AccountName "

            If ReportFilters(12) = "Y" Then
                AcctQry = AcctQry & ",0 as mastercode1,'' as ItemName"
                AcctQry = AcctQry & ",0  as qty ,0 as price,0 as netamount,0 as netamount1"
            End If

            If ReportFilters(22) = "Y" Then
                AcctQry = AcctQry & ",0 as mastercode2,'' as MaterialCentre"
            End If

            If ReportFilters(20) = "Y" Then
                ' For cancelled rows the party is tran1.V1, so city, state, tax number and mobile
                ' are reached through nested master1 lookups instead of the mm1 join.
                AcctQry = AcctQry & ",(select top 1 m1.name from master1 as m1 where m1.code in (select top 1 m1.V18 from master1 as m1 where m1.code = tran1.V1)) as CityName  "
            End If
            If ReportFilters(20) = "Y" Then
                AcctQry = AcctQry & ",(select top 1 m1.name from master1 as m1 where m1.code in (select top 1 m1.V19 from master1 as m1 where m1.code = tran1.V1)) as StateName "
            End If
            If ReportFilters(21) = "Y" Then
                AcctQry = AcctQry & ",V3,(select top 1 m1.name from master1 as m1 where m1.code = tran1.V3) as SalePurType "
            End If

            If ReportOptions.Comp_GSTType <> "VAT" Then
                If ReportFilters(9) = "Y" Then
                    AcctQry = AcctQry & ",(select top 1 m1.t10  from master1 as m1 where m1.code = tran1.V1) as GstNo"
                End If
            Else
                If ReportFilters(9) = "Y" Then
                    AcctQry = AcctQry & ",(select top 1 m1.t7  from master1 as m1 where m1.code = tran1.V1) as GstNo"
                End If
            End If

            If ReportFilters(10) = "Y" Then
                AcctQry = AcctQry & ",(select top 1 m1.t18  from master1 as m1 where m1.code = tran1.V1) as MobileNo"
            End If

            If ReportFilters(11) = "Y" Then
                AcctQry = AcctQry & ",0 as TotalTaxableAmt "
                AcctQry = AcctQry & ",0 as TotalIgstAmt "
                AcctQry = AcctQry & ",0 as TotalCgstAmt  "
                AcctQry = AcctQry & ",0 as TotalSgstAmt "
                AcctQry = AcctQry & ",0 as TotalCessAmt "
                AcctQry = AcctQry & ",0 as TotalAcessAmt "
            End If

            If ReportFilters(15) = "Y" Then
                AcctQry = AcctQry & " ,'' as PartyBillShip ,'' as add1BillShip ,'' as add2BillShip ,'' as add3BillShip ,'' as add4BillShip ,'' as statenameBillShip ,"
                AcctQry = AcctQry & " '' as statecodeBillShip ,'' as mobilenoBillShip ,'' as emailidBillShip ,'' as itpanBillShip ,'' as gsttinBillShip ,'' as aadharnoBillShip  "
            End If

            If ReportFilters(19) = "Y" Then
                AcctQry = AcctQry & ",0 as v22,0 as v23,0 as v24,0 as v25,0 as v26,0 as v27,0 as v28,0 as v29,0 as v30,0 as v31 "
                AcctQry = AcctQry & ",0 as v82,'' as disfields"
                AcctQry = AcctQry & ",0 as v83,'' as markfields"
            End If
            ' OtherAmt5 is 0 here to keep column positions equal with the Tran2 part, which
            ' selects it unconditionally.
            AcctQry = AcctQry & ",0 as OtherAmt5"

            If ReportFilters(24) = "Y" Then
                AcctQry = AcctQry & ",(select top 1 UserName from CheckList where Vchcode=tran1.vchcode and method=1 and Type=2 and TranMastType=tran1.vchtype) as uname"
                AcctQry = AcctQry & ",(select top 1 EntryDate from CheckList where Vchcode=tran1.vchcode and method=1 and Type=2 and TranMastType=tran1.vchtype) as EntryDate1"
            End If

            If ReportFilters(14) = "Y" Then
                If OP1 = True Then
                    AcctQry = AcctQry & ",'' as opf1"
                End If
                If VP1 = True Then
                    AcctQry = AcctQry & ",'' as opf2"
                End If
                If VP3 = True Then
                    AcctQry = AcctQry & ",'' as opf3"
                End If
                If VP4 = True Then
                    AcctQry = AcctQry & ",'' as opf4"
                End If
                If VP5 = True Then
                    AcctQry = AcctQry & ",'' as opf5"
                End If
                If VP6 = True Then
                    AcctQry = AcctQry & ",'' as opf6"
                End If
                If VP7 = True Then
                    AcctQry = AcctQry & ",'' as opf7"
                End If
                If VP8 = True Then
                    AcctQry = AcctQry & ",'' as opf8"
                End If
                If VP9 = True Then
                    AcctQry = AcctQry & ",'' as opf9"
                End If
                If OP2 = True Then
                    AcctQry = AcctQry & ",'' as opf10"
                End If
                If VP2 = True Then
                    AcctQry = AcctQry & ",'' as opf11"
                End If
                If VP10 = True Then
                    AcctQry = AcctQry & ",'' as opf12"
                End If
                If VP11 = True Then
                    AcctQry = AcctQry & ",'' as opf13"
                End If
                If VP12 = True Then
                    AcctQry = AcctQry & ",'' as opf14"
                End If
                If VP13 = True Then
                    AcctQry = AcctQry & ",'' as opf15"
                End If
                If VP14 = True Then
                    AcctQry = AcctQry & ",'' as opf16"
                End If
                If VP15 = True Then
                    AcctQry = AcctQry & ",'' as opf17"
                End If
                If VP16 = True Then
                    AcctQry = AcctQry & ",'' as opf18"
                End If
                If VP17 = True Then
                    AcctQry = AcctQry & ",'' as opf19"
                End If
                If VP18 = True Then
                    AcctQry = AcctQry & ",'' as opf20"
                End If
            End If

            ' The header-table filters mirror the Tran2 part with unaliased names: voucher type,
            ' cancellation, approval, the date range with AbsoluteSales, the account mode and the
            ' type.
            AcctQry = AcctQry & " from tran1 where  vchtype" & VchCodeS & " and Cancelled<>0 "
            If ReportFilters(25) = "N" Then
                AcctQry = AcctQry & "  and (ApprovalStatus = 0 or v40 <> 0) "
            End If
            AcctQry = AcctQry & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(6)), 0, False) & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(7)), 0, False) & AbsoluteSales & "  "
            If ReportFilters(0) = "ONE" Then
                AcctQry = AcctQry & " and V1 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 2, 0) & ")"
            ElseIf ReportFilters(0) = "ALL" Then
            ElseIf ReportFilters(0) = "GROUP" Then
                AcctQry = AcctQry & " and V1 in ( select code from master1 where parentgrp in (" & ConvStr2List(ReportFilters(1), False) & "-1))"
            ElseIf ReportFilters(0) = "SELECTED" Then
                AcctQry = AcctQry & " and V1 in (" & ReportOptions.TempSelectedAccount & ")"
            ElseIf ReportFilters(0) = "CATEGORY" Then
                AcctQry = AcctQry & " and V1 in (select mastercode from mastercategory where catecode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 101, 0) & ")"
            End If

            If ReportFilters(3) = "ONE" Then
                AcctQry = AcctQry & " and v3 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), ChkVType, 0) & ") "
            End If
        End If


        ' Sorting by date, voucher number, code, type and srno keeps the lines of one voucher
        ' adjacent and in srno order. The loop's change detection on prevvchcode relies on that
        ' adjacency.
        AcctQry = AcctQry & " ) as v order by dated,vchno,vchcode,vchtype,srno "

        Rst2 = New ADODB.Recordset
        ' The returned recordset drives the whole row loop; its RecordCount also feeds the
        ' progress percentage.
        Rst2 = AppGlobals.QueryExecutor.RunSqlQueryReturn(AcctQry, 1)


        ' ProgressCounter counts records read, starting at 1, so that the first record already
        ' shows a non-zero share.
        ProgressCounter = 1
        Rst1 = New ADODB.Recordset

        ' The per-voucher accumulators start empty and are reset again whenever the voucher code
        ' changes inside the loop.
        salesaccounts = "" : SalAmt = 0 : TaxAc = "" : TaxAmt = 0 : OtherAmt5 = 0 : ItemTax = 0
        ' prevvchcode starts at a large negative value, so the first record's code compares
        ' unequal and that record is handled as a new voucher.
        Dim prevvchcode As Long = -99999999999999, PrevSeriesCode As Long = -99999999999999
        Dim vchchange As Boolean = False
        Dim billpname As String = ""
        ' BeginUpdate suspends repainting until the EndUpdate after the loop, avoiding one redraw
        ' per added item.
        MastList.BeginUpdate()
        If Rst2.RecordCount > 0 Then
            Do While Rst2.EOF = False
                ' Abort check per record: when ReportOptions.reportAbort is True, the loop ends
                ' and the rows added so far stay. This method sets the flag True at its end and in
                ' the early exit, and no line here sets it False, so it has to be cleared before a
                ' call for rows to load.
                If ReportOptions.reportAbort = True Then Exit Do
                ' The percentage of records read is rounded by CInt using banker's rounding.
                ' Record 1 of 8 gives 12.5 and shows 12, record 3 of 8 gives 37.5 and shows 38,
                ' and the last record gives 100.
                PrgressBar.Value = CInt(ProgressCounter / Rst2.RecordCount * 100)
                ProgressCounter = ProgressCounter + 1

                ' Slots 0 to 54 are blanked per record so text from the previous row does not show
                ' in cells this row leaves unwritten. Slot 55 is not written.
                AMTARR(0) = ""
                AMTARR(1) = ""
                AMTARR(2) = ""
                AMTARR(3) = ""
                AMTARR(4) = ""
                AMTARR(5) = ""
                AMTARR(6) = ""
                AMTARR(7) = ""
                AMTARR(8) = ""
                AMTARR(9) = ""
                AMTARR(10) = ""
                AMTARR(11) = ""
                AMTARR(12) = ""
                AMTARR(13) = ""
                AMTARR(14) = ""
                AMTARR(15) = ""
                AMTARR(16) = ""
                AMTARR(17) = ""
                AMTARR(18) = ""
                AMTARR(19) = ""
                AMTARR(20) = ""
                AMTARR(21) = ""
                AMTARR(22) = ""
                AMTARR(23) = ""
                AMTARR(24) = ""
                AMTARR(25) = ""
                AMTARR(26) = ""
                AMTARR(27) = ""
                AMTARR(28) = ""
                AMTARR(29) = ""
                AMTARR(30) = ""
                AMTARR(31) = ""
                AMTARR(32) = ""
                AMTARR(33) = ""
                AMTARR(34) = ""
                AMTARR(35) = ""
                AMTARR(36) = ""
                AMTARR(37) = ""
                AMTARR(38) = ""
                AMTARR(39) = ""
                AMTARR(40) = ""
                AMTARR(41) = ""
                AMTARR(42) = ""
                AMTARR(43) = ""
                AMTARR(44) = ""
                AMTARR(45) = ""
                AMTARR(46) = ""
                AMTARR(47) = ""
                AMTARR(48) = ""
                AMTARR(49) = ""
                AMTARR(50) = ""
                AMTARR(51) = ""
                AMTARR(52) = ""
                AMTARR(53) = ""
                AMTARR(54) = ""
                billpname = ""
                ' vchchange decides whether voucher-level cells (date, number, party, bill amount,
                ' tax totals, accounts, user) are written for this row. With ReportFilters(16) =
                ' "Y" they are written on every line. Otherwise they are written on the first line
                ' of each voucher only, and later lines show blanks there.
                vchchange = False
                If ReportFilters(16) = "Y" Then
                    vchchange = True
                Else
                    If prevvchcode <> Rst2.Fields("Vchcode").Value Then
                        vchchange = True
                    End If
                    If prevvchcode = Rst2.Fields("Vchcode").Value Then
                        vchchange = False
                    End If
                End If
                ' Per-voucher work is keyed on the code change itself, not on vchchange. So
                ' repeating headers with switch 16 does not recompute ItemTax or rerun the account
                ' queries for each line.
                If prevvchcode <> Rst2.Fields("Vchcode").Value Then
                    salesaccounts = ""
                    SalAmt = 0
                    TaxAc = ""
                    TaxAmt = 0
                    OtherAmt5 = 0
                    ItemTax = 0
                    ' ItemTax adds up the six GST totals of the voucher, including the taxable
                    ' amount, and skips NULLs. For example, taxable 1000, CGST 90, SGST 90 and
                    ' NULL others give 1180. It is taken when srno is 1, so cancelled rows, which
                    ' have srno 0, keep 0.
                    If ReportFilters(11) = "Y" And Rst2.Fields("Srno").Value = 1 Then
                        If Not IsDBNull(Rst2.Fields("TotalTaxableAmt").Value) Then
                            ItemTax += CDbl(Rst2.Fields("TotalTaxableAmt").Value)
                        End If
                        If Not IsDBNull(Rst2.Fields("TotalIgstAmt").Value) Then
                            ItemTax += CDbl(Rst2.Fields("TotalIgstAmt").Value)
                        End If
                        If Not IsDBNull(Rst2.Fields("TotalCgstAmt").Value) Then
                            ItemTax += CDbl(Rst2.Fields("TotalCgstAmt").Value)
                        End If
                        If Not IsDBNull(Rst2.Fields("TotalSgstAmt").Value) Then
                            ItemTax += CDbl(Rst2.Fields("TotalSgstAmt").Value)
                        End If
                        If Not IsDBNull(Rst2.Fields("TotalCessAmt").Value) Then
                            ItemTax += CDbl(Rst2.Fields("TotalCessAmt").Value)
                        End If
                        If Not IsDBNull(Rst2.Fields("TotalAcessAmt").Value) Then
                            ItemTax += CDbl(Rst2.Fields("TotalAcessAmt").Value)
                        End If
                    End If
                    ' Account breakdown: two extra queries per voucher read its trantype 0 lines
                    ' whose account lies under parent group 123 and parent group 118 respectively.
                    ' The amounts add up while the name kept is the one from the last row read.
                    ' For example, accounts A at 500 and B at 300 give B and 800.
                    If ReportFilters(13) = "Y" And Rst2.Fields("Srno").Value = 1 Then
                        If Not IsDBNull(Rst2.Fields("OtherAmt5").Value) Then
                            OtherAmt5 = NumberToWords.FormatAmount(Rst2.Fields("OtherAmt5").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        ' The voucher code from the current record is concatenated into the SQL
                        ' text, and each result is read into Rst1, which is reused for both
                        ' queries.
                        SimpleQryStr = "select mastercode1,(select name from master1 where code=tran2.mastercode1) as salesaccount,sum(v3)  as salesamt from tran2 where vchcode=" & Rst2.Fields("vchcode").Value & "  and trantype=0 and mastercode1 in (select code from master1 where parentgrp =123)  group by mastercode1"
                        Rst1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(SimpleQryStr, 1)
                        If (Rst1.RecordCount > 0) Then
                            Do While Rst1.EOF = False
                                If Not IsDBNull(Rst1.Fields("salesaccount").Value) Then
                                    salesaccounts = Rst1.Fields("salesaccount").Value
                                End If
                                If Not IsDBNull(Rst1.Fields("salesamt").Value) Then
                                    SalAmt += Rst1.Fields("salesamt").Value
                                End If
                                Rst1.MoveNext()
                            Loop
                        End If
                        SimpleQryStr = "select mastercode1,(select name from master1 where code=tran2.mastercode1) as taxaccount,sum(v3) as taxamount from tran2 where vchcode=" & Rst2.Fields("vchcode").Value & "  and trantype=0 and mastercode1 in (select code from master1 where parentgrp =118) group by mastercode1"
                        Rst1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(SimpleQryStr, 1)
                        If (Rst1.RecordCount > 0) Then
                            Do While Rst1.EOF = False
                                If Not IsDBNull(Rst1.Fields("taxaccount").Value) Then
                                    TaxAc = Rst1.Fields("taxaccount").Value
                                End If
                                If Not IsDBNull(Rst1.Fields("taxamount").Value) Then
                                    TaxAmt += Rst1.Fields("taxamount").Value
                                End If
                                Rst1.MoveNext()
                            Loop
                        End If
                    End If
                End If


                ' rowcnt restarts at 0 and is incremented after each cell, so it names the next
                ' free slot, which is also the column index of the value written.
                rowcnt = 0
                ' When vchchange is False, the Else branch writes blanks into the same slots this
                ' branch would fill. That way the material centre and item cells that follow start
                ' at the same index on continuation lines.
                If vchchange = True Then
                    If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                        AMTARR(rowcnt) = Date1ToString(Rst2.Fields("dated").Value)
                    Else
                        AMTARR(rowcnt) = (Format(Rst2.Fields("dated").Value, "dd-MM-yyyy"))
                    End If
                    rowcnt = rowcnt + 1
                    AMTARR(rowcnt) = Trim(Rst2.Fields("vchno").Value)
                    rowcnt = rowcnt + 1
                    If ReportFilters(23) = "Y" Then
                        ' Vchtype2ShortName turns the numeric voucher type into the text shown in
                        ' the Vchtype column.
                        AMTARR(rowcnt) = AppGlobals.MasterData.Vchtype2ShortName(Rst2.Fields("vchtype").Value)
                        rowcnt = rowcnt + 1
                    End If
                    ' The party cell prefers the bill-and-ship party name when it is non-blank
                    ' after trimming, and falls back to the account name selected through
                    ' ReportFilters(8).
                    If ReportFilters(15) = "Y" Then
                        If Not IsDBNull(Rst2.Fields("PartyBillShip").Value) Then
                            billpname = Rst2.Fields("PartyBillShip").Value
                        End If
                        If Len(Trim(billpname)) > 0 Then
                            AMTARR(rowcnt) = Trim(billpname)
                        Else
                            If Not IsDBNull(Rst2.Fields("AccountName").Value) Then
                                AMTARR(rowcnt) = Rst2.Fields("AccountName").Value
                            End If
                        End If
                        rowcnt = rowcnt + 1
                    Else
                        If Not IsDBNull(Rst2.Fields("AccountName").Value) Then
                            AMTARR(rowcnt) = Rst2.Fields("AccountName").Value
                        End If
                        rowcnt = rowcnt + 1
                    End If
                    ' City comes from the party master. State comes from the bill-and-ship record
                    ' when switch 15 is on, and from the party master otherwise.
                    If ReportFilters(20) = "Y" Then
                        If Not IsDBNull(Rst2.Fields("CityName").Value) Then
                            AMTARR(rowcnt) = Rst2.Fields("CityName").Value
                        End If
                        rowcnt = rowcnt + 1
                        If ReportFilters(15) = "Y" Then
                            If Not IsDBNull(Rst2.Fields("statenameBillShip").Value) Then
                                AMTARR(rowcnt) = Rst2.Fields("statenameBillShip").Value
                            End If
                            rowcnt = rowcnt + 1
                        Else
                            If Not IsDBNull(Rst2.Fields("StateName").Value) Then
                                AMTARR(rowcnt) = Rst2.Fields("StateName").Value
                            End If
                            rowcnt = rowcnt + 1
                        End If
                    End If
                    ' The tax number and mobile cells follow one rule: the bill-and-ship value
                    ' when switch 15 is on, the party master value otherwise. A NULL leaves the
                    ' cell blank, but the slot is still consumed.
                    If ReportFilters(9) = "Y" Then
                        If ReportFilters(15) = "Y" Then
                            If Not IsDBNull(Rst2.Fields("gsttinBillShip").Value) Then
                                AMTARR(rowcnt) = Rst2.Fields("gsttinBillShip").Value
                            End If
                            rowcnt = rowcnt + 1
                        Else
                            If Not IsDBNull(Rst2.Fields("GstNo").Value) Then
                                AMTARR(rowcnt) = Rst2.Fields("GstNo").Value
                            End If
                            rowcnt = rowcnt + 1
                        End If
                    End If
                    If ReportFilters(10) = "Y" Then
                        If ReportFilters(15) = "Y" Then
                            If Not IsDBNull(Rst2.Fields("mobilenoBillShip").Value) Then

                                AMTARR(rowcnt) = Rst2.Fields("mobilenoBillShip").Value
                            End If
                            rowcnt = rowcnt + 1
                        Else
                            If Not IsDBNull(Rst2.Fields("MobileNo").Value) Then
                                AMTARR(rowcnt) = Rst2.Fields("MobileNo").Value
                            End If
                            rowcnt = rowcnt + 1
                        End If
                    End If
                    If ReportFilters(21) = "Y" Then
                        If Not IsDBNull(Rst2.Fields("SalePurType").Value) Then
                            AMTARR(rowcnt) = Rst2.Fields("SalePurType").Value
                        End If
                        rowcnt = rowcnt + 1
                    End If
                    ' Bill amount: voucher type 3 is scaled by RetInd, and other types use
                    ' GrandTotal as is. The footer adds it only when the voucher code changes, so
                    ' a voucher spread over several lines, or repeated through switch 16, is
                    ' counted once.
                    If ReportOptions.Comp_Country = "Pakistan" Then
                        If ReportFilters(11) = "N" Then
                            If Rst2.Fields("vchtype").Value = 3 Then
                                AMTARR(rowcnt) = NumberToWords.FormatAmount(Rst2.Fields("GrandTotal").Value * RetInd, 2)
                                If prevvchcode <> Rst2.Fields("Vchcode").Value Then
                                    ' This footer pattern recurs throughout. A blank footer cell
                                    ' is seeded with 0. The stored text is then added to the value
                                    ' by VB's implicit numeric conversion, and the sum is stored
                                    ' back as text formatted to two decimals.
                                    If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then
                                        Throw_Total_Footer(rowcnt) = 0
                                    End If
                                    Throw_Total_Footer(rowcnt) = NumberToWords.FormatAmount(Throw_Total_Footer(rowcnt) + CDbl(Rst2.Fields("GrandTotal").Value * RetInd), 2)
                                End If
                            Else
                                AMTARR(rowcnt) = NumberToWords.FormatAmount(Rst2.Fields("GrandTotal").Value, 2)
                                If prevvchcode <> Rst2.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then
                                        Throw_Total_Footer(rowcnt) = 0
                                    End If
                                    Throw_Total_Footer(rowcnt) = NumberToWords.FormatAmount(Throw_Total_Footer(rowcnt) + CDbl(Rst2.Fields("GrandTotal").Value), 2)
                                End If
                            End If
                            rowcnt = rowcnt + 1
                        End If
                    Else
                        If Rst2.Fields("vchtype").Value = 3 Then
                            AMTARR(rowcnt) = NumberToWords.FormatAmount(Rst2.Fields("GrandTotal").Value * RetInd, 2)
                            If prevvchcode <> Rst2.Fields("Vchcode").Value Then
                                If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then
                                    Throw_Total_Footer(rowcnt) = 0
                                End If
                                Throw_Total_Footer(rowcnt) = NumberToWords.FormatAmount(Throw_Total_Footer(rowcnt) + CDbl(Rst2.Fields("GrandTotal").Value * RetInd), 2)
                            End If
                        Else
                            AMTARR(rowcnt) = NumberToWords.FormatAmount(Rst2.Fields("GrandTotal").Value, 2)
                            If prevvchcode <> Rst2.Fields("Vchcode").Value Then
                                If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then
                                    Throw_Total_Footer(rowcnt) = 0
                                End If
                                Throw_Total_Footer(rowcnt) = NumberToWords.FormatAmount(Throw_Total_Footer(rowcnt) + CDbl(Rst2.Fields("GrandTotal").Value), 2)
                            End If
                        End If
                        rowcnt = rowcnt + 1
                    End If
                Else
                    ' Blank counterpart of the header cells. The same switches and country test
                    ' advance rowcnt by the same amounts as the branch above, keeping later line
                    ' cells in their columns.
                    AMTARR(rowcnt) = ""
                    rowcnt = rowcnt + 1
                    AMTARR(rowcnt) = ""
                    rowcnt = rowcnt + 1
                    If ReportFilters(23) = "Y" Then
                        AMTARR(rowcnt) = ""
                        rowcnt = rowcnt + 1
                    End If
                    AMTARR(rowcnt) = ""
                    rowcnt = rowcnt + 1
                    If ReportFilters(20) = "Y" Then
                        AMTARR(rowcnt) = ""
                        rowcnt = rowcnt + 1
                        AMTARR(rowcnt) = ""
                        rowcnt = rowcnt + 1
                    End If
                    If ReportFilters(9) = "Y" Then
                        AMTARR(rowcnt) = ""
                        rowcnt = rowcnt + 1
                    End If
                    If ReportFilters(10) = "Y" Then
                        AMTARR(rowcnt) = ""
                        rowcnt = rowcnt + 1
                    End If
                    If ReportFilters(21) = "Y" Then
                        AMTARR(rowcnt) = ""
                        rowcnt = rowcnt + 1
                    End If
                    If ReportOptions.Comp_Country = "Pakistan" Then
                        If ReportFilters(11) = "N" Then
                            AMTARR(rowcnt) = ""
                            rowcnt = rowcnt + 1
                        End If
                    Else
                        AMTARR(rowcnt) = ""
                        rowcnt = rowcnt + 1
                    End If
                End If
                ' Material centre and item cells are written on every row, because they describe
                ' the line, not the voucher.
                If ReportFilters(22) = "Y" Then
                    If Not IsDBNull(Rst2.Fields("MaterialCentre").Value) Then
                        AMTARR(rowcnt) = Rst2.Fields("MaterialCentre").Value
                    End If
                    rowcnt = rowcnt + 1
                End If
                If ReportFilters(12) = "Y" Then
                    AMTARR(rowcnt) = Rst2.Fields("ItemName").Value
                    rowcnt = rowcnt + 1
                    ' Quantity is formatted with the inventory quantity decimals and added to its
                    ' footer on each row, so the footer is the sum over all lines shown.
                    AMTARR(rowcnt) = changeNumericFormat(Rst2.Fields("qty").Value, AppGlobals.InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then
                        Throw_Total_Footer(rowcnt) = 0
                    End If
                    Throw_Total_Footer(rowcnt) = NumberToWords.FormatAmount(Throw_Total_Footer(rowcnt) + CDbl(Rst2.Fields("qty").Value), 2)
                    rowcnt = rowcnt + 1
                    If ReportFilters(18) = "Y" Then
                        AMTARR(rowcnt) = NumberToWords.FormatAmount(Rst2.Fields("price").Value, 2)
                        rowcnt = rowcnt + 1
                    End If
                    If ReportFilters(19) = "Y" Then
                        If AppGlobals.InventorySettings.EnableItemWiseDiscount = True Then
                            ' The discount text joins the first N components v22, v23 and so on
                            ' with " + ", where N is disfields. N = 2 with v22 = 5 and v23 = 2
                            ' gives "5 + 2". A blank disfields, or N outside 1 to 5, leaves the
                            ' cell empty. Markup below does the same with v27 to v31 and
                            ' markfields.
                            If Not IsDBNull(Rst2.Fields("disfields").Value) Then
                                AMTARR(rowcnt) = ""
                                If Len(Trim(Rst2.Fields("disfields").Value)) > 0 Then
                                    If Rst2.Fields("disfields").Value = 1 Then
                                        AMTARR(rowcnt) = Rst2.Fields("v22").Value
                                    End If
                                    If Rst2.Fields("disfields").Value = 2 Then
                                        AMTARR(rowcnt) = Rst2.Fields("v22").Value & " + " & Rst2.Fields("v23").Value
                                    End If
                                    If Rst2.Fields("disfields").Value = 3 Then
                                        AMTARR(rowcnt) = Rst2.Fields("v22").Value & " + " & Rst2.Fields("v23").Value & " + " & Rst2.Fields("v24").Value
                                    End If
                                    If Rst2.Fields("disfields").Value = 4 Then
                                        AMTARR(rowcnt) = Rst2.Fields("v22").Value & " + " & Rst2.Fields("v23").Value & " + " & Rst2.Fields("v24").Value & " + " & Rst2.Fields("v25").Value
                                    End If
                                    If Rst2.Fields("disfields").Value = 5 Then
                                        AMTARR(rowcnt) = Rst2.Fields("v22").Value & " + " & Rst2.Fields("v23").Value & " + " & Rst2.Fields("v24").Value & " + " & Rst2.Fields("v25").Value & " + " & Rst2.Fields("v26").Value
                                    End If

                                Else
                                    AMTARR(rowcnt) = ""
                                End If
                                rowcnt = rowcnt + 1
                            End If
                        End If
                        If AppGlobals.InventorySettings.EnableItemWiseMarkup = True Then
                            If Not IsDBNull(Rst2.Fields("markfields").Value) Then
                                AMTARR(rowcnt) = ""
                                If Len(Trim(Rst2.Fields("markfields").Value)) > 0 Then
                                    If Rst2.Fields("markfields").Value = 1 Then
                                        AMTARR(rowcnt) = Rst2.Fields("v27").Value
                                    End If
                                    If Rst2.Fields("markfields").Value = 2 Then
                                        AMTARR(rowcnt) = Rst2.Fields("v27").Value & " + " & Rst2.Fields("v28").Value
                                    End If
                                    If Rst2.Fields("markfields").Value = 3 Then
                                        AMTARR(rowcnt) = Rst2.Fields("v27").Value & " + " & Rst2.Fields("v28").Value & " + " & Rst2.Fields("v29").Value
                                    End If
                                    If Rst2.Fields("markfields").Value = 4 Then
                                        AMTARR(rowcnt) = Rst2.Fields("v27").Value & " + " & Rst2.Fields("v28").Value & " + " & Rst2.Fields("v29").Value & " + " & Rst2.Fields("v30").Value
                                    End If
                                    If Rst2.Fields("markfields").Value = 5 Then
                                        AMTARR(rowcnt) = Rst2.Fields("v27").Value & " + " & Rst2.Fields("v28").Value & " + " & Rst2.Fields("v29").Value & " + " & Rst2.Fields("v30").Value & " + " & Rst2.Fields("v31").Value
                                    End If
                                Else
                                    AMTARR(rowcnt) = ""
                                End If
                                rowcnt = rowcnt + 1
                            End If
                        End If
                    End If
                    ' The Rate column shows netamount (t2.v43), formatted with the currency
                    ' decimal places from the default settings.
                    AMTARR(rowcnt) = NumberToWords.FormatAmount(Rst2.Fields("netamount").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    rowcnt = rowcnt + 1
                End If
                If vchchange = True Then


                    ' Tax cells are filled on rows where vchchange is True, from the voucher-wide
                    ' totals. A NULL total leaves its cell blank, but rowcnt still advances, so
                    ' the cells after it keep their columns.
                    If ReportFilters(11) = "Y" Then

                        If ReportOptions.Comp_Country = "Pakistan" Then

                            If Not IsDBNull(Rst2.Fields("TotalTaxableAmt").Value) Then

                                ' Pakistan layout: the Tax Amt cell shows TotalSgstAmt, the Other
                                ' Amt cell shows the computed BillAmount, and the closing Bill
                                ' Amount cell shows GrandTotal.
                                AMTARR(rowcnt) = NumberToWords.FormatAmount(Rst2.Fields("TotalTaxableAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If prevvchcode <> Rst2.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then
                                        Throw_Total_Footer(rowcnt) = 0
                                    End If
                                    Throw_Total_Footer(rowcnt) = NumberToWords.FormatAmount(Throw_Total_Footer(rowcnt) + CDbl(Rst2.Fields("TotalTaxableAmt").Value), 2)
                                End If
                            End If

                            rowcnt = rowcnt + 1

                            If Not IsDBNull(Rst2.Fields("TotalSgstAmt").Value) Then

                                AMTARR(rowcnt) = NumberToWords.FormatAmount(Rst2.Fields("TotalSgstAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If prevvchcode <> Rst2.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then
                                        Throw_Total_Footer(rowcnt) = 0
                                    End If
                                    Throw_Total_Footer(rowcnt) = NumberToWords.FormatAmount(Throw_Total_Footer(rowcnt) + CDbl(Rst2.Fields("TotalSgstAmt").Value), 2)
                                End If
                            End If

                            rowcnt = rowcnt + 1


                            ' BillAmount is GrandTotal minus ItemTax times RetInd for voucher
                            ' types 2 and 3, and GrandTotal plus that term for types 9 and 10.
                            ' Other types give 0. For example, type 2 with GrandTotal 1250,
                            ' ItemTax 1180 and RetInd 1 gives 70.
                            Dim BillAmount As Double = 0

                            If Rst2.Fields("vchtype").Value = 9 Or Rst2.Fields("vchtype").Value = 10 Then

                                BillAmount = CDbl(Rst2.Fields("GrandTotal").Value) + (ItemTax * RetInd)

                            ElseIf Rst2.Fields("vchtype").Value = 2 Or Rst2.Fields("vchtype").Value = 3 Then

                                BillAmount = CDbl(Rst2.Fields("GrandTotal").Value) - (ItemTax * RetInd)

                            End If

                            If BillAmount < 0 Then
                                BillAmount = BillAmount
                            End If
                            AMTARR(rowcnt) = NumberToWords.FormatAmount(BillAmount, 2)

                            If prevvchcode <> Rst2.Fields("Vchcode").Value Then
                                If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then
                                    Throw_Total_Footer(rowcnt) = 0
                                End If
                                Throw_Total_Footer(rowcnt) = NumberToWords.FormatAmount(Throw_Total_Footer(rowcnt) + (BillAmount), 2)
                            End If

                            rowcnt = rowcnt + 1

                            If Rst2.Fields("vchtype").Value = 3 Then

                                ' The closing Bill Amount cell repeats the sign rule of the
                                ' non-breakdown bill column: type 3 is scaled by RetInd, and other
                                ' types show GrandTotal unchanged.
                                AMTARR(rowcnt) = NumberToWords.FormatAmount(Rst2.Fields("GrandTotal").Value * RetInd, 2)
                                If prevvchcode <> Rst2.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then
                                        Throw_Total_Footer(rowcnt) = 0
                                    End If
                                    Throw_Total_Footer(rowcnt) = NumberToWords.FormatAmount(Throw_Total_Footer(rowcnt) + CDbl(Rst2.Fields("GrandTotal").Value * RetInd), 2)
                                End If

                            Else

                                AMTARR(rowcnt) = NumberToWords.FormatAmount(Rst2.Fields("GrandTotal").Value, 2)
                                If prevvchcode <> Rst2.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then
                                        Throw_Total_Footer(rowcnt) = 0
                                    End If
                                    Throw_Total_Footer(rowcnt) = NumberToWords.FormatAmount(Throw_Total_Footer(rowcnt) + CDbl(Rst2.Fields("GrandTotal").Value), 2)
                                End If

                            End If

                            rowcnt = rowcnt + 1


                        ElseIf Not ReportOptions.Comp_Country = "India" Then
                            ' For companies outside India and Pakistan, the VAT Amt cell takes
                            ' TotalSgstAmt and the Import Tax cell takes TotalIgstAmt, matching
                            ' the column order taxable, VAT, import tax.
                            If Not IsDBNull(Rst2.Fields("TotalTaxableAmt").Value) Then
                                AMTARR(rowcnt) = NumberToWords.FormatAmount(Rst2.Fields("TotalTaxableAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If prevvchcode <> Rst2.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then
                                        Throw_Total_Footer(rowcnt) = 0
                                    End If
                                    Throw_Total_Footer(rowcnt) = NumberToWords.FormatAmount(Throw_Total_Footer(rowcnt) + CDbl(Rst2.Fields("TotalTaxableAmt").Value), 2)
                                End If
                            End If
                            rowcnt = rowcnt + 1
                            If Not IsDBNull(Rst2.Fields("TotalSgstAmt").Value) Then
                                AMTARR(rowcnt) = NumberToWords.FormatAmount(Rst2.Fields("TotalSgstAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If prevvchcode <> Rst2.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then
                                        Throw_Total_Footer(rowcnt) = 0
                                    End If
                                    Throw_Total_Footer(rowcnt) = NumberToWords.FormatAmount(Throw_Total_Footer(rowcnt) + CDbl(Rst2.Fields("TotalSgstAmt").Value), 2)
                                End If
                            End If
                            rowcnt = rowcnt + 1
                            If Not IsDBNull(Rst2.Fields("TotalIgstAmt").Value) Then
                                AMTARR(rowcnt) = NumberToWords.FormatAmount(Rst2.Fields("TotalIgstAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If prevvchcode <> Rst2.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then
                                        Throw_Total_Footer(rowcnt) = 0
                                    End If
                                    Throw_Total_Footer(rowcnt) = NumberToWords.FormatAmount(Throw_Total_Footer(rowcnt) + CDbl(Rst2.Fields("TotalIgstAmt").Value), 2)
                                End If
                            End If
                            rowcnt = rowcnt + 1


                            ' Cess cells exist only when either cess setting is on, matching the
                            ' column test. Only in that case do they advance rowcnt.
                            If ReportOptions.Comp_EnableCess = True Or AppGlobals.GstInfoSettings.EnableCess = True Then
                                If Not IsDBNull(Rst2.Fields("TotalCessAmt").Value) Then
                                    AMTARR(rowcnt) = NumberToWords.FormatAmount(Rst2.Fields("TotalCessAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If prevvchcode <> Rst2.Fields("Vchcode").Value Then
                                        If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then
                                            Throw_Total_Footer(rowcnt) = 0
                                        End If
                                        Throw_Total_Footer(rowcnt) = NumberToWords.FormatAmount(Throw_Total_Footer(rowcnt) + CDbl(Rst2.Fields("TotalCessAmt").Value), 2)
                                    End If
                                End If
                                rowcnt = rowcnt + 1
                            End If
                            If ReportOptions.Comp_EnableACess = True Or AppGlobals.GstInfoSettings.EnableAddCess = True Then
                                If Not IsDBNull(Rst2.Fields("TotalAcessAmt").Value) Then
                                    AMTARR(rowcnt) = NumberToWords.FormatAmount(Rst2.Fields("TotalAcessAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If prevvchcode <> Rst2.Fields("Vchcode").Value Then
                                        If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then
                                            Throw_Total_Footer(rowcnt) = 0
                                        End If
                                        Throw_Total_Footer(rowcnt) = NumberToWords.FormatAmount(Throw_Total_Footer(rowcnt) + CDbl(Rst2.Fields("TotalAcessAmt").Value), 2)
                                    End If
                                End If
                                rowcnt = rowcnt + 1
                            End If

                            ' Same BillAmount rule as for Pakistan, but a negative result is made
                            ' positive. For type 2, GrandTotal 1100 with ItemTax 1180 shows 80,
                            ' not -80. The Other Amt cell and its footer receive this value.
                            Dim BillAmount As Double = 0

                            If Rst2.Fields("vchtype").Value = 9 Or Rst2.Fields("vchtype").Value = 10 Then

                                BillAmount = CDbl(Rst2.Fields("GrandTotal").Value) + (ItemTax * RetInd)

                            ElseIf Rst2.Fields("vchtype").Value = 2 Or Rst2.Fields("vchtype").Value = 3 Then

                                BillAmount = CDbl(Rst2.Fields("GrandTotal").Value) - (ItemTax * RetInd)

                            End If

                            If BillAmount < 0 Then
                                BillAmount = BillAmount * -1
                            End If
                            AMTARR(rowcnt) = NumberToWords.FormatAmount(BillAmount, 2)

                            If prevvchcode <> Rst2.Fields("Vchcode").Value Then
                                If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then
                                    Throw_Total_Footer(rowcnt) = 0
                                End If
                                Throw_Total_Footer(rowcnt) = NumberToWords.FormatAmount(Throw_Total_Footer(rowcnt) + (BillAmount), 2)
                            End If

                            rowcnt = rowcnt + 1

                        Else
                            ' Indian layout, in column order: taxable, IGST, CGST, then SGST,
                            ' placed in whichever of the UTGST or SGST columns was added.
                            If Not IsDBNull(Rst2.Fields("TotalTaxableAmt").Value) Then
                                AMTARR(rowcnt) = NumberToWords.FormatAmount(Rst2.Fields("TotalTaxableAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If prevvchcode <> Rst2.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then
                                        Throw_Total_Footer(rowcnt) = 0
                                    End If
                                    Throw_Total_Footer(rowcnt) = NumberToWords.FormatAmount(Throw_Total_Footer(rowcnt) + CDbl(Rst2.Fields("TotalTaxableAmt").Value), 2)
                                End If
                            End If
                            rowcnt = rowcnt + 1
                            If Not IsDBNull(Rst2.Fields("TotalIgstAmt").Value) Then
                                AMTARR(rowcnt) = NumberToWords.FormatAmount(Rst2.Fields("TotalIgstAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If prevvchcode <> Rst2.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then
                                        Throw_Total_Footer(rowcnt) = 0
                                    End If
                                    Throw_Total_Footer(rowcnt) = NumberToWords.FormatAmount(Throw_Total_Footer(rowcnt) + CDbl(Rst2.Fields("TotalIgstAmt").Value), 2)
                                End If
                            End If
                            rowcnt = rowcnt + 1
                            If Not IsDBNull(Rst2.Fields("TotalCgstAmt").Value) Then
                                AMTARR(rowcnt) = NumberToWords.FormatAmount(Rst2.Fields("TotalCgstAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If prevvchcode <> Rst2.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then
                                        Throw_Total_Footer(rowcnt) = 0
                                    End If
                                    Throw_Total_Footer(rowcnt) = NumberToWords.FormatAmount(Throw_Total_Footer(rowcnt) + CDbl(Rst2.Fields("TotalCgstAmt").Value), 2)
                                End If
                            End If
                            rowcnt = rowcnt + 1
                            If Not IsDBNull(Rst2.Fields("TotalSgstAmt").Value) Then
                                AMTARR(rowcnt) = NumberToWords.FormatAmount(Rst2.Fields("TotalSgstAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If prevvchcode <> Rst2.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then
                                        Throw_Total_Footer(rowcnt) = 0
                                    End If
                                    Throw_Total_Footer(rowcnt) = NumberToWords.FormatAmount(Throw_Total_Footer(rowcnt) + CDbl(Rst2.Fields("TotalSgstAmt").Value), 2)
                                End If
                            End If
                            rowcnt = rowcnt + 1
                            If ReportOptions.Comp_EnableCess = True Or AppGlobals.GstInfoSettings.EnableCess = True Then
                                If Not IsDBNull(Rst2.Fields("TotalCessAmt").Value) Then
                                    AMTARR(rowcnt) = NumberToWords.FormatAmount(Rst2.Fields("TotalCessAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If prevvchcode <> Rst2.Fields("Vchcode").Value Then
                                        If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then
                                            Throw_Total_Footer(rowcnt) = 0
                                        End If
                                        Throw_Total_Footer(rowcnt) = NumberToWords.FormatAmount(Throw_Total_Footer(rowcnt) + CDbl(Rst2.Fields("TotalCessAmt").Value), 2)
                                    End If
                                End If
                                rowcnt = rowcnt + 1
                            End If
                            If ReportOptions.Comp_EnableACess = True Or AppGlobals.GstInfoSettings.EnableAddCess = True Then
                                If Not IsDBNull(Rst2.Fields("TotalAcessAmt").Value) Then
                                    AMTARR(rowcnt) = NumberToWords.FormatAmount(Rst2.Fields("TotalAcessAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If prevvchcode <> Rst2.Fields("Vchcode").Value Then
                                        If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then
                                            Throw_Total_Footer(rowcnt) = 0
                                        End If
                                        Throw_Total_Footer(rowcnt) = NumberToWords.FormatAmount(Throw_Total_Footer(rowcnt) + CDbl(Rst2.Fields("TotalAcessAmt").Value), 2)
                                    End If
                                End If
                                rowcnt = rowcnt + 1
                            End If

                            ' Again GrandTotal is adjusted by ItemTax and made non-negative before
                            ' it goes to the Other Amt cell and its footer, the last tax-block
                            ' column.
                            Dim BillAmount As Double = 0
                            If Rst2.Fields("vchtype").Value = 9 Or Rst2.Fields("vchtype").Value = 10 Then
                                BillAmount = CDbl(Rst2.Fields("GrandTotal").Value) + (ItemTax * RetInd)

                            ElseIf Rst2.Fields("vchtype").Value = 2 Or Rst2.Fields("vchtype").Value = 3 Then
                                BillAmount = CDbl(Rst2.Fields("GrandTotal").Value) - (ItemTax * RetInd)

                            End If

                            If BillAmount < 0 Then
                                BillAmount = BillAmount * -1
                            End If

                            AMTARR(rowcnt) = NumberToWords.FormatAmount(BillAmount, 2)

                            If prevvchcode <> Rst2.Fields("Vchcode").Value Then
                                If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then
                                    Throw_Total_Footer(rowcnt) = 0
                                End If
                                Throw_Total_Footer(rowcnt) = NumberToWords.FormatAmount(Throw_Total_Footer(rowcnt) + (BillAmount), 2)
                            End If

                            rowcnt = rowcnt + 1

                        End If
                    End If


                    ' Account breakdown cells from the per-voucher queries: account name, its
                    ' amount, tax account name and tax amount. Both amounts are added to their
                    ' footers whenever this block runs.
                    If ReportFilters(13) = "Y" Then
                        If Not IsDBNull(salesaccounts) Then
                            AMTARR(rowcnt) = salesaccounts
                            rowcnt = rowcnt + 1
                        Else
                            AMTARR(rowcnt) = ""
                            rowcnt = rowcnt + 1
                        End If
                        If Not IsDBNull(SalAmt) Then
                            AMTARR(rowcnt) = NumberToWords.FormatAmount(SalAmt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then
                                Throw_Total_Footer(rowcnt) = 0
                            End If
                            Throw_Total_Footer(rowcnt) = NumberToWords.FormatAmount(Throw_Total_Footer(rowcnt) + (SalAmt), 2)
                            rowcnt = rowcnt + 1
                        Else
                            AMTARR(rowcnt) = ""
                            rowcnt = rowcnt + 1
                        End If
                        If Not IsDBNull(TaxAc) Then
                            AMTARR(rowcnt) = TaxAc
                            rowcnt = rowcnt + 1
                        Else
                            AMTARR(rowcnt) = ""
                            rowcnt = rowcnt + 1
                        End If
                        If Not IsDBNull(TaxAmt) Then
                            ' For the purchase register, the tax amount is negated both for
                            ' display and for the footer; other registers show it with the stored
                            ' sign.
                            If NewMasterType = "PurchaseRegister" Then
                                AMTARR(rowcnt) = NumberToWords.FormatAmount(TaxAmt * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then
                                    Throw_Total_Footer(rowcnt) = 0
                                End If
                                Throw_Total_Footer(rowcnt) = NumberToWords.FormatAmount(Throw_Total_Footer(rowcnt) + (TaxAmt * -1), 2)
                            Else
                                AMTARR(rowcnt) = NumberToWords.FormatAmount(TaxAmt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then
                                    Throw_Total_Footer(rowcnt) = 0
                                End If
                                Throw_Total_Footer(rowcnt) = NumberToWords.FormatAmount(Throw_Total_Footer(rowcnt) + (TaxAmt), 2)
                            End If
                            rowcnt = rowcnt + 1
                        Else
                            AMTARR(rowcnt) = ""
                            rowcnt = rowcnt + 1
                        End If
                    End If
                End If
                If vchchange = True Then

                    ' The user name and entry date are written on rows where vchchange is True,
                    ' from the top-1 CheckList lookups in the query.
                    If ReportFilters(24) = "Y" Then
                        If Not IsDBNull(Rst2.Fields("uname").Value) Then
                            AMTARR(rowcnt) = Rst2.Fields("uname").Value
                        End If
                        rowcnt += 1
                        If Not IsDBNull(Rst2.Fields("EntryDate1").Value) Then
                            AMTARR(rowcnt) = Rst2.Fields("EntryDate1").Value
                        End If
                        rowcnt += 1
                    End If
                Else
                    rowcnt = rowcnt + 2
                End If

                ' Optional field codes are turned into names with MasterOptFldCode2Name and
                ' written on each row, in ladder order, under the same flags that created their
                ' columns.
                If ReportFilters(14) = "Y" Then
                    If OP1 = True Then
                        If Not IsDBNull(Rst2.Fields("opf1").Value) Then
                            AMTARR(rowcnt) = AppGlobals.MasterData.MasterOptFldCode2Name(Rst2.Fields("opf1").Value)
                        End If
                        rowcnt = rowcnt + 1
                    End If
                    If VP1 = True Then
                        If Not IsDBNull(Rst2.Fields("opf2").Value) Then
                            AMTARR(rowcnt) = AppGlobals.MasterData.MasterOptFldCode2Name(Rst2.Fields("opf2").Value)
                        End If
                        rowcnt = rowcnt + 1
                    End If
                    If VP3 = True Then
                        If Not IsDBNull(Rst2.Fields("opf3").Value) Then
                            AMTARR(rowcnt) = AppGlobals.MasterData.MasterOptFldCode2Name(Rst2.Fields("opf3").Value)
                        End If
                        rowcnt = rowcnt + 1
                    End If
                    If VP4 = True Then
                        If Not IsDBNull(Rst2.Fields("opf4").Value) Then
                            AMTARR(rowcnt) = AppGlobals.MasterData.MasterOptFldCode2Name(Rst2.Fields("opf4").Value)
                        End If
                        rowcnt = rowcnt + 1
                    End If
                    If VP5 = True Then
                        If Not IsDBNull(Rst2.Fields("opf5").Value) Then
                            AMTARR(rowcnt) = AppGlobals.MasterData.MasterOptFldCode2Name(Rst2.Fields("opf5").Value)
                        End If
                        rowcnt = rowcnt + 1
                    End If
                    If VP6 = True Then
                        If Not IsDBNull(Rst2.Fields("opf6").Value) Then
                            AMTARR(rowcnt) = AppGlobals.MasterData.MasterOptFldCode2Name(Rst2.Fields("opf6").Value)
                        End If
                        rowcnt = rowcnt + 1
                    End If
                    If VP7 = True Then
                        If Not IsDBNull(Rst2.Fields("opf7").Value) Then
                            AMTARR(rowcnt) = AppGlobals.MasterData.MasterOptFldCode2Name(Rst2.Fields("opf7").Value)
                        End If
                        rowcnt = rowcnt + 1
                    End If
                    If VP8 = True Then
                        If Not IsDBNull(Rst2.Fields("opf8").Value) Then
                            AMTARR(rowcnt) = AppGlobals.MasterData.MasterOptFldCode2Name(Rst2.Fields("opf8").Value)
                        End If
                        rowcnt = rowcnt + 1
                    End If
                    If VP9 = True Then
                        If Not IsDBNull(Rst2.Fields("opf9").Value) Then
                            AMTARR(rowcnt) = AppGlobals.MasterData.MasterOptFldCode2Name(Rst2.Fields("opf9").Value)
                        End If
                        rowcnt = rowcnt + 1
                    End If
                    If OP2 = True Then
                        If Not IsDBNull(Rst2.Fields("opf10").Value) Then
                            AMTARR(rowcnt) = AppGlobals.MasterData.MasterOptFldCode2Name(Rst2.Fields("opf10").Value)
                        End If
                        rowcnt = rowcnt + 1
                    End If
                    If VP2 = True Then
                        If Not IsDBNull(Rst2.Fields("opf11").Value) Then
                            AMTARR(rowcnt) = AppGlobals.MasterData.MasterOptFldCode2Name(Rst2.Fields("opf11").Value)
                        End If
                        rowcnt = rowcnt + 1
                    End If
                    If VP10 = True Then
                        If Not IsDBNull(Rst2.Fields("opf12").Value) Then
                            AMTARR(rowcnt) = AppGlobals.MasterData.MasterOptFldCode2Name(Rst2.Fields("opf12").Value)
                        End If
                        rowcnt = rowcnt + 1
                    End If
                    If VP11 = True Then
                        If Not IsDBNull(Rst2.Fields("opf13").Value) Then
                            AMTARR(rowcnt) = AppGlobals.MasterData.MasterOptFldCode2Name(Rst2.Fields("opf13").Value)
                        End If
                        rowcnt = rowcnt + 1
                    End If
                    If VP12 = True Then
                        If Not IsDBNull(Rst2.Fields("opf14").Value) Then
                            AMTARR(rowcnt) = AppGlobals.MasterData.MasterOptFldCode2Name(Rst2.Fields("opf14").Value)
                        End If
                        rowcnt = rowcnt + 1
                    End If
                    If VP13 = True Then
                        If Not IsDBNull(Rst2.Fields("opf15").Value) Then
                            AMTARR(rowcnt) = AppGlobals.MasterData.MasterOptFldCode2Name(Rst2.Fields("opf15").Value)
                        End If
                        rowcnt = rowcnt + 1
                    End If
                    If VP14 = True Then
                        If Not IsDBNull(Rst2.Fields("opf16").Value) Then
                            AMTARR(rowcnt) = AppGlobals.MasterData.MasterOptFldCode2Name(Rst2.Fields("opf16").Value)
                        End If
                        rowcnt = rowcnt + 1
                    End If
                    If VP15 = True Then
                        If Not IsDBNull(Rst2.Fields("opf17").Value) Then
                            AMTARR(rowcnt) = AppGlobals.MasterData.MasterOptFldCode2Name(Rst2.Fields("opf17").Value)
                        End If
                        rowcnt = rowcnt + 1
                    End If
                    If VP16 = True Then
                        If Not IsDBNull(Rst2.Fields("opf18").Value) Then
                            AMTARR(rowcnt) = AppGlobals.MasterData.MasterOptFldCode2Name(Rst2.Fields("opf18").Value)
                        End If
                        rowcnt = rowcnt + 1
                    End If
                    If VP17 = True Then
                        If Not IsDBNull(Rst2.Fields("opf19").Value) Then
                            AMTARR(rowcnt) = AppGlobals.MasterData.MasterOptFldCode2Name(Rst2.Fields("opf19").Value)
                        End If
                        rowcnt = rowcnt + 1
                    End If
                    If VP18 = True Then
                        If Not IsDBNull(Rst2.Fields("opf20").Value) Then
                            AMTARR(rowcnt) = AppGlobals.MasterData.MasterOptFldCode2Name(Rst2.Fields("opf20").Value)
                        End If
                        rowcnt = rowcnt + 1
                    End If
                End If

                ' prevvchcode is updated after every comparison for this record, so the tests
                ' above compare against the previous record's code. Moving this line earlier would
                ' make each row look like a continuation of its own voucher.
                prevvchcode = Rst2.Fields("Vchcode").Value
                PrevSeriesCode = Rst2.Fields("seriescode").Value
                ' FillListValues receives the finished AMTARR and the voucher code before the row
                ' is wrapped into a ListViewItem.
                FillListValues(MastList, AMTARR, Rst2.Fields("Vchcode").Value, 1, 1, 1, 0)

                ' Element 0 of AMTARR becomes the item text, and the remaining elements become
                ' subitems in column order.
                Dim lvi As New ListViewItem(AMTARR)
                ' Cancelled vouchers, marked by CCVch = 1 in the UNION part, are drawn in
                ' chocolate.
                If Rst2.Fields("CCVch").Value = 1 Then lvi.ForeColor = Color.Chocolate
                ' The Tag packs voucher code, voucher type and series code with a trailing
                ' separator, for example "4512;2;17;".
                lvi.Tag = Rst2.Fields("Vchcode").Value & ";" & Rst2.Fields("vchtype").Value & ";" & Rst2.Fields("seriescode").Value & ";"
                ' With unapproved entries included, a row whose v40 is 0 and whose ApprovalStatus
                ' is non-zero is drawn in maroon. That is exactly the case the approval filter
                ' drops otherwise. This test runs after the chocolate one, so maroon wins when
                ' both hold.
                If ReportFilters(25) = "Y" And Rst2.Fields("vchaproval").Value = 0 And Rst2.Fields("vchaproval1").Value <> 0 Then
                    lvi.ForeColor = Color.Maroon

                End If

                MastList.Items.Add(lvi)

                Rst2.MoveNext()
            Loop
        End If
        MastList.EndUpdate()
        ' Signals completion through the shared ReportOptions flags. Leaving reportAbort True
        ' stops the next load's loop at its first record unless the flag is cleared first.
        ReportOptions.tmpentercnt = True
        ReportOptions.reportAbort = True
        ' The progress bar is hidden and DoEvents lets the form repaint it before control returns
        ' to the caller.
        PrgressBar.Visible = False
        Application.DoEvents()


    End Sub


End Class
