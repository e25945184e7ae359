' Builds display strings for one voucher line item from database lookups, for use in printed
' output. Every function runs its queries on the shared DatabaseHandles.Recordset2 over
' Connection2 and closes it before each new query. A call therefore replaces whatever Recordset2
' held, and callers must not rely on its contents across these calls. The two RefNo functions take
' a parameter count from configuration, which the item's parent group can override. They then join
' each reference row's number, named parameters, quantities with unit names, an optional due date
' and a track id into one string with " ; " after each row. The alias functions read a selected
' name from TRAN2 and turn it into unit names. One helper evaluates arithmetic text, and one
' totals points.
Imports System.Data.OleDb
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Drawing.Printing
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns one segment for each VchItemRef row with Method = 1 for the given voucher code and
    ''' item serial number, in RefCode order. When no such rows exist it returns an empty string.
    ''' </summary>
    Function RefNo_Param_Qty_TrackId(ByVal TMPVCHCODE As Long, ByVal Srno As Long) As String
        Dim Rstr As String = ""
        Dim mcr As Integer
        ' Only V25 of this configuration row is used, as the default number of parameter columns
        ' to print. If no row comes back, mcr stays 0.
        Dim gs As String = "Select V25,v26,b57,b58,v50 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        ' The shared recordset is closed when its State is 1 so that it can be opened again for
        ' this query.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(gs, DatabaseHandles.Connection2, 1, 3)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            mcr = DatabaseHandles.Recordset2.Fields("V25").Value
        End If
        ' Finds the parent groups of the items on this voucher line, together with each group's
        ' NumberOfParameter from ParameterConfig, returned as pno.
        gs = "select code, B7,V11,(SELECT top 1 NumberOfParameter FROM ParameterConfig where ItemGrpCode = m.code) as pno from master1 as m where m.code in (select Parentgrp from master1 where code in (select itemcode from VchItemRef where vchcode=" & TMPVCHCODE & " and itemsrno=" & Srno & "))"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(gs, DatabaseHandles.Connection2, 1, 3)
        ' Only the first returned row is examined. When its V11 is 1 and pno is not null, pno
        ' replaces the configured count; otherwise V25 stands.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If DatabaseHandles.Recordset2.Fields("V11").Value = 1 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("pno").Value) Then mcr = DatabaseHandles.Recordset2.Fields("pno").Value
            End If
        End If
        Dim s21 As Boolean
        Dim s22 As Boolean
        Dim s23 As Boolean
        Dim s24 As Boolean
        Dim s25 As Boolean
        ' Turns the count into flags for Para1 through ParaN. For example, mcr = 3 sets s21, s22
        ' and s23, so Para1 to Para3 are printed. Any value outside 1 to 5, including 0, leaves
        ' all flags False, and no parameter columns are printed.
        If mcr = 1 Then
            s21 = True
        Else
            If mcr = 2 Then
                s21 = True
                s22 = True
            Else
                If mcr = 3 Then
                    s21 = True
                    s22 = True
                    s23 = True
                Else
                    If mcr = 4 Then
                        s21 = True
                        s22 = True
                        s23 = True
                        s24 = True
                    Else
                        If mcr = 5 Then
                            s21 = True
                            s22 = True
                            s23 = True
                            s24 = True
                            s25 = True
                        End If
                    End If
                End If
            End If
        End If
        ' The inner query takes each reference row's quantities and the item's v1, v4 and v8
        ' codes. The outer query turns those codes into the unit names MU, AU and SU.
        gs = "select *,(select name from master1 where code=MCode) as MU "
        gs = gs + " ,(select name from master1 where code=ACode) as AU "
        gs = gs + " ,(select name from master1 where code=SCode) as SU "
        gs = gs + " from ("
        gs = gs + " select refcode,RefNo,T4 as TrackId"
        gs = gs + " ,Para1,Para2,Para3,Para4,Para5,MainQty,AltQty,SubQty "
        gs = gs + " ,(select v1 from master1 where code=VchItemRef.ItemCode) as MCode"
        gs = gs + " ,(select v4 from master1 where code=VchItemRef.ItemCode) as ACode"
        gs = gs + " ,(select v8 from master1 where code=VchItemRef.ItemCode) as SCode"
        gs = gs + " from VchItemRef"
        gs = gs & " where VchCode=" & TMPVCHCODE & " and ItemSrNo=" & Srno & " and Method =1) as m order by RefCode "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(gs, DatabaseHandles.Connection2, 2, 3)
        Dim rsval As String = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Each row appends RefNo, then one ", " slot for each enabled parameter, then the
            ' quantities, the track id and a closing " ; ". Example with mcr = 3: RefNo R1, Para1
            ' naming X, Para2 null, Para3 naming Y, MU Pcs, AU null and no TrackId give "R1, X, ,
            ' Y, q(Pcs),  ; ", where q is KPMainQtyFormat's output.
            Do Until DatabaseHandles.Recordset2.EOF
                If IsDBNull(DatabaseHandles.Recordset2.Fields("RefNo").Value) = False Then
                    rsval = rsval & "" & DatabaseHandles.Recordset2.Fields("RefNo").Value
                End If

                If s21 = True Then
                    ' A non-null parameter is a code, turned into its name by
                    ' MasterParameterCode2Name. A null one still adds an empty ", " slot so that
                    ' the later columns keep their positions.
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) = False Then
                        rsval = rsval + ", " + MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value)
                    End If

                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) = True Then
                        rsval = rsval + ", "
                    End If
                End If

                If s22 = True Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) = False Then
                        rsval = rsval + ", " + MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value)
                    End If

                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) = True Then
                        rsval = rsval + ", "
                    End If
                End If

                If s23 = True Then

                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) = False Then
                        rsval = rsval + ", " + MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para3").Value)
                    End If

                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) = True Then
                        rsval = rsval + ", "
                    End If
                End If

                If s24 = True Then

                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").Value) = False Then
                        rsval = rsval + ", " + MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para4").Value)
                    End If

                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").Value) = True Then
                        rsval = rsval + ", "
                    End If
                End If

                If s25 = True Then

                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para5").Value) = False Then
                        rsval = rsval + ", " + MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para5").Value)
                    End If

                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para5").Value) = True Then
                        rsval = rsval + ", "
                    End If
                End If

                ' The main quantity is printed in every row, followed by its unit name in
                ' brackets.
                rsval = rsval & ", " & KPMainQtyFormat(DatabaseHandles.Recordset2.Fields("MainQty").Value) & "(" & DatabaseHandles.Recordset2.Fields("MU").Value & ")"
                ' The alternate quantity is printed only when AU is present and differs from MU.
                ' The sub quantity is checked only inside that branch, when SU is present and
                ' differs from AU. So when MU equals AU the sub quantity is never shown, even if
                ' SU differs.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("AU").Value) AndAlso DatabaseHandles.Recordset2.Fields("MU").Value <> DatabaseHandles.Recordset2.Fields("AU").Value Then
                    rsval = rsval & ", " & KPAltQtyFormat(DatabaseHandles.Recordset2.Fields("AltQty").Value) & "(" & DatabaseHandles.Recordset2.Fields("AU").Value & ")"
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("SU").Value) AndAlso DatabaseHandles.Recordset2.Fields("AU").Value <> DatabaseHandles.Recordset2.Fields("SU").Value Then
                        rsval = rsval & ", " & KPSubQtyFormat(DatabaseHandles.Recordset2.Fields("SubQty").Value) & "(" & DatabaseHandles.Recordset2.Fields("SU").Value & ")"
                    End If
                End If
                ' A missing track id still leaves an empty ", " slot before the row terminator.
                If IsDBNull(DatabaseHandles.Recordset2.Fields("TrackId").Value) = False Then
                    rsval = rsval & ", " & DatabaseHandles.Recordset2.Fields("TrackId").Value
                End If
                If IsDBNull(DatabaseHandles.Recordset2.Fields("TrackId").Value) = True Then
                    rsval = rsval + ", "
                End If
                ' Every row's text ends with " ; ", the last row included, so a non-empty result
                ' always carries a trailing separator.
                rsval = rsval & " ; "
                ' MoveNext must stay last in the loop body. That way every field read above
                ' belongs to the current row, and the loop reaches EOF.
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        Rstr = rsval
        Return Rstr
    End Function

    ''' <summary>
    ''' Builds the same per-row text as RefNo_Param_Qty_TrackId, with the reference's DueDate placed
    ''' between the quantities and the track id.
    ''' </summary>
    Function RefNo_Param_Qty_DueDate_TrackId(ByVal TMPVCHCODE As Long, ByVal Srno As Long) As String
        Dim Rstr As String = ""
        Dim mcr As Integer
        Dim gs As String = "Select V25,v26,b57,b58,v50 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(gs, DatabaseHandles.Connection2, 1, 3)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            mcr = DatabaseHandles.Recordset2.Fields("V25").Value
        End If
        gs = "select code, B7,V11,(SELECT top 1 NumberOfParameter FROM ParameterConfig where ItemGrpCode = m.code) as pno from master1 as m where m.code in (select Parentgrp from master1 where code in (select itemcode from VchItemRef where vchcode=" & TMPVCHCODE & " and itemsrno=" & Srno & "))"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(gs, DatabaseHandles.Connection2, 1, 3)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' As in the sibling function, only the first parent-group row's V11 and pno can change
            ' the count taken from V25.
            If DatabaseHandles.Recordset2.Fields("V11").Value = 1 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("pno").Value) Then mcr = DatabaseHandles.Recordset2.Fields("pno").Value
            End If
        End If
        Dim s21 As Boolean
        Dim s22 As Boolean
        Dim s23 As Boolean
        Dim s24 As Boolean
        Dim s25 As Boolean
        ' Same mapping from count to flags: 1 to 5 enables Para1 up to that ParaN, and any other
        ' value prints no parameters.
        If mcr = 1 Then
            s21 = True
        Else
            If mcr = 2 Then
                s21 = True
                s22 = True
            Else
                If mcr = 3 Then
                    s21 = True
                    s22 = True
                    s23 = True
                Else
                    If mcr = 4 Then
                        s21 = True
                        s22 = True
                        s23 = True
                        s24 = True
                    Else
                        If mcr = 5 Then
                            s21 = True
                            s22 = True
                            s23 = True
                            s24 = True
                            s25 = True
                        End If
                    End If
                End If
            End If
        End If
        gs = "select *,(select name from master1 where code=MCode) as MU "
        gs = gs + " ,(select name from master1 where code=ACode) as AU "
        gs = gs + " ,(select name from master1 where code=SCode) as SU "
        gs = gs + " from ("
        ' DueDate is the only column added to the inner select compared with
        ' RefNo_Param_Qty_TrackId. The rest of the query is unchanged.
        gs = gs + " select refcode,RefNo,DueDate,T4 as TrackId"
        gs = gs + " ,Para1,Para2,Para3,Para4,Para5,MainQty,AltQty,SubQty "
        gs = gs + " ,(select v1 from master1 where code=VchItemRef.ItemCode) as MCode"
        gs = gs + " ,(select v4 from master1 where code=VchItemRef.ItemCode) as ACode"
        gs = gs + " ,(select v8 from master1 where code=VchItemRef.ItemCode) as SCode"
        gs = gs + " from VchItemRef"
        gs = gs & " where VchCode=" & TMPVCHCODE & " and ItemSrNo=" & Srno & " and Method =1) as m order by RefCode "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(gs, DatabaseHandles.Connection2, 2, 3)
        Dim rsval As String = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do Until DatabaseHandles.Recordset2.EOF
                If IsDBNull(DatabaseHandles.Recordset2.Fields("RefNo").Value) = False Then
                    rsval = rsval & "" & DatabaseHandles.Recordset2.Fields("RefNo").Value
                End If

                If s21 = True Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) = False Then
                        rsval = rsval + ", " + MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value)
                    End If

                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) = True Then
                        rsval = rsval + ", "
                    End If
                End If

                If s22 = True Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) = False Then
                        rsval = rsval + ", " + MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value)
                    End If

                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) = True Then
                        rsval = rsval + ", "
                    End If
                End If

                If s23 = True Then

                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) = False Then
                        rsval = rsval + ", " + MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para3").Value)
                    End If

                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) = True Then
                        rsval = rsval + ", "
                    End If
                End If

                If s24 = True Then

                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").Value) = False Then
                        rsval = rsval + ", " + MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para4").Value)
                    End If

                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").Value) = True Then
                        rsval = rsval + ", "
                    End If
                End If

                If s25 = True Then

                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para5").Value) = False Then
                        rsval = rsval + ", " + MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para5").Value)
                    End If

                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para5").Value) = True Then
                        rsval = rsval + ", "
                    End If
                End If


                rsval = rsval & ", " & KPMainQtyFormat(DatabaseHandles.Recordset2.Fields("MainQty").Value) & "(" & DatabaseHandles.Recordset2.Fields("MU").Value & ")"
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("AU").Value) AndAlso DatabaseHandles.Recordset2.Fields("MU").Value <> DatabaseHandles.Recordset2.Fields("AU").Value Then
                    rsval = rsval & ", " & KPAltQtyFormat(DatabaseHandles.Recordset2.Fields("AltQty").Value) & "(" & DatabaseHandles.Recordset2.Fields("AU").Value & ")"
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("SU").Value) AndAlso DatabaseHandles.Recordset2.Fields("AU").Value <> DatabaseHandles.Recordset2.Fields("SU").Value Then
                        rsval = rsval & ", " & KPSubQtyFormat(DatabaseHandles.Recordset2.Fields("SubQty").Value) & "(" & DatabaseHandles.Recordset2.Fields("SU").Value & ")"
                    End If
                End If
                ' DueDate is written as a two-digit day, two-digit month and four-digit year
                ' joined by dashes. A null date leaves an empty ", " slot so that the track id
                ' keeps its position.
                If IsDBNull(DatabaseHandles.Recordset2.Fields("DueDate").Value) = False Then
                    rsval = rsval & ", " & Format(DatabaseHandles.Recordset2.Fields("DueDate").Value, "dd-MM-yyyy")
                End If
                If IsDBNull(DatabaseHandles.Recordset2.Fields("DueDate").Value) = True Then
                    rsval = rsval + ", "
                End If
                If IsDBNull(DatabaseHandles.Recordset2.Fields("TrackId").Value) = False Then
                    rsval = rsval & ", " & DatabaseHandles.Recordset2.Fields("TrackId").Value
                End If
                If IsDBNull(DatabaseHandles.Recordset2.Fields("TrackId").Value) = True Then
                    rsval = rsval + ", "
                End If
                ' The track id follows the due date, and the row closes with " ; ", as in the
                ' sibling function.
                rsval = rsval & " ; "
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        Rstr = rsval
        Return Rstr
    End Function

    ''' <summary>
    ''' Returns the T32 text of the TRAN2 row with TRANTYPE = 1 for this voucher and serial number.
    ''' It returns an empty string when there is no row or T32 is null, and only the first row is
    ''' read.
    ''' </summary>
    Public Function Item_Alias_Selected(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Rstr As String = ""
        Dim val As String
        Dim gs1 As String = "SELECT " & "T32" & " FROM TRAN2 " _
                                     & "WHERE TRANTYPE=1 " _
                                     & "AND SRNO = " & TMPSRNO _
                                     & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(gs1, DatabaseHandles.Connection2, 2, 3)
        val = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Fields(0) is T32 because it is the only selected column.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Rstr = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Return Rstr
    End Function

    ''' <summary>
    ''' Resolves the T32 name of this voucher line to a master code. It then returns the name of the
    ''' master referenced by that record's v1 column, the same column the RefNo functions read as
    ''' the main unit code.
    ''' </summary>
    Function Item_Alias_Selected_MUnit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Rstr As String = ""
        Dim Ccode As Long = 0
        Dim gs1 As String = "SELECT " & "T32" & " FROM TRAN2 " _
                                     & "WHERE TRANTYPE=1 " _
                                     & "AND SRNO = " & TMPSRNO _
                                     & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' Both queries share Recordset2, so the T32 value must be turned into Ccode before the
        ' second Open closes this result.
        DatabaseHandles.Recordset2.Open(gs1, DatabaseHandles.Connection2, 2, 3)
        Dim val As String = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ' MasterName2Code receives the name with arguments 6 and 0, and 6 is also the
                ' mastertype filter of the next query. When no row or a null name comes back,
                ' Ccode stays 0 and the next query runs with code = 0.
                Ccode = AppGlobals.MasterData.MasterName2Code(DatabaseHandles.Recordset2.Fields(0).Value, 6, 0)
            End If
        End If
        ' A two-step lookup: the mastertype 6 record with code Ccode supplies v1, and the master
        ' whose code is that v1 supplies the returned name. If nothing matches, the empty string
        ' is returned.
        gs1 = "select name from master1 as m1 where code in (select v1 from master1 where mastertype=6 and code=" & Ccode & ")"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(gs1, DatabaseHandles.Connection2, 2, 3)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Rstr = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Return Rstr
    End Function

    ''' <summary>
    ''' Same as Item_Alias_Selected_MUnit, except that the second lookup follows v4, the column the
    ''' RefNo functions use for the alternate unit code.
    ''' </summary>
    Function Item_Alias_Selected_AUnit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Rstr As String = ""
        Dim Ccode As Long = 0
        Dim gs1 As String = "SELECT " & "T32" & " FROM TRAN2 " _
                                     & "WHERE TRANTYPE=1 " _
                                     & "AND SRNO = " & TMPSRNO _
                                     & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(gs1, DatabaseHandles.Connection2, 2, 3)
        Dim val As String = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ' Resolved before the recordset is reopened; Ccode stays 0 when T32 is missing or
                ' null.
                Ccode = AppGlobals.MasterData.MasterName2Code(DatabaseHandles.Recordset2.Fields(0).Value, 6, 0)
            End If
        End If
        ' Returns the name of the master whose code is the v4 of the resolved mastertype 6 record,
        ' or an empty string when none exists.
        gs1 = "select name from master1 as m1 where code in (select v4 from master1 where mastertype=6 and code=" & Ccode & ")"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(gs1, DatabaseHandles.Connection2, 2, 3)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Rstr = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Return Rstr
    End Function


    ''' <summary>
    ''' Same pattern again, following v8, the column the RefNo functions use for the sub unit code.
    ''' </summary>
    Function Item_Alias_Selected_SUnit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Rstr As String = ""
        Dim Ccode As Long = 0
        Dim gs1 As String = "SELECT " & "T32" & " FROM TRAN2 " _
                                     & "WHERE TRANTYPE=1 " _
                                     & "AND SRNO = " & TMPSRNO _
                                     & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(gs1, DatabaseHandles.Connection2, 2, 3)
        Dim val As String = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Ccode = AppGlobals.MasterData.MasterName2Code(DatabaseHandles.Recordset2.Fields(0).Value, 6, 0)
            End If
        End If
        ' Returns the name of the master whose code is the v8 of the resolved mastertype 6 record,
        ' or an empty string when none exists.
        gs1 = "select name from master1 as m1 where code in (select v8 from master1 where mastertype=6 and code=" & Ccode & ")"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(gs1, DatabaseHandles.Connection2, 2, 3)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Rstr = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Return Rstr
    End Function

    Public Function EvaluateExpression(ByVal expression As String) As Double
        ' A new, empty DataTable hosts Compute. Because it has no columns, the expression can hold
        ' only literals, operators and functions, not column references.
        Dim dt As DataTable = New DataTable()
        Dim value As Object = dt.Compute(expression, String.Empty)
        Return Convert.ToDouble(value)
    End Function


    ''' <summary>
    ''' Returns the total PointsVal of VchPoints rows with method = 1 for this voucher, formatted to
    ''' 2 decimal places by NumberToWords.FormatAmount2 and printed without a sign.
    ''' </summary>
    Function CLP_Point_Earned_Amt(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' Default result: SUM over no matching rows gives a single null ernpnt, so the null check
        ' below leaves this formatted zero in place.
        Dim Rstr As String = NumberToWords.FormatAmount2(0, 2)


        Dim gs1 As String = "select Sum(PointsVal) as ernpnt From VchPoints Where vchcode=" & TMPVCHCODE & " and method=1 "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(gs1, DatabaseHandles.Connection2, 2, 3)

        Dim val As String = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If IsDBNull(DatabaseHandles.Recordset2.Fields("ernpnt").Value) = False Then

                Rstr = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields("ernpnt").Value, 2)
                ' A negative total is printed without its sign. For example, a sum of -12.5 is
                ' passed as 12.5, so the result is always the size of the total.
                If DatabaseHandles.Recordset2.Fields("ernpnt").Value < 0 Then
                    Rstr = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields("ernpnt").Value * -1, 2)
                End If
            End If

        End If

        Return Rstr


    End Function
   
End Class
