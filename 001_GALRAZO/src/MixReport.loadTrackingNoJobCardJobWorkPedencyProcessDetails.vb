' Builds a ListView statement for one tracking ID. It lists the job card movements for a chosen
' voucher and process, then appends the matching job work entries below a heading row. The
' parameter configuration is read once and sets the column layout. Then two main queries run in
' turn, plus one child query per tracking row, and each recordset row becomes a ListViewItem.
' Tracking rows of method 1 come first, each directly followed by the method-2 rows that share its
' refcode; job work rows follow a blank row and a "Job Work" label. The caller's ReportReload flag
' and the shared AppGlobals abort flag decide whether rows are built, and every path ends at one
' label that sets the shared flags and hides the progress bar.
Imports System.Data.SqlClient
Imports System.Math

Partial Public Class MixReport


    ''' <summary>
    ''' Fills MastList in place, and ReportReload is changed for the caller because it is passed
    ''' ByRef. ReportFilters must hold the voucher code at index 0 and the process code at index 1,
    ''' both convertible by CLng, and the tracking ID text at index 2. A non-numeric value at index
    ''' 0 or 1 makes CLng raise an exception while the query text is built. Header labels 4 and 5
    ''' receive the process name and the tracking ID.
    ''' </summary>
    Public Sub loadTrackingNoJobCardJobWorkPedencyProcessDetails(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Compared with AppGlobals.Comp_CompanyDateType for every date cell: a match sends the
        ' date through BDate, and any other setting formats it as dd-MM-yyyy.
        Const Comp_CompanyDateType_FY As String = CompanyDateTypeAD
        Dim cCommonOBJ As GALRAZO.MasterService = AppGlobals.MasterData
        Dim cEvbezaOBJ As GALRAZO.ConfigurationInfo = AppGlobals.Configuration
        Dim cQueryOBJ As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim pValue As Long
        Dim tmpConfigParameter As GALRAZO.ConfigurationInfo.udtInvParameterSetting
        ' When the refresh box is ticked and ReportReload is already True, the list keeps its
        ' current contents and control jumps straight to the shared exit. Otherwise ReportReload
        ' is set True below, so the next call with the box ticked skips the rebuild. With the box
        ' unticked, every call rebuilds.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            GoTo Continue_Here
        End If
        ' Set before any rows are built, so an abort partway through still counts as a load for
        ' the skip check above.
        ReportReload = True
        LableHading.Text = "Tracking No. Parameter Wise Job Card Statement"
        ' Both items and columns are removed because the column count comes from the parameter
        ' configuration, which is reloaded on every build.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ClearLableValues(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Only SrNo and ParaCaption1 to ParaCaption5 are used here. An SrNo of 1 to 5 adds that
        ' many parameter columns and the same number of parameter cells to every row; any other
        ' value adds none.
        tmpConfigParameter = cEvbezaOBJ.LoadConfigParameter(-1)

        ' Column order must match the order in which every row loop below advances cnt: five fixed
        ' columns, then the parameter columns, then Unit and four quantity columns. With SrNo = 3,
        ' for example, cells land at indexes 0 to 4 (Date to Item), 5 to 7 (P1 to P3), 8 (Unit), 9
        ' (Generated), 10 (Consumed), 11 (Adjusted) and 12 (Pending).
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch Type", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Ref No", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Item", 330, HorizontalAlignment.Left)
        If tmpConfigParameter.SrNo = 1 Then
            MastList.Columns.Add("P1(" & tmpConfigParameter.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
        ElseIf tmpConfigParameter.SrNo = 2 Then
            MastList.Columns.Add("P1(" & tmpConfigParameter.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("P2(" & tmpConfigParameter.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
        ElseIf tmpConfigParameter.SrNo = 3 Then
            MastList.Columns.Add("P1(" & tmpConfigParameter.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("P2(" & tmpConfigParameter.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("P3(" & tmpConfigParameter.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
        ElseIf tmpConfigParameter.SrNo = 4 Then
            MastList.Columns.Add("P1(" & tmpConfigParameter.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("P2(" & tmpConfigParameter.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("P3(" & tmpConfigParameter.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("P4(" & tmpConfigParameter.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
        ElseIf tmpConfigParameter.SrNo = 5 Then
            MastList.Columns.Add("P1(" & tmpConfigParameter.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("P2(" & tmpConfigParameter.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("P3(" & tmpConfigParameter.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("P4(" & tmpConfigParameter.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("P5(" & tmpConfigParameter.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
        End If
        MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Adjusted Qty", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)

        ' Runs only after the column set is final, and receives this report's key string and the
        ' list.
        gFun_SetDisplayCurrencyFormats("TrackingNoJobCardJobWorkPedencyProcessDetails", MastList)

        ' One 41-slot buffer is reused for every row. Each row clears slots 0 to 39 and restarts
        ' cnt at 0 before filling, so a NULL field leaves a blank cell instead of the previous
        ' row's value.
        Dim mDataArry(40) As String

        ' Details view is what makes the column headers and subitems visible; gridlines and
        ' full-row selection apply to every row added below.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Index 1 is shown as a master name through MasterCode2Name, and index 2 is shown as raw
        ' text.
        Lbl_Header4.Text = "Process Name : " & cCommonOBJ.MasterCode2Name(ReportFilters.Item(1))
        Lbl_Header5.Text = "Tracking ID : " & ReportFilters.Item(2)

        ' Reads vchitemref rows and, through per-row subqueries, adds the series code from tran1,
        ' the item and process names from master1, and the unit name. The unit name is found
        ' through the item master's v1 field, limited to master rows of mastertype 6.
        Dim tStr As String = " select refcode,t1,v6,method,vchtype,refno,vchcode,vchno,dated"
        tStr = tStr & ",(select seriescode from tran1 where vchcode=vchitemref.vchcode) as scode"
        tStr = tStr & ",itemcode,(select Name from master1 as m where m.code=vchitemref.itemcode) as IName"
        tStr = tStr & ",v4,(select name from master1 as m where m.code=vchitemref.v4) as ProcessName"
        tStr = tStr & ",para1,para2,para3,para4,para5"
        tStr = tStr & ",(select name from master1 as m where m.code in (select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)) as Munit"
        ' These totals are computed per refcode over all vchitemref rows, not only rows that pass
        ' the outer filters. MActQty sums method 1, MAdjQty sums method 2, and MPenQty sums both.
        ' For example, method-1 quantities of 100 and method-2 quantities totalling -30 give
        ' MActQty 100, MAdjQty -30 and MPenQty 70. A SUM over no rows gives NULL, which leaves the
        ' cell blank.
        tStr = tStr & ",(select sum(V.mainqty) from vchitemref as V where V.refcode=vchitemref.refcode and V.method=1) as MActQty"
        tStr = tStr & ",(select sum(V.mainqty) from vchitemref as V where V.refcode=vchitemref.refcode and V.method=2) as MAdjQty"
        tStr = tStr & ",(select sum(V.mainqty) from vchitemref as V where V.refcode=vchitemref.refcode and V.method in (1,2)) as MPenQty"

        ' Only method-1 rows with v6 of 1 or 2, t3 not '1' and vchtype 30 are kept, for the
        ' voucher in filter 0, the tracking ID in filter 2 (t1) and the process in filter 1 (v4).
        ' The tracking text has its single quotes doubled so it stays one SQL string literal.
        tStr = tStr & " from vchitemref where t3<>'1' and  method=1 and v6 In (1,2) and vchtype=30  and vchcode=" & CLng(ReportFilters.Item(0)) & ""
        tStr = tStr & " and t1='" & Replace(CStr(ReportFilters.Item(2)), "'", "''") & "' and v4=" & CLng(ReportFilters.Item(1)) & " "
        ' Sorting by refcode and then the parameters keeps each reference's rows together, in the
        ' order the grid shows them.
        tStr = tStr & " order by refcode,para1,para2,para3,para4,para5 "
        Dim tmpRsPara As New ADODB.Recordset
        tmpRsPara = cQueryOBJ.RunSqlQueryReturn(tStr, 1)

        ' pValue counts rows from 1 and is read before it is incremented, so row k of n sets the
        ' bar to k/n*100. With 4 rows the bar reads 25, 50, 75 and 100.
        pValue = 1
        Dim cnt As Integer = 0

        Dim p1 As String
        Dim p2 As String
        Dim p3 As String
        Dim p4 As String
        Dim p5 As String
        Dim pName As String
        Dim tStr2 As String

        While Not tmpRsPara.EOF
            ' The abort flag is polled before each tracking row. Once it is set, the remaining
            ' rows and the whole job work section are skipped, and rows already added stay in the
            ' list.
            If AppGlobals.reportAbort = True Then GoTo Continue_Here
            PrgressBar.Value = (CDbl(pValue) / CDbl(tmpRsPara.RecordCount)) * 100
            pValue = pValue + 1

            For j As Integer = 0 To 39
                mDataArry(j) = ""
            Next

            ' cnt is the write position in the buffer; every cell step below advances it by
            ' exactly one.
            cnt = 0
            p1 = ""
            p2 = ""
            p3 = ""
            p4 = ""
            p5 = ""
            pName = ""

            ' Every field follows the same pattern: a NULL leaves its slot blank, and cnt is
            ' advanced either way so later values keep their column.
            If Not IsDBNull(tmpRsPara.Fields("dated").Value) Then
                If AppGlobals.Comp_CompanyDateType = Comp_CompanyDateType_FY Then
                    mDataArry(cnt) = BDate(tmpRsPara.Fields("dated").Value)
                Else
                    mDataArry(cnt) = Format(tmpRsPara.Fields("dated").Value, "dd-MM-yyyy")
                End If
            End If
            cnt = cnt + 1
            ' The numeric voucher type is shown through Vchtype2ShortName.
            If Not IsDBNull(tmpRsPara.Fields("vchtype").Value) Then
                mDataArry(cnt) = cCommonOBJ.Vchtype2ShortName(tmpRsPara.Fields("vchtype").Value)
            End If
            cnt = cnt + 1
            If Not IsDBNull(tmpRsPara.Fields("vchno").Value) Then
                mDataArry(cnt) = Trim(tmpRsPara.Fields("vchno").Value)
            End If
            cnt = cnt + 1
            If Not IsDBNull(tmpRsPara.Fields("refno").Value) Then
                mDataArry(cnt) = tmpRsPara.Fields("refno").Value
            End If
            cnt = cnt + 1
            If Not IsDBNull(tmpRsPara.Fields("IName").Value) Then
                mDataArry(cnt) = tmpRsPara.Fields("IName").Value
            End If
            cnt = cnt + 1

            ' Exactly SrNo parameter cells are filled, starting from para1, and each is shown as a
            ' name through MasterParameterCode2Name.
            If tmpConfigParameter.SrNo = 1 Then
                If Not IsDBNull(tmpRsPara.Fields("para1").Value) Then
                    mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara.Fields("para1").Value)
                    p1 = tmpRsPara.Fields("para1").Value
                End If
                cnt = cnt + 1
            ElseIf tmpConfigParameter.SrNo = 2 Then
                If Not IsDBNull(tmpRsPara.Fields("para1").Value) Then
                    mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara.Fields("para1").Value)
                    p1 = tmpRsPara.Fields("para1").Value
                End If
                cnt = cnt + 1
                If Not IsDBNull(tmpRsPara.Fields("para2").Value) Then
                    mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara.Fields("para2").Value)
                    p2 = tmpRsPara.Fields("para2").Value
                End If
                cnt = cnt + 1
            ElseIf tmpConfigParameter.SrNo = 3 Then
                If Not IsDBNull(tmpRsPara.Fields("para1").Value) Then
                    mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara.Fields("para1").Value)
                    p1 = tmpRsPara.Fields("para1").Value
                End If
                cnt = cnt + 1
                If Not IsDBNull(tmpRsPara.Fields("para2").Value) Then
                    mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara.Fields("para2").Value)
                    p2 = tmpRsPara.Fields("para2").Value
                End If
                cnt = cnt + 1
                If Not IsDBNull(tmpRsPara.Fields("para3").Value) Then
                    mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara.Fields("para3").Value)
                    p3 = tmpRsPara.Fields("para3").Value
                End If
                cnt = cnt + 1
            ElseIf tmpConfigParameter.SrNo = 4 Then
                If Not IsDBNull(tmpRsPara.Fields("para1").Value) Then
                    mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara.Fields("para1").Value)
                    p1 = tmpRsPara.Fields("para1").Value
                End If
                cnt = cnt + 1
                If Not IsDBNull(tmpRsPara.Fields("para2").Value) Then
                    mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara.Fields("para2").Value)
                    p2 = tmpRsPara.Fields("para2").Value
                End If
                cnt = cnt + 1
                If Not IsDBNull(tmpRsPara.Fields("para3").Value) Then
                    mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara.Fields("para3").Value)
                    p3 = tmpRsPara.Fields("para3").Value
                End If
                cnt = cnt + 1
                If Not IsDBNull(tmpRsPara.Fields("para4").Value) Then
                    mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara.Fields("para4").Value)
                    p4 = tmpRsPara.Fields("para4").Value
                End If
                cnt = cnt + 1
            ElseIf tmpConfigParameter.SrNo = 5 Then
                If Not IsDBNull(tmpRsPara.Fields("para1").Value) Then
                    mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara.Fields("para1").Value)
                    p1 = tmpRsPara.Fields("para1").Value
                End If
                cnt = cnt + 1
                If Not IsDBNull(tmpRsPara.Fields("para2").Value) Then
                    mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara.Fields("para2").Value)
                    p2 = tmpRsPara.Fields("para2").Value
                End If
                cnt = cnt + 1
                If Not IsDBNull(tmpRsPara.Fields("para3").Value) Then
                    mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara.Fields("para3").Value)
                    p3 = tmpRsPara.Fields("para3").Value
                End If
                cnt = cnt + 1
                If Not IsDBNull(tmpRsPara.Fields("para4").Value) Then
                    mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara.Fields("para4").Value)
                    p4 = tmpRsPara.Fields("para4").Value
                End If
                cnt = cnt + 1
                If Not IsDBNull(tmpRsPara.Fields("para5").Value) Then
                    mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara.Fields("para5").Value)
                    p5 = tmpRsPara.Fields("para5").Value
                End If
                cnt = cnt + 1
            End If

            If Not IsDBNull(tmpRsPara.Fields("Munit").Value) Then
                mDataArry(cnt) = tmpRsPara.Fields("Munit").Value
            End If
            cnt = cnt + 1
            ' v6 decides which quantity column receives MActQty. A value of 1 puts it under
            ' Generated and blanks Consumed; a value of 2 blanks Generated and puts it under
            ' Consumed. Both branches advance cnt twice, so Adjusted always lands at the same
            ' index.
            If tmpRsPara.Fields("v6").Value = 1 Then
                If Not IsDBNull(tmpRsPara.Fields("MActQty").Value) Then
                    mDataArry(cnt) = FormatDecimal(tmpRsPara.Fields("MActQty").Value, 2)
                End If
                cnt = cnt + 1
                mDataArry(cnt) = ""
                cnt = cnt + 1
            ElseIf tmpRsPara.Fields("v6").Value = 2 Then
                mDataArry(cnt) = ""
                cnt = cnt + 1
                If Not IsDBNull(tmpRsPara.Fields("MActQty").Value) Then
                    mDataArry(cnt) = FormatDecimal(tmpRsPara.Fields("MActQty").Value, 2)
                End If
                cnt = cnt + 1
            End If
            ' MAdjQty is shown with its sign flipped, so a method-2 total of -30 appears as 30.00
            ' under Adjusted. Pending shows MPenQty unchanged, which is 70.00 in the example
            ' above.
            If Not IsDBNull(tmpRsPara.Fields("MAdjQty").Value) Then
                mDataArry(cnt) = FormatDecimal((tmpRsPara.Fields("MAdjQty").Value * -1), 2)
            End If
            cnt = cnt + 1
            If Not IsDBNull(tmpRsPara.Fields("MPenQty").Value) Then
                mDataArry(cnt) = FormatDecimal(tmpRsPara.Fields("MPenQty").Value, 2)
            End If
            cnt = cnt + 1

            Dim lvi As ListViewItem = New ListViewItem(mDataArry)
            ' The Tag holds vchcode, vchtype and the series code, each followed by a semicolon,
            ' for code that reads the selected item.
            lvi.Tag = tmpRsPara.Fields("vchcode").Value & ";" & tmpRsPara.Fields("vchtype").Value & ";" & tmpRsPara.Fields("scode").Value & ";"
            MastList.Items.Add(lvi)

            ' For each tracking row, a second query fetches method-2 rows (t3 not '1', v6 1 or 2)
            ' that share its refcode. This query has no voucher, tracking or process filter, so
            ' every such row for that reference is listed under it. The refcode value is inserted
            ' into the text as it comes from the outer recordset.
            tStr2 = "select refcode,t1,v6,method,itemcode,vchtype,refno,vchcode,vchno,dated"
            tStr2 = tStr2 & ",(select seriescode from tran1 where vchcode=vchitemref.vchcode) as scode"
            tStr2 = tStr2 & ",(select Name from master1 as m where m.code=vchitemref.itemcode) as IName"
            tStr2 = tStr2 & ",v4,(select name from master1 as m where m.code=vchitemref.v4) as ProcessName"
            tStr2 = tStr2 & ",para1,para2,para3,para4,para5,mainqty"
            tStr2 = tStr2 & ",(select name from master1 as m where m.code in (select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)) as Munit"
            tStr2 = tStr2 & " from vchitemref where t3<>'1' and  method=2 and v6 In (1,2) and refcode=" & tmpRsPara.Fields("refcode").Value & "  "
            tStr2 = tStr2 & " order by refcode,para1,para2,para3,para4,para5  "

            Dim tmpRsPara2 As New ADODB.Recordset
            tmpRsPara2 = cQueryOBJ.RunSqlQueryReturn(tStr2, 1)
            ' Child rows reuse the same buffer and cell layout as their parent, so their values
            ' line up under the same columns.
            While Not tmpRsPara2.EOF
                For j As Integer = 0 To 39
                    mDataArry(j) = ""
                Next

                cnt = 0
                If Not IsDBNull(tmpRsPara2.Fields("dated").Value) Then
                    If AppGlobals.Comp_CompanyDateType = Comp_CompanyDateType_FY Then
                        mDataArry(cnt) = BDate(tmpRsPara2.Fields("dated").Value)
                    Else
                        mDataArry(cnt) = Format(tmpRsPara2.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                End If
                cnt = cnt + 1
                If Not IsDBNull(tmpRsPara2.Fields("vchtype").Value) Then
                    mDataArry(cnt) = cCommonOBJ.Vchtype2ShortName(tmpRsPara2.Fields("vchtype").Value)
                End If
                cnt = cnt + 1
                If Not IsDBNull(tmpRsPara2.Fields("vchno").Value) Then
                    mDataArry(cnt) = Trim(tmpRsPara2.Fields("vchno").Value)
                End If
                cnt = cnt + 1
                If Not IsDBNull(tmpRsPara2.Fields("refno").Value) Then
                    mDataArry(cnt) = tmpRsPara2.Fields("refno").Value
                End If
                cnt = cnt + 1
                If Not IsDBNull(tmpRsPara2.Fields("IName").Value) Then
                    mDataArry(cnt) = tmpRsPara2.Fields("IName").Value
                End If
                cnt = cnt + 1
                ' Parameter cells are filled exactly as on the parent row, driven by the same
                ' SrNo.
                If tmpConfigParameter.SrNo = 1 Then
                    If Not IsDBNull(tmpRsPara2.Fields("para1").Value) Then
                        mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara2.Fields("para1").Value)
                    End If
                    cnt = cnt + 1
                ElseIf tmpConfigParameter.SrNo = 2 Then
                    If Not IsDBNull(tmpRsPara2.Fields("para1").Value) Then
                        mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara2.Fields("para1").Value)
                    End If
                    cnt = cnt + 1
                    If Not IsDBNull(tmpRsPara2.Fields("para2").Value) Then
                        mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara2.Fields("para2").Value)
                    End If
                    cnt = cnt + 1
                ElseIf tmpConfigParameter.SrNo = 3 Then
                    If Not IsDBNull(tmpRsPara2.Fields("para1").Value) Then
                        mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara2.Fields("para1").Value)
                    End If
                    cnt = cnt + 1
                    If Not IsDBNull(tmpRsPara2.Fields("para2").Value) Then
                        mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara2.Fields("para2").Value)
                    End If
                    cnt = cnt + 1
                    If Not IsDBNull(tmpRsPara2.Fields("para3").Value) Then
                        mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara2.Fields("para3").Value)
                    End If
                    cnt = cnt + 1
                ElseIf tmpConfigParameter.SrNo = 4 Then
                    If Not IsDBNull(tmpRsPara2.Fields("para1").Value) Then
                        mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara2.Fields("para1").Value)
                    End If
                    cnt = cnt + 1
                    If Not IsDBNull(tmpRsPara2.Fields("para2").Value) Then
                        mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara2.Fields("para2").Value)
                    End If
                    cnt = cnt + 1
                    If Not IsDBNull(tmpRsPara2.Fields("para3").Value) Then
                        mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara2.Fields("para3").Value)
                    End If
                    cnt = cnt + 1
                    If Not IsDBNull(tmpRsPara2.Fields("para4").Value) Then
                        mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara2.Fields("para4").Value)
                    End If
                    cnt = cnt + 1
                ElseIf tmpConfigParameter.SrNo = 5 Then
                    If Not IsDBNull(tmpRsPara2.Fields("para1").Value) Then
                        mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara2.Fields("para1").Value)
                    End If
                    cnt = cnt + 1
                    If Not IsDBNull(tmpRsPara2.Fields("para2").Value) Then
                        mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara2.Fields("para2").Value)
                    End If
                    cnt = cnt + 1
                    If Not IsDBNull(tmpRsPara2.Fields("para3").Value) Then
                        mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara2.Fields("para3").Value)
                    End If
                    cnt = cnt + 1
                    If Not IsDBNull(tmpRsPara2.Fields("para4").Value) Then
                        mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara2.Fields("para4").Value)
                    End If
                    cnt = cnt + 1
                    If Not IsDBNull(tmpRsPara2.Fields("para5").Value) Then
                        mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara2.Fields("para5").Value)
                    End If
                    cnt = cnt + 1
                End If

                If Not IsDBNull(tmpRsPara2.Fields("Munit").Value) Then
                    mDataArry(cnt) = tmpRsPara2.Fields("Munit").Value
                End If
                cnt = cnt + 1
                ' Generated and Consumed stay blank on child rows; only the Adjusted cell carries
                ' a quantity.
                mDataArry(cnt) = ""
                cnt = cnt + 1
                mDataArry(cnt) = ""
                cnt = cnt + 1

                ' The row's own mainqty is negated, just as the parent's MAdjQty total is. When no
                ' method-2 row of that refcode is excluded by the t3 or v6 filter, the child
                ' values add up to the parent's Adjusted cell. For example, children of -10 and
                ' -20 show 10.00 and 20.00 under a parent showing 30.00.
                If Not IsDBNull(tmpRsPara2.Fields("mainqty").Value) Then
                    mDataArry(cnt) = FormatDecimal((tmpRsPara2.Fields("mainqty").Value * -1), 2)
                End If
                cnt = cnt + 1

                ' Pending is left blank because the pending total appears only on the parent row.
                mDataArry(cnt) = ""
                cnt = cnt + 1

                Dim lvi2 As ListViewItem = New ListViewItem(mDataArry)
                ' The distinct text colour separates child rows from the tracking row above them.
                lvi2.ForeColor = Color.Chocolate
                lvi2.Tag = tmpRsPara2.Fields("vchcode").Value & ";" & tmpRsPara2.Fields("vchtype").Value & ";" & tmpRsPara2.Fields("scode").Value & ";"
                MastList.Items.Add(lvi2)

                tmpRsPara2.MoveNext()
            End While
            tmpRsPara.MoveNext()
        End While

        ' After all tracking rows, one fully blank row separates the sections. The buffer is
        ' cleared first so no value from the last row leaks into it.
        For j As Integer = 0 To 39
            mDataArry(j) = ""
        Next
        Dim lviB As ListViewItem = New ListViewItem(mDataArry)

        MastList.Items.Add(lviB)

        ' Only the first cell carries the label. Its blue text marks where the job work rows
        ' begin.
        mDataArry(0) = "Job Work"
        lviB = New ListViewItem(mDataArry)
        lviB.ForeColor = Color.Blue
        MastList.Items.Add(lviB)

        ' Job work entries come from vchjobdetails rows of method 1 for the same ProcessID and
        ' TrackingID. Unlike the first query, this one has no voucher-code filter. Names, series
        ' code and unit are looked up through mastercode in the same way as above.
        tStr = "select refcode,TrackingID,method,vchtype,jobid,vchcode,vchno,dated "
        tStr = tStr & ",(select seriescode from tran1 where vchcode=vchjobdetails.vchcode) as scode"
        tStr = tStr & ",mastercode,(select Name from master1 as m where m.code=vchjobdetails.mastercode) as IName"
        tStr = tStr & ",ProcessID,(select Name from master1 as m where m.code=vchjobdetails.ProcessID) as ProcessName"
        tStr = tStr & ",para1,para2,para3,para4,para5"
        tStr = tStr & ",(select name from master1 as m where m.code in (select v1 from master1 as m where m.code=vchjobdetails.mastercode and m.mastertype=6)) as Munit"
        ' Quantities here come from v3 and v17. MActQty sums v3 over method 1. MAdjQty adds the
        ' sum of v3 to the negated sum of v17 over method 2, and MPenQty does the same over both
        ' methods. For example, method-1 v3 50 with v17 0, plus method-2 v3 -10 with v17 5, give
        ' MActQty 50, MAdjQty -15 and MPenQty 35. A NULL from either SUM, including a SUM over no
        ' rows, makes the whole total NULL and leaves the cell blank.
        tStr = tStr & ",(select sum(vjd.v3) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method=1)  as MActQty"
        tStr = tStr & ",(select sum(vjd.v3)+sum(vjd.v17*-1) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method=2)  as MAdjQty"
        tStr = tStr & ",(select sum(vjd.v3)+sum(vjd.v17*-1) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method in (1,2))  as MPenQty"

        ' The process code goes through CLng, and the tracking text has its quotes doubled, as in
        ' the first query.
        tStr = tStr & " from vchjobdetails where ProcessID = " & CLng(ReportFilters.Item(1)) & " and TrackingID = '" & Replace(CStr(ReportFilters.Item(2)), "'", "''") & "' and  method=1"
        tStr = tStr & " order by refcode,para1,para2,para3,para4,para5  "
        ' tmpRsPara is reused for this recordset, so the tracking rows above must be fully read
        ' before this call.
        tmpRsPara = cQueryOBJ.RunSqlQueryReturn(tStr, 1)
        While Not tmpRsPara.EOF
            ' Same reset as the first section: clear the buffer and restart cnt at 0.
            For j As Integer = 0 To 39
                mDataArry(j) = ""
            Next
            cnt = 0
            If Not IsDBNull(tmpRsPara.Fields("dated").Value) Then
                If AppGlobals.Comp_CompanyDateType = Comp_CompanyDateType_FY Then
                    mDataArry(cnt) = BDate(tmpRsPara.Fields("dated").Value)
                Else
                    mDataArry(cnt) = Format(tmpRsPara.Fields("dated").Value, "dd-MM-yyyy")
                End If
            End If
            cnt = cnt + 1
            If Not IsDBNull(tmpRsPara.Fields("vchtype").Value) Then
                mDataArry(cnt) = cCommonOBJ.Vchtype2ShortName(tmpRsPara.Fields("vchtype").Value)
            End If
            cnt = cnt + 1
            If Not IsDBNull(tmpRsPara.Fields("vchno").Value) Then
                mDataArry(cnt) = Trim(tmpRsPara.Fields("vchno").Value)
            End If
            cnt = cnt + 1
            ' In this section jobid fills the Ref No column.
            If Not IsDBNull(tmpRsPara.Fields("jobid").Value) Then
                mDataArry(cnt) = tmpRsPara.Fields("jobid").Value
            End If
            cnt = cnt + 1
            If Not IsDBNull(tmpRsPara.Fields("IName").Value) Then
                mDataArry(cnt) = tmpRsPara.Fields("IName").Value
            End If
            cnt = cnt + 1

            ' Parameter cells follow the same SrNo-driven layout, so job work rows line up with
            ' the tracking rows above.
            If tmpConfigParameter.SrNo = 1 Then
                If Not IsDBNull(tmpRsPara.Fields("para1").Value) Then
                    mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara.Fields("para1").Value)
                End If
                cnt = cnt + 1
            ElseIf tmpConfigParameter.SrNo = 2 Then
                If Not IsDBNull(tmpRsPara.Fields("para1").Value) Then
                    mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara.Fields("para1").Value)
                End If
                cnt = cnt + 1
                If Not IsDBNull(tmpRsPara.Fields("para2").Value) Then
                    mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara.Fields("para2").Value)
                End If
                cnt = cnt + 1
            ElseIf tmpConfigParameter.SrNo = 3 Then
                If Not IsDBNull(tmpRsPara.Fields("para1").Value) Then
                    mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara.Fields("para1").Value)
                End If
                cnt = cnt + 1
                If Not IsDBNull(tmpRsPara.Fields("para2").Value) Then
                    mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara.Fields("para2").Value)
                End If
                cnt = cnt + 1
                If Not IsDBNull(tmpRsPara.Fields("para3").Value) Then
                    mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara.Fields("para3").Value)
                End If
                cnt = cnt + 1
            ElseIf tmpConfigParameter.SrNo = 4 Then
                If Not IsDBNull(tmpRsPara.Fields("para1").Value) Then
                    mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara.Fields("para1").Value)
                End If
                cnt = cnt + 1
                If Not IsDBNull(tmpRsPara.Fields("para2").Value) Then
                    mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara.Fields("para2").Value)
                End If
                cnt = cnt + 1
                If Not IsDBNull(tmpRsPara.Fields("para3").Value) Then
                    mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara.Fields("para3").Value)
                End If
                cnt = cnt + 1
                If Not IsDBNull(tmpRsPara.Fields("para4").Value) Then
                    mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara.Fields("para4").Value)
                End If
                cnt = cnt + 1
            ElseIf tmpConfigParameter.SrNo = 5 Then
                If Not IsDBNull(tmpRsPara.Fields("para1").Value) Then
                    mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara.Fields("para1").Value)
                End If
                cnt = cnt + 1
                If Not IsDBNull(tmpRsPara.Fields("para2").Value) Then
                    mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara.Fields("para2").Value)
                End If
                cnt = cnt + 1
                If Not IsDBNull(tmpRsPara.Fields("para3").Value) Then
                    mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara.Fields("para3").Value)
                End If
                cnt = cnt + 1
                If Not IsDBNull(tmpRsPara.Fields("para4").Value) Then
                    mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara.Fields("para4").Value)
                End If
                cnt = cnt + 1
                If Not IsDBNull(tmpRsPara.Fields("para5").Value) Then
                    mDataArry(cnt) = cCommonOBJ.MasterParameterCode2Name(tmpRsPara.Fields("para5").Value)
                End If
                cnt = cnt + 1
            End If


            If Not IsDBNull(tmpRsPara.Fields("Munit").Value) Then
                mDataArry(cnt) = tmpRsPara.Fields("Munit").Value
            End If
            cnt = cnt + 1
            ' Job work rows always put MActQty under Generated and leave Consumed blank; unlike
            ' the tracking rows, there is no v6 switch.
            If Not IsDBNull(tmpRsPara.Fields("MActQty").Value) Then
                mDataArry(cnt) = FormatDecimal(tmpRsPara.Fields("MActQty").Value, 2)
            End If

            cnt = cnt + 1
            mDataArry(cnt) = ""
            cnt = cnt + 1
            ' MAdjQty is negated for display, so -15 from the example shows as 15.00 under
            ' Adjusted, with Pending at 35.00.
            If Not IsDBNull(tmpRsPara.Fields("MAdjQty").Value) Then
                mDataArry(cnt) = FormatDecimal((tmpRsPara.Fields("MAdjQty").Value * -1), 2)
            End If
            cnt = cnt + 1
            If Not IsDBNull(tmpRsPara.Fields("MPenQty").Value) Then
                mDataArry(cnt) = FormatDecimal(tmpRsPara.Fields("MPenQty").Value, 2)
            End If
            cnt = cnt + 1

            Dim lvi As ListViewItem = New ListViewItem(mDataArry)
            ' Brown text separates job work rows from tracking rows. Their Tag uses the same
            ' vchcode;vchtype;scode; layout.
            lvi.ForeColor = Color.Brown
            lvi.Tag = tmpRsPara.Fields("vchcode").Value & ";" & tmpRsPara.Fields("vchtype").Value & ";" & tmpRsPara.Fields("scode").Value & ";"
            MastList.Items.Add(lvi)

            tmpRsPara.MoveNext()
        End While

' Every path ends here: the skipped rebuild, an abort, and a complete build. Both shared flags are
' left True, the progress bar is hidden, and DoEvents lets the form repaint before the call
' returns.
Continue_Here:
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
