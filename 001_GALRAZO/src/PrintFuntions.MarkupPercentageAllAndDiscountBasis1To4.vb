' Builds short text labels, for printing, that describe the units in which a transaction line's
' discount or markup values are expressed. Each function runs one SQL query for the tran2 row with
' TRANTYPE 1 matching the given voucher code and serial number, and reads its first row through
' the shared DatabaseHandles.Recordset2 on Connection2. A natureDisc code from disstructure
' becomes a unit suffix: 0 gives "%", 1 gives "/Amt", and 2, 3 or 4 give "/" plus the master1 name
' looked up from tran2.v4, v7 or v10. Markup_Percentage_All joins up to five values with their
' suffixes, while each Discount_Basis function returns a single suffix.
Imports System.Windows.Forms
Imports System.Drawing.Printing
Imports System.Data.OleDb
Imports System.Drawing.Drawing2D

Partial Public Class PrintFuntions
    ''' <summary>
    ''' Returns the values in v27 to v31 of the matching row, each followed by its suffix and joined
    ''' by "+". It returns an empty string if no row is found or if v27 to v31 are all zero.
    ''' Suffixes come from the disstructure rows with srno 1 to 5 under the master code in
    ''' tran2.v83.
    ''' </summary>
    Public Function Markup_Percentage_All(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim strVar As String = ""
        Dim rsRecord As String
        ' Later code reads the columns by position, so their order matters: fields 0-4 are
        ' v27-v31, fields 5-7 are the master1 names for v4, v7 and v10, and fields 8-12 are the
        ' natureDisc codes for srno 1 to 5.
        Dim strBuffer As String = "  SELECT v27,v28,v29,v30,v31,"
        strBuffer = strBuffer & "(select m.name from master1 as m where m.code = tran2.v4) as m,"
        strBuffer = strBuffer & "(select a.name from master1 as a where a.code = tran2.v7) as A,"
        strBuffer = strBuffer & "(select s.name from master1 as s where s.code = tran2.v10) as S,"
        strBuffer = strBuffer & "(select b1.natureDisc from disstructure as b1 where b1.srno=1 and b1.mastercode =tran2.v83) as dsc1,"
        strBuffer = strBuffer & "(select b2.natureDisc from disstructure as b2 where b2.srno=2 and b2.mastercode =tran2.v83) as dsc2,"
        strBuffer = strBuffer & "(select b3.natureDisc from disstructure as b3 where b3.srno=3 and b3.mastercode =tran2.v83) as dsc3,"
        strBuffer = strBuffer & "(select b4.natureDisc from disstructure as b4 where b4.srno=4 and b4.mastercode =tran2.v83) as dsc4,"
        strBuffer = strBuffer & "(select b5.natureDisc from disstructure as b5 where b5.srno=5 and b5.mastercode =tran2.v83) as dsc5 "
        ' Both keys are Long, so concatenating them puts plain numeric literals into the WHERE
        ' clause.
        strBuffer = strBuffer & " FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        ' Recordset2 is shared with the other functions here. It is closed if open so that it can
        ' be reopened, and it is left open on return, so any earlier user of it loses its rows.
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(strBuffer, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' Each slot's suffix stays empty when its natureDisc is null or outside 0 to 4, and the
        ' value is then printed with no unit.
        Dim DISCMAS1 As String = ""
        Dim DISCMAS2 As String = ""
        Dim DISCMAS3 As String = ""
        Dim DISCMAS4 As String = ""
        Dim DISCMAS5 As String = ""
        Dim DISCMAS6 As String = ""
        rsRecord = ""
        ' Only the current, first row of the result is read.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Slot 1: codes 2, 3 and 4 reuse the names in fields 5, 6 and 7. For example, code 2
            ' with a v4 name of Box gives "/Box".
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(8).Value) Then
                If DatabaseHandles.Recordset2.Fields(8).Value = 0 Then
                    DISCMAS1 = "%"
                ElseIf DatabaseHandles.Recordset2.Fields(8).Value = 1 Then
                    DISCMAS1 = "/Amt"
                ElseIf DatabaseHandles.Recordset2.Fields(8).Value = 2 Then
                    DISCMAS1 = "/" & DatabaseHandles.Recordset2.Fields(5).Value
                ElseIf DatabaseHandles.Recordset2.Fields(8).Value = 3 Then
                    DISCMAS1 = "/" & DatabaseHandles.Recordset2.Fields(6).Value
                ElseIf DatabaseHandles.Recordset2.Fields(8).Value = 4 Then
                    DISCMAS1 = "/" & DatabaseHandles.Recordset2.Fields(7).Value
                End If
            End If
            ' Slot 2 uses the same mapping, driven by the natureDisc of srno 2.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(9).Value) Then
                If DatabaseHandles.Recordset2.Fields(9).Value = 0 Then
                    DISCMAS2 = "%"
                ElseIf DatabaseHandles.Recordset2.Fields(9).Value = 1 Then
                    DISCMAS2 = "/Amt"
                ElseIf DatabaseHandles.Recordset2.Fields(9).Value = 2 Then
                    DISCMAS2 = "/" & DatabaseHandles.Recordset2.Fields(5).Value
                ElseIf DatabaseHandles.Recordset2.Fields(9).Value = 3 Then
                    DISCMAS2 = "/" & DatabaseHandles.Recordset2.Fields(6).Value
                ElseIf DatabaseHandles.Recordset2.Fields(9).Value = 4 Then
                    DISCMAS2 = "/" & DatabaseHandles.Recordset2.Fields(7).Value
                End If
            End If
            ' Slot 3 uses the same mapping, driven by srno 3.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(10).Value) Then
                If DatabaseHandles.Recordset2.Fields(10).Value = 0 Then
                    DISCMAS3 = "%"
                ElseIf DatabaseHandles.Recordset2.Fields(10).Value = 1 Then
                    DISCMAS3 = "/Amt"
                ElseIf DatabaseHandles.Recordset2.Fields(10).Value = 2 Then
                    DISCMAS3 = "/" & DatabaseHandles.Recordset2.Fields(5).Value
                ElseIf DatabaseHandles.Recordset2.Fields(10).Value = 3 Then
                    DISCMAS3 = "/" & DatabaseHandles.Recordset2.Fields(6).Value
                ElseIf DatabaseHandles.Recordset2.Fields(10).Value = 4 Then
                    DISCMAS3 = "/" & DatabaseHandles.Recordset2.Fields(7).Value
                End If
            End If
            ' Slot 4 uses the same mapping, driven by srno 4.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(11).Value) Then
                If DatabaseHandles.Recordset2.Fields(11).Value = 0 Then
                    DISCMAS4 = "%"
                ElseIf DatabaseHandles.Recordset2.Fields(11).Value = 1 Then
                    DISCMAS4 = "/Amt"
                ElseIf DatabaseHandles.Recordset2.Fields(11).Value = 2 Then
                    DISCMAS4 = "/" & DatabaseHandles.Recordset2.Fields(5).Value
                ElseIf DatabaseHandles.Recordset2.Fields(11).Value = 3 Then
                    DISCMAS4 = "/" & DatabaseHandles.Recordset2.Fields(6).Value
                ElseIf DatabaseHandles.Recordset2.Fields(11).Value = 4 Then
                    DISCMAS4 = "/" & DatabaseHandles.Recordset2.Fields(7).Value
                End If
            End If

            ' Slot 5 uses the same mapping, driven by srno 5.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(12).Value) Then
                If DatabaseHandles.Recordset2.Fields(12).Value = 0 Then
                    DISCMAS5 = "%"
                ElseIf DatabaseHandles.Recordset2.Fields(12).Value = 1 Then
                    DISCMAS5 = "/Amt"
                ElseIf DatabaseHandles.Recordset2.Fields(12).Value = 2 Then
                    DISCMAS5 = "/" & DatabaseHandles.Recordset2.Fields(5).Value
                ElseIf DatabaseHandles.Recordset2.Fields(12).Value = 3 Then
                    DISCMAS5 = "/" & DatabaseHandles.Recordset2.Fields(6).Value
                ElseIf DatabaseHandles.Recordset2.Fields(12).Value = 4 Then
                    DISCMAS5 = "/" & DatabaseHandles.Recordset2.Fields(7).Value
                End If
            End If
            ' Each nonzero value rebuilds the whole string from v27 up to itself, so the last
            ' nonzero column sets the length and earlier zero values still appear. Example:
            ' v27=10, v28=0, v29=5 with suffixes "%", "/Amt", "/Box" gives "10%" here, no change
            ' at v28, then "10%+0/Amt+5/Box" at v29.
            If DatabaseHandles.Recordset2.Fields(0).Value <> 0 Then
                rsRecord = ""
                rsRecord = rsRecord & DatabaseHandles.Recordset2.Fields(0).Value & "" & DISCMAS1
            End If
            ' A nonzero v28 replaces the earlier text and includes v27 even if v27 is zero, e.g.
            ' "0%+3/Amt".
            If DatabaseHandles.Recordset2.Fields(1).Value <> 0 Then
                rsRecord = ""
                rsRecord = rsRecord & DatabaseHandles.Recordset2.Fields(0).Value & "" & DISCMAS1 & "+" & DatabaseHandles.Recordset2.Fields(1).Value & "" & DISCMAS2
            End If
            If DatabaseHandles.Recordset2.Fields(2).Value <> 0 Then
                rsRecord = ""
                rsRecord = rsRecord & DatabaseHandles.Recordset2.Fields(0).Value & "" & DISCMAS1 & "+" & DatabaseHandles.Recordset2.Fields(1).Value & "" & DISCMAS2 & "+" & DatabaseHandles.Recordset2.Fields(2).Value & "" & DISCMAS3
            End If
            If DatabaseHandles.Recordset2.Fields(3).Value <> 0 Then
                rsRecord = ""
                rsRecord = rsRecord & DatabaseHandles.Recordset2.Fields(0).Value & "" & DISCMAS1 & "+" & DatabaseHandles.Recordset2.Fields(1).Value & "" & DISCMAS2 & "+" & DatabaseHandles.Recordset2.Fields(2).Value & "" & DISCMAS3 & "+" & DatabaseHandles.Recordset2.Fields(3).Value & "" & DISCMAS4
            End If

            ' When v31 is nonzero, the result lists all five values whatever v27 to v30 hold.
            If DatabaseHandles.Recordset2.Fields(4).Value <> 0 Then
                rsRecord = ""
                rsRecord = rsRecord & DatabaseHandles.Recordset2.Fields(0).Value & "" & DISCMAS1 & "+" & DatabaseHandles.Recordset2.Fields(1).Value & "" & DISCMAS2 & "+" & DatabaseHandles.Recordset2.Fields(2).Value & "" & DISCMAS3 & "+" & DatabaseHandles.Recordset2.Fields(3).Value & "" & DISCMAS4 & "+" & DatabaseHandles.Recordset2.Fields(4).Value & "" & DISCMAS5
            End If
        End If
        ' If no row matched or every value was zero, the empty string set before the checks is
        ' returned.
        strVar = rsRecord
        Return strVar
    End Function
    ''' <summary>
    ''' Returns only the unit suffix for discount slot 1, from the disstructure row with srno 1
    ''' under the master code in tran2.v82 rather than the v83 used by Markup_Percentage_All. It
    ''' returns an empty string when no row matches, natureDisc is null, or the code is outside 0 to
    ''' 4.
    ''' </summary>
    Public Function Discount_Basis1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim var As String = ""
        Dim rsRecord As String
        ' Here the three names are fields 0 to 2 and natureDisc is field 3, so the positions
        ' differ from those in Markup_Percentage_All.
        Dim strBuffer As String = " select (select m.name from master1 as m where m.code = tran2.v4) as m,"
        strBuffer = strBuffer & "(select a.name from master1 as a where a.code = tran2.v7) as A,"
        strBuffer = strBuffer & "(select s.name from master1 as s where s.code = tran2.v10) as S,"
        strBuffer = strBuffer & "(select natureDisc from disstructure where srno=1 and mastercode =tran2.v82) as dsc from tran2 where TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & ""
        ' The shared recordset is reset here too, so calling this between uses of Recordset2
        ' elsewhere replaces that result.
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(strBuffer, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rsRecord = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' This is the same code-to-suffix mapping as the markup function: 0 gives "%", 1 gives
            ' "/Amt", and 2 to 4 give "/" plus the name for v4, v7 or v10.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(3).Value) Then
                If DatabaseHandles.Recordset2.Fields(3).Value = 0 Then
                    var = "%"
                ElseIf DatabaseHandles.Recordset2.Fields(3).Value = 1 Then
                    var = "/Amt"
                ElseIf DatabaseHandles.Recordset2.Fields(3).Value = 2 Then
                    ' Code 2 appends the master1 name found through tran2.v4, e.g. "/Box".
                    var = "/" & DatabaseHandles.Recordset2.Fields(0).Value
                ElseIf DatabaseHandles.Recordset2.Fields(3).Value = 3 Then
                    var = "/" & DatabaseHandles.Recordset2.Fields(1).Value
                ElseIf DatabaseHandles.Recordset2.Fields(3).Value = 4 Then
                    var = "/" & DatabaseHandles.Recordset2.Fields(2).Value
                End If
            End If
        End If
        ' var is still empty unless one of the five codes matched.
        Return var
    End Function
    ''' <summary>
    ''' Works like Discount_Basis1 but reads the disstructure row with srno 2, giving the suffix for
    ''' the second discount slot.
    ''' </summary>
    Public Function Discount_Basis2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim var As String = ""
        Dim rsRecord As String
        Dim strBuffer As String = " select (select m.name from master1 as m where m.code = tran2.v4) as m,"
        strBuffer = strBuffer & "(select a.name from master1 as a where a.code = tran2.v7) as A,"
        strBuffer = strBuffer & "(select s.name from master1 as s where s.code = tran2.v10) as S,"
        ' The only change in the query is srno=2. The master code still comes from tran2.v82.
        strBuffer = strBuffer & "(select natureDisc from disstructure where srno=2 and mastercode =tran2.v82) as dsc from tran2 where TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & ""
        ' Reopening the shared recordset discards any result another function left in it.
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(strBuffer, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rsRecord = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Field 3 holds the srno 2 natureDisc. A null leaves the result empty.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(3).Value) Then
                If DatabaseHandles.Recordset2.Fields(3).Value = 0 Then
                    var = "%"
                ElseIf DatabaseHandles.Recordset2.Fields(3).Value = 1 Then
                    var = "/Amt"
                ElseIf DatabaseHandles.Recordset2.Fields(3).Value = 2 Then
                    ' Code 2 appends the name found through tran2.v4.
                    var = "/" & DatabaseHandles.Recordset2.Fields(0).Value
                ElseIf DatabaseHandles.Recordset2.Fields(3).Value = 3 Then
                    var = "/" & DatabaseHandles.Recordset2.Fields(1).Value
                ElseIf DatabaseHandles.Recordset2.Fields(3).Value = 4 Then
                    var = "/" & DatabaseHandles.Recordset2.Fields(2).Value
                End If
            End If
        End If
        ' The result is empty if no row was found or the code fell outside 0 to 4.
        Return var
    End Function
    ''' <summary>
    ''' Works like Discount_Basis1 but reads the disstructure row with srno 3, giving the suffix for
    ''' the third discount slot.
    ''' </summary>
    Public Function Discount_Basis3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim var As String = ""
        Dim rsRecord As String
        Dim strBuffer As String = " select (select m.name from master1 as m where m.code = tran2.v4) as m,"
        strBuffer = strBuffer & "(select a.name from master1 as a where a.code = tran2.v7) as A,"
        strBuffer = strBuffer & "(select s.name from master1 as s where s.code = tran2.v10) as S,"
        ' Only srno=3 differs. The lookup is still keyed on tran2.v82.
        strBuffer = strBuffer & "(select natureDisc from disstructure where srno=3 and mastercode =tran2.v82) as dsc from tran2 where TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & ""
        ' The shared recordset is closed and reopened, as in the other functions.
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(strBuffer, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rsRecord = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Field 3 holds the srno 3 natureDisc, mapped to a suffix as in Discount_Basis1.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(3).Value) Then
                If DatabaseHandles.Recordset2.Fields(3).Value = 0 Then
                    var = "%"
                ElseIf DatabaseHandles.Recordset2.Fields(3).Value = 1 Then
                    var = "/Amt"
                ElseIf DatabaseHandles.Recordset2.Fields(3).Value = 2 Then
                    var = "/" & DatabaseHandles.Recordset2.Fields(0).Value
                ElseIf DatabaseHandles.Recordset2.Fields(3).Value = 3 Then
                    ' Code 3 appends the name found through tran2.v7.
                    var = "/" & DatabaseHandles.Recordset2.Fields(1).Value
                ElseIf DatabaseHandles.Recordset2.Fields(3).Value = 4 Then
                    var = "/" & DatabaseHandles.Recordset2.Fields(2).Value
                End If
            End If
        End If
        ' The result is empty unless a suffix was matched.
        Return var
    End Function
    ''' <summary>
    ''' Works like Discount_Basis1 but reads the disstructure row with srno 4, giving the suffix for
    ''' the fourth discount slot.
    ''' </summary>
    Public Function Discount_Basis4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim var As String = ""
        Dim rsRecord As String
        Dim strBuffer As String = " select (select m.name from master1 as m where m.code = tran2.v4) as m,"
        strBuffer = strBuffer & "(select a.name from master1 as a where a.code = tran2.v7) as A,"
        strBuffer = strBuffer & "(select s.name from master1 as s where s.code = tran2.v10) as S,"
        ' Only srno=4 differs. The lookup is still keyed on tran2.v82.
        strBuffer = strBuffer & "(select natureDisc from disstructure where srno=4 and mastercode =tran2.v82) as dsc from tran2 where TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & ""
        ' The shared recordset is closed and reopened before the query runs.
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(strBuffer, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rsRecord = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Field 3 holds the srno 4 natureDisc. Null or unknown codes leave the result empty.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(3).Value) Then
                If DatabaseHandles.Recordset2.Fields(3).Value = 0 Then
                    var = "%"
                ElseIf DatabaseHandles.Recordset2.Fields(3).Value = 1 Then
                    var = "/Amt"
                ElseIf DatabaseHandles.Recordset2.Fields(3).Value = 2 Then
                    var = "/" & DatabaseHandles.Recordset2.Fields(0).Value
                ElseIf DatabaseHandles.Recordset2.Fields(3).Value = 3 Then
                    var = "/" & DatabaseHandles.Recordset2.Fields(1).Value
                ElseIf DatabaseHandles.Recordset2.Fields(3).Value = 4 Then
                    ' Code 4 appends the name found through tran2.v10.
                    var = "/" & DatabaseHandles.Recordset2.Fields(2).Value
                End If
            End If
        End If
        ' The suffix alone is returned. Callers supply the numeric value themselves.
        Return var
    End Function

End Class
