' Looks up per-voucher optional values and captions for printing. Voucher_Optional_Field8 to
' Voucher_Optional_Field20 each read one column, OP8 to OP20, from the VCHOTHERINFO row of a
' voucher code and pass it through MasterOptFldCode2Name. Voucher_Optional_Field_Name1 to
' Voucher_Optional_Field_Name9 first read the voucher's seriescode from tran1, then read the
' caption in masteroptional for that series and a fixed slot number. Every lookup runs its first
' query on the shared DatabaseHandles.CacheRecordset and leaves it open, so calls must not
' overlap, and a caller cannot keep reading that recordset across a call. Field lookups return an
' empty string when nothing is found, while caption lookups return a single space.
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports System.Data.OleDb
Imports ADODB
Imports Microsoft.Win32

Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns the OP8 value stored for voucher TMPVCHCODE in VCHOTHERINFO, converted by
    ''' MasterOptFldCode2Name. It returns an empty string when the voucher has no row there or OP8
    ''' is null. Only the first row of the result is read, so if several rows share the voucher
    ''' code, the one the provider returns first wins.
    ''' </summary>
    Public Function Voucher_Optional_Field8(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim SSQL As String
        Dim Vch_Optional_Field_Name10 As String = ""

        ' For TMPVCHCODE = 105 this builds SELECT OP8 FROM VCHOTHERINFO WHERE VCHCODE=105. The
        ' Long is written as plain digits, so no quotes are needed, and the trailing empty string
        ' adds nothing.
        SSQL = "SELECT OP8 FROM VCHOTHERINFO WHERE VCHCODE=" & TMPVCHCODE & ""

        ' Every lookup in this class shares the cache recordset and leaves it open, so it must be
        ' closed first, because ADO raises an error when Open is called on a recordset that is
        ' already open. Anything the caller was still reading from it is lost at this point.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        ' Only a positive RecordCount lets the value be read. A count of 0, or -1 where the
        ' provider reports the count as unknown, leaves the empty default.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' A null OP8 is skipped so that MasterOptFldCode2Name is never handed DBNull, and the
            ' result stays empty.
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ' Fields(0) is the single selected column, read from the record the cursor sits on
                ' right after Open, which is the first row.
                Vch_Optional_Field_Name10 = MasterOptFldCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        ' An empty string, never Nothing, comes back in each miss case, so callers can print the
        ' result directly.
        Return Vch_Optional_Field_Name10
    End Function
    ''' <summary>
    ''' Same steps as Voucher_Optional_Field8, but on column OP9. Voucher 105 runs SELECT OP9 FROM
    ''' VCHOTHERINFO WHERE VCHCODE=105 and yields the converted value or an empty string.
    ''' </summary>
    Public Function Voucher_Optional_Field9(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim SSQL As String
        Dim Vch_Optional_Field_Name10 As String = ""

        SSQL = "SELECT OP9 FROM VCHOTHERINFO WHERE VCHCODE=" & TMPVCHCODE & ""

        ' Closing here also discards the result left by the previous lookup, whichever method ran
        ' it.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Vch_Optional_Field_Name10 = MasterOptFldCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        Return Vch_Optional_Field_Name10
    End Function
    ''' <summary>
    ''' Reads column OP10 of the voucher's VCHOTHERINFO row and converts it with
    ''' MasterOptFldCode2Name. A missing row or a null value gives an empty string.
    ''' </summary>
    Public Function Voucher_Optional_Field10(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim SSQL As String
        Dim Vch_Optional_Field_Name10 As String = ""

        SSQL = "SELECT OP10 FROM VCHOTHERINFO WHERE VCHCODE=" & TMPVCHCODE & ""

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' The DBNull test must stay ahead of the conversion call; without it a null OP10 would
            ' reach MasterOptFldCode2Name.
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Vch_Optional_Field_Name10 = MasterOptFldCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        Return Vch_Optional_Field_Name10
    End Function
    ''' <summary>
    ''' Reads OP11 the same way. For voucher 42 the query is SELECT OP11 FROM VCHOTHERINFO WHERE
    ''' VCHCODE=42, and only its first row counts.
    ''' </summary>
    Public Function Voucher_Optional_Field11(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim SSQL As String
        Dim Vch_Optional_Field_Name10 As String = ""

        SSQL = "SELECT OP11 FROM VCHOTHERINFO WHERE VCHCODE=" & TMPVCHCODE & ""

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        ' No row for the voucher means no conversion call at all, and the empty default is
        ' returned.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Vch_Optional_Field_Name10 = MasterOptFldCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        Return Vch_Optional_Field_Name10
    End Function
    ''' <summary>
    ''' Reads OP12 from the voucher's VCHOTHERINFO row and returns its converted form, or an empty
    ''' string when the row is missing or the value is null.
    ''' </summary>
    Public Function Voucher_Optional_Field12(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim SSQL As String
        Dim Vch_Optional_Field_Name10 As String = ""

        SSQL = "SELECT OP12 FROM VCHOTHERINFO WHERE VCHCODE=" & TMPVCHCODE & ""

        ' The shared cache recordset is reused rather than a local one, so after this call it
        ' holds the OP12 result until the next lookup closes it.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Vch_Optional_Field_Name10 = MasterOptFldCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        Return Vch_Optional_Field_Name10
    End Function
    ''' <summary>
    ''' Reads OP13 for the voucher. The result is empty when VCHOTHERINFO has no row with that
    ''' VCHCODE.
    ''' </summary>
    Public Function Voucher_Optional_Field13(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim SSQL As String
        Dim Vch_Optional_Field_Name10 As String = ""

        SSQL = "SELECT OP13 FROM VCHOTHERINFO WHERE VCHCODE=" & TMPVCHCODE & ""

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' Only a non-null OP13 is passed on for conversion.
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Vch_Optional_Field_Name10 = MasterOptFldCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        Return Vch_Optional_Field_Name10
    End Function
    ''' <summary>
    ''' Reads OP14 for the voucher and converts it with MasterOptFldCode2Name, falling back to an
    ''' empty string.
    ''' </summary>
    Public Function Voucher_Optional_Field14(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim SSQL As String
        Dim Vch_Optional_Field_Name10 As String = ""

        SSQL = "SELECT OP14 FROM VCHOTHERINFO WHERE VCHCODE=" & TMPVCHCODE & ""

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        ' RecordCount here comes from the shared recordset's keyset cursor, and any value not
        ' above zero is handled as no data.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Vch_Optional_Field_Name10 = MasterOptFldCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        Return Vch_Optional_Field_Name10
    End Function
    Public Function Vch_Notes1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Return "Pending************"
    End Function
    Public Function Vch_Notes2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Return "Pending************"
    End Function
    Public Function Vch_Notes3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Return "Pending************"
    End Function
    Public Function Vch_Notes4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Return "Pending************"
    End Function
    Public Function Vch_Notes5(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Return "Pending************"
    End Function
    Public Function Vch_Notes6(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Return "Pending************"
    End Function
    Public Function Vch_Notes7(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Return "Pending************"
    End Function
    Public Function Vch_Notes8(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Return "Pending************"
    End Function
    Public Function Vch_Notes9(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Return "Pending************"
    End Function

    Public Function Vch_Notes10(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Return "Pending************"
    End Function
    ''' <summary>
    ''' Reads OP15 of the voucher's VCHOTHERINFO row. Voucher 7 gives SELECT OP15 FROM VCHOTHERINFO
    ''' WHERE VCHCODE=7, and the first row's value is converted or an empty string is returned.
    ''' </summary>
    Public Function Voucher_Optional_Field15(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim SSQL As String
        Dim Vch_Optional_Field_Name10 As String = ""

        SSQL = "SELECT OP15 FROM VCHOTHERINFO WHERE VCHCODE=" & TMPVCHCODE & ""

        ' Must run before Open, because the previous lookup left the cache recordset open.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Vch_Optional_Field_Name10 = MasterOptFldCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        Return Vch_Optional_Field_Name10
    End Function
    ''' <summary>
    ''' Reads OP16 for the voucher and returns it converted, or an empty string when there is no row
    ''' or the column is null.
    ''' </summary>
    Public Function Voucher_Optional_Field16(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim SSQL As String
        Dim Vch_Optional_Field_Name10 As String = ""

        SSQL = "SELECT OP16 FROM VCHOTHERINFO WHERE VCHCODE=" & TMPVCHCODE & ""

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' The null test keeps DBNull away from the conversion call, and the result then stays
            ' empty.
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Vch_Optional_Field_Name10 = MasterOptFldCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        Return Vch_Optional_Field_Name10
    End Function
    ''' <summary>
    ''' Reads OP17 for the voucher, following the same close, open, count and null-check order as
    ''' the other OPn lookups.
    ''' </summary>
    Public Function Voucher_Optional_Field17(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim SSQL As String
        Dim Vch_Optional_Field_Name10 As String = ""

        SSQL = "SELECT OP17 FROM VCHOTHERINFO WHERE VCHCODE=" & TMPVCHCODE & ""

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        ' With no VCHOTHERINFO row, the method returns the empty default without converting
        ' anything.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Vch_Optional_Field_Name10 = MasterOptFldCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        Return Vch_Optional_Field_Name10
    End Function
    ''' <summary>
    ''' Reads OP18 of the voucher's VCHOTHERINFO row and converts it, falling back to an empty
    ''' string.
    ''' </summary>
    Public Function Voucher_Optional_Field18(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim SSQL As String
        Dim Vch_Optional_Field_Name10 As String = ""

        SSQL = "SELECT OP18 FROM VCHOTHERINFO WHERE VCHCODE=" & TMPVCHCODE & ""

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        ' The query leaves its result open in the shared cache recordset, and the next lookup in
        ' this class closes it.
        DatabaseHandles.CacheRecordset.Open(SSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Vch_Optional_Field_Name10 = MasterOptFldCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        Return Vch_Optional_Field_Name10
    End Function
    ''' <summary>
    ''' Reads OP19 for the voucher. For voucher 105 the query is SELECT OP19 FROM VCHOTHERINFO WHERE
    ''' VCHCODE=105.
    ''' </summary>
    Public Function Voucher_Optional_Field19(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim SSQL As String
        Dim Vch_Optional_Field_Name10 As String = ""

        SSQL = "SELECT OP19 FROM VCHOTHERINFO WHERE VCHCODE=" & TMPVCHCODE & ""

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' A null OP19 leaves the result as an empty string.
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Vch_Optional_Field_Name10 = MasterOptFldCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        Return Vch_Optional_Field_Name10
    End Function
    ''' <summary>
    ''' Reads OP20, the highest column handled by these field lookups, and converts it, or returns
    ''' an empty string when nothing usable is stored.
    ''' </summary>
    Public Function Voucher_Optional_Field20(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim SSQL As String
        Dim Vch_Optional_Field_Name10 As String = ""

        SSQL = "SELECT OP20 FROM VCHOTHERINFO WHERE VCHCODE=" & TMPVCHCODE & ""

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' Only the first record's OP20 is considered, even if more rows match the voucher
            ' code.
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Vch_Optional_Field_Name10 = MasterOptFldCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        Return Vch_Optional_Field_Name10
    End Function
    '-----------------------------
    '-- Vch_Optional_Field_Name1
    '------------------------------
    Public Function Voucher_Optional_Field_Name1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' Finds the caption of optional slot 1 for the voucher's series. It reads seriescode from
        ' tran1 for TMPVCHCODE, then reads the masteroptional caption whose Mastercode equals that
        ' series code and whose srno is 1. A single space comes back when the voucher has no tran1
        ' row, the series has no slot-1 caption, or the caption is null.
        Dim SSQL, SSQL1, vch_opt_fld_name As String
        Dim rs1 As New ADODB.Recordset
        ' A client-side cursor makes ADO fetch the whole result, so rs1.RecordCount below is an
        ' exact count rather than -1.
        rs1.CursorLocation = CursorLocationEnum.adUseClient
        ' The default is a space, not an empty string, so callers testing for a missing caption
        ' must compare against a space, unlike the OPn field lookups.
        vch_opt_fld_name = " "
        ' Example: TMPVCHCODE = 105 gives SELECT seriescode FROM tran1 WHERE VCHCODE = 105. Only
        ' the first returned row's series code is used, even if the voucher has several tran1
        ' rows.
        SSQL = "SELECT seriescode FROM tran1 WHERE VCHCODE = " & TMPVCHCODE & " "
        ' The first query uses the shared cache recordset, so it replaces whatever an earlier
        ' lookup left open there.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' The series code is read from the still-open cache recordset and spliced into the
            ' second query. A series code of 7 gives SELECT caption FROM masteroptional WHERE
            ' Mastercode = 7 and srno = 1.
            SSQL1 = "SELECT caption FROM masteroptional WHERE Mastercode = " & DatabaseHandles.CacheRecordset.Fields(0).Value & " and  srno = 1 "
            ' rs1 is created fresh in this method, so it is never open at this point, and the
            ' check changes nothing as written.
            If rs1.State = 1 Then rs1.Close()
            ' rs1 runs on the same cache connection as the first query but is a separate
            ' recordset, so the tran1 result in the cache recordset stays open.
            rs1.Open(SSQL1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If rs1.RecordCount > 0 Then
                ' Only a non-null caption replaces the space default, and the first matching
                ' masteroptional row supplies it.
                If IsDBNull(rs1.Fields(0).Value) = False Then vch_opt_fld_name = rs1.Fields(0).Value
            End If
            ' rs1 is closed here, but the cache recordset keeps the tran1 result open until the
            ' next lookup closes it.
            rs1.Close()
        End If
        Return vch_opt_fld_name
    End Function

    '-----------------------------
    '-- Vch_Optional_Field_Name2
    '------------------------------
    Public Function Voucher_Optional_Field_Name2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' Same two-step lookup as Voucher_Optional_Field_Name1 for slot 2: the voucher's
        ' seriescode from tran1, then the masteroptional caption with that Mastercode and srno 2.
        ' The fallback is a single space.
        Dim SSQL, SSQL1, vch_opt_fld_name As String
        Dim rs1 As New ADODB.Recordset
        rs1.CursorLocation = CursorLocationEnum.adUseClient
        vch_opt_fld_name = " "
        SSQL = "SELECT seriescode FROM tran1 WHERE VCHCODE = " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' With series code 7 this becomes SELECT caption FROM masteroptional WHERE Mastercode
            ' = 7 and srno = 2.
            SSQL1 = "SELECT caption FROM masteroptional WHERE Mastercode = " & DatabaseHandles.CacheRecordset.Fields(0).Value & " and  srno = 2 "
            If rs1.State = 1 Then rs1.Close()
            rs1.Open(SSQL1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If rs1.RecordCount > 0 Then
                If IsDBNull(rs1.Fields(0).Value) = False Then vch_opt_fld_name = rs1.Fields(0).Value
            End If
            rs1.Close()
        End If
        Return vch_opt_fld_name
    End Function

    '-----------------------------
    '-- Vch_Optional_Field_Name3
    '------------------------------
    Public Function Voucher_Optional_Field_Name3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' Caption lookup for slot 3 of the voucher's series. If tran1 has no row for the voucher,
        ' the second query never runs and a space is returned.
        Dim SSQL, SSQL1, vch_opt_fld_name As String
        Dim rs1 As New ADODB.Recordset
        rs1.CursorLocation = CursorLocationEnum.adUseClient
        vch_opt_fld_name = " "
        SSQL = "SELECT seriescode FROM tran1 WHERE VCHCODE = " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' srno = 3 picks the third slot's caption for the series found above.
            SSQL1 = "SELECT caption FROM masteroptional WHERE Mastercode = " & DatabaseHandles.CacheRecordset.Fields(0).Value & " and  srno = 3 "
            If rs1.State = 1 Then rs1.Close()
            rs1.Open(SSQL1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If rs1.RecordCount > 0 Then
                If IsDBNull(rs1.Fields(0).Value) = False Then vch_opt_fld_name = rs1.Fields(0).Value
            End If
            rs1.Close()
        End If
        Return vch_opt_fld_name
    End Function

    '-----------------------------
    '-- Vch_Optional_Field_Name4
    '------------------------------
    Public Function Voucher_Optional_Field_Name4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' Caption lookup for slot 4. It follows the same order as the other caption lookups: the
        ' series code first, then the caption, with a single-space fallback.
        Dim SSQL, SSQL1, vch_opt_fld_name As String
        Dim rs1 As New ADODB.Recordset
        rs1.CursorLocation = CursorLocationEnum.adUseClient
        vch_opt_fld_name = " "
        SSQL = "SELECT seriescode FROM tran1 WHERE VCHCODE = " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            SSQL1 = "SELECT caption FROM masteroptional WHERE Mastercode = " & DatabaseHandles.CacheRecordset.Fields(0).Value & " and  srno = 4 "
            If rs1.State = 1 Then rs1.Close()
            rs1.Open(SSQL1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            ' The client-side cursor set on rs1 makes this count exact, so zero reliably means the
            ' series has no slot-4 caption.
            If rs1.RecordCount > 0 Then
                If IsDBNull(rs1.Fields(0).Value) = False Then vch_opt_fld_name = rs1.Fields(0).Value
            End If
            rs1.Close()
        End If
        Return vch_opt_fld_name
    End Function

    '-----------------------------
    '-- Vch_Optional_Field_Name5
    '------------------------------
    Public Function Voucher_Optional_Field_Name5(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' Caption lookup for slot 5 of the voucher's series. A missing or null caption returns a
        ' space.
        Dim SSQL, SSQL1, vch_opt_fld_name As String
        Dim rs1 As New ADODB.Recordset
        rs1.CursorLocation = CursorLocationEnum.adUseClient
        vch_opt_fld_name = " "
        SSQL = "SELECT seriescode FROM tran1 WHERE VCHCODE = " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' For series code 12 this becomes SELECT caption FROM masteroptional WHERE Mastercode
            ' = 12 and srno = 5.
            SSQL1 = "SELECT caption FROM masteroptional WHERE Mastercode = " & DatabaseHandles.CacheRecordset.Fields(0).Value & " and  srno = 5 "
            If rs1.State = 1 Then rs1.Close()
            rs1.Open(SSQL1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If rs1.RecordCount > 0 Then
                If IsDBNull(rs1.Fields(0).Value) = False Then vch_opt_fld_name = rs1.Fields(0).Value
            End If
            rs1.Close()
        End If
        Return vch_opt_fld_name
    End Function

    '-----------------------------
    '-- Vch_Optional_Field_Name6
    '------------------------------
    Public Function Voucher_Optional_Field_Name6(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' Caption lookup for slot 6. It shares the cache recordset for the tran1 query and uses
        ' its own rs1 for masteroptional.
        Dim SSQL, SSQL1, vch_opt_fld_name As String
        Dim rs1 As New ADODB.Recordset
        rs1.CursorLocation = CursorLocationEnum.adUseClient
        vch_opt_fld_name = " "
        SSQL = "SELECT seriescode FROM tran1 WHERE VCHCODE = " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            SSQL1 = "SELECT caption FROM masteroptional WHERE Mastercode = " & DatabaseHandles.CacheRecordset.Fields(0).Value & " and  srno = 6 "
            If rs1.State = 1 Then rs1.Close()
            rs1.Open(SSQL1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If rs1.RecordCount > 0 Then
                ' A null caption for slot 6 keeps the single-space default.
                If IsDBNull(rs1.Fields(0).Value) = False Then vch_opt_fld_name = rs1.Fields(0).Value
            End If
            rs1.Close()
        End If
        Return vch_opt_fld_name
    End Function

    '-----------------------------
    '-- Vch_Optional_Field_Name7
    '------------------------------
    Public Function Voucher_Optional_Field_Name7(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' Caption lookup for slot 7 of the voucher's series, with a single-space fallback on any
        ' miss.
        Dim SSQL, SSQL1, vch_opt_fld_name As String
        Dim rs1 As New ADODB.Recordset
        rs1.CursorLocation = CursorLocationEnum.adUseClient
        vch_opt_fld_name = " "
        SSQL = "SELECT seriescode FROM tran1 WHERE VCHCODE = " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' srno = 7 picks the seventh slot, and Mastercode comes from the first tran1 row for
            ' the voucher.
            SSQL1 = "SELECT caption FROM masteroptional WHERE Mastercode = " & DatabaseHandles.CacheRecordset.Fields(0).Value & " and  srno = 7 "
            If rs1.State = 1 Then rs1.Close()
            rs1.Open(SSQL1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If rs1.RecordCount > 0 Then
                If IsDBNull(rs1.Fields(0).Value) = False Then vch_opt_fld_name = rs1.Fields(0).Value
            End If
            rs1.Close()
        End If
        Return vch_opt_fld_name
    End Function

    '-----------------------------
    '-- Vch_Optional_Field_Name8
    '------------------------------
    Public Function Voucher_Optional_Field_Name8(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' Caption lookup for slot 8. The result is a single space when tran1 or masteroptional has
        ' no matching row.
        Dim SSQL, SSQL1, vch_opt_fld_name As String
        Dim rs1 As New ADODB.Recordset
        rs1.CursorLocation = CursorLocationEnum.adUseClient
        vch_opt_fld_name = " "
        SSQL = "SELECT seriescode FROM tran1 WHERE VCHCODE = " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            SSQL1 = "SELECT caption FROM masteroptional WHERE Mastercode = " & DatabaseHandles.CacheRecordset.Fields(0).Value & " and  srno = 8 "
            If rs1.State = 1 Then rs1.Close()
            rs1.Open(SSQL1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If rs1.RecordCount > 0 Then
                If IsDBNull(rs1.Fields(0).Value) = False Then vch_opt_fld_name = rs1.Fields(0).Value
            End If
            ' rs1 is only opened inside this branch, so closing it here keeps Open and Close
            ' paired.
            rs1.Close()
        End If
        Return vch_opt_fld_name
    End Function
    '-----------------------------
    '-- Vch_Optional_Field_Name9
    '------------------------------
    Public Function Voucher_Optional_Field_Name9(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' Caption lookup for slot 9, the highest slot handled by these caption lookups, following
        ' the same steps as slot 1.
        Dim SSQL, SSQL1, vch_opt_fld_name As String
        Dim rs1 As New ADODB.Recordset
        rs1.CursorLocation = CursorLocationEnum.adUseClient
        vch_opt_fld_name = " "
        SSQL = "SELECT seriescode FROM tran1 WHERE VCHCODE = " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' For voucher 105 with series code 7, the two queries are SELECT seriescode FROM tran1
            ' WHERE VCHCODE = 105 and then SELECT caption FROM masteroptional WHERE Mastercode = 7
            ' and srno = 9.
            SSQL1 = "SELECT caption FROM masteroptional WHERE Mastercode = " & DatabaseHandles.CacheRecordset.Fields(0).Value & " and  srno = 9 "
            If rs1.State = 1 Then rs1.Close()
            rs1.Open(SSQL1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If rs1.RecordCount > 0 Then
                If IsDBNull(rs1.Fields(0).Value) = False Then vch_opt_fld_name = rs1.Fields(0).Value
            End If
            rs1.Close()
        End If
        Return vch_opt_fld_name
    End Function

End Class
