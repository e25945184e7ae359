' Builds a party-wise sales transaction list in a ListView, with one row per voucher for the party
' named in ReportFilters(0) between the dates in ReportFilters(3) and ReportFilters(4). When
' ReportFilters(1) is "Y", the list is also narrowed by ReportFilters(2). The assembled SQL sums
' quantity and amount per voucher. The row loop shows those sums as positive figures and adds them
' into Throw_Total_Footer, whose slots match the ListView column positions. ReportReload and the
' RefreshReport checkbox decide whether a call rebuilds the report or only sets the abort flags;
' either way AppGlobals.tmpentercnt and AppGlobals.reportAbort end up True and the progress bar is
' hidden.
Imports System.Windows.Forms

Partial Public Class MixReport
#Region "Bank Transaction Report "


    ''' <summary>
    ''' ReportReload is ByRef, so the caller sees it set to True after a rebuild; a later call with
    ''' RefreshReport checked then takes the first branch and skips the query entirely.
    ''' </summary>
    Public Sub loadOnclickPartyWiseTransSaleAnalysis(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim i As Long
        Dim objMastLed As GALRAZO.MasterService = AppGlobals.MasterData
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Marking the report as loaded here means the next refresh-checked call will only
            ' raise the abort flags instead of rebuilding.
            ReportReload = True

            LableHading.Text = "Party Transaction Sales Analysis"

            'report heading
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            clearrptlabel(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' ReportFilters(5) chooses the layout: "Y" gives five columns (date, voucher,
            ' quantity, unit, amount) and "N" gives three with a wide amount column. Any other
            ' value adds no columns, though rows are still filled below.
            If ReportFilters(5) = "Y" Then
                MastList.Columns.Add("Date", 222, HorizontalAlignment.Left)
                MastList.Columns.Add("Vch No.", 222, HorizontalAlignment.Right)
                MastList.Columns.Add("Qty.", 222, HorizontalAlignment.Right)
                MastList.Columns.Add("Unit", 222, HorizontalAlignment.Left)
                MastList.Columns.Add("Amount", 222, HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "N" Then
                MastList.Columns.Add("Date", 150, HorizontalAlignment.Left)
                MastList.Columns.Add("Vch No.", 150, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 810, HorizontalAlignment.Right)
            End If
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            Dim totalcolcnt As Integer

            Dim Rsrep As ADODB.Recordset

            Dim RepCols(14) As String
            Dim LvItem As ListViewItem

            Dim MainStr As String
            setReportCol("OnclickPartyWiseTransSaleAnalysis", MastList)


            ' The two query branches differ only in the extra tran1.v2 condition, drawn from
            ' ReportFilters(2) through MasterName2Code. Each correlated subquery sums tran2 v145
            ' or v3 over the voucher's rows with trantype 1. The INNER JOIN plus GROUP BY on the
            ' voucher columns collapses the joined tran2 rows to one row per voucher that has at
            ' least one tran2 line.
            If ReportFilters(1) = "N" Then
                MainStr = " SELECT tran1.vchcode, tran1.dated, tran1.vchtype, tran1.vchno, tran1.seriescode,"
                MainStr = MainStr & "  (select sum(tran2.v145) from tran2 where tran2.vchcode=tran1.vchcode and trantype=1) as saleqty, "
                MainStr = MainStr & " (select sum(tran2.v3) from tran2 where tran2.vchcode=tran1.vchcode and trantype=1) as saleamt "
                MainStr = MainStr & " FROM tran1 INNER JOIN tran2 ON tran1.vchcode=tran2.vchcode "
                MainStr = MainStr & " WHERE tran1.v1= " & objMastLed.MasterName2Code(ReportFilters(0), 2, 0) & " "
                ' Both date bounds are inclusive; funGetDate turns each filter date into the form
                ' spliced into the SQL text.
                MainStr = MainStr & " and tran1.dated >= " & funGetDate(CDate(ReportFilters(3)), 0, False) & " and tran1.dated <= " & funGetDate(CDate(ReportFilters(4)), 0, False) & " "
                ' The filter text "Sales Only" keeps vchtype 9, "Sales Return Only" keeps vchtype
                ' 3, and any other value keeps both.
                If ReportFilters(8) = "Sales Only" Then
                    MainStr = MainStr & " and tran1.vchtype=9 "
                ElseIf ReportFilters(8) = "Sales Return Only" Then
                    MainStr = MainStr & " and tran1.vchtype=3 "
                Else
                    MainStr = MainStr & " and tran1.vchtype in (3,9) "
                End If


                MainStr = MainStr & "GROUP BY tran1.vchcode, tran1.dated, tran1.vchtype,tran1.vchno, tran1.seriescode "
            Else
                MainStr = " SELECT tran1.vchcode, tran1.dated, tran1.vchtype, tran1.vchno, tran1.seriescode,"
                MainStr = MainStr & "  (select sum(tran2.v145) from tran2 where tran2.vchcode=tran1.vchcode and trantype=1) as saleqty, "
                MainStr = MainStr & " (select sum(tran2.v3) from tran2 where tran2.vchcode=tran1.vchcode and trantype=1) as saleamt "
                MainStr = MainStr & " FROM tran1 INNER JOIN tran2 ON tran1.vchcode=tran2.vchcode "
                MainStr = MainStr & " WHERE tran1.v2=" & objMastLed.MasterName2Code(ReportFilters(2), 11, 0) & " and tran1.v1= " & objMastLed.MasterName2Code(ReportFilters(0), 2, 0) & " "
                MainStr = MainStr & " and tran1.dated >= " & funGetDate(CDate(ReportFilters(3)), 0, False) & " and tran1.dated <= " & funGetDate(CDate(ReportFilters(4)), 0, False) & " "
                If ReportFilters(8) = "Sales Only" Then
                    MainStr = MainStr & " and tran1.vchtype=9 "
                ElseIf ReportFilters(8) = "Sales Return Only" Then
                    MainStr = MainStr & " and tran1.vchtype=3 "
                Else
                    MainStr = MainStr & " and tran1.vchtype in (3,9) "
                End If


                MainStr = MainStr & "GROUP BY tran1.vchcode, tran1.dated, tran1.vchtype,tran1.vchno, tran1.seriescode "
            End If

            Rsrep = New ADODB.Recordset
            Rsrep = QueryExecutor.RunSqlQueryReturn(MainStr, 1)
            Lbl_Header2.Text = "Party Name : " & ReportFilters(0)

            ' Header dates follow the company date type: ChangeOrignalDateFormat when it equals
            ' M_EngDate, otherwise a plain dd-MM-yyyy format. Rows below use the same rule.
            If AppGlobals.Comp_CompanyDateType = M_EngDate Then
                Lbl_Header3.Text = "Date From : " & ChangeOrignalDateFormat(CDate(ReportFilters(3))) & " To : " & ChangeOrignalDateFormat(CDate(ReportFilters(4)))
            Else
                Lbl_Header3.Text = "Date From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If

            If ReportFilters(1) = "Y" Then
                Lbl_Header4.Text = "MC Name : " & ReportFilters(2)
            End If

            i = 1
            While Not Rsrep.EOF
                ' Rows stop being added as soon as AppGlobals.reportAbort is set.
                If AppGlobals.reportAbort Then
                    Exit While
                End If
                ' The bar shows the share of records reached; for the 3rd of 12 records it reads
                ' (3/12)*100 = 25.
                PrgressBar.Value = (i / Rsrep.RecordCount) * 100
                i = i + 1

                ' Cells are blanked on each pass because the same RepCols array is reused for
                ' every row.
                RepCols(0) = ""
                RepCols(1) = ""
                RepCols(2) = ""
                RepCols(3) = ""
                RepCols(4) = ""
                RepCols(5) = ""
                RepCols(6) = ""
                RepCols(7) = ""
                RepCols(8) = ""
                RepCols(9) = ""

                ' totalcolcnt walks the value columns from index 2, so each figure lands at the
                ' same index in RepCols and in Throw_Total_Footer. With quantity columns, quantity
                ' is 2, unit 3 and amount 4; without them, amount is 2.
                totalcolcnt = 2
                If AppGlobals.Comp_CompanyDateType = M_EngDate Then
                    RepCols(0) = ChangeOrignalDateFormat(CDate(Rsrep.Fields("dated").Value))
                Else
                    RepCols(0) = Format(Rsrep.Fields("dated").Value, "dd-MM-yyyy")
                End If
                RepCols(1) = Trim(Rsrep.Fields("vchno").Value)
                If ReportFilters(5) = "Y" Then
                    If Not IsDBNull(Rsrep.Fields("saleqty").Value) Then
                        ' Negative sums are shown and totalled as their absolute value, so a
                        ' voucher with saleqty -4 shows 4 and adds 4 to footer slot 2; sales and
                        ' returns therefore add up rather than cancel.
                        If Rsrep.Fields("saleqty").Value < 0 Then
                            RepCols(totalcolcnt) = ConvDecimalsToString(Rsrep.Fields("saleqty").Value * -1, 2)
                            ' A blank footer slot is seeded with 0 so CDbl has a number to parse
                            ' on the first row that contributes to it.
                            If Len(Trim(Throw_Total_Footer(totalcolcnt))) = 0 Then
                                Throw_Total_Footer(totalcolcnt) = 0
                            End If
                            Throw_Total_Footer(totalcolcnt) = ConvDecimalsToString(CDbl(Throw_Total_Footer(totalcolcnt)) + CDbl(Rsrep.Fields("saleqty").Value * -1), 2)
                            totalcolcnt = totalcolcnt + 1
                        Else
                            RepCols(totalcolcnt) = ConvDecimalsToString(Rsrep.Fields("saleqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(totalcolcnt))) = 0 Then
                                Throw_Total_Footer(totalcolcnt) = 0
                            End If
                            Throw_Total_Footer(totalcolcnt) = ConvDecimalsToString(CDbl(Throw_Total_Footer(totalcolcnt)) + CDbl(Rsrep.Fields("saleqty").Value), 2)
                            totalcolcnt = totalcolcnt + 1
                        End If
                    Else
                        ' A null quantity shows as zero and leaves the footer total untouched.
                        RepCols(totalcolcnt) = ConvDecimalsToString(0, 2)
                        totalcolcnt = totalcolcnt + 1
                    End If
                    ' The unit cell always holds the literal text Unit; it is not read from the
                    ' recordset.
                    RepCols(totalcolcnt) = "Unit"
                    totalcolcnt = totalcolcnt + 1
                End If
                ' Amount follows the same sign and null rules as quantity, in slot 4 or 2
                ' depending on layout. For example, saleamt -150.5 displays as 150.5 and adds
                ' 150.5 to that footer slot. totalcolcnt is not advanced afterwards because amount
                ' is the last column.
                If Not IsDBNull(Rsrep.Fields("saleamt").Value) Then
                    If Rsrep.Fields("saleamt").Value < 0 Then
                        RepCols(totalcolcnt) = ConvDecimalsToString(Rsrep.Fields("saleamt").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(totalcolcnt))) = 0 Then
                            Throw_Total_Footer(totalcolcnt) = 0
                        End If
                        Throw_Total_Footer(totalcolcnt) = ConvDecimalsToString(CDbl(Throw_Total_Footer(totalcolcnt)) + CDbl(Rsrep.Fields("saleamt").Value * -1), 2)
                    Else
                        RepCols(totalcolcnt) = ConvDecimalsToString(Rsrep.Fields("saleamt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(totalcolcnt))) = 0 Then
                            Throw_Total_Footer(totalcolcnt) = 0
                        End If
                        Throw_Total_Footer(totalcolcnt) = ConvDecimalsToString(CDbl(Throw_Total_Footer(totalcolcnt)) + CDbl(Rsrep.Fields("saleamt").Value), 2)
                    End If
                Else
                    RepCols(totalcolcnt) = ConvDecimalsToString(0, 2)
                End If

                ' The row carries every element of RepCols, so the ListView shows only as many
                ' cells as columns were added above.
                LvItem = New ListViewItem(RepCols)
                MastList.Items.Add(LvItem)
                Rsrep.MoveNext()
            End While
            ' The recordset is closed whether the loop ran to EOF or left early on the abort flag.
            Rsrep.Close()
        End If

        ' Both branches reach this point, leaving reportAbort True so any row loop still checking
        ' it stops, and hiding the progress bar before DoEvents lets the form repaint.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

#End Region


End Class
