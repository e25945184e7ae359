' Builds the "Master Statistic" list, which shows how many masters of each type exist in master1,
' with a fiscal-year heading and a running total kept in the footer array. The one method works as
' a toggle. It either stops a load in progress or clears and rebuilds the list, and it flips
' ReportReload so the next call knows which to do. All rows come from a single grouped query. A
' type is shown only when the user's MasterDetails right for it is set and the company, inventory,
' account, tax or edition settings that guard it allow it. The shared AppGlobals flags control
' aborting, and every exit leaves them set to the stopped state.
Partial Public Class AuditApproveRepModule

    ''' <summary>
    ''' Every argument is ByRef, and several are written back to the caller. MastList gets its
    ''' columns and rows, Lbl_Header2 gets the fiscal-year text, ReportReload is flipped, and
    ''' Throw_Total_Footer(1) collects the sum of the counts shown. Throw_Total_Footer must have at
    ''' least two elements, and element 1 must be blank or numeric text, because it is trimmed and
    ''' passed to CDbl.
    ''' </summary>
    Public Sub loadMasterStatistic(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Counts the records read so far and drives the progress bar. It starts at 1 so the first
        ' record already shows a non-zero share.
        Dim gintStockCounter As Long
        ' This condition is the toggle. If the refresh box is ticked and a report has already been
        ' loaded, the call only stops the work and hides the bar. Any other state falls through to
        ' a full rebuild. Both operands are always evaluated, because VB's And does not
        ' short-circuit.
        If RefreshReport.Checked = True And ReportReload = True Then
            ' Stop path: reportAbort is set to True, which the loop below checks on every record.
            ' The same flags are set again in the common exit code at the end.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' Lets pending window messages run so the hidden progress bar is repainted before
            ' control returns.
            Application.DoEvents()
        Else
            ' Marks the report as loaded. A later call with the refresh box ticked will then take
            ' the stop path instead of loading again. For example, a first call with ReportReload
            ' False builds the list, and a second call with the box ticked only stops.
            ReportReload = True
            LableHading.Text = "Master Statistic"
            ' Rows and columns are cleared before anything is added, so rows from an earlier
            ' report never mix with this one.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Runs before the fiscal-year text is set. Whatever this call writes into Lbl_Header2
            ' is then overwritten by the assignment below, while the other labels and the footer
            ' array keep what it gives them.
            reportstockheading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Two columns, 500 pixels each: the type name on the left and its count right-aligned.
            ' This matches the two grouptype slots filled for each row.
            MastList.Columns.Add("Master Type", 500, HorizontalAlignment.Left)
            MastList.Columns.Add("Total Master", 500, HorizontalAlignment.Right)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' The company's date-type setting picks the style. One branch passes the dates through
            ' convertodate, and the other formats them explicitly as day-month-year with dashes.
            If AppGlobals.Comp_CompanyDateType = CompanyDateType Then
                ' The end date is the start date plus one year minus one day. A year that begins
                ' on the first of a month therefore ends on the last day of the month before, one
                ' year later.
                Lbl_Header2.Text = " Fiscal Year from : " & convertodate(AppGlobals.Comp_FYBegin_Roman) & "  to  " & convertodate(DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Year, 1, AppGlobals.Comp_FYBegin_Roman)))
            Else
                Lbl_Header2.Text = " Fiscal Year from : " & Format(AppGlobals.Comp_FYBegin_Roman, "dd-MM-yyyy") & "  to  " & Format(DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Year, 1, AppGlobals.Comp_FYBegin_Roman)), "dd-MM-yyyy")
            End If

            ' Ten slots are declared, but only slots 0 (type name) and 1 (count) are written
            ' before each ListViewItem is built from the array.
            Dim grouptype(9) As String
            ' Called after the two columns are added, so the heading work runs against this
            ' report's own layout, keyed as "MasterStatistic".
            FillControlHeading("MasterStatistic", MastList)
            ' Must be cleared before the loop. Every exit from this method leaves reportAbort
            ' True, so without this reset the loop would stop on its first record.
            AppGlobals.reportAbort = False
            Dim item1 As ListViewItem
            ' Returns one record per distinct mastertype with its count in cnmt, sorted ascending
            ' by type number. Rows therefore appear in numeric type order, not in the order the If
            ' blocks are written below, and no type can appear twice in the result.
            Dim sqlquery As String = "select mastertype,count(mastertype) as cnmt from master1 " & " group by mastertype order by mastertype "
            Dim rptdb1 As ADODB.Recordset
            rptdb1 = New ADODB.Recordset
            ' The recordset comes from the shared g_DBTrans helper. Its RecordCount is used below
            ' as the denominator of the progress percentage.
            rptdb1 = g_DBTrans.RunSqlQueryReturn(sqlquery, 1)
            gintStockCounter = 1

            ' Reads records until EOF or until reportAbort is raised. After the loop exits, either
            ' way, the recordset is closed below.
            Do While rptdb1.EOF = False
                ' Checked at the top of each record. Once the flag is True, no more rows are
                ' added, and the rows and footer total already built stay as they are.
                If AppGlobals.reportAbort = True Then Exit Do
                ' The value is set before the counter is advanced. With 4 records the bar shows
                ' 25, 50, 75 and then 100. The Long division yields a Double that is converted on
                ' assignment to the integer Value property.
                PrgressBar.Value = gintStockCounter / rptdb1.RecordCount * 100
                gintStockCounter = gintStockCounter + 1
                ' Clears the name and count slots from the previous record before any branch fills
                ' them for this one.
                grouptype(0) = ""
                grouptype(1) = ""

                ' Each block that follows has the same shape. A rights flag, sometimes nested
                ' inside a feature or edition setting, must be True, and the record's mastertype
                ' must equal that block's number (2 here). The block then fills the name and
                ' count, adds the count to the footer total and adds a tagged row. Every block
                ' tests a different number, and the two type-7 blocks exclude each other, so each
                ' record adds at most one row. A type that no enabled block matches adds no row
                ' and nothing to the total.
                If gUserRights.MasterDetails.Account = True Then
                    If Len(rptdb1.Fields("mastertype").Value) <> 0 And rptdb1.Fields("mastertype").Value = 2 Then
                        grouptype(0) = RetrieveMasterTypeString(rptdb1.Fields("mastertype").Value)
                        grouptype(1) = rptdb1.Fields("cnmt").Value
                        ' Seeds the footer total. A blank or space-only entry becomes "0" so that
                        ' CDbl on the next line does not fail on empty text.
                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                            Throw_Total_Footer(1) = 0
                        End If
                        ' The total grows by the count of each row actually shown. For example,
                        ' starting blank with an 12-record row and then a 5-record row, the footer
                        ' becomes 0+12 and then 12+5 = 17. Types hidden by rights or settings
                        ' never add to it. The total is seeded only when blank, so any value
                        ' already in the slot on entry is added to.
                        Throw_Total_Footer(1) = convertodbl(CDbl(Throw_Total_Footer(1)) + CDbl(rptdb1.Fields("cnmt").Value), 2)
                        item1 = New ListViewItem(grouptype)
                        ' The tag holds the type number followed by a semicolon, for example "2;"
                        ' for this row.
                        item1.Tag = rptdb1.Fields("mastertype").Value & ";"
                        MastList.Items.Add(item1)
                    End If
                End If
                ' Same pattern for type 1, gated only by the AccountGroup right.
                If gUserRights.MasterDetails.AccountGroup = True Then
                    If Len(rptdb1.Fields("mastertype").Value) <> 0 And rptdb1.Fields("mastertype").Value = 1 Then
                        grouptype(0) = RetrieveMasterTypeString(rptdb1.Fields("mastertype").Value)
                        grouptype(1) = rptdb1.Fields("cnmt").Value
                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                            Throw_Total_Footer(1) = 0
                        End If
                        Throw_Total_Footer(1) = convertodbl(CDbl(Throw_Total_Footer(1)) + CDbl(rptdb1.Fields("cnmt").Value), 2)
                        item1 = New ListViewItem(grouptype)
                        item1.Tag = rptdb1.Fields("mastertype").Value & ";"
                        MastList.Items.Add(item1)
                    End If
                End If

                ' Type 6 is gated by the Item right and type 5 by the ItemGroup right just below.
                ' Neither depends on any inventory setting.
                If gUserRights.MasterDetails.Item = True Then
                    If Len(rptdb1.Fields("mastertype").Value) <> 0 And rptdb1.Fields("mastertype").Value = 6 Then
                        grouptype(0) = RetrieveMasterTypeString(rptdb1.Fields("mastertype").Value)
                        grouptype(1) = rptdb1.Fields("cnmt").Value
                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                            Throw_Total_Footer(1) = 0
                        End If
                        Throw_Total_Footer(1) = convertodbl(CDbl(Throw_Total_Footer(1)) + CDbl(rptdb1.Fields("cnmt").Value), 2)
                        item1 = New ListViewItem(grouptype)
                        item1.Tag = rptdb1.Fields("mastertype").Value & ";"
                        MastList.Items.Add(item1)
                    End If
                End If
                If gUserRights.MasterDetails.ItemGroup = True Then
                    If Len(rptdb1.Fields("mastertype").Value) <> 0 And rptdb1.Fields("mastertype").Value = 5 Then
                        grouptype(0) = RetrieveMasterTypeString(rptdb1.Fields("mastertype").Value)
                        grouptype(1) = rptdb1.Fields("cnmt").Value
                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                            Throw_Total_Footer(1) = 0
                        End If
                        Throw_Total_Footer(1) = convertodbl(CDbl(Throw_Total_Footer(1)) + CDbl(rptdb1.Fields("cnmt").Value), 2)
                        item1 = New ListViewItem(grouptype)
                        item1.Tag = rptdb1.Fields("mastertype").Value & ";"
                        MastList.Items.Add(item1)
                    End If
                End If
                ' Types 11 and 10 appear only when multi-godown is enabled in the inventory
                ' configuration, each with its own right. With the setting off, both counts are
                ' left out of the list and the total.
                If gInventoryConfig.EnableMultiGodown = True Then
                    If gUserRights.MasterDetails.MaterialCenter = True Then
                        If Len(rptdb1.Fields("mastertype").Value) <> 0 And rptdb1.Fields("mastertype").Value = 11 Then
                            grouptype(0) = RetrieveMasterTypeString(rptdb1.Fields("mastertype").Value)
                            grouptype(1) = rptdb1.Fields("cnmt").Value
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                Throw_Total_Footer(1) = 0
                            End If
                            Throw_Total_Footer(1) = convertodbl(CDbl(Throw_Total_Footer(1)) + CDbl(rptdb1.Fields("cnmt").Value), 2)
                            item1 = New ListViewItem(grouptype)
                            item1.Tag = rptdb1.Fields("mastertype").Value & ";"
                            MastList.Items.Add(item1)
                        End If
                    End If
                    If gUserRights.MasterDetails.MaterialCenterGroup = True Then
                        If Len(rptdb1.Fields("mastertype").Value) <> 0 And rptdb1.Fields("mastertype").Value = 10 Then
                            grouptype(0) = RetrieveMasterTypeString(rptdb1.Fields("mastertype").Value)
                            grouptype(1) = rptdb1.Fields("cnmt").Value
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                Throw_Total_Footer(1) = 0
                            End If
                            Throw_Total_Footer(1) = convertodbl(CDbl(Throw_Total_Footer(1)) + CDbl(rptdb1.Fields("cnmt").Value), 2)
                            item1 = New ListViewItem(grouptype)
                            item1.Tag = rptdb1.Fields("mastertype").Value & ";"
                            MastList.Items.Add(item1)
                        End If
                    End If
                End If

                ' Types 4 and 3 depend on the CostCentres account setting plus their separate
                ' rights.
                If gAccountConfig.CostCentres = True Then
                    If gUserRights.MasterDetails.CostCenter = True Then
                        If Len(rptdb1.Fields("mastertype").Value) <> 0 And rptdb1.Fields("mastertype").Value = 4 Then
                            grouptype(0) = RetrieveMasterTypeString(rptdb1.Fields("mastertype").Value)
                            grouptype(1) = rptdb1.Fields("cnmt").Value
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                Throw_Total_Footer(1) = 0
                            End If
                            Throw_Total_Footer(1) = convertodbl(CDbl(Throw_Total_Footer(1)) + CDbl(rptdb1.Fields("cnmt").Value), 2)
                            item1 = New ListViewItem(grouptype)
                            item1.Tag = rptdb1.Fields("mastertype").Value & ";"
                            MastList.Items.Add(item1)
                        End If
                    End If
                    If gUserRights.MasterDetails.CostCenterGroup = True Then
                        If Len(rptdb1.Fields("mastertype").Value) <> 0 And rptdb1.Fields("mastertype").Value = 3 Then
                            grouptype(0) = RetrieveMasterTypeString(rptdb1.Fields("mastertype").Value)
                            grouptype(1) = rptdb1.Fields("cnmt").Value
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                Throw_Total_Footer(1) = 0
                            End If
                            Throw_Total_Footer(1) = convertodbl(CDbl(Throw_Total_Footer(1)) + CDbl(rptdb1.Fields("cnmt").Value), 2)
                            item1 = New ListViewItem(grouptype)
                            item1.Tag = rptdb1.Fields("mastertype").Value & ";"
                            MastList.Items.Add(item1)
                        End If
                    End If
                End If

                ' Types 8 and 9 (next block) need only their MasterDetails rights, with no
                ' configuration gate.
                If gUserRights.MasterDetails.Unit = True Then
                    If Len(rptdb1.Fields("mastertype").Value) <> 0 And rptdb1.Fields("mastertype").Value = 8 Then
                        grouptype(0) = RetrieveMasterTypeString(rptdb1.Fields("mastertype").Value)
                        grouptype(1) = rptdb1.Fields("cnmt").Value
                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                            Throw_Total_Footer(1) = 0
                        End If
                        Throw_Total_Footer(1) = convertodbl(CDbl(Throw_Total_Footer(1)) + CDbl(rptdb1.Fields("cnmt").Value), 2)
                        item1 = New ListViewItem(grouptype)
                        item1.Tag = rptdb1.Fields("mastertype").Value & ";"
                        MastList.Items.Add(item1)
                    End If
                End If
                If gUserRights.MasterDetails.BillSundry = True Then
                    If Len(rptdb1.Fields("mastertype").Value) <> 0 And rptdb1.Fields("mastertype").Value = 9 Then
                        grouptype(0) = RetrieveMasterTypeString(rptdb1.Fields("mastertype").Value)
                        grouptype(1) = rptdb1.Fields("cnmt").Value
                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                            Throw_Total_Footer(1) = 0
                        End If
                        Throw_Total_Footer(1) = convertodbl(CDbl(Throw_Total_Footer(1)) + CDbl(rptdb1.Fields("cnmt").Value), 2)
                        item1 = New ListViewItem(grouptype)
                        item1.Tag = rptdb1.Fields("mastertype").Value & ";"
                        MastList.Items.Add(item1)
                    End If
                End If
                ' The next three types (13, 14 and 25) are shown only when GST is enabled for the
                ' company.
                If AppGlobals.Comp_EnableGST = True Then
                    If gUserRights.MasterDetails.SaleType = True Then
                        If Len(rptdb1.Fields("mastertype").Value) <> 0 And rptdb1.Fields("mastertype").Value = 13 Then
                            grouptype(0) = RetrieveMasterTypeString(rptdb1.Fields("mastertype").Value)
                            grouptype(1) = rptdb1.Fields("cnmt").Value
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                Throw_Total_Footer(1) = 0
                            End If
                            Throw_Total_Footer(1) = convertodbl(CDbl(Throw_Total_Footer(1)) + CDbl(rptdb1.Fields("cnmt").Value), 2)
                            item1 = New ListViewItem(grouptype)
                            item1.Tag = rptdb1.Fields("mastertype").Value & ";"
                            MastList.Items.Add(item1)
                        End If
                    End If
                    ' Type 14 adds an edition condition: it is skipped when the current edition
                    ' equals ProfessionalGoldEdition, even if the right is granted.
                    If gUserRights.MasterDetails.PurchaseType = True And AppGlobals.CurrentEdition <> ProfessionalGoldEdition Then
                        If Len(rptdb1.Fields("mastertype").Value) <> 0 And rptdb1.Fields("mastertype").Value = 14 Then
                            grouptype(0) = RetrieveMasterTypeString(rptdb1.Fields("mastertype").Value)
                            grouptype(1) = rptdb1.Fields("cnmt").Value
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                Throw_Total_Footer(1) = 0
                            End If
                            Throw_Total_Footer(1) = convertodbl(CDbl(Throw_Total_Footer(1)) + CDbl(rptdb1.Fields("cnmt").Value), 2)
                            item1 = New ListViewItem(grouptype)
                            item1.Tag = rptdb1.Fields("mastertype").Value & ";"
                            MastList.Items.Add(item1)
                        End If
                    End If
                    If gUserRights.MasterDetails.TaxCategory = True Then
                        If Len(rptdb1.Fields("mastertype").Value) <> 0 And rptdb1.Fields("mastertype").Value = 25 Then
                            grouptype(0) = RetrieveMasterTypeString(rptdb1.Fields("mastertype").Value)
                            grouptype(1) = rptdb1.Fields("cnmt").Value
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                Throw_Total_Footer(1) = 0
                            End If
                            Throw_Total_Footer(1) = convertodbl(CDbl(Throw_Total_Footer(1)) + CDbl(rptdb1.Fields("cnmt").Value), 2)
                            item1 = New ListViewItem(grouptype)
                            item1.Tag = rptdb1.Fields("mastertype").Value & ";"
                            MastList.Items.Add(item1)
                        End If
                    End If
                End If
                ' Type 101 requires the account-category setting and right. Type 121 in the next
                ' block mirrors it with the item-category setting and right.
                If gAccountConfig.AccountAddCategory = True Then
                    If gUserRights.MasterDetails.AccountCategory = True Then
                        If Len(rptdb1.Fields("mastertype").Value) <> 0 And rptdb1.Fields("mastertype").Value = 101 Then
                            grouptype(0) = RetrieveMasterTypeString(rptdb1.Fields("mastertype").Value)
                            grouptype(1) = rptdb1.Fields("cnmt").Value
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                Throw_Total_Footer(1) = 0
                            End If
                            Throw_Total_Footer(1) = convertodbl(CDbl(Throw_Total_Footer(1)) + CDbl(rptdb1.Fields("cnmt").Value), 2)
                            item1 = New ListViewItem(grouptype)
                            item1.Tag = rptdb1.Fields("mastertype").Value & ";"
                            MastList.Items.Add(item1)
                        End If
                    End If
                End If
                If gInventoryConfig.ItemAddCategory = True Then
                    If gUserRights.MasterDetails.ItemCategory = True Then
                        If Len(rptdb1.Fields("mastertype").Value) <> 0 And rptdb1.Fields("mastertype").Value = 121 Then
                            grouptype(0) = RetrieveMasterTypeString(rptdb1.Fields("mastertype").Value)
                            grouptype(1) = rptdb1.Fields("cnmt").Value
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                Throw_Total_Footer(1) = 0
                            End If
                            Throw_Total_Footer(1) = convertodbl(CDbl(Throw_Total_Footer(1)) + CDbl(rptdb1.Fields("cnmt").Value), 2)
                            item1 = New ListViewItem(grouptype)
                            item1.Tag = rptdb1.Fields("mastertype").Value & ";"
                            MastList.Items.Add(item1)
                        End If
                    End If
                End If
                ' Type 19 is gated by the SalesManBroker account setting and the Salesman right.
                ' Type 201 below needs TDS enabled in the tax configuration and the TDSCategory
                ' right.
                If gAccountConfig.SalesManBroker = True Then
                    If gUserRights.MasterDetails.Salesman = True Then
                        If Len(rptdb1.Fields("mastertype").Value) <> 0 And rptdb1.Fields("mastertype").Value = 19 Then
                            grouptype(0) = RetrieveMasterTypeString(rptdb1.Fields("mastertype").Value)
                            grouptype(1) = rptdb1.Fields("cnmt").Value
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                Throw_Total_Footer(1) = 0
                            End If
                            Throw_Total_Footer(1) = convertodbl(CDbl(Throw_Total_Footer(1)) + CDbl(rptdb1.Fields("cnmt").Value), 2)
                            item1 = New ListViewItem(grouptype)
                            item1.Tag = rptdb1.Fields("mastertype").Value & ";"
                            MastList.Items.Add(item1)
                        End If
                    End If
                End If
                If gTaxConfig.EnableTDS = True Then
                    If gUserRights.MasterDetails.TDSCategory = True Then
                        If Len(rptdb1.Fields("mastertype").Value) <> 0 And rptdb1.Fields("mastertype").Value = 201 Then
                            grouptype(0) = RetrieveMasterTypeString(rptdb1.Fields("mastertype").Value)
                            grouptype(1) = rptdb1.Fields("cnmt").Value
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                Throw_Total_Footer(1) = 0
                            End If
                            Throw_Total_Footer(1) = convertodbl(CDbl(Throw_Total_Footer(1)) + CDbl(rptdb1.Fields("cnmt").Value), 2)
                            item1 = New ListViewItem(grouptype)
                            item1.Tag = rptdb1.Fields("mastertype").Value & ";"
                            MastList.Items.Add(item1)
                        End If
                    End If
                End If
                ' Types 109 and 110 both depend on multiple contacts being enabled, each with its
                ' own right.
                If gAccountConfig.EnableMultiContacts = True Then
                    If gUserRights.MasterDetails.Contact = True Then
                        If Len(rptdb1.Fields("mastertype").Value) <> 0 And rptdb1.Fields("mastertype").Value = 109 Then
                            grouptype(0) = RetrieveMasterTypeString(rptdb1.Fields("mastertype").Value)
                            grouptype(1) = rptdb1.Fields("cnmt").Value
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                Throw_Total_Footer(1) = 0
                            End If
                            Throw_Total_Footer(1) = convertodbl(CDbl(Throw_Total_Footer(1)) + CDbl(rptdb1.Fields("cnmt").Value), 2)
                            item1 = New ListViewItem(grouptype)
                            item1.Tag = rptdb1.Fields("mastertype").Value & ";"
                            MastList.Items.Add(item1)
                        End If
                    End If
                    If gUserRights.MasterDetails.ContactGroup = True Then
                        If Len(rptdb1.Fields("mastertype").Value) <> 0 And rptdb1.Fields("mastertype").Value = 110 Then
                            grouptype(0) = RetrieveMasterTypeString(rptdb1.Fields("mastertype").Value)
                            grouptype(1) = rptdb1.Fields("cnmt").Value
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                Throw_Total_Footer(1) = 0
                            End If
                            Throw_Total_Footer(1) = convertodbl(CDbl(Throw_Total_Footer(1)) + CDbl(rptdb1.Fields("cnmt").Value), 2)
                            item1 = New ListViewItem(grouptype)
                            item1.Tag = rptdb1.Fields("mastertype").Value & ";"
                            MastList.Items.Add(item1)
                        End If
                    End If
                End If
                ' Type 7 is listed here when multi-currency is on and the Currency right is
                ' granted.
                If gAccountConfig.MultiCurrency = True Then
                    If gUserRights.MasterDetails.Currency = True Then
                        If Len(rptdb1.Fields("mastertype").Value) <> 0 And rptdb1.Fields("mastertype").Value = 7 Then
                            grouptype(0) = RetrieveMasterTypeString(rptdb1.Fields("mastertype").Value)
                            grouptype(1) = rptdb1.Fields("cnmt").Value
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                Throw_Total_Footer(1) = 0
                            End If
                            Throw_Total_Footer(1) = convertodbl(CDbl(Throw_Total_Footer(1)) + CDbl(rptdb1.Fields("cnmt").Value), 2)
                            item1 = New ListViewItem(grouptype)
                            item1.Tag = rptdb1.Fields("mastertype").Value & ";"
                            MastList.Items.Add(item1)
                        End If
                    End If
                End If
                ' A second path to type 7 through the CurrencyCoversion right. The Not(...) clause
                ' skips it whenever the block above already added the type-7 row, so the row and
                ' its count are never added twice. For example, with multi-currency on and both
                ' rights granted, only the first block fires. With multi-currency off, only this
                ' one does.
                If gUserRights.MasterDetails.CurrencyCoversion = True Then
                    If Len(rptdb1.Fields("mastertype").Value) <> 0 And rptdb1.Fields("mastertype").Value = 7 And Not (gAccountConfig.MultiCurrency = True And gUserRights.MasterDetails.Currency = True) Then
                        grouptype(0) = RetrieveMasterTypeString(rptdb1.Fields("mastertype").Value)
                        grouptype(1) = rptdb1.Fields("cnmt").Value
                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                            Throw_Total_Footer(1) = 0
                        End If
                        Throw_Total_Footer(1) = convertodbl(CDbl(Throw_Total_Footer(1)) + CDbl(rptdb1.Fields("cnmt").Value), 2)
                        item1 = New ListViewItem(grouptype)
                        item1.Tag = rptdb1.Fields("mastertype").Value & ";"
                        MastList.Items.Add(item1)
                    End If
                End If
                    ' Everything from here to the matching End If is limited to editions at or
                    ' above ProfessionalEdition. This covers BOM (15), the process types (206,
                    ' 207, 208), workers (210, 209) and machines (211).
                    If AppGlobals.CurrentEdition >= ProfessionalEdition Then
                        If gInventoryConfig.EnableManufactureFeatures = True Then
                            ' Type 15 needs only the manufacture features setting and the BOM
                            ' right inside the edition gate.
                            If gUserRights.MasterDetails.BOM = True Then
                                If Len(rptdb1.Fields("mastertype").Value) <> 0 And rptdb1.Fields("mastertype").Value = 15 Then
                                    grouptype(0) = RetrieveMasterTypeString(rptdb1.Fields("mastertype").Value)
                                    grouptype(1) = rptdb1.Fields("cnmt").Value
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                        Throw_Total_Footer(1) = 0
                                    End If
                                    Throw_Total_Footer(1) = convertodbl(CDbl(Throw_Total_Footer(1)) + CDbl(rptdb1.Fields("cnmt").Value), 2)
                                    item1 = New ListViewItem(grouptype)
                                    item1.Tag = rptdb1.Fields("mastertype").Value & ";"
                                    MastList.Items.Add(item1)
                                End If
                            End If
                        End If
                        ' Types 206 and 207 require both manufacture features and process
                        ' management. The type-208 block below repeats the same pair of conditions
                        ' in the opposite order.
                        If gInventoryConfig.EnableManufactureFeatures = True And gInventoryConfig.EnableProcessManagement = True Then
                            If gUserRights.MasterDetails.ProcessMaster = True Then
                                If Len(rptdb1.Fields("mastertype").Value) <> 0 And rptdb1.Fields("mastertype").Value = 206 Then
                                    grouptype(0) = RetrieveMasterTypeString(rptdb1.Fields("mastertype").Value)
                                    grouptype(1) = rptdb1.Fields("cnmt").Value
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                        Throw_Total_Footer(1) = 0
                                    End If
                                    Throw_Total_Footer(1) = convertodbl(CDbl(Throw_Total_Footer(1)) + CDbl(rptdb1.Fields("cnmt").Value), 2)
                                    item1 = New ListViewItem(grouptype)
                                    item1.Tag = rptdb1.Fields("mastertype").Value & ";"
                                    MastList.Items.Add(item1)
                                End If
                            End If
                            If gUserRights.MasterDetails.ProcessCategory = True Then
                                If Len(rptdb1.Fields("mastertype").Value) <> 0 And rptdb1.Fields("mastertype").Value = 207 Then
                                    grouptype(0) = RetrieveMasterTypeString(rptdb1.Fields("mastertype").Value)
                                    grouptype(1) = rptdb1.Fields("cnmt").Value
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                        Throw_Total_Footer(1) = 0
                                    End If
                                    Throw_Total_Footer(1) = convertodbl(CDbl(Throw_Total_Footer(1)) + CDbl(rptdb1.Fields("cnmt").Value), 2)
                                    item1 = New ListViewItem(grouptype)
                                    item1.Tag = rptdb1.Fields("mastertype").Value & ";"
                                    MastList.Items.Add(item1)
                                End If
                            End If
                        End If
                        If gInventoryConfig.EnableProcessManagement = True And gInventoryConfig.EnableManufactureFeatures = True Then
                            If gUserRights.MasterDetails.ProcessBOM = True Then
                                If Len(rptdb1.Fields("mastertype").Value) <> 0 And rptdb1.Fields("mastertype").Value = 208 Then
                                    grouptype(0) = RetrieveMasterTypeString(rptdb1.Fields("mastertype").Value)
                                    grouptype(1) = rptdb1.Fields("cnmt").Value
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                        Throw_Total_Footer(1) = 0
                                    End If
                                    Throw_Total_Footer(1) = convertodbl(CDbl(Throw_Total_Footer(1)) + CDbl(rptdb1.Fields("cnmt").Value), 2)
                                    item1 = New ListViewItem(grouptype)
                                    item1.Tag = rptdb1.Fields("mastertype").Value & ";"
                                    MastList.Items.Add(item1)
                                End If
                            End If
                        End If
                        ' Types 210 and 209 need process management and the worker option, but not
                        ' manufacture features. Type 211 below uses the machine option in the same
                        ' way.
                        If gInventoryConfig.EnableProcessManagement = True And gInventoryConfig.udtInvProcessManageDet.EnableWorker = True Then
                            If gUserRights.MasterDetails.Worker = True Then
                                If Len(rptdb1.Fields("mastertype").Value) <> 0 And rptdb1.Fields("mastertype").Value = 210 Then
                                    grouptype(0) = RetrieveMasterTypeString(rptdb1.Fields("mastertype").Value)
                                    grouptype(1) = rptdb1.Fields("cnmt").Value
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                        Throw_Total_Footer(1) = 0
                                    End If
                                    Throw_Total_Footer(1) = convertodbl(CDbl(Throw_Total_Footer(1)) + CDbl(rptdb1.Fields("cnmt").Value), 2)
                                    item1 = New ListViewItem(grouptype)
                                    item1.Tag = rptdb1.Fields("mastertype").Value & ";"
                                    MastList.Items.Add(item1)
                                End If
                            End If
                            If gUserRights.MasterDetails.WorkerGroup = True Then
                                If Len(rptdb1.Fields("mastertype").Value) <> 0 And rptdb1.Fields("mastertype").Value = 209 Then
                                    grouptype(0) = RetrieveMasterTypeString(rptdb1.Fields("mastertype").Value)
                                    grouptype(1) = rptdb1.Fields("cnmt").Value
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                        Throw_Total_Footer(1) = 0
                                    End If
                                    Throw_Total_Footer(1) = convertodbl(CDbl(Throw_Total_Footer(1)) + CDbl(rptdb1.Fields("cnmt").Value), 2)
                                    item1 = New ListViewItem(grouptype)
                                    item1.Tag = rptdb1.Fields("mastertype").Value & ";"
                                    MastList.Items.Add(item1)
                                End If
                            End If
                        End If
                        If gInventoryConfig.EnableProcessManagement = True And gInventoryConfig.udtInvProcessManageDet.EnableMachine = True Then
                            If gUserRights.MasterDetails.Machine = True Then
                                If Len(rptdb1.Fields("mastertype").Value) <> 0 And rptdb1.Fields("mastertype").Value = 211 Then
                                    grouptype(0) = RetrieveMasterTypeString(rptdb1.Fields("mastertype").Value)
                                    grouptype(1) = rptdb1.Fields("cnmt").Value
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                        Throw_Total_Footer(1) = 0
                                    End If
                                    Throw_Total_Footer(1) = convertodbl(CDbl(Throw_Total_Footer(1)) + CDbl(rptdb1.Fields("cnmt").Value), 2)
                                    item1 = New ListViewItem(grouptype)
                                    item1.Tag = rptdb1.Fields("mastertype").Value & ";"
                                    MastList.Items.Add(item1)
                                End If
                            End If
                        End If
                    End If
                    ' The AdditionalMasters right gates only the discount-structure block (type
                    ' 30), which also needs item-wise discount enabled. The markup, state, city,
                    ' country, transport and bin blocks after it do not check this right.
                    If gUserRights.MasterDetails.AdditionalMasters = True Then
                        If gInventoryConfig.EnableItemWiseDiscount = True Then
                            If gUserRights.MasterDetails.DiscountStructure = True Then
                                If Len(rptdb1.Fields("mastertype").Value) <> 0 And rptdb1.Fields("mastertype").Value = 30 Then
                                    grouptype(0) = RetrieveMasterTypeString(rptdb1.Fields("mastertype").Value)
                                    grouptype(1) = rptdb1.Fields("cnmt").Value
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                        Throw_Total_Footer(1) = 0
                                    End If
                                    Throw_Total_Footer(1) = convertodbl(CDbl(Throw_Total_Footer(1)) + CDbl(rptdb1.Fields("cnmt").Value), 2)
                                    item1 = New ListViewItem(grouptype)
                                    item1.Tag = rptdb1.Fields("mastertype").Value & ";"
                                    MastList.Items.Add(item1)
                                End If
                            End If
                        End If
                    End If
                    ' Type 31 requires item-wise markup to be enabled plus the MarkupStructure
                    ' right.
                    If gInventoryConfig.EnableItemWiseMarkup = True Then
                        If gUserRights.MasterDetails.MarkupStructure = True Then
                            If Len(rptdb1.Fields("mastertype").Value) <> 0 And rptdb1.Fields("mastertype").Value = 31 Then
                                grouptype(0) = RetrieveMasterTypeString(rptdb1.Fields("mastertype").Value)
                                grouptype(1) = rptdb1.Fields("cnmt").Value
                                If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                    Throw_Total_Footer(1) = 0
                                End If
                                Throw_Total_Footer(1) = convertodbl(CDbl(Throw_Total_Footer(1)) + CDbl(rptdb1.Fields("cnmt").Value), 2)
                                item1 = New ListViewItem(grouptype)
                                item1.Tag = rptdb1.Fields("mastertype").Value & ";"
                                MastList.Items.Add(item1)
                            End If
                        End If
                    End If
                    ' Types 56, 114, 55 and 70, in this block and the three after it, depend only
                    ' on their own rights.
                    If gUserRights.MasterDetails.State = True Then
                        If Len(rptdb1.Fields("mastertype").Value) <> 0 And rptdb1.Fields("mastertype").Value = 56 Then
                            grouptype(0) = RetrieveMasterTypeString(rptdb1.Fields("mastertype").Value)
                            grouptype(1) = rptdb1.Fields("cnmt").Value
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                Throw_Total_Footer(1) = 0
                            End If
                            Throw_Total_Footer(1) = convertodbl(CDbl(Throw_Total_Footer(1)) + CDbl(rptdb1.Fields("cnmt").Value), 2)
                            item1 = New ListViewItem(grouptype)
                            item1.Tag = rptdb1.Fields("mastertype").Value & ";"
                            MastList.Items.Add(item1)
                        End If
                    End If
                    If gUserRights.MasterDetails.City = True Then
                        If Len(rptdb1.Fields("mastertype").Value) <> 0 And rptdb1.Fields("mastertype").Value = 114 Then
                            grouptype(0) = RetrieveMasterTypeString(rptdb1.Fields("mastertype").Value)
                            grouptype(1) = rptdb1.Fields("cnmt").Value
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                Throw_Total_Footer(1) = 0
                            End If
                            Throw_Total_Footer(1) = convertodbl(CDbl(Throw_Total_Footer(1)) + CDbl(rptdb1.Fields("cnmt").Value), 2)
                            item1 = New ListViewItem(grouptype)
                            item1.Tag = rptdb1.Fields("mastertype").Value & ";"
                            MastList.Items.Add(item1)
                        End If
                    End If
                    If gUserRights.MasterDetails.Country = True Then
                        If Len(rptdb1.Fields("mastertype").Value) <> 0 And rptdb1.Fields("mastertype").Value = 55 Then
                            grouptype(0) = RetrieveMasterTypeString(rptdb1.Fields("mastertype").Value)
                            grouptype(1) = rptdb1.Fields("cnmt").Value
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                Throw_Total_Footer(1) = 0
                            End If
                            Throw_Total_Footer(1) = convertodbl(CDbl(Throw_Total_Footer(1)) + CDbl(rptdb1.Fields("cnmt").Value), 2)
                            item1 = New ListViewItem(grouptype)
                            item1.Tag = rptdb1.Fields("mastertype").Value & ";"
                            MastList.Items.Add(item1)
                        End If
                    End If
                    If gUserRights.MasterDetails.Transport = True Then
                        If Len(rptdb1.Fields("mastertype").Value) <> 0 And rptdb1.Fields("mastertype").Value = 70 Then
                            grouptype(0) = RetrieveMasterTypeString(rptdb1.Fields("mastertype").Value)
                            grouptype(1) = rptdb1.Fields("cnmt").Value
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                Throw_Total_Footer(1) = 0
                            End If
                            Throw_Total_Footer(1) = convertodbl(CDbl(Throw_Total_Footer(1)) + CDbl(rptdb1.Fields("cnmt").Value), 2)
                            item1 = New ListViewItem(grouptype)
                            item1.Tag = rptdb1.Fields("mastertype").Value & ";"
                            MastList.Items.Add(item1)
                        End If
                    End If
                    ' Type 130 is shown only when bins are enabled in the inventory configuration
                    ' and the Bin right is granted.
                    If gInventoryConfig.EnableBin = True Then
                        If gUserRights.MasterDetails.Bin = True Then
                            If Len(rptdb1.Fields("mastertype").Value) <> 0 And rptdb1.Fields("mastertype").Value = 130 Then
                                grouptype(0) = RetrieveMasterTypeString(rptdb1.Fields("mastertype").Value)
                                grouptype(1) = rptdb1.Fields("cnmt").Value
                                If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                    Throw_Total_Footer(1) = 0
                                End If
                                Throw_Total_Footer(1) = convertodbl(CDbl(Throw_Total_Footer(1)) + CDbl(rptdb1.Fields("cnmt").Value), 2)
                                item1 = New ListViewItem(grouptype)
                                item1.Tag = rptdb1.Fields("mastertype").Value & ";"
                                MastList.Items.Add(item1)
                            End If
                        End If
                    End If
                ' Advances after all blocks have tested the current record. This is reached on
                ' every record that was not stopped by the abort check.
                rptdb1.MoveNext()
            Loop
            ' Reached both when EOF is hit and when the loop exits through the abort check, so the
            ' recordset is closed in either case on the rebuild path.
            rptdb1.Close()
        End If

        ' Common exit for both paths. It leaves reportAbort True so any later check of the flag
        ' sees the stopped state, hides the progress bar, and runs pending window messages so the
        ' final state is painted.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
