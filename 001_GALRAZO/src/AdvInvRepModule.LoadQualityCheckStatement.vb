' Builds a quality check statement in a ListView for one kind of receiving voucher and date range,
' using the positional entries of ReportFilters: 0 is the series name, 1 and 2 are the date
' bounds, 3 and 4 are the master1 column names used for party and item, 5 and 6 are "Y" flags for
' the material centre and status columns, and 7 is the voucher kind. The method first checks a
' reload guard, then lays out the columns from those flags. It then builds one SQL query over
' tran2, with subselects into master1, SeriesConfig and VchQCItems, and walks the returned
' recordset into rows. Each row's array positions must match the columns added earlier, and the
' same positions index the running totals in Throw_Total_Footer. Shared flags reportAbort and
' tmpentercnt, plus the caller's ReportReload, coordinate aborting and reloading.
Option Strict Off
Option Explicit On


Imports ADODB
Imports System.Math
Imports System.Data.OleDb
Imports System.Data.SqlClient

Partial Public Class AdvInvRepModule

   ''' <summary>
   ''' Fills MastList and the header labels, and adds quantities into Throw_Total_Footer, which the
   ''' caller owns and which is not cleared here. Because of that, any totals already in the array
   ''' are carried on into this run.
   ''' </summary>
   Sub LoadQualityCheckStatement(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim prgcnt As Long
      Dim MastArr(50) As String
      Dim LoopCount As Double
      Dim StrQuery As String
      Dim PrevVchCode As Double
      Dim ListItm As ListViewItem
      Dim MastTab As Recordset
      ' With "refresh" ticked, a second call after a load does not rebuild anything. It only
      ' raises the shared flags, hides the progress bar and returns, so the list keeps its current
      ' rows.
      If RefreshReport.Checked And ReportReload = True Then
         tmpentercnt = True
         reportAbort = True
         PrgressBar.Visible = False
         Call Application.DoEvents()
         Exit Sub
      End If
      ' The flag is set before any work, so the guard above trips on the next call even if this
      ' run is later aborted.
      ReportReload = True
      MastList.Items.Clear()
      MastList.Refresh()
      MastList.Columns.Clear()
      LableHading.Text = "Quality Check Statement"
      ' The sentinel string converts to a Double so that the first row compares unequal to it and
      ' is treated as the start of a new voucher.
      PrevVchCode = "99999999999.99"
      MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
      MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
      MastList.Columns.Add("VchType", 100, HorizontalAlignment.Left)
      ' Party Name appears only for Purchase and Material Receipt Note, and the row-building code
      ' below applies the same test so that later columns do not shift.
      If ReportFilters.Item(7) = "Purchase" Or ReportFilters.Item(7) = "Material Receipt Note" Then
         MastList.Columns.Add("Party Name", 100, HorizontalAlignment.Left)
      End If
      If ReportFilters.Item(5) = "Y" Then
         MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
      End If
      MastList.Columns.Add("Item Name", 100, HorizontalAlignment.Left)
      MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
      MastList.Columns.Add("Recieved Qty", 100, HorizontalAlignment.Right)
      MastList.Columns.Add("Short Qty", 100, HorizontalAlignment.Right)
      MastList.Columns.Add("Rejected Qty", 100, HorizontalAlignment.Right)
      MastList.Columns.Add("Accpected Qty", 100, HorizontalAlignment.Right)
      If ReportFilters.Item(6) = "Y" Then
         MastList.Columns.Add("Status", 100, HorizontalAlignment.Left)
      End If
      MastList.View = View.Details
      MastList.GridLines = True
      MastList.FullRowSelect = True
      MastList.MultiSelect = True
      ' Column setup is finished before any rows are added, because every row array is laid out by
      ' these positions.
      Call ReportColumn("QualityCheckStatement", MastList)
      StrQuery = "   select SeriesCode,dated,vchtype,vchcode,vchno,srno,v145,"
      ' ReportFilters items 3 and 4 are pasted in as column names of master1, so the party and
      ' item text shown depends on which master1 column the caller picks.
      StrQuery = StrQuery & "(select " & ReportFilters.Item(3) & " from master1 where code in (select v1 from tran1 where vchcode=tran2.vchcode)) as pname,"
      StrQuery = StrQuery & " mastercode1,(select " & ReportFilters.Item(4) & " from master1 where code=tran2.mastercode1) as iname,"
      StrQuery = StrQuery & " mastercode2,(select name from master1 where code=tran2.mastercode2) as mcname,"
      StrQuery = StrQuery & " v4,(select name from master1 where code=tran2.v4) as Unit,"
      ' qcEnable is the series setting that decides the Status text, and penDone is non-null when
      ' VchQCItems holds at least one row for the voucher.
      StrQuery = StrQuery & "(select b87 from SeriesConfig where code=tran2.SeriesCode) as qcEnable,"
      StrQuery = StrQuery & "(select top 1 vchcode from VchQCItems where vchcode=tran2.vchcode) as penDone,"
      ' Each QC quantity takes the first VchQCItems row that matches both the voucher and the
      ' item, so several QC rows for one item on one voucher contribute only one value.
      StrQuery = StrQuery & "(select top 1 v1 from VchQCItems as v where v.itemcode=tran2.Mastercode1 and v.vchcode=tran2.vchcode ) as receqty ,"
      StrQuery = StrQuery & "(select top 1 v11 from VchQCItems as v where v.itemcode=tran2.Mastercode1 and v.vchcode=tran2.vchcode ) as shortqty ,"
      StrQuery = StrQuery & "(select top 1 v14 from VchQCItems as v where v.itemcode=tran2.Mastercode1 and v.vchcode=tran2.vchcode ) as rejectedqty, "
      StrQuery = StrQuery & "(select top 1 v17 from VchQCItems as v where v.itemcode=tran2.Mastercode1 and v.vchcode=tran2.vchcode ) as accpetqty "
      StrQuery = StrQuery & " from tran2 where"
      ' Filter 7 is mapped to a numeric vchtype: Purchase 2, Material Receipt Note 4, Stock
      ' Journal 8, Stock Transfer 5 and Internal Challan Receipt 41. Each branch then adds an
      ' optional series condition that MasterSeriesName2Code resolves with that same vchtype.
      If ReportFilters.Item(7) = "Purchase" Then
         StrQuery = StrQuery & " vchtype=" & 2 & " and trantype=1"
         If ReportFilters.Item(0) = "--All Series--" Then
            StrQuery = StrQuery & ""
         Else
            StrQuery = StrQuery & " and seriescode = " & MasterSeriesName2Code(ReportFilters.Item(0), 2) & "  "
         End If
      ElseIf ReportFilters.Item(7) = "Material Receipt Note" Then
         StrQuery = StrQuery & "  vchtype=" & 4 & " and trantype=1"
         If ReportFilters.Item(0) = "--All Series--" Then
            StrQuery = StrQuery & ""
         Else
            StrQuery = StrQuery & " and seriescode = " & MasterSeriesName2Code(ReportFilters.Item(0), 4) & "  "
         End If
      ElseIf ReportFilters.Item(7) = "Stock Journal" Then
         StrQuery = StrQuery & "   vchtype=" & 8 & " and trantype=1 "
         If ReportFilters.Item(0) = "--All Series--" Then
            StrQuery = StrQuery & ""
         Else
            StrQuery = StrQuery & " and seriescode = " & MasterSeriesName2Code(ReportFilters.Item(0), 8) & "  "
         End If
      ElseIf ReportFilters.Item(7) = "Stock Transfer" Then
         ' Stock Transfer alone also restricts srno to below 1000.
         StrQuery = StrQuery & "   vchtype=" & 5 & " and trantype=1 and srno<1000"
         If ReportFilters.Item(0) = "--All Series--" Then
            StrQuery = StrQuery & ""
         Else
            StrQuery = StrQuery & " and seriescode = " & MasterSeriesName2Code(ReportFilters.Item(0), 5) & "  "
         End If
      ElseIf ReportFilters.Item(7) = "Internal Challan Receipt" Then
         StrQuery = StrQuery & "   vchtype=" & 41 & " and trantype=1"
         If ReportFilters.Item(0) = "--All Series--" Then
            StrQuery = StrQuery & ""
         Else
            StrQuery = StrQuery & " and seriescode = " & MasterSeriesName2Code(ReportFilters.Item(0), 41) & "  "
         End If
      End If
      ' Both date bounds are converted with FromDate2OleDate and compared inclusively, so vouchers
      ' dated on the From and To days are both included.
      StrQuery = StrQuery & " and dated >= " & FromDate2OleDate(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & FromDate2OleDate(CDate(ReportFilters.Item(2)), 0, False) & " "
      ' Rows come back ordered by date, voucher and srno. The blanking of repeated voucher columns
      ' works only where rows of one voucher come out adjacent.
      StrQuery = StrQuery & " order by dated,vchcode,srno"
      MastTab = New Recordset
      MastTab = QueryExecutor.RunSqlQueryReturn(StrQuery, 1)
      ' ReportHeading runs before the header texts below are set, so those assignments take
      ' precedence over whatever it puts in labels 2 to 4.
      Call ReportHeading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
      Lbl_Header2.Text = "Series Name : " & ReportFilters.Item(0)
      If Comp_CompanyDateType = G_EngCData Then
         Lbl_Header3.Text = "From : " & ConvertDateType(ReportFilters.Item(1)) & " To : " & ConvertDateType(ReportFilters.Item(2))
      Else
         Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")
      End If
      If ReportFilters.Item(7) = "Purchase" Then
         Lbl_Header4.Text = "QC Statement for Purchase"
      ElseIf ReportFilters.Item(7) = "Material Receipt Note" Then
         Lbl_Header4.Text = "QC Statement for Material Receipt Note"
      ElseIf ReportFilters.Item(7) = "Stock Journal" Then
         Lbl_Header4.Text = "QC Statement for Stock Journal"
      ElseIf ReportFilters.Item(7) = "Stock Transfer" Then
         Lbl_Header4.Text = "QC Statement for Stock Transfer"
      ElseIf ReportFilters.Item(7) = "Internal Challan Receipt" Then
         Lbl_Header4.Text = "QC Statement for Internal Challan Receipt"
      End If
      prgcnt = 1
      Do While Not MastTab.EOF
         If reportAbort = True Then Exit Do
         ' prgcnt starts at 1, so the bar shows the share of rows reached so far, including the
         ' current one. For example, with 200 rows the first row gives 1/200*100 = 0.5 and the
         ' last gives 100.
         PrgressBar.Value = (prgcnt / MastTab.RecordCount) * 100
         prgcnt = prgcnt + 1
         ' Slots 0 to 15 are cleared for each row, because a slot that is skipped (for example a
         ' null Unit) would otherwise keep the previous row's text.
         MastArr(0) = ""
         MastArr(1) = ""
         MastArr(2) = ""
         MastArr(3) = ""
         MastArr(4) = ""
         MastArr(5) = ""
         MastArr(6) = ""
         MastArr(7) = ""
         MastArr(8) = ""
         MastArr(9) = ""
         MastArr(10) = ""
         MastArr(11) = ""
         MastArr(12) = ""
         MastArr(13) = ""
         MastArr(14) = ""
         MastArr(15) = ""
         LoopCount = 0
         ' Date, voucher number, type, party and material centre are filled only on the first row
         ' of each voucher. Later rows of the same vchcode leave these cells blank, which depends
         ' on the ordering in the query.
         If PrevVchCode <> MastTab.Fields.Item("vchcode").Value Then
            If Comp_CompanyDateType = G_EngCData Then
               MastArr(LoopCount) = ConvertDateType(MastTab.Fields.Item("dated").Value)
            Else
               MastArr(LoopCount) = Format(MastTab.Fields.Item("dated").Value, "dd-MM-yyyy")
            End If
            LoopCount = LoopCount + 1
            MastArr(LoopCount) = Trim(MastTab.Fields.Item("vchno").Value)
            LoopCount = LoopCount + 1
            MastArr(LoopCount) = Vchtype2ShortName(MastTab.Fields.Item("vchtype").Value)
            LoopCount = LoopCount + 1
            If ReportFilters.Item(7) = "Purchase" Or ReportFilters.Item(7) = "Material Receipt Note" Then
               If Not IsDBNull(MastTab.Fields.Item("pname").Value) Then
                  MastArr(LoopCount) = MastTab.Fields.Item("pname").Value
                  LoopCount = LoopCount + 1
               Else
                  MastArr(LoopCount) = ""
                  LoopCount = LoopCount + 1
               End If
            End If
            If ReportFilters.Item(5) = "Y" Then
               If Not IsDBNull(MastTab.Fields.Item("mcname").Value) Then MastArr(LoopCount) = MastTab.Fields.Item("mcname").Value
               LoopCount = LoopCount + 1
            End If
         Else
            ' Blank cells still advance LoopCount by the same amount as the filled branch, so that
            ' the item and quantity cells stay under their headers.
            MastArr(LoopCount) = ("")
            LoopCount = LoopCount + 1
            MastArr(LoopCount) = ("")
            LoopCount = LoopCount + 1
            MastArr(LoopCount) = ("")
            LoopCount = LoopCount + 1
            If ReportFilters.Item(7) = "Purchase" Or ReportFilters.Item(7) = "Material Receipt Note" Then
               MastArr(LoopCount) = ("")
               LoopCount = LoopCount + 1
            End If
            If ReportFilters.Item(5) = "Y" Then
               MastArr(LoopCount) = (" ")
               LoopCount = LoopCount + 1
            End If
         End If
         ' Worked position example: for Purchase with the material centre on, the slots are Date
         ' 0, Vch No 1, VchType 2, Party 3, Material Centre 4, Item 5, Unit 6, Received 7, Short
         ' 8, Rejected 9, Accepted 10 and Status 11. Totals therefore accumulate in
         ' Throw_Total_Footer(7) to (10).
         MastArr(LoopCount) = MastTab.Fields.Item("iname").Value
         LoopCount = LoopCount + 1
         If Not IsDBNull(MastTab.Fields.Item("Unit").Value) Then
            MastArr(LoopCount) = MastTab.Fields.Item("Unit").Value
         End If
         LoopCount = LoopCount + 1
         ' For the stock voucher kinds, the received figure comes from tran2.v145 rather than from
         ' the QC receqty subselect.
         If ReportFilters.Item(7) = "Stock Transfer" Or ReportFilters.Item(7) = "Stock Journal" Or ReportFilters.Item(7) = "Internal Challan Receipt" Then
            MastArr(LoopCount) = FormatDecimal(MastTab.Fields.Item("v145").Value, 2)
            ' An empty or blank footer slot is seeded with 0 so that the CDbl on the next line has
            ' a number to add to.
            If Len(Trim(Throw_Total_Footer(LoopCount))) = 0 Then
               Throw_Total_Footer(LoopCount) = 0
            End If
            ' The running total is rounded to 2 places and stored as text after each row, then
            ' parsed back on the next row. Each addition therefore works on the rounded value; for
            ' example, 1.005 followed by 2.004 is kept as the text of 1.005 rounded, and then
            ' added to 2.004.
            Throw_Total_Footer(LoopCount) = FormatDecimal(CDbl(Throw_Total_Footer(LoopCount)) + CDbl(MastTab.Fields.Item("v145").Value), 2)
            LoopCount = LoopCount + 1
         Else
            ' A null received quantity leaves the cell empty and adds nothing to the total, unlike
            ' a zero.
            If Not IsDBNull(MastTab.Fields.Item("receqty").Value) Then
               MastArr(LoopCount) = FormatDecimal(MastTab.Fields.Item("receqty").Value, 2)
               If Len(Trim(Throw_Total_Footer(LoopCount))) = 0 Then
                  Throw_Total_Footer(LoopCount) = 0
               End If
               Throw_Total_Footer(LoopCount) = FormatDecimal(CDbl(Throw_Total_Footer(LoopCount)) + CDbl(MastTab.Fields.Item("receqty").Value), 2)
            Else
               MastArr(LoopCount) = ""
            End If
            LoopCount = LoopCount + 1
         End If
         ' All five voucher kinds satisfy this test, so the branch that writes zeros below is
         ' reached only when filter 7 holds some other value.
         If ReportFilters.Item(7) = "Stock Transfer" Or ReportFilters.Item(7) = "Stock Journal" Or ReportFilters.Item(7) = "Internal Challan Receipt" Or ReportFilters.Item(7) = "Material Receipt Note" Or ReportFilters.Item(7) = "Purchase" Then
            If Not IsDBNull(MastTab.Fields.Item("shortqty").Value) Then
               MastArr(LoopCount) = FormatDecimal(MastTab.Fields.Item("shortqty").Value, 2)
               If Len(Trim(Throw_Total_Footer(LoopCount))) = 0 Then
                  Throw_Total_Footer(LoopCount) = 0
               End If
               Throw_Total_Footer(LoopCount) = FormatDecimal(CDbl(Throw_Total_Footer(LoopCount)) + CDbl(MastTab.Fields.Item("shortqty").Value), 2)
            Else
               MastArr(LoopCount) = ""
            End If
            LoopCount = LoopCount + 1
            If Not IsDBNull(MastTab.Fields.Item("rejectedqty").Value) Then
               MastArr(LoopCount) = FormatDecimal(MastTab.Fields.Item("rejectedqty").Value, 2)
               If Len(Trim(Throw_Total_Footer(LoopCount))) = 0 Then
                  Throw_Total_Footer(LoopCount) = 0
               End If
               Throw_Total_Footer(LoopCount) = FormatDecimal(CDbl(Throw_Total_Footer(LoopCount)) + CDbl(MastTab.Fields.Item("rejectedqty").Value), 2)
            Else
               MastArr(LoopCount) = ""
            End If
            LoopCount = LoopCount + 1
            If Not IsDBNull(MastTab.Fields.Item("accpetqty").Value) Then
               MastArr(LoopCount) = FormatDecimal(MastTab.Fields.Item("accpetqty").Value, 2)
               If Len(Trim(Throw_Total_Footer(LoopCount))) = 0 Then
                  Throw_Total_Footer(LoopCount) = 0
               End If
               Throw_Total_Footer(LoopCount) = FormatDecimal(CDbl(Throw_Total_Footer(LoopCount)) + CDbl(MastTab.Fields.Item("accpetqty").Value), 2)
            Else
               MastArr(LoopCount) = ""
            End If
            LoopCount = LoopCount + 1
         Else
            ' This branch writes three "0.00" cells without touching Throw_Total_Footer.
            MastArr(LoopCount) = FormatDecimal(0, 2)
            LoopCount = LoopCount + 1
            MastArr(LoopCount) = FormatDecimal(0, 2)
            LoopCount = LoopCount + 1
            MastArr(LoopCount) = FormatDecimal(0, 2)
            LoopCount = LoopCount + 1
         End If
         ' The status cell is written only on a voucher's first row. LoopCount therefore advances
         ' here only for those rows, and continuation rows leave the Status column blank.
         If ReportFilters.Item(6) = "Y" Then
            If PrevVchCode <> MastTab.Fields.Item("vchcode").Value Then
               ' A qcEnable of 0 on the series means QC is not required. For any other value, the
               ' status is Done when a VchQCItems row exists for the voucher and Pending when none
               ' does.
               If MastTab.Fields.Item("qcEnable").Value = 0 Then
                  MastArr(LoopCount) = "Not Required"
               ElseIf MastTab.Fields.Item("qcEnable").Value <> 0 Then
                  If Not IsDBNull(MastTab.Fields.Item("penDone").Value) Then
                     MastArr(LoopCount) = "Done"
                  Else
                     MastArr(LoopCount) = "Pending"
                  End If
               End If
               LoopCount = LoopCount + 1
            End If
         End If
         ' PrevVchCode is updated for every row, whether or not the status column is on.
         PrevVchCode = MastTab.Fields.Item("vchcode").Value
         ' The whole 51-slot array becomes the item text and its subitems, but only as many as
         ' there are columns are displayed.
         ListItm = New ListViewItem(MastArr)
         If ReportFilters.Item(7) = "Purchase" Then
            ' The tag has the form "vchcode;seriescode;vchtype;qcEnable;", for example
            ' "1234;3;2;1;" for a Purchase row. The trailing semicolon is part of the tag, and a
            ' filter value outside the five kinds leaves the tag unset.
            ListItm.Tag = MastTab.Fields.Item("Vchcode").Value & ";" & MastTab.Fields.Item("SeriesCode").Value & ";" & 2 & ";" & MastTab.Fields.Item("qcEnable").Value & ";"
         ElseIf ReportFilters.Item(7) = "Material Receipt Note" Then
            ListItm.Tag = MastTab.Fields.Item("Vchcode").Value & ";" & MastTab.Fields.Item("SeriesCode").Value & ";" & 4 & ";" & MastTab.Fields.Item("qcEnable").Value & ";"
         ElseIf ReportFilters.Item(7) = "Stock Journal" Then
            ListItm.Tag = MastTab.Fields.Item("Vchcode").Value & ";" & MastTab.Fields.Item("SeriesCode").Value & ";" & 8 & ";" & MastTab.Fields.Item("qcEnable").Value & ";"
         ElseIf ReportFilters.Item(7) = "Stock Transfer" Then
            ListItm.Tag = MastTab.Fields.Item("Vchcode").Value & ";" & MastTab.Fields.Item("SeriesCode").Value & ";" & 5 & ";" & MastTab.Fields.Item("qcEnable").Value & ";"
         ElseIf ReportFilters.Item(7) = "Internal Challan Receipt" Then
            ListItm.Tag = MastTab.Fields.Item("Vchcode").Value & ";" & MastTab.Fields.Item("SeriesCode").Value & ";" & 41 & ";" & MastTab.Fields.Item("qcEnable").Value & ";"
         End If
         MastList.Items.Add(ListItm)
         MastTab.MoveNext()
      Loop
      ' Leaving the loop early through reportAbort skips nothing here: the rows added so far stay
      ' in the list, and the recordset is still closed.
      MastTab.Close()
      ' Both flags are raised at the end of every completed or aborted load, matching what the
      ' early-exit path does.
      tmpentercnt = True
      reportAbort = True
      PrgressBar.Visible = False
      Call Application.DoEvents()
   End Sub

End Class
