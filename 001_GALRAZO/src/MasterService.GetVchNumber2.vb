' Works out the next voucher number for a voucher series identified by Master_Code. It reads the
' series settings from master1 and the numbers already used from tran1. The series' v6 value picks
' the counting window: the same day, the same month within the books year, or the whole books
' year. The same value also picks the token embedded in the number: the voucher date, the month
' abbreviation or the financial-year label. Each window has two copies of its query, an iif form
' for Acc_Model and a CASE WHEN form for every other model, and both run on
' DatabaseHandles.Connection2. The counter is padded and wrapped with prefix, suffix and
' separator, then returned with the next AutoVchNo, and the financial-year label is left in
' DatabaseHandles.TextValue8.
Imports System.Drawing.Printing
Imports System.Math
Imports VB = Microsoft.VisualBasic

Partial Public Class MasterService
    ''' <summary>
    ''' Vchdate is sliced by character position below, so it must be laid out as dd-mm-yyyy like its
    ''' default. BooksFromDate bounds the month and year windows, and CurrentFinY only feeds the
    ''' financial-year label.
    ''' </summary>
    Public Function GetVchNumber2(ByVal Master_Code As Long, _
                                            Optional ByRef Vchdate As String = "01-04-2018", _
                                            Optional ByRef tmpVchNo As String = "", _
                                            Optional ByRef BooksFromDate As Date = #1/1/0001#, _
                                            Optional ByRef CurrentFinY As Date = #1/1/0001#) As udtVchSetting     'Task No. 14021801
        Dim strSQL As String
        Dim tmpFinEndDate As Date
        Dim rstTmp As ADODB.Recordset
        Dim tmpStaringNo As String
        Dim Separtor As String
        Dim ClsId As Guid
        Try
        With GetVchNumber2
            ' These defaults are what the caller gets when the series is skipped or anything
            ' throws: no auto counter and the caller's own voucher number.
            .AutoVchNo = 0
            .VchNo = tmpVchNo
            ' Builds the financial-year label from CurrentFinY's year; e.g. 2018 gives "18" & "-"
            ' & (18+1) = "18-19". With the default year 1, Mid yields an empty string, Val gives 0
            ' and the label becomes "-1".
            DatabaseHandles.TextValue8 = Mid(CStr(Year(CurrentFinY)), 3, 2) & "-" & CStr((Val(Mid(CStr(Year(CurrentFinY)), 3, 2)) + 1))
            ' Last day of the books year is one year after BooksFromDate minus a day; e.g.
            ' 01-04-2018 gives 31-03-2019.
            tmpFinEndDate = DateAdd("d", -1, DateAdd("yyyy", 1, BooksFromDate))

            strSQL = ""   'Task No. 13081801
            Separtor = ""
            ClsId = New Guid("{00000535-0000-0010-8000-00AA006D2EA4}")
            rstTmp = New ADODB.Recordset
            ' A client-side cursor makes RecordCount, checked after the second query, return a
            ' real count.
            rstTmp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            If rstTmp.State = ADODB.ObjectStateEnum.adStateOpen Then rstTmp.Close()
            ' Reads only the two switches: v3 decides whether a number is generated here at all,
            ' and v6 picks the counting window. If no master1 row matches, reading the fields at
            ' EOF raises an error that the empty Catch swallows, leaving the defaults.
            rstTmp.Open("select v6,v3 from master1 where code = " & Master_Code & " ", DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            ' A positive v3 skips generation. Exit Try still runs Finally, which closes the
            ' recordset, and the defaults set above are returned.
            If rstTmp.Fields("v3").Value > 0 Then
                'Purchase  
                Exit Try
            Else
                ' v6 = 0: numbering restarts each day, so only tran1 rows of this series dated
                ' exactly Vchdate are counted.
                If rstTmp.Fields("v6").Value = 0 Then
                    ' Acc_Model gets iif syntax and every other model gets the equivalent CASE
                    ' WHEN text, so the two versions must be changed together.
                    If DatabaseHandles.ActiveModel = "Acc_Model" Then
                        ' StartingNo is v9 when the window has no rows, else max(autovchno)+v9;
                        ' e.g. v9 = 1 and max 6 gives 7. Each setting is fetched by its own scalar
                        ' subquery so the single result row carries everything.
                        strSQL = "select iif(count(autovchno)=0,(select v9 from master1 where code=" & Master_Code & "),max(autovchno) +(select v9 from master1 where code=" & Master_Code & ") )  as StartingNo "
                        strSQL = strSQL & " ,(select t1 from master1 where code = " & Master_Code & ") as Separtor "
                        strSQL = strSQL & " ,(select t2 from master1 where code = " & Master_Code & ") as Preffix"
                        strSQL = strSQL & ",(select t3 from master1 where code = " & Master_Code & ") as Suffix"
                        strSQL = strSQL & " ,(select v6 from master1 where code = " & Master_Code & ") as VchYr"
                        ' LastAutoVchNo is 1 for an empty window, else max(autovchno)+1. It
                        ' matches StartingNo only when v9 is 1.
                        strSQL = strSQL & " ,iif(count(autovchno)=0,1,max(autovchno)+1) as LastAutoVchNo"
                        strSQL = strSQL & " ,(select t40 from master1 where code = " & Master_Code & ") as VchPadChr"
                        strSQL = strSQL & " ,(select v13 from master1 where code = " & Master_Code & ") as VchPadLen "
                        strSQL = strSQL & " ,(select v7 from master1 where code = " & Master_Code & ") as EmbYear "
                        strSQL = strSQL & " from tran1 where seriescode = " & Master_Code & " "
                        strSQL = strSQL & " and dated = " & getLongDate(Vchdate) & " "
                    Else
                        'Begin  Task No. 13081801 and task no. 13090301
                        strSQL = "   SELECT  CASE WHEN count([autovchno])= 0 THEN (select v9 from master1 where code=" & Master_Code & ")" & _
                            "  else  max(autovchno) +(select v9 from master1 where code=" & Master_Code & ")"
                        strSQL = strSQL & "    End as StartingNo ,(select t1 from master1  where code = " & Master_Code & ") as Separtor,(select t2 from master1 where code = " & Master_Code & ") as Preffix,"
                        strSQL = strSQL & " (select t3 from master1 where code =" & Master_Code & " ) as Suffix,"
                        strSQL = strSQL & " (select v6 from master1 where code = " & Master_Code & ") as VchYr"
                        strSQL = strSQL & " ,(select t40 from master1 where code = " & Master_Code & ") as VchPadChr"
                        strSQL = strSQL & " ,(select v13 from master1 where code = " & Master_Code & ") as VchPadLen "
                        strSQL = strSQL & " ,(select v7 from master1 where code = " & Master_Code & ") as EmbYear "
                        strSQL = strSQL & " ,CASE WHEN count(autovchno)=0 THEN 1 "
                        strSQL = strSQL + "else  max(autovchno)+1      End as LastAutoVchNo "
                        strSQL = strSQL + " FROM tran1 where seriescode = " & Master_Code & "" 'Task No. 13081801 and task no. 13090301
                        strSQL = strSQL + " and dated = " & getLongDate(Vchdate) & " "
                    End If
                ElseIf rstTmp.Fields("v6").Value = 1 Then
                    ' v6 = 1: numbering restarts each month. Rows count when their month matches
                    ' Vchdate's and they fall inside BooksFromDate..tmpFinEndDate, so the same
                    ' month of another books year is not mixed in.
                    If DatabaseHandles.ActiveModel = "Acc_Model" Then
                        strSQL = "select iif(count(autovchno)=0,(select v9 from master1 where code=" & Master_Code & "),max(autovchno) +(select v9 from master1 where code=" & Master_Code & ") )  as StartingNo "
                        strSQL = strSQL & " ,(select t1 from master1 where code = " & Master_Code & ") as Separtor "
                        strSQL = strSQL & " ,(select t2 from master1 where code = " & Master_Code & ") as Preffix"
                        strSQL = strSQL & ",(select t3 from master1 where code = " & Master_Code & ") as Suffix"
                        strSQL = strSQL & " ,(select v6 from master1 where code = " & Master_Code & ") as VchYr"
                        strSQL = strSQL & " ,iif(count(autovchno)=0,1,max(autovchno)+1) as LastAutoVchNo"
                        strSQL = strSQL & " ,(select t40 from master1 where code = " & Master_Code & ") as VchPadChr"
                        strSQL = strSQL & " ,(select v13 from master1 where code = " & Master_Code & ") as VchPadLen "
                        strSQL = strSQL & " ,(select v7 from master1 where code = " & Master_Code & ") as EmbYear "
                        strSQL = strSQL & " from tran1 where seriescode = " & Master_Code & " "
                        strSQL = strSQL & "  and month(dated) =  " & getMonthDate(Vchdate) & " and Dated >= " & SqlFormatter.FormatDate(BooksFromDate, 0, False) & " and Dated <= " & SqlFormatter.FormatDate(tmpFinEndDate, 0, False) & ""
                    Else
                        'Begin Task No. 13081801
                        strSQL = "   SELECT  CASE WHEN count([autovchno])= 0 THEN (select v9 from master1 where code=" & Master_Code & ")" & _
                            "  else  max(autovchno) +(select v9 from master1 where code=" & Master_Code & ")"
                        strSQL = strSQL & "    End as StartingNo ,(select t1 from master1  where code = " & Master_Code & ") as Separtor,(select t2 from master1 where code = " & Master_Code & ") as Preffix,"
                        strSQL = strSQL & " (select t3 from master1 where code =" & Master_Code & " ) as Suffix,"
                        strSQL = strSQL & " (select v6 from master1 where code = " & Master_Code & ") as VchYr"
                        strSQL = strSQL & " ,(select t40 from master1 where code = " & Master_Code & ") as VchPadChr"
                        strSQL = strSQL & " ,(select v13 from master1 where code = " & Master_Code & ") as VchPadLen "
                        strSQL = strSQL & " ,(select v7 from master1 where code = " & Master_Code & ") as EmbYear "
                        strSQL = strSQL & " ,CASE WHEN count(autovchno)=0 THEN 1 "
                        strSQL = strSQL + "else  max(autovchno)+1      End as LastAutoVchNo "
                        strSQL = strSQL + " FROM tran1 where seriescode = " & Master_Code & "" 'Task No. 13081801 and task no. 13090301
                        strSQL = strSQL + "  and month(dated) = " & getMonthDate(Vchdate) & " and Dated >= " & SqlFormatter.FormatDate(BooksFromDate, 0, False) & " and Dated <= " & SqlFormatter.FormatDate(tmpFinEndDate, 0, False) & "" 'Task No. 13081801 and task no. 13090301
                    End If
                ElseIf rstTmp.Fields("v6").Value = 2 Then
                    ' v6 = 2: one running number for the whole books year, counted over
                    ' BooksFromDate..tmpFinEndDate. Any v6 other than 0, 1 or 2 leaves strSQL
                    ' empty.
                    If DatabaseHandles.ActiveModel = "Acc_Model" Then
                        strSQL = "select iif(count(autovchno)=0,(select v9 from master1 where code=" & Master_Code & "  ),max(autovchno) +(select v9 from master1 where code=" & Master_Code & "  ) )  as StartingNo "
                        strSQL = strSQL & " ,(select t1 from master1 where code = " & Master_Code & "  ) as Separtor "
                        strSQL = strSQL & " ,(select t2 from master1 where code = " & Master_Code & "  ) as Preffix"
                        strSQL = strSQL & ",(select t3 from master1 where code = " & Master_Code & "  ) as Suffix"
                        strSQL = strSQL & " ,(select v6 from master1 where code = " & Master_Code & "  ) as VchYr"
                        strSQL = strSQL & " ,iif(count(autovchno)=0,1,max(autovchno)+1) as LastAutoVchNo"
                        strSQL = strSQL & " ,(select t40 from master1 where code = " & Master_Code & "  ) as VchPadChr"
                        strSQL = strSQL & " ,(select v13 from master1 where code = " & Master_Code & "  ) as VchPadLen "
                        strSQL = strSQL & " ,(select v7 from master1 where code = " & Master_Code & "  ) as EmbYear "
                        strSQL = strSQL & " from tran1 where seriescode = " & Master_Code & ""
                        strSQL = strSQL & " and Dated >= " & SqlFormatter.FormatDate(BooksFromDate, 0, False) & " and Dated <= " & SqlFormatter.FormatDate(tmpFinEndDate, 0, False) & ""  'Task No. 13081801 and task no. 13090301
                    Else
                        'Begin  Task No. 13081801 and task no. 13090301
                        strSQL = " SELECT  CASE WHEN count([autovchno])= 0 THEN (select v9 from master1 where code=" & Master_Code & "  )" & _
                                "  else  max(autovchno) +(select v9 from master1 where code=" & Master_Code & ")"
                        strSQL = strSQL + " End as StartingNo ,(select t1 from master1  where code = " & Master_Code & ") as Separtor,(select t2 from master1 where code = " & Master_Code & ") as Preffix"
                        strSQL = strSQL + " ,(select t3 from master1 where code =" & Master_Code & " ) as Suffix"
                        strSQL = strSQL + " ,(select v6 from master1 where code = " & Master_Code & ") as VchYr"
                        strSQL = strSQL & " ,(select t40 from master1 where code = " & Master_Code & ") as VchPadChr"
                        strSQL = strSQL & " ,(select v13 from master1 where code = " & Master_Code & ") as VchPadLen "
                        strSQL = strSQL & " ,(select v7 from master1 where code = " & Master_Code & ") as EmbYear "
                        strSQL = strSQL + " ,CASE WHEN count(autovchno)=0 THEN 1 "
                        strSQL = strSQL + "else  max(autovchno)+1      End as LastAutoVchNo "
                        'and task No 14021801
                        strSQL = strSQL + " FROM tran1 where seriescode = " & Master_Code & ""
                        strSQL = strSQL + " and Dated >= " & SqlFormatter.FormatDate(BooksFromDate, 0, False) & " and Dated <= " & SqlFormatter.FormatDate(tmpFinEndDate, 0, False) & ""  'Task No. 13081801 and task no. 13090301
                    End If
                End If
            End If
            If rstTmp.State = ADODB.ObjectStateEnum.adStateOpen Then rstTmp.Close()
            ' The numbering query reuses the same recordset object. The close above is needed
            ' because opening an already open ADO recordset raises an error.
            rstTmp.Open(strSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            ' The aggregate has no GROUP BY, so it yields one row even for an empty window. That
            ' is why StartingNo can be read before RecordCount is checked.
            tmpStaringNo = rstTmp.Fields("StartingNo").Value
            ' Pads on the left only when VchPadLen exceeds the number's length; e.g. StartingNo 7
            ' with VchPadLen 4 and VchPadChr "0" gives "0007". A shorter or zero length leaves the
            ' number as is.
            If Val(rstTmp.Fields("VchPadLen").Value) > Len(tmpStaringNo) Then
                tmpStaringNo = tmpStaringNo.PadLeft(rstTmp.Fields("VchPadLen").Value, rstTmp.Fields("VchPadChr").Value)
            End If
            If rstTmp.RecordCount > 0 Then
                .AutoVchNo = rstTmp.Fields("LastAutoVchNo").Value
                ' The plain form is Preffix + padded number + Suffix with no separator. It stands
                ' when no VchYr/EmbYear pair below matches.
                .VchNo = rstTmp.Fields("Preffix").Value & tmpStaringNo & rstTmp.Fields("Suffix").Value
                ' Each matching VchYr/EmbYear pair overwrites VchNo. EmbYear 2 appends Separtor
                ' and the period token after the number and drops the suffix. EmbYear 1 puts the
                ' token and Separtor first and drops the prefix.
                If (rstTmp.Fields("VchYr").Value = 0 And rstTmp.Fields("embyear").Value = 2) Then
                    .AutoVchNo = rstTmp.Fields("LastAutoVchNo").Value
                    ' The date token is yyyymmdd cut from dd-mm-yyyy; e.g. 05-06-2018 with prefix
                    ' "INV", number "0007" and separator "/" gives INV0007/20180605.
                    .VchNo = rstTmp.Fields("Preffix").Value & tmpStaringNo & rstTmp.Fields("Separtor").Value & Mid(Vchdate, 7, 4) & Mid(Vchdate, 4, 2) & Mid(Vchdate, 1, 2)
                Else
                    If (rstTmp.Fields("VchYr").Value = 0 And rstTmp.Fields("embyear").Value = 1) Then
                        .AutoVchNo = rstTmp.Fields("LastAutoVchNo").Value
                        ' Same date token placed in front; e.g. 20180605/0007 followed by the
                        ' suffix.
                        .VchNo = Mid(Vchdate, 7, 4) & Mid(Vchdate, 4, 2) & Mid(Vchdate, 1, 2) & rstTmp.Fields("Separtor").Value & tmpStaringNo & rstTmp.Fields("Suffix").Value
                    End If
                End If
                If (rstTmp.Fields("VchYr").Value = 1 And rstTmp.Fields("embyear").Value = 2) Then
                        .AutoVchNo = rstTmp.Fields("LastAutoVchNo").Value
                        ' The month token is the first three letters of the month name in upper
                        ' case; e.g. month 06 gives JUN, so INV0007/JUN.
                        .VchNo = rstTmp.Fields("Preffix").Value & tmpStaringNo & rstTmp.Fields("Separtor").Value & UCase(Mid(MonthName(CInt(Mid(Vchdate, 4, 2))), 1, 3))
                Else
                    If (rstTmp.Fields("VchYr").Value = 1 And rstTmp.Fields("embyear").Value = 1) Then
                        .AutoVchNo = rstTmp.Fields("LastAutoVchNo").Value
                        ' Same month token placed in front; e.g. JUN/0007 followed by the suffix.
                        .VchNo = UCase(Mid(MonthName(Mid(Vchdate, 4, 2)), 1, 3)) & rstTmp.Fields("Separtor").Value & tmpStaringNo & rstTmp.Fields("Suffix").Value
                    End If
                End If

                If (rstTmp.Fields("VchYr").Value = 2 And rstTmp.Fields("embyear").Value = 2) Then
                    .AutoVchNo = rstTmp.Fields("LastAutoVchNo").Value
                    ' The financial-year token comes from the label built at the top; e.g.
                    ' INV0007/18-19.
                    .VchNo = rstTmp.Fields("Preffix").Value & tmpStaringNo & rstTmp.Fields("Separtor").Value & DatabaseHandles.TextValue8
                Else
                    If (rstTmp.Fields("VchYr").Value = 2 And rstTmp.Fields("embyear").Value = 1) Then
                        .AutoVchNo = rstTmp.Fields("LastAutoVchNo").Value
                        ' Same label placed in front; e.g. 18-19/0007 followed by the suffix.
                        .VchNo = DatabaseHandles.TextValue8 & rstTmp.Fields("Separtor").Value & tmpStaringNo & rstTmp.Fields("Suffix").Value
                    End If
                End If
            End If

        End With
        Catch ex As Exception
        Finally
            ' Finally runs on normal exit, on Exit Try and after a swallowed exception, so an open
            ' recordset is closed on every path. The IsNot Nothing test covers a failure before
            ' the recordset was created.
            If rstTmp IsNot Nothing AndAlso rstTmp.State = ADODB.ObjectStateEnum.adStateOpen Then rstTmp.Close()
        End Try
    End Function

End Class
