' Fills one shared ListView report with master1 records of a single master type: 206 in
' LoadProcessMaster, 207 in LoadProcessCategory and 208 in LoadProcessBOM. Each routine has two
' paths. If the refresh box is checked and ReportReload is already True, it skips reloading.
' Otherwise it sets ReportReload, rebuilds the columns, runs one query whose correlated subqueries
' turn stored codes into names, and adds one tagged row per record. Apart from the detailed BOM
' hand-off, both paths then recompute the footer totals, hide the progress bar and set
' AppGlobals.tmpentercnt and AppGlobals.reportAbort to True.
Imports GALRAZO.Flight
Imports GALRAZO.global_asax
Imports System.Data.SQLite

Partial Public Class MasterListModule

    Sub LoadProcessMaster(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        ' Both conditions must hold to skip the reload, so the first call always loads even with
        ' refresh checked. That first call sets ReportReload, which makes a later checked call
        ' take this branch and leave the current rows in place.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else

            ' Set before loading, so the next call with refresh checked sees the list as already
            ' loaded.
            ReportReload = True
            LableHading.Text = "List Of Process Master"

            ' The same ListView is reused for other master lists, so the old columns and rows must
            ' go before this report's columns are added.
            MastList.Columns.Clear()
            MastList.Items.Clear()
            MastList.Refresh()
            show_header_footer_label(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            ' These six columns line up with TempArr indices 0 to 5 in the loop below.
            MastList.Columns.Add("Seq. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Name", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Alias", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Parent Group", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Work Area", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Default MC", 150, HorizontalAlignment.Left)

            set_tntree_width(MastList)

            ' The array has eleven slots (0 to 10), but only 0 to 6 are ever reset.
            ' ListViewItem(TempArr) creates a subitem for every slot, so the unused slots become
            ' subitems beyond the visible columns.
            Dim TempArr(10) As String
            Dim ListitemData As ListViewItem

            'Report View
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Application.DoEvents()
            Cursor.Current = Cursors.WaitCursor

            Dim tmpsql As String = ""
            tmpsql = Set_LiveDB_SaleFilter(206, "")
            Add_Filter_In_ReportHeader("PMList", MastList)

            Dim ConRs As New ADODB.Recordset

            ' The subqueries return NULL when parentgrp or V3 has no matching master1 code, which
            ' is why the loop checks those two fields with IsDBNull. Rows are sorted by v1, the
            ' value shown as Seq. No.
            Dim strQuery As String = " select code,Mastertype,v1,V2,name,alias,parentgrp,(select m1.name from master1 as m1 where m1.code = master1.parentgrp) as parentgrpname "
            strQuery = strQuery & " ,(select m1.name from master1 as m1 where m1.code = master1.V3) as MCName from master1 where mastertype=206 " & Set_LiveDB_SaleFilter(206, "") & " order by v1 "

            ConRs = objExecuteQurey.RunSqlQueryReturn(strQuery, 1)

            ' The count starts at 1 so the last row sets the bar to 100. For example, with 4
            ' records the bar reads 25, 50, 75 and 100.
            ReportCount = 1

            MastList.BeginUpdate()
            While (ConRs.EOF <> True)

                PrgressBar.Value = (ReportCount / ConRs.RecordCount) * 100
                PrgressBar.Visible = True
                ReportCount = ReportCount + 1

                ' The reset keeps the previous row's values from leaking into this row when an
                ' optional field is NULL or V2 matches none of the cases below.
                TempArr(0) = ""
                TempArr(1) = ""
                TempArr(2) = ""
                TempArr(3) = ""
                TempArr(4) = ""
                TempArr(5) = ""
                TempArr(6) = ""

                ' These three fields are assigned without a DBNull check, so they are expected to
                ' hold values for every row.
                TempArr(0) = ConRs.Fields("v1").Value
                TempArr(1) = ConRs.Fields("name").Value
                TempArr(2) = ConRs.Fields("alias").Value

                If IsDBNull(ConRs.Fields("parentgrpname").Value) = False Then
                    TempArr(3) = ConRs.Fields("parentgrpname").Value
                End If

                ' Work Area is decoded from V2: 0 is In-house, 1 is Out-Side Job Work and 2 is
                ' Open Area. Any other value leaves the column blank.
                If ConRs.Fields("V2").Value = 0 Then
                    TempArr(4) = "In-house"
                End If

                If ConRs.Fields("V2").Value = 1 Then
                    TempArr(4) = "Out-Side Job Work"
                End If

                If ConRs.Fields("V2").Value = 2 Then
                    TempArr(4) = "Open Area"
                End If

                If IsDBNull(ConRs.Fields("MCName").Value) = False Then
                    TempArr(5) = ConRs.Fields("MCName").Value
                End If

                Add_RecordToReport(MastList, TempArr, 0, 1, 1, 1, 0)
                ListitemData = New ListViewItem(TempArr)
                ' The Tag keeps the record's identity separate from the displayed text. For
                ' example, code 15 of type 206 gives "15;206;".
                ListitemData.Tag = ConRs.Fields("code").Value & ";" & ConRs.Fields("Mastertype").Value & ";"
                MastList.Items.Add(ListitemData)

                ConRs.MoveNext()
            End While
        End If
        ' This sits outside the If, so it also runs on the skip path.
        MastList.EndUpdate()

        ' The totals are computed from whatever rows the list holds. On the skip path these are
        ' the rows already loaded.
        Throw_Total_Footer = Set_Footer_TotalValus(MastList, Throw_Total_Footer)

        PrgressBar.Visible = False
        Application.DoEvents()
        ' Both paths end with these flags set to True.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
    End Sub


    ''' <summary>
    ''' Works the same way as LoadProcessMaster for master type 207, with three columns and rows
    ''' sorted by name.
    ''' </summary>
    Sub LoadProcessCategory(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        ' Uses the same skip rule as LoadProcessMaster: a checked refresh box only takes effect
        ' once a load has already set ReportReload.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else

            ReportReload = True
            LableHading.Text = "List Of Process Category"

            MastList.Columns.Clear()
            MastList.Items.Clear()
            MastList.Refresh()
            show_header_footer_label(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            MastList.Columns.Add("Name", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Alias", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Parent Group", 150, HorizontalAlignment.Left)

            set_tntree_width(MastList)

            Dim TempArr(10) As String
            Dim ListitemData As ListViewItem

            'Report View
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Application.DoEvents()
            Cursor.Current = Cursors.WaitCursor

            Dim tmpsql As String = ""
            tmpsql = Set_LiveDB_SaleFilter(207, "")
            Add_Filter_In_ReportHeader("PCateList", MastList)

            Dim ConRs As New ADODB.Recordset

            ' The subquery is aliased back to parentgrp, so the parentgrp field holds the parent
            ' group's name rather than its code. It is NULL when no parent matches.
            Dim strQuery As String = " select code,Mastertype,name,alias,(select m1.name from master1 as m1 where m1.code = master1.parentgrp) as parentgrp from master1 where mastertype=" & 207 & " " & Set_LiveDB_SaleFilter(207, "") & " order by name "
            ConRs = objExecuteQurey.RunSqlQueryReturn(strQuery, 1)

            ReportCount = 1

            MastList.BeginUpdate()
            While (ConRs.EOF <> True)

                PrgressBar.Value = (ReportCount / ConRs.RecordCount) * 100
                PrgressBar.Visible = True
                ' The bar's value is ReportCount divided by RecordCount, times 100. For example,
                ' row 1 of 3 gives 33.3, which is converted to a whole value for the bar.
                ReportCount = ReportCount + 1

                ' The reset clears values left from the previous record. Only index 2 depends on a
                ' nullable field here.
                TempArr(0) = ""
                TempArr(1) = ""
                TempArr(2) = ""
                TempArr(3) = ""
                TempArr(4) = ""
                TempArr(5) = ""
                TempArr(6) = ""

                TempArr(0) = ConRs.Fields("name").Value
                TempArr(1) = ConRs.Fields("alias").Value

                If IsDBNull(ConRs.Fields("parentgrp").Value) = False Then
                    TempArr(2) = ConRs.Fields("parentgrp").Value
                Else
                    TempArr(2) = ""
                End If

                Add_RecordToReport(MastList, TempArr, 0, 1, 1, 1, 0)
                ListitemData = New ListViewItem(TempArr)
                ' The Tag uses the same "code;mastertype;" layout as the other lists, for example
                ' "7;207;".
                ListitemData.Tag = ConRs.Fields("code").Value & ";" & ConRs.Fields("Mastertype").Value & ";"
                MastList.Items.Add(ListitemData)

                ConRs.MoveNext()
            End While
        End If
        MastList.EndUpdate()

        Throw_Total_Footer = Set_Footer_TotalValus(MastList, Throw_Total_Footer)

        PrgressBar.Visible = False
        Application.DoEvents()
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
    End Sub

    ''' <summary>
    ''' Lists master type 208 records. When ReportFilters(2) is "Y", it hands the whole call to
    ''' LoadProcessBOM_detailed instead.
    ''' </summary>
    Sub LoadProcessBOM(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
            ' ReportReload is already True before the hand-off. Exit Sub then skips this routine's
            ' closing steps, including EndUpdate, the footer totals and the flag updates.
            If ReportFilters(2) = "Y" Then
                LoadProcessBOM_detailed(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)

                Exit Sub
            End If
            LableHading.Text = "List Of Process BOM"

            MastList.Columns.Clear()
            MastList.Items.Clear()
            MastList.Refresh()
            show_header_footer_label(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            ' This zero-width column is hidden. It receives TempArr(0), which holds the BOM name
            ' only when the produced item resolves to a name.
            MastList.Columns.Add("Item to be Produce", 0, HorizontalAlignment.Left)

            MastList.Columns.Add("Item to be Produce", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty.", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Process BOM Name", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Alias", 150, HorizontalAlignment.Left)


            set_tntree_width(MastList)

            Dim TempArr(10) As String
            Dim ListitemData As ListViewItem

            'Report View
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Application.DoEvents()
            Cursor.Current = Cursors.WaitCursor

            Dim tmpsql As String = ""
            tmpsql = Set_LiveDB_SaleFilter(208, "")
            Add_Filter_In_ReportHeader("PBOMList", MastList)

            Dim ConRs As New ADODB.Recordset

            ' In type 208 records, v1 is the produced item's code and v2 is the unit's code, both
            ' resolved to names by subqueries. v3 holds the quantity.
            Dim strQuery As String = "select code,Mastertype,Name,Alias,(select m1.name from master1 as m1 where m1.code=master1.v1) as IName,(select m1.name from master1 as m1 where m1.code=master1.v2) as UName,v3 from master1 where mastertype=" & 208 & " " & Set_LiveDB_SaleFilter(208, "") & " order by name "
            ConRs = objExecuteQurey.RunSqlQueryReturn(strQuery, 1)

            ReportCount = 1

            MastList.BeginUpdate()
            While (ConRs.EOF <> True)

                PrgressBar.Value = (ReportCount / ConRs.RecordCount) * 100
                PrgressBar.Visible = True
                ReportCount = ReportCount + 1

                TempArr(0) = ""
                TempArr(1) = ""
                TempArr(2) = ""
                TempArr(3) = ""
                TempArr(4) = ""
                TempArr(5) = ""
                TempArr(6) = ""


                ' The condition tests IName, not Name, so a BOM whose item code has no match
                ' leaves this hidden column blank.
                If IsDBNull(ConRs.Fields("IName").Value) = False Then
                    TempArr(0) = ConRs.Fields("Name").Value
                End If


                If IsDBNull(ConRs.Fields("IName").Value) = False Then
                    TempArr(1) = ConRs.Fields("IName").Value
                End If

                'Set Qty
                TempArr(2) = Decimal_Points(CDbl(ConRs.Fields("v3").Value), 2)

                If IsDBNull(ConRs.Fields("UName").Value) = False Then
                    TempArr(3) = ConRs.Fields("UName").Value
                End If


                ' This is the same Name that fills the hidden first column, shown here whether or
                ' not the item name resolved.
                If IsDBNull(ConRs.Fields("Name").Value) = False Then
                    TempArr(4) = ConRs.Fields("Name").Value
                End If

                'Alias
                If IsDBNull(ConRs.Fields("Alias").Value) = False Then
                    TempArr(5) = ConRs.Fields("Alias").Value
                End If

                ' Add_RecordToReport receives the row's array before the ListViewItem is built
                ' from that same array.
                Add_RecordToReport(MastList, TempArr, 0, 1, 1, 1, 0)
                ListitemData = New ListViewItem(TempArr)
                ' The Tag follows the same layout, for example "42;208;".
                ListitemData.Tag = ConRs.Fields("code").Value & ";" & ConRs.Fields("Mastertype").Value & ";"
                MastList.Items.Add(ListitemData)

                ConRs.MoveNext()
            End While
        End If
        ' On the normal path this closes the BeginUpdate above. The skip path also reaches it.
        MastList.EndUpdate()

        ' The footer totals are recomputed from the list's current rows, which include the Qty.
        ' column filled above.
        Throw_Total_Footer = Set_Footer_TotalValus(MastList, Throw_Total_Footer)

        PrgressBar.Visible = False
        Application.DoEvents()
        ' These flags are set on both paths here but not after the detailed hand-off, which exits
        ' earlier.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
    End Sub


End Class
