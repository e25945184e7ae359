' Builds the detailed MRP-wise closing stock report in a ListView. It reads the positional
' ReportFilters array and the inventory settings, adds the columns, fills the header labels and
' composes one SQL statement with correlated sums for each item and MRP group. It then writes one
' row per result record and keeps running column totals in the caller's footer array. The same
' flags (unit types, sale-price count, barcode, amount and price switches) decide both the column
' list and the order in which each row's values are written, so any change to one must be mirrored
' in the other. State is shared with other code through AppGlobals.reportAbort and tmpentercnt,
' the ByRef ReportReload flag and Throw_Total_Footer.
Partial Public Class MixReport3

    ''' <summary>
    ''' All parameters are ByRef, so the caller sees the ReportReload update and every footer total
    ''' written into Throw_Total_Footer. ReportFilters is read by position: 0 is the item selection
    ''' mode with names in 1 and 2, 3 to 5 the material center mode and names, 6 to 8 the bin mode
    ''' and names, 9 and 10 the from and to dates, 11 the unit type, 12 and 13 the amount and price
    ''' switches, 14 the sale-price switch and 15 the barcode switch. Indexes 9 and 10 must convert
    ''' with CDate, or the header and query building stop with an error.
    ''' </summary>
    Public Sub loadMRPDetailed(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, _
                              ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, _
                              ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, _
                              ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim rptCnt As Integer
        Dim conditionstr1 As String
        ' cnt is the write cursor into both Vals and Throw_Total_Footer. Each value written for a
        ' column advances it by one, so at any moment it equals the ListView column index being
        ' filled, and footer totals land under the matching column.
        Dim cnt As Integer
        Dim Adsql As String

        ' A second call made while the refresh box is ticked and ReportReload is already True does
        ' not rebuild anything. It only raises the abort and completion flags, hides the progress
        ' bar and pumps pending messages so the UI updates before returning.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        Else
            ' Setting the ByRef flag marks the report as loaded for the caller, which arms the
            ' early exit above on the next call while the refresh box stays ticked.
            ReportReload = True
        End If
        ' conditionstr1 begins with the bare column name so it can be used both in the outer WHERE
        ' and, prefixed with "imrp.", inside every correlated subquery. The two lists differ only
        ' in that vchtype 39 is excluded when the job-work transfer setting is off.
        If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
            conditionstr1 = "vchtype not in(12,13,26,27,30,31,32,36)"
        Else
            conditionstr1 = "vchtype not in(12,13,26,27,30,31,32,39,36)"
        End If
        LableHading.Text = "MRP Wise Closing Stock - Detailed"
        ' Items and columns are both cleared because the column set depends on the filters and can
        ' differ from the previous run.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' The footer array is handed over with the labels before any totals are accumulated
        ' further down, because the totals are added onto whatever each slot already holds.
        ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        'if Main/Alternate/Sub Unit
        Dim MainUnit As Boolean = False
        Dim AltUnit As Boolean = False
        Dim SubUnit As Boolean = False
        Dim SalePriceFld1 As Boolean = False
        Dim SalePriceFld2 As Boolean = False
        Dim SalePriceFld3 As Boolean = False
        Dim GotAdditionalFld As Boolean = False
        ' Sale-price columns need both the inventory setting and the report's own switch in index
        ' 14. Otherwise all three flags stay False and no sale-price column, query field or
        ' grouping key is added.
        If InventorySettings.udtInvMRPDet.MaintainSalePrice = True And ReportFilters(14) = "Y" Then
            ' A count of 1 enables one field and 2 enables two. Any other value, including 0 or
            ' numbers above 3, falls to the Else branch and enables all three.
            If InventorySettings.udtInvMRPDet.NoofSalePriceFld = 1 Then
                SalePriceFld1 = True
            ElseIf InventorySettings.udtInvMRPDet.NoofSalePriceFld = 2 Then
                SalePriceFld1 = True
                SalePriceFld2 = True
            Else
                SalePriceFld1 = True
                SalePriceFld2 = True
                SalePriceFld3 = True
            End If
        End If
        ' "All" always includes the main unit and adds the alternate and sub units only when those
        ' features are enabled in the settings. Each other value selects exactly one unit. An
        ' unrecognised value leaves all three flags False, so no unit or quantity blocks are
        ' produced.
        If ReportFilters(11) = "All" Then
            MainUnit = True
            If InventorySettings.AltUnit = True Then
                AltUnit = True
            End If
            If InventorySettings.SubUnit = True Then
                SubUnit = True
            End If
        ElseIf ReportFilters(11) = "Main" Then
            MainUnit = True
        ElseIf ReportFilters(11) = "Alternate" Then
            AltUnit = True
        ElseIf ReportFilters(11) = "Sub" Then
            SubUnit = True
        End If
        ' Column order here is the contract for the row-filling loop: item, unit names, MRP, sale
        ' prices, barcode, then one block per unit. The widest layout has 1 + 3 + 1 + 3 + 1 = 9
        ' leading columns plus 3 blocks of 12, for 45 in total.
        MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
        ' In "All" mode there is one unit-name column per active unit. For a single unit type
        ' there is one shared "Unit" column, which the loop fills from whichever of munit, aunit
        ' or sunit is active.
        If ReportFilters(11) = "All" Then
            MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
            If AltUnit = True Then
                MastList.Columns.Add("Alt. Unit", 100, HorizontalAlignment.Left)
            End If
            If SubUnit = True Then
                MastList.Columns.Add("Sub Unit", 100, HorizontalAlignment.Left)
            End If
        Else
            MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
        End If
        MastList.Columns.Add("MRP", 100, HorizontalAlignment.Right)
        If SalePriceFld1 = True Then
            MastList.Columns.Add("SalePrice1", 100, HorizontalAlignment.Right)
        End If

        If SalePriceFld2 = True Then
            MastList.Columns.Add("SalePrice2", 100, HorizontalAlignment.Right)
        End If

        If SalePriceFld3 = True Then
            MastList.Columns.Add("SalePrice3", 100, HorizontalAlignment.Right)
        End If

        ' Index 15 controls the barcode column and also adds bcn to the select list, to every
        ' subquery's match keys and to the GROUP BY.
        If ReportFilters(15) = "Y" Then
            GotAdditionalFld = True
        End If

        If GotAdditionalFld = True Then
            MastList.Columns.Add("UBC NO.", 100, HorizontalAlignment.Left)
        End If
        ' Each unit block repeats four groups: opening, in, out and closing. Each group has a
        ' quantity, an optional price (index 13) and an optional amount (index 12). With 12 and 13
        ' both "Y" a block has 12 columns, with only 12 it has 8, and with 12 off it has 4.
        If ReportFilters(11) = "All" Then
            MastList.Columns.Add("Main Op.Qty.", 100, HorizontalAlignment.Right)

            ' The price switch in index 13 only matters when the amount switch in index 12 is "Y".
            ' A price column never appears without its amount column.
            If ReportFilters(12) = "Y" Then
                If ReportFilters(13) = "Y" Then
                    MastList.Columns.Add("Main Price", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Main Op.Amt.", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Main Qty.In.", 100, HorizontalAlignment.Right)
            If ReportFilters(12) = "Y" Then
                If ReportFilters(13) = "Y" Then
                    MastList.Columns.Add("Main Avg.Price", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Main Amt.In.", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Main Qty.Out.", 100, HorizontalAlignment.Right)
            If ReportFilters(12) = "Y" Then
                If ReportFilters(13) = "Y" Then
                    MastList.Columns.Add("Main Avg.Price", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Main Amt.Out.", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Main Cl.Qty.", 100, HorizontalAlignment.Right)
            If ReportFilters(12) = "Y" Then
                If ReportFilters(13) = "Y" Then
                    MastList.Columns.Add("Main Price", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Main Cl.Amt.", 100, HorizontalAlignment.Right)
            End If
            ' The alternate and sub blocks repeat the main block's layout with their own prefixes.
            ' They are added only when their flag was set from the settings in "All" mode.
            If AltUnit = True Then
                MastList.Columns.Add("Alt. Op.Qty.", 100, HorizontalAlignment.Right)
                If ReportFilters(12) = "Y" Then
                    If ReportFilters(13) = "Y" Then
                        MastList.Columns.Add("Alt. Price", 100, HorizontalAlignment.Right)
                    End If
                    MastList.Columns.Add("Alt. Op.Amt.", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Alt. Qty.In.", 100, HorizontalAlignment.Right)
                If ReportFilters(12) = "Y" Then
                    If ReportFilters(13) = "Y" Then
                        MastList.Columns.Add("Alt. Avg.Price", 100, HorizontalAlignment.Right)
                    End If
                    MastList.Columns.Add("Alt. Amt.In.", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Alt. Qty.Out.", 100, HorizontalAlignment.Right)
                If ReportFilters(12) = "Y" Then
                    If ReportFilters(13) = "Y" Then
                        MastList.Columns.Add("Alt. Avg.Price", 100, HorizontalAlignment.Right)
                    End If
                    MastList.Columns.Add("Alt. Amt.Out.", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Alt. Cl.Qty.", 100, HorizontalAlignment.Right)
                If ReportFilters(12) = "Y" Then
                    If ReportFilters(13) = "Y" Then
                        MastList.Columns.Add("Alt. Price", 100, HorizontalAlignment.Right)
                    End If
                    MastList.Columns.Add("Alt. Cl.Amt.", 100, HorizontalAlignment.Right)
                End If
            End If
            If SubUnit = True Then
                MastList.Columns.Add("Sub Op.Qty.", 100, HorizontalAlignment.Right)
                If ReportFilters(12) = "Y" Then
                    If ReportFilters(13) = "Y" Then
                        MastList.Columns.Add("Sub Price", 100, HorizontalAlignment.Right)
                    End If
                    MastList.Columns.Add("Sub Op.Amt.", 100, HorizontalAlignment.Right)
                End If

                MastList.Columns.Add("Sub Qty.In.", 100, HorizontalAlignment.Right)
                If ReportFilters(12) = "Y" Then
                    If ReportFilters(13) = "Y" Then
                        MastList.Columns.Add("Sub Avg.Price", 100, HorizontalAlignment.Right)
                    End If
                    MastList.Columns.Add("Sub Amt.In.", 100, HorizontalAlignment.Right)
                End If

                MastList.Columns.Add("Sub Qty.Out.", 100, HorizontalAlignment.Right)
                If ReportFilters(12) = "Y" Then
                    If ReportFilters(13) = "Y" Then
                        MastList.Columns.Add("Sub Avg.Price", 100, HorizontalAlignment.Right)
                    End If
                    MastList.Columns.Add("Sub Amt.Out.", 100, HorizontalAlignment.Right)
                End If

                MastList.Columns.Add("Sub Cl.Qty.", 100, HorizontalAlignment.Right)
                If ReportFilters(12) = "Y" Then
                    If ReportFilters(13) = "Y" Then
                        MastList.Columns.Add("Sub Price", 100, HorizontalAlignment.Right)
                    End If
                    MastList.Columns.Add("Sub Cl.Amt.", 100, HorizontalAlignment.Right)
                End If
            End If

        Else
            ' For a single unit type one unprefixed block is added. The loop fills it from
            ' whichever unit flag is set, and that flag's code path writes the same number of
            ' values.
            MastList.Columns.Add("Op.Qty.", 100, HorizontalAlignment.Right)
            If ReportFilters(12) = "Y" Then
                If ReportFilters(13) = "Y" Then
                    MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Op.Amt.", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Qty.In.", 100, HorizontalAlignment.Right)
            If ReportFilters(12) = "Y" Then
                If ReportFilters(13) = "Y" Then
                    MastList.Columns.Add("Avg.Price", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Amt.In.", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Qty.Out.", 100, HorizontalAlignment.Right)
            If ReportFilters(12) = "Y" Then
                If ReportFilters(13) = "Y" Then
                    MastList.Columns.Add("Avg.Price", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Amt.Out.", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Cl.Qty.", 100, HorizontalAlignment.Right)
            If ReportFilters(12) = "Y" Then
                If ReportFilters(13) = "Y" Then
                    MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Cl.Amt.", 100, HorizontalAlignment.Right)
            End If
        End If
        ' Details view is required for the columns and sub-items to be shown at all.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True


        ' Every unit-type branch builds the same text pattern. ONE and CATEGORY show the name from
        ' index 2, and GROUP shows the name from index 1. SELECTED, or a unit type outside the
        ' four values, sets no text here.
        If ReportFilters(0) = "ONE" Then
            If ReportFilters(11) = "All" Then
                Lbl_Header2.Text = "Item Name : " & ReportFilters(2) & " , Unit Type : " & ReportFilters(11)
            ElseIf ReportFilters(11) = "Main" Then
                Lbl_Header2.Text = "Item Name : " & ReportFilters(2) & " , Unit Type : " & ReportFilters(11)
            ElseIf ReportFilters(11) = "Alternate" Then
                Lbl_Header2.Text = "Item Name : " & ReportFilters(2) & " , Unit Type : " & ReportFilters(11)
            ElseIf ReportFilters(11) = "Sub" Then
                Lbl_Header2.Text = "Item Name : " & ReportFilters(2) & " , Unit Type : " & ReportFilters(11)
            End If
        ElseIf ReportFilters(0) = "GROUP" Then
            If ReportFilters(11) = "All" Then
                Lbl_Header2.Text = "Item Group Name : " & ReportFilters(1) & " , Unit Type : " & ReportFilters(11)
            ElseIf ReportFilters(11) = "Main" Then
                Lbl_Header2.Text = "Item Group Name : " & ReportFilters(1) & " , Unit Type : " & ReportFilters(11)
            ElseIf ReportFilters(11) = "Alternate" Then
                Lbl_Header2.Text = "Item Group Name : " & ReportFilters(1) & " , Unit Type : " & ReportFilters(11)
            ElseIf ReportFilters(11) = "Sub" Then
                Lbl_Header2.Text = "Item Group Name : " & ReportFilters(1) & " , Unit Type : " & ReportFilters(11)
            End If
        ElseIf ReportFilters(0) = "ALL" Then
            If ReportFilters(11) = "All" Then
                Lbl_Header2.Text = "ALL Items , Unit Type : " & ReportFilters(11)
            ElseIf ReportFilters(11) = "Main" Then
                Lbl_Header2.Text = "ALL Items , Unit Type : " & ReportFilters(11)
            ElseIf ReportFilters(11) = "Alternate" Then
                Lbl_Header2.Text = "ALL Items , Unit Type : " & ReportFilters(11)
            ElseIf ReportFilters(11) = "Sub" Then
                Lbl_Header2.Text = "ALL Items , Unit Type : " & ReportFilters(11)
            End If
        ElseIf ReportFilters(0) = "CATEGORY" Then
            If ReportFilters(11) = "All" Then
                Lbl_Header2.Text = "Category Name : " & ReportFilters(2) & " , Unit Type : " & ReportFilters(11)
            ElseIf ReportFilters(11) = "Main" Then
                Lbl_Header2.Text = "Category Name : " & ReportFilters(2) & " , Unit Type : " & ReportFilters(11)
            ElseIf ReportFilters(11) = "Alternate" Then
                Lbl_Header2.Text = "Category Name : " & ReportFilters(2) & " , Unit Type : " & ReportFilters(11)
            ElseIf ReportFilters(11) = "Sub" Then
                Lbl_Header2.Text = "Category Name : " & ReportFilters(2) & " , Unit Type : " & ReportFilters(11)
            End If
        End If

        ' Material center header: ONE shows the name from index 5 and GROUP the group name from
        ' index 4. SELECTED sets no text.
        If ReportFilters(3) = "ONE" Then
            Lbl_Header4.Text = "Material Center : " & ReportFilters(5)
        ElseIf ReportFilters(3) = "GROUP" Then
            Lbl_Header4.Text = "Material Center Group : " & ReportFilters(4)
        ElseIf ReportFilters(3) = "ALL" Then
            Lbl_Header4.Text = "Material Center : " & "ALL"
        End If

        ' The date format follows the company setting. When it matches ADDatePos the dates go
        ' through ad_date, otherwise they are shown as day-month-year with dashes.
        If AppGlobals.Comp_CompanyDateType = ADDatePos Then
            Lbl_Header3.Text = "From : " & ad_date(CDate(ReportFilters(9))) & " To : " & ad_date(CDate(ReportFilters(10)))
        Else
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(9)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(10)), "dd-MM-yyyy")
        End If
        ' The bin header is written only when bins are enabled, which matches the bin conditions
        ' added to the query further down.
        If InventorySettings.EnableBin = True Then
            If ReportFilters(6) = "ONE" Then
                Lbl_Header5.Text = "Bin Name : " & ReportFilters(8)
            ElseIf ReportFilters(6) = "Under MC" Then
                Lbl_Header5.Text = "Bin Under MC : " & ReportFilters(7)
            ElseIf ReportFilters(6) = "ALL" Then
                Lbl_Header5.Text = "ALL Bin"
            End If
        End If
        ' Called after all columns exist, so the grid setting for this report key is applied to
        ' the final column set.
        ListGridSetting("MRPDetailed", MastList)
        ' New String(44) gives 45 slots, indexes 0 to 44. Only the first 20 are blanked each row.
        ' Every later slot the loop reaches is written on every path, so no value carries over
        ' from the previous row.
        Dim Vals() As String = New String(44) {}
        ' ListLine is recreated for every record, so each row receives its own item object built
        ' from the current Vals contents.
        Dim ListLine As ListViewItem
        ' Incr holds the itemcode of the previous record and decides whether the item name is
        ' repeated. It starts at -1 so the first record always takes the name branch, unless an
        ' itemcode is -1.
        Dim Incr As Long
        Dim rs As ADODB.Recordset


        ' The statement groups itemmrpwisedetails rows by item and MRP. Each computed column is a
        ' correlated subquery over the same table aliased imrp and tied back to the outer group's
        ' keys, so each aggregate is worked out per group rather than per row.
        Adsql = " SELECT rectype,itemcode  "
        If GotAdditionalFld = True Then
            Adsql += ", bcn"
        End If
        '*****************
        'For opening
        '*****************
        Adsql = Adsql & " ,(select sum(v3) from itemmrpwisedetails as imrp where imrp.vchcode=0 and imrp." & conditionstr1
        ' Every subquery also drops vouchers that have a tran2 row with adjrectype 25 or 8 and
        ' vchtype 9 or 2. The same exclusion is repeated in each subquery so all sums are taken
        ' over the same voucher set.
        Adsql = Adsql & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & CStr(25) & "," & CStr(8) & ") and t.vchtype in(" & CStr(9) & "," & CStr(2) & "))"
        ' The match keys are item and MRP, plus any enabled sale-price fields and barcode. They
        ' must stay identical to the GROUP BY keys, or a subquery would sum across groups that the
        ' outer query keeps apart.
        Adsql = Adsql & " and imrp.itemcode=itemmrpwisedetails.itemcode and imrp.mrp=itemmrpwisedetails.mrp "
        If SalePriceFld1 = True Then
            Adsql = Adsql & " and imrp.saleprice1=itemmrpwisedetails.saleprice1 "
        End If
        If SalePriceFld2 = True Then
            Adsql = Adsql & " and imrp.saleprice2=itemmrpwisedetails.saleprice2 "
        End If
        If SalePriceFld3 = True Then
            Adsql = Adsql & " and imrp.saleprice3=itemmrpwisedetails.saleprice3 "
        End If
        If GotAdditionalFld = True Then
            Adsql = Adsql & "   and  imrp.bcn=itemmrpwisedetails.bcn "
        End If
        ' opnamt sums v3 over rows with vchcode 0 inside the date window. The same vchcode 0 test
        ' is used for the opening quantities below.
        Adsql = Adsql & " and imrp.dated>=" & ConvDateToDBType3(CDate(ReportFilters(9)), 0, False) & " and imrp.dated<=" & ConvDateToDBType3(CDate(ReportFilters(10)), 0, False) & " ) as opnamt"
        '*****************
        'For closing
        '*****************
        Adsql = Adsql & " ,(select sum(v3) from itemmrpwisedetails as imrp where imrp." & conditionstr1
        ' The closing subquery has no vchcode condition, so clamt covers both the vchcode 0 rows
        ' and the voucher rows in the window.
        Adsql = Adsql & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & CStr(25) & "," & CStr(8) & ") and t.vchtype in(" & CStr(9) & "," & CStr(2) & "))"
        Adsql = Adsql & " and imrp.itemcode=itemmrpwisedetails.itemcode and imrp.mrp=itemmrpwisedetails.mrp "
        If SalePriceFld1 = True Then
            Adsql = Adsql & " and imrp.saleprice1=itemmrpwisedetails.saleprice1 "
        End If
        If SalePriceFld2 = True Then
            Adsql = Adsql & " and imrp.saleprice2=itemmrpwisedetails.saleprice2 "
        End If
        If SalePriceFld3 = True Then
            Adsql = Adsql & " and imrp.saleprice3=itemmrpwisedetails.saleprice3 "
        End If
        If GotAdditionalFld = True Then
            Adsql = Adsql & "   and  imrp.bcn=itemmrpwisedetails.bcn "
        End If
        ' Like the other subqueries, clamt matches only on item, MRP, the optional keys and the
        ' dates. The material center and bin conditions further down limit which groups appear,
        ' not what these sums include.
        Adsql = Adsql & "  and imrp.dated>=" & ConvDateToDBType3(CDate(ReportFilters(9)), 0, False) & " and imrp.dated<=" & ConvDateToDBType3(CDate(ReportFilters(10)), 0, False) & "  )as clamt "
        ' The main-unit fields are added only when the main flag is set. The loop reads mpqty,
        ' msqty, munit, mopqty and mclqty under the same flag, so adding a field here without the
        ' matching flag check would fail on lookup.
        If MainUnit = True Then
            ' Inward quantity: voucher rows (vchcode not 0) with a positive mainqty.
            Adsql = Adsql & " ,(select sum(mainqty) from itemmrpwisedetails as imrp where imrp.vchcode<>0 and imrp.mainqty>0  and imrp." & conditionstr1
            Adsql = Adsql & "  and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & CStr(25) & "," & CStr(8) & ") and t.vchtype in(" & CStr(9) & "," & CStr(2) & "))"
            Adsql = Adsql & "   and imrp.itemcode=itemmrpwisedetails.itemcode and imrp.mrp=itemmrpwisedetails.mrp"
            If SalePriceFld1 = True Then
                Adsql = Adsql & " and imrp.saleprice1=itemmrpwisedetails.saleprice1 "
            End If
            If SalePriceFld2 = True Then
                Adsql = Adsql & " and imrp.saleprice2=itemmrpwisedetails.saleprice2 "
            End If
            If SalePriceFld3 = True Then
                Adsql = Adsql & " and imrp.saleprice3=itemmrpwisedetails.saleprice3 "
            End If
            If GotAdditionalFld = True Then
                Adsql = Adsql & "   and  imrp.bcn=itemmrpwisedetails.bcn "
            End If
            Adsql = Adsql & "  and imrp.dated>=" & ConvDateToDBType3(CDate(ReportFilters(9)), 0, False) & " and imrp.dated<=" & ConvDateToDBType3(CDate(ReportFilters(10)), 0, False) & " )as mpqty"
            ' Outward quantity: voucher rows with a negative mainqty. The sum is negative and the
            ' loop flips its sign for display.
            Adsql = Adsql & " ,(select sum(mainqty) from itemmrpwisedetails as imrp where imrp.vchcode<>0 and imrp.mainqty<0 and imrp." & conditionstr1
            Adsql = Adsql & "  and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & CStr(25) & "," & CStr(8) & ") and t.vchtype in(" & CStr(9) & "," & CStr(2) & "))"
            Adsql = Adsql & "  and imrp.itemcode=itemmrpwisedetails.itemcode and imrp.mrp=itemmrpwisedetails.mrp "
            If SalePriceFld1 = True Then
                Adsql = Adsql & " and imrp.saleprice1=itemmrpwisedetails.saleprice1 "
            End If
            If SalePriceFld2 = True Then
                Adsql = Adsql & " and imrp.saleprice2=itemmrpwisedetails.saleprice2 "
            End If
            If SalePriceFld3 = True Then
                Adsql = Adsql & " and imrp.saleprice3=itemmrpwisedetails.saleprice3 "
            End If
            If GotAdditionalFld = True Then
                Adsql = Adsql & "   and  imrp.bcn=itemmrpwisedetails.bcn "
            End If
            Adsql = Adsql & "  and imrp.dated>=" & ConvDateToDBType3(CDate(ReportFilters(9)), 0, False) & " and imrp.dated<=" & ConvDateToDBType3(CDate(ReportFilters(10)), 0, False) & " )as msqty "
            ' The unit name is found by taking the item's master row, reading its v1 code and
            ' looking that code up in master1 again. The alternate and sub names do the same with
            ' v4 and v8.
            Adsql = Adsql & " ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=itemmrpwisedetails.itemcode))as munit "
            ' Opening main quantity uses the same vchcode 0 test as opnamt, so the opening price
            ' is an amount and a quantity from the same rows.
            Adsql = Adsql & " ,(select sum(mainqty) from itemmrpwisedetails as imrp where imrp.vchcode=0 and imrp." & conditionstr1
            Adsql = Adsql & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & CStr(25) & "," & CStr(8) & ") and t.vchtype in(" & CStr(9) & "," & CStr(2) & "))"
            Adsql = Adsql & " and imrp.itemcode=itemmrpwisedetails.itemcode and imrp.mrp=itemmrpwisedetails.mrp "
            If SalePriceFld1 = True Then
                Adsql = Adsql & " and imrp.saleprice1=itemmrpwisedetails.saleprice1 "
            End If
            If SalePriceFld2 = True Then
                Adsql = Adsql & " and imrp.saleprice2=itemmrpwisedetails.saleprice2 "
            End If
            If SalePriceFld3 = True Then
                Adsql = Adsql & " and imrp.saleprice3=itemmrpwisedetails.saleprice3 "
            End If
            If GotAdditionalFld = True Then
                Adsql = Adsql & "   and  imrp.bcn=itemmrpwisedetails.bcn "
            End If
            Adsql = Adsql & "   and imrp.dated>=" & ConvDateToDBType3(CDate(ReportFilters(9)), 0, False) & " and imrp.dated<=" & ConvDateToDBType3(CDate(ReportFilters(10)), 0, False) & " ) as mopqty"
            ' mclqty has no vchcode condition, matching clamt, so the closing price in the loop
            ' divides the two like-for-like sums.
            Adsql = Adsql & " ,(select sum(mainqty) from itemmrpwisedetails as imrp where imrp." & conditionstr1
            Adsql = Adsql & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & CStr(25) & "," & CStr(8) & ") and t.vchtype in(" & CStr(9) & "," & CStr(2) & "))"
            Adsql = Adsql & " and imrp.itemcode=itemmrpwisedetails.itemcode and imrp.mrp=itemmrpwisedetails.mrp "
            If SalePriceFld1 = True Then
                Adsql = Adsql & " and imrp.saleprice1=itemmrpwisedetails.saleprice1 "
            End If
            If SalePriceFld2 = True Then
                Adsql = Adsql & " and imrp.saleprice2=itemmrpwisedetails.saleprice2 "
            End If
            If SalePriceFld3 = True Then
                Adsql = Adsql & " and imrp.saleprice3=itemmrpwisedetails.saleprice3 "
            End If
            If GotAdditionalFld = True Then
                Adsql = Adsql & "   and  imrp.bcn=itemmrpwisedetails.bcn "
            End If
            Adsql = Adsql & "  and imrp.dated>=" & ConvDateToDBType3(CDate(ReportFilters(9)), 0, False) & " and imrp.dated<=" & ConvDateToDBType3(CDate(ReportFilters(10)), 0, False) & " ) as mclqty"
        End If
        If AltUnit = True Then
            ' Alternate in and out are split by the sign of mainqty, not of AltQty, so a row is
            ' classed as in or out the same way for every unit.
            Adsql = Adsql & " ,(select sum(AltQty) from itemmrpwisedetails as imrp where imrp.vchcode<>0 and imrp.mainqty>0 and imrp." & conditionstr1
            Adsql = Adsql & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & CStr(25) & "," & CStr(8) & ") and t.vchtype in(" & CStr(9) & "," & CStr(2) & "))"
            Adsql = Adsql & " and imrp.itemcode=itemmrpwisedetails.itemcode and imrp.mrp=itemmrpwisedetails.mrp "
            If SalePriceFld1 = True Then
                Adsql = Adsql & " and imrp.saleprice1=itemmrpwisedetails.saleprice1 "
            End If
            If SalePriceFld2 = True Then
                Adsql = Adsql & " and imrp.saleprice2=itemmrpwisedetails.saleprice2 "
            End If
            If SalePriceFld3 = True Then
                Adsql = Adsql & " and imrp.saleprice3=itemmrpwisedetails.saleprice3 "
            End If
            If GotAdditionalFld = True Then
                Adsql = Adsql & "   and  imrp.bcn=itemmrpwisedetails.bcn "
            End If
            Adsql = Adsql & " and imrp.dated>=" & ConvDateToDBType3(CDate(ReportFilters(9)), 0, False) & " and imrp.dated<=" & ConvDateToDBType3(CDate(ReportFilters(10)), 0, False) & " )as apqty"
            Adsql = Adsql & " ,(select sum(AltQty) from itemmrpwisedetails as imrp where imrp.vchcode<>0 and imrp.mainqty<0 and imrp." & conditionstr1
            Adsql = Adsql & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & CStr(25) & "," & CStr(8) & ") and t.vchtype in(" & CStr(9) & "," & CStr(2) & "))"
            Adsql = Adsql & "  and imrp.itemcode=itemmrpwisedetails.itemcode and imrp.mrp=itemmrpwisedetails.mrp "
            If SalePriceFld1 = True Then
                Adsql = Adsql & " and imrp.saleprice1=itemmrpwisedetails.saleprice1 "
            End If
            If SalePriceFld2 = True Then
                Adsql = Adsql & " and imrp.saleprice2=itemmrpwisedetails.saleprice2 "
            End If
            If SalePriceFld3 = True Then
                Adsql = Adsql & " and imrp.saleprice3=itemmrpwisedetails.saleprice3 "
            End If
            If GotAdditionalFld = True Then
                Adsql = Adsql & "   and  imrp.bcn=itemmrpwisedetails.bcn "
            End If
            Adsql = Adsql & " and imrp.dated>=" & ConvDateToDBType3(CDate(ReportFilters(9)), 0, False) & " and imrp.dated<=" & ConvDateToDBType3(CDate(ReportFilters(10)), 0, False) & " )as asqty"
            Adsql = Adsql & " ,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=itemmrpwisedetails.itemcode))as aunit "
            Adsql = Adsql & " ,(select sum(AltQty) from itemmrpwisedetails as imrp where imrp.vchcode=0 and imrp." & conditionstr1
            Adsql = Adsql & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & CStr(25) & "," & CStr(8) & ") and t.vchtype in(" & CStr(9) & "," & CStr(2) & "))"
            Adsql = Adsql & " and imrp.itemcode=itemmrpwisedetails.itemcode and imrp.mrp=itemmrpwisedetails.mrp "
            If SalePriceFld1 = True Then
                Adsql = Adsql & " and imrp.saleprice1=itemmrpwisedetails.saleprice1 "
            End If
            If SalePriceFld2 = True Then
                Adsql = Adsql & " and imrp.saleprice2=itemmrpwisedetails.saleprice2 "
            End If
            If SalePriceFld3 = True Then
                Adsql = Adsql & " and imrp.saleprice3=itemmrpwisedetails.saleprice3 "
            End If
            If GotAdditionalFld = True Then
                Adsql = Adsql & "   and  imrp.bcn=itemmrpwisedetails.bcn "
            End If
            Adsql = Adsql & " and imrp.dated>=" & ConvDateToDBType3(CDate(ReportFilters(9)), 0, False) & " and imrp.dated<=" & ConvDateToDBType3(CDate(ReportFilters(10)), 0, False) & " ) as aopqty"
            Adsql = Adsql & " ,(select sum(AltQty) from itemmrpwisedetails as imrp where imrp." & conditionstr1
            Adsql = Adsql & " and  imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & CStr(25) & "," & CStr(8) & ") and t.vchtype in(" & CStr(9) & "," & CStr(2) & "))"
            Adsql = Adsql & " and imrp.itemcode=itemmrpwisedetails.itemcode and imrp.mrp=itemmrpwisedetails.mrp "
            If SalePriceFld1 = True Then
                Adsql = Adsql & " and imrp.saleprice1=itemmrpwisedetails.saleprice1 "
            End If
            If SalePriceFld2 = True Then
                Adsql = Adsql & " and imrp.saleprice2=itemmrpwisedetails.saleprice2 "
            End If
            If SalePriceFld3 = True Then
                Adsql = Adsql & " and imrp.saleprice3=itemmrpwisedetails.saleprice3 "
            End If
            If GotAdditionalFld = True Then
                Adsql = Adsql & "   and  imrp.bcn=itemmrpwisedetails.bcn "
            End If
            Adsql = Adsql & "  and imrp.dated>=" & ConvDateToDBType3(CDate(ReportFilters(9)), 0, False) & " and imrp.dated<=" & ConvDateToDBType3(CDate(ReportFilters(10)), 0, False) & " ) as aclqty"
        End If
        If SubUnit = True Then
            ' Sub-unit sums follow the alternate pattern with SubQty, and are also split by the
            ' sign of mainqty.
            Adsql = Adsql & " ,(select sum(SubQty) from itemmrpwisedetails as imrp where imrp.vchcode<>0 and imrp.mainqty>0 and imrp." & conditionstr1
            Adsql = Adsql & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & CStr(25) & "," & CStr(8) & ") and t.vchtype in(" & CStr(9) & "," & CStr(2) & "))"
            Adsql = Adsql & " and imrp.itemcode=itemmrpwisedetails.itemcode and imrp.mrp=itemmrpwisedetails.mrp "
            If SalePriceFld1 = True Then
                Adsql = Adsql & " and imrp.saleprice1=itemmrpwisedetails.saleprice1 "
            End If
            If SalePriceFld2 = True Then
                Adsql = Adsql & " and imrp.saleprice2=itemmrpwisedetails.saleprice2 "
            End If
            If SalePriceFld3 = True Then
                Adsql = Adsql & " and imrp.saleprice3=itemmrpwisedetails.saleprice3 "
            End If
            If GotAdditionalFld = True Then
                Adsql = Adsql & "   and  imrp.bcn=itemmrpwisedetails.bcn "
            End If
            Adsql = Adsql & "  and imrp.dated>=" & ConvDateToDBType3(CDate(ReportFilters(9)), 0, False) & " and imrp.dated<=" & ConvDateToDBType3(CDate(ReportFilters(10)), 0, False) & " )as spqty"
            Adsql = Adsql & " ,(select sum(SubQty) from itemmrpwisedetails as imrp where imrp.vchcode<>0 and imrp.mainqty<0 and imrp." & conditionstr1
            Adsql = Adsql & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & CStr(25) & "," & CStr(8) & ") and t.vchtype in(" & CStr(9) & "," & CStr(2) & "))"
            Adsql = Adsql & " and imrp.itemcode=itemmrpwisedetails.itemcode and imrp.mrp=itemmrpwisedetails.mrp "
            If SalePriceFld1 = True Then
                Adsql = Adsql & " and imrp.saleprice1=itemmrpwisedetails.saleprice1 "
            End If
            If SalePriceFld2 = True Then
                Adsql = Adsql & " and imrp.saleprice2=itemmrpwisedetails.saleprice2 "
            End If
            If SalePriceFld3 = True Then
                Adsql = Adsql & " and imrp.saleprice3=itemmrpwisedetails.saleprice3 "
            End If
            If GotAdditionalFld = True Then
                Adsql = Adsql & "   and  imrp.bcn=itemmrpwisedetails.bcn "
            End If
            Adsql = Adsql & "  and imrp.dated>=" & ConvDateToDBType3(CDate(ReportFilters(9)), 0, False) & " and imrp.dated<=" & ConvDateToDBType3(CDate(ReportFilters(10)), 0, False) & " )as ssqty"
            Adsql = Adsql & " ,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=itemmrpwisedetails.itemcode))as sunit"
            Adsql = Adsql & " ,(select sum(SubQty) from itemmrpwisedetails as imrp where imrp.vchcode=0 and imrp." & conditionstr1
            Adsql = Adsql & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & CStr(25) & "," & CStr(8) & ") and t.vchtype in(" & CStr(9) & "," & CStr(2) & "))"
            Adsql = Adsql & " and imrp.itemcode=itemmrpwisedetails.itemcode and imrp.mrp=itemmrpwisedetails.mrp "
            If SalePriceFld1 = True Then
                Adsql = Adsql & " and imrp.saleprice1=itemmrpwisedetails.saleprice1 "
            End If
            If SalePriceFld2 = True Then
                Adsql = Adsql & " and imrp.saleprice2=itemmrpwisedetails.saleprice2 "
            End If
            If SalePriceFld3 = True Then
                Adsql = Adsql & " and imrp.saleprice3=itemmrpwisedetails.saleprice3 "
            End If
            If GotAdditionalFld = True Then
                Adsql = Adsql & "   and  imrp.bcn=itemmrpwisedetails.bcn "
            End If
            Adsql = Adsql & "   and imrp.dated>=" & ConvDateToDBType3(CDate(ReportFilters(9)), 0, False) & " and imrp.dated<=" & ConvDateToDBType3(CDate(ReportFilters(10)), 0, False) & " ) as sopqty"
            Adsql = Adsql & " ,(select sum(SubQty) from itemmrpwisedetails as imrp where imrp." & conditionstr1
            Adsql = Adsql & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & CStr(25) & "," & CStr(8) & ") and t.vchtype in(" & CStr(9) & "," & CStr(2) & "))"
            Adsql = Adsql & " and imrp.itemcode=itemmrpwisedetails.itemcode and imrp.mrp=itemmrpwisedetails.mrp "
            If SalePriceFld1 = True Then
                Adsql = Adsql & " and imrp.saleprice1=itemmrpwisedetails.saleprice1 "
            End If
            If SalePriceFld2 = True Then
                Adsql = Adsql & " and imrp.saleprice2=itemmrpwisedetails.saleprice2 "
            End If
            If SalePriceFld3 = True Then
                Adsql = Adsql & " and imrp.saleprice3=itemmrpwisedetails.saleprice3 "
            End If
            If GotAdditionalFld = True Then
                Adsql = Adsql & "   and  imrp.bcn=itemmrpwisedetails.bcn "
            End If
            Adsql = Adsql & "  and imrp.dated>=" & ConvDateToDBType3(CDate(ReportFilters(9)), 0, False) & " and imrp.dated<=" & ConvDateToDBType3(CDate(ReportFilters(10)), 0, False) & " ) as sclqty"

        End If

        ' pamt and samt are the v3 amounts for inward and outward voucher rows. They are always
        ' selected, and every unit block reuses them, so each block shows the same amounts with
        ' only the quantity divisor differing.
        Adsql = Adsql & " ,(select sum(v3) from itemmrpwisedetails as imrp where imrp.vchcode<>0 and imrp.mainqty>0 and imrp." & conditionstr1
        Adsql = Adsql & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & CStr(25) & "," & CStr(8) & ") and t.vchtype in(" & CStr(9) & "," & CStr(2) & "))"
        Adsql = Adsql & " and imrp.itemcode=itemmrpwisedetails.itemcode and imrp.mrp=itemmrpwisedetails.mrp "
        If SalePriceFld1 = True Then
            Adsql = Adsql & " and imrp.saleprice1=itemmrpwisedetails.saleprice1 "
        End If
        If SalePriceFld2 = True Then
            Adsql = Adsql & " and imrp.saleprice2=itemmrpwisedetails.saleprice2 "
        End If
        If SalePriceFld3 = True Then
            Adsql = Adsql & " and imrp.saleprice3=itemmrpwisedetails.saleprice3 "
        End If

        If GotAdditionalFld = True Then
            Adsql = Adsql & "   and  imrp.bcn=itemmrpwisedetails.bcn "
        End If
        Adsql = Adsql & "  and imrp.dated>=" & ConvDateToDBType3(CDate(ReportFilters(9)), 0, False) & " and imrp.dated<=" & ConvDateToDBType3(CDate(ReportFilters(10)), 0, False) & " )as pamt"
        Adsql = Adsql & " ,(select sum(v3) from itemmrpwisedetails as imrp where imrp.vchcode<>0 and imrp.mainqty<0 and imrp." & conditionstr1
        Adsql = Adsql & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & CStr(25) & "," & CStr(8) & ") and t.vchtype in(" & CStr(9) & "," & CStr(2) & "))"
        Adsql = Adsql & " and imrp.itemcode=itemmrpwisedetails.itemcode and imrp.mrp=itemmrpwisedetails.mrp "
        If SalePriceFld1 = True Then
            Adsql = Adsql & " and imrp.saleprice1=itemmrpwisedetails.saleprice1 "
        End If
        If SalePriceFld2 = True Then
            Adsql = Adsql & " and imrp.saleprice2=itemmrpwisedetails.saleprice2 "
        End If
        If SalePriceFld3 = True Then
            Adsql = Adsql & " and imrp.saleprice3=itemmrpwisedetails.saleprice3 "
        End If
        If GotAdditionalFld = True Then
            Adsql = Adsql & "   and  imrp.bcn=itemmrpwisedetails.bcn "
        End If
        Adsql = Adsql & "  and imrp.dated>=" & ConvDateToDBType3(CDate(ReportFilters(9)), 0, False) & " and imrp.dated<=" & ConvDateToDBType3(CDate(ReportFilters(10)), 0, False) & " )as samt "
        ' Iname is the item's own master1 name. mrp is a grouping key, so it can be selected
        ' directly.
        Adsql = Adsql & " ,(select name from master1 as m where m.code=itemmrpwisedetails.itemcode)as Iname ,mrp "
        ' The sp1 to sp3 aliases are what the loop reads. They exist only when the matching
        ' sale-price flag is on, and so does the loop's access to them.
        If SalePriceFld1 = True Then
            Adsql = Adsql & " ,saleprice1 as sp1 "
        End If

        If SalePriceFld2 = True Then
            Adsql = Adsql & " ,saleprice2 as sp2 "
        End If

        If SalePriceFld3 = True Then
            Adsql = Adsql & " ,saleprice3 as sp3 "
        End If

        ' The outer filter repeats conditionstr1 unprefixed and also requires srno to be nonzero,
        ' a condition the subqueries do not apply.
        Adsql = Adsql & "  from itemmrpwisedetails where " & conditionstr1 & " and srno <> 0 "


        ' ALL adds no item condition. SELECTED splices AppGlobals.TempSelectedItem straight into
        ' an IN list, so it must already hold a comma-separated list of codes.
        If ReportFilters(0) = "ONE" Then
            ' A single item is matched by name or alias among master1 rows of type 6. Doubling
            ' single quotes keeps a name such as O'Neil inside the string literal.
            Adsql = Adsql & " and  itemcode in (select code from master1 where  mastertype=6  and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "') ) "
        ElseIf ReportFilters(0) = "GROUP" Then
            ' The trailing -1 closes the list returned by GetItemSubGroups. For the SQL to parse,
            ' that text must be empty or end in a separator. An empty result becomes parentgrp in
            ' (-1).
            Adsql = Adsql & "  and itemcode in (select code from master1 where mastertype=6 and parentgrp in (" & GetItemSubGroups(CStr(ReportFilters(1))) & "-1 )) "
        ElseIf ReportFilters(0) = "ALL" Then
        ElseIf ReportFilters(0) = "SELECTED" Then
            Adsql = Adsql & "  and itemcode in (" & AppGlobals.TempSelectedItem & ") "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            ' The category name is turned into a code with MasterName2Code and type 121, and items
            ' are taken from mastercategory rows with that code.
            Adsql = Adsql & " and itemcode in (select mastercode from mastercategory where " & _
                               " catecode = " & CStr(MasterData.MasterName2Code(CStr(ReportFilters(2)), 121, 0)) & ")"
        End If

        ' Bin conditions apply only when bins are enabled. "Under MC" filters on mastercode1 using
        ' the name in index 7, and ONE filters on Bincode using the name in index 8. Both can
        ' combine with the material center condition below through AND.
        If InventorySettings.EnableBin = True Then
            If ReportFilters(6) = "ALL" Then
            ElseIf ReportFilters(6) = "Under MC" Then
                Adsql = Adsql & " and mastercode1 = " & CStr(MasterData.MasterName2Code(CStr(ReportFilters(7)), 11, 0)) & " "
            ElseIf ReportFilters(6) = "ONE" Then
                Adsql = Adsql & " and Bincode = " & CStr(MasterData.MasterName2Code(CStr(ReportFilters(8)), 130, 0)) & " "
            End If
        End If

        ' The material center conditions mirror the item ones, using master1 type 11,
        ' GetMCSubGroups with the same -1 list closer, and AppGlobals.TempSelectedMC for SELECTED.
        If ReportFilters(3) = "ONE" Then
            Adsql = Adsql & " and  mastercode1 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(ReportFilters(5)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(5)), "'", "''") & "') ) "
        ElseIf ReportFilters(3) = "GROUP" Then
            Adsql = Adsql & "  and mastercode1 in (select code from master1 where mastertype=11 and parentgrp in (" & GetMCSubGroups(CStr(ReportFilters(4))) & "-1 )) "
        ElseIf ReportFilters(3) = "ALL" Then
        ElseIf ReportFilters(3) = "SELECTED" Then
            Adsql = Adsql & "  and mastercode1 in (" & AppGlobals.TempSelectedMC & ") "
        End If

        ' The outer date window matches the one in every subquery. A group with no rows in the
        ' window does not appear even if the subqueries would return values.
        Adsql = Adsql & "  and dated>=" & ConvDateToDBType3(CDate(ReportFilters(9)), 0, False) & " and dated<=" & ConvDateToDBType3(CDate(ReportFilters(10)), 0, False)
        ' Because rectype is also grouped, one item and MRP pair gives one result row for each
        ' rectype value present. Optional keys are appended in the same order as the subquery
        ' match keys.
        Adsql = Adsql & " group by itemcode,rectype,mrp "
        If GotAdditionalFld = True Then
            Adsql = Adsql & ", bcn"
        End If
        If SalePriceFld1 = True Then
            Adsql = Adsql & " ,saleprice1 "
        End If
        If SalePriceFld2 = True Then
            Adsql = Adsql & " ,saleprice2 "
        End If
        If SalePriceFld3 = True Then
            Adsql = Adsql & " ,saleprice3 "
        End If
        cnt = 0
        Incr = -1
        rs = New ADODB.Recordset

        ' The Recordset created on the line above is replaced by the one RunSqlQueryReturn
        ' returns.
        rs = QueryExecutor.RunSqlQueryReturn(Adsql, 1)
        ' rptCnt starts at 1, so the bar reaches 100 on the last record. With 4 records the values
        ' are 25, 50, 75 and 100.
        rptCnt = 1
        Dim clqty, mclqty, aclqty, sclqty As Double
        ' The loop ends at EOF or as soon as the abort flag is seen. The flag is left True at the
        ' end of this method, so it must be cleared before the next call or no rows are written.
        While Not rs.EOF
            If AppGlobals.reportAbort = True Then Exit While
            PrgressBar.Value = ((rptCnt / rs.RecordCount) * 100)
            rptCnt = rptCnt + 1
            Vals(0) = ""
            Vals(1) = ""
            Vals(2) = ""
            Vals(3) = ""
            Vals(4) = ""
            Vals(5) = ""
            Vals(6) = ""
            Vals(7) = ""
            Vals(8) = ""
            Vals(9) = ""
            Vals(10) = ""
            Vals(11) = ""
            Vals(12) = ""
            Vals(13) = ""
            Vals(14) = ""
            Vals(15) = ""
            Vals(16) = ""
            Vals(17) = ""
            Vals(18) = ""
            Vals(19) = ""
            ' The cursor restarts at column 0 for each record. The closing values are reset so a
            ' NULL in this record shows as 0 rather than the previous record's figure.
            cnt = 0
            clqty = 0
            mclqty = 0
            aclqty = 0
            sclqty = 0
            If IsDBNull(rs.Fields("clamt").Value) = False Then
                clqty = rs.Fields("clamt").Value  'gross closing amount
            End If
            If MainUnit = True Then
                If IsDBNull(rs.Fields("mclqty").Value) = False Then
                    mclqty = rs.Fields("mclqty").Value
                End If
            End If
            If AltUnit = True Then
                If IsDBNull(rs.Fields("aclqty").Value) = False Then
                    aclqty = rs.Fields("aclqty").Value
                End If
            End If
            If SubUnit = True Then
                If IsDBNull(rs.Fields("sclqty").Value) = False Then
                    sclqty = rs.Fields("sclqty").Value
                End If
            End If

            ' The name is written only when the itemcode changes from the previous record, so
            ' consecutive records of one item show it once. A NULL name leaves the slot blank but
            ' still uses up the column.
            If Incr <> rs.Fields("itemcode").Value Then
                If IsDBNull(rs.Fields("Iname").Value) = False Then
                    Vals(cnt) = rs.Fields("Iname").Value
                End If
                cnt = cnt + 1
            Else
                Vals(cnt) = ""
                cnt = cnt + 1
            End If
            ' Incr is updated after the comparison so the next record is compared against this
            ' one.
            Incr = rs.Fields("itemcode").Value
            ' Each active unit gets one name slot. The cursor advances even when the name is NULL,
            ' which keeps later values under their headers.
            If MainUnit = True Then
                If IsDBNull(rs.Fields("munit").Value) = False Then
                    Vals(cnt) = rs.Fields("munit").Value
                End If
                cnt = cnt + 1
            End If
            If AltUnit = True Then
                If IsDBNull(rs.Fields("aunit").Value) = False Then
                    Vals(cnt) = rs.Fields("aunit").Value
                End If
                cnt = cnt + 1
            End If
            If SubUnit = True Then
                If IsDBNull(rs.Fields("sunit").Value) = False Then
                    Vals(cnt) = rs.Fields("sunit").Value
                End If
                cnt = cnt + 1
            End If
            ' MRP is always written with two decimals. A NULL leaves the slot blank, but the
            ' cursor still moves past it.
            If IsDBNull(rs.Fields("mrp").Value) = False Then
                Vals(cnt) = FormatNumber(rs.Fields("mrp").Value, 2)
            End If
            cnt = cnt + 1
            ' Sale-price and barcode slots follow the same rule as the unit names: written if
            ' present, skipped but counted if NULL, and only when the column was created.
            If SalePriceFld1 = True Then
                If IsDBNull(rs.Fields("sp1").Value) = False Then
                    Vals(cnt) = FormatNumber(rs.Fields("sp1").Value, 2)
                End If
                cnt = cnt + 1
            End If

            If SalePriceFld2 = True Then
                If IsDBNull(rs.Fields("sp2").Value) = False Then
                    Vals(cnt) = FormatNumber(rs.Fields("sp2").Value, 2)
                End If
                cnt = cnt + 1
            End If

            If SalePriceFld3 = True Then
                If IsDBNull(rs.Fields("sp3").Value) = False Then
                    Vals(cnt) = FormatNumber(rs.Fields("sp3").Value, 2)
                End If
                cnt = cnt + 1
            End If

            If GotAdditionalFld = True Then
                If IsDBNull(rs.Fields("bcn").Value) = False Then
                    Vals(cnt) = rs.Fields("bcn").Value
                End If
                cnt = cnt + 1
            End If

            ' The main block writes its quantities, and when switched on its prices and amounts,
            ' in the exact order of the main column headers. Every branch, including the NULL
            ' ones, advances cnt by the same count so the following blocks stay aligned.
            If MainUnit = True Then
                If IsDBNull(rs.Fields("mopqty").Value) Then
                    Vals(cnt) = ""
                    cnt = cnt + 1
                Else
                    Vals(cnt) = FormatNumber(rs.Fields("mopqty").Value, 2)
                    ' Footer slots hold formatted text. A blank slot is first set to 0, then the
                    ' value is added and the result reformatted to two decimals. For example,
                    ' "12.50" plus 3 becomes "15.50".
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                        Throw_Total_Footer(cnt) = 0
                    End If
                    Throw_Total_Footer(cnt) = FormatNumber(CDbl(Throw_Total_Footer(cnt)) + CDbl(rs.Fields("mopqty").Value), 2)
                    cnt = cnt + 1
                End If

                ' When opnamt is NULL, only the optional price and amount slots are left blank.
                ' The opening quantity slot was already handled above.
                If IsDBNull(rs.Fields("opnamt").Value) Then
                    If ReportFilters(12) = "Y" Then
                        If ReportFilters(13) = "Y" Then
                            Vals(cnt) = ""
                            cnt = cnt + 1
                        End If
                        Vals(cnt) = ""
                        cnt = cnt + 1
                    End If
                Else
                    If ReportFilters(12) = "Y" Then
                        If ReportFilters(13) = "Y" Then
                            ' The opening price is opnamt divided by mopqty. For 500 over 20 that
                            ' is 25.00.
                            Vals(cnt) = FormatNumber(rs.Fields("opnamt").Value / rs.Fields("mopqty").Value, 2)
                            cnt = cnt + 1
                        End If
                        ' The opening amount is shown and totalled as a magnitude. A positive sum
                        ' is used as is, and zero or a negative sum is multiplied by -1, so -500
                        ' is shown and added to the footer as 500.00.
                        If rs.Fields("opnamt").Value > 0 Then
                            Vals(cnt) = FormatNumber(rs.Fields("opnamt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                Throw_Total_Footer(cnt) = 0
                            End If
                            Throw_Total_Footer(cnt) = FormatNumber(CDbl(Throw_Total_Footer(cnt)) + CDbl(rs.Fields("opnamt").Value), 2)
                            cnt = cnt + 1
                        Else
                            Vals(cnt) = FormatNumber(rs.Fields("opnamt").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                Throw_Total_Footer(cnt) = 0
                            End If
                            Throw_Total_Footer(cnt) = FormatNumber(CDbl(Throw_Total_Footer(cnt)) + CDbl(rs.Fields("opnamt").Value * -1), 2)
                            cnt = cnt + 1
                        End If
                    End If
                End If

                ' A non-NULL inward quantity fills the quantity, optional average price and
                ' amount. A NULL fills blanks for exactly the same number of columns.
                If IsDBNull(rs.Fields("mpqty").Value) = False Then
                    Vals(cnt) = FormatNumber(rs.Fields("mpqty").Value, 2)
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                        Throw_Total_Footer(cnt) = 0
                    End If
                    Throw_Total_Footer(cnt) = FormatNumber(CDbl(Throw_Total_Footer(cnt)) + CDbl(rs.Fields("mpqty").Value), 2)
                    cnt = cnt + 1
                    If ReportFilters(12) = "Y" Then
                        If ReportFilters(13) = "Y" Then
                            ' The average inward price is pamt divided by the inward quantity for
                            ' this unit. With pamt 1000 it is 10.00 for a main quantity of 100 and
                            ' 100.00 for an alternate quantity of 10.
                            Vals(cnt) = FormatNumber(rs.Fields("pamt").Value / rs.Fields("mpqty").Value, 2)
                            cnt = cnt + 1
                        End If
                        Vals(cnt) = FormatNumber(rs.Fields("pamt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                            Throw_Total_Footer(cnt) = 0
                        End If
                        Throw_Total_Footer(cnt) = FormatNumber(CDbl(Throw_Total_Footer(cnt)) + CDbl(rs.Fields("pamt").Value), 2)
                        cnt = cnt + 1
                    End If
                Else
                    Vals(cnt) = ""
                    cnt = cnt + 1
                    If ReportFilters(12) = "Y" Then
                        If ReportFilters(13) = "Y" Then
                            Vals(cnt) = ""
                            cnt = cnt + 1
                        End If
                        Vals(cnt) = ""
                        cnt = cnt + 1
                    End If
                End If

                ' Outward sums are negative by construction, so the quantity and amount are
                ' multiplied by -1. An msqty of -12 is shown and totalled as 12.00.
                If IsDBNull(rs.Fields("msqty").Value) = False Then
                    Vals(cnt) = FormatNumber(rs.Fields("msqty").Value * -1, 2)
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                        Throw_Total_Footer(cnt) = 0
                    End If
                    Throw_Total_Footer(cnt) = FormatNumber(CDbl(Throw_Total_Footer(cnt)) + CDbl(rs.Fields("msqty").Value * -1), 2)
                    cnt = cnt + 1
                    If ReportFilters(12) = "Y" Then
                        If ReportFilters(13) = "Y" Then
                            ' The outward price is the ratio of samt to msqty with its sign
                            ' flipped.
                            Vals(cnt) = FormatNumber((rs.Fields("samt").Value / rs.Fields("msqty").Value) * -1, 2)
                            cnt = cnt + 1
                        End If
                        Vals(cnt) = FormatNumber(rs.Fields("samt").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                            Throw_Total_Footer(cnt) = 0
                        End If
                        Throw_Total_Footer(cnt) = FormatNumber(CDbl(Throw_Total_Footer(cnt)) + CDbl(rs.Fields("samt").Value * -1), 2)
                        cnt = cnt + 1
                    End If
                Else
                    Vals(cnt) = ""
                    cnt = cnt + 1
                    If ReportFilters(12) = "Y" Then
                        If ReportFilters(13) = "Y" Then
                            Vals(cnt) = ""
                            cnt = cnt + 1
                        End If
                        Vals(cnt) = ""
                        cnt = cnt + 1
                    End If
                End If
                ' The closing quantity is always written and added to the footer, as 0.00 when the
                ' sum was NULL. The closing price and amount are written to the row only.
                Vals(cnt) = FormatNumber(mclqty, 2)

                If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0

                Throw_Total_Footer(cnt) = FormatNumber(CDbl(Throw_Total_Footer(cnt)) + mclqty, 2)
                cnt = cnt + 1
                ' clqty holds the closing amount and is shared by all unit blocks. A zero closing
                ' quantity clears it here, and it is not restored, so any later block in the same
                ' record also shows a 0.00 closing amount.
                If mclqty = 0 Then clqty = 0
                If ReportFilters(12) = "Y" Then
                    If ReportFilters(13) = "Y" Then
                        ' The closing price is the closing amount over the closing quantity. An
                        ' amount of 900 over 30 gives 30.00.
                        Vals(cnt) = FormatNumber(clqty / mclqty, 2)
                        cnt = cnt + 1
                    End If
                    Vals(cnt) = FormatNumber(clqty, 2)
                    cnt = cnt + 1
                End If
            End If

            ' The alternate block repeats the main block with aopqty, apqty, asqty and aclqty, but
            ' divides the shared opnamt, pamt and samt amounts.
            If AltUnit = True Then
                If IsDBNull(rs.Fields("aopqty").Value) Then
                    Vals(cnt) = ""
                    cnt = cnt + 1
                Else
                    Vals(cnt) = FormatNumber(rs.Fields("aopqty").Value, 2)
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                        Throw_Total_Footer(cnt) = 0
                    End If
                    Throw_Total_Footer(cnt) = FormatNumber(CDbl(Throw_Total_Footer(cnt)) + CDbl(rs.Fields("aopqty").Value), 2)
                    cnt = cnt + 1
                End If

                ' Unlike the main block, the alternate opening amount is shown and totalled with
                ' its sign unchanged.
                If IsDBNull(rs.Fields("opnamt").Value) Then
                    If ReportFilters(12) = "Y" Then
                        If ReportFilters(13) = "Y" Then
                            Vals(cnt) = ""
                            cnt = cnt + 1
                        End If
                        Vals(cnt) = ""
                        cnt = cnt + 1
                    End If
                Else
                    If ReportFilters(12) = "Y" Then
                        If ReportFilters(13) = "Y" Then
                            Vals(cnt) = FormatNumber(rs.Fields("opnamt").Value / rs.Fields("aopqty").Value, 2)
                            cnt = cnt + 1
                        End If
                        Vals(cnt) = FormatNumber(rs.Fields("opnamt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                            Throw_Total_Footer(cnt) = 0
                        End If
                        Throw_Total_Footer(cnt) = FormatNumber(CDbl(Throw_Total_Footer(cnt)) + CDbl(rs.Fields("opnamt").Value), 2)
                        cnt = cnt + 1
                    End If
                End If

                If IsDBNull(rs.Fields("apqty").Value) = False Then
                    Vals(cnt) = FormatNumber(rs.Fields("apqty").Value, 2)
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                        Throw_Total_Footer(cnt) = 0
                    End If
                    Throw_Total_Footer(cnt) = FormatNumber(CDbl(Throw_Total_Footer(cnt)) + CDbl(rs.Fields("apqty").Value), 2)
                    cnt = cnt + 1
                    If ReportFilters(12) = "Y" Then
                        If ReportFilters(13) = "Y" Then
                            Vals(cnt) = FormatNumber(rs.Fields("pamt").Value / rs.Fields("apqty").Value, 2)
                            cnt = cnt + 1
                        End If
                        Vals(cnt) = FormatNumber(rs.Fields("pamt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                            Throw_Total_Footer(cnt) = 0
                        End If
                        Throw_Total_Footer(cnt) = FormatNumber(CDbl(Throw_Total_Footer(cnt)) + CDbl(rs.Fields("pamt").Value), 2)
                        cnt = cnt + 1
                    End If
                Else
                    Vals(cnt) = ""
                    cnt = cnt + 1
                    If ReportFilters(12) = "Y" Then
                        If ReportFilters(13) = "Y" Then
                            Vals(cnt) = ""
                            cnt = cnt + 1
                        End If
                        Vals(cnt) = ""
                        cnt = cnt + 1
                    End If
                End If

                If IsDBNull(rs.Fields("asqty").Value) = False Then
                    Vals(cnt) = FormatNumber(rs.Fields("asqty").Value * -1, 2)
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                        Throw_Total_Footer(cnt) = 0
                    End If
                    Throw_Total_Footer(cnt) = FormatNumber(CDbl(Throw_Total_Footer(cnt)) + CDbl(rs.Fields("asqty").Value * -1), 2)
                    cnt = cnt + 1
                    If ReportFilters(12) = "Y" Then
                        If ReportFilters(13) = "Y" Then
                            Vals(cnt) = FormatNumber((rs.Fields("samt").Value / rs.Fields("asqty").Value) * -1, 2)
                            cnt = cnt + 1
                        End If
                        Vals(cnt) = FormatNumber(rs.Fields("samt").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                            Throw_Total_Footer(cnt) = 0
                        End If
                        Throw_Total_Footer(cnt) = FormatNumber(CDbl(Throw_Total_Footer(cnt)) + CDbl(rs.Fields("samt").Value * -1), 2)
                        cnt = cnt + 1
                    End If
                Else
                    Vals(cnt) = ""
                    cnt = cnt + 1
                    If ReportFilters(12) = "Y" Then
                        If ReportFilters(13) = "Y" Then
                            Vals(cnt) = ""
                            cnt = cnt + 1
                        End If
                        Vals(cnt) = ""
                        cnt = cnt + 1
                    End If
                End If
                Vals(cnt) = FormatNumber(aclqty, 2)

                If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0

                Throw_Total_Footer(cnt) = FormatNumber(CDbl(Throw_Total_Footer(cnt)) + aclqty, 2)
                cnt = cnt + 1
                ' The same shared clqty rule as the main block applies, now tested against the
                ' alternate closing quantity.
                If aclqty = 0 Then clqty = 0
                If ReportFilters(12) = "Y" Then
                    If ReportFilters(13) = "Y" Then
                        Vals(cnt) = FormatNumber(clqty / aclqty, 2)
                        cnt = cnt + 1
                    End If
                    Vals(cnt) = FormatNumber(clqty, 2)
                    cnt = cnt + 1
                End If
            End If
            ' The sub block uses sopqty, spqty, ssqty and sclqty with the same shared amounts and
            ' the same column order as the other blocks.
            If SubUnit = True Then
                If IsDBNull(rs.Fields("sopqty").Value) Then
                    Vals(cnt) = ""
                    cnt = cnt + 1
                Else
                    Vals(cnt) = FormatNumber(rs.Fields("sopqty").Value, 2)
                    ' The opening sub-quantity total uses Val, so a blank slot counts as 0 without
                    ' the length check. The sum is stored without two-decimal formatting.
                    Throw_Total_Footer(cnt) = CDbl(Val(Throw_Total_Footer(cnt))) + CDbl(rs.Fields("sopqty").Value)
                    cnt = cnt + 1
                End If

                ' As in the alternate block, the opening amount keeps its sign here, and its price
                ' divides by sopqty.
                If IsDBNull(rs.Fields("opnamt").Value) Then
                    If ReportFilters(12) = "Y" Then
                        If ReportFilters(13) = "Y" Then
                            Vals(cnt) = ""
                            cnt = cnt + 1
                        End If
                        Vals(cnt) = ""
                        cnt = cnt + 1
                    End If
                Else
                    If ReportFilters(12) = "Y" Then
                        If ReportFilters(13) = "Y" Then
                            Vals(cnt) = FormatNumber(rs.Fields("opnamt").Value / rs.Fields("sopqty").Value, 2)
                            cnt = cnt + 1
                        End If
                        Vals(cnt) = FormatNumber(rs.Fields("opnamt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                            Throw_Total_Footer(cnt) = 0
                        End If
                        Throw_Total_Footer(cnt) = FormatNumber(CDbl(Throw_Total_Footer(cnt)) + CDbl(rs.Fields("opnamt").Value), 2)
                        cnt = cnt + 1
                    End If
                End If

                If IsDBNull(rs.Fields("spqty").Value) = False Then
                    Vals(cnt) = FormatNumber(rs.Fields("spqty").Value, 2)
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                        Throw_Total_Footer(cnt) = 0
                    End If
                    Throw_Total_Footer(cnt) = FormatNumber(CDbl(Throw_Total_Footer(cnt)) + CDbl(rs.Fields("spqty").Value), 2)
                    cnt = cnt + 1
                    If ReportFilters(12) = "Y" Then
                        If ReportFilters(13) = "Y" Then
                            Vals(cnt) = FormatNumber(rs.Fields("pamt").Value / rs.Fields("spqty").Value, 2)
                            cnt = cnt + 1
                        End If
                        Vals(cnt) = FormatNumber(rs.Fields("pamt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                            Throw_Total_Footer(cnt) = 0
                        End If
                        Throw_Total_Footer(cnt) = FormatNumber(CDbl(Throw_Total_Footer(cnt)) + CDbl(rs.Fields("pamt").Value), 2)
                        cnt = cnt + 1
                    End If
                Else
                    Vals(cnt) = ""
                    cnt = cnt + 1
                    If ReportFilters(12) = "Y" Then
                        If ReportFilters(13) = "Y" Then
                            Vals(cnt) = ""
                            cnt = cnt + 1
                        End If
                        Vals(cnt) = ""
                        cnt = cnt + 1
                    End If
                End If

                If IsDBNull(rs.Fields("ssqty").Value) = False Then
                    Vals(cnt) = FormatNumber(rs.Fields("ssqty").Value * -1, 2)
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                        Throw_Total_Footer(cnt) = 0
                    End If
                    Throw_Total_Footer(cnt) = FormatNumber(CDbl(Throw_Total_Footer(cnt)) + CDbl(rs.Fields("ssqty").Value * -1), 2)
                    cnt = cnt + 1
                    If ReportFilters(12) = "Y" Then
                        If ReportFilters(13) = "Y" Then
                            Vals(cnt) = FormatNumber((rs.Fields("samt").Value / rs.Fields("ssqty").Value) * -1, 2)
                            cnt = cnt + 1
                        End If
                        Vals(cnt) = FormatNumber(rs.Fields("samt").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                            Throw_Total_Footer(cnt) = 0
                        End If
                        Throw_Total_Footer(cnt) = FormatNumber(CDbl(Throw_Total_Footer(cnt)) + CDbl(rs.Fields("samt").Value * -1), 2)
                        cnt = cnt + 1
                    End If
                Else
                    Vals(cnt) = ""
                    cnt = cnt + 1
                    If ReportFilters(12) = "Y" Then
                        If ReportFilters(13) = "Y" Then
                            Vals(cnt) = ""
                            cnt = cnt + 1
                        End If
                        Vals(cnt) = ""
                        cnt = cnt + 1
                    End If
                End If
                Vals(cnt) = FormatNumber(sclqty, 2)

                If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0

                Throw_Total_Footer(cnt) = FormatNumber(CDbl(Throw_Total_Footer(cnt)) + sclqty, 2)
                cnt = cnt + 1
                ' The shared closing amount is cleared again when the sub closing quantity is
                ' zero, before the sub price and amount are written.
                If sclqty = 0 Then clqty = 0
                If ReportFilters(12) = "Y" Then
                    If ReportFilters(13) = "Y" Then
                        Vals(cnt) = FormatNumber(clqty / sclqty, 2)
                        cnt = cnt + 1
                    End If
                    Vals(cnt) = FormatNumber(clqty, 2)
                    cnt = cnt + 1
                End If
            End If
            ' The row is built from the whole 45-slot array. Slots past the last created column
            ' belong to no header.
            ListLine = New ListViewItem(Vals)
            ' The tag packs the report key, item name, filters 3 to 10, a fixed "Y", the row's
            ' MRP, a fixed "Name" and filters 12, 11 and 15 into one semicolon-separated string.
            ' The fields are positional, so their order must not change.
            ListLine.Tag = "MRPWiseStockLedger;" & rs.Fields("Iname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & "Y" & ";" & rs.Fields("mrp").Value & ";" & "Name" & ";" & ReportFilters(12) & ";" & ReportFilters(11) & ";" & ReportFilters(15)
            MastList.Items.Add(ListLine)
            rs.MoveNext()

        End While
        ' The same completion steps as the early exit run after a normal finish or an abort: both
        ' global flags are set, the bar is hidden and pending UI messages are processed.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()


    End Sub


End Class
