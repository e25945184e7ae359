' Fills a ListView with a weighbridge register of voucher type 43 item lines and keeps running
' column totals for the footer. A call made while the Refresh box is checked and ReportReload is
' already true builds nothing; it only sets the stop flags and hides the progress bar. Any other
' call sets ReportReload, lays out the columns and builds one SQL query from the ReportFilters
' entries. It then fills the header labels and walks the result, adding one row per line, plus an
' optional blue reference row. Both paths end by setting tmpentercnt and reportAbort to True and
' hiding the progress bar.
Imports System.Data.OleDb
Imports ADODB
Partial Public Class InvRepModule

    ''' <summary>
    ''' Every argument is ByRef, so the totals written into Throw_Total_Footer and the ReportReload
    ''' flag set here are seen by the caller. ReportReload works as a toggle between building the
    ''' report and stopping it.
    ''' </summary>
    Public Sub loadInvRegStdWeighBridgeReg(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, _
                                         ByRef ReportFilters As ArrayList, _
                                         ByRef Throw_Total_Footer() As String, _
                                         ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, _
                                         ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, _
                                         ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Counts the records processed so far, for the progress bar; it starts at 1 on the first
        ' record.
        Dim tmppcnt As Long

        ' Both conditions are checked, because this uses And rather than AndAlso. When both hold,
        ' the call stops instead of reloading.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before the build, so a later call made while Refresh is checked takes the stop
            ' branch above.
            ReportReload = True


            '0 account .specific selected account ,group
            '1 selected account group
            '2 selected account 
            '3 item .specific selected item , group
            '4 selected item group 
            '5 selected item 
            '6 series name 
            '7 from date
            '8 to date
            '9 tran2.v80
            '10 tran2.mastercode1
            '11 gross/tare weight column
            '12 ref


            LableHading.Text = "Weighing Bridge Register"

            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Throw_Total_Footer goes through this call before the record loop adds to its entries
            ' by column index.
            GetHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Date", 90, HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
            MastList.Columns.Add("Party Name", 260, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Details", 210, HorizontalAlignment.Left)
            ' The column layout decides every later index. With filter 11 set to "Y", Gross is
            ' column 4 and Tare is column 5, which moves Net to 6 and Unit to 7. Otherwise Net is
            ' 4 and Unit is 5.
            If ReportFilters(11) = "Y" Then
                MastList.Columns.Add("Gross Weight", 140, HorizontalAlignment.Right)
                MastList.Columns.Add("Tare Weight", 140, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Net Weight", 140, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)


            ' Runs only once the final column set exists, whichever layout filter 11 chose.
            RestColWidth("WeighBridgeReg", MastList)


            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            MastList.MultiSelect = True


            Dim Rs1 As New ADODB.Recordset
            Dim Rs2 As New ADODB.Recordset


            ' Reused for every row. Indexes 0 to 9 are cleared for each record, but only 6 or 8 of
            ' them get values, depending on filter 11.
            Dim tStr(12) As String
            Dim Litm As ListViewItem

            Dim SqlStr1 As String
            ' The inner select reads tran2 item lines of voucher type 43 with trantype 1 or 1001.
            ' Correlated subqueries fetch the party name from v80 and the item name from
            ' mastercode1. Filters 9 and 10 are pasted in as the column names for those two
            ' lookups. The unit name comes from v4. The outer wrapper lets the final ORDER BY sort
            ' on the inner result's columns.
            SqlStr1 = " select * from ( "
            SqlStr1 = SqlStr1 & "   select mastercode1, dated , vchno , vchcode ,SeriesCode, vchtype, srno "
            SqlStr1 = SqlStr1 & " , (select " & ReportFilters(9) & " from master1 where code =tran2.v80) as partyName "
            SqlStr1 = SqlStr1 & " , (select name from master1 where code in (tran2.mastercode2)) as MC "
            SqlStr1 = SqlStr1 & " , (select " & ReportFilters(10) & " from master1 where code in (tran2.mastercode1)) as itmname "
            SqlStr1 = SqlStr1 & " , (Select Name from master1 as m  where m.code=tran2.v4) as unit "
            SqlStr1 = SqlStr1 & " , v162 as gross, v163 as tare , v1 as net "
            SqlStr1 = SqlStr1 & "   from tran2 where vchtype = 43 and trantype in (1,1001) "

            ' Item filter modes: ONE converts the name in filter 5 with master type 6; GROUP keeps
            ' items of mastertype 6 under the group in filter 4; SELECTED uses the
            ' TempSelectedItem list. ALL, or any other value, adds no condition.
            If ReportFilters(3) = "ALL" Then
                SqlStr1 = SqlStr1 + " "
            ElseIf ReportFilters(3) = "ONE" Then
                SqlStr1 = SqlStr1 + " and mastercode1 in (" & MasterData.MasterName2Code(ReportFilters(5), 6, 0) & ")"
            ElseIf ReportFilters(3) = "GROUP" Then
                SqlStr1 = SqlStr1 + " and mastercode1 in (select code from master1 as m where m.parentgrp in(" & MasterData.MasterName2Code(ReportFilters(4), 5, 0) & ") and m.mastertype=6)"
            ElseIf ReportFilters(3) = "SELECTED" Then
                SqlStr1 = SqlStr1 + " and mastercode1 in (" + TempSelectedItem + ")"
            End If
            ' Account filters match through the tran1 header: a voucher is kept when its t.v1 is
            ' the chosen account, a member of the group, or in TempSelectedAccount. "ALL" adds
            ' nothing.
            If ReportFilters(0) = "ONE" Then
                SqlStr1 = SqlStr1 & " and  vchcode in (select vchcode from tran1 as t where t.v1= " & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " and vchtype=" & 43 & ") "
            ElseIf ReportFilters(0) = "GROUP" Then
                SqlStr1 = SqlStr1 & " and vchcode in (select vchcode from tran1 as t where t.v1 in (select code from master1 as m where m.parentgrp in (" & MasterData.MasterName2Code(ReportFilters(1), 1, 0) & ") and m.mastertype=2) and vchtype=" & 43 & ") "
            ElseIf ReportFilters(0) = "SELECTED" Then
                SqlStr1 = SqlStr1 & " and  vchcode in (select vchcode from tran1 as t where t.v1 in ( " & TempSelectedAccount & ") and vchtype=" & 43 & ")"
            End If

            If ReportFilters(6) = "--All Series--" Then
                SqlStr1 = SqlStr1 + " "
            Else
                SqlStr1 = SqlStr1 + " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(6), 43) & "  "
            End If
            ' Both ends of the date range are inclusive. CDate throws if filter 7 or 8 is not a
            ' valid date.
            SqlStr1 = SqlStr1 & " and dated >= " & FormatSqlDate(CDate(ReportFilters(7)), 0, False) & "  and dated <= " & FormatSqlDate(CDate(ReportFilters(8)), 0, False) & " "
            SqlStr1 = SqlStr1 & " ) as v order by dated,vchno,vchcode,srno "

            Rs1 = QueryExecutor.RunSqlQueryReturn(SqlStr1, 1)

            ' Header text mirrors the filter mode. A mode matching none of these branches leaves
            ' the label as it was.
            If ReportFilters(3) = "ONE" Then
                Lbl_Header2.Text = "Item Name : " & ReportFilters(5)
            ElseIf ReportFilters(3) = "ALL" Then
                Lbl_Header2.Text = "Item Name   : All"
            ElseIf ReportFilters(3) = "GROUP" Then
                Lbl_Header2.Text = "Item Group : " & ReportFilters(4)
            ElseIf ReportFilters(3) = "SELECTED" Then
                Lbl_Header2.Text = "Item Name   : Selected"
            End If

            If ReportFilters(0) = "ONE" Then
                Lbl_Header3.Text = "Account Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "ALL" Then
                Lbl_Header3.Text = "Account Name   : All"
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header3.Text = "Account Group : " & ReportFilters(1)
            ElseIf ReportFilters(0) = "SELECTED" Then
                Lbl_Header3.Text = "Account Name   : Selected"
            End If

            Lbl_Header4.Text = "Series Name : " & ReportFilters(6)

            ' Uses FFD when the company date type is CommonDate; otherwise it uses a fixed
            ' dd-MM-yyyy format.
            If Comp_CompanyDateType = CommonDate Then
                Lbl_Header5.Text = "From : " & FFD(CDate(ReportFilters(7))) & " To : " & FFD(CDate(ReportFilters(8)))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(8)), "dd-MM-yyyy")
            End If

            Dim I As Integer = 0
            ' The loop runs only when the recordset reports a positive count. With 50 records, the
            ' bar shows 2 on the first record and 100 on the last.
            If Rs1.RecordCount > 0 Then
                tmppcnt = 1
                Do While Not Rs1.EOF
                    ' Checked once per record, so setting reportAbort stops the fill between rows.
                    If reportAbort = True Then Exit Do
                    PrgressBar.Value = (tmppcnt / Rs1.RecordCount) * 100
                    tmppcnt = tmppcnt + 1


                    tStr(0) = ""
                    tStr(1) = ""
                    tStr(2) = ""
                    tStr(3) = ""
                    tStr(4) = ""
                    tStr(5) = ""
                    tStr(6) = ""
                    tStr(7) = ""
                    tStr(8) = ""
                    tStr(9) = ""
                    Dim RefData As String = ""
                    Dim RefDataQty As Double = 0
                    Dim NewRefString As String
                    Dim RefDueDate As String = ""

                    ' Runs one extra query per row, keyed on vchcode. Reference numbers are joined
                    ' with no separator and their mainqty values are summed. Since the query sorts
                    ' by duedate, the due date kept is that of the last row. For example, refs
                    ' "A1" (qty 2) and "B2" (qty 3) give "A1B2" and 5.
                    If ReportFilters(12) = "Y" Then
                        SqlStr1 = " select refno ,amount ,duedate ,mainqty "
                        SqlStr1 = SqlStr1 + " from VchWeighBridgeRef where method = 1 " _
                                        + " and  vchcode = " & Rs1.Fields("vchcode").Value
                        SqlStr1 = SqlStr1 + "   order by duedate "
                        Rs2 = QueryExecutor.RunSqlQueryReturn(SqlStr1, 1)

                        If Rs2.RecordCount > 0 Then
                            Do While Not Rs2.EOF
                                RefData = RefData & Trim(Rs2.Fields("refno").Value)
                                RefDataQty = RefDataQty + Rs2.Fields("mainqty").Value
                                RefDueDate = Rs2.Fields("duedate").Value
                                Rs2.MoveNext()
                            Loop
                        End If
                    End If


                    tStr(0) = Format(CDate(Rs1.Fields("dated").Value), "dd-MM-yyyy")
                    tStr(1) = Trim(Rs1.Fields("vchno").Value)
                    I = 2
                    ' A null party or item name leaves the cell empty instead of failing.
                    If IsDBNull(Rs1.Fields("partyName").Value) = False Then
                        tStr(I) = Rs1.Fields("partyName").Value
                    End If
                    I = I + 1
                    If IsDBNull(Rs1.Fields("itmname").Value) = False Then
                        tStr(I) = Rs1.Fields("itmname").Value
                    End If
                    I = I + 1

                    ' Each footer entry shares its column's index. A blank entry is first set to
                    ' 0, then the rounded cell value is added. For example, a total of "10.5" plus
                    ' a gross of 4.25 gives 14.75. Null values leave the cell empty and add
                    ' nothing.
                    If ReportFilters(11) = "Y" Then
                        If IsDBNull(Rs1.Fields("gross").Value) = False Then
                            tStr(I) = RoundS(Rs1.Fields("gross").Value, 2)
                        End If
                        If Len(Trim(Throw_Total_Footer(I))) = 0 Then
                            Throw_Total_Footer(I) = 0
                        End If
                        If Len(tStr(I)) > 0 Then
                            Throw_Total_Footer(I) = RoundS(CDbl(Throw_Total_Footer(I)) + CDbl(tStr(I)), 2)
                        End If
                        I = I + 1

                        If IsDBNull(Rs1.Fields("tare").Value) = False Then
                            tStr(I) = RoundS(Rs1.Fields("tare").Value, 2)
                        End If
                        If Len(Trim(Throw_Total_Footer(I))) = 0 Then
                            Throw_Total_Footer(I) = 0
                        End If
                        If Len(tStr(I)) > 0 Then
                            Throw_Total_Footer(I) = RoundS(CDbl(Throw_Total_Footer(I)) + CDbl(tStr(I)), 2)
                        End If
                        I = I + 1
                    End If

                    ' Net lands at index 4 or 6, depending on whether the gross and tare columns
                    ' were added.
                    If IsDBNull(Rs1.Fields("net").Value) = False Then
                        tStr(I) = RoundS(Rs1.Fields("net").Value, 2)
                    End If
                    If Len(Trim(Throw_Total_Footer(I))) = 0 Then
                        Throw_Total_Footer(I) = 0
                    End If
                    If Len(tStr(I)) > 0 Then
                        Throw_Total_Footer(I) = RoundS(CDbl(Throw_Total_Footer(I)) + CDbl(tStr(I)), 2)
                    End If
                    I = I + 1

                    If IsDBNull(Rs1.Fields("unit").Value) = False Then
                        tStr(I) = Rs1.Fields("unit").Value
                    End If

                    Litm = New ListViewItem(tStr)
                    ' The Tag packs vchcode, vchtype and seriescode as "code;type;series;", with a
                    ' trailing semicolon. The reference row added below gets no Tag.
                    Litm.Tag = Rs1.Fields("vchcode").Value & ";" & Rs1.Fields("vchtype").Value & ";" & Rs1.Fields("seriescode").Value & ";"
                    MastList.Items.Add(Litm)

                    ' Rs2 is the result of this record's own lookup, because it is re-queried on
                    ' every row when filter 12 is "Y". The summary goes in the Party Name column,
                    ' and the remaining cells are blanked to match the column layout.
                    If ReportFilters(12) = "Y" Then
                        If Rs2.RecordCount > 0 Then
                            NewRefString = "New Ref: " & RefData & "  Qty: " & RefDataQty
                            NewRefString = NewRefString & "  DueDate: " & Format(CDate(RefDueDate), "dd-MM-yyyy")
                            tStr(0) = ""
                            tStr(1) = ""
                            I = 2
                            tStr(I) = NewRefString
                            I = I + 1
                            tStr(I) = ""
                            I = I + 1
                            If ReportFilters(11) = "Y" Then
                                tStr(I) = ""
                                I = I + 1
                                tStr(I) = ""
                                I = I + 1
                            End If
                            tStr(I) = ""
                            I = I + 1
                            tStr(I) = ""
                            Litm = New ListViewItem(tStr)
                            Litm.ForeColor = Color.Blue
                            MastList.Items.Add(Litm)
                        End If
                    End If
                    Rs1.MoveNext()
                Loop
            End If
        End If
        ' Runs on both the stop path and the build path, marking the report as finished.
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
