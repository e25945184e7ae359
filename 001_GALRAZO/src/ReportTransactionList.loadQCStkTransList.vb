' Fills a ListView with stock-transfer vouchers (voucher type 5) and their QC status for the
' series and date range held in ReportFilters. When ReportFilters(6) is "Y" it queries item rows
' from tran2; otherwise it queries one row per voucher from tran1. It then walks the recordset and
' writes one list row per record, showing the voucher's header columns only on the first row of
' each voucher. Item quantities are summed into Throw_Total_Footer by column index. ReportReload
' and AppGlobals.reportAbort control the run: a call made after a load while RefreshReport is
' checked returns at once, and the loop stops early when reportAbort is set.
Imports System.Data.SqlClient
Imports System.io
Imports GALRAZO.CLS

Partial Public Class ReportTransactionList

    Public Sub loadQCStkTransList(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim CompanySettings As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        Dim DecimalSettings As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Const BSDate As String = CompanyDateTypeAD
        Dim rowindex As Long

        ' A load has already run and refresh is ticked, so the list is left as it is; the flags
        ' are set exactly as at normal completion and the progress bar is hidden.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If

        ' The Integer -1 is stored as the string "-1". It changes only when the tag series group
        ' is enabled and a master1 row is found, and it is used only in the "seriescode in (...)"
        ' clause.
        Dim mseries As String = -1


        If CompanySettings.GeneralDetails.EnableTagSeriesGroup Then
            Dim rs2 As New ADODB.Recordset
            rs2.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            ' The p1 value of the type-51 master1 record whose code is the configured
            ' TagSeriesGroup is inserted unchanged into an IN list later.
            Dim strSQLQuery As String = "select top 1 p1 from master1  where mastertype=51 and code =" & CompanySettings.GeneralDetails.TagSeriesGroup & " "
            rs2 = QueryExecutor.RunSqlQueryReturn(strSQLQuery, 1)
            If rs2.RecordCount > 0 Then
                mseries = rs2.Fields("p1").Value
            End If
            rs2.Close()
        End If


        ' Set before the list is rebuilt, so a later call with RefreshReport checked takes the
        ' early exit above.
        ReportReload = True

        MastList.Items.Clear()
        MastList.Refresh()
        MastList.Columns.Clear()

        LableHading.Text = "List of Stock Transfer for QC"
        ' Starting value for the previous-voucher check, so the first record is treated as a new
        ' voucher unless its vchcode equals this number.
        Dim lastmastercode As Double = CDbl("99999999999.99")

        ' Column order must match the order in which istr is filled below. For example, with both
        ' ReportFilters(5) and (6) set to "Y", Qty is column 5; with only (6) set, it is column 4.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Series", 80, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
        MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
        If ReportFilters(6) = "Y" Then
            MastList.Columns.Add("Item Name", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
        End If
        MastList.Columns.Add("Status", 150, HorizontalAlignment.Left)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.MultiSelect = True

        FitColumnWidth("QCStkTransList", MastList)

        ' Only the first ten slots are cleared and filled for each row.
        Dim istr(90) As String
        Dim strsql As String


        ' ReportFilters indices used here: 0 is the series name, 1 and 2 are the from and to
        ' dates, 3 and 4 are master1 column names for the party and the item, 5 shows the material
        ' centre, 6 shows items, and 8 includes unapproved vouchers. Values 3 and 4 are pasted
        ' directly into the SQL text.
        If ReportFilters(6) = "Y" Then
            strsql = " select SeriesCode,dated,vchtype,vchcode,vchno,srno , (select v40 from tran1 where vchcode= tran2.vchcode) as approvalstatus "
            strsql = strsql & ",(select " & ReportFilters(3) & " from master1 where code in (select v1 from tran1 where vchcode=tran2.vchcode)) as pname"
            strsql = strsql & ",mastercode1,(select " & ReportFilters(4) & " from master1 where code=tran2.mastercode1) as iname"
            strsql = strsql & ",mastercode2,(select name from master1 where code=tran2.mastercode2) as mcname"
            strsql = strsql & ",v4,(select name from master1 where code=tran2.v4) as Unit"
            ' qcEnable comes from SeriesConfig.b87. penDone is non-null when any VchQCItems row
            ' exists for the voucher, and these two values decide the Status text.
            strsql = strsql & ",(select b87 from SeriesConfig where code=tran2.SeriesCode) as qcEnable"
            strsql = strsql & ",(select top 1 vchcode from VchQCItems where vchcode=tran2.vchcode) as penDone"

            strsql = strsql & ",v145  from tran2 where vchtype=" & 5 & " and trantype=1 and srno<1000"

            ' With "Y", unfiltered vouchers stay in the list, and those with approvalstatus 0 are
            ' shown in maroon further down.
            If ReportFilters(8) = "N" Then
                strsql = strsql & " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & 5 & " )  "
            End If


            ' "--All Series--" applies no single-series filter; the tag group limits the series
            ' only when it is enabled. Any other name is converted to its code for voucher type 5.
            If ReportFilters(0) = "--All Series--" Then
                If CompanySettings.GeneralDetails.EnableTagSeriesGroup Then
                    strsql = strsql & " and seriescode in (" & mseries & ") "
                End If
            Else
                strsql = strsql & " and seriescode = " & MasterData.MasterSeriesName2Code(CStr(ReportFilters(0)), 5) & "  "
            End If

            strsql = strsql & " and dated >= " & SqlDate(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & SqlDate(CDate(ReportFilters(2)), 0, False) & " "
            strsql = strsql & " order by dated,vchno,vchcode"
        Else
            strsql = " select SeriesCode,dated,vchtype,vchcode,vchno , v40 as approvalstatus "
            strsql = strsql & ",(select " & ReportFilters(3) & " from master1 where code =tran1.v1) as pname"
            ' At voucher level, the material centre name is taken from tran1.v2 using the
            ' ReportFilters(3) column, not master1.name as in the item query.
            strsql = strsql & ",(select " & ReportFilters(3) & " from master1 where code =tran1.v2) as mcname"
            strsql = strsql & ",(select b87 from SeriesConfig where code=tran1.SeriesCode) as qcEnable"
            strsql = strsql & ",(select top 1 vchcode from VchQCItems where vchcode=tran1.vchcode) as penDone"
            strsql = strsql & " from tran1 where vchtype=" & 5 & " "
            If ReportFilters(8) = "N" Then
                strsql = strsql & " and (v40 <> 0 or approvalstatus=0) "
            End If

            If ReportFilters(0) = "--All Series--" Then
                If CompanySettings.GeneralDetails.EnableTagSeriesGroup Then
                    strsql = strsql & " and seriescode in (" & mseries & ") "
                End If
            Else
                strsql = strsql & " and seriescode = " & MasterData.MasterSeriesName2Code(CStr(ReportFilters(0)), 5) & "  "
            End If

            strsql = strsql & " and dated >= " & SqlDate(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & SqlDate(CDate(ReportFilters(2)), 0, False) & " "
            strsql = strsql & " order by dated,vchno,vchcode"

        End If
        Dim PRS As New ADODB.Recordset

        PRS = QueryExecutor.RunSqlQueryReturn(strsql, 1)

        ' Header labels are set after ReportFooterSettings so that these texts are the ones left
        ' showing.
        ReportFooterSettings(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


        Lbl_Header4.Text = "Series Name : " & ReportFilters(0)

        ' BSDate is bound to CompanyDateTypeAD, so PADdate is used only when the company date type
        ' equals that value; every other type gets dd-MM-yyyy.
        If AppGlobals.Comp_CompanyDateType = BSDate Then
            Lbl_Header5.Text = "From : " & PADdate(CDate(ReportFilters(1))) & " To : " & PADdate(CDate(ReportFilters(2)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If


        rowindex = 1

        While PRS.EOF = False
            If AppGlobals.reportAbort = True Then
                PRS.Close()
                Exit Sub
            End If
            ' Percentage of records reached, e.g. row 3 of 12 gives 25. An empty recordset never
            ' enters the loop, so this never divides by a zero count.
            PrgressBar.Value = (rowindex / PRS.RecordCount) * 100
            rowindex = rowindex + 1

            istr(0) = ""
            istr(1) = ""
            istr(2) = ""
            istr(3) = ""
            istr(4) = ""
            istr(5) = ""
            istr(6) = ""
            istr(7) = ""
            istr(8) = ""
            istr(9) = ""
            Dim mrow As Double = 0
            ' Records are ordered by dated, vchno, vchcode, so a voucher's item rows arrive
            ' together. Only the first of them gets the date, series, number, party and material
            ' centre.
            If lastmastercode <> PRS.Fields("vchcode").Value Then

                If AppGlobals.Comp_CompanyDateType = BSDate Then
                    istr(mrow) = PADdate(PRS.Fields("dated").Value)
                Else
                    istr(mrow) = Format(PRS.Fields("dated").Value, "dd-MM-yyyy")
                End If

                mrow = mrow + 1

                istr(mrow) = MasterData.MasterCode2Name(PRS.Fields("SeriesCode").Value)
                mrow = mrow + 1

                istr(mrow) = Trim(PRS.Fields("vchno").Value)
                mrow = mrow + 1


                If IsDBNull(PRS.Fields("pname").Value) = False Then

                    istr(mrow) = PRS.Fields("pname").Value
                    mrow = mrow + 1
                Else
                    istr(mrow) = ""
                    mrow = mrow + 1
                End If
                If ReportFilters(5) = "Y" Then
                    If IsDBNull(PRS.Fields("mcname").Value) = False Then istr(mrow) = PRS.Fields("mcname").Value
                    mrow = mrow + 1
                End If

            Else
                ' Continuation rows advance mrow by the same count as the branch above, so the
                ' item and status values still land under their own columns.
                istr(mrow) = ""
                mrow = mrow + 1
                istr(mrow) = ""
                mrow = mrow + 1
                istr(mrow) = ""
                mrow = mrow + 1
                istr(mrow) = ""
                mrow = mrow + 1
                If ReportFilters(5) = "Y" Then
                    istr(mrow) = " "
                    mrow = mrow + 1
                End If
            End If

            If ReportFilters(6) = "Y" Then
                istr(mrow) = PRS.Fields("iname").Value
                mrow = mrow + 1

                istr(mrow) = DecimalPoint(PRS.Fields("v145").Value, DecimalSettings.QtyDecimal)
                ' The total slot shares the Qty column index. A blank slot is seeded with 0, and
                ' the running sum is rounded to 2 places on each row; for example, 2.5 followed by
                ' 1.25 gives 3.75.
                If Len(Trim(Throw_Total_Footer(mrow))) = 0 Then Throw_Total_Footer(mrow) = 0
                Throw_Total_Footer(mrow) = RoundAmount(CDbl(Throw_Total_Footer(mrow)) + CDbl(PRS.Fields("v145").Value), 2)
                mrow = mrow + 1

                istr(mrow) = PRS.Fields("Unit").Value
                mrow = mrow + 1
            End If

            ' Status is written only on a voucher's first row: "Not Required" when qcEnable is 0,
            ' otherwise "Done" if a QC item exists and "Pending" if none does.
            If lastmastercode <> PRS.Fields("vchcode").Value Then
                If PRS.Fields("qcEnable").Value = 0 Then
                    istr(mrow) = "Not Required"
                ElseIf PRS.Fields("qcEnable").Value <> 0 Then
                    If Not IsDBNull(PRS.Fields("penDone").Value) Then
                        istr(mrow) = "Done"
                    Else
                        istr(mrow) = "Pending"
                    End If
                End If
                mrow = mrow + 1
            End If


            ' Updated only after both comparisons, so the checks at the header and the status
            ' blocks see the same previous voucher.
            lastmastercode = PRS.Fields("vchcode").Value

            Dim lvitem As New ListViewItem(istr)
            ' The Tag format is vchcode;seriescode;5;qcEnable; with a trailing semicolon.
            lvitem.Tag = PRS.Fields("Vchcode").Value & ";" & PRS.Fields("SeriesCode").Value & ";" & 5 & ";" & PRS.Fields("qcEnable").Value & ";"
            If ReportFilters(8) = "Y" And PRS.Fields("approvalstatus").Value = 0 Then lvitem.ForeColor = Color.Maroon


            MastList.Items.Add(lvitem)
            PRS.MoveNext()

        End While
        PRS.Close()


        ' Same flag settings as the early-exit path. The abort exit inside the loop returns
        ' without hiding the progress bar.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
