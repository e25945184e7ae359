' Builds "Common Mistake" reports for the MixReport form by filling a caller-supplied ListView
' with one row for each problem found in account, item, unit and state masters. Every Sub follows
' the same sequence: a reload guard, clearing the list, calling funcHideCol, adding three columns
' and then funcReportTemplateColumns, running one query through QueryExecutor.RunSqlQueryReturn,
' and walking the recordset while updating the progress bar. The Subs share
' ReportState.reportAbort and ReportState.tmpentercnt, and each Sub sets both to True when it
' finishes. Each row's Tag carries a key that identifies the master record behind the mistake.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Drawing.Printing
Imports System.Runtime.CompilerServices

Partial Public Class MixReport

    ''' <summary>
    ''' Reads account masters (mastertype 2) whose parent group is in the groups returned for 116 or
    ''' 117 and runs GSTIN checks on them. The checks run only when the account's v11 state code is
    ''' one of 1, 2, 3, 22, 23, 24 or 26. One account can add several rows, one for each failed
    ''' check, and SRNo numbers every row added, not every account.
    ''' </summary>
    Public Sub LoadAccountCommonMistake(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String _
, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label _
, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' One-based position of the current record, used only to work out the progress percentage.
        Dim intcount As Long

        ' When the refresh box is ticked and a load has already happened, the Sub returns without
        ' rebuilding, so the existing list stays as it is. It still sets the same end flags and
        ' hides the progress bar, just as a full run does.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Written back to the caller through ByRef, so the next call returns early at the guard
        ' above while the refresh box stays ticked.
        ReportReload = True

        LableHading.Text = "Common Mistake"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' The extra header and footer labels and the footer totals array are handed over before
        ' any column is built.
        funcHideCol(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        MastList.Columns.Add("Sr No.", 60, HorizontalAlignment.Left)
        MastList.Columns.Add("Account Name", 450, HorizontalAlignment.Left)
        MastList.Columns.Add("Description", 600, HorizontalAlignment.Left)

        ' Seven slots are allocated, but only indexes 0 to 2 are filled, one for each of the three
        ' columns added above.
        Dim strCol(6) As String
        ' Runs after the three default columns exist, so it receives a list that already has them,
        ' under this report's key.
        funcReportTemplateColumns("AccountCommonMistake", MastList)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Dim ListItm As ListViewItem
        Dim DebtorGroups As String = funcMasterGroup(116)
        Dim CreditorGroups As String = funcMasterGroup(117)
        ' The group strings go straight into IN (...), so the trailing -1 keeps the list valid
        ' even when both are empty, which gives "in (-1)".
        Dim QueryCondition As String = DebtorGroups & CreditorGroups & "-1"
        Dim strQuery As String = "select code,name,mastertype,t50,t10,v10 , v11 "
        ' Looks up the state master (mastertype 56) whose code is the account's v10 and formats
        ' its v2 as two digits. For example, 7 becomes "07", which is then compared with the first
        ' two GSTIN characters.
        strQuery = strQuery & " ,(select Format(v2, '00') from master1 as m1 where m1.mastertype=56 and m1.code=master1.v10) as scode2"
        strQuery = strQuery & " from master1 where parentgrp in (" & QueryCondition & ") and mastertype=2 order by name "
        Dim objrs As New ADODB.Recordset
        objrs = QueryExecutor.RunSqlQueryReturn(strQuery, 1)
        intcount = 1
        Dim SRNo As Integer = 1
        Dim State_Code As Integer = 0
        Dim GST_NO As String = ""
        Dim sReportStateCode As String = ""
        ' RecordCount is also the divisor for the progress value, so the loop runs only when it is
        ' positive.
        If objrs.RecordCount > 0 Then
            Do Until objrs.EOF
                ' This reads as (reportAbort = True) = False, so the loop carries on only while
                ' reportAbort is False. Because each Sub sets reportAbort to True when it ends, a
                ' caller must reset it to False before the next load, or the loop stops at its
                ' first record.
                If ReportState.reportAbort = True = False Then
                Else
                    Exit Do
                End If
                ' For example, the 3rd of 12 records gives 3 / 12 * 100 = 25, and the last record
                ' gives 100. A fraction such as 33.33 is converted to the integer Value.
                PrgressBar.Value = ((intcount / objrs.RecordCount) * 100)
                intcount = intcount + 1
                ' Reset for each record so that a null field does not keep the previous account's
                ' value.
                GST_NO = ""
                sReportStateCode = ""
                State_Code = 0
                If Not IsDBNull(objrs.Fields("t10").Value) Then
                    GST_NO = objrs.Fields("t10").Value
                End If
                If Not IsDBNull(objrs.Fields("scode2").Value) Then
                    sReportStateCode = objrs.Fields("scode2").Value
                End If
                If Not IsDBNull(objrs.Fields("v11").Value) Then
                    State_Code = objrs.Fields("v11").Value
                End If
                ' Any other state code, including 0 when v11 is null, skips every GSTIN check, so
                ' that account adds no rows.
                If State_Code = 22 Or State_Code = 23 Or State_Code = 24 Or State_Code = 26 Or State_Code = 1 Or State_Code = 2 Or State_Code = 3 Then
                    'Check  GSTIN  Common Mistakes
                    If Len(Trim(GST_NO)) = 0 Then
                        ' Reached when the trimmed GSTIN is empty. The three length checks are
                        ' mutually exclusive, so at most one of them reports a row.
                        strCol(0) = ""
                        strCol(1) = ""
                        strCol(2) = ""
                        strCol(0) = SRNo
                        strCol(1) = objrs.Fields("name").Value
                        strCol(2) = "GSTIN is not defined"
                        ListItm = New ListViewItem(strCol)
                        ListItm.Tag = "Master;" & objrs.Fields("code").Value & ";"
                        MastList.Items.Add(ListItm)
                        SRNo = SRNo + 1
                    End If
                    ' A GSTIN that is too long is still compared with the state code further down,
                    ' because that check only needs more than 5 characters.
                    If Len(Trim(GST_NO)) > 15 Then
                        strCol(0) = ""
                        strCol(1) = ""
                        strCol(2) = ""
                        strCol(0) = SRNo
                        strCol(1) = objrs.Fields("name").Value
                        strCol(2) = "GSTIN length is greater than 15"
                        ListItm = New ListViewItem(strCol)
                        ListItm.Tag = "Master;" & objrs.Fields("code").Value & ";"
                        MastList.Items.Add(ListItm)
                        SRNo = SRNo + 1
                    End If
                    ' The non-zero test keeps an empty GSTIN out of this branch, since an empty
                    ' one was already reported as not defined.
                    If Len(Trim(GST_NO)) < 15 And Len(Trim(GST_NO)) <> 0 Then
                        strCol(0) = ""
                        strCol(1) = ""
                        strCol(2) = ""
                        strCol(0) = SRNo
                        strCol(1) = objrs.Fields("name").Value
                        strCol(2) = "GSTIN length is less than 15"
                        ListItm = New ListViewItem(strCol)
                        ListItm.Tag = "Master;" & objrs.Fields("code").Value & ";"
                        MastList.Items.Add(ListItm)
                        SRNo = SRNo + 1
                    End If
                    'third to Seventh should be Alphabitic 
                    If Len(Trim(GST_NO)) = 15 Then
                        ' Positions are read from GST_NO as stored, while the length tests use the
                        ' trimmed value. The loop stops at the first digit among characters 3 to
                        ' 7, so "22A1CDE..." is flagged at position 4 and gets one row.
                        Dim Checkinfourth_Seven As Boolean = False
                        For Each ch1 As Char In Mid(GST_NO, 3, 5)
                            If IsNumeric(ch1) Then
                                Checkinfourth_Seven = True
                                Exit For
                            End If
                        Next
                        If Checkinfourth_Seven = True Then
                            strCol(0) = ""
                            strCol(1) = ""
                            strCol(2) = ""
                            strCol(0) = SRNo
                            strCol(1) = objrs.Fields("name").Value
                            strCol(2) = "GSTIN-3rd to 7th characters should be alphabetic."
                            ListItm = New ListViewItem(strCol)
                            ListItm.Tag = "Master;" & objrs.Fields("code").Value & ";"
                            MastList.Items.Add(ListItm)
                            SRNo = SRNo + 1
                        End If
                    End If
                    If Len(Trim(GST_NO)) = 15 Then

                        ' Characters 8 to 11 must all be digits, and the first non-digit flags the
                        ' record. For example, "22ABCDE12X4..." is flagged at position 10.
                        Dim CheckinEig_Eleven As Boolean = False
                        For Each ch1 As Char In Mid(GST_NO, 8, 4)
                            If Not IsNumeric(ch1) Then
                                CheckinEig_Eleven = True
                                Exit For
                            End If
                        Next
                        If CheckinEig_Eleven = True Then
                            strCol(0) = ""
                            strCol(1) = ""
                            strCol(2) = ""
                            strCol(0) = SRNo
                            strCol(1) = objrs.Fields("name").Value
                            strCol(2) = "GSTIN-8th to 11th characters should be Numeric."
                            ListItm = New ListViewItem(strCol)
                            ListItm.Tag = "Master;" & objrs.Fields("code").Value & ";"
                            MastList.Items.Add(ListItm)
                            SRNo = SRNo + 1
                        End If
                    End If
                    If Len(Trim(GST_NO)) = 15 Then

                        ' Only a digit at position 12 is reported. Any letter or symbol passes
                        ' this check.
                        If IsNumeric(Mid(GST_NO, 12, 1)) Then
                            strCol(0) = ""
                            strCol(1) = ""
                            strCol(2) = ""
                            strCol(0) = SRNo
                            strCol(1) = objrs.Fields("name").Value
                            strCol(2) = "GSTIN-12th characters should be alphabetic."
                            ListItm = New ListViewItem(strCol)
                            ListItm.Tag = "Master;" & objrs.Fields("code").Value & ";"
                            MastList.Items.Add(ListItm)
                            SRNo = SRNo + 1
                        End If
                    End If
                    If Len(Trim(GST_NO)) = 15 Then
                        ' Same single-character test as above, applied to position 14.
                        If IsNumeric(Mid(GST_NO, 14, 1)) Then
                            strCol(0) = ""
                            strCol(1) = ""
                            strCol(2) = ""
                            strCol(0) = SRNo
                            strCol(1) = objrs.Fields("name").Value
                            strCol(2) = "GSTIN-14th characters should be alphabetic."
                            ListItm = New ListViewItem(strCol)
                            ListItm.Tag = "Master;" & objrs.Fields("code").Value & ";"
                            MastList.Items.Add(ListItm)
                            SRNo = SRNo + 1
                        End If
                    End If
                    ' Runs for any trimmed length over 5, not only for exactly 15. When the state
                    ' lookup returns null, sReportStateCode stays empty and never equals two
                    ' characters, so a mismatch is always reported. A GSTIN starting "27" for a
                    ' state whose v2 is 27 passes.
                    If Len(Trim(GST_NO)) > 5 Then
                        If (Mid(GST_NO, 1, 2) <> sReportStateCode) Then
                            strCol(0) = ""
                            strCol(1) = ""
                            strCol(2) = ""
                            strCol(0) = SRNo
                            strCol(1) = objrs.Fields("name").Value
                            strCol(2) = "State is not Match With GSTIN"
                            ListItm = New ListViewItem(strCol)
                            ListItm.Tag = "Master;" & objrs.Fields("code").Value & ";"
                            MastList.Items.Add(ListItm)
                            SRNo = SRNo + 1
                        End If
                    End If

                End If
                ' Reached for every record, even one that adds no row, so the loop always
                ' advances.
                objrs.MoveNext()
            Loop
        End If
        ' Both flags end as True after a full or aborted run. Hiding the progress bar and calling
        ' DoEvents lets the form repaint before control returns.
        ReportState.tmpentercnt = True
        ReportState.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Reads item masters (mastertype 6) that have an empty t5, a t5 containing any character other
    ''' than a letter or a dot, or a v40 of 403. The descpti subquery fetches the hsncodedesc
    ''' description that matches both the item's t5 and its unit v1. Each item adds at most one row.
    ''' </summary>
    Public Sub LoadItemCommonMistake(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String _
, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label _
, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim intcount As Long

        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ReportReload = True

        LableHading.Text = "Common Mistake"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        funcHideCol(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        MastList.Columns.Add("Sr No.", 60, HorizontalAlignment.Left)
        MastList.Columns.Add("Item Name", 450, HorizontalAlignment.Left)
        MastList.Columns.Add("Description", 600, HorizontalAlignment.Left)

        Dim strCol(6) As String
        funcReportTemplateColumns("ItemCommonMistake", MastList)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Dim ListItm As ListViewItem

        ' In SQL Server LIKE, '%[^a-zA-Z.]%' matches any t5 that has a digit or another non-letter
        ' character. So a numeric code such as 8471 is selected, and its description is checked
        ' below.
        Dim strQuery As String = "select code,name,t5,v1,v40,(select description from hsncodedesc where hsncode=master1.t5 and unit=master1.v1) as descpti " _
        & " from master1 where mastertype=6 and (t5='' or t5 like '%[^a-zA-Z.]%' or v40=403) order by name"
        Dim objrs As New ADODB.Recordset
        objrs = QueryExecutor.RunSqlQueryReturn(strQuery, 1)
        intcount = 1
        Dim SRNo As Integer = 1
        If objrs.RecordCount > 0 Then
            Do Until objrs.EOF
                If ReportState.reportAbort = True = False Then
                Else
                    Exit Do
                End If
                PrgressBar.Value = ((intcount / objrs.RecordCount) * 100)
                intcount = intcount + 1
                ' Cleared for each record because only some records write a row, and strCol is
                ' shared across the loop.
                strCol(0) = ""
                strCol(1) = ""
                strCol(2) = ""
                Dim HSNS_ As String = ""
                Dim HSNDescrip As String = ""
                If Not IsDBNull(objrs.Fields("t5").Value) Then
                    HSNS_ = objrs.Fields("t5").Value
                End If
                If Not IsDBNull(objrs.Fields("descpti").Value) Then
                    HSNDescrip = objrs.Fields("descpti").Value
                End If

                ' The tax category test comes first, so an item with v40 = 403 gets only this row,
                ' and its HSN/SAC fields are not checked.
                If objrs.Fields("v40").Value = 403 Then

                    strCol(0) = SRNo
                    strCol(1) = objrs.Fields("name").Value
                    strCol(2) = "Tax Category not proper"
                    ListItm = New ListViewItem(strCol)
                    ListItm.Tag = "Master;" & objrs.Fields("code").Value & ";"
                    MastList.Items.Add(ListItm)
                    SRNo = SRNo + 1

                Else
                    ' A non-empty t5 is reported only when no matching description row was found
                    ' for that code and unit pair.
                    If Len(HSNS_) > 0 Then
                        If Len(HSNDescrip) = 0 Then
                            strCol(0) = SRNo
                            strCol(1) = objrs.Fields("name").Value
                            strCol(2) = "HSN/SAC Description is not specified"
                            ListItm = New ListViewItem(strCol)
                            ' This tag starts with "Discription" instead of "Master", which sets
                            ' the missing-description row apart from every other row in these
                            ' reports.
                            ListItm.Tag = "Discription;" & objrs.Fields("code").Value & ";"
                            MastList.Items.Add(ListItm)
                            SRNo = SRNo + 1
                        End If

                    Else
                        ' Reached when t5 is null or empty, which the query selects through t5 =
                        ' ''.
                        strCol(0) = SRNo
                        strCol(1) = objrs.Fields("name").Value
                        strCol(2) = "HSN/SAC is not specified"
                        ListItm = New ListViewItem(strCol)
                        ListItm.Tag = "Master;" & objrs.Fields("code").Value & ";"
                        MastList.Items.Add(ListItm)
                        SRNo = SRNo + 1

                    End If
                End If
                objrs.MoveNext()
            Loop
        End If
        ReportState.tmpentercnt = True
        ReportState.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Lists every unit master (mastertype 8) whose t1 is an empty string. Each returned row is
    ''' reported as having no UQC, with no further checks in the loop.
    ''' </summary>
    Public Sub LoadUnitCommonMistake(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String _
, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label _
, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim intcount As Long

        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ReportReload = True

        LableHading.Text = "Common Mistake"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        funcHideCol(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        MastList.Columns.Add("Sr No.", 60, HorizontalAlignment.Left)
        MastList.Columns.Add("Unit Name", 450, HorizontalAlignment.Left)
        MastList.Columns.Add("Description", 600, HorizontalAlignment.Left)

        Dim strCol(6) As String
        funcReportTemplateColumns("UnitCommonMistake", MastList)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Dim ListItm As ListViewItem

        ' In SQL, a NULL t1 does not satisfy t1 = '', so units whose t1 is null are not listed.
        Dim strQuery As String = "select code,name,t1 from master1 where mastertype=8 and t1=''"
        Dim objrs As New ADODB.Recordset
        objrs = QueryExecutor.RunSqlQueryReturn(strQuery, 1)
        intcount = 1
        Dim SRNo As Integer = 1
        If objrs.RecordCount > 0 Then
            Do Until objrs.EOF
                If ReportState.reportAbort = True = False Then
                Else
                    Exit Do
                End If
                PrgressBar.Value = ((intcount / objrs.RecordCount) * 100)
                intcount = intcount + 1
                strCol(0) = ""
                strCol(1) = ""
                strCol(2) = ""


                strCol(0) = SRNo
                strCol(1) = objrs.Fields("name").Value
                strCol(2) = "UQC is not specified"
                ListItm = New ListViewItem(strCol)
                ' Unlike the account and item reports, the tag here is the unit name followed by
                ' ";", with no "Master;" prefix and no code.
                ListItm.Tag = objrs.Fields("name").Value & ";"
                MastList.Items.Add(ListItm)
                SRNo = SRNo + 1
                objrs.MoveNext()
            Loop
        End If
        ReportState.tmpentercnt = True
        ReportState.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Lists every state master (mastertype 56) whose v2 is 0. Each row returned is reported as
    ''' having no state code.
    ''' </summary>
    Public Sub LoadStateCommonMistake(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String _
, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label _
, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim intcount As Long

        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ReportReload = True

        LableHading.Text = "Common Mistake"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        funcHideCol(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        MastList.Columns.Add("Sr No.", 60, HorizontalAlignment.Left)
        MastList.Columns.Add("State Name", 450, HorizontalAlignment.Left)
        MastList.Columns.Add("Description", 600, HorizontalAlignment.Left)

        Dim strCol(6) As String
        funcReportTemplateColumns("StateCommonMistake", MastList)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Dim ListItm As ListViewItem

        ' v2 is the same field that the account check formats as scode2. A state left at 0 gives
        ' "00" there, so every checked account in that state with a GSTIN longer than 5 characters
        ' is also reported as not matching.
        Dim strQuery As String = "select code,name from master1 where mastertype=56 and v2=0  "
        Dim objrs As New ADODB.Recordset
        objrs = QueryExecutor.RunSqlQueryReturn(strQuery, 1)
        intcount = 1
        Dim SRNo As Integer = 1
        If objrs.RecordCount > 0 Then
            Do Until objrs.EOF
                If ReportState.reportAbort = True = False Then
                Else
                    Exit Do
                End If
                PrgressBar.Value = ((intcount / objrs.RecordCount) * 100)
                intcount = intcount + 1
                strCol(0) = ""
                strCol(1) = ""
                strCol(2) = ""


                strCol(0) = SRNo
                strCol(1) = objrs.Fields("name").Value
                strCol(2) = "State Code is not specified"
                ListItm = New ListViewItem(strCol)
                ' Like the unit report, the tag is the state name and ";", not a "Master;" code
                ' key.
                ListItm.Tag = objrs.Fields("name").Value & ";"
                MastList.Items.Add(ListItm)
                SRNo = SRNo + 1
                objrs.MoveNext()
            Loop
        End If
        ' Same closing sequence as the other reports: both flags are set to True, the progress bar
        ' is hidden and the UI gets a chance to repaint.
        ReportState.tmpentercnt = True
        ReportState.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
