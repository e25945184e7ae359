' Answers questions about the account master table master1 and about item MRP stock for the rest
' of MasterService. Each method builds a SQL string from its numeric arguments and runs it as an
' ADODB recordset over DatabaseHandles.Connection2. Account rows (mastertype=2) are read directly.
' Group rows (mastertype=1) are tested against fixed sets of group codes through their ParentGrp
' links, and most methods climb further up that hierarchy. getSurDrCrCashBankAccGrp reuses the
' shared DatabaseHandles.Recordset2, while the other methods create their own recordsets.
' CheckMRPRowCount hands a price set back through ByRef parameters, and UpdateRelease applies a
' schema change keyed on a release string.
Imports System.Collections.ObjectModel 'For Collection 
Imports System.Data.SqlClient


Partial Public Class MasterService

#Region "Objects"

    ''' <summary>
    ''' Returns the T12 value of the account row (mastertype=2) whose code equals tempAccCode,
    ''' reading only the first row found. It returns an empty string both when no such account
    ''' exists and when T12 is null, so callers cannot tell those two cases apart.
    ''' </summary>
    Public Function CheckAccITPAN(ByVal tempAccCode As Int64) As String

        Dim result As String = ""

        Dim rs13 As ADODB.Recordset
        Dim tmpstrrs13 As String
        tmpstrrs13 = "select T12,code from master1 where  mastertype=2 and code = " & tempAccCode & " "
        rs13 = New ADODB.Recordset
        ' A client-side cursor makes RecordCount an actual row count, which the > 0 test below
        ' relies on; a server-side cursor may report -1 instead.
        rs13.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If rs13.State = 1 Then rs13.Close()
        rs13.Open(tmpstrrs13, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If rs13.RecordCount > 0 Then
            If Not IsDBNull(rs13.Fields("T12").Value) Then
                result = rs13.Fields("T12").Value
            Else
                result = ""
            End If
        End If
        Return result
    End Function


    ''' <summary>
    ''' Tells whether a group is 118 or has 118 as its direct parent. Only the group itself and its
    ''' immediate ParentGrp are compared; no higher ancestor is read.
    ''' </summary>
    Public Function getDutiesAndTaxesAccountGrp(ByVal tempAccGrpCode As Int64) As Boolean

        Dim flag As Boolean = False
        Dim rs1 As ADODB.Recordset
        rs1 = New ADODB.Recordset
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Dim chk1 As Integer

        ' Every branch that finds a row either exits or sets chk1 to 2, which ends the loop after
        ' Next. A second pass therefore runs only when the first query returned no row, and it
        ' repeats the same query.
        For chk1 = 0 To 1
            Dim rs2 As ADODB.Recordset
            Dim temprs1 As String

            rs2 = New ADODB.Recordset
            rs2.CursorLocation = ADODB.CursorLocationEnum.adUseClient

            temprs1 = "select ParentGrp,code from master1 where  mastertype=1 and code = " & tempAccGrpCode & " "

            If rs1.State = 1 Then rs1.Close()
            rs1.Open(temprs1, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

            If rs1.RecordCount > 0 Then
                ' This test runs before the code checks, so a group whose ParentGrp is 0 gives
                ' False even if its own code is 118.
                If rs1.Fields("ParentGrp").Value = 0 Then
                    Exit For
                ElseIf rs1.Fields("Code").Value = 118 Then
                    chk1 = 2
                    flag = True
                ElseIf rs1.Fields("ParentGrp").Value = 118 Then
                    chk1 = 2
                    flag = True
                Else
                    chk1 = 2
                    ' A group that neither is 118 nor has parent 118 ends the search with False;
                    ' the code assigned here is the group's own code and is not queried again.
                    tempAccGrpCode = rs1.Fields("Code").Value

                End If
            End If
        Next

        Return flag

    End Function

    ''' <summary>
    ''' Tells whether a group is one of 112, 128, 111, 117 or 116, or has one of them anywhere among
    ''' its first 21 ancestors.
    ''' </summary>
    Public Function getSurDrCrCashBankAccGrp(ByVal tempAccGrpCode As Int64) As Boolean

        Dim flag As Boolean = False
        Dim tempVar As Int64

        ' Listed codes match without touching the database.
        If tempAccGrpCode = 112 Or tempAccGrpCode = 128 Or tempAccGrpCode = 111 Or tempAccGrpCode = 117 Or tempAccGrpCode = 116 Then
            flag = True
            Return flag
        End If
        tempVar = tempAccGrpCode

        Dim chk As Integer

        ' Each pass reads the parent of tempVar and then moves tempVar up to that parent. For
        ' example, group 200 with parent 150, and 150 with parent 112, gives 150 on the first pass
        ' (no match, climb) and 112 on the second pass (True).
        For chk = 0 To 20
            ' This is the shared recordset from DatabaseHandles, not a new one; closing it here
            ' discards whatever another caller had left open on it.
            Dim rs As ADODB.Recordset = DatabaseHandles.Recordset2
            Dim tmprs As String

            tmprs = "select parentgrp  from master1 where  mastertype=1 and code = " & tempVar & " "
            If rs.State = 1 Then rs.Close()

            rs.Open(tmprs, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            ' When a code has no group row, for example after climbing to parent 0, the remaining
            ' passes rerun the same query and the result stays False.
            If Not rs.RecordCount = 0 Then
                While Not rs.EOF
                    If rs.Fields("parentgrp").Value = 112 Or rs.Fields("parentgrp").Value = 128 Or rs.Fields("parentgrp").Value = 111 Or rs.Fields("parentgrp").Value = 117 Or rs.Fields("parentgrp").Value = 116 Then
                        flag = True
                        Return flag
                    Else
                        tempVar = rs.Fields("parentgrp").Value
                    End If
                    rs.MoveNext()
                End While
            End If
        Next

        Return flag
    End Function

    ''' <summary>
    ''' Returns True when the item's stock for this mastercode1/bincode, excluding voucher VchCode,
    ''' falls into exactly one price group with a nonzero quantity. Through the ByRef parameters it
    ''' also returns the MRP and sale prices of the first such group.
    ''' </summary>
    Public Function CheckMRPRowCount(ByVal ItemMasterCode As Int64, ByVal MCMasterCode As Int64, ByVal BINMasterCode As Int64, ByVal VchCode As Int64, Optional ByVal vv As Boolean = False, Optional ByRef MRP As Int64 = 0, Optional ByRef SP1 As Int64 = 0, Optional ByRef SP2 As Int64 = 0, Optional ByRef SP3 As Int64 = 0, Optional ByRef MrpMainQty As Int64 = 0) As Boolean
        ' Any runtime error jumps to err1 and leaves the function. The result and the ByRef
        ' outputs then keep whatever values they had reached before the error.
        On Error GoTo err1
        CheckMRPRowCount = False
        Dim tmprsstr As String
        ' vv picks the grouping: by MRP alone, or by MRP plus the three sale prices. Example with
        ' rows of mrp 100 qty 5, mrp 100 qty -5 and mrp 120 qty 3: the mrp 100 group sums to 0 and
        ' is dropped, the count is 1, and the result is True.
        If vv = True Then
            tmprsstr = "select count(mrp) as m from (select mrp from itemmrpwisedetails where itemcode=" & ItemMasterCode & " and mastercode1= " & MCMasterCode & " and bincode=" & BINMasterCode & " and (vchcode <> " & VchCode & " or vchcode = 0)  group by mrp   having sum(mainqty) <>0 ) as vv "
        Else
            tmprsstr = "select count(mrp) as m from (select mrp from itemmrpwisedetails where itemcode=" & ItemMasterCode & " and mastercode1= " & MCMasterCode & " and bincode=" & BINMasterCode & " and (vchcode <> " & VchCode & " or vchcode = 0)  group by mrp,saleprice1,saleprice2,saleprice3   having sum(mainqty) <>0 ) as vv "

        End If
        Dim tmprs71 As ADODB.Recordset
        tmprs71 = New ADODB.Recordset
        tmprs71.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If tmprs71.State = 1 Then tmprs71.Close()
        tmprs71.Open(tmprsstr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        ' Only a count of exactly 1 gives True; both zero groups and several groups give False.
        If tmprs71.RecordCount > 0 Then
            If Not IsDBNull(tmprs71.Fields("m").Value) Then
                If tmprs71.Fields("m").Value = 1 Then
                    CheckMRPRowCount = True
                Else
                    CheckMRPRowCount = False
                End If
            End If
        Else
            CheckMRPRowCount = False
        End If
        tmprs71.Close()
        Dim tmprsstr1 As String = ""

        ' The same filter runs again to fetch the groups themselves. Only the first returned row
        ' feeds the outputs, so when several groups exist, which one is reported depends on row
        ' order.
        If vv = True Then
            ' Each sale price subquery is correlated only on mrp. It takes the value from the row
            ' with the highest vchcode, then Srno, among rows with positive MainQty.
            tmprsstr = "select mrp,(select top 1 saleprice1 from itemmrpwisedetails as M where  MainQty > 0 and  m.mrp = itemmrpwisedetails.mrp  order by M.vchcode desc ,M.Srno desc) as sp1 ,(select top 1 saleprice2 from itemmrpwisedetails as M where MainQty > 0 and  m.mrp = itemmrpwisedetails.mrp  order by M.vchcode desc ,M.Srno desc) as sp2 ,(select top 1 saleprice3 from itemmrpwisedetails as M where  MainQty > 0 and  m.mrp = itemmrpwisedetails.mrp  order by M.vchcode desc ,M.Srno desc) as sp3  from itemmrpwisedetails where itemcode=" & ItemMasterCode & " and mastercode1= " & MCMasterCode & " and bincode=" & BINMasterCode & " and (vchcode <> " & VchCode & " or vchcode = 0)  group by mrp   having sum(mainqty) <>0 "
        Else
            tmprsstr = "select mrp,saleprice1 as sp1,saleprice2  as sp2,saleprice3 as sp3,sum(mainqty) as mq,sum(altqty) as aq,sum(subqty) as sq,sum(v1) as val1 from itemmrpwisedetails where itemcode=" & ItemMasterCode & " and mastercode1= " & MCMasterCode & " and bincode=" & BINMasterCode & " and (vchcode <> " & VchCode & " or vchcode = 0)  group by mrp,saleprice1,saleprice2,saleprice3   having sum(mainqty) <>0 "

        End If
        If tmprs71.State = 1 Then tmprs71.Close()
        tmprs71.Open(tmprsstr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If tmprs71.RecordCount > 0 Then
            If Not IsDBNull(tmprs71.Fields("mrp").Value) Then
                ' MRP and the sale prices are stored in Int64 parameters, so any fractional value
                ' is rounded on assignment.
                MRP = tmprs71.Fields("mrp").Value
                SP1 = tmprs71.Fields("sp1").Value
                SP2 = tmprs71.Fields("sp2").Value
                SP3 = tmprs71.Fields("sp3").Value
                ' The mq column is produced only by the query built when vv is False.
                MrpMainQty = tmprs71.Fields("mq").Value
            End If
        End If
        tmprs71.Close()
err1:
        Exit Function
    End Function

    ''' <summary>
    ''' Tells whether an account's group is, or descends from, one of 112, 128, 111, 116 or 117.
    ''' </summary>
    Public Function CheckSalePurGrp(ByVal tempAccCode As Int64) As Boolean
        ' The argument is replaced by the value MasterCode2ParGrpCode returns for it, and the rest
        ' of the method treats that value as a group code.
        tempAccCode = MasterCode2ParGrpCode(tempAccCode)
        If tempAccCode = 112 Or tempAccCode = 128 Or tempAccCode = 111 Or tempAccCode = 116 Or tempAccCode = 117 Then
            CheckSalePurGrp = True
            Exit Function
        End If
        Dim rs As ADODB.Recordset
        rs = New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' This default holds whenever the climb reaches a root (ParentGrp 0) or a code with no
        ' row.
        CheckSalePurGrp = False
        Dim chk As Integer

        ' The loop normally runs twice, but the climbing branch resets chk to 0, so the walk
        ' continues one level per pass until it matches, reaches ParentGrp 0, or hits two
        ' consecutive passes with no row.
        For chk = 0 To 1
            Dim rs1 As ADODB.Recordset
            Dim tmprs As String

            rs1 = New ADODB.Recordset
            rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient

            tmprs = "select ParentGrp,code from master1 where  mastertype=1 and code = " & tempAccCode & " "

            If rs.State = 1 Then rs.Close()
            rs.Open(tmprs, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

            If rs.RecordCount > 0 Then
                If rs.Fields("ParentGrp").Value = 0 Then
                    Exit For
                ElseIf rs.Fields("Code").Value = 112 Or rs.Fields("Code").Value = 128 Or rs.Fields("Code").Value = 111 Or rs.Fields("Code").Value = 116 Or rs.Fields("Code").Value = 117 Then
                    chk = 2
                    CheckSalePurGrp = True
                ElseIf rs.Fields("ParentGrp").Value = 112 Or rs.Fields("ParentGrp").Value = 128 Or rs.Fields("ParentGrp").Value = 111 Or rs.Fields("ParentGrp").Value = 116 Or rs.Fields("ParentGrp").Value = 117 Then
                    chk = 2
                    CheckSalePurGrp = True
                Else
                    ' Setting chk to 0 lets Next raise it to 1, which is still inside the range,
                    ' so the next pass reads the parent.
                    chk = 0
                    tempAccCode = rs.Fields("ParentGrp").Value
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Tells whether a group is 124 or 125, or descends from either, climbing ParentGrp links one
    ''' level per pass.
    ''' </summary>
    Public Function getExpenseAccountGrp(ByVal tempAccGrpCode As Int64) As Boolean

        Dim flag As Boolean = False
        Dim rs1 As ADODB.Recordset
        rs1 = New ADODB.Recordset
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient


        If tempAccGrpCode = 124 Or tempAccGrpCode = 125 Then '124 = Single Entry Exp. a/cs,125 = Exp. a/cs 
            flag = True
            Return flag
        End If

        Dim chk1 As Integer

        ' As in CheckSalePurGrp, resetting chk1 to 0 keeps the loop climbing. A match sets chk1 to
        ' 2, which ends the loop after Next; ParentGrp 0 exits with False.
        For chk1 = 0 To 1
            Dim rs2 As ADODB.Recordset
            Dim temprs1 As String

            rs2 = New ADODB.Recordset
            rs2.CursorLocation = ADODB.CursorLocationEnum.adUseClient

            temprs1 = "select ParentGrp,code from master1 where  mastertype=1 and code = " & tempAccGrpCode & " "

            If rs1.State = 1 Then rs1.Close()
            rs1.Open(temprs1, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

            If rs1.RecordCount > 0 Then
                If rs1.Fields("ParentGrp").Value = 0 Then
                    Exit For
                ElseIf rs1.Fields("Code").Value = 124 Or rs1.Fields("Code").Value = 125 Then 'is Exp Acc Grp
                    chk1 = 2
                    flag = True
                ElseIf rs1.Fields("ParentGrp").Value = 124 Or rs1.Fields("ParentGrp").Value = 125 Then
                    chk1 = 2
                    flag = True
                Else
                    chk1 = 0

                    tempAccGrpCode = rs1.Fields("ParentGrp").Value
                End If
            End If
        Next

        Return flag

    End Function

    ''' <summary>
    ''' Tells whether a group is 104 or descends from it, using the same climbing loop as
    ''' getExpenseAccountGrp.
    ''' </summary>
    Public Function getFixedAssertAccountGrp(ByVal tempAccGrpCode As Int64) As Boolean

        Dim flag As Boolean = False
        Dim rs1 As ADODB.Recordset
        rs1 = New ADODB.Recordset
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient


        ' Group 104 matches directly without a query.
        If tempAccGrpCode = 104 Then
            flag = True
            Return flag
        End If

        Dim chk1 As Integer

        For chk1 = 0 To 1
            Dim rs2 As ADODB.Recordset
            Dim temprs1 As String

            rs2 = New ADODB.Recordset
            rs2.CursorLocation = ADODB.CursorLocationEnum.adUseClient

            temprs1 = "select ParentGrp,code from master1 where  mastertype=1 and code = " & tempAccGrpCode & " "

            If rs1.State = 1 Then rs1.Close()
            rs1.Open(temprs1, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

            If rs1.RecordCount > 0 Then
                If rs1.Fields("ParentGrp").Value = 0 Then
                    Exit For
                ElseIf rs1.Fields("Code").Value = 104 Then
                    chk1 = 2
                    flag = True
                ElseIf rs1.Fields("ParentGrp").Value = 104 Then
                    chk1 = 2
                    flag = True
                Else
                    ' Restarting the counter lets the walk go as many levels up as the hierarchy
                    ' has.
                    chk1 = 0

                    tempAccGrpCode = rs1.Fields("ParentGrp").Value
                End If
            End If
        Next

        Return flag

    End Function

    ''' <summary>
    ''' Tells whether a group is 124, 125 or 122, or descends from one of them, climbing ParentGrp
    ''' links until a match or a root.
    ''' </summary>
    Public Function getPurExpAccGrp(ByVal tempAccGrpCode As Int64) As Boolean

        Dim flag As Boolean = False

        If tempAccGrpCode = 124 Or tempAccGrpCode = 125 Or tempAccGrpCode = 122 Then '124 = Purchase Exp. a/cs,125 = Exp. a/cs 
            flag = True
            Return flag
        End If
        'altered 30.04.07

        Dim chk1 As Integer
        Dim rs1, rs As ADODB.Recordset
        For chk1 = 0 To 1
            ' A new recordset is created on each pass, so the State check below never finds an
            ' open one.
            rs = New ADODB.Recordset
            rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            Dim rs2 As ADODB.Recordset
            Dim temprs1 As String

            rs1 = New ADODB.Recordset
            rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient

            temprs1 = "select ParentGrp,code from master1 where  mastertype=1 and code = " & tempAccGrpCode & " "

            If rs.State = 1 Then rs.Close()
            rs.Open(temprs1, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

            If rs.RecordCount > 0 Then
                If rs.Fields("ParentGrp").Value = 0 Then
                    Exit For
                ElseIf rs.Fields("Code").Value = 124 Or rs.Fields("Code").Value = 125 Or rs.Fields("Code").Value = 122 Then 'is Exp Acc Grp
                    chk1 = 2
                    flag = True
                ElseIf rs.Fields("ParentGrp").Value = 124 Or rs.Fields("ParentGrp").Value = 125 Or rs.Fields("ParentGrp").Value = 122 Then
                    chk1 = 2
                    flag = True
                Else
                    chk1 = 0
                    tempAccGrpCode = rs.Fields("ParentGrp").Value
                End If
            End If
        Next

        Return flag
    End Function

    ''' <summary>
    ''' Tells whether a group is 123, 126 or 127, or descends from one of them, using the same
    ''' climbing loop as getPurExpAccGrp.
    ''' </summary>
    Public Function getSaleIncomeAccGrp(ByVal tempAccGrpCode As Int64) As Boolean

        Dim flag As Boolean = False

        If tempAccGrpCode = 123 Or tempAccGrpCode = 126 Or tempAccGrpCode = 127 Then
            flag = True
            Return flag
        End If
        'altered 30.04.07

        Dim chk1 As Integer
        Dim rs1, rs As ADODB.Recordset
        For chk1 = 0 To 1
            rs = New ADODB.Recordset
            rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            Dim rs2 As ADODB.Recordset
            Dim temprs1 As String

            rs1 = New ADODB.Recordset
            rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient

            temprs1 = "select ParentGrp,code from master1 where  mastertype=1 and code = " & tempAccGrpCode & " "

            If rs.State = 1 Then rs.Close()
            rs.Open(temprs1, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

            If rs.RecordCount > 0 Then
                If rs.Fields("ParentGrp").Value = 0 Then
                    Exit For
                ElseIf rs.Fields("Code").Value = 123 Or rs.Fields("Code").Value = 126 Or rs.Fields("Code").Value = 127 Then
                    chk1 = 2
                    flag = True
                ElseIf rs.Fields("ParentGrp").Value = 123 Or rs.Fields("ParentGrp").Value = 126 Or rs.Fields("ParentGrp").Value = 127 Then
                    chk1 = 2
                    flag = True
                Else
                    chk1 = 0
                    ' The next pass queries this parent code; a ParentGrp of 0 on that row ends
                    ' the walk with False.
                    tempAccGrpCode = rs.Fields("ParentGrp").Value
                End If
            End If
        Next

        Return flag
    End Function

    ''' <summary>
    ''' Applies schema changes chosen by the exact CurrentVersion string. The function declares no
    ''' return type and assigns no result, and the second parameter is not read here.
    ''' </summary>
    Public Function UpdateRelease(ByVal CurrentVersion As String, ByVal NewRelVersion As String)
        Dim rs03 As ADODB.Recordset
        Dim tmpstr3 As String

        rs03 = New ADODB.Recordset
        rs03.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' Version strings are matched exactly, including spaces and case; any other value does
        ' nothing.
        Select Case CurrentVersion
            Case "18 Rel 1.0"
                tmpstr3 = " alter TABLE VchItemSerialNumer add SalePrice4 float"
                If rs03.State = 1 Then rs03.Close()
                ' Recordset.Open is used to run a DDL statement that returns no rows. The
                ' statement runs on every call with this version string, and nothing here checks
                ' whether SalePrice4 already exists.
                rs03.Open(tmpstr3, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            Case "18 Rel 2.0"
                ' This case only writes a debug line and changes nothing in the database.
                Debug.WriteLine("Equal to 9 or 10")

        End Select
    End Function



#End Region

End Class
