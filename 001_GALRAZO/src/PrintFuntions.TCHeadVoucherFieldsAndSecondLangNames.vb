' Reads single print fields for a voucher line or a whole voucher from the TRAN1, TRAN2, master1
' and MasterSecondLang tables and returns each one as a display string. Every function builds a
' SQL string from its voucher code and serial number, opens it on the shared
' DatabaseHandles.CacheRecordset, and reads at most the first row. Any missing row or NULL value
' becomes an empty string. Because all of them reuse that one recordset and close it before
' opening their own query, calls must run one after another, and no caller can keep reading the
' recordset after the next call. The second-language functions can also resolve a master code
' through a BulkUBCPrint row when no voucher code is given.
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports System.Drawing.Text
Imports System.Security
Imports VB = Microsoft.VisualBasic
Imports Microsoft
Imports System.Math
Imports ADODB

Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns the V4 value of the TRANTYPE 6 row for this voucher and serial number, passed
    ''' through KPSubQtyFormat; a TRANTYPE 7 row with the same keys is not matched here.
    ''' </summary>
    Function TC_Head_Qty_Sub(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Str As String, tt As String = ""
        ' Both keys are numbers concatenated straight into the SQL text, so the query needs no
        ' quoting; a line is identified by the pair VCHCODE plus SRNO.
        Str = "SELECT v4 FROM TRAN2 WHERE TRANTYPE in (6) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        ' State 1 is the ADO open state; closing first is required because Open on an already open
        ' recordset raises an error, and it discards whatever the previous caller left in the
        ' shared recordset.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Str, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ' An empty result leaves tt at "", so the caller prints a blank instead of failing; when
        ' several rows match, only the current first row is read, and without ORDER BY which row
        ' that is follows the database's order.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' The NULL check comes before formatting, so KPSubQtyFormat only ever receives a real
            ' value.
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields("v4").Value) = False Then tt = KPSubQtyFormat(DatabaseHandles.CacheRecordset.Fields("v4").Value)
        End If
        TC_Head_Qty_Sub = tt
    End Function
    ''' <summary>
    ''' Same lookup as TC_Head_Qty_Sub, limited to TRANTYPE 6, but reads V5 and formats it through
    ''' NumberToWords.FormatAmount2 with 2 as the second argument.
    ''' </summary>
    Function TC_Head_Price(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Str As String, tt As String = ""
        Str = "SELECT V5 FROM TRAN2 WHERE TRANTYPE in (6) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Str, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields("V5").Value) = False Then tt = NumberToWords.FormatAmount2(DatabaseHandles.CacheRecordset.Fields("V5").Value, 2)
        End If
        TC_Head_Price = tt
    End Function
    ''' <summary>
    ''' Unlike the price and quantity lookups, this one and the text and V9 lookups below accept
    ''' TRANTYPE 6 or 7, so a line stored as type 7 still yields an amount while its price stays
    ''' blank.
    ''' </summary>
    Function TC_Head_Amount(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Str As String, tt As String = ""
        ' If a voucher has both a type 6 and a type 7 row with the same SRNO, both match and the
        ' one read is whichever comes back first.
        Str = "SELECT V8 FROM TRAN2 WHERE TRANTYPE in (6,7) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Str, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields("V8").Value) = False Then tt = NumberToWords.FormatAmount2(DatabaseHandles.CacheRecordset.Fields("V8").Value, 2)
        End If
        TC_Head_Amount = tt
    End Function
    ''' <summary>
    ''' Returns the T1 text column unformatted; assigning the field value to a String converts it
    ''' implicitly.
    ''' </summary>
    Function TC_Head_Applied_On(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Str As String, tt As String = ""
        Str = "SELECT T1 FROM TRAN2 WHERE TRANTYPE in (6,7) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Str, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields("T1").Value) = False Then tt = DatabaseHandles.CacheRecordset.Fields("T1").Value
        End If
        TC_Head_Applied_On = tt
    End Function
    ''' <summary>
    ''' Same pattern as TC_Head_Applied_On, reading T2 for TRANTYPE 6 or 7.
    ''' </summary>
    Function TC_Head_Type(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Str As String, tt As String = ""
        Str = "SELECT T2 FROM TRAN2 WHERE TRANTYPE in (6,7) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Str, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields("T2").Value) = False Then tt = DatabaseHandles.CacheRecordset.Fields("T2").Value
        End If
        TC_Head_Type = tt
    End Function
    ''' <summary>
    ''' Same pattern, reading T3 for TRANTYPE 6 or 7.
    ''' </summary>
    Function TC_Head_Remark(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Str As String, tt As String = ""
        Str = "SELECT T3 FROM TRAN2 WHERE TRANTYPE in (6,7) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Str, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields("T3").Value) = False Then tt = DatabaseHandles.CacheRecordset.Fields("T3").Value
        End If
        TC_Head_Remark = tt
    End Function
    ''' <summary>
    ''' V9 is numeric here and goes through FormatAmount2 with 2, like the amount column, rather
    ''' than being returned as text.
    ''' </summary>
    Function TC_Head_Operated_On(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Str As String, tt As String = ""
        Str = "SELECT V9 FROM TRAN2 WHERE TRANTYPE in (6,7) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Str, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields("V9").Value) = False Then tt = NumberToWords.FormatAmount2(DatabaseHandles.CacheRecordset.Fields("V9").Value, 2)
        End If
        TC_Head_Operated_On = tt
    End Function

    ''' <summary>
    ''' Returns the master1 name whose code equals V14 on the TRANTYPE 6 row; it returns a name, not
    ''' a code.
    ''' </summary>
    Function TC_Head_Main_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Str As String, tt As String = ""
        ' The correlated subquery gives NULL when V14 has no master1 match, so an unmatched code
        ' prints as "" just like a missing line; if master1 had several rows with that code the
        ' subquery would raise an error instead.
        Str = "SELECT (Select name from master1 where code=TRAN2.V14) as m1 FROM TRAN2 WHERE TRANTYPE in (6) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Str, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields("m1").Value) = False Then tt = DatabaseHandles.CacheRecordset.Fields("m1").Value
        End If
        TC_Head_Main_Unit = tt
    End Function

    ''' <summary>
    ''' Same as TC_Head_Main_Unit but resolves V15 through master1.
    ''' </summary>
    Function TC_Head_Alt_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Str As String, tt As String = ""
        Str = "SELECT (Select name from master1 where code=TRAN2.V15) as m1 FROM TRAN2 WHERE TRANTYPE in (6) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Str, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields("m1").Value) = False Then tt = DatabaseHandles.CacheRecordset.Fields("m1").Value
        End If
        TC_Head_Alt_Unit = tt
    End Function

    ''' <summary>
    ''' Same as TC_Head_Main_Unit but resolves V16 through master1.
    ''' </summary>
    Function TC_Head_Sub_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Str As String, tt As String = ""
        Str = "SELECT (Select name from master1 where code=TRAN2.V16) as m1 FROM TRAN2 WHERE TRANTYPE in (6) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Str, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields("m1").Value) = False Then tt = DatabaseHandles.CacheRecordset.Fields("m1").Value
        End If
        TC_Head_Sub_Unit = tt
    End Function


    ''' <summary>
    ''' Reads the header row in tran1 rather than a line in TRAN2, so the value depends only on the
    ''' voucher code and every line of one voucher gets the same string.
    ''' </summary>
    Function TC_Voucher_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim str1 As String, st As String, tt As String = ""
        ' Only V6 is selected, so the code reads it by position with Fields(0) instead of by name.
        str1 = "select v6 from tran1 where vchcode= " & TMPVCHCODE
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(str1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        st = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                tt = NumberToWords.FormatAmount2(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
            End If
        End If
        TC_Voucher_Qty = tt
    End Function

    ''' <summary>
    ''' Same header lookup as TC_Voucher_Qty, returning tran1.v7 formatted with FormatAmount2 and 2.
    ''' </summary>
    Function TC_Voucher_Rate(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim str1 As String, st As String, tt As String = ""
        str1 = "select v7 from tran1 where vchcode= " & TMPVCHCODE
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(str1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        st = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                tt = NumberToWords.FormatAmount2(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
            End If
        End If
        TC_Voucher_Rate = tt
    End Function
    ''' <summary>
    ''' Same header lookup, returning tran1.v8 formatted with FormatAmount2 and 2.
    ''' </summary>
    Function TC_Voucher_Amount(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim str1 As String, st As String, tt As String = ""
        str1 = "select v8 from tran1 where vchcode= " & TMPVCHCODE
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(str1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        st = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                tt = NumberToWords.FormatAmount2(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
            End If
        End If
        TC_Voucher_Amount = tt
    End Function

    ''' <summary>
    ''' Returns the date of a second voucher linked to this one: the TRANTYPE 5 rows of this voucher
    ''' hold that voucher's code in V3.
    ''' </summary>
    Function TC_Org_VchDate(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim str1 As String, st As String, tt As String = ""
        ' With no TRANTYPE 5 row the IN list is empty and the function returns ""; if several type
        ' 5 rows point to different vouchers, only the first tran1 row returned is used.
        str1 = " select dated from tran1 where  vchcode in (select v3 from tran2 where trantype = 5 and vchcode = " & TMPVCHCODE & "  )"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(str1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        st = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ' CDate converts the stored value before formatting, giving a two-digit day, a
                ' dash, a two-digit month, a dash and a four-digit year; a value CDate cannot
                ' convert raises an error.
                tt = Format(CDate(DatabaseHandles.CacheRecordset.Fields(0).Value), "dd-MM-yyyy")
            End If
        End If
        TC_Org_VchDate = tt
    End Function

    ''' <summary>
    ''' Same link through TRANTYPE 5 and V3 as TC_Org_VchDate, but returns the linked voucher's
    ''' vchno.
    ''' </summary>
    Function TC_Org_VchNo(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim str1 As String, st As String, tt As String = ""
        str1 = " select vchno from tran1 where  vchcode in (select v3 from tran2 where trantype = 5 and vchcode = " & TMPVCHCODE & "  )"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(str1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        st = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ' ToString then Trim removes the padding a fixed-width text column can carry, so
                ' the number prints without trailing spaces.
                tt = DatabaseHandles.CacheRecordset.Fields(0).Value.ToString().Trim()
            End If
        End If
        TC_Org_VchNo = tt
    End Function

#Region "Language Part"

    ''' <summary>
    ''' Returns the MasterSecondLang T1 text for the party master; a non-zero voucher code selects
    ''' the voucher path, while zero switches to the BulkUBCPrint row given by TMPSRNO.
    ''' </summary>
    Public Function Party_Name_AL(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TT As String = ""
        ' Zero is the switch value: with a real voucher the party comes from tran1, without one
        ' the serial number is taken as the SrNo of a BulkUBCPrint row.
        If TMPVCHCODE <> 0 Then
            Dim strsql As String
            ' The party master code is TRAN1.V1 of the voucher header; TMPSRNO plays no part on
            ' this path.
            strsql = "SELECT T1  FROM MasterSecondLang WHERE Mastercode IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
            If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(strsql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            Dim ll As String = ""
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then TT = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        Else
            ' On this path the master code comes from BulkUBCPrint.ItemCode; for example TMPSRNO 3
            ' with ItemCode 120 on that row leads to the query on MasterSecondLang with Mastercode
            ' IN (120).
            Dim str As String
            str = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim tmp As Recordset = New Recordset
            ' This first lookup runs through AppGlobals.QueryExecutor into its own Recordset
            ' variable, and the second query opens on CacheRecordset.
            tmp = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(str, 1)
            ' If no BulkUBCPrint row or a NULL ItemCode is found, TMPCODE stays 0 and the second
            ' query is still run with Mastercode IN (0).
            Dim TMPCODE As Long = 0
            If tmp.RecordCount > 0 Then
                If IsDBNull(tmp.Fields("ItemCode").Value) = False Then TMPCODE = tmp.Fields("ItemCode").Value
            End If
            ' As on the voucher path, only the first MasterSecondLang row's first column is read,
            ' and a NULL there leaves TT as "".
            str = "SELECT T1  FROM MasterSecondLang WHERE Mastercode IN (" & TMPCODE & ") "
            If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(str, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then TT = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Party_Name_AL = TT
    End Function

    ''' <summary>
    ''' Like Party_Name_AL, but on the voucher path the master code is the line's mastercode1
    ''' instead of the header's V1; the BulkUBCPrint path is the same in both.
    ''' </summary>
    Public Function Account_Name_AL(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TT As String = ""
        If TMPVCHCODE <> 0 Then
            Dim strsql As String
            ' Only the TRAN2 row with trantype 0 for this voucher and serial number counts, so the
            ' result is the second-language T1 name of that line's account.
            strsql = "SELECT T1  FROM MasterSecondLang WHERE Mastercode IN (SELECT mastercode1 FROM TRAN2 WHERE srno=" & TMPSRNO & " and trantype=0 and  VCHCODE=" & TMPVCHCODE & ") "
            If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(strsql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            Dim ll As String = ""
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then TT = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        Else
            Dim str As String
            str = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim tmp As Recordset = New Recordset
            tmp = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(str, 1)
            Dim TMPCODE As Long = 0
            If tmp.RecordCount > 0 Then
                If IsDBNull(tmp.Fields("ItemCode").Value) = False Then TMPCODE = tmp.Fields("ItemCode").Value
            End If
            str = "SELECT T1  FROM MasterSecondLang WHERE Mastercode IN (" & TMPCODE & ") "
            If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(str, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then TT = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Account_Name_AL = TT
    End Function

    ''' <summary>
    ''' Same as Party_Name_AL with the same two paths, but returns the MasterSecondLang T3 column
    ''' instead of T1.
    ''' </summary>
    Public Function Party_Print_Name_AL(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TT As String = ""
        If TMPVCHCODE <> 0 Then
            Dim strsql As String
            strsql = "SELECT T3  FROM MasterSecondLang WHERE Mastercode IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
            If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(strsql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            Dim ll As String = ""
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then TT = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        Else
            Dim str As String
            str = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim tmp As Recordset = New Recordset
            tmp = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(str, 1)
            Dim TMPCODE As Long = 0
            If tmp.RecordCount > 0 Then
                If IsDBNull(tmp.Fields("ItemCode").Value) = False Then TMPCODE = tmp.Fields("ItemCode").Value
            End If
            str = "SELECT T3  FROM MasterSecondLang WHERE Mastercode IN (" & TMPCODE & ") "
            If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(str, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then TT = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Party_Print_Name_AL = TT
    End Function

    ''' <summary>
    ''' Same as Account_Name_AL with the same two paths, but returns the T3 column instead of T1.
    ''' </summary>
    Public Function Account_Print_Name_AL(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TT As String = ""
        If TMPVCHCODE <> 0 Then
            Dim strsql As String
            ' The trantype 0 filter and the SRNO key match Account_Name_AL, so the T1 and T3
            ' functions resolve the same master code for one line.
            strsql = "SELECT T3  FROM MasterSecondLang WHERE Mastercode IN (SELECT mastercode1 FROM TRAN2 WHERE srno=" & TMPSRNO & " and trantype=0 and VCHCODE=" & TMPVCHCODE & ") "
            If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(strsql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            Dim ll As String = ""
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then TT = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        Else
            Dim str As String
            str = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim tmp As Recordset = New Recordset
            tmp = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(str, 1)
            Dim TMPCODE As Long = 0
            If tmp.RecordCount > 0 Then
                If IsDBNull(tmp.Fields("ItemCode").Value) = False Then TMPCODE = tmp.Fields("ItemCode").Value
            End If
            str = "SELECT T3  FROM MasterSecondLang WHERE Mastercode IN (" & TMPCODE & ") "
            If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(str, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then TT = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Account_Print_Name_AL = TT
    End Function

#End Region

End Class
