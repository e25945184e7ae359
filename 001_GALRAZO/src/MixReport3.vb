' Builds the "MRP Wise Closing Stock - Balance Only" report into a ListView. It reads option flags
' from the inventory settings and the ReportFilters list, adds the columns those options call for
' and sets the header labels. It then assembles one large SQL statement piece by piece and walks
' the recordset, adding a row for each result group whose balance is not zero. Cells are placed
' purely by position, so three orders must agree: the columns chosen at the start, the SQL select
' list and the order in which the loop fills PrintArray. Running column totals go into
' Throw_Total_Footer at the same index as the cells they sum. The region at the end maps many
' helper names onto a few shared routines and exposes shared settings through read-only members.
Imports ADODB
Partial Public Class MixReport3

    ''' <summary>
    ''' Works as a toggle through ReportReload. A call made while RefreshReport is checked and
    ''' ReportReload is already True only raises the abort flags and hides the progress bar. Any
    ''' other call sets ReportReload and rebuilds the report. ReportFilters is read by position: 0
    ''' item scope, 1 item group, 2 item or category name, 3 to 5 material center scope, group and
    ''' name, 6 to 8 bin scope, the bin's center and bin name, 9 as-on date, 10 name column, 11
    ''' amount flag, 12 average price flag, 13 unit type, 14 opening rows, 15 sale prices, 16 UBC
    ''' column.
    ''' </summary>
    Public Sub loadMRPBalanceOnly(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, _
                  ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, _
                        ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, _
                        ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, _
                        ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, _
                        ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' One-based count of recordset rows read so far. Skipped rows are counted too, and the
        ' count drives the progress bar.
        Dim UFPB As Integer
        ' The vchtype exclusion placed in every WHERE clause below. It is appended right after an
        ' alias and a dot ("imrp." or "t."), so it must begin with the bare column name for that
        ' alias to qualify it.
        Dim bkstkcond As String

        ' The row loop below calls Application.DoEvents, so a second request can run this branch
        ' while a load is still going. Setting reportAbort there makes the running loop leave at
        ' its next row.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before the build starts, so that a re-entrant call made through the loop's
            ' DoEvents while RefreshReport is checked takes the stop branch above instead of
            ' starting a second build.
            ReportReload = True

            ' With the job work switch on, code 39 is left out of the exclusion list, so rows of
            ' that vchtype count toward the balances. With the switch off, they are excluded like
            ' the rest.
            If bcApp.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
                bkstkcond = "vchtype not in(12,13,26,27,30,31,32,36)"
            Else
                bkstkcond = "vchtype not in(12,13,26,27,30,31,32,39,36)"
            End If
            LableHading.Text = "MRP Wise Closing Stock - Balance Only"
            ' The column set depends on the options of each run, so both the items and the columns
            ' are dropped before anything is added.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()


            ' Must run before the row loop, because the loop adds each row's figures to whatever
            ' Throw_Total_Footer already holds at that index.
            ClearHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' part1 to part3 switch on the sale price columns, part4 to part6 the main, alternate
            ' and sub unit blocks, and part7 the UBC column. Each flag controls a column here, a
            ' piece of the SQL and a cell in the loop, all together.
            Dim part1 As Boolean = False
            Dim part2 As Boolean = False
            Dim part3 As Boolean = False
            Dim part4 As Boolean = False
            Dim part5 As Boolean = False
            Dim part6 As Boolean = False
            Dim part7 As Boolean = False
            ' Sale price columns need both the company setting and filter 15 set to "Y". A setting
            ' of 1 gives one column and 2 gives two. Any other value, including 0 or more than 3,
            ' gives all three.
            If bcApp.udtInvMRPDet.MaintainSalePrice = True And ReportFilters(15) = "Y" Then
                If bcApp.udtInvMRPDet.NoofSalePriceFld = 1 Then
                    part1 = True
                ElseIf bcApp.udtInvMRPDet.NoofSalePriceFld = 2 Then
                    part1 = True
                    part2 = True
                Else
                    part1 = True
                    part2 = True
                    part3 = True
                End If
            End If

            ' "All" always includes the main block and adds the alternate and sub blocks only when
            ' the company enables those units. A single choice sets its one flag without checking
            ' the company switches. An unlisted value sets no unit flag.
            If ReportFilters(13) = "All" Then
                part4 = True
                If bcApp.AltUnit = True Then
                    part5 = True
                End If
                If bcApp.SubUnit = True Then
                    part6 = True
                End If
            ElseIf ReportFilters(13) = "Main" Then
                part4 = True
            ElseIf ReportFilters(13) = "Alternate" Then
                part5 = True
            ElseIf ReportFilters(13) = "Sub" Then
                part6 = True
            End If

            ' The column order fixed here is Item Details, MRP, the sale prices, UBC, then the
            ' unit blocks. The loop advances x through the cells in exactly this order.
            MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)

            MastList.Columns.Add("MRP", 100, HorizontalAlignment.Right)

            If part1 = True Then
                MastList.Columns.Add("SalePrice1", 100, HorizontalAlignment.Right)
            End If
            If part2 = True Then
                MastList.Columns.Add("SalePrice2", 100, HorizontalAlignment.Right)
            End If
            If part3 = True Then
                MastList.Columns.Add("SalePrice3", 100, HorizontalAlignment.Right)
            End If

            If ReportFilters(16) = "Y" Then part7 = True
            If part7 = True Then
                MastList.Columns.Add("UBC NO ", 100, HorizontalAlignment.Left)
            End If

            ' With "All", each unit block gets its own Qty and Unit columns. Avg.Price needs
            ' filters 11 and 12 both "Y", and Amount needs filter 11. Example: alternate unit
            ' enabled, 11 = "Y", 12 = "N" gives Main Qty., Main Unit, Main Amount, Alt. Qty., Alt.
            ' Unit, Alt. Amount.
            If ReportFilters(13) = "All" Then
                MastList.Columns.Add("Main Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
                If ReportFilters(11) = "Y" Then
                    If ReportFilters(12) = "Y" Then MastList.Columns.Add("Main Avg.Price", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Main Amount", 100, HorizontalAlignment.Right)
                End If

                If part5 = True Then
                    MastList.Columns.Add("Alt. Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Alt. Unit", 100, HorizontalAlignment.Left)
                    If ReportFilters(11) = "Y" Then
                        If ReportFilters(12) = "Y" Then
                            MastList.Columns.Add("Alt. Avg.Price", 100, HorizontalAlignment.Right)
                        End If
                        MastList.Columns.Add("Alt. Amount", 100, HorizontalAlignment.Right)
                    End If
                End If

                If part6 = True Then
                    MastList.Columns.Add("Sub Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Sub Unit", 100, HorizontalAlignment.Left)
                    If ReportFilters(11) = "Y" Then
                        If ReportFilters(12) = "Y" Then
                            MastList.Columns.Add("Sub Avg.Price", 100, HorizontalAlignment.Right)
                        End If
                        MastList.Columns.Add("Sub Amount", 100, HorizontalAlignment.Right)
                    End If
                End If
            Else
                ' A single block with generic headings serves Main, Alternate or Sub. The loop
                ' fills it from whichever of part4 to part6 is set.
                MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
                If ReportFilters(11) = "Y" Then
                    If ReportFilters(12) = "Y" Then
                        MastList.Columns.Add("Avg.Price", 100, HorizontalAlignment.Right)
                    End If
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If

            ' Details view is what makes the added columns visible; the other views ignore them.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Within each scope, all four unit branches write the same text, so the header depends
            ' only on the scope. It is written only when filter 13 is one of the four known
            ' values. The SELECTED scope leaves Lbl_Header2 as it is.
            If ReportFilters(0) = "ONE" Then
                If ReportFilters(13) = "All" Then
                    Lbl_Header2.Text = "Item Name : " & ReportFilters(2) & " , Unit Type : " & ReportFilters(13)
                ElseIf ReportFilters(13) = "Main" Then
                    Lbl_Header2.Text = "Item Name : " & ReportFilters(2) & " , Unit Type : " & ReportFilters(13)
                ElseIf ReportFilters(13) = "Alternate" Then
                    Lbl_Header2.Text = "Item Name : " & ReportFilters(2) & " , Unit Type : " & ReportFilters(13)
                ElseIf ReportFilters(13) = "Sub" Then
                    Lbl_Header2.Text = "Item Name : " & ReportFilters(2) & " , Unit Type : " & ReportFilters(13)
                End If
            ElseIf ReportFilters(0) = "GROUP" Then
                If ReportFilters(13) = "All" Then
                    Lbl_Header2.Text = "Item Group Name : " & ReportFilters(1) & " , Unit Type : " & ReportFilters(13)
                ElseIf ReportFilters(13) = "Main" Then
                    Lbl_Header2.Text = "Item Group Name : " & ReportFilters(1) & " , Unit Type : " & ReportFilters(13)
                ElseIf ReportFilters(13) = "Alternate" Then
                    Lbl_Header2.Text = "Item Group Name : " & ReportFilters(1) & " , Unit Type : " & ReportFilters(13)
                ElseIf ReportFilters(13) = "Sub" Then
                    Lbl_Header2.Text = "Item Group Name : " & ReportFilters(1) & " , Unit Type : " & ReportFilters(13)
                End If
            ElseIf ReportFilters(0) = "ALL" Then
                If ReportFilters(13) = "All" Then
                    Lbl_Header2.Text = "ALL Items , Unit Type : " & ReportFilters(13)
                ElseIf ReportFilters(13) = "Main" Then
                    Lbl_Header2.Text = "ALL Items , Unit Type : " & ReportFilters(13)
                ElseIf ReportFilters(13) = "Alternate" Then
                    Lbl_Header2.Text = "ALL Items , Unit Type : " & ReportFilters(13)
                ElseIf ReportFilters(13) = "Sub" Then
                    Lbl_Header2.Text = "ALL Items , Unit Type : " & ReportFilters(13)
                End If

            ElseIf ReportFilters(0) = "CATEGORY" Then
                If ReportFilters(13) = "All" Then
                    Lbl_Header2.Text = "Category Name : " & ReportFilters(2) & " , Unit Type : " & ReportFilters(13)
                ElseIf ReportFilters(13) = "Main" Then
                    Lbl_Header2.Text = "Category Name : " & ReportFilters(2) & " , Unit Type : " & ReportFilters(13)
                ElseIf ReportFilters(13) = "Alternate" Then
                    Lbl_Header2.Text = "Category Name : " & ReportFilters(2) & " , Unit Type : " & ReportFilters(13)
                ElseIf ReportFilters(13) = "Sub" Then
                    Lbl_Header2.Text = "Category Name : " & ReportFilters(2) & " , Unit Type : " & ReportFilters(13)
                End If

            End If

            ' Only ONE, GROUP and ALL set this label; a SELECTED material center scope leaves
            ' Lbl_Header4 as it is.
            If ReportFilters(3) = "ONE" Then
                Lbl_Header4.Text = "Material Center : " & ReportFilters(5)
            ElseIf ReportFilters(3) = "GROUP" Then
                Lbl_Header4.Text = "Material Center Group : " & ReportFilters(4)
            ElseIf ReportFilters(3) = "ALL" Then
                Lbl_Header4.Text = "Material Center : ALL"

            End If


            ' CDate of filter 9 throws if the text is not a date. The same filter is converted
            ' again for every date comparison in the SQL, so the header and the data always use
            ' one as-on date.
            If AppGlobals.Comp_CompanyDateType = SpecialDateType Then
                Lbl_Header3.Text = "Report As On : " & FormatSpecialDate(CDate(ReportFilters(9)))
            Else
                Lbl_Header3.Text = "Report As On : " & Format(CDate(ReportFilters(9)), "dd-MM-yyyy")
            End If

            ' Bin text is shown only when bins are enabled, which is also the only case in which
            ' the SQL below filters on bins.
            If bcApp.EnableBin = True Then
                If ReportFilters(6) = "ONE" Then
                    Lbl_Header5.Text = "Bin Name : " & ReportFilters(8)
                ElseIf ReportFilters(6) = "Under MC" Then
                    Lbl_Header5.Text = "Bin Under MC : " & ReportFilters(7)
                ElseIf ReportFilters(6) = "ALL" Then
                    Lbl_Header5.Text = "ALL Bin"
                End If
            End If

            ' Runs after every column has been added, so the saved settings stored under
            ' "MRPBalanceOnly" meet the final column set for this run.
            ApplyColumnSettings("MRPBalanceOnly", MastList)


            ' The array has 41 slots. The widest row uses 18 cells (1 + 1 + 3 + 1 + 3 × 4), so
            ' clearing slots 0 to 19 covers every cell. Slots 20 to 40 are never assigned and
            ' still go into the ListViewItem.
            Dim PrintArray(40) As String

            ' Per-row figures, reset at the start of each row. ob, mobavgprice and mtclamnt hold
            ' the amount divided by the main, alternate and sub quantity.
            Dim MainQty, AltQty, SubQty As Double
            Dim sbamount As Double
            Dim ob, mobavgprice, mtclamnt As Double
            MainQty = 0 : AltQty = 0 : SubQty = 0
            sbamount = 0
            ob = 0 : mobavgprice = 0 : mtclamnt = 0
            Dim strsql As String
            ' The grouped columns come first; the four correlated subqueries after them supply the
            ' closing figures of each group.
            strsql = "  SELECT rectype,itemcode,mastercode1,bincode"
            If part7 = True Then
                strsql += "  ,bcn"
            End If
            ' Sums mainqty over every row with the same material center, bin, item and MRP, plus
            ' the sale prices and UBC when those columns are shown, up to the as-on date. The
            ' balance is therefore the group's cumulative total. The correlation must match the
            ' GROUP BY key: with MRP 100 and 120 at one center, each row sums only its own MRP.
            strsql += " ,(select sum(mainqty) from itemmrpwisedetails as imrp where imrp." & bkstkcond & " and imrp.mastercode1=itemmrpwisedetails.mastercode1 and imrp.bincode=itemmrpwisedetails.bincode "

            ' Drops every voucher that has a tran2 row with adjrectype ItemLocTransfer or BomAdj
            ' and vchtype Purchase or SaleInvoice.
            strsql += " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & VchType.ItemLocTransfer & "," & VchType.BomAdj & ") and t.vchtype in(" & VchType.Purchase & "," & VchType.SaleInvoice & "))  and imrp.itemcode=itemmrpwisedetails.itemcode  and  imrp.mrp=itemmrpwisedetails.mrp "
            ' These optional matches mirror the GROUP BY additions further down. Any change must
            ' be made in all four subqueries, in the select list and in the GROUP BY, or the sums
            ' will span several report rows.
            If part1 = True Then
                strsql += " and  imrp.saleprice1=itemmrpwisedetails.saleprice1 "
            End If

            If part2 = True Then
                strsql += " and  imrp.saleprice2=itemmrpwisedetails.saleprice2 "
            End If

            If part3 = True Then
                strsql += " and  imrp.saleprice3=itemmrpwisedetails.saleprice3 "
            End If
            If part7 = True Then
                strsql += "   and  imrp.bcn=itemmrpwisedetails.bcn "
            End If
            ' CDt1 turns the as-on date into a SQL literal through FormatDateLiteral, with style 0
            ' and no time part.
            strsql += " and dated<=" &
                              CDt1(CDate(ReportFilters(9)), 0, False) & " ) as mclqty "

            ' Unit name: the name of the master1 row whose code equals the item's v1. The
            ' alternate and sub units below use v4 and v8 in the same way.
            strsql += " ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=itemmrpwisedetails.itemcode))as munit "

            ' Same correlation and exclusions as mclqty, but summing AltQty.
            strsql += " ,(select sum(AltQty) from itemmrpwisedetails as imrp where imrp." & bkstkcond & " and imrp.mastercode1=itemmrpwisedetails.mastercode1 and imrp.bincode=itemmrpwisedetails.bincode and imrp.vchcode "
            strsql += " not in(select vchcode from tran2 as t where t.adjrectype in(" & VchType.ItemLocTransfer & "," & VchType.BomAdj & ") and t.vchtype in(" & VchType.Purchase & "," & VchType.SaleInvoice & ")) and imrp.itemcode=itemmrpwisedetails.itemcode and  imrp.mrp=itemmrpwisedetails.mrp"
            If part1 = True Then
                strsql += " and  imrp.saleprice1=itemmrpwisedetails.saleprice1 "
            End If

            If part2 = True Then
                strsql += " and  imrp.saleprice2=itemmrpwisedetails.saleprice2 "
            End If

            If part3 = True Then
                strsql += " and  imrp.saleprice3=itemmrpwisedetails.saleprice3 "
            End If
            If part7 = True Then
                strsql += "   and  imrp.bcn=itemmrpwisedetails.bcn "
            End If

            strsql += " and dated<=" &
                              CDt1(CDate(ReportFilters(9)), 0, False) & " ) as aclqty "
            strsql += " ,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=itemmrpwisedetails.itemcode))as aunit "
            ' Same pattern again, summing SubQty for the sub unit balance.
            strsql += " ,(select sum(SubQty) from itemmrpwisedetails as imrp where imrp." & bkstkcond & " and imrp.mastercode1=itemmrpwisedetails.mastercode1 and imrp.bincode=itemmrpwisedetails.bincode  and imrp.vchcode "
            strsql += "  not in (select vchcode from tran2 as t where t.adjrectype in(" & VchType.ItemLocTransfer & "," & VchType.BomAdj & ") and t.vchtype in(" & VchType.Purchase & "," & VchType.SaleInvoice & ")) and imrp.itemcode=itemmrpwisedetails.itemcode  and  imrp.mrp=itemmrpwisedetails.mrp "
            If part1 = True Then
                strsql += " and  imrp.saleprice1=itemmrpwisedetails.saleprice1 "
            End If

            If part2 = True Then
                strsql += " and  imrp.saleprice2=itemmrpwisedetails.saleprice2 "
            End If

            If part3 = True Then
                strsql += " and  imrp.saleprice3=itemmrpwisedetails.saleprice3 "
            End If
            If part7 = True Then
                strsql += "   and  imrp.bcn=itemmrpwisedetails.bcn "
            End If

            strsql += " and dated<=" &
                              CDt1(CDate(ReportFilters(9)), 0, False) & " ) as sclqty "


            strsql += " ,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=itemmrpwisedetails.itemcode))as sunit "

            ' The amount uses the same correlation, summing v3, so the value matches the
            ' quantities it is later divided by.
            strsql += " ,(select sum(v3) from itemmrpwisedetails as imrp where imrp." & bkstkcond & " and imrp.mastercode1=itemmrpwisedetails.mastercode1 and imrp.bincode=itemmrpwisedetails.bincode "
            strsql += " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & VchType.ItemLocTransfer & "," & VchType.BomAdj & ") and t.vchtype in(" & VchType.Purchase & "," & VchType.SaleInvoice & "))  and imrp.itemcode=itemmrpwisedetails.itemcode  and  imrp.mrp=itemmrpwisedetails.mrp "
            If part1 = True Then
                strsql += " and  imrp.saleprice1=itemmrpwisedetails.saleprice1 "
            End If

            If part2 = True Then
                strsql += " and  imrp.saleprice2=itemmrpwisedetails.saleprice2 "
            End If

            If part3 = True Then
                strsql += " and  imrp.saleprice3=itemmrpwisedetails.saleprice3 "
            End If
            If part7 = True Then
                strsql += "   and  imrp.bcn=itemmrpwisedetails.bcn "
            End If

            strsql += " and dated<=" &
                              CDt1(CDate(ReportFilters(9)), 0, False) & " ) as amount "
            ' Filter 10 is placed into the SQL as a column name of master1, and its value comes
            ' back as Iname. The opening-row branch selects the same column, so the name stays in
            ' the same position there.
            strsql += " ,(select " & ReportFilters(10) & " from master1 as m where m.code=itemmrpwisedetails.itemcode)as Iname"
            strsql += "  ,mrp "
            If part1 = True Then
                strsql += " ,saleprice1 as sp1 "
            End If

            If part2 = True Then
                strsql += " ,saleprice2 as sp2 "
            End If

            If part3 = True Then
                strsql += " ,saleprice3 as sp3 "
            End If
            ' The outer filter repeats the vchtype exclusion and the as-on date and skips rows
            ' with srno 0. These decide which groups exist; the subqueries decide their figures.
            strsql += " from itemmrpwisedetails where " & bkstkcond & " and dated<=" &
                              CDt1(CDate(ReportFilters(9)), 0, False) & "  and srno<>0   "
            ' ALL adds no item condition.
            If ReportFilters(0) = "ALL" Then

            ElseIf ReportFilters(0) = "ONE" Then
                ' Quotes are doubled before splicing, so a name O'Brien becomes 'O''Brien'. A
                ' match on either name or alias is enough.
                strsql += " and  itemcode in (select code from master1 where  mastertype=6  and (name='" & Replace(ReportFilters(2), "'", "''") & "' or alias='" & Replace(ReportFilters(2), "'", "''") & "') ) "
            ElseIf ReportFilters(0) = "GROUP" Then
                ' getGrpCodeForRep returns codes each followed by a comma. The appended -1 closes
                ' the list: "12,15," becomes "in (12,15,-1 )", and an empty result becomes "in (-1
                ' )".
                strsql += "  and itemcode in (select code from master1 where mastertype=6 and parentgrp in (" & getGrpCodeForRep(ReportFilters(1)) & "-1 )) "
            ElseIf ReportFilters(0) = "SELECTED" Then
                ' TempSelectedItem is spliced as it stands and must already be a comma-separated
                ' list of codes.
                strsql += "  and itemcode in (" & AppGlobals.TempSelectedItem & ") "
            ElseIf ReportFilters(0) = "CATEGORY" Then
                ' MasterName2Code turns the category name into its code, using master type 121.
                strsql += " and itemcode in (select mastercode from mastercategory where  catecode = " & _
                MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"
            End If
            ' The bin filter applies only when bins are enabled. "Under MC" filters on the center
            ' named in filter 7; ONE filters on the bin named in filter 8.
            If bcApp.EnableBin = True Then
                If ReportFilters(6) = "ALL" Then

                ElseIf ReportFilters(6) = "Under MC" Then
                    strsql += " and mastercode1 = " & MasterData.MasterName2Code(ReportFilters(7), 11, 0)
                ElseIf ReportFilters(6) = "ONE" Then
                    strsql += " and Bincode = " & MasterData.MasterName2Code(ReportFilters(8), 130, 0)
                End If
            End If
            ' Same scheme as the item scope, applied to mastercode1, with GetMCGrpCode building
            ' the comma-terminated group list.
            If ReportFilters(3) = "ALL" Then

            ElseIf ReportFilters(3) = "ONE" Then
                strsql += " and  mastercode1 in (select code from master1 where  mastertype=11  and (name='" & Replace(ReportFilters(5), "'", "''") & "' or alias='" & Replace(ReportFilters(5), "'", "''") & "') ) "
            ElseIf ReportFilters(3) = "GROUP" Then
                strsql += "  and mastercode1 in (select code from master1 where mastertype=11 and parentgrp in (" & GetMCGrpCode(ReportFilters(4)) & "-1 )) "
            ElseIf ReportFilters(3) = "SELECTED" Then
                strsql += "  and mastercode1 in (" & AppGlobals.TempSelectedMC & ") "
            End If

            ' This key defines one report row. The sale price and UBC columns join it below only
            ' when they are shown, in step with the subqueries.
            strsql += " group by rectype,itemcode,mrp ,mastercode1,bincode  "


            If part1 = True Then
                strsql += " ,saleprice1 "
            End If

            If part2 = True Then
                strsql += " ,saleprice2 "
            End If

            If part3 = True Then
                strsql += " ,saleprice3 "
            End If
            If part7 = True Then
                strsql += ", bcn"
            End If
            ' The opening rows are joined with UNION ALL, which matches columns by position. This
            ' select list must keep the order of the main one: rectype, code, mastercode1,
            ' bincode, bcn, quantities with units, amount, name column, mrp, sale prices. Column
            ' names come from the first SELECT, so fields such as "itemcode" and "Iname" also read
            ' these rows.
            If ReportFilters(14) = "Y" Then
                strsql += "  union all  select rectype,code ,mastercode1,bincode"
                If part7 = True Then
                    ' A blank bcn keeps the column count equal when the UBC column is on; these
                    ' rows show an empty UBC cell.
                    strsql += ", '' as bcn"
                End If
                strsql += " ,sum(mclqty1) as mclqty"
                strsql += " ,munit "
                strsql += " ,sum(aclqty1) as aclqty"
                strsql += " ,aunit "


                strsql += " ,sum(sclqty1) as sclqty"
                strsql += " ,sunit "

                strsql += " ,sum(amount1) as amount," & ReportFilters(10) & ",mrp"
                If part1 = True Then
                    strsql += " , sp1 "
                End If


                If part2 = True Then
                    strsql += " , sp2 "
                End If

                If part3 = True Then
                    strsql += " , sp3 "
                End If

                ' First part of the derived table. For each master1 row with mastertype 6 and b8 =
                ' 0, it gives rectype, mastercode1, bincode, mrp and sale prices as 0 and sums v2,
                ' v7, v11 and v3 as the quantities and the amount.
                strsql += " from (   select 0 as rectype,code ,0 as mastercode1, 0 as bincode"
                strsql += " ,sum(v2) as mclqty1"
                strsql += " ,(select name from master1 as m where m.code=master1.v1)as munit "

                strsql += " ,sum(v7) as aclqty1"
                strsql += " ,(select name from master1 as m where m.code=master1.v4)as aunit "

                strsql += " ,sum(v11) as sclqty1"
                strsql += ",(select name from master1 as m where m.code=master1.v8)as sunit "


                strsql += " , sum(v3)as amount1," & ReportFilters(10) & ",0 as mrp"
                If part1 = True Then
                    strsql += " , 0 as sp1 "
                End If


                If part2 = True Then
                    strsql += " , 0 as sp2 "
                End If

                If part3 = True Then
                    strsql += " , 0 as sp3 "
                End If


                ' Only the item scope filter is applied in these branches. The material center and
                ' bin filters are not added here.
                strsql += "  from master1 where mastertype=6 and b8=0 "
                If ReportFilters(0) = "ALL" Then

                ElseIf ReportFilters(0) = "ONE" Then
                    strsql += " and  (name='" & Replace(ReportFilters(2), "'", "''") & "' or alias='" & Replace(ReportFilters(2), "'", "''") & "')  "
                ElseIf ReportFilters(0) = "GROUP" Then
                    strsql += "  and  parentgrp in (" & getGrpCodeForRep(ReportFilters(1)) & "-1 ) "
                ElseIf ReportFilters(0) = "SELECTED" Then
                    strsql += "  and code in (" & AppGlobals.TempSelectedItem & ") "
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    strsql += " and code in (select mastercode from mastercategory where  catecode = " & _
                    MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"
                End If
                ' v1, v4 and v8 are grouped so that the unit-name subqueries, which read them, are
                ' allowed in this select.
                strsql += "  group by code," & ReportFilters(10) & " "
                strsql += " ,v1 "
                strsql += " ,v4 "
                strsql += " ,v8 "

                ' Second part. mastercode1 is the first mastercode2 found among tran2 rows whose
                ' mastercode1 is this item's code.
                strsql += " union all select 0 as rectype,code ,(select top 1 mastercode2 from tran2 where mastercode1 = master1.code) as mastercode1, 0 as bincode "
                ' Sums v145, v146, v147 and v151 of tran2 rows with trantype 1 for the item, up to
                ' the as-on date, with the same vchtype and voucher exclusions as the main query.
                strsql += " ,(select sum(v145) from tran2  as t where t." & bkstkcond
                strsql += "  and t.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & VchType.ItemLocTransfer & "," & VchType.BomAdj & ") " _
                            & " and t.vchtype in(" & VchType.Purchase & "," & VchType.SaleInvoice & ")) "
                strsql += "  and t.trantype=1 and t.mastercode1=code " _
                    & " and dated<=" & CDt1(CDate(ReportFilters(9)), 0, False) & " ) as mclqty1"

                strsql += " ,(select name from master1 as m where m.code=master1.v1)as munit"

                strsql += " ,(select sum(v146) from tran2 as t where t." & bkstkcond
                strsql += "  and t.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & VchType.ItemLocTransfer & "," & VchType.BomAdj & ")" _
                        & " and t.vchtype in(" & VchType.Purchase & "," & VchType.SaleInvoice & ")) "
                strsql += "  and  t.trantype=1 and t.mastercode1=code " _
                    & " and dated<=" & CDt1(CDate(ReportFilters(9)), 0, False) & " )  as aclqty1"

                strsql += " ,(select name from master1  as m where m.code=master1.v4)as aunit"

                strsql += " ,(select sum(v147) from tran2 as t where t." & bkstkcond
                strsql += "  and t.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & VchType.ItemLocTransfer & "," & VchType.BomAdj & ")" _
                        & " and t.vchtype in(" & VchType.Purchase & "," & VchType.SaleInvoice & ")) "
                strsql += "  and t.trantype=1 and t.mastercode1=code " _
                    & " and dated<=" & CDt1(CDate(ReportFilters(9)), 0, False) & " )  as sclqty1"

                strsql += " ,(select name from master1 as m where m.code=master1.v8)as sunit"

                strsql += " , (select sum(v151) from tran2 as t where t." & bkstkcond
                strsql += "  and t.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & VchType.ItemLocTransfer & "," & VchType.BomAdj & ")" _
                        & " and t.vchtype in(" & VchType.Purchase & "," & VchType.SaleInvoice & ")) "
                strsql += " and t.trantype=1 and t.mastercode1=code" _
                    & " and dated<=" & CDt1(CDate(ReportFilters(9)), 0, False) & " ) as amount1 ," & ReportFilters(10) & ",0 as mrp"

                If part1 = True Then
                    strsql += " , 0 as sp1 "
                End If


                If part2 = True Then
                    strsql += " , 0 as sp2 "
                End If

                If part3 = True Then
                    strsql += " , 0 as sp3 "
                End If

                strsql += " from master1 where mastertype=6 and b8=0 "
                If ReportFilters(0) = "ALL" Then

                ElseIf ReportFilters(0) = "ONE" Then
                    strsql += " and  (name='" & Replace(ReportFilters(2), "'", "''") & "' or alias='" & Replace(ReportFilters(2), "'", "''") & "')  "
                ElseIf ReportFilters(0) = "GROUP" Then
                    strsql += "  and  parentgrp in (" & getGrpCodeForRep(ReportFilters(1)) & "-1 ) "
                ElseIf ReportFilters(0) = "SELECTED" Then
                    strsql += "  and code in (" & AppGlobals.TempSelectedItem & ") "

                ElseIf ReportFilters(0) = "CATEGORY" Then
                    strsql += " and code in (select mastercode from mastercategory where  catecode = " & _
                    MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"
                End If

                strsql += " group by code," & ReportFilters(10) & " "
                strsql += " ,v1 "
                strsql += " ,v4 "
                strsql += " ,v8 "
                ' The outer GROUP BY adds the two parts together where every key column matches.
                ' Rows from the parts with different mastercode1 values stay separate.
                strsql += " ) as v   group by code," & ReportFilters(10) & ",rectype,mrp ,mastercode1,bincode "
                strsql += " , munit "
                strsql += " , aunit "
                strsql += " , sunit "

                If part1 = True Then
                    strsql += " , sp1 "
                End If


                If part2 = True Then
                    strsql += " , sp2 "
                End If

                If part3 = True Then
                    strsql += " , sp3 "
                End If

            End If

            ' x is the cell cursor for the current row. newitemcode2 starts at -1 so that the
            ' first shown row always carries its item name.
            Dim x As Integer = 0
            Dim newitemcode2 As Long = -1
            Dim rs As New ADODB.Recordset

            rs = QueryExecutor.RunSqlQueryReturn(strsql, 1)

            UFPB = 1
            ' Every row is read, but only rows with a non-zero quantity become list items.
            Do While Not rs.EOF
                ' Lets the form repaint and lets a re-entrant call raise reportAbort, which the
                ' next line checks.
                Application.DoEvents()
                If AppGlobals.reportAbort = True Then Exit Do
                ' With 4 rows, the bar reads 25, 50, 75 and 100, because UFPB is 1 on the first
                ' row and is stepped only after this line.
                PrgressBar.Value = CInt((UFPB / rs.RecordCount) * 100)

                UFPB = UFPB + 1

                ' PrintArray is reused for every row, so the cells used (0 to 17 at most) must be
                ' blanked, or a cell skipped on a null field would keep the previous row's text.
                PrintArray(0) = ""
                PrintArray(1) = ""
                PrintArray(2) = ""
                PrintArray(3) = ""
                PrintArray(4) = ""
                PrintArray(5) = ""
                PrintArray(6) = ""
                PrintArray(7) = ""
                PrintArray(8) = ""
                PrintArray(9) = ""
                PrintArray(10) = ""
                PrintArray(11) = ""
                PrintArray(12) = ""
                PrintArray(13) = ""
                PrintArray(14) = ""
                PrintArray(15) = ""
                PrintArray(16) = ""
                PrintArray(17) = ""
                PrintArray(18) = ""
                PrintArray(19) = ""
                MainQty = 0 : AltQty = 0 : SubQty = 0
                sbamount = 0
                ' A correlated sum with no matching rows returns NULL, which is read as 0 here.
                If IsDBNull(rs.Fields("mclqty").Value) = False Then
                    MainQty = rs.Fields("mclqty").Value
                End If
                If IsDBNull(rs.Fields("aclqty").Value) = False Then
                    AltQty = rs.Fields("aclqty").Value
                End If
                If IsDBNull(rs.Fields("sclqty").Value) = False Then
                    SubQty = rs.Fields("sclqty").Value
                End If

                If IsDBNull(rs.Fields("amount").Value) = False Then
                    sbamount = rs.Fields("amount").Value
                End If
                x = 0
                ob = 0 : mtclamnt = 0
                mobavgprice = 0
                ' Each average is the amount divided by one quantity, rounded to two places by
                ' LetterForm1 and turned back into a Double. Example: amount 1500 and main
                ' quantity 30 give "50.00", then 50. This happens before the zero test below.
                ob = CDbl(LetterForm1(sbamount / MainQty, 2))
                mobavgprice = CDbl(LetterForm1(sbamount / AltQty, 2))
                mtclamnt = CDbl(LetterForm1(sbamount / SubQty, 2))
                ' Balance-only rule: a group whose main, alternate and sub quantities are all zero
                ' is skipped.
                If MainQty <> 0 Or AltQty <> 0 Or SubQty <> 0 Then

                    ' The item name appears only on a row that does not follow a shown row with
                    ' the same itemcode; the following rows get a blank first cell.
                    If newitemcode2 <> rs.Fields("itemcode").Value Then
                        If IsDBNull(rs.Fields("Iname").Value) = False Then
                            PrintArray(x) = rs.Fields("Iname").Value
                        End If
                        x += 1
                    Else
                        PrintArray(x) = ""
                        x += 1
                    End If


                    ' Updated only for shown rows, so a skipped zero row does not hide the next
                    ' row's name.
                    newitemcode2 = rs.Fields("itemcode").Value
                    If IsDBNull(rs.Fields("mrp").Value) = False Then
                        PrintArray(x) = LetterForm1(rs.Fields("mrp").Value, 2)
                    End If
                    x += 1

                    ' A cell is produced only when its column exists, which keeps x in step with
                    ' the columns added above.
                    If part1 = True Then
                        If IsDBNull(rs.Fields("sp1").Value) = False Then
                            PrintArray(x) = LetterForm1(rs.Fields("sp1").Value, 2)
                        End If
                        x += 1
                    End If

                    If part2 = True Then
                        If IsDBNull(rs.Fields("sp2").Value) = False Then
                            PrintArray(x) = LetterForm1(rs.Fields("sp2").Value, 2)
                        End If
                        x += 1
                    End If

                    If part3 = True Then
                        If IsDBNull(rs.Fields("sp3").Value) = False Then
                            PrintArray(x) = LetterForm1(rs.Fields("sp3").Value, 2)
                        End If
                        x += 1
                    End If

                    If part7 = True Then
                        If IsDBNull(rs.Fields("bcn").Value) = False Then
                            PrintArray(x) = rs.Fields("bcn").Value
                        End If
                        x += 1
                    End If
                    ' The quantity cell and its footer total share index x, so the footer lines up
                    ' under its column.
                    If part4 = True Then
                        PrintArray(x) = LetterForm1(MainQty, 2)
                        ' A blank total is set to 0 first, because CDbl of an empty string throws.
                        If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                        Throw_Total_Footer(x) = LetterForm1(CDbl(Throw_Total_Footer(x)) + CDbl(MainQty), 2)

                        x += 1
                        If IsDBNull(rs.Fields("munit").Value) = False Then
                            PrintArray(x) = rs.Fields("munit").Value
                        End If
                        x += 1
                        ' The average is shown as its absolute value, converted straight from a
                        ' Double. So -12.5 shows as "12.5" and 50 as "50", without fixed decimals.
                        If ReportFilters(11) = "Y" Then
                            If ReportFilters(12) = "Y" Then
                                If ob > 0 Then
                                    PrintArray(x) = ob
                                    x += 1
                                Else
                                    PrintArray(x) = CStr(ob * -1)
                                    x += 1
                                End If
                            End If
                            ' The cell shows the absolute amount, but the footer adds the signed
                            ' value. Rows of -200 and 500 show 200.00 and 500.00, with a total of
                            ' 300.00.
                            If sbamount > 0 Then


                                PrintArray(x) = LetterForm1(sbamount, 2)
                                If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = LetterForm1(CDbl(Throw_Total_Footer(x)) + CDbl(sbamount), 2)
                            Else
                                PrintArray(x) = LetterForm1(sbamount * -1, 2)
                                If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = LetterForm1(CDbl(Throw_Total_Footer(x)) + CDbl(sbamount), 2)
                            End If

                            x += 1
                        End If
                    End If

                    ' The alternate block repeats the pattern using mobavgprice. The same row
                    ' amount is shown again and added into this block's own Amount footer.
                    If part5 = True Then
                        PrintArray(x) = LetterForm1(AltQty, 2)
                        If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                        Throw_Total_Footer(x) = LetterForm1(CDbl(Throw_Total_Footer(x)) + CDbl(AltQty), 2)
                        x += 1
                        If IsDBNull(rs.Fields("aunit").Value) = False Then
                            PrintArray(x) = rs.Fields("aunit").Value
                        End If
                        x += 1
                        If ReportFilters(11) = "Y" Then
                            If ReportFilters(12) = "Y" Then
                                If mobavgprice > 0 Then
                                    PrintArray(x) = mobavgprice
                                    x += 1
                                Else
                                    PrintArray(x) = CStr(mobavgprice * -1)
                                    x += 1
                                End If
                            End If
                            If sbamount > 0 Then


                                PrintArray(x) = LetterForm1(sbamount, 2)
                                If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = LetterForm1(CDbl(Throw_Total_Footer(x)) + CDbl(sbamount), 2)
                            Else
                                PrintArray(x) = LetterForm1(sbamount * -1, 2)
                                If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = LetterForm1(CDbl(Throw_Total_Footer(x)) + CDbl(sbamount), 2)
                            End If

                            x += 1
                        End If
                    End If
                    ' The sub block uses mtclamnt as its average and again repeats the row amount
                    ' in its own footer column.
                    If part6 = True Then
                        PrintArray(x) = LetterForm1(SubQty, 2)
                        If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                        Throw_Total_Footer(x) = LetterForm1(CDbl(Throw_Total_Footer(x)) + CDbl(SubQty), 2)
                        x += 1
                        If IsDBNull(rs.Fields("sunit").Value) = False Then
                            PrintArray(x) = rs.Fields("sunit").Value
                        End If
                        x += 1
                        If ReportFilters(11) = "Y" Then
                            If ReportFilters(12) = "Y" Then
                                If mtclamnt > 0 Then
                                    PrintArray(x) = mtclamnt
                                    x += 1
                                Else
                                    PrintArray(x) = CStr(mtclamnt * -1)
                                    x += 1
                                End If

                            End If
                            If sbamount > 0 Then


                                PrintArray(x) = LetterForm1(sbamount, 2)
                                If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = LetterForm1(CDbl(Throw_Total_Footer(x)) + CDbl(sbamount), 2)
                            Else
                                PrintArray(x) = LetterForm1(sbamount * -1, 2)
                                If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = LetterForm1(CDbl(Throw_Total_Footer(x)) + CDbl(sbamount), 2)
                            End If

                            x += 1
                        End If
                    End If

                    ' Built from the whole 41-slot array, so each item carries more subitems than
                    ' there are columns.
                    Dim itm As New ListViewItem(PrintArray)

                    ' A semicolon-joined record read by position: 1 item name, 2 to 7 filters 3 to
                    ' 8, 8 year start, 9 as-on date, 10 "Y", 11 MRP, 12 name column, 13 filter 11,
                    ' 14 unit type, 15 " F4 - ", 16 item code, 17 center, 18 bin, 19 to 21
                    ' quantities, 22 filter 16. New fields belong at the end.
                    itm.Tag = "MRPWiseStockLedger;" & rs.Fields("Iname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" _
                    & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" _
                    & ReportFilters(8) & ";" & Format(AppGlobals.Comp_FYBegin, "dd-MM-yyyy") & ";" & ReportFilters(9) & ";" & "Y" & ";" _
                    & rs.Fields("mrp").Value & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(13) & "; F4 - ;" _
                    & rs.Fields("itemcode").Value & ";" & rs.Fields("mastercode1").Value & ";" & rs.Fields("bincode").Value & ";" _
                    & MainQty & ";" & AltQty & ";" & SubQty & ";" & ReportFilters(16)

                    MastList.Items.Add(itm)

                End If

                ' Called for skipped rows too; without it the loop would never reach EOF.
                rs.MoveNext()

            Loop
            ' The closing state (abort flags raised, bar hidden) is the same as the stop branch,
            ' so a later refresh call meets the same flags either way.
            rs.Close()

            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End If
    End Sub

#Region "Helpers under the names the MixReport3 reports call them"
    ' The heading and footer labels and totals, blanked before the report fills them.
    Private Sub blank_Footer_Label(ByVal ParamArray Args() As Object)
        ' The ParamArray is passed on as a single array, so ClearReportLabels receives the labels
        ' and the footer array in the caller's order.
        ClearReportLabels(Args)
    End Sub
    ''' <summary>
    ''' Forwards exactly like blank_Footer_Label. The names in this group differ only in what their
    ''' callers call them.
    ''' </summary>
    Private Sub ClearHeaderLables(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SetReportFootersDisable(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub showLabelColumnHeadings(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub FormatReportHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SetReportHeaderLables(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ClearLabel(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ResetFooterAllLabels(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub reset_Totals_Footers(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub blankLbl(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub setHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub reset_report_headers(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ResetTotalHeaders(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SetHeadings(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Header_create(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub initializefields(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ClearLbl(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ReportFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ResetHeaders(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub clearFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    ' The saved column widths of the report named ReportName.
    Private Sub Show_ReportFormats(ByVal ReportName As String, ByVal MastList As ListView)
        ' Each member of this group forwards the report name and list to LoadColumnWidths
        ' unchanged.
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub mtd_AddSetting(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ListGridSetting(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub UpgradePosition(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SortingList(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ReportMast(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub CreateQuickSearchAccountingVch(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub AddColumnInList(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub showcolumnsetting(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub getrptfmt(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SetHeaders(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ColumnSorting(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub configlistview(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ReportViewTimeCal(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    ''' <summary>
    ''' This is the name the MRP balance report calls, after all of its columns exist.
    ''' </summary>
    Private Sub ApplyColumnSettings(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    ' A figure in decimals places as the reports show it.
    Private Function ToStringIndianNumberFormat(ByVal amount As Double, ByVal decimals As Double) As String
        ' Every name in this group forwards to FormatAmount with the decimals value unchanged;
        ' decimals is a Double, not an Integer.
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ConvDecimalString(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ToDoubleRoundMaster(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function DecimalFormat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    ''' <summary>
    ''' The report formats every figure cell and footer total through this name with 2 decimals, and
    ''' turns some results back into numbers with CDbl.
    ''' </summary>
    Private Function LetterForm1(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function Rupee(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function Qty2Text(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function trimDbl(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    ' A date as a literal in the report's SQL.
    Private Function ConvDateToDBType3(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        ' Every name in this group forwards to FormatDateLiteral with the style and time flag
        ' unchanged; the defaults are style 0 and no time.
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function toSelStore(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function Chk_Date(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function CDateFilter(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function CDateToStringForSQl(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function CodeDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function ConvDateForVch(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function CtoDBCnvDT(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function GetDateString_Ref(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    ''' <summary>
    ''' Used for every as-on date comparison in the report's SQL, always with style 0 and no time
    ''' part.
    ''' </summary>
    Private Function CDt1(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function cmd1filterdatestr(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function GetDBDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function DateToQueryString(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function CDate2String(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function Format_Date_Quote(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    ' A date as the company shows it.
    Private Function VDate(ByVal value As Date) As String
        ' Each name in this group returns FormatCompanyDate's text for the date.
        Return FormatCompanyDate(value)
    End Function
    Private Function ModDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ConvDateE2V(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function DateToBS(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ChangeGregorian2Format(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function evaluateOrCreateDateStr(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function AltDateText(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ShowDateAsperDateType(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function GetDBCrDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ToForma(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function as_Nepali(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function cInd(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function attodate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function EngToNepDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    ''' <summary>
    ''' The header uses this name when the company date type equals SpecialDateType; otherwise it
    ''' formats the date as dd-MM-yyyy.
    ''' </summary>
    Private Function FormatSpecialDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    ' The company date type the Nepali display is chosen by.
    Private Const CompanyDateFormatType As String = CompanyDateTypeAD
    ''' <summary>
    ''' Every constant here has the value of CompanyDateTypeAD, so a comparison against any one of
    ''' them gives the same result.
    ''' </summary>
    Private Const CompDateTypeAd As String = CompanyDateTypeAD
    Private Const DateTypeDBS As String = CompanyDateTypeAD
    Private Const CompDateBS As String = CompanyDateTypeAD
    Private Const EngOnlyString As String = CompanyDateTypeAD
    Private Const compDateEng As String = CompanyDateTypeAD
    Private Const ADDatePos As String = CompanyDateTypeAD
    Private Const Company_DateType_ID As String = CompanyDateTypeAD
    Private Const CompanyDateTypeCode As String = CompanyDateTypeAD
    Private Const M_D As String = CompanyDateTypeAD
    Private Const DatetypeDefault As String = CompanyDateTypeAD
    Private Const cApril As String = CompanyDateTypeAD
    Private Const NepaliCompStr As String = CompanyDateTypeAD
    Private Const clsbook As String = CompanyDateTypeAD
    Private Const Company_AccountingDateType As String = CompanyDateTypeAD
    Private Const dtFormat_English As String = CompanyDateTypeAD
    Private Const DBFY As String = CompanyDateTypeAD
    ' The codes of the item or material centre groups named and of the groups under them, each followed by a comma.
    Private Function getGrpCodeForRep(ByVal GroupNames As String) As String
        ' Used for the item group filter. The caller appends -1 to the comma-terminated result to
        ' close the IN list.
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetMCGrpCode(ByVal GroupNames As String) As String
        ' Used for the material center group filter. It runs the same routine as the item group
        ' name above, so its output has the same comma-terminated shape.
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetSubOfMCGrp(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetSubOfGrp(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function fmStockGrpToSelect(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function fmMCGrpToSelect(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetItemSubGroups(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetMCSubGroups(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function getGroupCodesOfGrupcode(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function BehindBracket(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function BehindBracketMC(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetItemGrpCodes(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetMcGrpCodes(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function Quote(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function Xcxp(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function getsubgroups(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function getsubgroupsmix1(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    ' The codes of the account group named and of the groups under it, each followed by a comma.
    Private Function Get_Group_SubGroup_List(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        ' Each name in this group forwards the group name and the IsGroup flag unchanged to
        ' GetSubGroupCodes.
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function GroupNamesToCodes(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function getsubgroupsMix(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    ' A text as a quoted literal in the SQL.
    Private Function SqlSafe(ByVal text As String) As String
        ' Each name in this group forwards to QuoteSqlString. The report above quotes its names
        ' with Replace instead of using these names.
        Return QuoteSqlString(text)
    End Function
    Private Function FormatText(ByVal text As String) As String
        Return QuoteSqlString(text)
    End Function
    Private Function FixNull(ByVal text As String) As String
        Return QuoteSqlString(text)
    End Function
    Private Function Xcd(ByVal text As String) As String
        Return QuoteSqlString(text)
    End Function
    ' The codes of the voucher series named (or all of VchType's), as MasterNameGroup gives them.
    Private Function Code_With_Figure(ByVal SeriesName As String, ByVal VchType As Integer) As String
        ' Both names forward the series name and VchType unchanged to MasterNameGroup.
        Return MasterNameGroup(SeriesName, VchType)
    End Function
    Private Function GetSeriescode(ByVal SeriesName As String, ByVal VchType As Integer) As String
        Return MasterNameGroup(SeriesName, VchType)
    End Function
    ' The master lookups.
    Private ReadOnly MasterService As GALRAZO.MasterService = AppGlobals.MasterData
    ' The item group loader.
    Private ReadOnly gFxMaster As GALRAZO.MasterConfig = AppGlobals.MasterSettings
    ''' <summary>
    ''' These read-only fields are captured when MixReport3 is constructed. If
    ''' AppGlobals.MasterSettings is replaced later, they keep the earlier object.
    ''' </summary>
    Private ReadOnly grpMaster As GALRAZO.MasterConfig = AppGlobals.MasterSettings
    Private ReadOnly MastConfig As GALRAZO.MasterConfig = AppGlobals.MasterSettings
    ' The parameter configuration loader.
    Private ReadOnly pRep As GALRAZO.ConfigurationInfo = AppGlobals.Configuration
    ' The inventory settings.
    Private ReadOnly Property bcApp As ConfigurationInfo.udtInventoryConfiguration
        Get
            ' Read on every access, so bcApp and the other properties here always reflect the
            ' current AppGlobals.InventorySettings, unlike the fields above.
            Return AppGlobals.InventorySettings
        End Get
    End Property
    Private ReadOnly Property bc As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    Private ReadOnly Property BusinessDefault As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    Private ReadOnly Property objConfig As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    Private ReadOnly Property BOM As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    Private ReadOnly Property AppConfig As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    Private ReadOnly Property CommonCfg As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    Private ReadOnly Property ObjQtySetting As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    Private ReadOnly Property gItemtype As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    ' The item parameter settings.
    Private ReadOnly Property udtInvParameterDet As ConfigurationInfo.udtInvParameter
        Get
            ' Reads the parameter block from the current inventory settings on each access.
            Return AppGlobals.InventorySettings.udtInvParameterDet
        End Get
    End Property
    ' The job work settings.
    Private ReadOnly Property udtInvJobworkOutDet As ConfigurationInfo.udtInvJobworkOut
        Get
            ' The report's job work switch is read through bcApp instead of this property, but
            ' both lead to the same settings block.
            Return AppGlobals.InventorySettings.udtInvJobworkOutDet
        End Get
    End Property
    ' The database model of the open company.
    Private ReadOnly Property gUseAccountModel As String
        Get
            ' Read on every access, so it follows whatever DatabaseHandles.ActiveModel holds at
            ' that moment.
            Return DatabaseHandles.ActiveModel
        End Get
    End Property
    ' The item group loader as MixReport3.loadClAutoConfigured1 calls it.
    Private Function LoadItemGrpMaster(ByVal GroupCode As Long) As MasterConfig.udtMasterItemGrp
        ' Forwards the group code unchanged to AppGlobals.MasterSettings and returns its result.
        Return AppGlobals.MasterSettings.LoadItemGrpMaster(GroupCode)
    End Function
    ''' <summary>An item group whose parameters follow the company's own configuration.</summary>
    Private Enum enuParameterConfig
        ''' <summary>
        ''' Comp has the same value as DefaultConfig, so it can be compared directly with group
        ''' category values.
        ''' </summary>
        Comp = MasterConfig.EnumGrpCategory.DefaultConfig
    End Enum
    ''' <summary>
    ''' The master lookups and costing MixReport3.loadClAutoConfigured1 reaches through ap, which passes only the
    ''' parameters its report groups by; a parameter left out is not filtered on.
    ''' </summary>
    Private ReadOnly ap As New ParameterCosting
    ''' <summary>
    ''' Each method looks up AppGlobals.MasterData at call time and forwards its arguments
    ''' unchanged.
    ''' </summary>
    Private NotInheritable Class ParameterCosting
        Public Function MasterName2Code(ByVal MasterName As String, ByVal MasterType As Integer, Optional ByRef Vchtype As Long = 0) As Long
            ' Vchtype is passed on as given, with a default of 0 when the caller leaves it out.
            Return AppGlobals.MasterData.MasterName2Code(MasterName, MasterType, Vchtype)
        End Function
        Public Function MasterCode2ParGrpCode(ByVal Master_Code As Long) As Long
            Return AppGlobals.MasterData.MasterCode2ParGrpCode(Master_Code)
        End Function
        Public Function MasterParameterCode2Name(ByVal Master_Code As String) As String
            Return AppGlobals.MasterData.MasterParameterCode2Name(Master_Code)
        End Function
        Public Function ItemCostingValue(ByVal ItemCode As Long, ByVal MCCode As Long, ByVal Dated As Date) As Double
            Return AppGlobals.MasterData.ItemCostingValue(ItemCode, MCCode, Dated)
        End Function
        Public Function ItemCostingValueWithoutMC(ByVal ItemCode As Long, ByVal Dated As Date) As Double
            Return AppGlobals.MasterData.ItemCostingValueWithoutMC(ItemCode, Dated)
        End Function
        ''' <summary>
        ''' Parameters the caller leaves out reach the costing call as empty strings.
        ''' </summary>
        Public Function ItemParamCostingValue(ByVal ItemCode As Long, ByVal MCCode As Long, ByVal Dated As Date, ByVal qty As Double, ByVal Param1 As String, Optional ByVal Param2 As String = "", Optional ByVal Param3 As String = "", Optional ByVal Param4 As String = "", Optional ByVal Param5 As String = "") As Double
            Return AppGlobals.MasterData.ItemParamCostingValue(ItemCode, MCCode, Dated, qty, Param1, Param2, Param3, Param4, Param5)
        End Function
        Public Function ItemParamCostingValueWithoutMC(ByVal ItemCode As Long, ByVal Dated As Date, ByVal qty As Double, ByVal Param1 As String, Optional ByVal Param2 As String = "", Optional ByVal Param3 As String = "", Optional ByVal Param4 As String = "", Optional ByVal Param5 As String = "") As Double
            ' Same as ItemParamCostingValue, but without a material center code.
            Return AppGlobals.MasterData.ItemParamCostingValueWithoutMC(ItemCode, Dated, qty, Param1, Param2, Param3, Param4, Param5)
        End Function
    End Class
    ' MixReport3.loadQueryOnBarCode declares g, h, i and f as these: g the services and settings, h the figure
    ' format, f the SQL date, i the report steps and the report's own state.
    Private NotInheritable Class ReportServices
        ''' <summary>
        ''' These fields are captured when a ReportServices object is created and do not follow
        ''' later changes to AppGlobals.
        ''' </summary>
        Public ReadOnly [as] As MasterService = AppGlobals.MasterData
        Public ReadOnly av As MasterConfig = AppGlobals.MasterSettings
        Public ReadOnly bc As ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Public ReadOnly bq As ExecuteQuery = AppGlobals.QueryExecutor
    End Class
    Private NotInheritable Class FigureFormat
        ''' <summary>
        ''' Forwards to FormatAmount, like LetterForm1.
        ''' </summary>
        Public Function g(ByVal amount As Double, ByVal decimals As Double) As String
            Return FormatAmount(amount, decimals)
        End Function
    End Class
    Private NotInheritable Class SqlDates
        ''' <summary>
        ''' Forwards to FormatDateLiteral, like CDt1, with the same defaults.
        ''' </summary>
        Public Function b(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
            Return FormatDateLiteral(value, style, includeTime)
        End Function
    End Class
    Private NotInheritable Class ReportSteps
        ''' <summary>
        ''' Captured from AppGlobals.Session when the ReportSteps object is created.
        ''' </summary>
        Public ReadOnly bkj As StockValuationReport.ReportOptions = AppGlobals.Session
        ''' <summary>
        ''' Has the same value as CompanyDateTypeAD, like the constants of MixReport3.
        ''' </summary>
        Public Const bkx As String = CompanyDateTypeAD
        ''' <summary>The vchtype exclusion the report's WHERE clause starts with.</summary>
        Public bkp As String
        ''' <summary>The row counter the progress bar is stepped by.</summary>
        Public bki As Long
        ''' <summary>
        ''' Clears labels the same way as the MixReport3 label helpers, passing the ParamArray on as
        ''' one array.
        ''' </summary>
        Public Sub ad(ByVal ParamArray Args() As Object)
            ClearReportLabels(Args)
        End Sub
        ''' <summary>
        ''' Forwards to LoadColumnWidths, like ApplyColumnSettings.
        ''' </summary>
        Public Sub ai(ByVal ReportName As String, ByVal MastList As ListView)
            LoadColumnWidths(ReportName, MastList)
        End Sub
        ''' <summary>
        ''' Forwards to FormatCompanyDate, like FormatSpecialDate.
        ''' </summary>
        Public Function [as](ByVal value As Date) As String
            Return FormatCompanyDate(value)
        End Function
        ''' <summary>
        ''' Both bc and bk return GroupCodeWithUnderGroup's comma-terminated code list for the names
        ''' given.
        ''' </summary>
        Public Function bc(ByVal GroupNames As String) As String
            Return GroupCodeWithUnderGroup(GroupNames)
        End Function
        Public Function bk(ByVal GroupNames As String) As String
            Return GroupCodeWithUnderGroup(GroupNames)
        End Function
    End Class
#End Region
End Class
