' Fills a ListView with the item transaction rows of one item within a date range, optionally
' narrowed by a second master and optionally showing price and amount. The caller's ReportFilters
' list drives the report: index 0 is the item name, index 1 is a Y/N switch for the second master
' named at index 2, indexes 3 and 4 are the date bounds, and index 5 is a Y/N switch for the price
' and amount columns. Rows come from one ADODB recordset whose query is built by string
' concatenation. Running totals are written back into Throw_Total_Footer for the caller.
' ReportReload and the AppGlobals flags tmpentercnt and reportAbort are state shared with the
' caller across calls.
Imports ADODB
Imports GALRAZO.CLS

Partial Public Class MixReport

    Public Sub loadonclickItemwiseTransQtrSaleAnalysis(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim gf As GALRAZO.MasterService = AppGlobals.MasterData
        Dim ReportOnDisplay_progress As Long

        ' When the refresh box is ticked and ReportReload is already True, nothing is reloaded:
        ' only the flags are raised and the progress bar is hidden, so the list keeps its current
        ' rows.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before loading, so the next call made with the refresh box ticked takes the
            ' branch above instead of reloading.
            ReportReload = True

            LableHading.Text = "Item Transaction Sales Analysis"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' Headers and footer totals are cleared first because the totals below are added onto
            ' whatever Throw_Total_Footer already holds.
            clear_Hading_footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            ' With "Y" there are seven columns, including Price and Amount. With "N" there are
            ' five wider columns. Any other value adds no columns here.
            If ReportFilters.Item(5) = "Y" Then
                MastList.Columns.Add("Date", 120, HorizontalAlignment.Left)
                MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
                MastList.Columns.Add("Vch No.", 140, HorizontalAlignment.Right)
                MastList.Columns.Add("Qty.", 150, HorizontalAlignment.Right)
                MastList.Columns.Add("Unit", 150, HorizontalAlignment.Left)
                MastList.Columns.Add("Price", 150, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 150, HorizontalAlignment.Right)
            ElseIf ReportFilters.Item(5) = "N" Then
                MastList.Columns.Add("Date", 150, HorizontalAlignment.Left)
                MastList.Columns.Add("Party Name", 400, HorizontalAlignment.Left)
                MastList.Columns.Add("Vch No.", 150, HorizontalAlignment.Right)
                MastList.Columns.Add("Qty.", 205, HorizontalAlignment.Right)
                MastList.Columns.Add("Unit", 205, HorizontalAlignment.Left)
            End If

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' Fifteen slots (0 to 14) are allocated, but each row writes only slots 0 to 6. The
            ' array is reused for every row, which is why those slots are blanked at the start of
            ' each one.
            Dim List As String()
            ReDim List(14)

            loadaddcolumns("onclickItemwiseTransQtrSaleAnalysis", MastList)

            Dim lvt As ListViewItem
            Dim strSqlQuery As String

            ' Grouping by the voucher fields plus v4 gives one row per voucher and unit, with qty,
            ' price and amt summed over that voucher's lines. The party name is looked up through
            ' tran1 by the same vchcode, and both date bounds are inclusive.
            If ReportFilters(1) = "N" Then
                strSqlQuery = "select seriescode ,dated,vchtype,vchcode,vchno,sum(v145) as qty,sum(v2) as price ,sum(v3) as amt,  "
                strSqlQuery = strSqlQuery + "(select name from master1 where code=tran2.v4) as unit , "
                strSqlQuery = strSqlQuery + " (select name from master1 where code= (select v1 from tran1 where vchcode=tran2.vchcode)) as partyname "


                strSqlQuery = strSqlQuery + " from tran2 where vchtype in (9,3) and trantype=1 and mastercode1= " & gf.MasterName2Code(ReportFilters(0), 6, 0) & " "
                strSqlQuery = strSqlQuery + " and dated >= " & FunRchallanDate(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & FunRchallanDate(CDate(ReportFilters.Item(4)), 0, False) & " "
                strSqlQuery = strSqlQuery + " group by seriescode ,dated,vchtype,vchcode,vchno,v4 "
                strSqlQuery = strSqlQuery + " order by dated,vchno,vchcode "

            Else

                strSqlQuery = "select seriescode ,dated,vchtype,vchcode,vchno,sum(v145) as qty,sum(v2) as price ,sum(v3) as amt,  "
                strSqlQuery = strSqlQuery + "(select name from master1 where code=tran2.v4) as unit , "
                strSqlQuery = strSqlQuery + " (select name from master1 where code= (select v1 from tran1 where vchcode=tran2.vchcode)) as partyname "

                ' This branch is taken when ReportFilters(1) is anything other than "N", but the
                ' MC Name header below is shown only for "Y".
                strSqlQuery = strSqlQuery + " from tran2 where vchtype in (9,3) and trantype=1 and mastercode1= " & gf.MasterName2Code(ReportFilters(0), 6, 0) & " and mastercode2 = " & gf.MasterName2Code(ReportFilters(2), 11, 0) & " "

                strSqlQuery = strSqlQuery + " and dated >= " & FunRchallanDate(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & FunRchallanDate(CDate(ReportFilters.Item(4)), 0, False) & " "
                strSqlQuery = strSqlQuery + " group by seriescode ,dated,vchtype,vchcode,vchno,v4 "
                strSqlQuery = strSqlQuery + " order by dated,vchno,vchcode "

            End If

            Dim RsTran2 As New Recordset

            RsTran2 = QueryExecutor.RunSqlQueryReturn(strSqlQuery, 1)

            Lbl_Header2.Text = "Item Name : " & ReportFilters(0)
            ' The same choice between GetDate and a dd-MM-yyyy format is applied to each row's
            ' date below.
            If AppGlobals.Comp_CompanyDateType = DateType_AD Then
                Lbl_Header3.Text = "Date From : " & GetDate(ReportFilters(3)) & " To : " & GetDate(ReportFilters(4))
            Else
                Lbl_Header3.Text = "Date From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If

            If ReportFilters(1) = "Y" Then
                Lbl_Header4.Text = "MC Name : " & ReportFilters(2)
            End If

            ' The counter starts at 1 so the first row already moves the bar. With 4 records the
            ' bar reads 25, 50, 75 and then 100.
            ReportOnDisplay_progress = 1

            While (RsTran2.EOF = False)

                ' reportAbort is never cleared in this method, so it must be False on entry for
                ' any row to be listed. The end of the method sets it back to True.
                If (AppGlobals.reportAbort = True) Then Exit While

                PrgressBar.Value = (ReportOnDisplay_progress / RsTran2.RecordCount) * 100
                ReportOnDisplay_progress = ReportOnDisplay_progress + 1

                For x As Integer = 0 To 6
                    List(x) = ""
                Next

                If AppGlobals.Comp_CompanyDateType = DateType_AD Then
                    List(0) = GetDate(RsTran2.Fields("dated").Value)
                Else
                    List(0) = Format(RsTran2.Fields("dated").Value, "dd-MM-yyyy")
                End If

                List(1) = RsTran2.Fields("partyname").Value

                List(2) = Trim(RsTran2.Fields("vchno").Value)

                ' Negative quantities are shown and totalled as their absolute value. For example,
                ' a qty of -5 after a running total of 12.50 shows 5.00 and makes the total 17.50.
                ' The total is kept as a formatted string and re-parsed with CDbl on each row, so
                ' it is rounded to two decimals at every step.
                If RsTran2.Fields("qty").Value < 0 Then
                    List(3) = FormatDecimal(RsTran2.Fields("qty").Value * -1, 2)

                    ' A blank footer slot is seeded with 0 so that CDbl is never handed an empty
                    ' string.
                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                    Throw_Total_Footer(3) = FormatDecimal((CDbl(Throw_Total_Footer(3)) + CDbl(RsTran2.Fields("qty").Value * -1)), 2)
                Else
                    List(3) = FormatDecimal(RsTran2.Fields("qty").Value, 2)

                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                    Throw_Total_Footer(3) = FormatDecimal((CDbl(Throw_Total_Footer(3)) + CDbl(RsTran2.Fields("qty").Value)), 2)
                End If

                List(4) = RsTran2.Fields("unit").Value

                ' Price and amount are filled and totalled the same way, but only when their
                ' columns exist. Price is summed across rows just like amount.
                If ReportFilters.Item(5) = "Y" Then
                    If RsTran2.Fields("price").Value < 0 Then
                        List(5) = FormatDecimal(RsTran2.Fields("price").Value * -1, 2)

                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                        Throw_Total_Footer(5) = FormatDecimal((CDbl(Throw_Total_Footer(5)) + CDbl(RsTran2.Fields("price").Value * -1)), 2)
                    Else
                        List(5) = FormatDecimal(RsTran2.Fields("price").Value, 2)

                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                        Throw_Total_Footer(5) = FormatDecimal((CDbl(Throw_Total_Footer(5)) + CDbl(RsTran2.Fields("price").Value)), 2)

                    End If

                    If RsTran2.Fields("amt").Value < 0 Then
                        List(6) = FormatDecimal(RsTran2.Fields("amt").Value * -1, 2)

                        If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                        Throw_Total_Footer(6) = FormatDecimal((CDbl(Throw_Total_Footer(6)) + CDbl(RsTran2.Fields("amt").Value * -1)), 2)
                    Else
                        List(6) = FormatDecimal(RsTran2.Fields("amt").Value, 2)

                        If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                        Throw_Total_Footer(6) = FormatDecimal((CDbl(Throw_Total_Footer(6)) + CDbl(RsTran2.Fields("amt").Value)), 2)

                    End If

                End If


                lvt = New ListViewItem(List)
                ' The tag carries vchcode, seriescode and vchtype as one semicolon-terminated
                ' string, in that order.
                lvt.Tag = RsTran2.Fields("vchcode").Value & ";" & RsTran2.Fields("seriescode").Value & ";" & RsTran2.Fields("vchtype").Value & ";"

                MastList.Items.Add(lvt)
                RsTran2.MoveNext()

            End While
            RsTran2.Close()
        End If

        ' Both branches end here: tmpentercnt and reportAbort are raised and the bar is hidden,
        ' and DoEvents lets the form repaint before the method returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True

        PrgressBar.Visible = False
        Application.DoEvents()
        Exit Sub

    End Sub

End Class
