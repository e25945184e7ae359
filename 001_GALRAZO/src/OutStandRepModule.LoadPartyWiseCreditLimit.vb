' Builds the party-wise credit limit report in a ListView. It resets the list, columns and header
' labels, writes header text for the account filter and the as-on date, then runs one query over
' master1. For each account the query also sums tran2.v8 up to that date. Each returned account
' can become a row showing its allowed limit, utilized balance and their sum. ReportFilters(0) to
' ReportFilters(4) drive the filter mode, the group or account or category name, the date and an
' over-limit-only switch, while AppGlobals.reportAbort is polled to stop early.
Imports VB = Microsoft.VisualBasic
Imports Microsoft.Office.Interop
Imports System.Math
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports Microsoft.Win32
Imports System.Runtime.InteropServices.Marshal
Imports System
Partial Public Class OutStandRepModule

#Region "Credit Limit"

    Sub LoadPartyWiseCreditLimit(ByRef LableHading As Windows.Forms.Label, ByRef Lable11 As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster As String(), ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim cnt As Long
        ' With Refresh checked and ReportReload already True, the call only sets the abort flags,
        ' hides the progress bar and returns without rebuilding. Otherwise ReportReload becomes
        ' True, so the next such call takes this exit.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If
        ReportReload = True
        Dim LI As Windows.Forms.ListViewItem
        LableHading.Text = "Party Wise Credit Limit"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        SetTableHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        MastList.Columns.Add("Party Name", 330, Windows.Forms.HorizontalAlignment.Left)
        MastList.Columns.Add("Allowed Credit Limit", 200, Windows.Forms.HorizontalAlignment.Right)
        MastList.Columns.Add("Utilized Balance", 200, Windows.Forms.HorizontalAlignment.Right)
        MastList.Columns.Add("Available/Over due Balance", 220, Windows.Forms.HorizontalAlignment.Right)

        ' Only slots 0 to 3 are written for each row, and they are cleared at the start of every
        ' iteration.
        Dim DSP(8) As String
        SetColumnHide("PartyWiseCreditLimit", MastList)

        MastList.View = Windows.Forms.View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Any mode other than these five leaves Lbl_Header4 as SetTableHeaderFooter set it.
        If ReportFilters(0) = "ALL" Then
            Lbl_Header4.Text = "AccountName : All Accounts "
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header4.Text = "AccountGroup : " & ReportFilters(1)
        ElseIf ReportFilters(0) = "ONE" Then
            Lbl_Header4.Text = "AccountName  : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "SELECTED" Then
            Lbl_Header4.Text = "AccountName : Selected Accounts "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            Lbl_Header4.Text = "AccountCategory  : " & ReportFilters(2)
        End If


        ' ReportFilters(3) must convert with CDate here and again in the query, or the call throws
        ' before any row is loaded.
        If AppGlobals.Comp_CompanyDateType = Comp_CompanyDateType_Roman Then
            Lbl_Header5.Text = "Report As On : " & DateToRoman(CDate(ReportFilters(3)))
        Else
            Lbl_Header5.Text = "Report As On : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
        End If

        Dim sSql As String
        ' tamt is the sum of tran2.v8 for the account dated on or before the report date; SQL SUM
        ' gives NULL when no such rows exist, which the loop handles. Every branch below also
        ' requires b11 = -1.
        sSql = "select code,name,b11,v24,v12,"
        sSql = sSql & " (select sum(v8) from tran2 where mastercode1=master1.code "
        sSql = sSql & " and dated <= " & FormatedCurrentStringDate(CDate(ReportFilters(3)), 0, False)
        sSql = sSql & " ) as tamt from master1 "
        If ReportFilters(0) = "ONE" Then
            sSql = sSql & " where b11=-1 and code= " & MasterData.MasterName2Code(ReportFilters(2), 2, 0)
        ElseIf ReportFilters(0) = "GROUP" Then
            Dim TmpStr As String
            TmpStr = FormTempleSQLString(ReportFilters(1), False)
            ' The text -1 is appended directly after TmpStr to close the parentgrp IN list.
            sSql = sSql & " where b11=-1 and code in (select code from master1 where parentgrp in (" & TmpStr & "-1))"
        ElseIf ReportFilters(0) = "SELECTED" Then
            sSql = sSql & " where b11=-1 and code in (" & AppGlobals.TempSelectedAccount & ")"
        ElseIf ReportFilters(0) = "CATEGORY" Then
            sSql = sSql & " where b11=-1 and code in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters(2), 101, 0) & ")"
        Else
            sSql = sSql & " where b11=-1 and " & "mastertype=2 "
        End If

        sSql = sSql & " order by name"


        Dim RSMast As New ADODB.Recordset
        RSMast = QueryExecutor.RunSqlQueryReturn(sSql, 1)
        cnt = 1

        ' The count check keeps the progress division on the next lines from dividing by zero.
        If RSMast.RecordCount > 0 Then

            Do While RSMast.EOF = False
                ' An abort exits here without hiding the progress bar, resetting the flags or
                ' refreshing the UI.
                If AppGlobals.reportAbort = True Then RSMast.Close() : Exit Sub
                ' With 4 records the bar reads 25 on the first row and 100 on the last.
                PrgressBar.Value = CInt(cnt / RSMast.RecordCount * 100) : cnt = cnt + 1
                DSP(0) = "" : DSP(1) = "" : DSP(2) = "" : DSP(3) = ""

                Dim talldt As Double
                ' Example: v12 = 1000 and tamt = -3000 give talldt = -2000; with v24 = 1500,
                ' losvat = -500, so the row is red. A NULL tamt counts as zero.
                If Not IsDBNull(RSMast.Fields("tamt").Value) Then
                    talldt = RSMast.Fields("v12").Value + RSMast.Fields("tamt").Value
                Else
                    talldt = RSMast.Fields("v12").Value + 0
                End If
                Dim losvat As Double = RSMast.Fields("v24").Value + talldt
                ' When ReportFilters(4) is Y, only accounts with a negative losvat are listed,
                ' always in red.
                If ReportFilters(4) = "Y" Then
                    If losvat < 0 Then
                        DSP(0) = RSMast.Fields("name").Value
                        DSP(1) = FormatAmount(RSMast.Fields("v24").Value, 2)
                        DSP(2) = FormatCurr(talldt, Lable11)
                        DSP(3) = FormatAmount(losvat, 2)
                        LI = New Windows.Forms.ListViewItem(DSP)
                        ' The semicolon-delimited tag holds a report code, the account name, the
                        ' books-from value, the as-on date and fixed option fields. It is built
                        ' identically in both branches.
                        LI.Tag = "Rep5026;" & RSMast.Fields("name").Value & ";" & AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters(3) & ";"
                        LI.Tag = LI.Tag & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"
                        LI.ForeColor = Drawing.Color.Red
                        MastList.Items.Add(LI)
                    End If
                Else
                    DSP(0) = RSMast.Fields("name").Value
                    DSP(1) = FormatAmount(RSMast.Fields("v24").Value, 2)
                    DSP(2) = FormatCurr(talldt, Lable11)
                    DSP(3) = FormatAmount(losvat, 2)
                    If losvat < 0 Then
                        DSP(3) = FormatAmount(losvat, 2)
                    End If
                    LI = New Windows.Forms.ListViewItem(DSP)
                    LI.Tag = "Rep5026;" & RSMast.Fields("name").Value & ";" & AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters(3) & ";"
                    LI.Tag = LI.Tag & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"
                    ' Rows whose losvat is below zero are red and all others black.
                    If losvat < 0 Then
                        LI.ForeColor = Drawing.Color.Red
                    Else
                        LI.ForeColor = Drawing.Color.Black
                    End If
                    MastList.Items.Add(LI)
                End If
                RSMast.MoveNext()
            Loop

        End If
        ' Reached after a full pass or when no records matched. The flags set next mark the report
        ' finished, matching the early-exit path.
        RSMast.Close()
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()

    End Sub

#End Region

  End Class
