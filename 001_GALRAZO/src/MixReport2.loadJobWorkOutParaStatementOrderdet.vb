' Builds a job-work-out order statement with item parameters and adjustment details into a
' ListView. The item's group decides, through parameterconfig, how many parameter columns appear,
' from one to five. For each config row found, the method lays out the columns and sets the header
' labels. It then builds one long SQL statement against vchjobdetails (raw material) or vchitemref
' (otherwise) and adds one list row per grouped voucher. Order lines (method 1) show order totals
' and the order amount; adjustment lines (method 2) show their own voucher's quantity with the
' sign flipped, priced at the order rate. Column totals gather in Throw_Total_Footer by column
' index, and every exit passes through FlowNext, which styles the list and sets the shared flags
' tmpentercnt and reportAbort.
Imports ADODB

Partial Public Class MixReport2

    ''' <summary>
    ''' ReportFilters is read by position: 0 is the party name (master type 2) and 1 the item name
    ''' (master type 6). 2 is the reference code, which must convert with CLng. 3 and 4 are the from
    ''' and to dates, and 5 is the master1 column used for names. 6 is the unit ("All", "Main",
    ''' "Alternate" or "Sub") and 7 is "Y" for an amount column. 8 to 12 are parameter values, 13 is
    ''' "Due" for due-date filtering and 14 is "Raw Material" to pick the source table.
    ''' Throw_Total_Footer is indexed by column number, so it needs an entry for every column index
    ''' a row writes.
    ''' </summary>
    Public Sub loadJobWorkOutParaStatementOrderdet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim itm_cnt As Integer
        Dim str As String
        Dim Rsmaster As ADODB.Recordset
        Dim Fldno As Integer
        ' Amt1 is the value shown in the Amount column. It is set only in the method 1 and method
        ' 2 branches, so on any other row it keeps the previous row's value.
        Dim Amt1 As Double
        Dim Amt2 As Double
        Dim masitg As MasterConfig.udtMasterItemGrp
        Dim Rsship As ADODB.Recordset

        ' When the refresh box is checked and a report was already built (ReportReload true), the
        ' list is left untouched. Only the flags and the progress bar are reset, and control falls
        ' to FlowNext. ReportReload is ByRef, so the caller sees it set to True after a build and
        ' has to clear it to force a rebuild.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
            Amt1 = 0
            Amt2 = 0

            LableHading.Text = "Job Work Order Out Statements with Parameters - Adjustment Details"
            ' Both items and columns are cleared because the column set depends on the item's
            ' parameter count and the unit filter, either of which may differ from the previous
            ' run.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' Throw_Total_Footer is handed over here before any row is added; the row loop later
            ' treats a blank entry as 0 and adds to whatever value it finds.
            Call ClrLblLine(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Call ClrLblLine(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The item named in ReportFilters(1) is turned into a code with master type 6, then
            ' into its parent group code, and that group's master record tells whether parameters
            ' are configured.
            masitg = MasterC.LoadItemGrpMaster(MastSer.MasterCode2ParGrpCode(MastSer.MasterName2Code(ReportFilters.Item(1), 6, 0)))
            ' With ParameterConfigType 0 the config query filters on itemgrpcode -1 instead of the
            ' item's parent group. If no config row comes back, the loop below never runs and the
            ' list stays empty with no columns.
            If masitg.ParameterConfigType = 0 Then
                str = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
            Else
                ' The parent group is found by a subquery on master1 using the same item code as
                ' above.
                str = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & MastSer.MasterName2Code(ReportFilters.Item(1), 6, 0) & ")"
            End If
            Rsmaster = New ADODB.Recordset
            Rsmaster = QueryExecutor.RunSqlQueryReturn(str, 1)
            ' Each parameterconfig row found adds a complete set of columns and runs the detail
            ' query once. The number of parameter cells in each row therefore follows that config
            ' row's numberofparameter.
            Do While Rsmaster.EOF = False

                MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
                MastList.Columns.Add("Vch.No./Type", 100, HorizontalAlignment.Center)

                ' A numberofparameter from 1 to 5 adds that many parameter columns, headed with
                ' the names stored in p1 to p5; any other value adds none. The row loop below
                ' branches on the same count so each cell sits under its heading.
                If Rsmaster.Fields("numberofparameter").Value = 1 Then
                    MastList.Columns.Add("P1(" & Rsmaster.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf Rsmaster.Fields("numberofparameter").Value = 2 Then
                    MastList.Columns.Add("P1(" & Rsmaster.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & Rsmaster.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf Rsmaster.Fields("numberofparameter").Value = 3 Then
                    MastList.Columns.Add("P1(" & Rsmaster.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & Rsmaster.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & Rsmaster.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf Rsmaster.Fields("numberofparameter").Value = 4 Then
                    MastList.Columns.Add("P1(" & Rsmaster.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & Rsmaster.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & Rsmaster.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & Rsmaster.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf Rsmaster.Fields("numberofparameter").Value = 5 Then
                    MastList.Columns.Add("P1(" & Rsmaster.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & Rsmaster.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & Rsmaster.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & Rsmaster.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5(" & Rsmaster.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                End If

                ' With unit "All" the order and adjustment groups get three columns each (main,
                ' alternate, sub); any other unit gets one each. Example: three parameters, unit
                ' All and amount on give 3+3+3+3+1+1 = 14 columns.
                If ReportFilters.Item(6) = "All" Then
                    MastList.Columns.Add("Main Ord. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Alt. Ord. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Sub. Ord. Qty", 100, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("Ord. Qty", 100, HorizontalAlignment.Right)
                End If

                If ReportFilters.Item(6) = "All" Then
                    MastList.Columns.Add("Main Adj. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Alt. Adj. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Sub. Adj. Qty", 100, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                End If

                ' The Amount column exists only when ReportFilters(7) is "Y"; the row loop tests
                ' the same flag, so the Remarks cell always stays last.
                If ReportFilters.Item(7) = "Y" Then MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Remarks", 100, HorizontalAlignment.Right)

                Lbl_Header2.Text = "Unit : " & ReportFilters.Item(6)
                Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(1)
                ' Header dates use cDate2 when the company date type is CommerceDateType,
                ' otherwise dd-MM-yyyy; each row's date makes the same choice.
                If Comp_CompanyDateType = CommerceDateType Then
                    Lbl_Header5.Text = "From : " & cDate2(CDate(ReportFilters.Item(3))) & " To : " & cDate2(CDate(ReportFilters.Item(4)))
                Else
                    Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
                End If

                ' Row buffer with 41 slots (0 to 40). The widest layout needs 16 slots (0 to 15):
                ' 3 fixed columns, 5 parameters, 3 order, 3 adjustment, amount and remarks.
                Dim [Throw](40) As String
                Dim Titm As ListViewItem, k As Integer
                Dim Mstr_code2 As Long = -1
                Dim Mstr_vchtype As Long = -1
                Dim QryDate As String
                Dim QryDated As String

                ' The range filters on due date when ReportFilters(13) is "Due", else on the
                ' voucher date. vchjobdetails names its due-date column duedated and vchitemref
                ' names it duedate. QryDate carries the ip. alias for the subqueries, and QryDated
                ' is the same range unaliased for the outer query.
                If ReportFilters.Item(13) = "Due" Then
                    If ReportFilters.Item(14) = "Raw Material" Then
                        ' Both bounds are inclusive (>= and <=), and the dates enter the SQL text
                        ' as the values cDateNum2 returns for the from and to filters.
                        QryDate = "" & " and ip.duedated>=" & cDateNum2(CDate(ReportFilters(3)), 0, False) & "  and ip.duedated<=" & cDateNum2(CDate(ReportFilters(4)), 0, False) & ""
                        QryDated = "" & " and duedated>=" & cDateNum2(CDate(ReportFilters(3)), 0, False) & "  and duedated<=" & cDateNum2(CDate(ReportFilters(4)), 0, False) & ""
                    Else
                        QryDate = "" & " and ip.duedate>=" & cDateNum2(CDate(ReportFilters(3)), 0, False) & "  and ip.duedate<=" & cDateNum2(CDate(ReportFilters(4)), 0, False) & ""
                        QryDated = "" & " and duedate>=" & cDateNum2(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & cDateNum2(CDate(ReportFilters(4)), 0, False) & ""
                    End If
                Else
                    QryDate = "" & " and ip.dated>=" & cDateNum2(CDate(ReportFilters(3)), 0, False) & "  and ip.dated<=" & cDateNum2(CDate(ReportFilters(4)), 0, False) & ""
                    QryDated = "" & " and dated>=" & cDateNum2(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & cDateNum2(CDate(ReportFilters(4)), 0, False) & ""
                End If

                ' The parameter filters go inside SQL string literals, so each single quote is
                ' doubled. Appending "" first turns a Nothing item into an empty string before
                ' Replace runs.
                Dim SqlPara1 As String = Replace(ReportFilters.Item(8) & "", "'", "''")
                Dim SqlPara2 As String = Replace(ReportFilters.Item(9) & "", "'", "''")
                Dim SqlPara3 As String = Replace(ReportFilters.Item(10) & "", "'", "''")
                Dim SqlPara4 As String = Replace(ReportFilters.Item(11) & "", "'", "''")
                Dim SqlPara5 As String = Replace(ReportFilters.Item(12) & "", "'", "''")
                ' CLng turns the reference code into a number before it enters the SQL text; a
                ' non-numeric filter raises a conversion error here, before the detail query is
                ' built.
                Dim SqlRefCode As String = CStr(CLng(ReportFilters.Item(2)))
                ' The name column is wrapped in square brackets with each ] doubled, so the whole
                ' filter value is read as one column identifier in the pname subquery.
                Dim SqlNameCol As String = "[" & Replace(ReportFilters.Item(5) & "", "]", "]]") & "]"

                Mstr_code2 = -1
                ' Raw material reads vchjobdetails rows of rectype 800: item in mastercode1, party
                ' in mastercode2, quantities in v3, v8 and v13 and the amount in v15. Otherwise it
                ' reads vchitemref rows of rectype 20 with itemcode, partycode, mainqty, altqty,
                ' subqty and amount. Both branches return the column names the row loop reads.
                If ReportFilters.Item(14) = "Raw Material" Then
                    ' pname looks up the chosen name column for the party code with mastertype 2,
                    ' and series comes from tran1 by voucher code; both are scalar subqueries per
                    ' result row.
                    str = "select dated,vchno,vchtype,refcode,jobid,method,duedated,mastercode1,mastercode2,para1,para2,para3,para4,para5,(select " & SqlNameCol & " from master1 as m where m.code=vchjobdetails.mastercode2 and m.mastertype=2) as pname,vchcode,(select seriescode from tran1 as t where t.vchcode=vchjobdetails.vchcode) as series,"
                    ' For unit All the first three subqueries are tied to the current voucher
                    ' (ip.vchcode equals the outer vchcode) and to method 2, giving this voucher's
                    ' adjusted quantities. The next three drop the voucher link and use method 1,
                    ' giving the total ordered quantities over every matching voucher in the date
                    ' range.
                    If ReportFilters.Item(6) = "All" Then
                        str = str & " (select sum(v3) from vchjobdetails as ip where ip.rectype in(" & 800 & ") and ip.vchcode=vchjobdetails.vchcode  and ip.refcode=" & SqlRefCode & " and ip.mastercode1=" & MastSer.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MastSer.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2 and ip.para1='" & SqlPara1 & "' and ip.para2='" & SqlPara2 & "' and ip.para3='" & SqlPara3 & "' and ip.para4='" & SqlPara4 & "' and ip.para5='" & SqlPara5 & "'" & QryDate & ") as mqty1,"
                        str = str & " (select sum(v8) from vchjobdetails as ip where ip.rectype in(" & 800 & ") and ip.vchcode=vchjobdetails.vchcode  and ip.refcode=" & SqlRefCode & " and ip.mastercode1=" & MastSer.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MastSer.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2 and ip.para1='" & SqlPara1 & "' and ip.para2='" & SqlPara2 & "' and ip.para3='" & SqlPara3 & "' and ip.para4='" & SqlPara4 & "' and ip.para5='" & SqlPara5 & "'" & QryDate & ") as aqty1,"
                        str = str & " (select sum(v13) from vchjobdetails as ip where ip.rectype in(" & 800 & ") and ip.vchcode=vchjobdetails.vchcode  and ip.refcode=" & SqlRefCode & " and ip.mastercode1=" & MastSer.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MastSer.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2 and ip.para1='" & SqlPara1 & "' and ip.para2='" & SqlPara2 & "' and ip.para3='" & SqlPara3 & "' and ip.para4='" & SqlPara4 & "' and ip.para5='" & SqlPara5 & "'" & QryDate & ") as sqty1,"
                        ' There is no vchcode condition here, so tmqty1, like taqty1 and tsqty1,
                        ' has the same value on every row of the result.
                        str = str & " (select sum(v3) from vchjobdetails as ip where ip.rectype in(" & 800 & ")  and ip.refcode=" & SqlRefCode & " and ip.mastercode1=" & MastSer.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MastSer.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1 and ip.para1='" & SqlPara1 & "' and ip.para2='" & SqlPara2 & "' and ip.para3='" & SqlPara3 & "' and ip.para4='" & SqlPara4 & "' and ip.para5='" & SqlPara5 & "'" & QryDate & ") as tmqty1,"
                        str = str & " (select sum(v8) from vchjobdetails as ip where ip.rectype in(" & 800 & ")  and ip.refcode=" & SqlRefCode & " and ip.mastercode1=" & MastSer.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MastSer.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1 and ip.para1='" & SqlPara1 & "' and ip.para2='" & SqlPara2 & "' and ip.para3='" & SqlPara3 & "' and ip.para4='" & SqlPara4 & "' and ip.para5='" & SqlPara5 & "'" & QryDate & ") as taqty1,"
                        str = str & " (select sum(v13) from vchjobdetails as ip where ip.rectype in(" & 800 & ")  and ip.refcode=" & SqlRefCode & " and ip.mastercode1=" & MastSer.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MastSer.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1 and ip.para1='" & SqlPara1 & "' and ip.para2='" & SqlPara2 & "' and ip.para3='" & SqlPara3 & "' and ip.para4='" & SqlPara4 & "' and ip.para5='" & SqlPara5 & "'" & QryDate & ") as tsqty1"
                    ElseIf ReportFilters.Item(6) = "Main" Then
                        ' Single-unit branches build the same pair as qty1 (this voucher, method
                        ' 2) and tqty1 (all vouchers, method 1) from the one quantity column
                        ' chosen.
                        str = str & " (select sum(v3) from vchjobdetails as ip where ip.rectype in(" & 800 & ") and ip.vchcode=vchjobdetails.vchcode  and ip.refcode=" & SqlRefCode & " and ip.mastercode1=" & MastSer.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MastSer.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2 and ip.para1='" & SqlPara1 & "' and ip.para2='" & SqlPara2 & "' and ip.para3='" & SqlPara3 & "' and ip.para4='" & SqlPara4 & "' and ip.para5='" & SqlPara5 & "'" & QryDate & ") as qty1,"
                        str = str & " (select sum(v3) from vchjobdetails as ip where ip.rectype in(" & 800 & ")  and ip.refcode=" & SqlRefCode & " and ip.mastercode1=" & MastSer.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MastSer.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1 and ip.para1='" & SqlPara1 & "' and ip.para2='" & SqlPara2 & "' and ip.para3='" & SqlPara3 & "' and ip.para4='" & SqlPara4 & "' and ip.para5='" & SqlPara5 & "'" & QryDate & ") as tqty1"
                    ElseIf ReportFilters.Item(6) = "Alternate" Then
                        str = str & " (select sum(v8) from vchjobdetails as ip where ip.rectype in(" & 800 & ") and ip.vchcode=vchjobdetails.vchcode and ip.refcode=" & SqlRefCode & " and ip.mastercode1=" & MastSer.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MastSer.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2 and ip.para1='" & SqlPara1 & "' and ip.para2='" & SqlPara2 & "' and ip.para3='" & SqlPara3 & "' and ip.para4='" & SqlPara4 & "' and ip.para5='" & SqlPara5 & "'" & QryDate & ") as qty1,"
                        str = str & " (select sum(v8) from vchjobdetails as ip where ip.rectype in(" & 800 & ")  and ip.refcode=" & SqlRefCode & " and ip.mastercode1=" & MastSer.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MastSer.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1 and ip.para1='" & SqlPara1 & "' and ip.para2='" & SqlPara2 & "' and ip.para3='" & SqlPara3 & "' and ip.para4='" & SqlPara4 & "' and ip.para5='" & SqlPara5 & "'" & QryDate & ") as tqty1"
                    ElseIf ReportFilters.Item(6) = "Sub" Then
                        str = str & " (select sum(v13) from vchjobdetails as ip where ip.rectype in(" & 800 & ") and ip.vchcode=vchjobdetails.vchcode  and ip.refcode=" & SqlRefCode & " and ip.mastercode1=" & MastSer.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MastSer.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2 and ip.para1='" & SqlPara1 & "' and ip.para2='" & SqlPara2 & "' and ip.para3='" & SqlPara3 & "' and ip.para4='" & SqlPara4 & "' and ip.para5='" & SqlPara5 & "'" & QryDate & ") as qty1,"
                        str = str & " (select sum(v13) from vchjobdetails as ip where ip.rectype in(" & 800 & ")  and ip.refcode=" & SqlRefCode & " and ip.mastercode1=" & MastSer.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MastSer.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1 and ip.para1='" & SqlPara1 & "' and ip.para2='" & SqlPara2 & "' and ip.para3='" & SqlPara3 & "' and ip.para4='" & SqlPara4 & "' and ip.para5='" & SqlPara5 & "'" & QryDate & ") as tqty1"
                    End If
                    ' amt is the summed amount of all method 1 lines that match, the same on every
                    ' row; the row loop divides it by the order quantity to price adjustments.
                    str = str & ",(select sum(v15) from vchjobdetails as ip where ip.rectype in(" & 800 & ")  and ip.refcode=" & SqlRefCode & " and ip.mastercode1=" & MastSer.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MastSer.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1 and ip.para1='" & SqlPara1 & "' and ip.para2='" & SqlPara2 & "' and ip.para3='" & SqlPara3 & "' and ip.para4='" & SqlPara4 & "' and ip.para5='" & SqlPara5 & "'" & QryDate & ") as amt"
                    ' The outer query takes lines of any method, limited by the same reference,
                    ' item, party, parameters and date range as the subqueries.
                    str = str & "  from vchjobdetails where refcode=" & SqlRefCode & " and rectype in(" & 800 & ")" & QryDated & " and mastercode1=" & MastSer.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and mastercode2=" & MastSer.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and para1='" & SqlPara1 & "' and para2='" & SqlPara2 & "' and para3='" & SqlPara3 & "' and para4='" & SqlPara4 & "' and para5='" & SqlPara5 & "'"
                    ' Grouping on the voucher together with its method gives one result row per
                    ' voucher and method, listed by date, then voucher code, then number.
                    str = str & " group by mastercode1,refcode,jobid,vchcode,vchno,vchtype,duedated,dated,method,mastercode2,para1,para2,para3,para4,para5 order by dated,vchcode,vchno,refcode"
                Else
                    ' Same layout as the raw material query over vchitemref: refno, duedate,
                    ' itemcode and partycode take the place of jobid, duedated, mastercode1 and
                    ' mastercode2.
                    str = "select dated,vchno,vchtype,refcode,refno,method,duedate,itemcode,partycode,para1,para2,para3,para4,para5,(select " & SqlNameCol & " from master1 as m where m.code=vchitemref.partycode and m.mastertype=2) as pname,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
                    If ReportFilters.Item(6) = "All" Then
                        str = str & " (select sum(mainqty) from vchitemref as ip where ip.rectype in(" & 20 & ") and ip.vchcode=vchitemref.vchcode  and ip.refcode=" & SqlRefCode & " and ip.itemcode=" & MastSer.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MastSer.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2 and ip.para1='" & SqlPara1 & "' and ip.para2='" & SqlPara2 & "' and ip.para3='" & SqlPara3 & "' and ip.para4='" & SqlPara4 & "' and ip.para5='" & SqlPara5 & "'" & QryDate & ") as mqty1,"
                        str = str & " (select sum(altqty) from vchitemref as ip where ip.rectype in(" & 20 & ") and ip.vchcode=vchitemref.vchcode  and ip.refcode=" & SqlRefCode & " and ip.itemcode=" & MastSer.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MastSer.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2 and ip.para1='" & SqlPara1 & "' and ip.para2='" & SqlPara2 & "' and ip.para3='" & SqlPara3 & "' and ip.para4='" & SqlPara4 & "' and ip.para5='" & SqlPara5 & "'" & QryDate & ") as aqty1,"
                        str = str & " (select sum(subqty) from vchitemref as ip where ip.rectype in(" & 20 & ") and ip.vchcode=vchitemref.vchcode  and ip.refcode=" & SqlRefCode & " and ip.itemcode=" & MastSer.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MastSer.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2 and ip.para1='" & SqlPara1 & "' and ip.para2='" & SqlPara2 & "' and ip.para3='" & SqlPara3 & "' and ip.para4='" & SqlPara4 & "' and ip.para5='" & SqlPara5 & "'" & QryDate & ") as sqty1,"
                        str = str & " (select sum(mainqty) from vchitemref as ip where ip.rectype in(" & 20 & ")  and ip.refcode=" & SqlRefCode & " and ip.itemcode=" & MastSer.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MastSer.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1 and ip.para1='" & SqlPara1 & "' and ip.para2='" & SqlPara2 & "' and ip.para3='" & SqlPara3 & "' and ip.para4='" & SqlPara4 & "' and ip.para5='" & SqlPara5 & "'" & QryDate & ") as tmqty1,"
                        str = str & " (select sum(altqty) from vchitemref as ip where ip.rectype in(" & 20 & ")  and ip.refcode=" & SqlRefCode & " and ip.itemcode=" & MastSer.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MastSer.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1 and ip.para1='" & SqlPara1 & "' and ip.para2='" & SqlPara2 & "' and ip.para3='" & SqlPara3 & "' and ip.para4='" & SqlPara4 & "' and ip.para5='" & SqlPara5 & "'" & QryDate & ") as taqty1,"
                        str = str & " (select sum(subqty) from vchitemref as ip where ip.rectype in(" & 20 & ")  and ip.refcode=" & SqlRefCode & " and ip.itemcode=" & MastSer.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MastSer.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1 and ip.para1='" & SqlPara1 & "' and ip.para2='" & SqlPara2 & "' and ip.para3='" & SqlPara3 & "' and ip.para4='" & SqlPara4 & "' and ip.para5='" & SqlPara5 & "'" & QryDate & ") as tsqty1"
                    ElseIf ReportFilters.Item(6) = "Main" Then
                        str = str & " (select sum(mainqty) from vchitemref as ip where ip.rectype in(" & 20 & ") and ip.vchcode=vchitemref.vchcode  and ip.refcode=" & SqlRefCode & " and ip.itemcode=" & MastSer.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MastSer.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2 and ip.para1='" & SqlPara1 & "' and ip.para2='" & SqlPara2 & "' and ip.para3='" & SqlPara3 & "' and ip.para4='" & SqlPara4 & "' and ip.para5='" & SqlPara5 & "'" & QryDate & ") as qty1,"
                        str = str & " (select sum(mainqty) from vchitemref as ip where ip.rectype in(" & 20 & ")  and ip.refcode=" & SqlRefCode & " and ip.itemcode=" & MastSer.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MastSer.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1 and ip.para1='" & SqlPara1 & "' and ip.para2='" & SqlPara2 & "' and ip.para3='" & SqlPara3 & "' and ip.para4='" & SqlPara4 & "' and ip.para5='" & SqlPara5 & "'" & QryDate & ") as tqty1"
                    ElseIf ReportFilters.Item(6) = "Alternate" Then
                        str = str & " (select sum(altqty) from vchitemref as ip where ip.rectype in(" & 20 & ") and ip.vchcode=vchitemref.vchcode and ip.refcode=" & SqlRefCode & " and ip.itemcode=" & MastSer.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MastSer.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2 and ip.para1='" & SqlPara1 & "' and ip.para2='" & SqlPara2 & "' and ip.para3='" & SqlPara3 & "' and ip.para4='" & SqlPara4 & "' and ip.para5='" & SqlPara5 & "'" & QryDate & ") as qty1,"
                        str = str & " (select sum(altqty) from vchitemref as ip where ip.rectype in(" & 20 & ")  and ip.refcode=" & SqlRefCode & " and ip.itemcode=" & MastSer.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MastSer.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1 and ip.para1='" & SqlPara1 & "' and ip.para2='" & SqlPara2 & "' and ip.para3='" & SqlPara3 & "' and ip.para4='" & SqlPara4 & "' and ip.para5='" & SqlPara5 & "'" & QryDate & ") as tqty1"
                    ElseIf ReportFilters.Item(6) = "Sub" Then
                        str = str & " (select sum(subqty) from vchitemref as ip where ip.rectype in(" & 20 & ") and ip.vchcode=vchitemref.vchcode  and ip.refcode=" & SqlRefCode & " and ip.itemcode=" & MastSer.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MastSer.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2 and ip.para1='" & SqlPara1 & "' and ip.para2='" & SqlPara2 & "' and ip.para3='" & SqlPara3 & "' and ip.para4='" & SqlPara4 & "' and ip.para5='" & SqlPara5 & "'" & QryDate & ") as qty1,"
                        str = str & " (select sum(subqty) from vchitemref as ip where ip.rectype in(" & 20 & ")  and ip.refcode=" & SqlRefCode & " and ip.itemcode=" & MastSer.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MastSer.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1 and ip.para1='" & SqlPara1 & "' and ip.para2='" & SqlPara2 & "' and ip.para3='" & SqlPara3 & "' and ip.para4='" & SqlPara4 & "' and ip.para5='" & SqlPara5 & "'" & QryDate & ") as tqty1"
                    End If
                    ' Order amount for the non-raw-material case, summed over method 1 lines of
                    ' all vouchers, as amt above.
                    str = str & ",(select sum(amount) from vchitemref as ip where ip.rectype in(" & 20 & ")  and ip.refcode=" & SqlRefCode & " and ip.itemcode=" & MastSer.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MastSer.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1 and ip.para1='" & SqlPara1 & "' and ip.para2='" & SqlPara2 & "' and ip.para3='" & SqlPara3 & "' and ip.para4='" & SqlPara4 & "' and ip.para5='" & SqlPara5 & "'" & QryDate & ") as amt"
                    str = str & "  from vchitemref where refcode=" & SqlRefCode & " and rectype in(" & 20 & ")" & QryDated & " and itemcode=" & MastSer.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and partycode=" & MastSer.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and para1='" & SqlPara1 & "' and para2='" & SqlPara2 & "' and para3='" & SqlPara3 & "' and para4='" & SqlPara4 & "' and para5='" & SqlPara5 & "'"
                    str = str & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,method,partycode,para1,para2,para3,para4,para5 order by dated,vchcode,vchno,refcode"
                End If

                Rsship = New ADODB.Recordset
                ' The detail rows are read forward with MoveNext, and RecordCount drives the
                ' progress bar.
                Rsship = QueryExecutor.RunSqlQueryReturn(str, 1)

                itm_cnt = 1
                Do While Rsship.EOF = False

                    ' A true reportAbort leaves both loops at once through FlowNext; rows already
                    ' added stay in the list and the footer keeps whatever was summed so far.
                    If reportAbort = True Then GoTo FlowNext
                    ' Progress is the 1-based row position over RecordCount: with 4 rows the bar
                    ' reads 25, 50, 75 and 100. itm_cnt restarts at 1 for each config row.
                    PrgressBar.Value = (itm_cnt / Rsship.RecordCount) * 100
                    itm_cnt = itm_cnt + 1

                    ' Only slots 0 to 15 are blanked, which covers the widest layout; the cells
                    ' the row uses are then written in column order by Fldno.
                    [Throw](0) = ""
                    [Throw](1) = ""
                    [Throw](2) = ""
                    [Throw](3) = ""
                    [Throw](4) = ""
                    [Throw](5) = ""
                    [Throw](6) = ""
                    [Throw](7) = ""
                    [Throw](8) = ""
                    [Throw](9) = ""
                    [Throw](10) = ""
                    [Throw](11) = ""
                    [Throw](12) = ""
                    [Throw](13) = ""
                    [Throw](14) = ""
                    [Throw](15) = ""

                    ' Fldno is the index of the next cell to fill. It has to advance exactly as
                    ' the columns were added above, so each cell and its footer total match a
                    ' heading.
                    Fldno = 0
                    If Comp_CompanyDateType = CommerceDateType Then
                        [Throw](Fldno) = cDate2(CDate(Rsship.Fields("dated").Value))
                    Else
                        [Throw](Fldno) = Format(Rsship.Fields("dated").Value, "dd-MM-yyyy")
                    End If

                    Fldno = Fldno + 1
                    [Throw](Fldno) = Rsship.Fields("pname").Value

                    Fldno = Fldno + 1
                    ' The voucher number is trimmed and joined to the short name of the voucher
                    ' type with a slash.
                    [Throw](Fldno) = Trim(Rsship.Fields("vchno").Value) & "/" & MastSer.Vchtype2ShortName(Rsship.Fields("vchtype").Value)

                    Fldno = Fldno + 1
                    ' Parameter cells follow the same count as the headers, and stored codes are
                    ' shown as names through MasterParameterCode2Name. With a count outside 1 to 5
                    ' no cell is written and Fldno stays on the first quantity column.
                    If Rsmaster.Fields("numberofparameter").Value = 1 Then
                        [Throw](Fldno) = MastSer.MasterParameterCode2Name(Rsship.Fields("para1").Value)
                        Fldno = Fldno + 1
                    ElseIf Rsmaster.Fields("numberofparameter").Value = 2 Then
                        [Throw](Fldno) = MastSer.MasterParameterCode2Name(Rsship.Fields("para1").Value)
                        Fldno = Fldno + 1
                        [Throw](Fldno) = MastSer.MasterParameterCode2Name(Rsship.Fields("para2").Value)
                        Fldno = Fldno + 1
                    ElseIf Rsmaster.Fields("numberofparameter").Value = 3 Then
                        [Throw](Fldno) = MastSer.MasterParameterCode2Name(Rsship.Fields("para1").Value)
                        Fldno = Fldno + 1
                        [Throw](Fldno) = MastSer.MasterParameterCode2Name(Rsship.Fields("para2").Value)
                        Fldno = Fldno + 1
                        [Throw](Fldno) = MastSer.MasterParameterCode2Name(Rsship.Fields("para3").Value)
                        Fldno = Fldno + 1
                    ElseIf Rsmaster.Fields("numberofparameter").Value = 4 Then
                        [Throw](Fldno) = MastSer.MasterParameterCode2Name(Rsship.Fields("para1").Value)
                        Fldno = Fldno + 1
                        [Throw](Fldno) = MastSer.MasterParameterCode2Name(Rsship.Fields("para2").Value)
                        Fldno = Fldno + 1
                        [Throw](Fldno) = MastSer.MasterParameterCode2Name(Rsship.Fields("para3").Value)
                        Fldno = Fldno + 1
                        [Throw](Fldno) = MastSer.MasterParameterCode2Name(Rsship.Fields("para4").Value)
                        Fldno = Fldno + 1
                    ElseIf Rsmaster.Fields("numberofparameter").Value = 5 Then
                        [Throw](Fldno) = MastSer.MasterParameterCode2Name(Rsship.Fields("para1").Value)
                        Fldno = Fldno + 1
                        [Throw](Fldno) = MastSer.MasterParameterCode2Name(Rsship.Fields("para2").Value)
                        Fldno = Fldno + 1
                        [Throw](Fldno) = MastSer.MasterParameterCode2Name(Rsship.Fields("para3").Value)
                        Fldno = Fldno + 1
                        [Throw](Fldno) = MastSer.MasterParameterCode2Name(Rsship.Fields("para4").Value)
                        Fldno = Fldno + 1
                        [Throw](Fldno) = MastSer.MasterParameterCode2Name(Rsship.Fields("para5").Value)
                        Fldno = Fldno + 1
                    End If

                    ' Order lines (method 1) fill the order columns and blank the adjustment ones,
                    ' and adjustment lines (method 2) do the reverse, so every row has the same
                    ' number of cells. The quantities on a method 1 row are totals across all
                    ' matching vouchers, and its amount is the whole order amount amt.
                    If Rsship.Fields("method").Value = 1 Then
                        If ReportFilters.Item(6) = "All" Then
                            ' A null sum means no matching order line in the range: the cell is
                            ' blank and nothing is added to the footer.
                            If IsDBNull(Rsship.Fields("tmqty1").Value) Then
                                [Throw](Fldno) = ""
                                Fldno = Fldno + 1
                                Amt1 = Rsship.Fields("amt").Value
                            Else
                                [Throw](Fldno) = FormatNum(Rsship.Fields("tmqty1").Value, 2)
                                ' Footer totals are kept as formatted strings per column index. A
                                ' blank entry is first set to 0, then the value is added and the
                                ' sum formatted again, so a footer of 100 plus a tmqty1 of 50
                                ' becomes 150 to two decimals.
                                If Len(Trim(Throw_Total_Footer(Fldno))) = 0 Then
                                    Throw_Total_Footer(Fldno) = 0
                                End If
                                Throw_Total_Footer(Fldno) = FormatNum(CDbl(Throw_Total_Footer(Fldno)) + (CDbl(Rsship.Fields("tmqty1").Value)), 2)
                                Fldno = Fldno + 1
                                Amt1 = Rsship.Fields("amt").Value
                            End If


                            ' Alternate and sub totals leave Amt1 alone; the amount follows the
                            ' main quantity only.
                            If IsDBNull(Rsship.Fields("taqty1").Value) Then
                                [Throw](Fldno) = ""
                                Fldno = Fldno + 1
                            Else
                                [Throw](Fldno) = FormatNum(Rsship.Fields("taqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(Fldno))) = 0 Then
                                    Throw_Total_Footer(Fldno) = 0
                                End If
                                Throw_Total_Footer(Fldno) = FormatNum(CDbl(Throw_Total_Footer(Fldno)) + (CDbl(Rsship.Fields("taqty1").Value)), 2)
                                Fldno = Fldno + 1
                            End If

                            If IsDBNull(Rsship.Fields("tsqty1").Value) Then
                                [Throw](Fldno) = ""
                                Fldno = Fldno + 1
                            Else
                                [Throw](Fldno) = FormatNum(Rsship.Fields("tsqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(Fldno))) = 0 Then
                                    Throw_Total_Footer(Fldno) = 0
                                End If
                                Throw_Total_Footer(Fldno) = FormatNum(CDbl(Throw_Total_Footer(Fldno)) + (CDbl(Rsship.Fields("tsqty1").Value)), 2)
                                Fldno = Fldno + 1
                            End If
                        Else
                            ' Single-unit case: one order cell from tqty1, with the same null and
                            ' footer handling as the main quantity above.
                            If IsDBNull(Rsship.Fields("tqty1").Value) Then
                                [Throw](Fldno) = ""
                                Fldno = Fldno + 1
                                Amt1 = Rsship.Fields("amt").Value
                            Else
                                [Throw](Fldno) = FormatNum(Rsship.Fields("tqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(Fldno))) = 0 Then
                                    Throw_Total_Footer(Fldno) = 0
                                End If
                                Throw_Total_Footer(Fldno) = FormatNum(CDbl(Throw_Total_Footer(Fldno)) + (CDbl(Rsship.Fields("tqty1").Value)), 2)
                                Fldno = Fldno + 1
                                Amt1 = Rsship.Fields("amt").Value
                            End If
                        End If
                    Else
                        ' Not an order line, so blanks keep the order columns in place: three for
                        ' All and one otherwise.
                        If ReportFilters.Item(6) = "All" Then
                            [Throw](Fldno) = ""
                            Fldno = Fldno + 1
                            [Throw](Fldno) = ""
                            Fldno = Fldno + 1
                            [Throw](Fldno) = ""
                            Fldno = Fldno + 1
                        Else
                            [Throw](Fldno) = ""
                            Fldno = Fldno + 1
                        End If
                    End If

                    ' Adjustment rows show this voucher's quantity with the sign flipped, so a
                    ' stored -20 shows as 20, and the footer adds the flipped value.
                    If Rsship.Fields("method").Value = 2 Then
                        If ReportFilters.Item(6) = "All" Then
                            If IsDBNull(Rsship.Fields("mqty1").Value) Then
                                [Throw](Fldno) = ""
                                Fldno = Fldno + 1
                                ' When mqty1 is DBNull, Amt1 becomes the rate per unit
                                ' (amt/tmqty1), not rate times quantity. This line needs tmqty1
                                ' to be non-null and non-zero, the one below non-zero.
                                Amt1 = Rsship.Fields("amt").Value / Rsship.Fields("tmqty1").Value
                            Else
                                [Throw](Fldno) = FormatNum(Rsship.Fields("mqty1").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(Fldno))) = 0 Then
                                    Throw_Total_Footer(Fldno) = 0
                                End If
                                Throw_Total_Footer(Fldno) = FormatNum(CDbl(Throw_Total_Footer(Fldno)) + (CDbl(Rsship.Fields("mqty1").Value * -1)), 2)
                                Fldno = Fldno + 1
                                ' Amount for an adjustment is the rate times the quantity.
                                ' Example: amt 5000, tmqty1 100, mqty1 -20 gives 5000/100*-20 =
                                ' -1000, shown as 1000. With no order line in the range (tmqty1 null)
                                ' the amount is 0.
                                If IsDBNull(Rsship.Fields("tmqty1").Value) Then Amt1 = 0 Else Amt1 = (Rsship.Fields("amt").Value / Rsship.Fields("tmqty1").Value) * Rsship.Fields("mqty1").Value
                            End If

                            ' Alternate and sub adjustments use the same sign flip and leave Amt1
                            ' alone.
                            If IsDBNull(Rsship.Fields("aqty1").Value) Then
                                [Throw](Fldno) = ""
                                Fldno = Fldno + 1
                            Else
                                [Throw](Fldno) = FormatNum(Rsship.Fields("aqty1").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(Fldno))) = 0 Then
                                    Throw_Total_Footer(Fldno) = 0
                                End If
                                Throw_Total_Footer(Fldno) = FormatNum(CDbl(Throw_Total_Footer(Fldno)) + (CDbl(Rsship.Fields("aqty1").Value * -1)), 2)
                                Fldno = Fldno + 1
                            End If

                            If IsDBNull(Rsship.Fields("sqty1").Value) Then
                                [Throw](Fldno) = ""
                                Fldno = Fldno + 1
                            Else
                                [Throw](Fldno) = FormatNum(Rsship.Fields("sqty1").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(Fldno))) = 0 Then
                                    Throw_Total_Footer(Fldno) = 0
                                End If
                                Throw_Total_Footer(Fldno) = FormatNum(CDbl(Throw_Total_Footer(Fldno)) + (CDbl(Rsship.Fields("sqty1").Value * -1)), 2)
                                Fldno = Fldno + 1
                            End If
                        Else
                            ' Single-unit adjustment: qty1 and tqty1 play the parts that mqty1 and
                            ' tmqty1 play in the three-unit case.
                            If IsDBNull(Rsship.Fields("qty1").Value) Then
                                [Throw](Fldno) = ""
                                Fldno = Fldno + 1
                                ' Counterpart of the rate-per-unit case above, with tqty1 as the
                                ' divisor.
                                Amt1 = Rsship.Fields("amt").Value / Rsship.Fields("tqty1").Value
                            Else
                                [Throw](Fldno) = FormatNum(Rsship.Fields("qty1").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(Fldno))) = 0 Then
                                    Throw_Total_Footer(Fldno) = 0
                                End If
                                Throw_Total_Footer(Fldno) = FormatNum(CDbl(Throw_Total_Footer(Fldno)) + (CDbl(Rsship.Fields("qty1").Value * -1)), 2)
                                Fldno = Fldno + 1
                                ' With no order line in the range (tqty1 null) the amount is 0.
                                If IsDBNull(Rsship.Fields("tqty1").Value) Then Amt1 = 0 Else Amt1 = (Rsship.Fields("amt").Value / Rsship.Fields("tqty1").Value) * Rsship.Fields("qty1").Value
                            End If
                        End If
                    Else
                        ' Not an adjustment line, so blank adjustment cells keep the Amount and
                        ' Remarks cells under their own headings.
                        If ReportFilters.Item(6) = "All" Then
                            [Throw](Fldno) = ""
                            Fldno = Fldno + 1
                            [Throw](Fldno) = ""
                            Fldno = Fldno + 1
                            [Throw](Fldno) = ""
                            Fldno = Fldno + 1
                        Else
                            [Throw](Fldno) = ""
                            Fldno = Fldno + 1
                        End If
                    End If

                    ' The Amount cell shows the absolute value of Amt1, and the footer adds that
                    ' absolute value. For example, Amt1 -250 shows 250 and adds 250 to the column
                    ' total.
                    If ReportFilters.Item(7) = "Y" Then
                        If Amt1 < 0 Then
                            [Throw](Fldno) = FormatNum(Amt1 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(Fldno))) = 0 Then
                                Throw_Total_Footer(Fldno) = 0
                            End If
                            Throw_Total_Footer(Fldno) = FormatNum(CDbl(Throw_Total_Footer(Fldno)) + (CDbl(Amt1 * -1)), 2)
                            Fldno = Fldno + 1
                        Else
                            [Throw](Fldno) = FormatNum(Amt1, 2)
                            If Len(Trim(Throw_Total_Footer(Fldno))) = 0 Then
                                Throw_Total_Footer(Fldno) = 0
                            End If
                            Throw_Total_Footer(Fldno) = FormatNum(CDbl(Throw_Total_Footer(Fldno)) + (CDbl(Amt1)), 2)
                            Fldno = Fldno + 1
                        End If
                    End If

                    ' The Remarks cell is always empty; afterwards Fldno is one past the last
                    ' column.
                    [Throw](Fldno) = ""
                    Fldno = Fldno + 1
                    ' ListViewItem takes the whole 41-slot array: the first string becomes the
                    ' item text and the rest become subitems, and slots beyond the last column
                    ' have no heading.
                    Titm = New ListViewItem([Throw])
                    ' The Tag joins voucher code, series and voucher type with semicolons and a
                    ' trailing one. For example, voucher 1021, series 3 and type 17 give
                    ' "1021;3;17;".
                    Titm.Tag = Rsship.Fields("vchcode").Value & ";" & Rsship.Fields("series").Value & ";" & Rsship.Fields("vchtype").Value & ";"
                    MastList.Items.Add(Titm)

                    Rsship.MoveNext()

                Loop

                ' The next config row is taken only after every detail row for this one has been
                ' listed.
                Rsmaster.MoveNext()
            Loop

        End If

' Reached at the normal end, after an abort and from the refresh branch, so the list style and the
' flags are set on every path out.
FlowNext:
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        ' DoEvents lets the form handle pending messages so the hidden bar and the finished list
        ' show at once.
        Application.DoEvents()
    End Sub

End Class
