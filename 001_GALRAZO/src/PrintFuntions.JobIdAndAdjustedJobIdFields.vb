' Looks up codes, names, job IDs and quantities for printing vouchers by running SQL text against
' DatabaseHandles.CacheConnection. The job functions all reuse the shared
' DatabaseHandles.CacheRecordset: each closes it if open, reopens it with a new query, and leaves
' it open on return, so a caller must not be looping over that recordset while calling them.
' Master names and codes travel in parameter fields as "@#@#@#" followed by a numeric code.
' SumItemParamQty builds that form through MasterParaName2Code, and MasterOptFldCode2Name turns it
' back into a name. Text values are quoted by doubling apostrophes, and numeric arguments are
' placed into the SQL unquoted.
Imports ADODB
Partial Public Class PrintFuntions



    ''' <summary>
    ''' Finds the MasterCode whose Name or Alias matches MasterName for parameter number MasterType
    ''' and item group GrpCode. A nonzero Vchtype also filters on column v1. The result is 0 for an
    ''' empty name, for no match, and for any error, because ErrExit only ends the function.
    ''' </summary>
    Function MasterParaName2Code(ByVal MasterName As String, ByVal MasterType As Integer, Optional ByRef Vchtype As Int64 = 0, Optional ByRef GrpCode As Int64 = -1) As Int64
        On Error GoTo ErrExit
        Dim bln As Boolean
        MasterParaName2Code = 0
        ' Comparing a String to Nothing in Visual Basic tests for an empty string, so both checks
        ' stop on "" before any query runs.
        If MasterName = "" Or MasterName = Nothing Then Exit Function
        Dim strsql As String
        ' With the default Vchtype of 0 the v1 filter is left out entirely, so 0 means "any
        ' voucher type" rather than a type that must equal 0.
        If Vchtype = 0 Then
            ' Apostrophes in the name are doubled so a value such as O'Neil stays inside its SQL
            ' string literal.
            strsql = "Select MasterCode  from PreDefineParameter where ([Name] = '" & Replace(MasterName, "'", "''") & "' or [Alias] = '" & Replace(MasterName, "'", "''") & "') and ParameterSrno = " & MasterType & " and ItemGrpCode = " & GrpCode & ""
        Else
            strsql = "Select MasterCode  from PreDefineParameter where ([Name] = '" & Replace(MasterName, "'", "''") & "' or [Alias] = '" & Replace(MasterName, "'", "''") & "') and ParameterSrno = " & MasterType & " and v1 = " & Vchtype & " and ItemGrpCode = " & GrpCode & ""
        End If
        Dim mstring As String = ""
        Dim MR As ADODB.Recordset
        MR = New ADODB.Recordset
        MR.CursorLocation = CursorLocationEnum.adUseClient
        If MR.State = 1 Then MR.Close()
        MR.Open(strsql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        ' Only the first row's first column is read, so if several rows match, the one the
        ' database returns first wins.
        If MR.RecordCount > 0 Then
            MasterParaName2Code = MR.Fields(0).Value
        End If
        MR.Close()
        MR = Nothing
        Exit Function
ErrExit:  ' Error-handling routine.
    End Function
    ''' <summary>
    ''' Converts a stored parameter value back to a display name. "@#@#@#42" looks up Name in
    ''' master1 for code 42, and any value without the six-character marker is returned unchanged.
    ''' </summary>
    Public Function MasterOptFldCode2Name(ByVal Master_Code As String) As String
        On Error GoTo ErrExit
        Dim strsql As String
        MasterOptFldCode2Name = ""
        If Left(Master_Code, 6) = "@#@#@#" Then
            ' CLng is applied to the part after the marker. If that part is not numeric, control
            ' jumps to ErrExit and the result stays "".
            strsql = "Select Name  from master1 where [code] = " & CLng(Replace(Master_Code, "@#@#@#", "")) & ""

            Dim mstring As String = ""
            Dim MR As ADODB.Recordset
            MR = New ADODB.Recordset
            MR.CursorLocation = CursorLocationEnum.adUseClient
            If MR.State = 1 Then MR.Close()
            MR.Open(strsql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            Dim MasterName As String = ""
            ' If no master1 row has the code, the result stays "" rather than falling back to the
            ' raw marked value.
            If MR.RecordCount > 0 Then
                MasterOptFldCode2Name = MR.Fields(0).Value
            End If
            MR.Close()
            MR = Nothing
        Else
            MasterOptFldCode2Name = Master_Code
        End If
        Exit Function
ErrExit:  ' Error-handling routine.
    End Function
    ''' <summary>
    ''' Lists every distinct job ID of the voucher with its due date as "jobid ; dd-MM-yyyy". Pairs
    ''' are joined with " , ". The query covers the whole voucher, not one item line.
    ''' </summary>
    Function Job_Id_Date(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Job_Id_Date = ""
        Dim VchMSr As String
        Dim strsql As String
        strsql = "select distinct jobid,duedated from vchjobdetails where vchcode=" & TMPVCHCODE & "  "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strsql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        VchMSr = ""
        ' Rows with a null job ID are skipped. If every row is null, or there are no rows, the
        ' result is "".
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Do While Not DatabaseHandles.CacheRecordset.EOF
                ' A one-row result is assigned directly. With several rows, the first non-null
                ' pair starts the string and each later pair is appended after " , ".
                If DatabaseHandles.CacheRecordset.RecordCount = 1 Then
                    If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                        ' The due date is formatted even when it is null. The job ID alone decides
                        ' whether a row is used.
                        Job_Id_Date = DatabaseHandles.CacheRecordset.Fields(0).Value & " ; " & Format(DatabaseHandles.CacheRecordset.Fields(1).Value, "dd-MM-yyyy")
                    End If
                Else
                    If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                        If Len(Trim(Job_Id_Date)) = 0 Then
                            Job_Id_Date = DatabaseHandles.CacheRecordset.Fields(0).Value & " ; " & Format(DatabaseHandles.CacheRecordset.Fields(1).Value, "dd-MM-yyyy")
                        ElseIf Len(Trim(Job_Id_Date)) > 0 Then
                            Job_Id_Date = Job_Id_Date & " , " & DatabaseHandles.CacheRecordset.Fields(0).Value & " ; " & Format(DatabaseHandles.CacheRecordset.Fields(1).Value, "dd-MM-yyyy")
                        End If
                    End If
                End If
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If
    End Function
    ''' <summary>
    ''' Same as Job_Id_Date but returns only the distinct job IDs of the voucher, for example "J1 ,
    ''' J2".
    ''' </summary>
    Function Job_Id(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Job_Id = ""
        Dim VchMSr As String
        Dim strsql As String
        strsql = "select distinct jobid from vchjobdetails where vchcode=" & TMPVCHCODE & "  "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strsql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        VchMSr = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Do While Not DatabaseHandles.CacheRecordset.EOF
                If DatabaseHandles.CacheRecordset.RecordCount = 1 Then
                    If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                        Job_Id = DatabaseHandles.CacheRecordset.Fields(0).Value
                    End If
                Else
                    If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                        ' These two checks must stay in this order. The first row finds Job_Id
                        ' empty, skips the append, and is then assigned by the next test. If the
                        ' tests were swapped, the first ID would be assigned and then immediately
                        ' appended a second time.
                        If Len(Trim(Job_Id)) > 0 Then
                            Job_Id = Job_Id & " , " & DatabaseHandles.CacheRecordset.Fields(0).Value
                        End If
                        If Len(Trim(Job_Id)) = 0 Then
                            Job_Id = DatabaseHandles.CacheRecordset.Fields(0).Value
                        End If
                    End If
                End If
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If
    End Function
    ''' <summary>
    ''' Per-item form of Job_Id_Date. The query adds ItemSrNo = TMPSRNO, so only job rows of that
    ''' one item line of the voucher are listed.
    ''' </summary>
    Function Job_Id_Date_Adjust(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Job_Id_Date_Adjust = ""
        Dim VchMSr As String
        Dim strsql As String
        strsql = "select distinct jobid,duedated from vchjobdetails where vchcode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strsql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        VchMSr = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Do While Not DatabaseHandles.CacheRecordset.EOF
                If DatabaseHandles.CacheRecordset.RecordCount = 1 Then
                    If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                        Job_Id_Date_Adjust = DatabaseHandles.CacheRecordset.Fields(0).Value & " ; " & Format(DatabaseHandles.CacheRecordset.Fields(1).Value, "dd-MM-yyyy")
                    End If
                Else
                    If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                        If Len(Trim(Job_Id_Date_Adjust)) = 0 Then
                            Job_Id_Date_Adjust = DatabaseHandles.CacheRecordset.Fields(0).Value & " ; " & Format(DatabaseHandles.CacheRecordset.Fields(1).Value, "dd-MM-yyyy")
                        ElseIf Len(Trim(Job_Id_Date_Adjust)) > 0 Then
                            Job_Id_Date_Adjust = Job_Id_Date_Adjust & " , " & DatabaseHandles.CacheRecordset.Fields(0).Value & " ; " & Format(DatabaseHandles.CacheRecordset.Fields(1).Value, "dd-MM-yyyy")
                        End If
                    End If
                End If
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If
    End Function
    ''' <summary>
    ''' Returns the job IDs of one item line, joined with " , ". If that line has no job rows at
    ''' all, it falls back to job IDs from other vouchers linked through vchitemref.
    ''' </summary>
    Function Job_Id_Adjust(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Job_Id_Adjust = ""
        Dim VchMSr As String
        Dim strsql As String
        strsql = "select distinct jobid from vchjobdetails where vchcode=" & TMPVCHCODE & " and ItemSrNo=" & TMPSRNO & " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strsql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        VchMSr = ""
        ' The fallback below runs only when the first query returns zero rows. Rows that exist but
        ' have only null job IDs give "" without trying the fallback.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Do While Not DatabaseHandles.CacheRecordset.EOF
                If DatabaseHandles.CacheRecordset.RecordCount = 1 Then
                    If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                        Job_Id_Adjust = DatabaseHandles.CacheRecordset.Fields(0).Value
                    End If
                Else
                    If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                        If Len(Trim(Job_Id_Adjust)) = 0 Then
                            Job_Id_Adjust = DatabaseHandles.CacheRecordset.Fields(0).Value
                        ElseIf Len(Trim(Job_Id_Adjust)) > 0 Then
                            Job_Id_Adjust = Job_Id_Adjust & " , " & DatabaseHandles.CacheRecordset.Fields(0).Value
                        End If
                    End If
                End If
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        Else
            ' For each vchitemref row of this voucher, the inner subquery takes one other voucher
            ' (top 1, vchcode not this voucher) with the same refcode. The outer query collects
            ' the job IDs of those vouchers. The query has no DISTINCT and no item filter, so the
            ' same ID can appear more than once.
            strsql = "select  jobid from  vchjobdetails  where vchcode in ( select (select top 1 vchcode from vchitemref as d where d.refcode = v.refcode and d.vchcode <> " & TMPVCHCODE & " ) as vch from vchitemref as v where  v.vchcode= " & TMPVCHCODE & " )"
            If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(strsql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                Do While Not DatabaseHandles.CacheRecordset.EOF
                    If DatabaseHandles.CacheRecordset.RecordCount = 1 Then
                        If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                            Job_Id_Adjust = DatabaseHandles.CacheRecordset.Fields(0).Value
                        End If
                    Else
                        If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                            If Len(Trim(Job_Id_Adjust)) = 0 Then
                                Job_Id_Adjust = DatabaseHandles.CacheRecordset.Fields(0).Value
                            ElseIf Len(Trim(Job_Id_Adjust)) > 0 Then
                                Job_Id_Adjust = Job_Id_Adjust & " , " & DatabaseHandles.CacheRecordset.Fields(0).Value
                            End If
                        End If
                    End If
                    DatabaseHandles.CacheRecordset.MoveNext()
                Loop
            End If
        End If
    End Function

    ''' <summary>
    ''' For each job row of this voucher item, a correlated subquery fetches the dated value of the
    ''' method = 1 job rows that share its refcode. The dates are formatted as dd-MM-yyyy and joined
    ''' with " , ".
    ''' </summary>
    Function Job_Id_InDate_Adjust(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Job_Id_InDate_Adjust = ""
        Dim VchMSr As String
        Dim strsql As String
        ' The outer select has no DISTINCT, so two job rows on the item with the same refcode
        ' produce the same date twice in the result.
        strsql = "  select( select distinct dated from  Vchjobdetails as q where  q.refcode =  w.refcode and method = 1"
        strsql = strsql & " )  from   Vchjobdetails as w   where vchcode = " & TMPVCHCODE & " and itemsrno = " & TMPSRNO & " "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strsql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        VchMSr = ""
        ' Null dates, which come from rows with no matching method = 1 row, are skipped.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Do While Not DatabaseHandles.CacheRecordset.EOF
                If DatabaseHandles.CacheRecordset.RecordCount = 1 Then
                    If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                        Job_Id_InDate_Adjust = Format(DatabaseHandles.CacheRecordset.Fields(0).Value, "dd-MM-yyyy")
                    End If
                Else
                    If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                        If Len(Trim(Job_Id_InDate_Adjust)) = 0 Then
                            Job_Id_InDate_Adjust = Format(DatabaseHandles.CacheRecordset.Fields(0).Value, "dd-MM-yyyy")
                        ElseIf Len(Trim(Job_Id_InDate_Adjust)) > 0 Then
                            Job_Id_InDate_Adjust = Job_Id_InDate_Adjust & " , " & Format(DatabaseHandles.CacheRecordset.Fields(0).Value, "dd-MM-yyyy")
                        End If
                    End If
                End If
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If
    End Function
    ''' <summary>
    ''' For the method = 2 job rows of the voucher, finds the vchno of a method = 1 row with the
    ''' same refcode, jobid and rectype. The query ignores TMPSRNO.
    ''' </summary>
    Function Job_Id_VchNo_Adjust(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Job_Id_VchNo_Adjust = ""
        Dim VchMSr As String
        Dim strsql As String
        strsql = " select distinct (select top 1  vchno from vchjobdetails where refcode = v.refcode and jobid = v.jobid and rectype = v.rectype and method = 1  ) as vchno from vchjobdetails as v " & _
        " where vchcode = " & TMPVCHCODE & "  and method = 2 "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strsql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        VchMSr = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' Each non-null value overwrites the previous one, so only the last value in recordset
            ' order is returned, trimmed. Earlier voucher numbers are dropped rather than joined.
            Do While Not DatabaseHandles.CacheRecordset.EOF
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                    Job_Id_VchNo_Adjust = Trim(DatabaseHandles.CacheRecordset.Fields(0).Value)
                End If
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If
    End Function

    ''' <summary>
    ''' Sums MainQty in ItemParameterDetails for one voucher item line. Parameter column colType
    ''' must hold the master code of ParamCode, and the other four Para columns must equal those in
    ''' the current row of MR. MR must therefore be positioned on a row with fields Para1 to Para5.
    ''' </summary>
    Private Function SumItemParamQty(ByVal vchcode As String, ByVal itemno As String, ByVal colType As Integer, ByVal MastercodeUnique As String, ByVal ParamCode As String, ByVal MR As ADODB.Recordset) As Object
        Dim MasterCode As String, strsql As String
        Dim Fld1Qty, Fld2Qty, Fld3Qty, Fld4Qty, Fld5Qty As Int64
        Dim bal As String = "", mqty As Double
        Dim MR1 As ADODB.Recordset
        Dim mstring1 As String = ""
        ' Vchtype 0 drops the v1 filter, and the string MastercodeUnique is converted to the Int64
        ' item group. An unmatched name gives code 0, so the filter becomes "@#@#@#0".
        MasterCode = "@#@#@#" & MasterParaName2Code(ParamCode, colType, 0, MastercodeUnique)
        MR1 = New ADODB.Recordset
        strsql = ""
        ' colType picks which of Para1 to Para5 is compared with the master code, for example 3
        ' tests Para3. A value outside 1 to 5 leaves mstring1 empty, and the Open below then has
        ' no query text.
        If colType = 1 Then
            ' vchcode and itemno are inserted without quotes, so they must hold numeric text.
            mstring1 = "Select     Sum(MainQty) as MQ   From ItemParameterDetails Where  VchCode=" & vchcode & " and ItemSrNo=" & itemno & " and Para1='" & MasterCode & "'   and Para2='" & EscapeSqlText(MR.Fields("Para2").Value) & "'   and Para3='" & EscapeSqlText(MR.Fields("Para3").Value) & "'  and Para4='" & EscapeSqlText(MR.Fields("Para4").Value) & "'  and Para5='" & EscapeSqlText(MR.Fields("Para5").Value) & "'   "
        ElseIf colType = 2 Then
            mstring1 = "Select     Sum(MainQty) as MQ   From ItemParameterDetails Where  VchCode=" & vchcode & " and ItemSrNo=" & itemno & " and Para2='" & MasterCode & "'   and Para1='" & EscapeSqlText(MR.Fields("Para1").Value) & "'   and Para3='" & EscapeSqlText(MR.Fields("Para3").Value) & "'  and Para4='" & EscapeSqlText(MR.Fields("Para4").Value) & "'  and Para5='" & EscapeSqlText(MR.Fields("Para5").Value) & "'   "
        ElseIf colType = 3 Then
            mstring1 = "Select     Sum(MainQty) as MQ   From ItemParameterDetails Where  VchCode=" & vchcode & " and ItemSrNo=" & itemno & " and Para3='" & MasterCode & "'   and Para1='" & EscapeSqlText(MR.Fields("Para1").Value) & "'  and Para2='" & EscapeSqlText(MR.Fields("Para2").Value) & "'    and Para4='" & EscapeSqlText(MR.Fields("Para4").Value) & "'  and Para5='" & EscapeSqlText(MR.Fields("Para5").Value) & "'   "
        ElseIf colType = 4 Then
            mstring1 = "Select     Sum(MainQty) as MQ   From ItemParameterDetails Where  VchCode=" & vchcode & " and ItemSrNo=" & itemno & " and Para4='" & MasterCode & "'   and Para1='" & EscapeSqlText(MR.Fields("Para1").Value) & "'  and Para2='" & EscapeSqlText(MR.Fields("Para2").Value) & "' and Para3='" & EscapeSqlText(MR.Fields("Para3").Value) & "'    and Para5='" & EscapeSqlText(MR.Fields("Para5").Value) & "'  "
        ElseIf colType = 5 Then
            mstring1 = "Select     Sum(MainQty) as MQ   From ItemParameterDetails Where  VchCode=" & vchcode & " and ItemSrNo=" & itemno & " and Para5='" & MasterCode & "'   and Para1='" & EscapeSqlText(MR.Fields("Para1").Value) & "'  and Para2='" & EscapeSqlText(MR.Fields("Para2").Value) & "'  and Para3='" & EscapeSqlText(MR.Fields("Para3").Value) & "'  and Para4='" & EscapeSqlText(MR.Fields("Para4").Value) & "'   "

        End If


        MR1.CursorLocation = CursorLocationEnum.adUseClient
        MR1.Open(mstring1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)


        ' bal stays "" when there are no rows or the sum is null, which happens when no detail row
        ' matches.
        If MR1.RecordCount > 0 Then
            If IsDBNull(MR1.Fields(0).Value) = False Then
                bal = MR1.Fields(0).Value
                ' Negative totals are flipped and rounded to the configured quantity decimals:
                ' -12.5 becomes FormatDecimal(12.5, QtyDecimal). Zero and positive sums keep the
                ' plain string conversion without that formatting.
                If MR1.Fields(0).Value < 0 Then
                    bal = FormatDecimal(MR1.Fields(0).Value * -1, AppGlobals.InventorySettings.QtyDecimal)
                End If
            End If
        End If
        MR1.Close()
        MR1 = Nothing
        Return bal
    End Function

    ''' <summary>
    ''' Turns a field value into SQL-literal text. Appending "" makes Nothing an empty string, and
    ''' each apostrophe is doubled.
    ''' </summary>
    Private Function EscapeSqlText(ByVal value As Object) As String
        Return Replace(value & "", "'", "''")
    End Function

End Class
