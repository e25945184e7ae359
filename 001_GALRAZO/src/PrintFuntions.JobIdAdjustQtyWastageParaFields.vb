' Builds text fields for a printed voucher line from job-work records, each function taking a
' voucher code and an item serial number and returning a string for the print layout. Every query
' is concatenated SQL run through the shared CacheRecordset on CacheConnection, so each call
' closes and reuses the same recordset and a caller must read one result before starting the next
' call. Quantity and wastage fields come from vchjobdetails columns, passed through
' NumberToWords.FormatAmount with two decimals and the sign dropped, while lot numbers and
' parameter names are joined with " , ". Job_Id_MainQty_Adjust_Continous falls back to linked
' vouchers found through vchitemref when the voucher line has no job rows of its own.
Partial Public Class PrintFuntions


    Public Function Job_Id_VchDate_Adjust(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR As String = ""
        Dim Qry As String
        Dim tmpstr2 As String
        ' For each method 2 row of the voucher, the correlated subquery picks the dated value of
        ' one method 1 row sharing its refcode, jobid and rectype, so the result is the date of
        ' the matching method 1 entry rather than the method 2 row's own date; distinct collapses
        ' repeated dates.
        Qry = " select distinct (select top 1  dated from vchjobdetails where refcode = v.refcode and jobid = v.jobid and rectype = v.rectype and method = 1  ) as vchno from vchjobdetails as v " & _
        " where vchcode = " & TMPVCHCODE & "  and method = 2 "
        ' CacheRecordset is shared by every function here, so it is closed when State is 1 (open)
        ' before Open is called again.
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(Qry, CacheConnection, 2, 3)
        tmpstr2 = ""
        ' If the query finds no rows the loop is skipped and "" is returned.
        If CacheRecordset.RecordCount > 0 Then
            ' When several distinct dates come back, each overwrites the previous one, so only the
            ' last non-null date in recordset order is returned, formatted as dd-MM-yyyy; all-null
            ' rows also give "".
            While Not CacheRecordset.EOF
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                    TMPSTR = Format(CacheRecordset.Fields(0).Value, "dd-MM-yyyy")
                End If
                CacheRecordset.MoveNext()
            End While
        End If
        Return TMPSTR
    End Function


    Public Function Job_Id_LotNo_Adjust(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR As String = ""
        Dim Qry, tmpstr2 As String
        ' Lot numbers come from ItemParameterDetails rather than vchjobdetails, filtered to one
        ' voucher line; distinct means a lot repeated on several parameter rows is listed once.
        Qry = "select distinct lotno from ItemParameterDetails where vchcode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(Qry, CacheConnection, 2, 3)
        tmpstr2 = ""
        If CacheRecordset.RecordCount > 0 Then
            While Not CacheRecordset.EOF
                ' A single row is returned as it is; with several rows the non-null lot numbers
                ' are joined with " , " in recordset order, e.g. lots A1 and B2 give "A1 , B2".
                If CacheRecordset.RecordCount = 1 Then
                    If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                        TMPSTR = CacheRecordset.Fields(0).Value
                    End If
                Else
                    If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                        If Len(Trim(TMPSTR)) = 0 Then
                            TMPSTR = CacheRecordset.Fields(0).Value
                        Else
                            TMPSTR = TMPSTR + " , " & CacheRecordset.Fields(0).Value
                        End If
                    End If
                End If
                CacheRecordset.MoveNext()
            End While
        End If
        Return TMPSTR
    End Function

    Public Function Job_Id_Price_Adjust(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR As String
        Return TMPSTR
    End Function
    Public Function Job_Id_Amt_Adjust(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR As String
        Return TMPSTR
    End Function
    ''' <summary>
    ''' Returns the v3 quantity of the job rows for one voucher line as two-decimal text, or "" when
    ''' there are none.
    ''' </summary>
    Public Function Job_Id_MainQty_Adjust(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR As String = ""
        Dim Qry, tmpstr2 As String
        ' Distinct applies to the (v3, jobid) pair, so two jobs with the same v3 both count, while
        ' repeated rows of one job with one v3 count once.
        Qry = "select distinct  v3, jobid from vchjobdetails where vchcode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(Qry, CacheConnection, 2, 3)
        tmpstr2 = ""
        If CacheRecordset.RecordCount > 0 Then
            While Not CacheRecordset.EOF
                ' With one row the value is formatted to two decimals and a negative value is
                ' formatted again as its positive, e.g. v3 = -12.5 passes 12.5 to FormatAmount.
                If CacheRecordset.RecordCount = 1 Then
                    TMPSTR = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value), 2)
                    If CacheRecordset.Fields(0).Value < 0 Then TMPSTR = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value) * -1, 2)
                Else
                    ' With several rows the running total is kept as formatted text and read back
                    ' with CDbl before each addition, so the sum relies on FormatAmount producing
                    ' text CDbl can parse; null values are skipped.
                    If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                        If Len(Trim(TMPSTR)) = 0 Then
                            TMPSTR = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value), 2)
                        Else
                            TMPSTR = NumberToWords.FormatAmount(CDbl(TMPSTR) + CDbl(CacheRecordset.Fields(0).Value), 2)
                        End If
                    End If
                End If
                CacheRecordset.MoveNext()
            End While
        End If
        Return TMPSTR
    End Function

    ''' <summary>
    ''' Lists each job of one voucher line with its date, quantity and unit instead of returning one
    ''' total.
    ''' </summary>
    Public Function Job_Id_MainQty_Adjust_Continous(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR As String = ""
        Dim Qry As String
        Dim Tmpstr1 As Double
        Dim TMPPCS As Double
        ' Each distinct (v3, jobid, dated, unit) row becomes one entry; the unit name is looked up
        ' in master1 by the code held in v4.
        Qry = "select distinct  v3	, jobid ,dated, (select name from master1 where code = VchJobDetails.v4) as unit from vchjobdetails where vchcode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(Qry, CacheConnection, 2, 3)
        Tmpstr1 = 0
        TMPPCS = 0
        ' When the voucher line has no job rows, control moves to the fallback query in the Else
        ' branch.
        If CacheRecordset.RecordCount > 0 Then
            While Not CacheRecordset.EOF
                ' The quantity is taken as an absolute value, e.g. -3 becomes 3, before
                ' formatting.
                Tmpstr1 = CacheRecordset.Fields(0).Value
                If Tmpstr1 < 0 Then Tmpstr1 = Tmpstr1 * -1
                TMPPCS = TMPPCS + 1
                ' Entries are appended with no separator between them, each shaped as jobid, " /",
                ' the date as dd-MM-yyyy, " : ", the two-decimal quantity and the unit name.
                TMPSTR = TMPSTR & CacheRecordset.Fields(1).Value & " /" & Format(CDate(CacheRecordset.Fields(2).Value), "dd-MM-yyyy") & " : " & NumberToWords.FormatAmount(Tmpstr1, 2) & CacheRecordset.Fields(3).Value
                CacheRecordset.MoveNext()
            End While
        Else
            ' The inner query gets the refcodes recorded in vchitemref for this voucher line, the
            ' middle query gets the vouchers whose method 1 vchitemref rows carry those refcodes,
            ' and job rows of those vouchers are kept where SrNo equals the serial number passed
            ' in.
            Qry = "select distinct  v3	, jobid ,dated, (select name from master1 where code = VchJobDetails.v4) as unit from vchjobdetails " & _
                  "where vchcode  IN ( select vchcode from vchitemref as vi where  vi.refcode in " & _
                  ( _
                    " (select refcode from vchitemref where  vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & ") and vi.method=1  " & _
                    ") and SrNo=" & TMPSRNO
                  )

            ' The first recordset is closed here before reopening with the fallback query, since
            ' both queries use CacheRecordset.
            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(Qry, CacheConnection, 2, 3)
            If CacheRecordset.RecordCount > 0 Then
                While Not CacheRecordset.EOF
                    Tmpstr1 = CacheRecordset.Fields(0).Value
                    If Tmpstr1 < 0 Then Tmpstr1 = Tmpstr1 * -1
                    ' Fallback entries leave out the date, giving jobid, " : ", the quantity and
                    ' the unit for each row.
                    TMPSTR = TMPSTR & CacheRecordset.Fields(1).Value & " : " & NumberToWords.FormatAmount(Tmpstr1, 2) & CacheRecordset.Fields(3).Value
                    CacheRecordset.MoveNext()
                End While
            End If

        End If
        Return TMPSTR
    End Function
    Public Function Job_Id_AltQty_Adjust(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR As String = ""
        Dim Qry, tmpstr2 As String
        ' Same rules as Job_Id_MainQty_Adjust applied to column v8: absolute value for a single
        ' row, a text-carried running total for several rows.
        Qry = "select distinct  v8, jobid from vchjobdetails where vchcode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(Qry, CacheConnection, 2, 3)
        tmpstr2 = ""
        If CacheRecordset.RecordCount > 0 Then
            While Not CacheRecordset.EOF
                If CacheRecordset.RecordCount = 1 Then
                    ' Here the single-row case checks for null first and returns "" when v8 is
                    ' null.
                    If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                        TMPSTR = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value), 2)
                        If CacheRecordset.Fields(0).Value < 0 Then TMPSTR = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value) * -1, 2)
                    End If
                Else
                    If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                        If Len(Trim(TMPSTR)) = 0 Then
                            TMPSTR = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value), 2)
                        Else
                            TMPSTR = NumberToWords.FormatAmount(CDbl(TMPSTR) + CDbl(CacheRecordset.Fields(0).Value), 2)
                        End If
                    End If
                End If
                CacheRecordset.MoveNext()
            End While
        End If
        Return TMPSTR
    End Function
    Public Function Job_Id_SubQty_Adjust(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR As String = ""
        Dim Qry, tmpstr2 As String
        ' Same rules as Job_Id_MainQty_Adjust applied to column v13, including the single-row path
        ' without a null check.
        Qry = "select distinct  v13, jobid from vchjobdetails where vchcode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(Qry, CacheConnection, 2, 3)
        tmpstr2 = ""
        If CacheRecordset.RecordCount > 0 Then
            While Not CacheRecordset.EOF
                If CacheRecordset.RecordCount = 1 Then
                    TMPSTR = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value), 2)
                    If CacheRecordset.Fields(0).Value < 0 Then TMPSTR = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value) * -1, 2)
                Else
                    If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                        If Len(Trim(TMPSTR)) = 0 Then
                            TMPSTR = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value), 2)
                        Else
                            TMPSTR = NumberToWords.FormatAmount(CDbl(TMPSTR) + CDbl(CacheRecordset.Fields(0).Value), 2)
                        End If
                    End If
                End If
                CacheRecordset.MoveNext()
            End While
        End If
        Return TMPSTR
    End Function
    Public Function Job_Id_Wastage_Per(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR As String = ""
        Dim Qry, tmpstr2 As String
        ' The sum aggregates v16 over every job row of the voucher line and yields one row, which
        ' is null when nothing matches or all values are null, so the result is then "".
        Qry = "select sum(v16) as per  from vchjobdetails where vchcode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & "  "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(Qry, CacheConnection, 2, 3)
        tmpstr2 = ""
        If CacheRecordset.RecordCount > 0 Then
            While Not CacheRecordset.EOF
                If CacheRecordset.RecordCount = 1 Then
                    If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                        ' The total is formatted to two decimals with its sign dropped, e.g. a sum
                        ' of -4.25 passes 4.25 to FormatAmount.
                        TMPSTR = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value), 2)
                        If CacheRecordset.Fields(0).Value < 0 Then TMPSTR = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value) * -1, 2)
                    End If
                Else
                    If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                        If Len(Trim(TMPSTR)) = 0 Then TMPSTR = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value), 2)
                        If Len(Trim(TMPSTR)) > 0 Then TMPSTR = NumberToWords.FormatAmount(CDbl(TMPSTR) + CDbl(CacheRecordset.Fields(0).Value), 2)
                    End If
                End If
                CacheRecordset.MoveNext()
            End While
        End If
        Return TMPSTR
    End Function
    Public Function Job_Id_Wastage_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR As String = ""
        Dim Qry, tmpstr2 As String
        ' Same flow as Job_Id_Wastage_Per but totalling v17.
        Qry = "select sum(v17) as qty  from vchjobdetails where vchcode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & "  "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(Qry, CacheConnection, 2, 3)
        tmpstr2 = ""
        If CacheRecordset.RecordCount > 0 Then
            While Not CacheRecordset.EOF
                If CacheRecordset.RecordCount = 1 Then
                    If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                        TMPSTR = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value), 2)
                        If CacheRecordset.Fields(0).Value < 0 Then TMPSTR = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value) * -1, 2)
                    End If
                Else
                    If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                        If Len(Trim(TMPSTR)) = 0 Then TMPSTR = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value), 2)
                        If Len(Trim(TMPSTR)) > 0 Then TMPSTR = NumberToWords.FormatAmount(CDbl(TMPSTR) + CDbl(CacheRecordset.Fields(0).Value), 2)
                    End If
                End If
                CacheRecordset.MoveNext()
            End While
        End If
        Return TMPSTR
    End Function
    Public Function Job_Id_Wastage_Amt(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR As String = ""
        Dim Qry, tmpstr2 As String
        ' Same flow as Job_Id_Wastage_Per but totalling v18.
        Qry = "select sum(v18) as amt from vchjobdetails where vchcode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & "  "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(Qry, CacheConnection, 2, 3)
        tmpstr2 = ""
        If CacheRecordset.RecordCount > 0 Then
            While Not CacheRecordset.EOF
                If CacheRecordset.RecordCount = 1 Then
                    If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                        TMPSTR = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value), 2)
                        If CacheRecordset.Fields(0).Value < 0 Then TMPSTR = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value) * -1, 2)
                    End If
                Else
                    If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                        If Len(Trim(TMPSTR)) = 0 Then TMPSTR = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value), 2)
                        If Len(Trim(TMPSTR)) > 0 Then TMPSTR = NumberToWords.FormatAmount(CDbl(TMPSTR) + CDbl(CacheRecordset.Fields(0).Value), 2)
                    End If
                End If
                CacheRecordset.MoveNext()
            End While
        End If
        Return TMPSTR
    End Function

    ''' <summary>
    ''' Returns the display names of the para1 codes recorded on the job rows of one voucher line.
    ''' </summary>
    Public Function Job_Id_Para1_Adjust(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR As String = ""
        Dim Qry, tmpstr2 As String
        ' Distinct applies to the (para1, jobid) pair, so a parameter code used by two jobs
        ' appears twice in the output.
        Qry = "select distinct para1 , jobid from vchjobdetails where vchcode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & "  "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(Qry, CacheConnection, 2, 3)
        tmpstr2 = ""
        If CacheRecordset.RecordCount > 0 Then
            While Not CacheRecordset.EOF
                If CacheRecordset.RecordCount = 1 Then
                    If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                        ' Each code is converted to its display name through
                        ' MasterParameterCode2Name before it is used.
                        TMPSTR = AppGlobals.MasterData.MasterParameterCode2Name(CStr(CacheRecordset.Fields(0).Value))
                    End If
                Else
                    If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                        ' Names are joined with " , "; if the text so far is blank after trimming,
                        ' the next name starts the list with no separator, e.g. names Red and Blue
                        ' give "Red , Blue".
                        If Len(Trim(TMPSTR)) = 0 Then
                            TMPSTR = AppGlobals.MasterData.MasterParameterCode2Name(CStr(CacheRecordset.Fields(0).Value))
                        Else
                            TMPSTR = TMPSTR + " , " + AppGlobals.MasterData.MasterParameterCode2Name(CStr(CacheRecordset.Fields(0).Value))
                        End If
                    End If
                End If
                CacheRecordset.MoveNext()
            End While
        End If
        Return TMPSTR
    End Function
    Public Function Job_Id_Para2_Adjust(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR As String = ""
        Dim Qry, tmpstr2 As String
        ' Same flow as Job_Id_Para1_Adjust over the para2 column, with the same repeat of a code
        ' per job.
        Qry = "select distinct para2 , jobid from vchjobdetails where vchcode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & "   "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(Qry, CacheConnection, 2, 3)
        tmpstr2 = ""
        If CacheRecordset.RecordCount > 0 Then
            While Not CacheRecordset.EOF
                If CacheRecordset.RecordCount = 1 Then
                    If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                        TMPSTR = AppGlobals.MasterData.MasterParameterCode2Name(CStr(CacheRecordset.Fields(0).Value))
                    End If
                Else
                    If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                        If Len(Trim(TMPSTR)) = 0 Then
                            TMPSTR = AppGlobals.MasterData.MasterParameterCode2Name(CStr(CacheRecordset.Fields(0).Value))
                        Else
                            TMPSTR = TMPSTR + " , " + AppGlobals.MasterData.MasterParameterCode2Name(CStr(CacheRecordset.Fields(0).Value))
                        End If
                    End If
                End If
                CacheRecordset.MoveNext()
            End While
        End If
        Return TMPSTR
    End Function
    Public Function Job_Id_Para3_Adjust(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSTR As String = ""
        Dim Qry, tmpstr2 As String
        ' Same flow as Job_Id_Para1_Adjust over the para3 column, with the same repeat of a code
        ' per job.
        Qry = "select distinct para3 , jobid from vchjobdetails where vchcode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & "  "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(Qry, CacheConnection, 2, 3)
        tmpstr2 = ""
        If CacheRecordset.RecordCount > 0 Then
            While Not CacheRecordset.EOF
                If CacheRecordset.RecordCount = 1 Then
                    If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                        TMPSTR = AppGlobals.MasterData.MasterParameterCode2Name(CStr(CacheRecordset.Fields(0).Value))
                    End If
                Else
                    If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                        If Len(Trim(TMPSTR)) = 0 Then
                            TMPSTR = AppGlobals.MasterData.MasterParameterCode2Name(CStr(CacheRecordset.Fields(0).Value))
                        Else
                            TMPSTR = TMPSTR + " , " + AppGlobals.MasterData.MasterParameterCode2Name(CStr(CacheRecordset.Fields(0).Value))
                        End If
                    End If
                End If
                CacheRecordset.MoveNext()
            End While
        End If
        Return TMPSTR
    End Function


End Class
