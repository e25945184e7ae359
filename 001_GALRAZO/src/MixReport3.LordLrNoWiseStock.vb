' Builds an "LR No. Wise Stock" listing in a ListView for the one LR number held in the first
' report filter. It clears the list, adds twelve columns, then queries transport vouchers joined
' to their transaction rows and master names, adding one row per record. Type 2 rows fill Purc Qty
' and its footer total, and type 5 rows fill Adj Qty and its own total. The ReportReload flag
' together with the RefreshReport checkbox blocks a second load, and shared AppGlobals flags are
' set when the run ends.
Imports System.Drawing.Printing
Imports ADODB
Imports System.Windows.Forms.ListViewItem
Partial Public Class MixReport3

    Sub LordLrNoWiseStock(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim SrNo As Integer
        ' When the refresh box is ticked and the report has already loaded, it leaves without
        ' rebuilding, but first sets the same global flags and hides the progress bar as a normal
        ' finish does.
        If RefreshReport.Checked And (ReportReload = True) Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False
            Application.DoEvents() : Exit Sub
        End If
        ' Set before any work is done, so a later call with the refresh box ticked is skipped.
        ReportReload = True
        LableHading.Text = "LR No. Wise Stock " 'Assign Report Heading at Top of the Report
        MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()
        ' Runs before any row is added, so everything it sets on the labels and in
        ' Throw_Total_Footer comes before the totals built up in the loop.
        Call ReportFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        MastList.Columns.Add("Vch Date", 140, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Entry Date", 140, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch No.", 70, HorizontalAlignment.Left)
        MastList.Columns.Add("Transporter Name", 160, HorizontalAlignment.Left)
        MastList.Columns.Add("LR No.", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("MC Name", 140, HorizontalAlignment.Left)
        MastList.Columns.Add("Party Name", 140, HorizontalAlignment.Left)
        MastList.Columns.Add("Item Name", 140, HorizontalAlignment.Left)
        MastList.Columns.Add("Bale No.", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Purc Qty", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Adj Qty", 150, HorizontalAlignment.Right)
        Dim tmpItem As String = ""
        Call ReportMast("LRWiseStock", MastList)
        ' Indexes 0 to 11 of Items line up with the twelve columns added above.
        Dim Items(20) As String : MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True
        Dim lvi As ListViewItem
        Dim tmpQry As String = "select t2.SeriesCode as scode,t2.dated as ndate,t2.VchType as vchtype,vt.dated as edate,vt.vchno as vchnum,vt.Transport as tname,vt.grno as LRno,vt.vchcode as vcode"
        tmpQry += ",m3.name as mcname,m2.name as pname,m1.name as iname,t2.v145 as qty,t2.t1 as bale from (((( VchTransport as vt"
        tmpQry += " left join tran2 as t2 on t2.vchcode =  vt.Vchcode )"
        tmpQry += " left join master1 as m1 on t2.Mastercode1= m1.code ) "
        tmpQry += " left join master1 as m2 on t2.v80= m2.code )"
        tmpQry += " left join master1 as m3 on t2.Mastercode2= m3.code ) "
        ' The where clause tests t2 columns, so vouchers with no matching tran2 row drop out even
        ' though the join is a left join. Ordering by vchtype puts type 2 rows ahead of type 5
        ' rows.
        tmpQry = tmpQry & " where t2.trantype = 1 and t2.vchtype in (2 ,5) and T2.SRNO <=1000 and vt.GRNo = " & SqlSafe(Trim(ReportFilters(0))) & " order by t2.vchtype"

        Dim rsVchData As New Recordset
        rsVchData = AppGlobals.RunSqlQueryReturn(tmpQry, 1)
        Lbl_Header2.Text = "LR No. : " & ReportFilters(0)

        SrNo = 1 : MastList.BeginUpdate()
        Do While rsVchData.EOF = False
            If AppGlobals.reportAbort Then Exit Do
            ' Percent of rows read so far. With 4 records, the first row gives 1/4*100 = 25 and
            ' the last gives 100.
            PrgressBar.Value = ((SrNo) / rsVchData.RecordCount) * 100 : SrNo += 1
            Items(0) = "" : Items(1) = "" : Items(2) = "" : Items(3) = "" : Items(4) = "" : Items(5) = ""
            Items(6) = "" : Items(7) = "" : Items(8) = "" : Items(9) = "" : Items(10) = "" : Items(11) = ""
            ' tmpItem holds its value across rows, so each type 5 row shows the party of the last
            ' type 2 row read before it, or nothing if no type 2 row came first.
            If rsVchData.Fields("vchtype").Value = 2 Then tmpItem = "" : tmpItem = rsVchData.Fields("pname").Value & ""
            Items(0) = Format(rsVchData.Fields("ndate").Value, "dd-MM-yyyy")
            Items(1) = AppGlobals.Vchtype2ShortName(rsVchData.Fields("vchtype").Value)
            Items(2) = Format(rsVchData.Fields("edate").Value, "dd-MM-yyyy")
            Items(3) = Trim(rsVchData.Fields("vchnum").Value & "")
            Items(4) = rsVchData.Fields("tname").Value & ""
            Items(5) = rsVchData.Fields("LRno").Value & ""
            Items(6) = rsVchData.Fields("mcname").Value & ""
            Items(7) = tmpItem
            Items(8) = rsVchData.Fields("iname").Value & ""
            Items(9) = rsVchData.Fields("bale").Value & ""
            If Not IsDBNull(rsVchData.Fields("qty").Value) Then
                If rsVchData.Fields("vchtype").Value = 2 Then
                    Items(10) = Format2(rsVchData.Fields("qty").Value, gItemtype.QtyDecimal)
                    ' Totals are kept as strings, so an empty slot is seeded with 0 before adding.
                    ' For example, "" plus 12.5 gives 12.5, and then plus 3 gives 15.5, passed to
                    ' F2 with 2.
                    If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                    Throw_Total_Footer(10) = F2(CDbl(Throw_Total_Footer(10)) + CDbl(rsVchData.Fields("qty").Value), 2)
                Else
                    If rsVchData.Fields("vchtype").Value = 5 Then
                        Items(11) = Format2(rsVchData.Fields("qty").Value, gItemtype.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                        Throw_Total_Footer(11) = F2(CDbl(Throw_Total_Footer(11)) + CDbl(rsVchData.Fields("qty").Value), 2)
                    End If
                End If
            End If
            lvi = New ListViewItem(Items)
            ' Voucher code, type and series code joined by semicolons, with a trailing semicolon,
            ' for later use of the row.
            lvi.Tag = rsVchData.Fields("vcode").Value & ";" & rsVchData.Fields("vchtype").Value & ";" & rsVchData.Fields("scode").Value & ";"
            MastList.Items.Add(lvi)
            rsVchData.MoveNext()
        Loop
        MastList.EndUpdate()
        rsVchData.Close()
        ' reportAbort is left True after a full run as well as after an abort, along with
        ' tmpentercnt.
        AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


End Class
