' Builds the "Party With Invalid GSTIN" report in the supplied ListView. It first collects a group
' tree level by level from two root group codes, then loads the parties under any of those groups
' whose v11 is 22. Each party's GSTIN is checked with GSTVAL against its state name and state
' code. Only parties whose check returns text are listed, with that text shown as the reason. The
' global abort flag stops the load early, and the shared flags are reset at the end.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports System.Drawing.Printing

Partial Public Class MixReport

    '------------------------------------ Party with Invalid GSTIN  ----------------------------------------------

    Public Sub LoadPartyInvalidGstin(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim i As Long

        Dim MstRec As ADODB.Recordset

        ' One slot per ListView column. Only indexes 0 to 4 are used, since the report has five
        ' columns.
        Dim DispText(6) As String
        Dim L As ListViewItem

        Dim FirstSearchList As String
        Dim masterrecsearch As ADODB.Recordset
        Dim mastersearchcnt As Integer

        ' When Refresh is checked and a load has already run, this call only raises the abort flag
        ' and hides the progress bar instead of loading again.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Marks the report as loaded, so the next call with Refresh checked takes the abort
            ' branch above.
            ReportReload = True

            LableHading.Text = "Party With Invalid GSTIN"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            LoadHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            'Add columns to the ListView. These are the columns that will be used.
            MastList.Columns.Add("Sr No.", 60, HorizontalAlignment.Left)
            MastList.Columns.Add("Party Name", 350, HorizontalAlignment.Left)
            MastList.Columns.Add("State", 150, HorizontalAlignment.Center)
            MastList.Columns.Add("GSTIN", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Reason for Invalid GSTIN", 400, HorizontalAlignment.Left)

            SetMastFormat("PartyInvalidGstin", MastList)
            MastList.View = System.Windows.Forms.View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' Holds every group code found so far, starting from the two roots that seed the
            ' search.
            FirstSearchList = "116,117"

            Dim sndsearch As String = "116,117"

            ' Runs 21 passes, so groups nested more than 21 levels below the roots are not
            ' collected.
            For mastersearchcnt = 0 To 20
                masterrecsearch = New ADODB.Recordset
                masterrecsearch = QueryExecutor.RunSqlQueryReturn("select code from master1 where mastertype=1 and parentgrp in (" & sndsearch & ")", 1)
                ' Each pass's query uses only the previous level's codes. "-1" seeds the next
                ' list, so an empty level makes the remaining passes match nothing.
                sndsearch = "-1"

                If masterrecsearch.RecordCount > 0 Then
                    Do While masterrecsearch.EOF = False

                        FirstSearchList = FirstSearchList & "," & masterrecsearch.Fields("code").Value
                        sndsearch = sndsearch & "," & masterrecsearch.Fields("code").Value
                        masterrecsearch.MoveNext()
                    Loop
                End If
            Next

            Dim SqlStr As String


            ' The subquery fetches v2 of the master whose code is the party's v10. It is passed to
            ' GSTVAL as the state code, next to the state name.
            SqlStr = "select code,name,v11,v10,t10,(select m.v2 from master1 as m where m.code=master1.v10) as statecode from master1 where mastertype=2 and parentgrp in (" & FirstSearchList & ") and v11=22 order by name"

            SqlStr = SqlStr & " "

            MstRec = New ADODB.Recordset
            MstRec = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
            Dim RecStart As Integer

            i = 1
            RecStart = 1

            If MstRec.RecordCount > 0 Then

                Do While MstRec.EOF = False

                    ' Another call to this routine can set reportAbort, and DoEvents elsewhere
                    ' lets that happen during the loop.
                    If AppGlobals.reportAbort = True Then Exit Do

                    ' The value is taken before i is incremented. With 200 rows, the first row
                    ' gives CInt(0.5) = 0 and the last gives 100.
                    PrgressBar.Value = CInt((i / MstRec.RecordCount) * 100)
                    i = i + 1
                    DispText(0) = ""
                    DispText(1) = ""
                    DispText(2) = ""
                    DispText(3) = ""
                    DispText(4) = ""

                    ' A result longer than two characters counts as invalid. RecStart numbers only
                    ' the rows that are listed, so serial numbers stay consecutive after parties
                    ' are skipped.
                    If Len(GSTVAL(CStr(MstRec.Fields("t10").Value), MasterData.MasterCode2Name(MstRec.Fields("v10").Value), Val(MstRec.Fields("statecode").Value))) > 2 Then

                        DispText(0) = RecStart
                        DispText(1) = MstRec.Fields("name").Value
                        DispText(2) = MasterData.MasterCode2Name(MstRec.Fields("v10").Value)
                        DispText(3) = MstRec.Fields("t10").Value
                        DispText(4) = GSTVAL(CStr(MstRec.Fields("t10").Value), MasterData.MasterCode2Name(MstRec.Fields("v10").Value), Val(MstRec.Fields("statecode").Value))

                        L = New ListViewItem(DispText)
                        ' The tag holds the party code followed by ";".
                        L.Tag = MstRec.Fields("code").Value & ";"
                        MastList.Items.Add(L)
                        RecStart = RecStart + 1

                    End If

                    MstRec.MoveNext()
                Loop
            End If
        End If

        ' Runs on both branches, so the flags are reset and the progress bar is hidden whether the
        ' load finished, was aborted or was skipped.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()

    End Sub


End Class
