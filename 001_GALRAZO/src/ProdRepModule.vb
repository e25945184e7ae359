Partial Public Class ProdRepModule

    Public Sub LoadBlendMasterlist(ByRef LableHading As Label, _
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


        ' With refresh checked and a load already flagged, only set the abort flags and hide the
        ' bar. ReportReload is ByRef, so setting it below sends the caller's next call down this
        ' path.
        If (RefreshReport.Checked And ReportReload = True) Then
            ReportStatus.tmpentercnt = True
            ReportStatus.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ReportReload = True

        LableHading.Text = "Blend Production List"
        ' Columns are cleared too, so repeated loads do not add the two columns again.
        MastList.Items.Clear()

        '~~~~~ remove all Columns
        MastList.Columns.Clear()
        MastList.Refresh()

        initial(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, _
        Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, _
        Throw_Total_Footer)

        '~~~~~~ set masters listview headers
        MastList.Columns.Add("Name", 380, HorizontalAlignment.Left)
        MastList.Columns.Add("Alias", 380, HorizontalAlignment.Left)

        Dim detailedH(4) As String

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Cursor.Current = Cursors.WaitCursor
        Dim Lvt As ListViewItem
        Dim tip As New ToolTip
        Dim dbRec As New ADODB.Recordset
        With DataAccess.QueryRunner
            ' Grouping on all three columns drops duplicate rows, and rows come back sorted by
            ' name.
            dbRec = .RunSqlQueryReturn(" select code,Name,alias from blendMaster group by code,Name,alias order by name ", 1)
        End With

        Dim OldMasterCode As String = ""
        cnt = 1
        Do Until dbRec.EOF
            ' cnt starts at 1, so with 4 records the bar shows 25, 50, 75, then 100.
            PrgressBar.Value = (cnt / dbRec.RecordCount) * 100
            PrgressBar.Visible = True
            cnt = cnt + 1
            detailedH(0) = ""
            detailedH(1) = ""
            detailedH(2) = ""
            detailedH(3) = ""
            detailedH(4) = ""

            '~~~~~~~~~~~~~~     Master Name
            detailedH(0) = dbRec.Fields("Name").Value

            detailedH(1) = dbRec.Fields("alias").Value
            Lvt = New ListViewItem(detailedH)
            ' The code is kept only in Tag and is not shown in any column.
            Lvt.Tag = dbRec.Fields("code").Value ' store the listviewItem Tag getfromDB

            MastList.Items.Add(Lvt)
            dbRec.MoveNext()
        Loop

        ' These are the same flags as the early exit. DoEvents lets the form repaint the hidden
        ' bar before returning.
        ReportStatus.tmpentercnt = True
        ReportStatus.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
