' Fills a details-mode ListView with one of three master reports: user names, decomposition bills
' of material, or bills of material, each read through QueryExecutor as ADODB recordsets. Every
' method follows the same pattern. When the refresh checkbox is ticked and ReportReload is already
' True, it skips loading and only resets the shared AppGlobals flags. Otherwise it sets
' ReportReload to True, rebuilds the columns and streams rows while checking
' AppGlobals.reportAbort before each record. The two BOM reports write a header row per master
' followed by its detail rows, and every row is tagged with the master key plus a semicolon.
Partial Public Class MixReport

    ''' <summary>
    ''' Lists every Name in UserControl as one row. Because ReportReload is passed ByRef, setting it
    ''' True in the load branch changes the caller's own variable.
    ''' </summary>
    Public Sub loadUserList(ByRef LableHading As Label, _
                             ByRef PrgressBar As ProgressBar, _
                             ByRef MastList As ListView, _
                             ByRef ReportFilters As ArrayList, _
                             ByRef Throw_Total_Footer As String(), _
                             ByRef Lbl_Header2 As Label, _
                             ByRef Lbl_Header3 As Label, _
                             ByRef Lbl_Header4 As Label, _
                             ByRef Lbl_Header5 As Label, _
                             ByRef Lbl_Footer1 As Label, _
                             ByRef Lbl_Footer2 As Label, _
                             ByRef Lbl_Footer3 As Label, _
                             ByRef Lbl_Footer4 As Label, _
                             ByRef SelectedMaster As String(), _
                             ByRef RefreshReport As CheckBox, _
                             ByRef ReportReload As Boolean)
        Dim cnt As Long

        ' Both conditions must hold. A second call that passes the same ReportReload variable
        ' while the checkbox is ticked lands here and leaves the current rows untouched.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' Pumps pending window messages so the hidden progress bar and any queued clicks are
            ' handled before returning.
            Application.DoEvents()
        Else

            'Set boolean fag for when user press refresh Report
            ReportReload = True

            LableHading.Text = "User List"
            ' Items and columns are both dropped so no rows or headers from a previously shown
            ' report survive.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' Passes the header and footer labels and the footer array on to formatHeadAndFoot
            ' before any rows are written.
            Call formatHeadAndFoot(Lbl_Header2, Lbl_Header3, Lbl_Header4 _
                                   , Lbl_Header5, Lbl_Footer1, Lbl_Footer2 _
                                   , Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            MastList.Columns.Add("User Name", 450, HorizontalAlignment.Left)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            Call formatHeadAndFoot(Lbl_Header2, Lbl_Header3, Lbl_Header4 _
                                   , Lbl_Header5, Lbl_Footer1, Lbl_Footer2 _
                                   , Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Dim tmpqr, Filter As String
            Dim RSMaster As New ADODB.Recordset
            ' Only index 0 is filled, so each row carries empty trailing subitems beyond the
            ' single visible column.
            Dim columnvalue(2) As String
            Dim Lvi As ListViewItem

            tmpqr = "select Name from UserControl"
            RSMaster = QueryExecutor.RunSqlQueryReturn(tmpqr, 0)
            cnt = 1
            While RSMaster.EOF = False
                ' Every call ends by setting reportAbort to True. The caller must clear it before
                ' the next load, or this check ends the loop on the first record and the list
                ' stays empty.
                If AppGlobals.reportAbort = True Then Exit While 'Exit Loop If Back Button is Pressed

                ' The bar shows the share of rows reached. With 4 records cnt runs 1 to 4, giving
                ' 25, 50, 75 and 100, so the bar is full on the last row rather than the first.
                PrgressBar.Value = (cnt / RSMaster.RecordCount) * 100
                cnt += 1

                columnvalue(0) = ""
                columnvalue(0) = RSMaster.Fields("name").Value

                Lvi = New ListViewItem(columnvalue)

                ' Tags the row with the name plus ";", the same trailing-semicolon form the BOM
                ' reports use for codes.
                Lvi.Tag = RSMaster.Fields("name").Value & ";"
                MastList.Items.Add(Lvi)
                RSMaster.MoveNext()
            End While
        End If

        ' Runs after either branch, so the flags are reset and the bar is hidden whether the list
        ' was loaded, aborted or skipped.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

#Region "Decomposed  BOM"
    ''' <summary>
    ''' Lists each master with mastertype 215 as a header row, then its BomMaster rows of types 1
    ''' and 2, then its type 3 rows.
    ''' </summary>
    Public Sub loadDBOMList(ByRef LableHading As Label, _
                             ByRef PrgressBar As ProgressBar, _
                             ByRef MastList As ListView, _
                             ByRef ReportFilters As ArrayList, _
                             ByRef Throw_Total_Footer As String(), _
                             ByRef Lbl_Header2 As Label, _
                             ByRef Lbl_Header3 As Label, _
                             ByRef Lbl_Header4 As Label, _
                             ByRef Lbl_Header5 As Label, _
                             ByRef Lbl_Footer1 As Label, _
                             ByRef Lbl_Footer2 As Label, _
                             ByRef Lbl_Footer3 As Label, _
                             ByRef Lbl_Footer4 As Label, _
                             ByRef SelectedMaster As String(), _
                             ByRef RefreshReport As CheckBox, _
                             ByRef ReportReload As Boolean)
        Dim cnt As Long

        ' Unlike the user and BOM lists, this path leaves AppGlobals.tmpentercnt unchanged.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else

            'Set boolean fag for when user press refresh Report
            ReportReload = True

            ' Items are not cleared here. They are cleared only after the master query returns.
            MastList.Columns.Clear()
            MastList.Refresh()

            Call formatHeadAndFoot(Lbl_Header2, Lbl_Header3, Lbl_Header4 _
                                  , Lbl_Header5, Lbl_Footer1, Lbl_Footer2 _
                                  , Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            LableHading.Text = " List of Decomposition BOM"
            MastList.Columns.Add("DBOM Name", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Item to Decompose", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty/Unit", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Type", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Additives/Raw Material", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty/Unit", 120, HorizontalAlignment.Right)

            Dim Lvi As ListViewItem
            Dim columnvalue(6) As String
            Dim tmp_char, tmpqr As String
            Dim masterid As Long
            Dim RSData, RSDetail, RSTemp As New ADODB.Recordset

            MastList.View = View.Details

            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' Joins each master to the names referenced by v1 (the item) and v2 (the unit), and
            ' reads its quantity from v5.
            tmpqr = "select code,mastertype,name,(select name from master1 as m where m.code =master1.v1) as pname," _
                    & "(select name from master1 as m where m.code =master1.v2) as unit,v5 as qty " _
                    & " from master1 where mastertype=215"
            RSData = QueryExecutor.RunSqlQueryReturn(tmpqr, 1)
            MastList.Items.Clear()
            cnt = 1
            While RSData.EOF = False
                If AppGlobals.reportAbort = True Then Exit While 'Exit Loop If Back Button is Pressed

                ' Same percentage as the user list: cnt over RecordCount, scaled to 100.
                PrgressBar.Value = (cnt / RSData.RecordCount) * 100
                cnt += 1

                columnvalue(0) = ""
                columnvalue(1) = ""
                columnvalue(2) = ""
                columnvalue(3) = ""
                columnvalue(4) = ""
                columnvalue(5) = ""

                If Not IsDBNull(RSData.Fields("name").Value) Then
                    columnvalue(0) = RSData.Fields("name").Value
                End If

                If Not IsDBNull(RSData.Fields("pname").Value) Then
                    columnvalue(1) = RSData.Fields("pname").Value
                End If

                ' Builds the cell from the value roundmethod returns for the quantity with 2 as
                ' its second argument, then a space and the unit name.
                columnvalue(2) = roundmethod(RSData.Fields("qty").Value, 2) & " " & RSData.Fields("unit").Value

                Lvi = New ListViewItem(columnvalue)
                Lvi.Tag = RSData.Fields("code").Value & ";"
                MastList.Items.Add(Lvi)

                ' Runs one detail query per master row, resolving product and unit codes to names
                ' through master1.
                tmpqr = "select  type, (select name from master1 where code =BomMaster.masterCode )as product ,qty ,"
                tmpqr = tmpqr & " (select name from master1  where code = BomMaster.unit  ) as unit "
                tmpqr = tmpqr & " from BomMaster where BomCode =" & RSData.Fields("code").Value & " and type in(1,2)"

                ' RSDetail and RSTemp are reassigned for every master, and each is closed at the
                ' end of its own loop.
                RSDetail = QueryExecutor.RunSqlQueryReturn(tmpqr, 1)
                While RSDetail.EOF = False
                    columnvalue(0) = ""
                    columnvalue(1) = ""
                    columnvalue(2) = ""
                    columnvalue(3) = ""
                    columnvalue(4) = ""
                    columnvalue(5) = ""

                    ' The query filters on types 1 and 2, so one of these two labels is always
                    ' set.
                    If RSDetail.Fields("type").Value = 1 Then
                        columnvalue(3) = "Generated Items"
                    ElseIf RSDetail.Fields("type").Value = 2 Then
                        columnvalue(3) = "Additives"
                    End If

                    ' A product code with no matching master1 row comes back NULL and leaves the
                    ' cell blank.
                    If Not IsDBNull(RSDetail.Fields("product").Value) Then
                        columnvalue(4) = RSDetail.Fields("product").Value
                    End If
                    columnvalue(5) = roundmethod(RSDetail.Fields("qty").Value, 2) & " " & RSDetail.Fields("unit").Value
                    Lvi = New ListViewItem(columnvalue)
                    ' Detail rows carry the parent master's code, so every row of a group yields
                    ' the same tag.
                    Lvi.Tag = RSData.Fields("code").Value & ";"
                    MastList.Items.Add(Lvi)
                    RSDetail.MoveNext()
                End While
                RSDetail.Close()

                ' Type 3 rows come from a separate query, so they always follow all type 1 and 2
                ' rows of the same master. No unit is selected for them.
                tmp_char = " select type ,(select name from master1 where code =BomMaster.masterCode )as product ,qty  "
                tmp_char = tmp_char & " from BomMaster where BomCode =" & RSData.Fields("code").Value & " and type = 3"

                RSTemp = QueryExecutor.RunSqlQueryReturn(tmp_char, 1)
                While RSTemp.EOF = False
                    columnvalue(0) = ""
                    columnvalue(1) = ""
                    columnvalue(2) = ""
                    columnvalue(3) = ""
                    columnvalue(4) = ""
                    columnvalue(5) = ""

                    ' The query already limits rows to type 3, so this test always passes.
                    If RSTemp.Fields("type").Value = 3 Then
                        columnvalue(3) = "Bill Sundry"
                    End If

                    If Not IsDBNull(RSTemp.Fields("product").Value) Then
                        columnvalue(4) = RSTemp.Fields("product").Value
                    End If
                    ' Shows the rounded quantity alone, because no unit column exists for these
                    ' rows.
                    columnvalue(5) = roundmethod(RSTemp.Fields("qty").Value, 2)
                    Lvi = New ListViewItem(columnvalue)
                    Lvi.Tag = RSData.Fields("code").Value & ";"
                    MastList.Items.Add(Lvi)
                    RSTemp.MoveNext()
                End While
                RSTemp.Close()
                ' Advances the outer master only after both detail sets have been written beneath
                ' it.
                RSData.MoveNext()
            End While
        End If
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
#End Region

#Region "BOM"
    ''' <summary>
    ''' Lists every master with mastertype 15, sorted by name, each followed by all of its bommaster
    ''' rows.
    ''' </summary>
    Public Sub loadBOMList(ByRef LableHading As Label, _
                            ByRef PrgressBar As ProgressBar, _
                            ByRef MastList As ListView, _
                            ByRef ReportFilters As ArrayList, _
                            ByRef Throw_Total_Footer As String(), _
                            ByRef Lbl_Header2 As Label, _
                            ByRef Lbl_Header3 As Label, _
                            ByRef Lbl_Header4 As Label, _
                            ByRef Lbl_Header5 As Label, _
                            ByRef Lbl_Footer1 As Label, _
                            ByRef Lbl_Footer2 As Label, _
                            ByRef Lbl_Footer3 As Label, _
                            ByRef Lbl_Footer4 As Label, _
                            ByRef SelectedMaster As String(), _
                            ByRef RefreshReport As CheckBox, _
                            ByRef ReportReload As Boolean)
        ' Takes the inventory settings once so that every quantity below uses the same QtyDecimal.
        Dim LoginInfo As ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Dim cnt As Long
        ' Runtime errors in this method are raised to the caller.

        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else

            'Set boolean fag for when user press refresh Report
            ReportReload = True

            LableHading.Text = "Bill of Material List"
            ' Clears rows and columns before rebuilding, as in loadUserList.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            Call formatHeadAndFoot(Lbl_Header2, Lbl_Header3, Lbl_Header4 _
                                   , Lbl_Header5, Lbl_Footer1, Lbl_Footer2 _
                                   , Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            MastList.Columns.Add("BOM Name", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Item To Produce", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty/Unit", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Type", 120, HorizontalAlignment.Center)
            MastList.Columns.Add("Raw Mat./By Product", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty/Unit", 120, HorizontalAlignment.Right)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            Call formatHeadAndFoot(Lbl_Header2, Lbl_Header3, Lbl_Header4 _
                                   , Lbl_Header5, Lbl_Footer1, Lbl_Footer2 _
                                   , Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Dim Filter, tmpqr As String
            Dim masterid As Long
            Dim RSMaster, RsData As New ADODB.Recordset
            Dim columnvalue(10) As String
            Dim Lvi As ListViewItem

            ''FETCH BOM MaterS
            tmpqr = "select code,Name,v5 as bomqty,v1"
            ' The subqueries match only masters of type 6 for the item and type 8 for the unit. A
            ' code pointing elsewhere yields NULL, and that cell stays blank.
            tmpqr = tmpqr & " ,(select name from master1 as m1 where m1.mastertype=6 and m1.code=m.v1) as itemproduce"
            tmpqr = tmpqr & " ,v2,(select name from master1 as m1 where m1.mastertype=8 and m1.code=m.v2) as unit "
            tmpqr = tmpqr & " from master1 as m where m.mastertype=15 order by name"
            RSMaster = QueryExecutor.RunSqlQueryReturn(tmpqr, 1)
            cnt = 1
            masterid = -1
            While RSMaster.EOF = False
                ' As in the other loops, a reportAbort left True by an earlier call stops this one
                ' at once.
                If AppGlobals.reportAbort = True Then Exit While 'Exit Loop If Back button is pressed
                PrgressBar.Value = (cnt / RSMaster.RecordCount) * 100
                cnt += 1
                ' Only indexes 0 to 9 are reset, and index 10 is never written.
                columnvalue(0) = ""
                columnvalue(1) = ""
                columnvalue(2) = ""
                columnvalue(3) = ""
                columnvalue(4) = ""
                columnvalue(5) = ""
                columnvalue(6) = ""
                columnvalue(7) = ""
                columnvalue(8) = ""
                columnvalue(9) = ""

                If Not IsDBNull(RSMaster.Fields("name").Value) Then
                    columnvalue(0) = RSMaster.Fields("name").Value
                End If

                If Not IsDBNull(RSMaster.Fields("itemproduce").Value) Then
                    columnvalue(1) = RSMaster.Fields("itemproduce").Value
                End If

                ' A NULL quantity leaves the column blank, and then the unit is not shown either.
                If Not IsDBNull(RSMaster.Fields("bomqty").Value) Then
                    columnvalue(2) = CurrDecode(RSMaster.Fields("bomqty").Value, LoginInfo.QtyDecimal) & " " & RSMaster.Fields("unit").Value
                End If
                Lvi = New ListViewItem(columnvalue)
                ' The master code plus ";" becomes the tag for the header and every detail row
                ' beneath it.
                Lvi.Tag = RSMaster.Fields("code").Value & ";"
                MastList.Items.Add(Lvi)

                tmpqr = "select itemproduce,(select name from master1 as m where m.mastertype=6 and m.code=b.itemproduce) as itemproducename"
                tmpqr = tmpqr & " ,type,mastercode,(select name from master1 as m where m.code=b.mastercode) as iname"
                tmpqr = tmpqr & " ,qty,unit,(select name from master1 as m where m.mastertype=8 and m.code=b.unit) as munit"
                ' There is no type filter here, so every bommaster row belonging to the BOM is
                ' listed.
                tmpqr = tmpqr & "  from bommaster as b where b.bomcode=" & RSMaster.Fields("code").Value & " "

                RsData = QueryExecutor.RunSqlQueryReturn(tmpqr, 1)
                While RsData.EOF = False
                    columnvalue(0) = ""
                    columnvalue(1) = ""
                    columnvalue(2) = ""
                    columnvalue(3) = ""
                    columnvalue(4) = ""
                    columnvalue(5) = ""
                    columnvalue(6) = ""
                    columnvalue(7) = ""
                    columnvalue(8) = ""
                    columnvalue(9) = ""
                    columnvalue(0) = ""
                    columnvalue(1) = ""
                    columnvalue(2) = ""
                    ' Only type 1 is labelled Raw Material, and any other type value falls to By
                    ' Product.
                    If RsData.Fields("type").Value = 1 Then
                        columnvalue(3) = "Raw Material"
                    Else
                        columnvalue(3) = "By Product"
                    End If

                    If Not IsDBNull(RsData.Fields("iname").Value) Then
                        columnvalue(4) = RsData.Fields("iname").Value
                    End If

                    ' If CurrDecode returns "10.00" and munit is "Kg", the cell reads "10.00 Kg".
                    ' If munit is NULL, it reads "10.00".
                    If Not IsDBNull(RsData.Fields("qty").Value) Then
                        columnvalue(5) = CurrDecode(RsData.Fields("qty").Value, LoginInfo.QtyDecimal)
                    End If

                    If Not IsDBNull(RsData.Fields("munit").Value) Then
                        columnvalue(5) = columnvalue(5) & " " & RsData.Fields("munit").Value
                    End If
                    Lvi = New ListViewItem(columnvalue)
                    ' Uses the outer master's code, not a detail key, so selecting any row
                    ' identifies its BOM.
                    Lvi.Tag = RSMaster.Fields("code").Value & ";"
                    MastList.Items.Add(Lvi)
                    RsData.MoveNext()
                End While
                ' Closed before the next master's query replaces RsData.
                RsData.Close()
                RSMaster.MoveNext()
            End While
        End If
        ' The same final reset as loadUserList runs whether rows were loaded, aborted or skipped.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

#End Region


End Class
