' Builds a stock ledger grid for one item in a ListView and fills a shared footer array with
' totals as it reads the rows. The caller passes in the filters, labels, progress bar, footer
' array and reload flag by reference, so every change the method makes is visible to the calling
' form. Each ledger row becomes a list item with one column per ledger field. Flow columns add
' into the footer while balance columns overwrite it, so after the last row the footer holds the
' period totals and the final balance. AppGlobals.reportAbort and AppGlobals.tmpentercnt are
' shared flags that stop the row loop and mark the end of the run.
Partial Public Class InvRepModule





    ''' <summary>
    ''' Fills MastList with the stock ledger of the item named in ReportFilters(0), up to the date
    ''' in ReportFilters(1). It adds each row's quantities and amounts into the running totals in
    ''' Throw_Total_Footer, and keeps the latest balance for the balance columns. When RefreshReport
    ''' is checked and a report is already loaded, the call cancels instead of building.
    ''' </summary>
    Sub Testing_report2(ByRef LableHading As Label, _
                  ByRef PrgressBar As ProgressBar, _
                  ByRef MastList As ListView, _
                  ByRef ReportFilters As ArrayList, _
                  ByRef Throw_Total_Footer() As String, _
                  ByRef Lbl_Header2 As Label, _
                  ByRef Lbl_Header3 As Label, _
                  ByRef Lbl_Header4 As Label, _
                  ByRef Lbl_Header5 As Label, _
                  ByRef Lbl_Footer1 As Label, _
                  ByRef Lbl_Footer2 As Label, _
                  ByRef Lbl_Footer3 As Label, _
                  ByRef Lbl_Footer4 As Label, _
                  ByRef SelectedMaster() As String, _
                  ByRef RefreshReport As CheckBox, _
                  ByRef ReportReload As Boolean)
        ' Row counter used only for the progress bar; it starts at 1 so the first row already
        ' shows a non-zero percentage.
        Dim gReportRowIndex As Long

        Dim Mastercode As Integer
        ' One string slot per grid column. Its indexes match the column order added below and the
        ' slots of Throw_Total_Footer.
        Dim TmpValus() As String

        Dim MastLitem As ListViewItem

        Dim Str As String, Str1 As String
        Dim query As String

        ' ReportReload is ByRef, so the caller keeps its value between calls. A second call while
        ' RefreshReport is checked only sets the abort flags, hides the progress bar and returns,
        ' leaving the grid as it was.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ' Setting the flag here means the next call with RefreshReport checked takes the
            ' cancel branch above.
            ReportReload = True
            LableHading.Text = "Unmoved Items"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()


            ' Runs before any row is read, so the header and footer labels and the footer array
            ' are in their default state before the loop adds into them.
            ReportHeadingSizeDefault(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Date", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Main Qty. (In)", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Alt Qty. (In)", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Sub Qty. (In)", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Qty. (Out)", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Alt Qty. (Out)", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Sub Qty. (Out)", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Bal. Qty.(Main)", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Bal. Qty.(alt)", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Bal. Qty.(Sub)", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Price", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt. (In)", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt. (Out)", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt. (Bal)", 200, HorizontalAlignment.Right)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Called after all fourteen columns exist, passing the ListView under the key
            ' "TestingReport2".
            ListviewColumnWidthSave("TestingReport2", MastList)





            ReDim TmpValus(15)






            Lbl_Header2.Text = "Item Name : " & ReportFilters(0)
            Lbl_Header3.Text = "Report Date : " & ConvDateddmmyyyy2Human(ReportFilters(1))
            Dim tmpval1 As ADODB.Recordset
            tmpval1 = New ADODB.Recordset


            Dim tmpval2 As ADODB.Recordset
            tmpval2 = New ADODB.Recordset


            ' The item name is turned into its code, and the date filter is built by getDateForDB.
            ' Ordering by date makes the last row read carry the latest balance, which the balance
            ' columns keep.
            query = "Select    *    from    TB_StockLedger  where MasterCode1= " & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and  Date<=" & getDateForDB(CDate(ReportFilters(1)), 0, False) & "  order by date"
            Mastercode = 0

            tmpval1 = QueryExecutor.RunSqlQueryReturn(query, 1)
            ' For example, with 4 records the bar shows 25, 50, 75 and 100, because the value is
            ' set before the counter goes up.
            gReportRowIndex = 1
            If tmpval1.RecordCount > 0 Then
                While tmpval1.EOF = False
                    ' Checked at the top of each pass, so an abort set while DoEvents runs
                    ' elsewhere stops the loop before the next row is added.
                    If AppGlobals.reportAbort = True Then
                        Exit While
                    End If
                    PrgressBar.Value = CInt((gReportRowIndex / tmpval1.RecordCount) * 100)
                    gReportRowIndex = gReportRowIndex + 1


                    TmpValus(0) = ""
                    TmpValus(1) = ""
                    TmpValus(2) = ""
                    TmpValus(3) = ""
                    TmpValus(4) = ""
                    TmpValus(5) = ""
                    ' Mastercode is reused here as the column cursor, reset to 0 for each row and
                    ' stepped once per field, so index n fills column n.
                    Mastercode = 0
                    TmpValus(Mastercode) = tmpval1.Fields("Date").Value
                    Mastercode = Mastercode + 1


                    TmpValus(Mastercode) = fGetDisplayFormat(tmpval1.Fields("InQty").Value, 2)
                    ' A blank footer slot is set to zero first so that CDbl on the next line gets
                    ' a number instead of an empty string.
                    If Len(Trim(Throw_Total_Footer(Mastercode))) = 0 Then
                        Throw_Total_Footer(Mastercode) = 0
                    End If
                    ' The running total is kept as formatted text and parsed again with CDbl on
                    ' each row. For example, a slot holding 10 plus an InQty of 2.5 becomes 12.5,
                    ' passed through fGetDisplayFormat with 2 as its second argument.
                    Throw_Total_Footer(Mastercode) = fGetDisplayFormat(CDbl(Throw_Total_Footer(Mastercode)) + tmpval1.Fields("InQty").Value, 2)

                    Mastercode = Mastercode + 1

                    TmpValus(Mastercode) = fGetDisplayFormat(tmpval1.Fields("InQtyAlt").Value, 2)
                    If Len(Trim(Throw_Total_Footer(Mastercode))) = 0 Then
                        Throw_Total_Footer(Mastercode) = 0
                    End If
                    Throw_Total_Footer(Mastercode) = fGetDisplayFormat(CDbl(Throw_Total_Footer(Mastercode)) + tmpval1.Fields("InQtyAlt").Value, 2)
                    Mastercode = Mastercode + 1
                    TmpValus(Mastercode) = fGetDisplayFormat(tmpval1.Fields("InQtySub").Value, 2)
                    If Len(Trim(Throw_Total_Footer(Mastercode))) = 0 Then
                        Throw_Total_Footer(Mastercode) = 0
                    End If
                    Throw_Total_Footer(Mastercode) = fGetDisplayFormat(CDbl(Throw_Total_Footer(Mastercode)) + tmpval1.Fields("InQtySub").Value, 2)


                    Mastercode = Mastercode + 1
                    TmpValus(Mastercode) = fGetDisplayFormat(tmpval1.Fields("OutQty").Value, 2)
                    If Len(Trim(Throw_Total_Footer(Mastercode))) = 0 Then
                        Throw_Total_Footer(Mastercode) = 0
                    End If
                    Throw_Total_Footer(Mastercode) = fGetDisplayFormat(CDbl(Throw_Total_Footer(Mastercode)) + tmpval1.Fields("OutQty").Value, 2)
                    Mastercode = Mastercode + 1

                    TmpValus(Mastercode) = fGetDisplayFormat(tmpval1.Fields("OutQtyAlt").Value, 2)
                    If Len(Trim(Throw_Total_Footer(Mastercode))) = 0 Then
                        Throw_Total_Footer(Mastercode) = 0
                    End If
                    Throw_Total_Footer(Mastercode) = fGetDisplayFormat(CDbl(Throw_Total_Footer(Mastercode)) + tmpval1.Fields("OutQtyAlt").Value, 2)
                    Mastercode = Mastercode + 1
                    TmpValus(Mastercode) = fGetDisplayFormat(tmpval1.Fields("OutQtySub").Value, 2)
                    If Len(Trim(Throw_Total_Footer(Mastercode))) = 0 Then
                        Throw_Total_Footer(Mastercode) = 0
                    End If
                    Throw_Total_Footer(Mastercode) = fGetDisplayFormat(CDbl(Throw_Total_Footer(Mastercode)) + tmpval1.Fields("OutQtySub").Value, 2)


                    Mastercode = Mastercode + 1
                    ' Balance columns 7 to 9 overwrite the footer instead of adding to it, so
                    ' after the loop each one holds the balance of the last row read.
                    TmpValus(Mastercode) = fGetDisplayFormat(tmpval1.Fields("BalQty").Value, 2)
                    Throw_Total_Footer(Mastercode) = fGetDisplayFormat(tmpval1.Fields("BalQty").Value, 2)
                    Mastercode = Mastercode + 1
                    TmpValus(Mastercode) = fGetDisplayFormat(tmpval1.Fields("BalQtyAlt").Value, 2)
                    Throw_Total_Footer(Mastercode) = fGetDisplayFormat(tmpval1.Fields("BalQtyAlt").Value, 2)
                    Mastercode = Mastercode + 1
                    TmpValus(Mastercode) = fGetDisplayFormat(tmpval1.Fields("BalQtySub").Value, 2)
                    Throw_Total_Footer(Mastercode) = fGetDisplayFormat(tmpval1.Fields("BalQtySub").Value, 2)


                    Mastercode = Mastercode + 1
                    ' Price is copied without fGetDisplayFormat and never written to the footer,
                    ' so footer slot 10 is left as ReportHeadingSizeDefault set it.
                    TmpValus(Mastercode) = (tmpval1.Fields("Price").Value)
                    Mastercode = Mastercode + 1
                    TmpValus(Mastercode) = fGetDisplayFormat(tmpval1.Fields("InAmt").Value, 2)
                    If Len(Trim(Throw_Total_Footer(Mastercode))) = 0 Then
                        Throw_Total_Footer(Mastercode) = 0
                    End If
                    Throw_Total_Footer(Mastercode) = fGetDisplayFormat(CDbl(Throw_Total_Footer(Mastercode)) + tmpval1.Fields("InAmt").Value, 2)


                    Mastercode = Mastercode + 1
                    TmpValus(Mastercode) = fGetDisplayFormat(tmpval1.Fields("OutAmt").Value, 2)
                    If Len(Trim(Throw_Total_Footer(Mastercode))) = 0 Then
                        Throw_Total_Footer(Mastercode) = 0
                    End If
                    Throw_Total_Footer(Mastercode) = fGetDisplayFormat(CDbl(Throw_Total_Footer(Mastercode)) + tmpval1.Fields("OutAmt").Value, 2)


                    Mastercode = Mastercode + 1
                    TmpValus(Mastercode) = fGetDisplayFormat(tmpval1.Fields("BalAmt").Value, 2)
                    ' Amount balance follows the same overwrite rule as the quantity balances;
                    ' only the In and Out amounts in slots 11 and 12 are summed.
                    Throw_Total_Footer(Mastercode) = fGetDisplayFormat(tmpval1.Fields("BalAmt").Value, 2)
                    Mastercode = Mastercode + 1





                    ' The whole TmpValus array becomes the row's cells, so the first entry is the
                    ' item text and the rest fill the columns in order.
                    MastLitem = New System.Windows.Forms.ListViewItem(TmpValus)
                    MastList.Items.Add(MastLitem)

                    tmpval1.MoveNext()
                End While
            End If
            ' Closed only if it is open, so the close step is skipped when the query returned a
            ' recordset that is not open.
            If tmpval1.State = ADODB.ObjectStateEnum.adStateOpen Then tmpval1.Close()
            ' Both flags are set on normal completion as well as on cancel, so shared code that
            ' reads them sees the report as finished either way.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()

        End If



    End Sub
End Class
