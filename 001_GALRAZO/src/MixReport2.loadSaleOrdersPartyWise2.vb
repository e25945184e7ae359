' Fills a ListView with a party-wise sale order report read through an ADODB query, and adds ten
' detail columns when a report filter asks for them. The method acts as a toggle. When the refresh
' checkbox is ticked and a load has already happened, it only raises the shared abort flags.
' Otherwise it rebuilds the columns, runs the query and adds one row per grouped record while
' moving the progress bar. The loop checks AppGlobals.reportAbort before each record so that other
' code can stop it, and both paths end by setting the shared flags and hiding the progress bar.
Imports ADODB
Imports System.Data.SQLite
Imports Microsoft.Office.Interop
Imports System.Data.OleDb
Imports GALRAZO.MasterReportSetting

Partial Public Class MixReport2

    Public Sub loadSaleOrdersPartyWise2(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)

        ' A call made while the checkbox is ticked after a load does not reload anything:
        ' ReportReload stays True, and control falls through to the common ending that sets the
        ' abort flag.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else

            ' Set before loading so that the next call with the checkbox ticked takes the first
            ' branch instead of reloading.
            ReportReload = True

            LableHading.Text = "Sale Order Party Wise"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Dim J As Double = 0
            'add column header header
            MastList.Columns.Add("Account Name", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("RefNo.", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Date", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Item Name", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Main Qty.", 110, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Alt Qty.", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Sub Qty.", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Amt.", 120, HorizontalAlignment.Right)

            ' Element 19 of the filter list switches on the ten detail columns. The row array is
            ' filled for them either way, and any subitems beyond the column count are simply not
            ' displayed.
            If ReportFilters(19) = "Y" Then
                MastList.Columns.Add("P1", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("P2", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("P3", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("P4", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("P5", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Qty.", 110, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Qty.", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Qty.", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Unit", 110, HorizontalAlignment.Right)
                MastList.Columns.Add("Amt.", 120, HorizontalAlignment.Right)
            End If

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' Applied only after every column exists, and keyed by this report's name.
            ApplyColumnSettings("SaleOrdersPartyWise", MastList)


            Dim TmpArr(40) As String
            Dim LvItem As ListViewItem

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            Dim Str As String
            Str = "select dated,refcode,method,"
            ' Party and item names are looked up from master1 by code through correlated
            ' subqueries.
            Str = Str & "(select name from master1 as m where m.code=vchitemref.partycode) as accountname,refno,"
            Str = Str & "(select name from master1 as m where m.code=vchitemref.itemcode) as itemname, "
            Str = Str & "sum(MainQty) as total_mainqty, sum(AltQty) as total_altqty,sum(SubQty) as total_subqty,sum(Amount) as total_amt,"
            Str = Str & "para1,para2,para3,para4,para5,MainQty,AltQty,SubQty,Amount,"

            ' The unit is the name of the master1 row whose code equals the item's v1 value.
            Str = Str & "(select name from master1 where code in(select v1 from master1 as m where m.code=vchitemref.itemcode)) as unit"

            ' The per-line quantities and amount are also grouping columns, so each sum only
            ' merges identical lines. For example, two matching lines with MainQty 5 give
            ' total_mainqty 10.
            Str = Str & " from vchitemref  where rectype in(3,5) and method=1 group by dated,partycode,itemcode,refno,para1,para2,para3,para4,para5,MainQty,AltQty,SubQty,method,refcode,Amount"


            Dim LRs As New ADODB.Recordset


            LRs = objGP189.RunSqlQueryReturn(Str, 1)
            Dim ReportRowNo As Integer
            ReportRowNo = 1

            While LRs.EOF = False
                ' Checked before each record so that a flag raised elsewhere stops the fill
                ' partway through.
                If AppGlobals.reportAbort = True Then
                    Exit While
                End If
                ' Gives the percentage of rows reached. Row 50 of 200 gives 25, and because
                ' ReportRowNo starts at 1, the last row gives 100.
                PrgressBar.Value = ReportRowNo / LRs.RecordCount * 100
                ReportRowNo += 1

                ' Positions 0 to 30 are blanked so that no value from the previous record carries
                ' over. Only positions 0 to 17 are filled below.
                TmpArr(0) = ""
                TmpArr(1) = ""
                TmpArr(2) = ""
                TmpArr(3) = ""
                TmpArr(4) = ""
                TmpArr(5) = ""
                TmpArr(6) = ""
                TmpArr(7) = ""
                TmpArr(8) = ""
                TmpArr(9) = ""
                TmpArr(10) = ""
                TmpArr(11) = ""
                TmpArr(12) = ""
                TmpArr(13) = ""
                TmpArr(14) = ""
                TmpArr(15) = ""
                TmpArr(16) = ""
                TmpArr(17) = ""
                TmpArr(18) = ""
                TmpArr(19) = ""
                TmpArr(20) = ""
                TmpArr(21) = ""
                TmpArr(22) = ""
                TmpArr(23) = ""
                TmpArr(24) = ""
                TmpArr(25) = ""
                TmpArr(26) = ""
                TmpArr(27) = ""
                TmpArr(28) = ""
                TmpArr(29) = ""
                TmpArr(30) = ""

                ' J is the running column position, and fields are written in the same order as
                ' the columns were added.
                J = 0

                TmpArr(J) = LRs.Fields("accountname").Value
                J = J + 1

                TmpArr(J) = Trim(LRs.Fields("refno").Value)
                J = J + 1

                TmpArr(J) = LRs.Fields("dated").Value
                J = J + 1

                TmpArr(J) = LRs.Fields("ItemName").Value
                J = J + 1

                TmpArr(J) = LRs.Fields("total_mainqty").Value
                J = J + 1

                ' J is 5 at this point, so the fixed index matches the running position.
                TmpArr(5) = LRs.Fields("total_altqty").Value
                J = J + 1

                TmpArr(J) = LRs.Fields("total_subqty").Value
                J = J + 1

                TmpArr(J) = LRs.Fields("total_amt").Value
                J = J + 1

                TmpArr(J) = LRs.Fields("para1").Value
                J = J + 1

                TmpArr(J) = LRs.Fields("para2").Value
                J = J + 1

                TmpArr(J) = LRs.Fields("para3").Value
                J = J + 1


                TmpArr(J) = Trim(LRs.Fields("para4").Value)
                J = J + 1

                TmpArr(J) = Trim(LRs.Fields("para5").Value)
                J = J + 1

                TmpArr(J) = LRs.Fields("MainQty").Value
                J = J + 1

                TmpArr(J) = LRs.Fields("AltQty").Value
                J = J + 1

                TmpArr(J) = LRs.Fields("SubQty").Value
                J = J + 1

                TmpArr(J) = LRs.Fields("unit").Value
                J = J + 1


                TmpArr(J) = LRs.Fields("Amount").Value
                J = J + 1

                ' Each array entry becomes one cell: the first is the item text and the rest are
                ' subitems.
                LvItem = New Windows.Forms.ListViewItem(TmpArr)
                MastList.Items.Add(LvItem)
                LRs.MoveNext()
            End While
            ' Reached once the records run out or the loop is aborted.
            LRs.Close()
        End If

        ' Runs after both branches, so every call ends with the abort flag raised and the progress
        ' bar hidden.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
