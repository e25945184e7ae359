' Fills a details-view ListView with a job-work statement: each method 1 delivery entry for the
' selected job, item, party and process in the date range, followed by its method 2 adjustment
' rows. Column positions depend on two filter flags, so the header columns, the values in each row
' and the running totals in Throw_Total_Footer must all shift in step. Each adjustment row carries
' a running pending balance that starts from its parent delivery quantity. The list is rebuilt
' only when the caller is not asking to keep an already loaded report, and both paths end by
' resetting the shared progress flags and hiding the progress bar.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports adodb
Imports System.Data.SqlClient
Imports System.Math

Partial Public Class MixReport2

    ''' <summary>
    ''' ReportFilters is read by index: 0 party name, 1 item name, 2 process name, 3 and 4 the date
    ''' range, 7 the "Y" flag for the price and amount columns, 8 the job reference, and 9 the "Y"
    ''' flag for the tracking column. ReportReload is ByRef, so the value set here tells the next
    ''' call whether a report is already loaded.
    ''' </summary>
    Public Sub loadJobWorkInStatementdet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim objItem As ListViewItem
        ' Holds one row's cell texts. The whole array is passed to each ListViewItem, so any slot
        ' not filled stays an empty string.
        Dim Fld(40) As String

        ' When refresh is checked and a report is already loaded, the list is left as it is and
        ' only the closing flag and progress-bar steps run.
        If RefreshReport.Checked = True And ReportReload = True Then

            AppGlobals.tmpentercnt = True

            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else

            ' Marks the report as loaded, so the next call with refresh checked skips the rebuild.
            ReportReload = True

            LableHading.Text = "Job Work In Statements - Adjustment Details"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' Runs after the list is cleared and before any column is added, so the heading and
            ' footer labels are set up before rows are added.
            Call loadLstHeading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No./Vch Type", 100, HorizontalAlignment.Center)
            ' The optional tracking column moves every later column one index to the right. The
            ' row builders below increment intItemCnt under the same flag to stay aligned.
            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("Tracking ID", 220, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Item", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Delivery Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Cleared Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Wastage Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
            ' Price and Amount sit between Pending Qty and Remarks only when filter 7 is "Y", and
            ' the row builders add their cells under the same test.
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Remarks", 100, HorizontalAlignment.Right)
            Lbl_Header2.Text = "Job Id : " & ReportFilters(8)

            ' BS-calendar companies get converted date text through AD2BS. Other companies get
            ' dd-MM-yyyy.
            If AppGlobals.Comp_CompanyDateType = DateTypeBAD Then

                Lbl_Header3.Text = "From : " & AD2BS(ReportFilters(3)) & " To : " & AD2BS(ReportFilters(4))

            Else

                Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")

            End If
            Lbl_Header4.Text = "Process : " & ReportFilters(2)
            Dim rsMast As New ADODB.Recordset
            Dim rsTran As New ADODB.Recordset
            Dim ProcessWiseJobUpdateMethod As String

            Dim intItemCnt As Integer
            Dim latestclosing As Double

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Looks up the job id stored on the method 1 record for this reference, so the header
            ' shows it in place of the raw filter value. If no record matches, the filter value
            ' set above stays.
            ProcessWiseJobUpdateMethod = "select top 1  refcode,jobid from vchjobdetails where refcode=" & Val(ReportFilters(8)) & " and rectype in (" & 803 & ")  and method=1 "
            rsMast = QueryExecutor.RunSqlQueryReturn(ProcessWiseJobUpdateMethod, 1)
            Do While rsMast.EOF = False
                Lbl_Header2.Text = "Job Id : " & rsMast.Fields("jobid").Value
                rsMast.MoveNext()
            Loop
            If rsMast.State <> ADODB.ObjectStateEnum.adStateClosed Then rsMast.Close()
            ' Main query: one row per method 1 entry of voucher type 4 in the date range. Names
            ' for the item, party and unit codes and the voucher's series code are pulled through
            ' correlated subqueries.
            ProcessWiseJobUpdateMethod = "select refcode,vchcode,vchtype,vchno,dated,jobid,trackingid"
            ProcessWiseJobUpdateMethod = ProcessWiseJobUpdateMethod & ",(select seriescode from tran1 where vchcode=vchjobdetails.vchcode) as scode "
            ProcessWiseJobUpdateMethod = ProcessWiseJobUpdateMethod & ",mastercode1,(select name from master1 where code=vchjobdetails.mastercode1) as ItemName "
            ProcessWiseJobUpdateMethod = ProcessWiseJobUpdateMethod & ",mastercode2,(select name from master1 where code=vchjobdetails.mastercode2) as PartyName "
            ProcessWiseJobUpdateMethod = ProcessWiseJobUpdateMethod & ",v2,(select name from master1 where code=vchjobdetails.v2) as UnitName ,V3,v15,V17"
            ProcessWiseJobUpdateMethod = ProcessWiseJobUpdateMethod & " from vchjobdetails where vchtype=4 and method=1 "
            ProcessWiseJobUpdateMethod = ProcessWiseJobUpdateMethod & " and dated>= " & DateSaveFormat(CDate(ReportFilters(3)), 0, False) & " and dated<= " & DateSaveFormat(CDate(ReportFilters(4)), 0, False) & ""
            ProcessWiseJobUpdateMethod = ProcessWiseJobUpdateMethod & " and refcode=" & Val(ReportFilters(8)) & " and rectype in (" & 803 & ")  "
            ' Names are turned back into master codes with the type numbers 6, 2 and 206. Each
            ' filter therefore has to name an existing master for rows to match.
            ProcessWiseJobUpdateMethod = ProcessWiseJobUpdateMethod & " and mastercode1=" & MasterData.MasterName2Code((ReportFilters(1)), 6, 0) & ""
            ProcessWiseJobUpdateMethod = ProcessWiseJobUpdateMethod & " and mastercode2=" & MasterData.MasterName2Code((ReportFilters(0)), 2, 0) & ""
            ProcessWiseJobUpdateMethod = ProcessWiseJobUpdateMethod & " and processid=" & MasterData.MasterName2Code((ReportFilters(2)), 206, 0) & ""
            ProcessWiseJobUpdateMethod = ProcessWiseJobUpdateMethod & " order by dated,vchno,vchcode,refcode"
            rsMast = QueryExecutor.RunSqlQueryReturn(ProcessWiseJobUpdateMethod, 1)
            ' reccnt is not declared in this method. It starts at 1 so the bar shows progress for
            ' the record being processed.
            reccnt = 1
            intItemCnt = 0
            latestclosing = 0
            Do While rsMast.EOF = False

                ' The loop runs only while reportAbort is False, so it must be False on entry for
                ' any row to appear. The closing steps set it to True.
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If

                ' Percentage of delivery rows reached. With 4 records the bar shows 25, 50, 75 and
                ' 100.
                PrgressBar.Value = CInt(reccnt / rsMast.RecordCount * 100)

                reccnt = reccnt + 1
                ' Clears the slots left over from the previous row, because the optional columns
                ' leave some slots unwritten.
                For I As Integer = 0 To 40 - 1
                    Fld(I) = ""
                Next I
                intItemCnt = 0
                latestclosing = 0
                If AppGlobals.Comp_CompanyDateType = DateTypeBAD Then

                    Fld(intItemCnt) = AD2BS(rsMast.Fields("dated").Value)

                Else

                    Fld(intItemCnt) = Format(rsMast.Fields("dated").Value, "dd-MM-yyyy")

                End If

                ' intItemCnt is the column index being filled and is always advanced, even when
                ' the value is DBNull, so later cells keep their column.
                intItemCnt = intItemCnt + 1
                Fld(intItemCnt) = Trim(rsMast.Fields("vchno").Value) & " ; " & MasterData.Vchtype2ShortName((rsMast.Fields("vchtype").Value))
                intItemCnt = intItemCnt + 1
                If ReportFilters(9) = "Y" Then
                    If Not IsDBNull(rsMast.Fields("trackingid").Value) Then
                        Fld(intItemCnt) = rsMast.Fields("trackingid").Value
                    End If
                    intItemCnt = intItemCnt + 1
                End If
                If Not IsDBNull(rsMast.Fields("PartyName").Value) Then
                    Fld(intItemCnt) = rsMast.Fields("PartyName").Value
                End If
                intItemCnt = intItemCnt + 1

                If Not IsDBNull(rsMast.Fields("ItemName").Value) Then
                    Fld(intItemCnt) = rsMast.Fields("ItemName").Value
                End If
                intItemCnt = intItemCnt + 1

                If Not IsDBNull(rsMast.Fields("UnitName").Value) Then
                    Fld(intItemCnt) = rsMast.Fields("UnitName").Value
                End If
                intItemCnt = intItemCnt + 1

                ' The delivery quantity V3 fills the Delivery Qty column, and the same index in
                ' Throw_Total_Footer accumulates its column total.
                Fld(intItemCnt) = RoundNumVB(rsMast.Fields("V3").Value, 2)
                ' Footer slots may be blank strings. Setting them to 0 first means the addition
                ' never has to convert an empty string.
                If VB.Len(VB.Trim(Throw_Total_Footer(intItemCnt))) = 0 Then Throw_Total_Footer(intItemCnt) = 0
                Throw_Total_Footer(intItemCnt) = RoundNumVB(Throw_Total_Footer(intItemCnt) + CDbl(rsMast.Fields("V3").Value), 2)
                ' Seeds the running pending balance for this delivery's adjustment rows with its
                ' delivery quantity.
                latestclosing = rsMast.Fields("V3").Value
                intItemCnt = intItemCnt + 1
                ' Cleared, Wastage and Pending stay blank on a delivery row, because those figures
                ' come only from adjustments.
                Fld(intItemCnt) = ""
                intItemCnt = intItemCnt + 1
                Fld(intItemCnt) = ""
                intItemCnt = intItemCnt + 1
                Fld(intItemCnt) = ""
                intItemCnt = intItemCnt + 1
                If ReportFilters(7) = "Y" Then

                    ' Unit price is the amount v15 divided by V3, with 0 when V3 is 0 to avoid
                    ' division by zero. For example, v15 = 500 and V3 = 100 give 5.00.
                    If rsMast.Fields("V3").Value <> 0 Then
                        Fld(intItemCnt) = RoundNumVB(rsMast.Fields("v15").Value / rsMast.Fields("V3").Value, 2)
                        intItemCnt = intItemCnt + 1
                    Else
                        Fld(intItemCnt) = RoundNumVB(0, 2)
                        intItemCnt = intItemCnt + 1
                    End If
                    Fld(intItemCnt) = RoundNumVB(rsMast.Fields("v15").Value, 2)
                    If VB.Len(VB.Trim(Throw_Total_Footer(intItemCnt))) = 0 Then Throw_Total_Footer(intItemCnt) = 0
                    Throw_Total_Footer(intItemCnt) = RoundNumVB(Throw_Total_Footer(intItemCnt) + CDbl(rsMast.Fields("v15").Value), 2)
                    intItemCnt = intItemCnt + 1
                End If


                Fld(intItemCnt) = ""
                intItemCnt = intItemCnt + 1


                ' Delivery rows keep the default text colour, while adjustment rows are coloured
                ' below.
                objItem = New ListViewItem(Fld)

                ' The tag packs voucher code, voucher type and series code, separated by
                ' semicolons, so a row can be traced back to its voucher.
                objItem.Tag = rsMast.Fields("vchcode").Value & ";" & rsMast.Fields("vchtype").Value & ";" & rsMast.Fields("scode").Value & ";"

                MastList.Items.Add(objItem)

                ' Adjustment query: every method 2 entry sharing this delivery's refcode. It adds
                ' remarks and has no date, party or item filter, so adjustments outside the date
                ' range still show under their delivery.
                ProcessWiseJobUpdateMethod = "select refcode,vchcode,vchtype,vchno,dated,jobid,remarks,trackingid"
                ProcessWiseJobUpdateMethod = ProcessWiseJobUpdateMethod & ",(select seriescode from tran1 where vchcode=vchjobdetails.vchcode) as scode "
                ProcessWiseJobUpdateMethod = ProcessWiseJobUpdateMethod & ",mastercode1,(select name from master1 where code=vchjobdetails.mastercode1) as ItemName "
                ProcessWiseJobUpdateMethod = ProcessWiseJobUpdateMethod & ",mastercode2,(select name from master1 where code=vchjobdetails.mastercode2) as PartyName "
                ProcessWiseJobUpdateMethod = ProcessWiseJobUpdateMethod & ",v2,(select name from master1 where code=vchjobdetails.v2) as UnitName ,V3,v15,V17"
                ProcessWiseJobUpdateMethod = ProcessWiseJobUpdateMethod & " from vchjobdetails where method=2 and refcode=" & rsMast.Fields("refcode").Value & ""
                ProcessWiseJobUpdateMethod = ProcessWiseJobUpdateMethod & "   and rectype in (" & 803 & ")  "
                ProcessWiseJobUpdateMethod = ProcessWiseJobUpdateMethod & " order by dated,vchno,vchcode,refcode"
                rsTran = QueryExecutor.RunSqlQueryReturn(ProcessWiseJobUpdateMethod, 1)
                ' Each adjustment becomes its own row directly below its delivery, in date and
                ' voucher order.
                Do While rsTran.EOF = False
                    For I As Integer = 0 To 39
                        Fld(I) = ""
                    Next I
                    intItemCnt = 0
                    If AppGlobals.Comp_CompanyDateType = DateTypeBAD Then

                        Fld(intItemCnt) = AD2BS(rsTran.Fields("dated").Value)

                    Else

                        Fld(intItemCnt) = Format(rsTran.Fields("dated").Value, "dd-MM-yyyy")

                    End If

                    intItemCnt = intItemCnt + 1
                    Fld(intItemCnt) = Trim(rsTran.Fields("vchno").Value) & " ; " & MasterData.Vchtype2ShortName((rsTran.Fields("vchtype").Value))
                    intItemCnt = intItemCnt + 1
                    If ReportFilters(9) = "Y" Then
                        If Not IsDBNull(rsTran.Fields("trackingid").Value) Then
                            Fld(intItemCnt) = rsTran.Fields("trackingid").Value
                        End If
                        intItemCnt = intItemCnt + 1
                    End If
                    If Not IsDBNull(rsTran.Fields("PartyName").Value) Then
                        Fld(intItemCnt) = rsTran.Fields("PartyName").Value
                    End If
                    intItemCnt = intItemCnt + 1

                    If Not IsDBNull(rsTran.Fields("ItemName").Value) Then
                        Fld(intItemCnt) = rsTran.Fields("ItemName").Value
                    End If
                    intItemCnt = intItemCnt + 1

                    If Not IsDBNull(rsTran.Fields("UnitName").Value) Then
                        Fld(intItemCnt) = rsTran.Fields("UnitName").Value
                    End If
                    intItemCnt = intItemCnt + 1

                    ' Delivery Qty is left blank on adjustment rows.
                    Fld(intItemCnt) = ""
                    intItemCnt = intItemCnt + 1
                    ' Cleared quantity is V3 with its sign flipped. A stored V3 of -60 shows as 60
                    ' and adds 60 to that column's footer.
                    Fld(intItemCnt) = RoundNumVB(rsTran.Fields("V3").Value * -1, 2)
                    If VB.Len(VB.Trim(Throw_Total_Footer(intItemCnt))) = 0 Then Throw_Total_Footer(intItemCnt) = 0
                    Throw_Total_Footer(intItemCnt) = RoundNumVB(Throw_Total_Footer(intItemCnt) + CDbl(rsTran.Fields("V3").Value * -1), 2)
                    intItemCnt = intItemCnt + 1
                    ' V17 is shown as the wastage quantity and totalled as stored.
                    Fld(intItemCnt) = RoundNumVB(rsTran.Fields("V17").Value, 2)
                    If VB.Len(VB.Trim(Throw_Total_Footer(intItemCnt))) = 0 Then Throw_Total_Footer(intItemCnt) = 0
                    Throw_Total_Footer(intItemCnt) = RoundNumVB(Throw_Total_Footer(intItemCnt) + CDbl(rsTran.Fields("V17").Value), 2)
                    intItemCnt = intItemCnt + 1
                    ' Running pending balance: the previous balance plus V3 minus V17. From a
                    ' delivery of 100, an adjustment with V3 = -60 and V17 = 5 leaves 35.
                    latestclosing = latestclosing + rsTran.Fields("V3").Value + CDbl(rsTran.Fields("V17").Value * -1)
                    Fld(intItemCnt) = RoundNumVB(latestclosing, 2)
                    If VB.Len(VB.Trim(Throw_Total_Footer(intItemCnt))) = 0 Then Throw_Total_Footer(intItemCnt) = 0
                    ' The Pending footer adds each adjustment row's running balance. Two
                    ' adjustments leaving 35 and then 10 add 45 to that total.
                    Throw_Total_Footer(intItemCnt) = RoundNumVB(Throw_Total_Footer(intItemCnt) + latestclosing, 2)
                    intItemCnt = intItemCnt + 1
                    ' Price and amount on adjustment rows depend on whether anything is still
                    ' pending after this row.
                    If ReportFilters(7) = "Y" Then

                        ' While a balance remains, price is v15 over V3 with its sign flipped.
                        ' Once the balance reaches 0 the price cell is left blank.
                        If latestclosing <> 0 Then

                            If rsTran.Fields("V3").Value <> 0 Then
                                Fld(intItemCnt) = RoundNumVB((rsTran.Fields("v15").Value / rsTran.Fields("V3").Value) * -1, 2)
                                intItemCnt = intItemCnt + 1
                            Else
                                Fld(intItemCnt) = RoundNumVB(0, 2)
                                intItemCnt = intItemCnt + 1
                            End If
                        Else
                            Fld(intItemCnt) = ""
                            intItemCnt = intItemCnt + 1
                        End If
                        ' The amount is shown and totalled only while a balance remains. Otherwise
                        ' the cell shows 0 and the footer slot is still initialised so its column
                        ' stays numeric.
                        If latestclosing <> 0 Then
                            Fld(intItemCnt) = RoundNumVB(rsTran.Fields("v15").Value, 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(intItemCnt))) = 0 Then Throw_Total_Footer(intItemCnt) = 0
                            Throw_Total_Footer(intItemCnt) = RoundNumVB(Throw_Total_Footer(intItemCnt) + CDbl(rsTran.Fields("v15").Value), 2)
                            intItemCnt = intItemCnt + 1
                        Else
                            Fld(intItemCnt) = 0
                            If VB.Len(VB.Trim(Throw_Total_Footer(intItemCnt))) = 0 Then Throw_Total_Footer(intItemCnt) = 0
                            Throw_Total_Footer(intItemCnt) = RoundNumVB(Throw_Total_Footer(intItemCnt) + 0, 2)
                            intItemCnt = intItemCnt + 1
                        End If
                    End If
                    If Not IsDBNull(rsTran.Fields("remarks").Value) Then
                        Fld(intItemCnt) = rsTran.Fields("remarks").Value
                    End If
                    intItemCnt = intItemCnt + 1
                    objItem = New ListViewItem(Fld)

                    objItem.Tag = rsTran.Fields("vchcode").Value & ";" & rsTran.Fields("vchtype").Value & ";" & rsTran.Fields("scode").Value & ";"
                    ' The colour marks adjustment rows apart from their delivery row.
                    objItem.ForeColor = System.Drawing.Color.Chocolate
                    MastList.Items.Add(objItem)
                    rsTran.MoveNext()
                Loop
                ' The adjustment recordset is closed before the next delivery reuses the same
                ' variable for its own query.
                If rsTran.State <> ADODB.ObjectStateEnum.adStateClosed Then rsTran.Close()
                rsMast.MoveNext()
            Loop
            If rsMast.State <> ADODB.ObjectStateEnum.adStateClosed Then rsMast.Close()
        End If
        ' Runs after both branches: it sets the shared flags to True and hides the bar, and
        ' DoEvents lets the form repaint before control returns.
        AppGlobals.tmpentercnt = True

        AppGlobals.reportAbort = True
        PrgressBar.Visible = False

        System.Windows.Forms.Application.DoEvents()

    End Sub

End Class
