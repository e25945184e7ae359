' Fills a ListView with one row for each line of the chosen item in the tran2 table within a date
' range, and adds up column totals in Throw_Total_Footer as it goes. It first checks the refresh
' guard, then clears the list, formats the header and footer labels through Formate_Bottems, and
' adds the columns that ReportFilters(6) and ReportFilters(8) switch on. It then builds and runs
' an SQL query from ReportFilters and sets the header text. Each record becomes a row tagged with
' its voucher keys, unless AppGlobals.reportAbort stops the loop early.
Imports System.Security.Cryptography
Imports ADODB
Imports System.Drawing.Printing

Partial Public Class MixReport

    Public Sub loadonclickItemTransSaleAnalysis(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ProgCounter As Long
        Dim ListItm As ListViewItem
        Dim ItmArr(14) As String

        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If
        ReportReload = True
        LableHading.Text = "Item Transaction Sales Analysis"

        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        Call Formate_Bottems(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        MastList.Columns.Add("Date", 150, HorizontalAlignment.Left)
        ' With ReportFilters(6) = "Y", the Party Name column narrows from 510 to 330 and Price and
        ' Amount columns are added after Unit. Any value other than "N" or "Y" adds no Party Name
        ' column.
        If ReportFilters(6) = "N" Then
            MastList.Columns.Add("Party Name", 510, HorizontalAlignment.Left)
        ElseIf ReportFilters(6) = "Y" Then
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
        End If
        MastList.Columns.Add("Vch No.", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Qty.", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 150, HorizontalAlignment.Left)
        If ReportFilters(6) = "Y" Then
            MastList.Columns.Add("Price", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 150, HorizontalAlignment.Right)
        End If
        ' A GST Amount column is added last when ReportFilters(8) = "Y". The row loop fills the
        ' same slot in the same order.
        If ReportFilters(8) = "Y" Then
            MastList.Columns.Add("GST Amount", 120, HorizontalAlignment.Right)
        End If
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Dim TmpStr As String = ""
        Dim rscrd As ADODB.Recordset = Nothing
        Dim I As Integer

        Call FillListViewColumnName("onclickItemTransSaleAnalysis", MastList)

        'prepare Query for  Execute
        TmpStr = "   select seriescode,dated,vchcode,srno,vchno,v145,v2,v3,vchtype, "
        TmpStr = TmpStr & "(select name from master1 where code = tran2.v4  ) as itemunit,"
        TmpStr = TmpStr & "(select igstamt+cgstamt+sgstamt from gstsummary where  itemcode=tran2.mastercode1 and vchcode=tran2.vchcode and srno=tran2.srno and dated >= " & ConvDateWRTCompType(CDate(ReportFilters(3)), 0, False) & " and dated <= " & ConvDateWRTCompType(CDate(ReportFilters(4)), 0, False) & " ) as gstamt"
        ' ReportFilters(5) supplies the master1 column name used for the party. The party is the
        ' master1 record named by the voucher's v1 field in tran1.
        TmpStr = TmpStr & ",(select " & ReportFilters(5) & " from master1 where code = (select v1 from tran1 where vchcode=tran2.vchcode )) as partyname"
        ' The item name in ReportFilters(0) is turned into its code through MasterName2Code with
        ' 6. Both date bounds are inclusive.
        TmpStr = TmpStr & " from tran2 where mastercode1= " & _
        MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " " & _
        " and dated >= " & ConvDateWRTCompType(CDate(ReportFilters(3)), 0, False) & " " & _
        " and dated <= " & ConvDateWRTCompType(CDate(ReportFilters(4)), 0, False) & " "
        If ReportFilters(1) = "Y" Then
            TmpStr = TmpStr & " and Mastercode2 = " & _
            MasterData.MasterName2Code(ReportFilters(2), 5, 0) & "  "
        End If
        ' ReportFilters(10) picks voucher type 9, type 3, or both. Any other text adds no
        ' voucher-type condition.
        If ReportFilters(10) = "Sales And Sales Return" Then
            TmpStr = TmpStr & " and vchtype in (9,3) "
        ElseIf ReportFilters(10) = "Sales Only" Then
            TmpStr = TmpStr & " and vchtype in (9) "
        ElseIf ReportFilters(10) = "Sales Return Only" Then
            TmpStr = TmpStr & " and vchtype in (3) "
        End If

        ' Sorting by date, then voucher number, code and serial number keeps each voucher's lines
        ' together and in order.
        TmpStr = TmpStr & " order by dated,vchno,vchcode,srno"
        'prepare Query for  Execute
        rscrd = New ADODB.Recordset
        rscrd = QueryExecutor.RunSqlQueryReturn(TmpStr, 1)

        Lbl_Header2.Text = "Item Name : " & ReportFilters(0)
        If AppGlobals.Comp_CompanyDateType = CompanyDateTypeEnglish Then
            Lbl_Header3.Text = "Date From : " & ConvSQLDate(CDate(ReportFilters(3))) & " To : " & ConvSQLDate(CDate(ReportFilters(4)))
        Else
            Lbl_Header3.Text = "Date From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
        End If
        If ReportFilters(1) = "Y" Then
            Lbl_Header4.Text = "MC Name : " & ReportFilters(2)
        End If
        ProgCounter = 1

        Do While Not rscrd.EOF
            If AppGlobals.reportAbort Then
                Exit Do
            End If
            ' ProgCounter starts at 1, so with 4 records the bar reads 25, 50, 75 and then 100.
            PrgressBar.Value = CInt(ProgCounter / rscrd.RecordCount * 100)
            ProgCounter = ProgCounter + 1
            ' Only slots 0 to 9 are cleared. The ListViewItem is still built from all 15 slots of
            ' ItmArr.
            ItmArr(0) = "" : ItmArr(1) = "" : ItmArr(2) = "" : ItmArr(3) = "" : ItmArr(4) = ""
            ItmArr(5) = "" : ItmArr(6) = "" : ItmArr(7) = "" : ItmArr(8) = "" : ItmArr(9) = ""

            If AppGlobals.Comp_CompanyDateType = CompanyDateTypeEnglish Then
                ItmArr(0) = ConvSQLDate(CDate(rscrd.Fields("dated").Value))
            Else
                ItmArr(0) = Format(rscrd.Fields("dated").Value, "dd-MM-yyyy")
            End If
            ItmArr(1) = rscrd.Fields("partyname").Value
            ItmArr(2) = Trim(rscrd.Fields("vchno").Value)
            ' A negative quantity is shown and totalled as positive. For example, -5 shows as 5.00
            ' and adds 5 to Throw_Total_Footer(3).
            If (rscrd.Fields("v145").Value < 0) Then
                ItmArr(3) = FormatNum(rscrd.Fields("v145").Value * (-1), 2)

                ' Totals are kept as formatted strings. An empty entry starts at 0, and each row
                ' parses the stored text again with CDbl before adding to it.
                If Len(Trim(Throw_Total_Footer(3))) = 0 Then : Throw_Total_Footer(3) = 0 : End If
                Throw_Total_Footer(3) = FormatNum(CDbl(Throw_Total_Footer(3)) + CDbl(rscrd.Fields("v145").Value * (-1)), 2)

            Else
                ItmArr(3) = FormatNum(rscrd.Fields("v145").Value, 2)

                If Len(Trim(Throw_Total_Footer(3))) = 0 Then : Throw_Total_Footer(3) = 0 : End If
                Throw_Total_Footer(3) = FormatNum(CDbl(Throw_Total_Footer(3)) + CDbl(rscrd.Fields("v145").Value), 2)

            End If
            ItmArr(4) = (rscrd.Fields("itemunit").Value)
            I = 5
            If ReportFilters(6) = "Y" Then
                ' Price (v2) is added to its total with its sign unchanged. Only v145 and v3 are
                ' made positive.
                ItmArr(I) = FormatNum(rscrd.Fields("v2").Value, 2)
                If Len(Trim(Throw_Total_Footer(I))) = 0 Then : Throw_Total_Footer(I) = 0 : End If
                Throw_Total_Footer(I) = FormatNum(CDbl(Throw_Total_Footer(I)) + CDbl(rscrd.Fields("v2").Value), 2)

                I = I + 1
                If (rscrd.Fields("v3").Value < 0) Then
                    ItmArr(I) = FormatNum(rscrd.Fields("v3").Value * (-1), 2)
                    If Len(Trim(Throw_Total_Footer(I))) = 0 Then : Throw_Total_Footer(I) = 0 : End If
                    Throw_Total_Footer(I) = FormatNum(CDbl(Throw_Total_Footer(I)) + CDbl(rscrd.Fields("v3").Value * (-1)), 2)


                    I = I + 1
                Else
                    ItmArr(I) = FormatNum(rscrd.Fields("v3").Value, 2)
                    If Len(Trim(Throw_Total_Footer(I))) = 0 Then : Throw_Total_Footer(I) = 0 : End If
                    Throw_Total_Footer(I) = FormatNum(CDbl(Throw_Total_Footer(I)) + CDbl(rscrd.Fields("v3").Value), 2)

                    I = I + 1
                End If
            End If
            If ReportFilters(8) = "Y" Then
                ' A NULL GST amount from the subquery counts as 0, both in the cell and in the
                ' total.
                ItmArr(I) = FormatNum(IIf(IsDBNull(rscrd.Fields("gstamt").Value), 0, rscrd.Fields("gstamt").Value), 2)
                If Len(Trim(Throw_Total_Footer(I))) = 0 Then : Throw_Total_Footer(I) = 0 : End If
                Throw_Total_Footer(I) = FormatNum(CDbl(Throw_Total_Footer(I)) + CDbl(IIf(IsDBNull(rscrd.Fields("gstamt").Value), 0, rscrd.Fields("gstamt").Value)), 2)
            End If

            ListItm = New ListViewItem(ItmArr)
            ' The Tag stores "vchcode;seriescode;vchtype;" with a trailing semicolon, which links
            ' the row back to its voucher.
            ListItm.Tag = (rscrd.Fields("vchcode").Value & ";" & rscrd.Fields("seriescode").Value & ";" & rscrd.Fields("vchtype").Value & ";")
            MastList.Items.Add(ListItm)

            rscrd.MoveNext()
        Loop
        ' This cleanup runs whether the loop ends at EOF or through reportAbort. It leaves the
        ' flags and progress bar in the same state as the early exit at the top.
        rscrd.Close()
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()

    End Sub

End Class
