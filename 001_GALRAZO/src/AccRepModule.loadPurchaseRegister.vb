' Builds the purchase register into a ListView: it lays out columns from the filter list, builds
' one SQL query whose select list mirrors those columns, then walks the recordset and adds one
' list row per record. ReportFilters is read by position throughout, so one index drives the
' header, the query and the cell-filling code, and the three must stay in step. Per-voucher
' amounts are shown and totalled only on the first row of each voucher, found by comparing each
' record's vchcode with the previous one. Running column totals go into Throw_Total_Footer at the
' cell's index, and ReportState flags let a second call stop a load in progress.
Partial Public Class AccRepModule

    ''' <summary>
    ''' ReportFilters is read only by position (0 to 19), so callers must fill every slot the
    ''' branches below touch with the exact strings compared here ("Y", "N", "ONE", "ALL", "GROUP",
    ''' "SELECTED", "CATEGORY", "--All Series--"); any other value simply matches no branch.
    ''' Throw_Total_Footer must have at least as many slots as the list has columns, because totals
    ''' are written at the same index as each cell.
    ''' </summary>
    Public Sub loadPurchaseRegister(ByRef LableHading As System.Windows.Forms.Label, ByVal PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' A call made while RefreshReport is checked and ReportReload is already True does not
        ' load anything; it only raises reportAbort, which the row loop below polls on every
        ' record. A load already running therefore stops at its next record.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            ' Hiding the bar and pumping messages here lets the form repaint at once instead of
            ' waiting for the running load to return.
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Setting ReportReload before any work means a later call with RefreshReport checked
            ' takes the stop branch above rather than starting a second load.
            ReportReload = True
            MastList.Items.Clear()
            MastList.Refresh()
            MastList.Columns.Clear()

            LableHading.Text = "Purchase Register"

            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Resets the header and footer labels and the shared footer totals array before any
            ' new totals are added to it; the same call is repeated before the header labels are
            ' filled further down.
            ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Dim TmpTotalFoot As Double = "99999999999.99"
            Dim ColumnIndex As Integer = 0
            ' The order of Columns.Add calls from here on is the order in which the row loop fills
            ' ItemArray through Colindex. Adding, removing or moving a column here without the
            ' matching change in the loop shifts every later cell and footer total one column out
            ' of place.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Party Name", 230, HorizontalAlignment.Left)

            ' Both branches add the column only when filter 9 is "Y"; Comp_GSTType only picks the
            ' caption, and the query below uses it again to pick which master column supplies the
            ' number.
            If ReportState.Comp_GSTType <> "VAT" Then
                If ReportFilters.Item(9) = "Y" Then
                    MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
                End If
            Else
                If ReportFilters.Item(9) = "Y" Then
                    MastList.Columns.Add("TRN/TIN No.", 100, HorizontalAlignment.Left)
                End If
            End If

            If ReportFilters.Item(10) = "Y" Then
                MastList.Columns.Add("Mobile No.", 100, HorizontalAlignment.Left)
            End If

            MastList.Columns.Add("Purchase Type", 150, HorizontalAlignment.Left)
            ' For Pakistan with the tax breakup on (filter 11 "Y"), Bill Amount is not added here
            ' but after the tax columns further down; every other case places it straight after
            ' Purchase Type.
            If ReportState.Comp_Country = "Pakistan" Then
                If ReportFilters.Item(11) = "N" Then
                    MastList.Columns.Add("Bill Amount", 150, HorizontalAlignment.Right)
                End If
            Else
                MastList.Columns.Add("Bill Amount", 150, HorizontalAlignment.Right)
            End If

            ' Filter 12 turns on item detail: one row per item line instead of one per voucher,
            ' with these four extra cells.
            If ReportFilters.Item(12) = "Y" Then
                MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
                MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Rate", 100, HorizontalAlignment.Right)
            End If

            ' Filter 11 adds a tax breakup whose layout depends on Comp_Country: 4 columns for
            ' Pakistan, 3 for any other country except India, and 5 to 7 for India. The loop later
            ' fills the same counts, or skips past them on continuation rows, so each count here
            ' must match both places.
            If ReportFilters.Item(11) = "Y" Then
                If ReportState.Comp_Country = "Pakistan" Then
                    MastList.Columns.Add("Taxable Amt", 140, HorizontalAlignment.Right)
                    MastList.Columns.Add("Tax Amt", 120, HorizontalAlignment.Right)
                    MastList.Columns.Add("Other Amt", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Bill Amount", 150, HorizontalAlignment.Right)
                Else
                    If ReportState.Comp_Country <> "India" Then
                        MastList.Columns.Add("Taxable Amount", 140, HorizontalAlignment.Right)
                        MastList.Columns.Add("VAT Amt", 120, HorizontalAlignment.Right)
                        MastList.Columns.Add("Import Tax", 120, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("Taxable Amount", 140, HorizontalAlignment.Right)
                        MastList.Columns.Add("IGST Amt", 120, HorizontalAlignment.Right)
                        MastList.Columns.Add("CGST Amt", 120, HorizontalAlignment.Right)
                        ' Only the caption changes with Comp_UTState; the loop fills this column
                        ' from TotalSgstAmt either way.
                        If ReportState.Comp_UTState = True Then
                            MastList.Columns.Add("UTGST Amt", 120, HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("SGST Amt", 120, HorizontalAlignment.Right)
                        End If
                        ' This cess test, and the additional cess test just below, are repeated
                        ' verbatim when filling cells and when skipping cells, so a column appears
                        ' and is accounted for under exactly the same condition in all three
                        ' places.
                        If ReportState.Comp_EnableCess Or AppGlobals.GstInfoSettings.EnableCess = True Then
                            MastList.Columns.Add("Cess Amt", 120, HorizontalAlignment.Right)
                        End If
                        If ReportState.Comp_EnableACess Or AppGlobals.GstInfoSettings.EnableAddCess = True Then
                            MastList.Columns.Add("Acess Amt", 120, HorizontalAlignment.Right)
                        End If
                        MastList.Columns.Add("Other Amt", 120, HorizontalAlignment.Right)
                    End If
                End If
            End If

            ' Filter 13 adds four columns whose values come from two extra queries run once per
            ' voucher in the loop.
            If ReportFilters.Item(13) = "Y" Then
                MastList.Columns.Add("Purchase Acc.", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Purchase Amt.", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Tax Acc.", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Tax Amt.", 120, HorizontalAlignment.Right)
            End If

            ' One flag per optional voucher field, numbered 5 to 24 so that CheckColN maps to
            ' optional field N minus 4 (CheckCol5 is field 1, CheckCol24 is field 20). The same
            ' flags later choose columns, select-list entries, union placeholders and cells, so
            ' all four stay aligned.
            Dim CheckCol5 As Boolean = False
            Dim CheckCol6 As Boolean = False
            Dim CheckCol7 As Boolean = False
            Dim CheckCol8 As Boolean = False
            Dim CheckCol9 As Boolean = False
            Dim CheckCol10 As Boolean = False
            Dim CheckCol11 As Boolean = False
            Dim CheckCol12 As Boolean = False
            Dim CheckCol13 As Boolean = False
            Dim CheckCol14 As Boolean = False
            Dim CheckCol15 As Boolean = False
            Dim CheckCol16 As Boolean = False
            Dim CheckCol17 As Boolean = False
            Dim CheckCol18 As Boolean = False
            Dim CheckCol19 As Boolean = False
            Dim CheckCol20 As Boolean = False
            Dim CheckCol21 As Boolean = False
            Dim CheckCol22 As Boolean = False
            Dim CheckCol23 As Boolean = False
            Dim CheckCol24 As Boolean = False

            ' Headers for the optional field columns; ColOpNCaption belongs to CheckCol(N+4).
            Dim ColOp1Caption As String = ""
            Dim ColOp2Caption As String = ""
            Dim ColOp3Caption As String = ""
            Dim ColOp4Caption As String = ""
            Dim ColOp5Caption As String = ""
            Dim ColOp6Caption As String = ""
            Dim ColOp7Caption As String = ""
            Dim ColOp8Caption As String = ""
            Dim ColOp9Caption As String = ""
            Dim ColOp10Caption As String = ""
            Dim ColOp11Caption As String = ""
            Dim ColOp12Caption As String = ""
            Dim ColOp13Caption As String = ""
            Dim ColOp14Caption As String = ""
            Dim ColOp15Caption As String = ""
            Dim ColOp16Caption As String = ""
            Dim ColOp17Caption As String = ""
            Dim ColOp18Caption As String = ""
            Dim ColOp19Caption As String = ""
            Dim ColOp20Caption As String = ""

            ' Collects extra grouping fields; each entry starts with a comma because the text is
            ' appended after the fixed group by list. Items are always added below (mastercode2,
            ' V81 and a GST column), so it is never only the leading space by the time it is used.
            Dim strFieldswithComma As String = " "
            ' Filter 14 turns on optional voucher fields. With every series selected all 20 are
            ' shown under generic captions; with one series only as many as that series'
            ' configuration declares are shown, under the captions it stores.
            If ReportFilters.Item(14) = "Y" Then
                ' Every series may define its own optional fields, so no single set of captions
                ' applies; all 20 columns are shown with captions Op1 to Op20.
                If ReportFilters.Item(5) = "--All Series--" Then
                    CheckCol5 = True
                    CheckCol6 = True
                    CheckCol7 = True
                    CheckCol8 = True
                    CheckCol9 = True
                    CheckCol10 = True
                    CheckCol11 = True
                    CheckCol12 = True
                    CheckCol13 = True
                    CheckCol14 = True
                    CheckCol15 = True
                    CheckCol16 = True
                    CheckCol17 = True
                    CheckCol18 = True
                    CheckCol19 = True
                    CheckCol20 = True
                    CheckCol21 = True
                    CheckCol22 = True
                    CheckCol23 = True
                    CheckCol24 = True

                    ColOp1Caption = "Op1"
                    ColOp2Caption = "Op2"
                    ColOp3Caption = "Op3"
                    ColOp4Caption = "Op4"
                    ColOp5Caption = "Op5"
                    ColOp6Caption = "Op6"
                    ColOp7Caption = "Op7"
                    ColOp8Caption = "Op8"
                    ColOp9Caption = "Op9"
                    ColOp10Caption = "Op10"
                    ColOp11Caption = "Op11"
                    ColOp12Caption = "Op12"
                    ColOp13Caption = "Op13"
                    ColOp14Caption = "Op14"
                    ColOp15Caption = "Op15"
                    ColOp16Caption = "Op16"
                    ColOp17Caption = "Op17"
                    ColOp18Caption = "Op18"
                    ColOp19Caption = "Op19"
                    ColOp20Caption = "Op20"
                Else
                    ' Loads the chosen series' configuration after converting the series name to
                    ' its code; the result is kept in the class field _voucherSeriesConfig, so it
                    ' outlives this call.
                    _voucherSeriesConfig = AppGlobals.Configuration.LoadVoucherSeriesConfig(AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters.Item(5), 2), "OptionalWindow", 0)
                    ' OptFld is a count: value n turns on the first n flags, CheckCol5 to
                    ' CheckCol(4+n). For example OptFld = 3 sets CheckCol5, CheckCol6 and
                    ' CheckCol7, giving three optional columns. A value outside 1 to 20, such as
                    ' 0, matches no branch and leaves every flag off, so no optional column is
                    ' added.
                    If _voucherSeriesConfig.OptFld = 1 Then
                        CheckCol5 = True
                    ElseIf _voucherSeriesConfig.OptFld = 2 Then
                        CheckCol5 = True
                        CheckCol6 = True

                    ElseIf _voucherSeriesConfig.OptFld = 3 Then
                        CheckCol5 = True
                        CheckCol6 = True
                        CheckCol7 = True

                    ElseIf _voucherSeriesConfig.OptFld = 4 Then
                        CheckCol5 = True
                        CheckCol6 = True
                        CheckCol7 = True
                        CheckCol8 = True

                    ElseIf _voucherSeriesConfig.OptFld = 5 Then
                        CheckCol5 = True
                        CheckCol6 = True
                        CheckCol7 = True
                        CheckCol8 = True
                        CheckCol9 = True

                    ElseIf _voucherSeriesConfig.OptFld = 6 Then
                        CheckCol5 = True
                        CheckCol6 = True
                        CheckCol7 = True
                        CheckCol8 = True
                        CheckCol9 = True
                        CheckCol10 = True

                    ElseIf _voucherSeriesConfig.OptFld = 7 Then
                        CheckCol5 = True
                        CheckCol6 = True
                        CheckCol7 = True
                        CheckCol8 = True
                        CheckCol9 = True
                        CheckCol10 = True
                        CheckCol11 = True

                    ElseIf _voucherSeriesConfig.OptFld = 8 Then
                        CheckCol5 = True
                        CheckCol6 = True
                        CheckCol7 = True
                        CheckCol8 = True
                        CheckCol9 = True
                        CheckCol10 = True
                        CheckCol11 = True
                        CheckCol12 = True

                    ElseIf _voucherSeriesConfig.OptFld = 9 Then
                        CheckCol5 = True
                        CheckCol6 = True
                        CheckCol7 = True
                        CheckCol8 = True
                        CheckCol9 = True
                        CheckCol10 = True
                        CheckCol11 = True
                        CheckCol12 = True
                        CheckCol13 = True

                    ElseIf _voucherSeriesConfig.OptFld = 10 Then
                        CheckCol5 = True
                        CheckCol6 = True
                        CheckCol7 = True
                        CheckCol8 = True
                        CheckCol9 = True
                        CheckCol10 = True
                        CheckCol11 = True
                        CheckCol12 = True
                        CheckCol13 = True
                        CheckCol14 = True

                    ElseIf _voucherSeriesConfig.OptFld = 11 Then
                        CheckCol5 = True
                        CheckCol6 = True
                        CheckCol7 = True
                        CheckCol8 = True
                        CheckCol9 = True
                        CheckCol10 = True
                        CheckCol11 = True
                        CheckCol12 = True
                        CheckCol13 = True
                        CheckCol14 = True
                        CheckCol15 = True

                    ElseIf _voucherSeriesConfig.OptFld = 12 Then
                        CheckCol5 = True
                        CheckCol6 = True
                        CheckCol7 = True
                        CheckCol8 = True
                        CheckCol9 = True
                        CheckCol10 = True
                        CheckCol11 = True
                        CheckCol12 = True
                        CheckCol13 = True
                        CheckCol14 = True
                        CheckCol15 = True
                        CheckCol16 = True

                    ElseIf _voucherSeriesConfig.OptFld = 13 Then
                        CheckCol5 = True
                        CheckCol6 = True
                        CheckCol7 = True
                        CheckCol8 = True
                        CheckCol9 = True
                        CheckCol10 = True
                        CheckCol11 = True
                        CheckCol12 = True
                        CheckCol13 = True
                        CheckCol14 = True
                        CheckCol15 = True
                        CheckCol16 = True
                        CheckCol17 = True

                    ElseIf _voucherSeriesConfig.OptFld = 14 Then
                        CheckCol5 = True
                        CheckCol6 = True
                        CheckCol7 = True
                        CheckCol8 = True
                        CheckCol9 = True
                        CheckCol10 = True
                        CheckCol11 = True
                        CheckCol12 = True
                        CheckCol13 = True
                        CheckCol14 = True
                        CheckCol15 = True
                        CheckCol16 = True
                        CheckCol17 = True
                        CheckCol18 = True

                    ElseIf _voucherSeriesConfig.OptFld = 15 Then
                        CheckCol5 = True
                        CheckCol6 = True
                        CheckCol7 = True
                        CheckCol8 = True
                        CheckCol9 = True
                        CheckCol10 = True
                        CheckCol11 = True
                        CheckCol12 = True
                        CheckCol13 = True
                        CheckCol14 = True
                        CheckCol15 = True
                        CheckCol16 = True
                        CheckCol17 = True
                        CheckCol18 = True
                        CheckCol19 = True

                    ElseIf _voucherSeriesConfig.OptFld = 16 Then
                        CheckCol5 = True
                        CheckCol6 = True
                        CheckCol7 = True
                        CheckCol8 = True
                        CheckCol9 = True
                        CheckCol10 = True
                        CheckCol11 = True
                        CheckCol12 = True
                        CheckCol13 = True
                        CheckCol14 = True
                        CheckCol15 = True
                        CheckCol16 = True
                        CheckCol17 = True
                        CheckCol18 = True
                        CheckCol19 = True
                        CheckCol20 = True


                    ElseIf _voucherSeriesConfig.OptFld = 17 Then
                        CheckCol5 = True
                        CheckCol6 = True
                        CheckCol7 = True
                        CheckCol8 = True
                        CheckCol9 = True
                        CheckCol10 = True
                        CheckCol11 = True
                        CheckCol12 = True
                        CheckCol13 = True
                        CheckCol14 = True
                        CheckCol15 = True
                        CheckCol16 = True
                        CheckCol17 = True
                        CheckCol18 = True
                        CheckCol19 = True
                        CheckCol20 = True
                        CheckCol21 = True

                    ElseIf _voucherSeriesConfig.OptFld = 18 Then
                        CheckCol5 = True
                        CheckCol6 = True
                        CheckCol7 = True
                        CheckCol8 = True
                        CheckCol9 = True
                        CheckCol10 = True
                        CheckCol11 = True
                        CheckCol12 = True
                        CheckCol13 = True
                        CheckCol14 = True
                        CheckCol15 = True
                        CheckCol16 = True
                        CheckCol17 = True
                        CheckCol18 = True
                        CheckCol19 = True
                        CheckCol20 = True
                        CheckCol21 = True
                        CheckCol22 = True


                    ElseIf _voucherSeriesConfig.OptFld = 19 Then
                        CheckCol5 = True
                        CheckCol6 = True
                        CheckCol7 = True
                        CheckCol8 = True
                        CheckCol9 = True
                        CheckCol10 = True
                        CheckCol11 = True
                        CheckCol12 = True
                        CheckCol13 = True
                        CheckCol14 = True
                        CheckCol15 = True
                        CheckCol16 = True
                        CheckCol17 = True
                        CheckCol18 = True
                        CheckCol19 = True
                        CheckCol20 = True
                        CheckCol21 = True
                        CheckCol22 = True
                        CheckCol23 = True

                    ElseIf _voucherSeriesConfig.OptFld = 20 Then
                        CheckCol5 = True
                        CheckCol6 = True
                        CheckCol7 = True
                        CheckCol8 = True
                        CheckCol9 = True
                        CheckCol10 = True
                        CheckCol11 = True
                        CheckCol12 = True
                        CheckCol13 = True
                        CheckCol14 = True
                        CheckCol15 = True
                        CheckCol16 = True
                        CheckCol17 = True
                        CheckCol18 = True
                        CheckCol19 = True
                        CheckCol20 = True
                        CheckCol21 = True
                        CheckCol22 = True
                        CheckCol23 = True
                        CheckCol24 = True

                    End If


                    ' Caption k comes from udtMasterOptionalFld(k-1); because flags are only ever
                    ' set as a leading run, these reads touch entries 0 to OptFld-1 only.
                    If CheckCol5 = True Then
                        ColOp1Caption = _voucherSeriesConfig.udtMasterOptionalFld(0).Caption
                    End If
                    If CheckCol6 = True Then
                        ColOp2Caption = _voucherSeriesConfig.udtMasterOptionalFld(1).Caption
                    End If
                    If CheckCol7 = True Then
                        ColOp3Caption = _voucherSeriesConfig.udtMasterOptionalFld(2).Caption
                    End If
                    If CheckCol8 = True Then
                        ColOp4Caption = _voucherSeriesConfig.udtMasterOptionalFld(3).Caption
                    End If
                    If CheckCol9 = True Then
                        ColOp5Caption = _voucherSeriesConfig.udtMasterOptionalFld(4).Caption
                    End If
                    If CheckCol10 = True Then
                        ColOp6Caption = _voucherSeriesConfig.udtMasterOptionalFld(5).Caption
                    End If
                    If CheckCol11 = True Then
                        ColOp7Caption = _voucherSeriesConfig.udtMasterOptionalFld(6).Caption
                    End If
                    If CheckCol12 = True Then
                        ColOp8Caption = _voucherSeriesConfig.udtMasterOptionalFld(7).Caption
                    End If
                    If CheckCol13 = True Then
                        ColOp9Caption = _voucherSeriesConfig.udtMasterOptionalFld(8).Caption
                    End If
                    If CheckCol14 = True Then
                        ColOp10Caption = _voucherSeriesConfig.udtMasterOptionalFld(9).Caption
                    End If
                    If CheckCol15 = True Then
                        ColOp11Caption = _voucherSeriesConfig.udtMasterOptionalFld(10).Caption
                    End If
                    If CheckCol16 = True Then
                        ColOp12Caption = _voucherSeriesConfig.udtMasterOptionalFld(11).Caption
                    End If
                    If CheckCol17 = True Then
                        ColOp13Caption = _voucherSeriesConfig.udtMasterOptionalFld(12).Caption
                    End If
                    If CheckCol18 = True Then
                        ColOp14Caption = _voucherSeriesConfig.udtMasterOptionalFld(13).Caption
                    End If
                    If CheckCol19 = True Then
                        ColOp15Caption = _voucherSeriesConfig.udtMasterOptionalFld(14).Caption
                    End If
                    If CheckCol20 = True Then
                        ColOp16Caption = _voucherSeriesConfig.udtMasterOptionalFld(15).Caption
                    End If
                    If CheckCol21 = True Then
                        ColOp17Caption = _voucherSeriesConfig.udtMasterOptionalFld(16).Caption
                    End If
                    If CheckCol22 = True Then
                        ColOp18Caption = _voucherSeriesConfig.udtMasterOptionalFld(17).Caption
                    End If
                    If CheckCol23 = True Then
                        ColOp19Caption = _voucherSeriesConfig.udtMasterOptionalFld(18).Caption
                    End If
                    If CheckCol24 = True Then
                        ColOp20Caption = _voucherSeriesConfig.udtMasterOptionalFld(19).Caption
                    End If


                End If


                ' Each flag adds its column and also appends vch1.OpN to the group by fields,
                ' because the select below returns vch1.opN without aggregating it.
                If CheckCol5 = True Then
                    MastList.Columns.Add(ColOp1Caption, 100, HorizontalAlignment.Left)
                    strFieldswithComma = strFieldswithComma & ",vch1.Op1 "
                End If
                If CheckCol6 = True Then
                    MastList.Columns.Add(ColOp2Caption, 100, HorizontalAlignment.Left)
                    strFieldswithComma = strFieldswithComma & ",vch1.Op2 "

                End If
                If CheckCol7 = True Then
                    MastList.Columns.Add(ColOp3Caption, 100, HorizontalAlignment.Left)
                    strFieldswithComma = strFieldswithComma & ",vch1.Op3 "

                End If
                If CheckCol8 = True Then
                    MastList.Columns.Add(ColOp4Caption, 100, HorizontalAlignment.Left)
                    strFieldswithComma = strFieldswithComma & ",vch1.Op4 "

                End If
                If CheckCol9 = True Then
                    MastList.Columns.Add(ColOp5Caption, 100, HorizontalAlignment.Left)
                    strFieldswithComma = strFieldswithComma & ",vch1.Op5 "

                End If
                If CheckCol10 = True Then
                    MastList.Columns.Add(ColOp6Caption, 100, HorizontalAlignment.Left)
                    strFieldswithComma = strFieldswithComma & ",vch1.Op6 "

                End If
                If CheckCol11 = True Then
                    MastList.Columns.Add(ColOp7Caption, 100, HorizontalAlignment.Left)
                    strFieldswithComma = strFieldswithComma & ",vch1.Op7 "

                End If
                If CheckCol12 = True Then
                    MastList.Columns.Add(ColOp8Caption, 100, HorizontalAlignment.Left)
                    strFieldswithComma = strFieldswithComma & ",vch1.Op8 "

                End If
                If CheckCol13 = True Then
                    MastList.Columns.Add(ColOp9Caption, 100, HorizontalAlignment.Left)
                    strFieldswithComma = strFieldswithComma & ",vch1.Op9 "

                End If
                If CheckCol14 = True Then
                    MastList.Columns.Add(ColOp10Caption, 100, HorizontalAlignment.Left)
                    strFieldswithComma = strFieldswithComma & ",vch1.Op10 "

                End If
                If CheckCol15 = True Then
                    MastList.Columns.Add(ColOp11Caption, 100, HorizontalAlignment.Left)
                    strFieldswithComma = strFieldswithComma & ",vch1.Op11 "

                End If
                If CheckCol16 = True Then
                    MastList.Columns.Add(ColOp12Caption, 100, HorizontalAlignment.Left)
                    strFieldswithComma = strFieldswithComma & ",vch1.Op12 "

                End If
                If CheckCol17 = True Then
                    MastList.Columns.Add(ColOp13Caption, 100, HorizontalAlignment.Left)
                    strFieldswithComma = strFieldswithComma & ",vch1.Op13 "

                End If
                If CheckCol18 = True Then
                    MastList.Columns.Add(ColOp14Caption, 100, HorizontalAlignment.Left)
                    strFieldswithComma = strFieldswithComma & ",vch1.Op14 "

                End If
                If CheckCol19 = True Then
                    MastList.Columns.Add(ColOp15Caption, 100, HorizontalAlignment.Left)
                    strFieldswithComma = strFieldswithComma & ",vch1.Op15 "

                End If
                If CheckCol20 = True Then
                    MastList.Columns.Add(ColOp16Caption, 100, HorizontalAlignment.Left)
                    strFieldswithComma = strFieldswithComma & ",vch1.Op16 "

                End If
                If CheckCol21 = True Then
                    MastList.Columns.Add(ColOp17Caption, 100, HorizontalAlignment.Left)
                    strFieldswithComma = strFieldswithComma & ",vch1.Op17 "

                End If
                If CheckCol22 = True Then
                    MastList.Columns.Add(ColOp18Caption, 100, HorizontalAlignment.Left)
                    strFieldswithComma = strFieldswithComma & ",vch1.Op18 "

                End If
                If CheckCol23 = True Then
                    MastList.Columns.Add(ColOp19Caption, 100, HorizontalAlignment.Left)
                    strFieldswithComma = strFieldswithComma & ",vch1.Op19 "

                End If
                If CheckCol24 = True Then
                    MastList.Columns.Add(ColOp20Caption, 100, HorizontalAlignment.Left)
                    strFieldswithComma = strFieldswithComma & ",vch1.Op20 "

                End If

            End If

            ' Styling and saved widths are applied only after every column exists, so
            ' LoadColumnWidths sees the final column set under the "PurchaseRegister" key.
            ApplyListViewStyle(MastList)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            LoadColumnWidths("PurchaseRegister", MastList)
            ' 42 cells, indices 0 to 41, one per column in the order the headers were added. A row
            ' that needs more than 42 cells raises IndexOutOfRangeException.
            Dim ItemArray(41) As String
            ' Inserted verbatim into "t2.trantype in (...)"; filter 19 "Y" widens it to two
            ' trantype values and also lifts the approval condition further down.
            Dim PurchaseType As String = "1"
            If ReportFilters.Item(19) = "Y" Then
                PurchaseType = "1,1001"
            End If
            ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Header lines echo the account, purchase-type, series and date filters; the same
            ' filter values drive the WHERE clauses below.
            If ReportFilters.Item(0) = "ONE" Then
                Lbl_Header2.Text = "Account Name : " & ReportFilters.Item(2)
            ElseIf ReportFilters.Item(0) = "ALL" Then
                Lbl_Header2.Text = "Account Name   : All"

            ElseIf ReportFilters.Item(0) = "GROUP" Then
                Lbl_Header2.Text = "Account Group : " & ReportFilters.Item(1)

            ElseIf ReportFilters.Item(0) = "SELECTED" Then
                Lbl_Header2.Text = "Account Name   : Selected"

            ElseIf ReportFilters.Item(0) = "CATEGORY" Then
                Lbl_Header2.Text = "Account Category : " & ReportFilters.Item(2)
            End If
            If ReportFilters.Item(3) = "ONE" Then
                Lbl_Header3.Text = "Purchase Type : " & ReportFilters.Item(4)
            Else
                Lbl_Header3.Text = "Purchase Type : All"
            End If
            Lbl_Header4.Text = "Series Name : " & ReportFilters.Item(5)
            ' With the company date type equal to DateFormatTag the range is shown through
            ' ConvForeignDate; otherwise it is shown as day-month-year with a four-digit year.
            If ReportState.Comp_CompanyDateType = DateFormatTag Then
                Lbl_Header5.Text = "From : " & ConvForeignDate(CDate(ReportFilters.Item(6))) & " To : " & ConvForeignDate(CDate(ReportFilters.Item(7)))
            Else
                Lbl_Header5.Text = "From : " & Format(CType(ReportFilters.Item(6), Date), "dd-MM-yyyy") & " To : " & Format(CType(ReportFilters.Item(7), Date), "dd-MM-yyyy")
            End If

            ' Shape of the query: an inner grouped select over Tran2 aliased vv2, optionally
            ' joined by union all to a select of cancelled vouchers from tran1, all wrapped in an
            ' outer select aliased v that sorts. Both halves of the union must list the same
            ' columns in the same order, which is why each optional piece here has a twin in the
            ' union half.
            Dim qrystr As String = ""
            qrystr = " select * from (select * from ( select t2.dated,t2.vchno,t2.vchcode,t2.srno, 0 as CCVch,t2.vchtype, t1.v40   as vchaproval, t1.ApprovalStatus   as vchaproval1"
            ' GrandTotal is the voucher amount from tran1; it is read once per voucher in the
            ' loop, however many item rows the voucher has.
            qrystr = qrystr & ",(select amount from tran1 where vchcode=t2.vchcode) as GrandTotal"
            qrystr = qrystr & ",t2.seriescode,(select    name from master1  where  code=t2.seriescode) as seriescode1"
            ' ReportFilters item 8 is pasted in as a column name of master1, so it must name an
            ' existing master1 column; its value becomes the AccountName shown in the Party Name
            ' cell.
            qrystr = qrystr & ",t2.V80,(select    " & ReportFilters.Item(8) & " from master1   where  code = t2.V80) as AccountName "
            If ReportFilters.Item(12) = "Y" Then
                qrystr = qrystr & ",t2.mastercode1,(select name from master1 where code=t2.mastercode1) as ItemName"
                ' The loop reads qty, ItemName and netamount; price and netamount1 are selected
                ' but never read there.
                qrystr = qrystr & ",t2.v145 * -1  as qty ,t2.v2 as price,t2.v43 as netamount,t2.v45 as netamount1"
                strFieldswithComma = strFieldswithComma & ",t2.mastercode1,t2.v145,t2.v2,t2.v43,t2.v45"
            End If
            ' MaterialCentre is selected whether or not item detail is on, and the union half
            ' always selects a matching pair, keeping the two halves the same width.
            qrystr = qrystr & ",t2.mastercode2,(select Name from master1 where code =t2.mastercode2) as MaterialCentre"
            strFieldswithComma = strFieldswithComma & ",t2.mastercode2"
            qrystr = qrystr & ",t2.V81,(select name from master1   where  code = t2.V81) as SalePurType "
            strFieldswithComma = strFieldswithComma & ",t2.V81"
            ' GstNo comes from master1 column t10, or t7 when Comp_GSTType is "VAT"; the chosen
            ' column always goes into the grouping list even when GstNo itself is not selected.
            If ReportState.Comp_GSTType <> "VAT" Then
                If ReportFilters.Item(9) = "Y" Then
                    qrystr = qrystr & ",mm1.t10   as GstNo"
                End If
                strFieldswithComma = strFieldswithComma & ",mm1.t10"
            Else
                If ReportFilters.Item(9) = "Y" Then
                    qrystr = qrystr & ",mm1.t7    as GstNo"
                End If
                strFieldswithComma = strFieldswithComma & ",mm1.t7"
            End If

            If ReportFilters.Item(10) = "Y" Then
                qrystr = qrystr & ", mm1.t18 as MobileNo"
                strFieldswithComma = strFieldswithComma & ",mm1.t18"
            End If


            ' These sums aggregate the gstsummary rows joined for the voucher within each group of
            ' the group by; TotalSgstAmt also feeds the UTGST, VAT and Pakistan Tax columns in the
            ' loop.
            If ReportFilters.Item(11) = "Y" Then
                qrystr = qrystr & ",  sum(gst1.taxamt)   as TotalTaxableAmt "
                qrystr = qrystr & ",  sum(gst1.igstamt)   as TotalIgstAmt "
                qrystr = qrystr & ",  sum(gst1.cgstamt)   as TotalCgstAmt  "
                qrystr = qrystr & ",  sum(gst1.sgstamt)   as TotalSgstAmt "
                qrystr = qrystr & ",  sum(gst1.surchargeamt)  as TotalCessAmt "
                qrystr = qrystr & ",  sum(gst1.acessamt)   as TotalAcessAmt "


            End If
            ' Filter 15 swaps party details for those stored in BillSettlement; the loop then
            ' reads PartyBillShip, gsttinBillShip and mobilenoBillShip instead of the
            ' master-derived values.
            If ReportFilters.Item(15) = "Y" Then
                qrystr = qrystr & "   ,b1.PartyName  AS PartyBillShip"
                qrystr = qrystr & "       ,b1.Add1  AS add1BillShip"
                qrystr = qrystr & "       ,b1.Add2  AS add2BillShip"
                qrystr = qrystr & "      ,b1.Add3  AS add3BillShip"
                qrystr = qrystr & "      ,b1.Add4  AS add4BillShip"
                qrystr = qrystr & "      ,( select  Name FROM            Master1 WHERE        Code = b1.StateName ) AS statenameBillShip"
                qrystr = qrystr & "       ,b1.StateCode             AS statecodeBillShip"
                qrystr = qrystr & "       ,b1.MobileNo  AS mobilenoBillShip"
                qrystr = qrystr & "      ,b1.EmailID  AS emailidBillShip"
                qrystr = qrystr & "      ,b1.ITPAN  AS itpanBillShip"
                qrystr = qrystr & "     , b1.GSTTIN AS gsttinBillShip"
                qrystr = qrystr & "      ,b1.AadharNo  AS aadharnoBillShip"
            End If
            ' OtherAmt5 sums v3 over the voucher's Tran2 lines with trantype 2; it is filled into
            ' the Other Amt cells.
            qrystr = qrystr & ",(select sum(t.v3) from tran2 as t where t.vchcode=t2.vchcode  and trantype=2) as OtherAmt5"

            ' The optional fields are aliased opf1 to opf20 so the loop reads them by those names;
            ' the aliases must match the rs.Fields names used there.
            If ReportFilters.Item(14) = "Y" Then
                If CheckCol5 = True Then
                    qrystr = qrystr & ",vch1.op1  as  opf1"
                End If
                If CheckCol6 = True Then
                    qrystr = qrystr & ",vch1.op2  as   opf2"
                End If
                If CheckCol7 = True Then
                    qrystr = qrystr & ",vch1.op3  as   opf3"
                End If
                If CheckCol8 = True Then
                    qrystr = qrystr & ",vch1.op4  as  opf4"
                End If
                If CheckCol9 = True Then
                    qrystr = qrystr & ",vch1.op5  as  opf5"
                End If
                If CheckCol10 = True Then
                    qrystr = qrystr & ",vch1.op6  as   opf6"
                End If
                If CheckCol11 = True Then
                    qrystr = qrystr & ",vch1.op7  as  opf7"
                End If
                If CheckCol12 = True Then
                    qrystr = qrystr & ",vch1.op8  as  opf8"
                End If
                If CheckCol13 = True Then
                    qrystr = qrystr & ",vch1.op9  as   opf9"
                End If
                If CheckCol14 = True Then
                    qrystr = qrystr & ",vch1.op10  as  opf10"
                End If
                If CheckCol15 = True Then
                    qrystr = qrystr & ",vch1.op11 as   opf11"
                End If
                If CheckCol16 = True Then
                    qrystr = qrystr & ",vch1.op12 as   opf12"
                End If
                If CheckCol17 = True Then
                    qrystr = qrystr & ",vch1.op13 as   opf13"
                End If
                If CheckCol18 = True Then
                    qrystr = qrystr & ",vch1.op14  as  opf14"
                End If
                If CheckCol19 = True Then
                    qrystr = qrystr & ",vch1.op15  as   opf15"
                End If
                If CheckCol20 = True Then
                    qrystr = qrystr & ",vch1.op16  as  opf16"
                End If
                If CheckCol21 = True Then
                    qrystr = qrystr & ",vch1.op17  as  opf17"
                End If
                If CheckCol22 = True Then
                    qrystr = qrystr & ",vch1.op18  as  opf18"
                End If
                If CheckCol23 = True Then
                    qrystr = qrystr & ",vch1.op19  as  opf19"
                End If
                If CheckCol24 = True Then
                    qrystr = qrystr & ",vch1.op20  as  opf20"
                End If
            End If
            ' The nested parentheses around each left join are required by the Access/Jet SQL
            ' dialect when several joins are chained. Every join is on vchcode except master1,
            ' which is joined on t2.v80.
            qrystr = qrystr & "  FROM            (((((Tran2 as t2"
            qrystr = qrystr & "   left join Tran1 as t1 on t1.vchcode = t2.vchcode)"
            qrystr = qrystr & "   left join BillSettlement as b1 on b1.vchcode = t2.vchcode)  "
            qrystr = qrystr & "   left join VchOtherInfo as vch1 on vch1.vchcode = t2.vchcode) "
            qrystr = qrystr & "   left join gstsummary as gst1 on gst1.vchcode = t2.vchcode) "
            qrystr = qrystr & "   left join master1 as mm1 on mm1.code = t2.v80) "

            qrystr = qrystr & " where t2.trantype in (" & PurchaseType & ") "
            ' Both date bounds are inclusive, so a voucher dated on either end of the range is
            ' kept.
            qrystr = qrystr & " and t2.dated >= " & SqlFormatter.FormatDate(CDate(ReportFilters(6)), 0, False) & "  and t2.dated <= " & SqlFormatter.FormatDate(CDate(ReportFilters(7)), 0, False) & "  "
            ' With filter 19 "N" a voucher is kept only if ApprovalStatus is 0 or V40 is not 0;
            ' with "Y" this condition is left out and the excluded combination is coloured instead
            ' (see the ForeColor test in the loop).
            If ReportFilters.Item(19) = "N" Then
                qrystr = qrystr & "  and ((t1.ApprovalStatus = 0) OR (t1.V40 <> 0)) "
            End If

            ' Filter 18 decides whether vchtype 10 vouchers appear beside vchtype 2. When they do
            ' and a single series is chosen, the series name is resolved twice, once for each
            ' type, because each type has its own series code.
            If ReportFilters.Item(18) = "N" Then
                qrystr = qrystr & "  and t2.vchtype=2  "

                If ReportFilters.Item(5) = "--All Series--" Then
                    qrystr = qrystr & ""
                Else
                    qrystr = qrystr & " and t2.seriescode = " & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters.Item(5), 2) & "  "
                End If
            Else
                qrystr = qrystr & "  and t2.vchtype in (10,2)  "

                If ReportFilters.Item(5) = "--All Series--" Then
                    qrystr = qrystr & ""
                Else
                    qrystr = qrystr & " and t2.seriescode in ( " & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters.Item(5), 2) & "," & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters.Item(5), 10) & "  )  "
                End If
            End If

            ' "ALL" adds no condition; every other mode limits t2.V80 to one or more master codes.
            If ReportFilters.Item(0) = "ONE" Then
                qrystr = qrystr & " and t2.V80 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(2), 2, 0) & ")"
            ElseIf ReportFilters.Item(0) = "ALL" Then

            ElseIf ReportFilters.Item(0) = "GROUP" Then
                ' "-1" is appended right after the Cate2Codes result, so the IN list parses only
                ' if that result is empty or ends with a comma: "12,15," gives "in (12,15,-1)" and
                ' "" gives "in (-1)".
                qrystr = qrystr & " and t2.V80 in ( select code from master1 where parentgrp in (" & Cate2Codes(ReportFilters.Item(1), False) & "-1))"

            ElseIf ReportFilters.Item(0) = "SELECTED" Then
                ' TempSelectedAccount is pasted in as-is and must already be a comma-separated
                ' list of codes.
                qrystr = qrystr & " and t2.V80 in (" & ReportState.TempSelectedAccount & ")"

            ElseIf ReportFilters.Item(0) = "CATEGORY" Then
                qrystr = qrystr & " and t2.V80 in (select mastercode from mastercategory where catecode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(2), 101, 0) & ")"

            End If

            ' The purchase-type filter tests t1.v3, the tran1 column, while the displayed Purchase
            ' Type comes from t2.V81.
            If ReportFilters.Item(3) = "ONE" Then
                qrystr = qrystr & " and t1.v3 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(4), 14, 0) & ") "
            End If

            ' Without item detail only the first line (srno 1) of each voucher is kept, so each
            ' voucher gives one row.
            If ReportFilters.Item(12) = "N" Then
                qrystr = qrystr & " and t2.srno = 1"
            End If


            ' Every non-aggregated column in the select must appear in this group by list; the
            ' fixed fields cover the voucher columns, and the bill settlement fields and
            ' strFieldswithComma cover the optional ones.
            qrystr = qrystr & "  group by t2.dated,t2.vchno,t2.vchcode,t2.srno,t2.VchType,t1.v40,t1.ApprovalStatus,t2.SeriesCode,t2.v80"
            If ReportFilters.Item(15) = "Y" Then
                qrystr = qrystr & "  ,b1.partyname,  b1.Add1 , b1.Add2 , b1.Add3 , b1.Add4, b1.StateName,b1.MobileNo,b1.EmailID,  b1.ITPAN , b1.GSTTIN , b1.AadharNo ,b1.StateCode "
            End If

            ' strFieldswithComma begins with a space and each entry with a comma, so it continues
            ' the list above directly.
            qrystr = qrystr & strFieldswithComma
            qrystr = qrystr & "  ) as vv2 "

            ' Filter 17 appends tran1 rows with Cancelled other than 0, one per voucher, with
            ' amounts set to 0 and text fields blank; CCVch is 1 on these rows and 0 on the
            ' others.
            If ReportFilters.Item(17) = "Y" Then
                qrystr = qrystr & " union all "
                ' srno is 0 here, so with filter 13 on these rows never trigger the per-voucher
                ' account queries, which need srno 1, and their account cells stay blank.
                qrystr = qrystr & " select dated,vchno,vchcode,0 as srno , 1 as CCVch,vchtype , v40 as vchaproval,ApprovalStatus as vchaproval1"
                qrystr = qrystr & ",0 as GrandTotal"
                qrystr = qrystr & ",seriescode,(select top 1 m1.name from master1 as m1 where m1.code=tran1.seriescode) as seriescode1"
                qrystr = qrystr & ",V1,(select top 1 m1." & ReportFilters.Item(8) & " from master1 as m1 where m1.code = tran1.V1) as AccountName "
                ' Each block below mirrors the matching block of the first half, column for
                ' column, under the same filters, so the union keeps the same column count and
                ' order.
                If ReportFilters.Item(12) = "Y" Then
                    qrystr = qrystr & ",0 as mastercode1,'' as ItemName"
                    qrystr = qrystr & ",0  as qty ,0 as price,0 as netamount,0 as netamount1"
                End If
                qrystr = qrystr & ",0 as mastercode2,'' as MaterialCentre"

                qrystr = qrystr & ",V3,(select top 1 m1.name from master1 as m1 where m1.code = tran1.V3) as SalePurType "

                If ReportState.Comp_GSTType <> "VAT" Then
                    If ReportFilters.Item(9) = "Y" Then
                        qrystr = qrystr & ",(select top 1 m1.t10  from master1 as m1 where m1.code = tran1.V1) as GstNo"
                    End If
                Else
                    If ReportFilters.Item(9) = "Y" Then
                        qrystr = qrystr & ",(select top 1 m1.t7  from master1 as m1 where m1.code = tran1.V1) as GstNo"
                    End If
                End If

                If ReportFilters.Item(10) = "Y" Then
                    qrystr = qrystr & ",(select top 1 m1.t18  from master1 as m1 where m1.code = tran1.V1) as MobileNo"
                End If

                If ReportFilters.Item(11) = "Y" Then
                    qrystr = qrystr & ",0 as TotalTaxableAmt "
                    qrystr = qrystr & ",0 as TotalIgstAmt "
                    qrystr = qrystr & ",0 as TotalCgstAmt  "
                    qrystr = qrystr & ",0 as TotalSgstAmt "
                    qrystr = qrystr & ",0 as TotalCessAmt "
                    qrystr = qrystr & ",0 as TotalAcessAmt "
                End If

                If ReportFilters.Item(15) = "Y" Then
                    qrystr = qrystr & " ,'' as PartyBillShip ,'' as add1BillShip ,'' as add2BillShip ,'' as add3BillShip ,'' as add4BillShip ,'' as statenameBillShip ,"
                    qrystr = qrystr & " '' as statecodeBillShip ,'' as mobilenoBillShip ,'' as emailidBillShip ,'' as itpanBillShip ,'' as gsttinBillShip ,'' as aadharnoBillShip  "
                End If
                qrystr = qrystr & ",0 as OtherAmt5"

                If ReportFilters.Item(14) = "Y" Then
                    If CheckCol5 = True Then
                        qrystr = qrystr & ",'' as opf1"

                    End If
                    If CheckCol6 = True Then
                        qrystr = qrystr & ",'' as opf2"

                    End If
                    If CheckCol7 = True Then
                        qrystr = qrystr & ",'' as opf3"

                    End If
                    If CheckCol8 = True Then
                        qrystr = qrystr & ",'' as opf4"

                    End If
                    If CheckCol9 = True Then
                        qrystr = qrystr & ",'' as opf5"

                    End If
                    If CheckCol10 = True Then
                        qrystr = qrystr & ",'' as opf6"

                    End If
                    If CheckCol11 = True Then
                        qrystr = qrystr & ",'' as opf7"

                    End If
                    If CheckCol12 = True Then
                        qrystr = qrystr & ",'' as opf8"

                    End If
                    If CheckCol13 = True Then
                        qrystr = qrystr & ",'' as opf9"

                    End If
                    If CheckCol14 = True Then
                        qrystr = qrystr & ",'' as opf10"

                    End If
                    If CheckCol15 = True Then
                        qrystr = qrystr & ",'' as opf11"

                    End If
                    If CheckCol16 = True Then
                        qrystr = qrystr & ",'' as opf12"

                    End If
                    If CheckCol17 = True Then
                        qrystr = qrystr & ",'' as opf13"

                    End If
                    If CheckCol18 = True Then
                        qrystr = qrystr & ",'' as opf14"

                    End If
                    If CheckCol19 = True Then
                        qrystr = qrystr & ",'' as opf15"

                    End If
                    If CheckCol20 = True Then
                        qrystr = qrystr & ",'' as opf16"

                    End If
                    If CheckCol21 = True Then
                        qrystr = qrystr & ",'' as opf17"

                    End If
                    If CheckCol22 = True Then
                        qrystr = qrystr & ",'' as opf18"

                    End If
                    If CheckCol23 = True Then
                        qrystr = qrystr & ",'' as opf19"

                    End If
                    If CheckCol24 = True Then
                        qrystr = qrystr & ",'' as opf20"

                    End If

                End If

                ' Mirrors the vchtype choice of the first half, with the same filter 18 values.
                If ReportFilters.Item(18) = "N" Then
                    qrystr = qrystr & " from tran1 where  vchtype=2 and Cancelled<>0 "
                Else
                    qrystr = qrystr & " from tran1 where  vchtype in (2,10) and Cancelled<>0 "

                End If

                ' Same approval condition as the first half, applied to tran1's own columns.
                If ReportFilters.Item(19) = "N" Then
                    qrystr = qrystr & "  and (ApprovalStatus = 0 or v40 <> 0) "
                End If

                qrystr = qrystr & " and dated >= " & SqlFormatter.FormatDate(CDate(ReportFilters(6)), 0, False) & "  and dated <= " & SqlFormatter.FormatDate(CDate(ReportFilters(7)), 0, False) & "  "

                ' Unlike the first half, this half always matches the series against both codes,
                ' whatever filter 18 says.
                If ReportFilters.Item(5) = "--All Series--" Then
                    qrystr = qrystr & ""
                Else
                    If ReportFilters.Item(5) = "--All Series--" Then
                        qrystr = qrystr & ""
                    Else
                        qrystr = qrystr & " and seriescode in ( " & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters.Item(5), 2) & "," & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters.Item(5), 10) & "  )  "
                    End If

                End If

                ' The account filters repeat the first half's rules against tran1.V1 in place of
                ' t2.V80, including the same "-1" suffix after Cate2Codes.
                If ReportFilters.Item(0) = "ONE" Then
                    qrystr = qrystr & " and V1 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(2), 2, 0) & ")"
                ElseIf ReportFilters.Item(0) = "ALL" Then

                ElseIf ReportFilters.Item(0) = "GROUP" Then
                    qrystr = qrystr & " and V1 in ( select code from master1 where parentgrp in (" & Cate2Codes(ReportFilters.Item(1), False) & "-1))"

                ElseIf ReportFilters.Item(0) = "SELECTED" Then
                    qrystr = qrystr & " and V1 in (" & ReportState.TempSelectedAccount & ")"

                ElseIf ReportFilters.Item(0) = "CATEGORY" Then
                    qrystr = qrystr & " and V1 in (select mastercode from mastercategory where catecode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(2), 101, 0) & ")"

                End If

                If ReportFilters.Item(3) = "ONE" Then
                    qrystr = qrystr & " and v3 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(4), 14, 0) & ") "
                End If

            End If


            ' The loop depends on this order: records of one voucher arrive together as long as
            ' they share date and number, and LastVoucher then marks the first record of each
            ' voucher.
            qrystr = qrystr & " ) as v order by dated,vchno,vchcode,vchtype,srno "

            Dim rs As New ADODB.Recordset
            ' The second argument is passed as 1 to RunSqlQueryReturn for the report query and for
            ' both per-voucher queries.
            rs = AppGlobals.QueryExecutor.RunSqlQueryReturn(qrystr, 1)

            ' ProgressCounter starts at 1 so the first record already shows progress; with 4
            ' records the bar reads 25, 50, 75 and 100.
            ProgressCounter = 1

            Dim taxaccount As String = ""
            Dim taxAmount As Double = 0
            Dim otheramt As Double = 0
            Dim otheramt1 As Double = 0
            Dim othaccount As String = ""
            Dim othamount As Double = 0

            ' Start values for the previous-voucher tracking; with no vchcode equal to this value,
            ' the first record is treated as the start of a new voucher.
            Dim LastVoucher As Long = -99999999999999
            Dim LastSeries As Long = -99999999999999

            Dim rs2 As New ADODB.Recordset
            Dim BillSetlment As String = ""
            Dim ShipAcFlag As Boolean = False
            Dim OtherAmtFromArr As Double = 0
            ' Rows are loaded only when RecordCount is positive; ADO returns -1 when the count is
            ' unknown, and then nothing is listed.
            If rs.RecordCount > 0 Then
                While rs.EOF = False
                    ' Polls the flag raised by a second call of this method; leaving here keeps
                    ' the rows already added and skips the closing steps at the end, so the
                    ' progress bar stays visible.
                    If ReportState.reportAbort = True Then
                        Exit Sub
                    End If
                    ' The result is converted to the bar's integer Value with rounding: with 3
                    ' records the bar reads 33, 67, 100.
                    PrgressBar.Value = (ProgressCounter / rs.RecordCount) * 100
                    ProgressCounter = ProgressCounter + 1


                    ' ItemArray is reused for every record, so every cell is blanked first; cells
                    ' a branch skips must read empty rather than keep the previous record's text.
                    ItemArray(0) = ""
                    ItemArray(1) = ""
                    ItemArray(2) = ""
                    ItemArray(3) = ""
                    ItemArray(4) = ""
                    ItemArray(5) = ""
                    ItemArray(6) = ""
                    ItemArray(7) = ""
                    ItemArray(8) = ""
                    ItemArray(9) = ""
                    ItemArray(10) = ""
                    ItemArray(11) = ""
                    ItemArray(12) = ""
                    ItemArray(13) = ""
                    ItemArray(14) = ""
                    ItemArray(15) = ""
                    ItemArray(16) = ""
                    ItemArray(17) = ""
                    ItemArray(18) = ""
                    ItemArray(19) = ""
                    ItemArray(20) = ""
                    ItemArray(21) = ""
                    ItemArray(22) = ""
                    ItemArray(23) = ""
                    ItemArray(24) = ""
                    ItemArray(25) = ""
                    ItemArray(26) = ""
                    ItemArray(27) = ""
                    ItemArray(28) = ""
                    ItemArray(29) = ""
                    ItemArray(30) = ""
                    For ClearIndex As Integer = 31 To ItemArray.Length - 1
                        ItemArray(ClearIndex) = ""
                    Next

                    ' Reset per record so the Other Amt cell shows 0 when OtherAmt5 is null
                    ' instead of the previous voucher's figure.
                    OtherAmtFromArr = 0

                    ShipAcFlag = False


                    ' ShipAcFlag decides whether this record shows the voucher-level cells. With
                    ' filter 16 "Y" every record shows them; otherwise only the first record of a
                    ' voucher does, and its remaining item records show blanks there.
                    If ReportFilters.Item(16) = "Y" Then
                        ShipAcFlag = True
                    Else
                        If LastVoucher <> rs.Fields("Vchcode").Value Then
                            ShipAcFlag = True
                        End If
                        If LastVoucher = rs.Fields("Vchcode").Value Then
                            ShipAcFlag = False
                        End If
                    End If




                    ' On the first record of a voucher the account and tax figures from the
                    ' previous voucher are cleared before any new values are gathered.
                    If LastVoucher <> rs.Fields("Vchcode").Value Then
                        othaccount = ""
                        othamount = 0
                        taxaccount = ""
                        taxAmount = 0
                        otheramt = 0
                        otheramt1 = 0
                        ' The lookups run only for a voucher whose first record has srno 1;
                        ' cancelled-voucher records (srno 0) keep the empty values set just above.
                        If ReportFilters.Item(13) = "Y" And rs.Fields("Srno").Value = 1 Then

                            If Not IsDBNull(rs.Fields("OtherAmt5").Value) Then
                                otheramt = NumberToWords.FormatAmount2(rs.Fields("OtherAmt5").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            End If

                            ' The vchcode from the recordset is inserted directly into this lookup
                            ' text; it totals v3 per mastercode1 over trantype 0 lines whose
                            ' account belongs to parent group 122.
                            BillSetlment = "select mastercode1,(select name from master1 where code=tran2.mastercode1) as salesaccount,sum(v3)  as salesamt from tran2 where vchcode=" & rs.Fields("vchcode").Value & "  and trantype=0 and mastercode1 in (select code from master1 where parentgrp =122)  group by mastercode1"
                            rs2 = AppGlobals.QueryExecutor.RunSqlQueryReturn(BillSetlment, 1)
                            ' When several accounts match, the name shown is the last one read
                            ' while the amount is the sum of all of them: lines of -800 and -200
                            ' give othamount -1000 beside the second account's name.
                            If rs2.RecordCount > 0 Then
                                While rs2.EOF = False
                                    If Not IsDBNull(rs2.Fields("salesaccount").Value) Then
                                        othaccount = rs2.Fields("salesaccount").Value
                                    End If
                                    If Not IsDBNull(rs2.Fields("salesamt").Value) Then
                                        othamount = othamount + rs2.Fields("salesamt").Value
                                    End If
                                    rs2.MoveNext()
                                End While
                            End If

                            ' Same pattern for accounts under parent group 118: last name wins,
                            ' amounts add up.
                            BillSetlment = "select mastercode1,(select name from master1 where code=tran2.mastercode1) as taxaccount,sum(v3) as taxamount from tran2 where vchcode=" & rs.Fields("vchcode").Value & "  and trantype=0 and mastercode1 in (select code from master1 where parentgrp =118) group by mastercode1"
                            rs2 = AppGlobals.QueryExecutor.RunSqlQueryReturn(BillSetlment, 1)
                            If rs2.RecordCount > 0 Then
                                While rs2.EOF = False
                                    If Not IsDBNull(rs2.Fields("taxaccount").Value) Then
                                        taxaccount = rs2.Fields("taxaccount").Value
                                    End If
                                    If Not IsDBNull(rs2.Fields("taxamount").Value) Then
                                        taxAmount = taxAmount + rs2.Fields("taxamount").Value
                                    End If
                                    rs2.MoveNext()
                                End While
                            End If
                        End If
                    End If

                    ' Colindex walks the cells in header order and also indexes
                    ' Throw_Total_Footer, so each running total sits under its own column.
                    Dim Colindex As Double = 0

                    ' Voucher-level cells: date, number, party, optional GST and mobile numbers,
                    ' purchase type and, outside the Pakistan tax-breakup case, Bill Amount.
                    If ShipAcFlag = True Then
                        If ReportState.Comp_CompanyDateType = DateFormatTag Then
                            ItemArray(Colindex) = ConvForeignDate(CDate(rs.Fields("dated").Value))
                        Else
                            ItemArray(Colindex) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        Colindex = Colindex + 1

                        ItemArray(Colindex) = Trim(rs.Fields("vchno").Value)
                        Colindex = Colindex + 1
                        ' Filter 15 takes the party name from BillSettlement, otherwise from the
                        ' master name selected through filter 8; either way the cell is left blank
                        ' on null.
                        If ReportFilters.Item(15) = "Y" Then
                            If Not IsDBNull(rs.Fields("PartyBillShip").Value) Then
                                ItemArray(Colindex) = rs.Fields("PartyBillShip").Value
                            End If
                            Colindex = Colindex + 1
                        Else
                            If Not IsDBNull(rs.Fields("AccountName").Value) Then
                                ItemArray(Colindex) = rs.Fields("AccountName").Value
                            End If
                            Colindex = Colindex + 1
                        End If

                        ' The GST and mobile cells follow the same filter 15 choice of source and
                        ' advance Colindex even on null, keeping later cells aligned.
                        If ReportFilters.Item(9) = "Y" Then
                            If ReportFilters.Item(15) = "Y" Then
                                If Not IsDBNull(rs.Fields("gsttinBillShip").Value) Then
                                    ItemArray(Colindex) = rs.Fields("gsttinBillShip").Value
                                End If
                                Colindex = Colindex + 1
                            Else
                                If Not IsDBNull(rs.Fields("GstNo").Value) Then
                                    ItemArray(Colindex) = rs.Fields("GstNo").Value
                                End If
                                Colindex = Colindex + 1
                            End If

                        End If

                        If ReportFilters.Item(10) = "Y" Then
                            If ReportFilters.Item(15) = "Y" Then
                                If Not IsDBNull(rs.Fields("mobilenoBillShip").Value) Then
                                    ItemArray(Colindex) = rs.Fields("mobilenoBillShip").Value
                                End If
                                Colindex = Colindex + 1
                            Else
                                If Not IsDBNull(rs.Fields("MobileNo").Value) Then
                                    ItemArray(Colindex) = rs.Fields("MobileNo").Value
                                End If
                                Colindex = Colindex + 1
                            End If
                        End If

                        If Not IsDBNull(rs.Fields("SalePurType").Value) Then
                            ItemArray(Colindex) = rs.Fields("SalePurType").Value
                        End If
                        Colindex = Colindex + 1

                        ' For Pakistan, Bill Amount appears here only without the tax breakup;
                        ' with the breakup it is filled after the tax cells.
                        If ReportState.Comp_Country = "Pakistan" Then
                            If ReportFilters.Item(11) = "N" Then
                                ' vchtype 10 amounts are shown and totalled with the sign flipped,
                                ' so a GrandTotal of -500 shows and adds as 500.
                                If rs.Fields("vchtype").Value = 10 Then
                                    ItemArray(Colindex) = NumberToWords.FormatAmount2(rs.Fields("GrandTotal").Value * -1, 2)

                                    If LastVoucher <> rs.Fields("Vchcode").Value Then
                                        ' Footer pattern used throughout: an empty or blank slot
                                        ' is set to 0, then the slot's current value plus this
                                        ' amount is stored back through FormatAmount2 with 2
                                        ' decimals. With GST and mobile columns on, Bill Amount is
                                        ' index 6, so the first voucher turns slot 6 from "" to 0
                                        ' and then to its GrandTotal.
                                        If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then
                                            Throw_Total_Footer(Colindex) = 0
                                        End If
                                        Throw_Total_Footer(Colindex) = NumberToWords.FormatAmount2(Throw_Total_Footer(Colindex) + rs.Fields("GrandTotal").Value * -1, 2)
                                    End If
                                Else
                                    ItemArray(Colindex) = NumberToWords.FormatAmount2(rs.Fields("GrandTotal").Value, 2)
                                    ' The total is added only on a voucher's first record, so a
                                    ' voucher listed over three item records adds its GrandTotal
                                    ' once, not three times.
                                    If LastVoucher <> rs.Fields("Vchcode").Value Then
                                        If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then
                                            Throw_Total_Footer(Colindex) = 0
                                        End If
                                        Throw_Total_Footer(Colindex) = NumberToWords.FormatAmount2(Throw_Total_Footer(Colindex) + rs.Fields("GrandTotal").Value, 2)
                                    End If
                                End If
                                Colindex = Colindex + 1
                            End If
                        Else
                            ' Outside Pakistan, Bill Amount always follows Purchase Type, with the
                            ' same sign flip for vchtype 10.
                            If rs.Fields("vchtype").Value = 10 Then
                                ItemArray(Colindex) = NumberToWords.FormatAmount2(rs.Fields("GrandTotal").Value * -1, 2)

                                If LastVoucher <> rs.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then
                                        Throw_Total_Footer(Colindex) = 0
                                    End If
                                    Throw_Total_Footer(Colindex) = NumberToWords.FormatAmount2(Throw_Total_Footer(Colindex) + rs.Fields("GrandTotal").Value * -1, 2)
                                End If
                            Else
                                ItemArray(Colindex) = NumberToWords.FormatAmount2(rs.Fields("GrandTotal").Value, 2)
                                If LastVoucher <> rs.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then
                                        Throw_Total_Footer(Colindex) = 0
                                    End If
                                    Throw_Total_Footer(Colindex) = NumberToWords.FormatAmount2(Throw_Total_Footer(Colindex) + rs.Fields("GrandTotal").Value, 2)
                                End If
                            End If
                            Colindex = Colindex + 1
                        End If
                    Else
                        ' Continuation records of a voucher blank exactly the cells the branch
                        ' above fills, under the same filter and country tests, so the item cells
                        ' that follow land in the right columns.
                        ItemArray(Colindex) = ""
                        Colindex = Colindex + 1

                        ItemArray(Colindex) = ""
                        Colindex = Colindex + 1

                        ItemArray(Colindex) = ""
                        Colindex = Colindex + 1

                        If ReportFilters.Item(9) = "Y" Then
                            ItemArray(Colindex) = ""
                            Colindex = Colindex + 1
                        End If

                        If ReportFilters.Item(10) = "Y" Then
                            ItemArray(Colindex) = ""
                            Colindex = Colindex + 1
                        End If

                        ItemArray(Colindex) = ""
                        Colindex = Colindex + 1

                        If ReportState.Comp_Country = "Pakistan" Then
                            If ReportFilters.Item(11) = "N" Then
                                ItemArray(Colindex) = ""
                                Colindex = Colindex + 1
                            End If
                        Else
                            ItemArray(Colindex) = ""
                            Colindex = Colindex + 1
                        End If
                    End If


                    ' Item cells are filled on every record, including continuation records, and
                    ' their totals have no first-record check, so each item line adds to the
                    ' footer.
                    If ReportFilters.Item(12) = "Y" Then
                        ' ItemName is read without a null check; union records supply '' for it.
                        ItemArray(Colindex) = rs.Fields("ItemName").Value
                        Colindex = Colindex + 1

                        If Not IsDBNull(rs.Fields("MaterialCentre").Value) Then
                            ItemArray(Colindex) = rs.Fields("MaterialCentre").Value
                        End If

                        Colindex = Colindex + 1

                        ' The query already negates v145 into qty, and it is negated again here,
                        ' so the cell shows v145 as stored: a v145 of 5 gives qty -5 and displays
                        ' 5.
                        ItemArray(Colindex) = LRset(CStr(rs.Fields("qty").Value * -1), AppGlobals.InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then
                            Throw_Total_Footer(Colindex) = 0
                        End If

                        Throw_Total_Footer(Colindex) = NumberToWords.FormatAmount2(Throw_Total_Footer(Colindex) + rs.Fields("qty").Value * -1, 2)
                        Colindex = Colindex + 1

                        ' The Rate column is filled from netamount (t2.v43), not from price, and
                        ' that value also builds the footer total for the column.
                        ItemArray(Colindex) = NumberToWords.FormatAmount2(rs.Fields("netamount").Value, AppGlobals.InventorySettings.ItemPriceDecimal)
                        If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then
                            Throw_Total_Footer(Colindex) = 0
                        End If

                        Throw_Total_Footer(Colindex) = NumberToWords.FormatAmount2(Throw_Total_Footer(Colindex) + rs.Fields("netamount").Value, 2)


                        Colindex = Colindex + 1
                    End If

                    ' Tax and account cells are filled only on records that show voucher-level
                    ' cells; the Else branch at the end only advances Colindex past them.
                    If ShipAcFlag = True Then
                        If ReportFilters.Item(11) = "Y" Then


                            ' Pakistan order is Taxable, Tax, Other, Bill Amount; the Tax cell is
                            ' filled from TotalSgstAmt.
                            If ReportState.Comp_Country = "Pakistan" Then
                                If Not IsDBNull(rs.Fields("TotalTaxableAmt").Value) Then
                                    ItemArray(Colindex) = NumberToWords.FormatAmount2(rs.Fields("TotalTaxableAmt").Value, AppGlobals.InventorySettings.ItemPriceDecimal)

                                    If LastVoucher <> rs.Fields("Vchcode").Value Then
                                        If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then
                                            Throw_Total_Footer(Colindex) = 0
                                        End If

                                        Throw_Total_Footer(Colindex) = NumberToWords.FormatAmount2(Throw_Total_Footer(Colindex) + rs.Fields("TotalTaxableAmt").Value, 2)
                                    End If
                                End If
                                Colindex = Colindex + 1

                                ' A null sum leaves the cell blank and adds nothing to the footer,
                                ' but Colindex still advances so the next cell stays in its
                                ' column.
                                If Not IsDBNull(rs.Fields("TotalSgstAmt").Value) Then
                                    ItemArray(Colindex) = NumberToWords.FormatAmount2(rs.Fields("TotalSgstAmt").Value, AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If LastVoucher <> rs.Fields("Vchcode").Value Then
                                        If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then
                                            Throw_Total_Footer(Colindex) = 0

                                        End If
                                        Throw_Total_Footer(Colindex) = NumberToWords.FormatAmount2(Throw_Total_Footer(Colindex) + rs.Fields("TotalSgstAmt").Value, 2)
                                    End If
                                End If
                                Colindex = Colindex + 1

                                ' OtherAmtFromArr stays 0 when OtherAmt5 is null, so the Other Amt
                                ' cell then shows a formatted zero and the footer gains nothing.
                                If Not IsDBNull(rs.Fields("otheramt5").Value) Then
                                    OtherAmtFromArr = rs.Fields("otheramt5").Value
                                End If

                                ItemArray(Colindex) = NumberToWords.FormatAmount2(OtherAmtFromArr, AppGlobals.InventorySettings.ItemPriceDecimal)


                                If LastVoucher <> rs.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then
                                        Throw_Total_Footer(Colindex) = 0

                                    End If
                                    Throw_Total_Footer(Colindex) = NumberToWords.FormatAmount2(Throw_Total_Footer(Colindex) + OtherAmtFromArr, 2)
                                End If
                                Colindex = Colindex + 1


                                ' The Pakistan Bill Amount, left out after Purchase Type above, is
                                ' filled here as the last tax column, with the same vchtype 10
                                ' sign flip.
                                If rs.Fields("vchtype").Value = 10 Then
                                    ItemArray(Colindex) = NumberToWords.FormatAmount2(rs.Fields("GrandTotal").Value * -1, 2)

                                    If LastVoucher <> rs.Fields("Vchcode").Value Then
                                        If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then
                                            Throw_Total_Footer(Colindex) = 0

                                        End If
                                        Throw_Total_Footer(Colindex) = NumberToWords.FormatAmount2(Throw_Total_Footer(Colindex) + rs.Fields("GrandTotal").Value * -1, 2)
                                    End If
                                Else
                                    ItemArray(Colindex) = NumberToWords.FormatAmount2(rs.Fields("GrandTotal").Value, 2)

                                    If LastVoucher <> rs.Fields("Vchcode").Value Then
                                        If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then
                                            Throw_Total_Footer(Colindex) = 0

                                        End If
                                        Throw_Total_Footer(Colindex) = NumberToWords.FormatAmount2(Throw_Total_Footer(Colindex) + rs.Fields("GrandTotal").Value, 2)
                                    End If
                                End If
                                Colindex = Colindex + 1

                            Else
                                ' For other countries except India: Taxable from TotalTaxableAmt,
                                ' VAT Amt from TotalSgstAmt, Import Tax from TotalIgstAmt,
                                ' matching the three headers.
                                If ReportState.Comp_Country <> "India" Then
                                    If Not IsDBNull(rs.Fields("TotalTaxableAmt").Value) Then
                                        ItemArray(Colindex) = NumberToWords.FormatAmount2(rs.Fields("TotalTaxableAmt").Value, AppGlobals.InventorySettings.ItemPriceDecimal)

                                        If LastVoucher <> rs.Fields("Vchcode").Value Then
                                            If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then
                                                Throw_Total_Footer(Colindex) = 0
                                            End If
                                            Throw_Total_Footer(Colindex) = NumberToWords.FormatAmount2(Throw_Total_Footer(Colindex) + rs.Fields("TotalTaxableAmt").Value, 2)
                                        End If
                                    End If
                                    Colindex = Colindex + 1

                                    If Not IsDBNull(rs.Fields("TotalSgstAmt").Value) Then
                                        ItemArray(Colindex) = NumberToWords.FormatAmount2(rs.Fields("TotalSgstAmt").Value, AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If LastVoucher <> rs.Fields("Vchcode").Value Then
                                            If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then
                                                Throw_Total_Footer(Colindex) = 0

                                            End If
                                            Throw_Total_Footer(Colindex) = NumberToWords.FormatAmount2(Throw_Total_Footer(Colindex) + rs.Fields("TotalSgstAmt").Value, 2)
                                        End If
                                    End If
                                    Colindex = Colindex + 1

                                    If Not IsDBNull(rs.Fields("TotalIgstAmt").Value) Then
                                        ItemArray(Colindex) = NumberToWords.FormatAmount2(rs.Fields("TotalIgstAmt").Value, AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If LastVoucher <> rs.Fields("Vchcode").Value Then
                                            If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then
                                                Throw_Total_Footer(Colindex) = 0
                                            End If
                                            Throw_Total_Footer(Colindex) = NumberToWords.FormatAmount2(Throw_Total_Footer(Colindex) + rs.Fields("TotalIgstAmt").Value, 2)
                                        End If
                                    End If
                                    Colindex = Colindex + 1

                                Else
                                    ' India order is Taxable, IGST, CGST, SGST or UTGST, optional
                                    ' Cess, optional additional Cess, Other Amt; each cell
                                    ' advances Colindex whatever its value.
                                    If Not IsDBNull(rs.Fields("TotalTaxableAmt").Value) Then
                                        ItemArray(Colindex) = NumberToWords.FormatAmount2(rs.Fields("TotalTaxableAmt").Value, AppGlobals.InventorySettings.ItemPriceDecimal)

                                        If LastVoucher <> rs.Fields("Vchcode").Value Then
                                            If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then
                                                Throw_Total_Footer(Colindex) = 0
                                            End If
                                            Throw_Total_Footer(Colindex) = NumberToWords.FormatAmount2(Throw_Total_Footer(Colindex) + rs.Fields("TotalTaxableAmt").Value, 2)
                                        End If
                                    End If
                                    Colindex = Colindex + 1

                                    If Not IsDBNull(rs.Fields("TotalIgstAmt").Value) Then
                                        ItemArray(Colindex) = NumberToWords.FormatAmount2(rs.Fields("TotalIgstAmt").Value, AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If LastVoucher <> rs.Fields("Vchcode").Value Then
                                            If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then
                                                Throw_Total_Footer(Colindex) = 0
                                            End If
                                            Throw_Total_Footer(Colindex) = NumberToWords.FormatAmount2(Throw_Total_Footer(Colindex) + rs.Fields("TotalIgstAmt").Value, 2)
                                        End If
                                    End If
                                    Colindex = Colindex + 1
                                    If Not IsDBNull(rs.Fields("TotalCgstAmt").Value) Then
                                        ItemArray(Colindex) = NumberToWords.FormatAmount2(rs.Fields("TotalCgstAmt").Value, AppGlobals.InventorySettings.ItemPriceDecimal)

                                        If LastVoucher <> rs.Fields("Vchcode").Value Then
                                            If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then
                                                Throw_Total_Footer(Colindex) = 0
                                            End If
                                            Throw_Total_Footer(Colindex) = NumberToWords.FormatAmount2(Throw_Total_Footer(Colindex) + rs.Fields("TotalCgstAmt").Value, 2)
                                        End If
                                    End If
                                    Colindex = Colindex + 1

                                    If Not IsDBNull(rs.Fields("TotalSgstAmt").Value) Then
                                        ItemArray(Colindex) = NumberToWords.FormatAmount2(rs.Fields("TotalSgstAmt").Value, AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If LastVoucher <> rs.Fields("Vchcode").Value Then
                                            If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then
                                                Throw_Total_Footer(Colindex) = 0
                                            End If
                                            Throw_Total_Footer(Colindex) = NumberToWords.FormatAmount2(Throw_Total_Footer(Colindex) + rs.Fields("TotalSgstAmt").Value, 2)
                                        End If
                                    End If
                                    Colindex = Colindex + 1

                                    ' The cess cells use the same enabling conditions as their
                                    ' headers; if they differed, every later cell would shift by
                                    ' one.
                                    If ReportState.Comp_EnableCess Or AppGlobals.GstInfoSettings.EnableCess = True Then
                                        If Not IsDBNull(rs.Fields("TotalCessAmt").Value) Then
                                            ItemArray(Colindex) = NumberToWords.FormatAmount2(rs.Fields("TotalCessAmt").Value, AppGlobals.InventorySettings.ItemPriceDecimal)
                                            If LastVoucher <> rs.Fields("Vchcode").Value Then
                                                If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then
                                                    Throw_Total_Footer(Colindex) = 0
                                                End If
                                                Throw_Total_Footer(Colindex) = NumberToWords.FormatAmount2(Throw_Total_Footer(Colindex) + rs.Fields("TotalCessAmt").Value, 2)
                                            End If
                                        End If
                                        Colindex = Colindex + 1
                                    End If
                                    If ReportState.Comp_EnableACess Or AppGlobals.GstInfoSettings.EnableAddCess = True Then
                                        If Not IsDBNull(rs.Fields("TotalAcessAmt").Value) Then
                                            ItemArray(Colindex) = NumberToWords.FormatAmount2(rs.Fields("TotalAcessAmt").Value, AppGlobals.InventorySettings.ItemPriceDecimal)
                                            If LastVoucher <> rs.Fields("Vchcode").Value Then
                                                If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then
                                                    Throw_Total_Footer(Colindex) = 0
                                                End If
                                                Throw_Total_Footer(Colindex) = NumberToWords.FormatAmount2(Throw_Total_Footer(Colindex) + rs.Fields("TotalAcessAmt").Value, 2)
                                            End If
                                        End If
                                        Colindex = Colindex + 1
                                    End If

                                    ' Other Amt is the last India column and is filled from
                                    ' OtherAmt5, falling back to 0 when it is null.
                                    If Not IsDBNull(rs.Fields("otheramt5").Value) Then
                                        OtherAmtFromArr = rs.Fields("otheramt5").Value
                                    End If

                                    ItemArray(Colindex) = NumberToWords.FormatAmount2(OtherAmtFromArr, AppGlobals.InventorySettings.ItemPriceDecimal)

                                    If LastVoucher <> rs.Fields("Vchcode").Value Then
                                        If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then
                                            Throw_Total_Footer(Colindex) = 0

                                        End If
                                        Throw_Total_Footer(Colindex) = NumberToWords.FormatAmount2(Throw_Total_Footer(Colindex) + OtherAmtFromArr, 2)
                                    End If
                                    Colindex = Colindex + 1
                                End If

                            End If
                        End If


                        ' The four account cells take the per-voucher values gathered on the
                        ' voucher's first record, or empty values on vouchers where no lookup ran.
                        If ReportFilters.Item(13) = "Y" Then
                            If Not IsDBNull(othaccount) Then
                                ItemArray(Colindex) = othaccount
                                Colindex = Colindex + 1
                            Else
                                ItemArray(Colindex) = ""
                                Colindex = Colindex + 1
                            End If

                            ' Both amounts are shown and totalled negated: an othamount of -1000
                            ' displays 1000 and adds 1000 to the footer.
                            If Not IsDBNull(othamount) Then
                                ItemArray(Colindex) = NumberToWords.FormatAmount2(othamount * (-1), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If LastVoucher <> rs.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then
                                        Throw_Total_Footer(Colindex) = 0
                                    End If

                                    Throw_Total_Footer(Colindex) = NumberToWords.FormatAmount2(Throw_Total_Footer(Colindex) + othamount * (-1), 2)
                                End If
                                Colindex = Colindex + 1
                            Else
                                ItemArray(Colindex) = ""
                                Colindex = Colindex + 1
                            End If

                            If Not IsDBNull(taxaccount) Then
                                ItemArray(Colindex) = taxaccount
                                Colindex = Colindex + 1
                            Else
                                ItemArray(Colindex) = ""
                                Colindex = Colindex + 1
                            End If

                            If Not IsDBNull(taxAmount) Then
                                ItemArray(Colindex) = NumberToWords.FormatAmount2(taxAmount * (-1), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If LastVoucher <> rs.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then
                                        Throw_Total_Footer(Colindex) = 0
                                    End If

                                    Throw_Total_Footer(Colindex) = NumberToWords.FormatAmount2(Throw_Total_Footer(Colindex) + taxAmount * (-1), 2)
                                End If
                                Colindex = Colindex + 1
                            Else
                                ItemArray(Colindex) = ""
                                Colindex = Colindex + 1
                            End If

                        End If
                    Else
                        ' Continuation records skip the tax and account cells by count, which must
                        ' equal the headers added: 4 for Pakistan, 3 for other countries except
                        ' India, 5 for India plus one per enabled cess, and 4 for the account
                        ' columns. The skipped cells stay blank from the reset at the top of the
                        ' loop.
                        If ReportFilters.Item(11) = "Y" Then
                            If ReportState.Comp_Country = "Pakistan" Then
                                Colindex = Colindex + 4
                            ElseIf ReportState.Comp_Country <> "India" Then
                                Colindex = Colindex + 3
                            Else
                                Colindex = Colindex + 5
                                If ReportState.Comp_EnableCess Or AppGlobals.GstInfoSettings.EnableCess = True Then
                                    Colindex = Colindex + 1
                                End If
                                If ReportState.Comp_EnableACess Or AppGlobals.GstInfoSettings.EnableAddCess = True Then
                                    Colindex = Colindex + 1
                                End If
                            End If
                        End If
                        If ReportFilters.Item(13) = "Y" Then
                            Colindex = Colindex + 4
                        End If
                    End If

                    ' Optional field cells are filled on every record, after all other cells, in
                    ' the same flag order as their headers; each stored code is shown as the name
                    ' MasterOptFldCode2Name returns.
                    If ReportFilters.Item(14) = "Y" Then
                        If CheckCol5 = True Then
                            ' A null value leaves the cell blank while Colindex still advances, so
                            ' the next optional field stays in its own column.
                            If Not IsDBNull(rs.Fields("opf1").Value) Then
                                ItemArray(Colindex) = AppGlobals.MasterData.MasterOptFldCode2Name(rs.Fields("opf1").Value)
                            End If
                            Colindex = Colindex + 1

                        End If
                        If CheckCol6 = True Then
                            If Not IsDBNull(rs.Fields("opf2").Value) Then
                                ItemArray(Colindex) = AppGlobals.MasterData.MasterOptFldCode2Name(rs.Fields("opf2").Value)
                            End If
                            Colindex = Colindex + 1

                        End If
                        If CheckCol7 = True Then
                            If Not IsDBNull(rs.Fields("opf3").Value) Then
                                ItemArray(Colindex) = AppGlobals.MasterData.MasterOptFldCode2Name(rs.Fields("opf3").Value)
                            End If
                            Colindex = Colindex + 1

                        End If
                        If CheckCol8 = True Then
                            If Not IsDBNull(rs.Fields("opf4").Value) Then
                                ItemArray(Colindex) = AppGlobals.MasterData.MasterOptFldCode2Name(rs.Fields("opf4").Value)
                            End If
                            Colindex = Colindex + 1

                        End If
                        If CheckCol9 = True Then
                            If Not IsDBNull(rs.Fields("opf5").Value) Then
                                ItemArray(Colindex) = AppGlobals.MasterData.MasterOptFldCode2Name(rs.Fields("opf5").Value)
                            End If
                            Colindex = Colindex + 1

                        End If
                        If CheckCol10 = True Then
                            If Not IsDBNull(rs.Fields("opf6").Value) Then
                                ItemArray(Colindex) = AppGlobals.MasterData.MasterOptFldCode2Name(rs.Fields("opf6").Value)
                            End If
                            Colindex = Colindex + 1

                        End If
                        If CheckCol11 = True Then
                            If Not IsDBNull(rs.Fields("opf7").Value) Then
                                ItemArray(Colindex) = AppGlobals.MasterData.MasterOptFldCode2Name(rs.Fields("opf7").Value)
                            End If
                            Colindex = Colindex + 1

                        End If
                        If CheckCol12 = True Then
                            If Not IsDBNull(rs.Fields("opf8").Value) Then
                                ItemArray(Colindex) = AppGlobals.MasterData.MasterOptFldCode2Name(rs.Fields("opf8").Value)
                            End If
                            Colindex = Colindex + 1

                        End If
                        If CheckCol13 = True Then
                            If Not IsDBNull(rs.Fields("opf9").Value) Then
                                ItemArray(Colindex) = AppGlobals.MasterData.MasterOptFldCode2Name(rs.Fields("opf9").Value)
                            End If
                            Colindex = Colindex + 1

                        End If
                        If CheckCol14 = True Then
                            If Not IsDBNull(rs.Fields("opf10").Value) Then
                                ItemArray(Colindex) = AppGlobals.MasterData.MasterOptFldCode2Name(rs.Fields("opf10").Value)
                            End If
                            Colindex = Colindex + 1

                        End If
                        If CheckCol15 = True Then
                            If Not IsDBNull(rs.Fields("opf11").Value) Then
                                ItemArray(Colindex) = AppGlobals.MasterData.MasterOptFldCode2Name(rs.Fields("opf11").Value)
                            End If
                            Colindex = Colindex + 1

                        End If
                        If CheckCol16 = True Then
                            If Not IsDBNull(rs.Fields("opf12").Value) Then
                                ItemArray(Colindex) = AppGlobals.MasterData.MasterOptFldCode2Name(rs.Fields("opf12").Value)
                            End If
                            Colindex = Colindex + 1

                        End If
                        If CheckCol17 = True Then
                            If Not IsDBNull(rs.Fields("opf13").Value) Then
                                ItemArray(Colindex) = AppGlobals.MasterData.MasterOptFldCode2Name(rs.Fields("opf13").Value)
                            End If
                            Colindex = Colindex + 1

                        End If
                        If CheckCol18 = True Then
                            If Not IsDBNull(rs.Fields("opf14").Value) Then
                                ItemArray(Colindex) = AppGlobals.MasterData.MasterOptFldCode2Name(rs.Fields("opf14").Value)
                            End If
                            Colindex = Colindex + 1

                        End If
                        If CheckCol19 = True Then
                            If Not IsDBNull(rs.Fields("opf15").Value) Then
                                ItemArray(Colindex) = AppGlobals.MasterData.MasterOptFldCode2Name(rs.Fields("opf15").Value)
                            End If
                            Colindex = Colindex + 1

                        End If
                        If CheckCol20 = True Then
                            If Not IsDBNull(rs.Fields("opf16").Value) Then
                                ItemArray(Colindex) = AppGlobals.MasterData.MasterOptFldCode2Name(rs.Fields("opf16").Value)
                            End If
                            Colindex = Colindex + 1

                        End If
                        If CheckCol21 = True Then
                            If Not IsDBNull(rs.Fields("opf17").Value) Then
                                ItemArray(Colindex) = AppGlobals.MasterData.MasterOptFldCode2Name(rs.Fields("opf17").Value)
                            End If
                            Colindex = Colindex + 1

                        End If
                        If CheckCol22 = True Then
                            If Not IsDBNull(rs.Fields("opf18").Value) Then
                                ItemArray(Colindex) = AppGlobals.MasterData.MasterOptFldCode2Name(rs.Fields("opf18").Value)
                            End If
                            Colindex = Colindex + 1

                        End If
                        If CheckCol23 = True Then
                            If Not IsDBNull(rs.Fields("opf19").Value) Then
                                ItemArray(Colindex) = AppGlobals.MasterData.MasterOptFldCode2Name(rs.Fields("opf19").Value)
                            End If
                            Colindex = Colindex + 1

                        End If
                        If CheckCol24 = True Then
                            If Not IsDBNull(rs.Fields("opf20").Value) Then
                                ItemArray(Colindex) = AppGlobals.MasterData.MasterOptFldCode2Name(rs.Fields("opf20").Value)
                            End If
                            Colindex = Colindex + 1

                        End If

                    End If


                    ' showDBrow is called with the filled cells before the ListViewItem for this
                    ' record is created and added.
                    Call showDBrow(MastList, ItemArray, rs.Fields("Vchcode").Value, 1, 1, 1, 0)
                    ' LastVoucher is updated only after every comparison for this record, so all
                    ' the first-record tests above compared with the previous record's voucher.
                    LastVoucher = rs.Fields("Vchcode").Value
                    LastSeries = rs.Fields("seriescode").Value
                    ' The item is built from ItemArray's 42 strings; cells past the last header
                    ' column are empty.
                    Dim itmX As New ListViewItem(ItemArray)

                    ' The Tag packs vchcode, vchtype and seriescode with a trailing semicolon, for
                    ' example "501;2;34;", for code that reads the row back by splitting on ";".
                    itmX.Tag = rs.Fields("Vchcode").Value & ";" & rs.Fields("vchtype").Value & ";" & rs.Fields("seriescode").Value & ";"

                    ' The rows coloured here are exactly those that filter 19 "N" leaves out: V40
                    ' equal to 0 together with an ApprovalStatus other than 0.
                    If ReportFilters.Item(19) = "Y" And rs.Fields("vchaproval").Value = 0 And rs.Fields("vchaproval1").Value <> 0 Then
                        itmX.ForeColor = Color.Maroon
                    End If


                    MastList.Items.Add(itmX)

                    rs.MoveNext()
                End While
            End If

            ' Raises the same flags a stopping call sets, so once a load completes the state
            ' matches a stopped load, then hides the progress bar and lets the form repaint.
            ReportState.reportAbort = True
            ReportState.tmpentercnt = True
            PrgressBar.Visible = False
            Application.DoEvents()

        End If

    End Sub
End Class
