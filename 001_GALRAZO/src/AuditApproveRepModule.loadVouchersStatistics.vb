' Fills a ListView with a voucher-count report: one row per voucher type enabled for the current
' edition and feature settings, a Total column, and twelve month columns in fiscal order starting
' at April, or at Shrawan when the company uses the Nepali calendar. The single method first
' builds parallel arrays of type labels and numeric type codes, then sets up the columns, then
' runs one grouped query per type against tran1, limited to the date range in ReportFilters items
' 0 and 1, and folds the rows into per-month counters. Column totals build up as text in
' Throw_Total_Footer, with indices 1 to 13 matching the row's Total and month columns.
' ReportReload is passed ByRef and set True on every build, so a later call with RefreshReport
' checked skips the rebuild and only resets the progress state. AppGlobals.reportAbort is cleared
' before the query loop and checked on every row, which stops a build that is under way.
Partial Public Class AuditApproveRepModule
    Public Sub loadVouchersStatistics(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar,
                                      ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String,
                                      ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label,
                                      ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label,
                                      ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label,
                                      ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label,
                                      ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Row counter for the progress bar, restarted at 1 for each voucher type's recordset. It
        ' is a local, separate from AppGlobals.tmpentercnt, which this method sets to True.
        Dim tmpentercnt As Long


        ' Taken when the refresh box is checked and a previous call already built the report. The
        ' list is left as it is and only the abort flag and progress bar are reset. The Else path
        ' sets ReportReload to True first, so the next such call lands here.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' Lets pending window messages run so the hidden progress bar repaints before the
            ' method returns.
            Application.DoEvents()
        Else : ReportReload = True

            LableHading.Text = "VouchersStatistics"
            ' Columns are cleared as well as items because the column set depends on the calendar
            ' type, and the columns would otherwise be added again on every rebuild.
            MastList.Items.Clear() : MastList.Refresh() : MastList.Columns.Clear()
            ReportHeadingSetting(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Call Reset_Variables()

            ' VcharType holds the row labels and VcharTypeNo the matching vchtype codes queried in
            ' tran1. Both are filled in parallel at index VchCnt, which ends as the number of
            ' enabled types. The 31 possible entries exactly fill indices 0 to 30, so adding a
            ' type needs larger arrays. The order of the If blocks below is the row order in the
            ' list.
            Dim VcharType(30) As Object, VcharTypeNo(30) As Object, VchCnt As Integer = 0
            ' Each block compares the current edition against an edition level, so a type appears
            ' when the current edition is at or above that level and, where one is named, its
            ' feature flag is on. For example, Sale_Voucher (code 11) needs Standard or higher and
            ' no flag.
            If Edition_Standard <= AppGlobals.CurrentEdition And ObjFeatures.EnableSalePurcQuotation = True Then
                VcharType(VchCnt) = Sale_Voucher_Quotation : VcharTypeNo(VchCnt) = 26 : VchCnt = VchCnt + 1
            End If
            If Edition_Standard <= AppGlobals.CurrentEdition And ObjFeatures.EnableSalePurOrder = True Then
                VcharType(VchCnt) = Sale_Voucher_Order : VcharTypeNo(VchCnt) = 12 : VchCnt = VchCnt + 1
            End If
            If Edition_Standard <= AppGlobals.CurrentEdition Then
                VcharType(VchCnt) = Sale_Voucher : VcharTypeNo(VchCnt) = 11 : VchCnt = VchCnt + 1
            End If
            If Edition_Lite <= AppGlobals.CurrentEdition Then
                VcharType(VchCnt) = Credit_NOte_Sale_Return : VcharTypeNo(VchCnt) = 9 : VchCnt = VchCnt + 1
            End If
            If Edition_Basic <= AppGlobals.CurrentEdition Then
                VcharType(VchCnt) = Receipt_Voucher : VcharTypeNo(VchCnt) = 3 : VchCnt = VchCnt + 1
            End If
            If Edition_Standard <= AppGlobals.CurrentEdition And ObjFeatures.EnablePurcQuotation = True Then
                VcharType(VchCnt) = Purchase_Voucher_Quotation : VcharTypeNo(VchCnt) = 27 : VchCnt = VchCnt + 1
            End If
            If Edition_Standard <= AppGlobals.CurrentEdition And ObjFeatures.EnablePurcOrder = True Then
                VcharType(VchCnt) = Purchase_Voucher_Order : VcharTypeNo(VchCnt) = 13 : VchCnt = VchCnt + 1
            End If
            If Edition_Enterprise <= AppGlobals.CurrentEdition And ObjFeatures.EnableGatePassSystem = True Then
                VcharType(VchCnt) = Gate_Pass_Inwards : VcharTypeNo(VchCnt) = 29 : VchCnt = VchCnt + 1
            End If
            If Edition_Enterprise <= AppGlobals.CurrentEdition And ObjFeatures.EnableGatePassSystem = True Then
                VcharType(VchCnt) = Gate_Pass_Outwards : VcharTypeNo(VchCnt) = 28 : VchCnt = VchCnt + 1
            End If
            If Edition_Standard <= AppGlobals.CurrentEdition Then
                VcharType(VchCnt) = Sales_Challan_Voucher : VcharTypeNo(VchCnt) = 4 : VchCnt = VchCnt + 1
            End If
            If Edition_Standard <= AppGlobals.CurrentEdition Then
                ' Direct-transfer challans need both the job-work-out feature and its
                ' direct-transfer option, on top of the Standard edition.
                If ObjFeatures.EnableJobWorkOutSite = True And ObjFeatures.udtInvJobworkOutDet.EnableJobWorkOutDirectTransfer = True Then
                    VcharType(VchCnt) = Sales_Challan_Voucher_Direct_Transfer : VcharTypeNo(VchCnt) = 39 : VchCnt = VchCnt + 1
                End If
            End If
            If Edition_Basic <= AppGlobals.CurrentEdition Then
                VcharType(VchCnt) = Purchase_Voucher : VcharTypeNo(VchCnt) = 2 : VchCnt = VchCnt + 1
            End If
            If Edition_Basic <= AppGlobals.CurrentEdition Then
                VcharType(VchCnt) = Debit_Note_Purchase_Return : VcharTypeNo(VchCnt) = 10 : VchCnt = VchCnt + 1
            End If
            If Edition_Basic <= AppGlobals.CurrentEdition Then
                VcharType(VchCnt) = Payment_Voucher : VcharTypeNo(VchCnt) = 14 : VchCnt = VchCnt + 1
            End If
            If Edition_Basic <= AppGlobals.CurrentEdition Then
                VcharType(VchCnt) = Journal_Voucher : VcharTypeNo(VchCnt) = 19 : VchCnt = VchCnt + 1
            End If
            If Edition_Basic <= AppGlobals.CurrentEdition Then
                VcharType(VchCnt) = Sales_Tran_Without_Inv : VcharTypeNo(VchCnt) = 16 : VchCnt = VchCnt + 1
            End If
            If Edition_Basic <= AppGlobals.CurrentEdition Then
                VcharType(VchCnt) = Purc_Tran_Without_Inv : VcharTypeNo(VchCnt) = 15 : VchCnt = VchCnt + 1
            End If
            If Edition_Basic <= AppGlobals.CurrentEdition Then
                VcharType(VchCnt) = Contra_Voucher : VcharTypeNo(VchCnt) = 17 : VchCnt = VchCnt + 1
            End If
            If Edition_Basic <= AppGlobals.CurrentEdition Then
                VcharType(VchCnt) = Delivery : VcharTypeNo(VchCnt) = 18 : VchCnt = VchCnt + 1
            End If
            If Edition_Basic <= AppGlobals.CurrentEdition Then
                VcharType(VchCnt) = Purchase_Challan_Voucher : VcharTypeNo(VchCnt) = 5 : VchCnt = VchCnt + 1
            End If
            If Edition_Lite <= AppGlobals.CurrentEdition Then
                VcharType(VchCnt) = Stock_Journal_Voucher : VcharTypeNo(VchCnt) = 8 : VchCnt = VchCnt + 1
            End If
            If Edition_Standard <= AppGlobals.CurrentEdition And ObjFeatures.EnableManufactureFeatures = True Then
                VcharType(VchCnt) = Production_Voucher : VcharTypeNo(VchCnt) = 6 : VchCnt = VchCnt + 1
            End If
            If Edition_Standard <= AppGlobals.CurrentEdition And ObjFeatures.EnableManufactureFeatures = True Then
                VcharType(VchCnt) = Raw_Material_Requisition : VcharTypeNo(VchCnt) = 7 : VchCnt = VchCnt + 1
            End If
            If Edition_Standard <= AppGlobals.CurrentEdition Then
                ' Stock verification is gated by a transaction setting rather than an ObjFeatures
                ' flag.
                If ObjTrans.TransactionDetails.PStk_Verification = True Then
                    VcharType(VchCnt) = Stock_Verification_Voucher : VcharTypeNo(VchCnt) = 36 : VchCnt = VchCnt + 1
                End If
            End If
            If Edition_Standard <= AppGlobals.CurrentEdition And ObjFeatures.EnablePackingList = True Then
                VcharType(VchCnt) = Packing_List : VcharTypeNo(VchCnt) = 35 : VchCnt = VchCnt + 1
            End If
            If Edition_Enterprise <= AppGlobals.CurrentEdition And ObjFeatures.EnableIndent = True Then
                VcharType(VchCnt) = Master_Indent : VcharTypeNo(VchCnt) = 31 : VchCnt = VchCnt + 1
            End If
            ' Work orders need the Enterprise edition plus both the work-order and manufacture
            ' flags.
            If Edition_Enterprise <= AppGlobals.CurrentEdition And ObjFeatures.EnableWorkOrder = True And ObjFeatures.EnableManufactureFeatures = True Then
                VcharType(VchCnt) = Work_Order : VcharTypeNo(VchCnt) = 30 : VchCnt = VchCnt + 1
            End If
            ' There is no edition test here: job cards depend only on the feature flag. From here
            ' on, labels are literal strings rather than named values.
            If ObjFeatures.EnableJobCardNo = True Then
                VcharType(VchCnt) = "Open Job Card Creation" : VcharTypeNo(VchCnt) = 42 : VchCnt = VchCnt + 1
            End If
            If Edition_Enterprise <= AppGlobals.CurrentEdition And ObjFeatures.EnableInternalChalanSystem = True Then
                VcharType(VchCnt) = "Internal Challan Issue" : VcharTypeNo(VchCnt) = 40 : VchCnt = VchCnt + 1
            End If
            If Edition_Enterprise <= AppGlobals.CurrentEdition And ObjFeatures.EnableInternalChalanSystem = True Then
                VcharType(VchCnt) = "Internal Challan Receipt" : VcharTypeNo(VchCnt) = 41 : VchCnt = VchCnt + 1
            End If
            If Edition_Enterprise <= AppGlobals.CurrentEdition And ObjFeatures.EnableWeighBridge = True Then
                VcharType(VchCnt) = "Weigh Bridge" : VcharTypeNo(VchCnt) = 43 : VchCnt = VchCnt + 1
            End If

            MastList.Columns.Add("Voucher Type", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Total", 100, HorizontalAlignment.Right)
            ' Month columns run in fiscal order starting at the fourth month, so column 2 holds
            ' month 4 and column 13 holds month 3. The Tmp4 to Tmp3 counters below are written
            ' into MastData in the same order.
            If AppGlobals.Comp_CompanyDateType = Nepali_Calendar Then
                MastList.Columns.Add("Shrawan", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Bhadra", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Aswin", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Kartik", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Mansir", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Paush", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Magh", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Falgun", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Chaitra", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Baishakh", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Jestha", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Asar", 70, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Apr", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("May", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Jun", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Jul", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Aug", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Sep", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Oct", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Nov", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Dec", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Jan", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Feb", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Mar", 70, HorizontalAlignment.Right)
            End If
            MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True
            ' Called only after every column exists, so it works on the final column set for this
            ' report name.
            LoadSizes("VouchersStatistics", MastList)

            ' Reused for every row. Indices 0 to 13 are all rewritten on each pass, matching the
            ' 14 columns, so no value carries over from the previous type.
            Dim MastData(100) As String
            ReportHeadingSetting(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' The row loop checks this flag on every row and leaves when it is True, so it must be
            ' False before the first query.
            AppGlobals.reportAbort = False
            ' Search is appended after the vchtype condition and bounds dated at both ends, taking
            ' the form " and dated>=<from>  and dated <= <to> ". ReportFilters items 0 and 1 must
            ' convert with CDate, or the call fails before any query runs.
            Dim tmpCriteria() As String = {" and dated>=",
                                        Date_Value(CDate(ReportFilters.Item(0)), 0, False),
                                        "  and dated <= ", Date_Value(CDate(ReportFilters.Item(1)), 0, False),
                                        " "
                                      }, Search As String = Join(tmpCriteria, "")


            Lbl_Header2.Text = " Fiscal Year from : " & Miti_Date(CDate(ReportFilters.Item(0))) & "  to  " & Miti_Date(CDate(ReportFilters.Item(1)))

            For i As Integer = 0 To VchCnt - 1
                ' Tmp1 to Tmp12 hold the count for month number 1 to 12 of the current type, and
                ' TotalVoucher holds their sum. All of them restart at 0 for each type.
                Dim Tmp4 As Double = 0, Tmp5 As Double = 0, Tmp6 As Double = 0, Tmp7 As Double = 0, Tmp8 As Double = 0, Tmp9 As Double = 0,
                    Tmp10 As Double = 0, Tmp11 As Double = 0, Tmp12 As Double = 0, Tmp1 As Double = 0, Tmp2 As Double = 0, Tmp3 As Double = 0,
                    TotalVoucher As Double = 0
                Dim StrQuery As String
                ' For the Nepali calendar, rows are grouped by exact date because the database's
                ' month() gives Gregorian months; each day's count is mapped to its Nepali month
                ' below. Otherwise the database groups by month(dated), giving at most one row per
                ' month.
                If AppGlobals.Comp_CompanyDateType = Nepali_Calendar Then
                    StrQuery = "select dated,count(vchcode) as cnt1,vchtype from tran1 where vchtype=" & VcharTypeNo(i) & " " & Search & "  group by dated ,vchtype"
                Else
                    StrQuery = "select month(dated),count(vchcode) as cnt1,vchtype from tran1 where vchtype=" & VcharTypeNo(i) & " " & Search & "  group by month(dated) ,vchtype"
                End If
                Dim rsMoth As New ADODB.Recordset
                ' tmpentercnt restarts at 1 so each type drives the progress bar from the start.
                rsMoth = QueryExecutor.RunSqlQueryReturn(StrQuery, 1) : tmpentercnt = 1

                ' A type with no vouchers in the range skips the loop and still gets a row of
                ' zeros.
                If rsMoth.RecordCount > 0 Then
                    Do While rsMoth.EOF = False
                        ' Exit For leaves the outer loop over types, not just this recordset. On
                        ' abort, the current type's row is not added and later types are skipped.
                        If AppGlobals.reportAbort = True Then Exit For
                        ' With 3 rows the bar shows 33, 67 and then 100, since the Double is
                        ' rounded when assigned to the integer Value.
                        PrgressBar.Value = ((tmpentercnt) / rsMoth.RecordCount) * 100 : tmpentercnt = tmpentercnt + 1

                        If AppGlobals.Comp_CompanyDateType = Nepali_Calendar Then
                            Dim ItemMonth As Integer = 0
                            ' Several days can fall in the same Nepali month, so counts are added
                            ' rather than assigned. For example, two days in month 4 with counts 2
                            ' and 5 give Tmp4 = 7 and add 7 to TotalVoucher.
                            ItemMonth = Get_Miti_Month_Value(CDate(rsMoth.Fields("dated").Value))
                            ' Month value 4 feeds Tmp4, which goes to the first month column,
                            ' Shrawan.
                            If ItemMonth = 4 Then Tmp4 = Tmp4 + rsMoth.Fields("cnt1").Value : TotalVoucher = TotalVoucher + rsMoth.Fields("cnt1").Value
                            If ItemMonth = 5 Then Tmp5 = Tmp5 + rsMoth.Fields("cnt1").Value : TotalVoucher = TotalVoucher + rsMoth.Fields("cnt1").Value
                            If ItemMonth = 6 Then Tmp6 = Tmp6 + rsMoth.Fields("cnt1").Value : TotalVoucher = TotalVoucher + rsMoth.Fields("cnt1").Value
                            If ItemMonth = 7 Then Tmp7 = Tmp7 + rsMoth.Fields("cnt1").Value : TotalVoucher = TotalVoucher + rsMoth.Fields("cnt1").Value
                            If ItemMonth = 8 Then Tmp8 = Tmp8 + rsMoth.Fields("cnt1").Value : TotalVoucher = TotalVoucher + rsMoth.Fields("cnt1").Value
                            If ItemMonth = 9 Then Tmp9 = Tmp9 + rsMoth.Fields("cnt1").Value : TotalVoucher = TotalVoucher + rsMoth.Fields("cnt1").Value
                            If ItemMonth = 10 Then Tmp10 = Tmp10 + rsMoth.Fields("cnt1").Value : TotalVoucher = TotalVoucher + rsMoth.Fields("cnt1").Value
                            If ItemMonth = 11 Then Tmp11 = Tmp11 + rsMoth.Fields("cnt1").Value : TotalVoucher = TotalVoucher + rsMoth.Fields("cnt1").Value
                            If ItemMonth = 12 Then Tmp12 = Tmp12 + rsMoth.Fields("cnt1").Value : TotalVoucher = TotalVoucher + rsMoth.Fields("cnt1").Value
                            If ItemMonth = 1 Then Tmp1 = Tmp1 + rsMoth.Fields("cnt1").Value : TotalVoucher = TotalVoucher + rsMoth.Fields("cnt1").Value
                            If ItemMonth = 2 Then Tmp2 = Tmp2 + rsMoth.Fields("cnt1").Value : TotalVoucher = TotalVoucher + rsMoth.Fields("cnt1").Value
                            If ItemMonth = 3 Then Tmp3 = Tmp3 + rsMoth.Fields("cnt1").Value : TotalVoucher = TotalVoucher + rsMoth.Fields("cnt1").Value
                        Else
                            ' Grouping by month(dated) yields one row per month, so plain
                            ' assignment is enough here. For example, a row with month 4 and cnt1
                            ' = 9 sets Tmp4 to 9 and adds 9 to TotalVoucher.
                            If rsMoth.Fields(0).Value = "4" Then
                                Tmp4 = rsMoth.Fields("cnt1").Value : TotalVoucher += Tmp4
                            End If
                            If rsMoth.Fields(0).Value = "5" Then
                                Tmp5 = rsMoth.Fields("cnt1").Value : TotalVoucher += Tmp5
                            End If
                            If rsMoth.Fields(0).Value = "6" Then
                                ' The plus in +Tmp6 is unary and leaves the value unchanged, so
                                ' these lines add just like the += lines above.
                                Tmp6 = rsMoth.Fields("cnt1").Value : TotalVoucher += +Tmp6
                            End If
                            If rsMoth.Fields(0).Value = "7" Then
                                Tmp7 = rsMoth.Fields("cnt1").Value : TotalVoucher += +Tmp7
                            End If
                            If rsMoth.Fields(0).Value = "8" Then
                                Tmp8 = rsMoth.Fields("cnt1").Value : TotalVoucher += +Tmp8
                            End If
                            If rsMoth.Fields(0).Value = "9" Then
                                Tmp9 = rsMoth.Fields("cnt1").Value : TotalVoucher += +Tmp9
                            End If
                            If rsMoth.Fields(0).Value = "10" Then
                                Tmp10 = rsMoth.Fields("cnt1").Value : TotalVoucher += +Tmp10
                            End If
                            If rsMoth.Fields(0).Value = "11" Then
                                Tmp11 = rsMoth.Fields("cnt1").Value : TotalVoucher += +Tmp11
                            End If
                            If rsMoth.Fields(0).Value = "12" Then
                                Tmp12 = rsMoth.Fields("cnt1").Value : TotalVoucher += +Tmp12
                            End If
                            If rsMoth.Fields(0).Value = "1" Then
                                Tmp1 = rsMoth.Fields("cnt1").Value : TotalVoucher += +Tmp1
                            End If
                            If rsMoth.Fields(0).Value = "2" Then
                                Tmp2 = rsMoth.Fields("cnt1").Value : TotalVoucher += +Tmp2
                            End If
                            If rsMoth.Fields(0).Value = "3" Then
                                Tmp3 = rsMoth.Fields("cnt1").Value : TotalVoucher += +Tmp3
                            End If

                        End If

                        ' Advances the recordset; without it the Do While would never reach EOF.
                        rsMoth.MoveNext()
                    Loop
                End If
                MastData(0) = VcharType(i)
                ' The Doubles are stored in a String array, so they appear in their default string
                ' form, for example 12 rather than 12.00.
                MastData(1) = TotalVoucher
                ' A blank footer slot is set to 0 first because CDbl on an empty or whitespace
                ' string throws. After that, the slot holds the running column total as text.
                If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                ' Index 1 is the grand total of the Total column. For example, rows with totals 10
                ' and 5 leave "15" here. Indices 2 to 13 below follow the month columns in the
                ' same order as MastData.
                Throw_Total_Footer(1) = Rounded(CDbl(Throw_Total_Footer(1)) + TotalVoucher, 2)

                MastData(2) = Tmp4
                If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                Throw_Total_Footer(2) = Rounded(CDbl(Throw_Total_Footer(2)) + Tmp4, 2)


                MastData(3) = Tmp5
                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                Throw_Total_Footer(3) = Rounded(CDbl(Throw_Total_Footer(3)) + Tmp5, 2)

                MastData(4) = Tmp6
                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                Throw_Total_Footer(4) = Rounded(CDbl(Throw_Total_Footer(4)) + Tmp6, 2)

                MastData(5) = Tmp7
                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                Throw_Total_Footer(5) = Rounded(CDbl(Throw_Total_Footer(5)) + Tmp7, 2)

                MastData(6) = Tmp8
                If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                Throw_Total_Footer(6) = Rounded(CDbl(Throw_Total_Footer(6)) + Tmp8, 2)

                MastData(7) = Tmp9
                If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                Throw_Total_Footer(7) = Rounded(CDbl(Throw_Total_Footer(7)) + Tmp9, 2)

                MastData(8) = Tmp10
                If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                Throw_Total_Footer(8) = Rounded(CDbl(Throw_Total_Footer(8)) + Tmp10, 2)

                MastData(9) = Tmp11
                If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                Throw_Total_Footer(9) = Rounded(CDbl(Throw_Total_Footer(9)) + Tmp11, 2)

                MastData(10) = Tmp12
                If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                Throw_Total_Footer(10) = Rounded(CDbl(Throw_Total_Footer(10)) + Tmp12, 2)

                MastData(11) = Tmp1
                If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                Throw_Total_Footer(11) = Rounded(CDbl(Throw_Total_Footer(11)) + Tmp1, 2)

                MastData(12) = Tmp2
                If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                Throw_Total_Footer(12) = Rounded(CDbl(Throw_Total_Footer(12)) + Tmp2, 2)

                MastData(13) = Tmp3
                If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                Throw_Total_Footer(13) = Rounded(CDbl(Throw_Total_Footer(13)) + Tmp3, 2)

                ' The tag carries the type code followed by a semicolon, for example "11;" for the
                ' sale voucher row.
                Dim LstItem As New ListViewItem(MastData)
                LstItem.Tag = VcharTypeNo(i) & ";"
                MastList.Items.Add(LstItem)


            Next
        End If
        ' Runs on both paths. Afterwards reportAbort is True again and the progress bar is hidden,
        ' and DoEvents lets the form repaint the finished list.
        AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub
End Class
