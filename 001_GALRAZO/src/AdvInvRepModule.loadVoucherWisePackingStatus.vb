' Builds a packing status report of sales and sale challan vouchers into a ListView, or stops a
' build already under way. The first call sets ReportReload, so a later call with the refresh box
' checked only raises reportAbort, which the row loop checks before each record. Otherwise the
' method resets the list columns and builds one SQL query from ReportFilters: from date, to date,
' voucher type, then pack status. It writes the header labels and adds one row per record, with
' the voucher key fields kept in the row Tag.
Imports ADODB
Imports BL

Partial Public Class AdvInvRepModule
    Public Sub loadVoucherWisePackingStatus(ByRef LableHading As Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As System.String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As System.String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim LedCnt As Long
        ' This branch only sets the shared flags, so a build that is already running exits at its
        ' next reportAbort check.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True 'release focus
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
            LableHading.Text = "Packing Status Report"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            Dim SNO As Double = 0

            MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No.", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Party Name", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Pack Status", 100, HorizontalAlignment.Left)

            Call FillColumnHeaders(MastList)
            MastList.View = View.Details

            MastList.GridLines = True
            MastList.FullRowSelect = True

            'Reads Condition Fields From Database To Decide Which Fields will be Defined as Columns
            Call GetLvColumnsCondition("VoucherWisePackingStatus", MastList)

            ' Each row fills only slots 0 to 3, and the loop clears slots 0 to 6, so the rest of
            ' the 21 slots stay empty.
            Dim TmpArr(20) As String

            MastList.BeginUpdate()
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            Dim LvItm As System.Windows.Forms.ListViewItem

            Dim sqlStr As String = "  select SeriesCode,vchtype,dated,vchcode,vchno,"
            sqlStr += "(select name from master1 where master1.code=tran1.v1) as partyname,"
            sqlStr += " PackStatus from tran1 where"
            ' ReportFilters(0) and ReportFilters(1) bound the voucher date at both ends, so
            ' vouchers dated on either end date are included.
            sqlStr += " dated >= " + funcFormatDate(CDate(ReportFilters(0)), 0, False) + "  and dated <= " + funcFormatDate(CDate(ReportFilters(1)), 0, False) + ""

            ' BOTH takes the sales and the sale challans together. A filter value not listed here
            ' adds no condition.
            If ReportFilters(2) = "BOTH" Then
                sqlStr += " and (vchtype=" & 9 & " or (vchtype=" & 11 & " AND RECTYPE=8)) "
            ElseIf ReportFilters(2) = "SALE" Then
                sqlStr += " and vchtype=" & 9 & " "
            ElseIf ReportFilters(2) = "SALE CHALLAN" Then
                sqlStr += " and vchtype=" & 11 & " AND RECTYPE=8 "
            End If

            ' The status text is matched to the stored codes 0, 1 and 2; ALL or any other text
            ' adds no condition.
            If ReportFilters(3) = "ALL" Then
                sqlStr += " "
            ElseIf ReportFilters(3) = "PENDING" Then
                sqlStr += " and PackStatus=0 "
            ElseIf ReportFilters(3) = "PACKED" Then
                sqlStr += " and PackStatus=1 "
            ElseIf ReportFilters(3) = "SEMI PACKED" Then
                sqlStr += "  and PackStatus=2 "
            End If
            sqlStr += "   order by dated,vchno,vchcode "

            Dim recm1 As ADODB.Recordset = Nothing
            recm1 = New ADODB.Recordset

            ' The Recordset created just above is replaced by the one the query returns.
            recm1 = QueryExecutor.RunSqlQueryReturn(sqlStr, 1)

            Lbl_Header4.Text = "VchType Name : " & ReportFilters(2)
            If Comp_CompanyDateType = English Then
                Lbl_Header5.Text = "From : " & FormatEnglishDate(CDate(ReportFilters(0))) & " To : " & FormatEnglishDate(CDate(ReportFilters(1)))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
            End If

            LedCnt = 1
            While recm1.EOF <> True
                ' Rows added before the abort stay in the list.
                If reportAbort = True Then
                    Exit While
                End If
                ' The bar shows the share of records reached so far. For example, with 50 records
                ' the first pass sets 2 and the last sets 100.
                PrgressBar.Value = (LedCnt / recm1.RecordCount) * 100
                LedCnt = LedCnt + 1

                TmpArr(0) = ""
                TmpArr(1) = ""
                TmpArr(2) = ""
                TmpArr(3) = ""
                TmpArr(4) = ""
                TmpArr(5) = ""
                TmpArr(6) = ""

                ' SNO is the column index and restarts at 0 for each record; it ends at 4 after
                ' the four writes.
                SNO = 0

                If Comp_CompanyDateType = English Then
                    TmpArr(SNO) = FormatEnglishDate(CDate(recm1.Fields("dated").Value))
                Else
                    TmpArr(SNO) = Format(recm1.Fields("dated").Value, "dd-MM-yyyy")
                End If

                SNO += 1

                TmpArr(SNO) = Trim(CStr(recm1.Fields("vchno").Value))
                SNO += 1

                TmpArr(SNO) = If(IsDBNull(recm1.Fields("PartyName").Value), "", CStr(recm1.Fields("PartyName").Value))
                SNO += 1

                ' Code 0 reads UnPacked and 1 reads Packed; 2 or any other code reads SemiPacked.
                If recm1.Fields("packstatus").Value = 0 Then
                    TmpArr(SNO) = "UnPacked"
                    SNO += 1
                ElseIf recm1.Fields("packstatus").Value = 1 Then
                    TmpArr(SNO) = "Packed"
                    SNO += 1
                Else
                    TmpArr(SNO) = "SemiPacked"
                    SNO += 1
                End If

                ' TmpArr is passed before the item is built, so the row holds TmpArr as it stands
                ' after this call.
                Call PopulateLvEntries(MastList, TmpArr, recm1.Fields("vchcode").Value, 1, 1, 1, recm1.Fields("seriescode").Value)
                LvItm = New System.Windows.Forms.ListViewItem(TmpArr)

                ' The Tag holds vchcode;vchtype;seriescode;packstatus; with a trailing semicolon,
                ' so splitting it on ';' gives five parts and the last one is empty.
                LvItm.Tag = recm1.Fields("vchcode").Value & ";" & recm1.Fields("vchtype").Value & ";" & recm1.Fields("seriescode").Value & ";" & recm1.Fields("packstatus").Value & ";"

                MastList.Items.Add(LvItm)
                recm1.MoveNext()

            End While
            recm1.Close()
        End If

        ' This runs on both paths and closes the BeginUpdate of the build path.
        MastList.EndUpdate()

        tmpentercnt = True
        'release focus
        reportAbort = True
        ' Both paths end by raising the flags and hiding the progress bar.
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
