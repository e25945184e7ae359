' Looks up one saved item parameter, slots 3 to 12, and returns it as printable text: the
' parameter's name, or for slots 4 and 5 its alias. Each function picks its source from
' TMPVCHCODE. A nonzero voucher code reads the ParaN column of itemparameterdetails through the
' shared Recordset2 on Connection2. Zero reads the PN column of the BulkUBCPrint row whose SrNo is
' TMPSRNO, through QueryExecutor. The stored value is then turned into text by
' MasterParameterCode2Name or MasterParameterCode2Alias. Because each voucher lookup closes and
' reopens Recordset2, a caller must finish reading that recordset before calling any of these
' functions.
Imports System.Drawing.Printing
Imports System.Data.OleDb
Imports GALRAZO.FIFO
Imports GALRAZO.ProcessBOMDetails

Partial Public Class PrintFuntions
    ''' <summary>
    ''' Example: Param3_Value(120, 2) builds "select Para3 from itemparameterdetails where
    ''' vchcode=120 and itemsrno=2 and srno=1", because ParaSrno defaults to 1. ParaSrno picks one
    ''' of the parameter rows stored for the same voucher item, and it is ignored when TMPVCHCODE is
    ''' 0.
    ''' </summary>
    Public Function Param3_Value(TMPVCHCODE As Long, TMPSRNO As Long, Optional ParaSrno As Long = 1) As String
        'If this functions changed,Recheck functions Param1_Alias,Param2_Alias

        Param3_Value = ""
        Dim strQuery As String = ""
        Dim mDataStr As String = ""
        ' Exactly 0 is the switch between the two sources. Any other voucher code, including a
        ' negative one, goes to itemparameterdetails.
        If TMPVCHCODE <> 0 Then
            ' The three Long keys are concatenated straight into the SQL text, so they appear as
            ' plain integers. The selected column is the only part of this query that differs
            ' between the functions in this file.
            strQuery = "select Para3 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""
            ' Recordset2 is shared, so one left open by an earlier lookup or by the caller must be
            ' closed first, since ADO raises an error when Open is called on an already open
            ' recordset.
            If Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then Recordset2.Close()
            Recordset2.Open(strQuery, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            mDataStr = ""
            ' Only the current row after Open, the first match, is read. Any further rows with the
            ' same three keys are ignored.
            If Recordset2.RecordCount > 0 Then
                If Not IsDBNull(Recordset2.Fields(0).Value) Then '~~ As Para1 is Saved as Code
                    ' Field 0 is Para3 because the query selects only that column. The stored code
                    ' is turned into its master parameter name.
                    Param3_Value = MasterParameterCode2Name(Recordset2.Fields(0).Value)
                End If
            End If
        Else
            ' Only TMPSRNO is used here, matched against BulkUBCPrint.SrNo, so ParaSrno has no
            ' effect in the bulk branch.
            strQuery = "select P3 from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim rs As New ADODB.Recordset
            ' The returned recordset replaces the one created on the line before, and this branch
            ' never touches Recordset2, so a caller's use of the shared recordset is not disturbed
            ' here.
            rs = QueryExecutor.RunTmpSqlQueryReturn(strQuery, 1)
            If rs.RecordCount > 0 Then
                If Not IsDBNull(rs.Fields("P3").Value) Then '~~ As Para1 is Saved as Code
                    ' The P3 value goes to MasterParameterCode2Name unchanged, the same handling
                    ' the voucher branch gives Para3.
                    Param3_Value = MasterParameterCode2Name(rs.Fields("P3").Value)
                End If
            End If
        End If

    End Function
    ''' <summary>
    ''' Returns the alias of parameter 4 instead of its name. It uses the same two-branch lookup and
    ''' keys as Param4_Value, and it returns "" on a missing row or null.
    ''' </summary>
    Public Function Param4_Alias(TMPVCHCODE As Long, TMPSRNO As Long, Optional ParaSrno As Long = 1) As String
        Param4_Alias = ""
        Dim strQuery As String = ""
        Dim mDataStr As String = ""
        If TMPVCHCODE <> 0 Then
            strQuery = "select Para4 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""
            If Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then Recordset2.Close()
            Recordset2.Open(strQuery, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            mDataStr = ""
            If Recordset2.RecordCount > 0 Then
                If Not IsDBNull(Recordset2.Fields(0).Value) Then '~~ As Para1 is Saved as Code
                    ' For a saved voucher, the stored Para4 value goes straight to
                    ' MasterParameterCode2Alias with no extra step.
                    Param4_Alias = MasterParameterCode2Alias(Recordset2.Fields(0).Value)
                End If
            End If
        Else
            strQuery = "select P4 from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim rs As New ADODB.Recordset
            rs = QueryExecutor.RunTmpSqlQueryReturn(strQuery, 1)
            If rs.RecordCount > 0 Then
                If Not IsDBNull(rs.Fields("P4").Value) Then
                    ' The bulk P4 value first goes through MasterParaName2Code with slot 4 and the
                    ' arguments 0 and -1. The text "@#@#@#" is then placed before that result, and
                    ' the combined string is passed to MasterParameterCode2Alias. Example:
                    ' Param4_Alias(0, 7) reads P4 from the BulkUBCPrint row with SrNo=7 and
                    ' converts it this way.
                    Param4_Alias = MasterParameterCode2Alias("@#@#@#" & MasterParaName2Code(rs.Fields("P4").Value, 4, 0, -1))
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the name of parameter 4. Unlike Param4_Alias, the bulk branch passes P4 to
    ''' MasterParameterCode2Name without calling MasterParaName2Code, so a change in how P4 is
    ''' stored in BulkUBCPrint must be checked against both functions.
    ''' </summary>
    Public Function Param4_Value(TMPVCHCODE As Long, TMPSRNO As Long, Optional ParaSrno As Long = 1) As String
        Param4_Value = ""
        Dim strQuery As String = ""
        Dim mDataStr As String = ""
        If TMPVCHCODE <> 0 Then
            strQuery = "select Para4 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""
            If Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then Recordset2.Close()
            Recordset2.Open(strQuery, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            mDataStr = ""
            If Recordset2.RecordCount > 0 Then
                If Not IsDBNull(Recordset2.Fields(0).Value) Then '~~ As Para1 is Saved as Code
                    Param4_Value = MasterParameterCode2Name(Recordset2.Fields(0).Value)
                End If
            End If
        Else
            strQuery = "select P4 from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim rs As New ADODB.Recordset
            rs = QueryExecutor.RunTmpSqlQueryReturn(strQuery, 1)
            If rs.RecordCount > 0 Then
                If Not IsDBNull(rs.Fields("P4").Value) Then '~~ As Para1 is Saved as Code
                    Param4_Value = MasterParameterCode2Name(rs.Fields("P4").Value)
                End If
            End If
        End If

    End Function
    ''' <summary>
    ''' Mirrors Param4_Alias for slot 5: Para5 in the voucher table, P5 in the bulk table, and 5 as
    ''' the slot number given to MasterParaName2Code.
    ''' </summary>
    Public Function Param5_Alias(TMPVCHCODE As Long, TMPSRNO As Long, Optional ParaSrno As Long = 1) As String
        Param5_Alias = ""
        Dim strQuery As String = ""
        Dim mDataStr As String = ""
        If TMPVCHCODE <> 0 Then
            strQuery = "select Para5 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""
            If Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then Recordset2.Close()
            Recordset2.Open(strQuery, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            mDataStr = ""
            If Recordset2.RecordCount > 0 Then
                If Not IsDBNull(Recordset2.Fields(0).Value) Then '~~ As Para1 is Saved as Code
                    Param5_Alias = MasterParameterCode2Alias(Recordset2.Fields(0).Value)
                End If
            End If
        Else
            strQuery = "select P5 from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim rs As New ADODB.Recordset
            rs = QueryExecutor.RunTmpSqlQueryReturn(strQuery, 1)
            If rs.RecordCount > 0 Then
                If Not IsDBNull(rs.Fields("P5").Value) Then
                    ' The 5 passed here must match the column being read. If this line were copied
                    ' for another slot without changing it, that slot's value would be converted
                    ' against slot 5.
                    Param5_Alias = MasterParameterCode2Alias("@#@#@#" & MasterParaName2Code(rs.Fields("P5").Value, 5, 0, -1))
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Same shape as Param4_Value, reading Para5 or P5 and returning the master parameter name.
    ''' </summary>
    Public Function Param5_Value(TMPVCHCODE As Long, TMPSRNO As Long, Optional ParaSrno As Long = 1) As String
        Param5_Value = ""
        Dim strQuery As String = ""
        Dim mDataStr As String = ""
        If TMPVCHCODE <> 0 Then
            strQuery = "select Para5 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""
            If Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then Recordset2.Close()
            Recordset2.Open(strQuery, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            mDataStr = ""
            If Recordset2.RecordCount > 0 Then
                ' A null Para5 and a missing row both leave the result as "", so a caller cannot
                ' tell the two cases apart.
                If Not IsDBNull(Recordset2.Fields(0).Value) Then '~~ As Para1 is Saved as Code
                    Param5_Value = MasterParameterCode2Name(Recordset2.Fields(0).Value)
                End If
            End If
        Else
            strQuery = "select P5 from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim rs As New ADODB.Recordset
            rs = QueryExecutor.RunTmpSqlQueryReturn(strQuery, 1)
            If rs.RecordCount > 0 Then
                If Not IsDBNull(rs.Fields("P5").Value) Then '~~ As Para1 is Saved as Code
                    Param5_Value = MasterParameterCode2Name(rs.Fields("P5").Value)
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' From slot 6 on, this file has name lookups only. Each one differs from Param3_Value only in
    ''' the column it selects, here Para6 and P6.
    ''' </summary>
    Public Function Param6_Value(TMPVCHCODE As Long, TMPSRNO As Long, Optional ParaSrno As Long = 1) As String
        Param6_Value = ""
        Dim strQuery As String = ""
        Dim mDataStr As String = ""
        If TMPVCHCODE <> 0 Then
            strQuery = "select Para6 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""
            ' This close runs on every voucher lookup, so calling several ParamN functions in a
            ' row for one item reopens Recordset2 each time, once per slot.
            If Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then Recordset2.Close()
            Recordset2.Open(strQuery, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            mDataStr = ""
            If Recordset2.RecordCount > 0 Then
                If Not IsDBNull(Recordset2.Fields(0).Value) Then '~~ As Para1 is Saved as Code
                    Param6_Value = MasterParameterCode2Name(Recordset2.Fields(0).Value)
                End If
            End If

        Else
            strQuery = "select P6 from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim rs As New ADODB.Recordset
            rs = QueryExecutor.RunTmpSqlQueryReturn(strQuery, 1)
            If rs.RecordCount > 0 Then
                ' The field name in this lookup must agree with the column in the bulk query
                ' above. ADO raises an error when Fields is asked for a name the recordset does
                ' not contain.
                If Not IsDBNull(rs.Fields("P6").Value) Then '~~ As Para1 is Saved as Code
                    Param6_Value = MasterParameterCode2Name(rs.Fields("P6").Value)
                End If
            End If
        End If

    End Function
    ''' <summary>
    ''' Reads Para7 or P7 and returns the name, with the same keys and empty-result rules as
    ''' Param3_Value.
    ''' </summary>
    Public Function Param7_Value(TMPVCHCODE As Long, TMPSRNO As Long, Optional ParaSrno As Long = 1) As String
        Param7_Value = ""
        Dim strQuery As String = ""
        Dim mDataStr As String = ""
        If TMPVCHCODE <> 0 Then
            strQuery = "select Para7 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""
            If Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then Recordset2.Close()
            Recordset2.Open(strQuery, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            mDataStr = ""
            If Recordset2.RecordCount > 0 Then
                ' The voucher branch reads by position (Fields(0)) and the bulk branch reads by
                ' name, so renaming the selected column only affects the bulk branch's lookup.
                If Not IsDBNull(Recordset2.Fields(0).Value) Then '~~ As Para1 is Saved as Code
                    Param7_Value = MasterParameterCode2Name(Recordset2.Fields(0).Value)
                End If
            End If
        Else
            strQuery = "select P7 from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim rs As New ADODB.Recordset
            rs = QueryExecutor.RunTmpSqlQueryReturn(strQuery, 1)
            If rs.RecordCount > 0 Then
                If Not IsDBNull(rs.Fields("P7").Value) Then '~~ As Para1 is Saved as Code
                    Param7_Value = MasterParameterCode2Name(rs.Fields("P7").Value)
                End If
            End If
        End If

    End Function
    ''' <summary>
    ''' Reads Para8 or P8 and returns the name. A zero voucher code makes ParaSrno irrelevant.
    ''' </summary>
    Public Function Param8_Value(TMPVCHCODE As Long, TMPSRNO As Long, Optional ParaSrno As Long = 1) As String
        Param8_Value = ""
        Dim strQuery As String = ""
        Dim mDataStr As String = ""
        If TMPVCHCODE <> 0 Then
            strQuery = "select Para8 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""
            If Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then Recordset2.Close()
            Recordset2.Open(strQuery, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            mDataStr = ""
            If Recordset2.RecordCount > 0 Then
                If Not IsDBNull(Recordset2.Fields(0).Value) Then '~~ As Para1 is Saved as Code
                    Param8_Value = MasterParameterCode2Name(Recordset2.Fields(0).Value)
                End If
            End If
        Else
            ' Example: Param8_Value(0, 15) builds "select P8 from BulkUBCPrint where SrNo=15".
            strQuery = "select P8 from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim rs As New ADODB.Recordset
            rs = QueryExecutor.RunTmpSqlQueryReturn(strQuery, 1)
            If rs.RecordCount > 0 Then
                If Not IsDBNull(rs.Fields("P8").Value) Then '~~ As Para1 is Saved as Code
                    Param8_Value = MasterParameterCode2Name(rs.Fields("P8").Value)
                End If
            End If
        End If

    End Function
    ''' <summary>
    ''' Reads Para9 or P9 and returns the name through MasterParameterCode2Name.
    ''' </summary>
    Public Function Param9_Value(TMPVCHCODE As Long, TMPSRNO As Long, Optional ParaSrno As Long = 1) As String
        Param9_Value = ""
        Dim strQuery As String = ""
        Dim mDataStr As String = ""
        If TMPVCHCODE <> 0 Then
            strQuery = "select Para9 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""
            If Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then Recordset2.Close()
            Recordset2.Open(strQuery, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            mDataStr = ""
            If Recordset2.RecordCount > 0 Then
                If Not IsDBNull(Recordset2.Fields(0).Value) Then '~~ As Para1 is Saved as Code
                    ' The value is passed as the raw field value, not converted to a string first.
                    ' Any conversion is left to MasterParameterCode2Name.
                    Param9_Value = MasterParameterCode2Name(Recordset2.Fields(0).Value)
                End If
            End If
        Else
            strQuery = "select P9 from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim rs As New ADODB.Recordset
            rs = QueryExecutor.RunTmpSqlQueryReturn(strQuery, 1)
            If rs.RecordCount > 0 Then
                If Not IsDBNull(rs.Fields("P9").Value) Then '~~ As Para1 is Saved as Code
                    Param9_Value = MasterParameterCode2Name(rs.Fields("P9").Value)
                End If
            End If
        End If

    End Function
    ''' <summary>
    ''' Reads Para10 or P10. Its structure is identical to the single-digit slots.
    ''' </summary>
    Public Function Param10_Value(TMPVCHCODE As Long, TMPSRNO As Long, Optional ParaSrno As Long = 1) As String
        Param10_Value = ""
        Dim strQuery As String = ""
        Dim mDataStr As String = ""
        If TMPVCHCODE <> 0 Then
            ' Example: Param10_Value(88, 3, 2) builds "select Para10 from itemparameterdetails
            ' where vchcode=88 and itemsrno=3 and srno=2".
            strQuery = "select Para10 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""
            If Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then Recordset2.Close()
            Recordset2.Open(strQuery, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            mDataStr = ""
            If Recordset2.RecordCount > 0 Then
                If Not IsDBNull(Recordset2.Fields(0).Value) Then '~~ As Para1 is Saved as Code
                    Param10_Value = MasterParameterCode2Name(Recordset2.Fields(0).Value)
                End If
            End If
        Else
            strQuery = "select P10 from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim rs As New ADODB.Recordset
            rs = QueryExecutor.RunTmpSqlQueryReturn(strQuery, 1)
            If rs.RecordCount > 0 Then
                If Not IsDBNull(rs.Fields("P10").Value) Then '~~ As Para1 is Saved as Code
                    Param10_Value = MasterParameterCode2Name(rs.Fields("P10").Value)
                End If
            End If
        End If

    End Function
    ''' <summary>
    ''' Reads Para11 or P11 and returns the name, or "" when nothing usable is stored.
    ''' </summary>
    Public Function Param11_Value(TMPVCHCODE As Long, TMPSRNO As Long, Optional ParaSrno As Long = 1) As String
        Param11_Value = ""
        Dim strQuery As String = ""
        Dim mDataStr As String = ""
        If TMPVCHCODE <> 0 Then
            strQuery = "select Para11 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""
            If Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then Recordset2.Close()
            Recordset2.Open(strQuery, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            mDataStr = ""
            If Recordset2.RecordCount > 0 Then
                If Not IsDBNull(Recordset2.Fields(0).Value) Then '~~ As Para1 is Saved as Code
                    Param11_Value = MasterParameterCode2Name(Recordset2.Fields(0).Value)
                End If
            End If
        Else
            ' As in every bulk branch, the row is chosen by SrNo alone, so one BulkUBCPrint row
            ' carries all slots P3 to P12 for that serial number.
            strQuery = "select P11 from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim rs As New ADODB.Recordset
            rs = QueryExecutor.RunTmpSqlQueryReturn(strQuery, 1)
            If rs.RecordCount > 0 Then
                If Not IsDBNull(rs.Fields("P11").Value) Then '~~ As Para1 is Saved as Code
                    Param11_Value = MasterParameterCode2Name(rs.Fields("P11").Value)
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Reads Para12 or P12, the highest slot handled in this file, and returns the name.
    ''' </summary>
    Public Function Param12_Value(TMPVCHCODE As Long, TMPSRNO As Long, Optional ParaSrno As Long = 1) As String
        Param12_Value = ""
        Dim strQuery As String = ""
        Dim mDataStr As String = ""
        If TMPVCHCODE <> 0 Then
            strQuery = "select Para12 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""
            If Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then Recordset2.Close()
            Recordset2.Open(strQuery, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            mDataStr = ""
            If Recordset2.RecordCount > 0 Then
                If Not IsDBNull(Recordset2.Fields(0).Value) Then '~~ As Para1 is Saved as Code
                    Param12_Value = MasterParameterCode2Name(Recordset2.Fields(0).Value)
                End If
            End If

        Else
            ' Only the column name changes from the other bulk queries. The table, key and
            ' executor call stay the same, so a change to BulkUBCPrint's key must be repeated in
            ' every function above.
            strQuery = "select P12 from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim rs As New ADODB.Recordset
            rs = QueryExecutor.RunTmpSqlQueryReturn(strQuery, 1)
            If rs.RecordCount > 0 Then
                If Not IsDBNull(rs.Fields("P12").Value) Then '~~ As Para1 is Saved as Code
                    ' The P12 value is converted to its name exactly as in the voucher branch, so
                    ' both sources are expected to hold the same kind of parameter code for this
                    ' slot.
                    Param12_Value = MasterParameterCode2Name(rs.Fields("P12").Value)
                End If
            End If
        End If
    End Function
End Class
