' These functions turn the parameter details of one voucher item, selected by voucher code and
' item serial number, into strings for a printed document. Each one runs its queries through the
' shared DatabaseHandles.Recordset2 on Connection2. Before each query it closes that recordset if
' it is open (State 1), and it leaves the recordset open afterwards, so a caller that is walking
' Recordset2 loses its position when it calls any of them. The Name functions return a single
' caption from parameterconfig. The Continue functions stack one Para11 or Para12 value per detail
' row into a {TEXT,...} token, and Param_Continuous joins up to five parameters per row into one
' line.
Imports VB = Microsoft.VisualBasic
Imports System.Drawing.Printing

Partial Public Class PrintFuntions

#Region "Must Requried Old Function"
#End Region

    ''' <summary>
    ''' Finds the caption for parameter 11 in two queries. First it reads the V11 flag of the item's
    ''' parent group; a missing row or a Null leaves mRateYn at 0. A flag of 0 selects the shared
    ''' default parameterconfig row (itemgrpcode -1), and any nonzero flag selects the group's own
    ''' row. For example, V11 = 1 returns that group's p11, while V11 Null returns the default p11.
    ''' The result is "" when the chosen row is missing or its p11 is Null.
    ''' </summary>
    Function Param11_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim mOResult As String = ""
        Dim mSql As String
        Dim mRateYn As Integer = 0

        ' The nested subqueries go from the detail rows to their item codes, then to each item's
        ' parent group, then to that group's master1 row. Only the first returned row is read,
        ' because the code never calls MoveNext.
        mSql = "select V11 from master1 where code in (select parentgrp from master1 where code in (select itemcode from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " " & " )) "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(mSql, DatabaseHandles.Connection2, 2, 3)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then mRateYn = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        If mRateYn = 0 Then
            mSql = "select p11 from parameterconfig where itemgrpcode=-1 "
        Else
            mSql = "select p11 from parameterconfig where itemgrpcode in (select parentgrp from master1 where code in (select itemcode from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " " & " )) "
        End If
        ' This second query reuses the same recordset, so the V11 result must already be copied
        ' into mRateYn before it runs.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(mSql, DatabaseHandles.Connection2, 2, 3)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then mOResult = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        Return mOResult
    End Function
    ''' <summary>
    ''' Builds one output line per detail row, ordered by srno, from the alias of each row's Para11
    ''' master code. Each value is followed by a &lt;NewRow&gt; marker, and a Null Para11 still adds
    ''' a bare marker. This keeps the number of lines equal to the number of rows: codes 5, Null, 7
    ''' give Alias(5)&lt;NewRow&gt;&lt;NewRow&gt;Alias(7)&lt;NewRow&gt;.
    ''' </summary>
    Function Param11_Alias_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim mOResult As String = ""
        Dim mSql As String
        Dim mVal As String

        mSql = "select Para11 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " order by srno"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(mSql, DatabaseHandles.Connection2, 2, 3)
        mVal = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    mVal = mVal & MasterParameterCode2Alias(DatabaseHandles.Recordset2.Fields(0).Value) & "<NewRow>"
                End If
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then mVal = mVal & "<NewRow>"
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        ' Any fetched row adds at least "<NewRow>", so only an empty result set returns "". Rows
        ' that are all Null still produce a token that holds only markers. Size and alignment come
        ' from the CharSize and CharAlign members.
        If Len(Trim(mVal)) > 0 Then mOResult = "{TEXT," & mVal & "," & CharSize & "," & CharAlign & "}"
        Return mOResult
    End Function
    ''' <summary>
    ''' Same row walk as Param11_Alias_Continue, but it maps each Para11 code through
    ''' MasterParameterCode2Name instead of the alias lookup. Null rows and empty results are
    ''' handled the same way.
    ''' </summary>
    Function Param11_Value_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim mOResult As String = ""
        Dim mSql As String
        Dim mVal As String

        mSql = "select Para11 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " order by srno"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(mSql, DatabaseHandles.Connection2, 2, 3)
        mVal = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    mVal = mVal & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields(0).Value) & "<NewRow>"
                End If
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then mVal = mVal & "<NewRow>"
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        If Len(Trim(mVal)) > 0 Then mOResult = "{TEXT," & mVal & "," & CharSize & "," & CharAlign & "}"
        Return mOResult
    End Function
    ''' <summary>
    ''' Same two-step lookup as Param11_Name, returning column p12. The group's V11 flag, not a
    ''' separate flag, still decides whether the default row (itemgrpcode -1) or the group's own row
    ''' is used.
    ''' </summary>
    Function Param12_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim mOResult As String = ""
        Dim mSql As String
        Dim mRateYn As Integer = 0

        mSql = "select V11 from master1 where code in (select parentgrp from master1 where code in (select itemcode from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " " & " )) "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(mSql, DatabaseHandles.Connection2, 2, 3)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then mRateYn = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        If mRateYn = 0 Then
            mSql = "select p12 from parameterconfig where itemgrpcode=-1 "
        Else
            mSql = "select p12 from parameterconfig where itemgrpcode in (select parentgrp from master1 where code in (select itemcode from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " " & " )) "
        End If
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(mSql, DatabaseHandles.Connection2, 2, 3)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then mOResult = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        Return mOResult
    End Function
    ''' <summary>
    ''' Para12 counterpart of Param11_Alias_Continue. It adds one alias plus a &lt;NewRow&gt; marker
    ''' per row in srno order, adds a bare marker for a Null value, and returns "" only when there
    ''' are no rows.
    ''' </summary>
    Function Param12_Alias_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim mOResult As String = ""
        Dim mSql As String
        Dim mVal As String

        mSql = "select Para12 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " order by srno"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(mSql, DatabaseHandles.Connection2, 2, 3)
        mVal = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    mVal = mVal & MasterParameterCode2Alias(DatabaseHandles.Recordset2.Fields(0).Value) & "<NewRow>"
                End If
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then mVal = mVal & "<NewRow>"
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        If Len(Trim(mVal)) > 0 Then mOResult = "{TEXT," & mVal & "," & CharSize & "," & CharAlign & "}"
        Return mOResult
    End Function
    ''' <summary>
    ''' Para12 counterpart of Param11_Value_Continue. It stacks one name per row in srno order,
    ''' ending each with &lt;NewRow&gt;.
    ''' </summary>
    Function Param12_Value_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim mOResult As String = ""
        Dim mSql As String
        Dim mVal As String
        mSql = "select Para12 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " order by srno"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(mSql, DatabaseHandles.Connection2, 2, 3)
        mVal = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    mVal = mVal & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields(0).Value) & "<NewRow>"
                End If
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then mVal = mVal & "<NewRow>"
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        If Len(Trim(mVal)) > 0 Then mOResult = "{TEXT," & mVal & "," & CharSize & "," & CharAlign & "}"
        Return mOResult
    End Function

    ''' <summary>
    ''' Joins the parameter names of every detail row into one comma-separated line. The number of
    ''' parameters per row comes from Configuration2, unless the item's group overrides it. That
    ''' count picks how many of Para1 to Para5 are joined with ":".
    ''' </summary>
    Function Param_Continuous(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim mOResult As String = ""
        Dim mSql As String
        Dim mVal As String

        Dim mNumberOfParameter As Integer
        Dim mGrid As Boolean
        Dim mPurchase As Boolean
        Dim Rs1 As New ADODB.Recordset

        ' Reads the default parameter count from V25. With no matching row, mNumberOfParameter
        ' stays at its Integer default of 0, and no row then contributes any parameter text.
        mSql = "Select V25,v26,b57,b58,v50 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' This query uses cursor type 1 (keyset), while the detail queries in this file use 2
        ' (dynamic). Both use lock type 3 (optimistic).
        DatabaseHandles.Recordset2.Open(mSql, DatabaseHandles.Connection2, 1, 3)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            mNumberOfParameter = DatabaseHandles.Recordset2.Fields("V25").Value
            mGrid = DatabaseHandles.Recordset2.Fields("b57").Value
            mPurchase = DatabaseHandles.Recordset2.Fields("b58").Value
        End If

        ' pno is the NumberOfParameter of a parameterconfig row that belongs to the item's parent
        ' group. It is Null when the group has no such row.
        mSql = "select code, B7,V11,(SELECT top 1 NumberOfParameter FROM ParameterConfig where ItemGrpCode = m.code) as pno from master1 as m where m.code in (select Parentgrp from master1 where code in (select itemcode from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "))"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(mSql, DatabaseHandles.Connection2, 1, 3)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' The group overrides the default count only when V11 equals exactly 1 and pno is
            ' present. This differs from the Name functions, which switch to the group's row for
            ' any nonzero V11.
            If DatabaseHandles.Recordset2.Fields("V11").Value = 1 AndAlso Not IsDBNull(DatabaseHandles.Recordset2.Fields("pno").Value) Then mNumberOfParameter = DatabaseHandles.Recordset2.Fields("pno").Value
        End If
        mSql = "select BCN,LotNo,BatchNo,Para1,Para2,Para3,Para4,Para5,MRP,SalePrice1,SalePrice2,SalePrice3,MainQty,"
        mSql = mSql & "AltQty,SubQty,V4,V5,TrackingID,vchtype,itemcode"
        mSql = mSql & ", (select m1.name from master1 as m1 where m1.code = (select v1 from master1 where code=itemparameterdetails.itemcode)) AS mu"
        mSql = mSql & ", (select m1.name from master1 as m1 where m1.code = (select v4 from master1 where code=itemparameterdetails.itemcode)) AS au"
        mSql = mSql & ", (select m1.name from master1 as m1 where m1.code = (select v8 from master1 where code=itemparameterdetails.itemcode)) AS su"
        mSql = mSql & " from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' The detail rows are not sorted here, unlike the Continue functions, so rows come in
        ' whatever order the database returns them.
        DatabaseHandles.Recordset2.Open(mSql, DatabaseHandles.Connection2, 2, 3)
        mVal = ""
        mOResult = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                ' Each branch adds ":" after every parameter except the last one, whether or not
                ' that parameter is Null. With a count of 3 and values Red, Null, Large, this
                ' gives "Red::Large". A count outside 1 to 5 adds nothing for the row.
                If mNumberOfParameter = 1 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then mVal = mVal & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value)
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then mVal = mVal & ""
                ElseIf mNumberOfParameter = 2 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then mVal = mVal & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value) & ":"
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then mVal = mVal & ":"
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) Then mVal = mVal & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value)
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) Then mVal = mVal & ""
                ElseIf mNumberOfParameter = 3 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then mVal = mVal & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value) & ":"
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then mVal = mVal & ":"
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) Then mVal = mVal & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value) & ":"
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) Then mVal = mVal & ":"
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) Then mVal = mVal & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para3").Value)
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) Then mVal = mVal & ""
                ElseIf mNumberOfParameter = 4 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then mVal = mVal & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value) & ":"
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then mVal = mVal & ":"
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) Then mVal = mVal & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value) & ":"
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) Then mVal = mVal & ":"
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) Then mVal = mVal & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para3").Value) & ":"
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) Then mVal = mVal & ":"
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").Value) Then mVal = mVal & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para4").Value)
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").Value) Then mVal = mVal & ""
                ElseIf mNumberOfParameter = 5 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then mVal = mVal & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value) & ":"
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then mVal = mVal & ":"
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) Then mVal = mVal & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value) & ":"
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) Then mVal = mVal & ":"
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) Then mVal = mVal & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para3").Value) & ":"
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) Then mVal = mVal & ":"
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").Value) Then mVal = mVal & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para4").Value) & ":"
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").Value) Then mVal = mVal & ":"
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para5").Value) Then mVal = mVal & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para5").Value)
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para5").Value) Then mVal = mVal & ""
                End If
                ' When there is more than one row, ", " follows every row, including the last. Two
                ' rows of "Red:M" and "Blue:L" give "Red:M, Blue:L, ". A single row gets no
                ' separator.
                If DatabaseHandles.Recordset2.RecordCount > 1 Then mVal = mVal & ", "
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        ' Unlike the Continue functions, the token uses a fixed size of 40 and alignment L. With a
        ' count of 0 and several rows, mVal holds only ", " separators, which still pass the Trim
        ' test and produce a token.
        If Len(Trim(mVal)) > 0 Then mOResult = mOResult & "{TEXT," & mVal & ",40,L}"
        Return mOResult
    End Function

End Class
