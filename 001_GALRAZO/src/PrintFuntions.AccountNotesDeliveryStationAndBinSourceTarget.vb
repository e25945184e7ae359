' Print-field lookups that each turn a voucher code and a row serial number into one string by
' running a SQL query and reading the first column of the result. Most look up the MASTER1 row
' linked either to the voucher's TRAN1 header (V1 or V2) or to the TRAN2 row with trantype 0 for
' the given serial number. The bin functions read MasterBinItem rows for a voucher and serial
' number. Every query except one goes through the shared DatabaseHandles.CacheRecordset, which
' each call closes and reopens, so another lookup must not run while a caller is still reading
' that recordset. A missing row or a NULL value yields the preset default, which is an empty
' string, or a single space for the bin fields.
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Reads MASTER1.T44 for the master whose CODE is mastercode1 on the TRAN2 row with trantype 0,
    ''' the given srno and the given VCHCODE; Account_Note6 to Account_Note10 repeat this pattern
    ''' for T45 through T49, and TMPDESCNO plays no part in the query.
    ''' </summary>
    Public Function Account_Note5(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Account_Note5 = ""
        Dim tmpQry As String = "SELECT T44 FROM MASTER1 " & _
                       "WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and  VCHCODE=" & TMPVCHCODE & ") "
        Dim tmpStr As String
        ' State 1 is the ADO open state; the shared recordset must be closed before Open can be
        ' called on it again.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        ' The cursor type is 2 and the lock type is 3, which in ADO are a dynamic cursor and
        ' optimistic locking.
        DatabaseHandles.CacheRecordset.Open(tmpQry, DatabaseHandles.CacheConnection, 2, 3)
        tmpStr = ""
        ' When the IN subquery matches several codes, only the first returned record is read; when
        ' nothing matches, the preset empty string is returned.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' A NULL column is skipped so the empty default is kept, because assigning DBNull to a
            ' String would fail.
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Account_Note5 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads MASTER1.T45 for the TRAN2 account row (trantype 0) selected by srno and VCHCODE; an
    ''' empty string is returned when there is no match or the value is NULL.
    ''' </summary>
    Public Function Account_Note6(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Account_Note6 = ""
        Dim tmpQry As String = "SELECT T45 FROM MASTER1 " & _
                "WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and  VCHCODE=" & TMPVCHCODE & ") "
        Dim tmpStr As String
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpQry, DatabaseHandles.CacheConnection, 2, 3)
        tmpStr = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Account_Note6 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function
  
    ''' <summary>
    ''' Reads MASTER1.T46 for the same TRAN2 account row, in the same way as Account_Note5.
    ''' </summary>
    Public Function Account_Note7(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Account_Note7 = ""
        Dim tmpQry As String = "SELECT T46 FROM MASTER1 " & _
               "WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and  VCHCODE=" & TMPVCHCODE & ") "
        Dim tmpStr As String
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpQry, DatabaseHandles.CacheConnection, 2, 3)
        tmpStr = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Account_Note7 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads MASTER1.T47 for the same TRAN2 account row, in the same way as Account_Note5.
    ''' </summary>
    Public Function Account_Note8(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Account_Note8 = ""
        Dim tmpQry As String = "SELECT T47 FROM MASTER1 " & _
               "WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and  VCHCODE=" & TMPVCHCODE & ") "
        Dim tmpStr As String
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpQry, DatabaseHandles.CacheConnection, 2, 3)
        tmpStr = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Account_Note8 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads MASTER1.T48 for the same TRAN2 account row, in the same way as Account_Note5.
    ''' </summary>
    Public Function Account_Note9(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Account_Note9 = ""
        Dim tmpQry As String = "SELECT T48 FROM MASTER1 " & _
               "WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and  VCHCODE=" & TMPVCHCODE & ") "
        Dim tmpStr As String
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpQry, DatabaseHandles.CacheConnection, 2, 3)
        tmpStr = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Account_Note9 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads MASTER1.T49 for the same TRAN2 account row, in the same way as Account_Note5.
    ''' </summary>
    Public Function Account_Note10(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Account_Note10 = ""
        Dim tmpQry As String = "SELECT T49 FROM MASTER1 " & _
              "WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        Dim tmpStr As String
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpQry, DatabaseHandles.CacheConnection, 2, 3)
        tmpStr = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Account_Note10 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function


#Region "MBQtyProcess"
    ''' <summary>
    ''' Reads the numeric column v6 directly from the TRAN2 row with trantype 2, not from MASTER1,
    ''' and returns it as formatted text.
    ''' </summary>
    Public Function BS_Operated_On(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        BS_Operated_On = ""
        ' Each column of the filter is required: the voucher, the serial number and trantype 2
        ' together select the row.
        Dim tmpQry As String = "select v6 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & TMPSRNO & " and trantype=2 "
        Dim tmpStr As String
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpQry, DatabaseHandles.CacheConnection, 2, 3)
        tmpStr = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                ' The value goes through CDbl before it is passed to NumberToWords.FormatAmount
                ' with 2 as the second argument; a NULL v6 leaves the result empty.
                BS_Operated_On = NumberToWords.FormatAmount(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value), 2)
            End If
        End If
    End Function
#End Region

    ''' <summary>
    ''' Reads MASTER1.T71 for the party stored in TRAN1.V1 of the voucher. TMPSRNO does not appear
    ''' in the query, so every row of a voucher gets the same result.
    ''' </summary>
    Public Function Party_PIN_Code(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Party_PIN_Code = ""
        Dim tmpQry As String = "SELECT T71 FROM MASTER1 " & _
               "WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        Dim tmpCode As String
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpQry, DatabaseHandles.CacheConnection, 2, 3)
        tmpCode = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Party_PIN_Code = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads MASTER1.T71 either for the voucher's TRAN2 account row or, when no voucher code is
    ''' given, for an item found through BulkUBCPrint.
    ''' </summary>
    Public Function Account_PIN_Code(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_PIN_Code = ""
        Dim tmpQry As String
        Dim tmpStr As String
        ' A voucher code of zero selects the BulkUBCPrint path, and TMPSRNO is then used as that
        ' table's SrNo.
        If TMPVCHCODE <> 0 Then
            tmpQry = "SELECT T71 FROM MASTER1 " & _
                "WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & "  and VCHCODE=" & TMPVCHCODE & ") "

            If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(tmpQry, DatabaseHandles.CacheConnection, 2, 3)
            tmpStr = ""
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    Account_PIN_Code = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
            End If
        Else
            ' Example: with TMPVCHCODE 0 and TMPSRNO 3, the BulkUBCPrint row with SrNo 3 supplies
            ' ItemCode, say 1205, and the next query becomes CODE IN (1205).
            tmpQry = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim tmpDataTable1 As New ADODB.Recordset
            ' This lookup uses QueryExecutor rather than the shared recordset, so it leaves
            ' CacheRecordset untouched until the second query below.
            tmpDataTable1 = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(tmpQry, 1)
            ' Stays 0 when BulkUBCPrint has no row or ItemCode is NULL, and the MASTER1 query then
            ' searches for CODE 0.
            Dim tmpICode As Long = 0
            If tmpDataTable1.RecordCount > 0 Then
                If Not IsDBNull(tmpDataTable1.Fields("ItemCode").Value) Then
                    tmpICode = tmpDataTable1.Fields("ItemCode").Value
                End If
            End If
            ' The item code is placed directly into the IN list as a single value.
            tmpQry = "SELECT T71 FROM MASTER1 " & _
                          "WHERE CODE IN (" & tmpICode & ") "
            If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(tmpQry, DatabaseHandles.CacheConnection, 2, 3)
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    Account_PIN_Code = DatabaseHandles.CacheRecordset.Fields(0).Value
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads MASTER1.T16 for the party in TRAN1.V1. It follows the same pattern as Party_PIN_Code,
    ''' and TMPSRNO is not part of the query.
    ''' </summary>
    Public Function Party_Transport(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Party_Transport = ""
        Dim tmpQry As String = "SELECT T16 FROM MASTER1 " & _
               "WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        Dim tmpCode As String
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpQry, DatabaseHandles.CacheConnection, 2, 3)
        tmpCode = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Party_Transport = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads MASTER1.T16 for the TRAN2 account row (trantype 0, given srno and VCHCODE); the order
    ''' of the conditions in the WHERE clause does not affect the result.
    ''' </summary>
    Public Function Account_Transport(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Transport = ""
        Dim tmpQry As String = "SELECT T16 FROM MASTER1 " & _
           "WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE srno=" & TMPSRNO & " and trantype=0 and VCHCODE=" & TMPVCHCODE & ") "
        Dim tmpStr As String
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpQry, DatabaseHandles.CacheConnection, 2, 3)
        tmpStr = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Account_Transport = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads MASTER1.T13 for the party in TRAN1.V1 of the voucher, so the result is the same for
    ''' every serial number.
    ''' </summary>
    Public Function Party_Station_of_Delivery(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Party_Station_of_Delivery = ""
        Dim tmpQry As String = "SELECT T13 FROM MASTER1 " & _
               "WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        Dim tmpCode As String
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpQry, DatabaseHandles.CacheConnection, 2, 3)
        tmpCode = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Party_Station_of_Delivery = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads MASTER1.T13 for the TRAN2 account row with trantype 0 selected by srno and VCHCODE.
    ''' </summary>
    Public Function Account_Station_of_Delivery(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Account_Station_of_Delivery = ""
        Dim tmpQry As String = "SELECT T13 FROM MASTER1 " & _
            "WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        Dim tmpStr As String
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpQry, DatabaseHandles.CacheConnection, 2, 3)
        tmpStr = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Account_Station_of_Delivery = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function


    ''' <summary>
    ''' Runs the same query as Party_Station_of_Delivery and returns the same result; it is kept as
    ''' a separate print field.
    ''' </summary>
    Public Function Station(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim tmpQry As String, tmpStr As String
        Station = ""
        tmpQry = "SELECT T13 FROM MASTER1 " & _
                "WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpQry, DatabaseHandles.CacheConnection, 2, 3)
        tmpStr = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Station = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the name of the first source bin (mastercode2) among the bin items of this voucher
    ''' row, ordered by srno.
    ''' </summary>
    Public Function Bin_Source(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' The default is a single space, not an empty string, so a row with no bin still prints a
        ' blank.
        Bin_Source = " "
        ' Only bin items whose mastercode1 equals TRAN1.V2 of the same voucher are considered; TOP
        ' 1 together with ORDER BY srno picks the lowest srno.
        Dim tmpQry As String = "select name as SourceBin from master1 where code in (select top 1 mastercode2 from masterbinitem where vchcode=" & TMPVCHCODE & " and mcsrno =" & TMPSRNO & " and  mastercode1 in ( select v2 from tran1 where vchcode=" & TMPVCHCODE & ") order by srno) "
        Dim tmpStr As String
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpQry, DatabaseHandles.CacheConnection, 2, 3)
        tmpStr = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Bin_Source = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the name of TargetBin from the first bin item of this voucher row by srno. Unlike
    ''' Bin_Source, there is no filter on TRAN1.V2.
    ''' </summary>
    Public Function Bin_Target(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bin_Target = " "
        ' Example: if the bin items with srno 1 and 2 have target bins 40 and 41, the result is
        ' the MASTER1 name of code 40.
        Dim tmpQry As String = "select name as tBin from master1 where code in (select top 1 TargetBin  from masterbinitem where mcsrno =" & TMPSRNO & " and VchCode=" & TMPVCHCODE & " order by srno)"
        Dim tmpStr As String
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpQry, DatabaseHandles.CacheConnection, 2, 3)
        tmpStr = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Bin_Target = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Lists the names of every source bin (mastercode2) for the voucher row, one name per line.
    ''' </summary>
    Public Function Bin_Name_Continues(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bin_Name_Continues = " "
        ' Because of the IN subquery, a bin code that appears on several bin items gives one name
        ' only. There is no ORDER BY, so the names come in whatever order the database returns.
        Dim tmpQry As String = "select name as Bin from master1 where code in (select MasterCode2  from masterbinitem where mcsrno =" & TMPSRNO & " and VchCode=" & TMPVCHCODE & ") "
        Dim tmpStr As String
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpQry, DatabaseHandles.CacheConnection, 2, 3)
        tmpStr = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' The loop reads the shared recordset to the end, so no other lookup in this class may
            ' run until it finishes.
            Do While Not DatabaseHandles.CacheRecordset.EOF
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    ' Each name is followed by vbNewLine, and the text starts with the default
                    ' space; for bins A and B the result is " A", a newline, "B", and a trailing
                    ' newline.
                    Bin_Name_Continues = Bin_Name_Continues & DatabaseHandles.CacheRecordset.Fields(0).Value & vbNewLine
                End If
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If
    End Function

    ''' <summary>
    ''' Builds one text row for each bin item of the voucher row, ordered by srno. Fields are
    ''' separated by " ; " and each row ends with "&lt;NewRow&gt;", and the whole text is wrapped as
    ''' a TEXT print directive.
    ''' </summary>
    Public Function Bin_Continues(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bin_Continues = " "
        Dim tmpStr As String, tmpQry As String
        ' The subqueries fetch columns v1, V4 and V8 of the item master (aliased munit, Aunit,
        ' Sunit) and the names of the source and target bins, all in one row per bin item.
        tmpQry = "select vchcode,vchtype,mastercode"
        tmpQry = tmpQry & ",(select v1 from master1 where code=MasterBinItem.mastercode) as munit"
        tmpQry = tmpQry & ",(select V4 from master1 where code=MasterBinItem.mastercode) as Aunit"
        tmpQry = tmpQry & ",(select V8 from master1 where code=MasterBinItem.mastercode) as Sunit"
        tmpQry = tmpQry & ",mastercode2,(select Name from master1 where code=MasterBinItem.mastercode2) as Sour_Name"
        tmpQry = tmpQry & ",TargetBin,(select Name from master1 where code=MasterBinItem.TargetBin) as Target_Name"
        tmpQry = tmpQry & ",v1,v2,v3  from MasterBinItem"
        tmpQry = tmpQry & " where MCSrNo =" & TMPSRNO & " and vchcode=" & TMPVCHCODE & " order by srno"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpQry, DatabaseHandles.CacheConnection, 2, 3)
        tmpStr = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Do While Not DatabaseHandles.CacheRecordset.EOF
                ' Only vchtype 5 adds the target bin as a second field; every other voucher type
                ' prints the source bin only.
                If DatabaseHandles.CacheRecordset.Fields("vchtype").Value <> 5 Then
                    If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("Sour_Name").Value) Then
                        tmpStr = tmpStr & DatabaseHandles.CacheRecordset.Fields("Sour_Name").Value
                    End If
                    ' A NULL source name adds nothing, so that row's text starts directly with the
                    ' following " ; ".
                    If IsDBNull(DatabaseHandles.CacheRecordset.Fields("Sour_Name").Value) Then
                        tmpStr = tmpStr & ""
                    End If
                Else
                    ' Example for vchtype 5 with source R1, target R2 and v1 = -12, where munit
                    ' equals Aunit: the row becomes "R1 ; R2 ; " followed by KPMainQtyFormat(12),
                    ' then " <NewRow>".
                    If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("Sour_Name").Value) Then
                        tmpStr = tmpStr & DatabaseHandles.CacheRecordset.Fields("Sour_Name").Value
                    End If
                    If IsDBNull(DatabaseHandles.CacheRecordset.Fields("Sour_Name").Value) Then
                        tmpStr = tmpStr & ""
                    End If
                    ' The target is joined with " ; " here; when it is NULL, the separator is
                    ' still added so the field positions stay aligned.
                    If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("Target_Name").Value) Then
                        tmpStr = tmpStr & " ; " & DatabaseHandles.CacheRecordset.Fields("Target_Name").Value
                    End If
                    If IsDBNull(DatabaseHandles.CacheRecordset.Fields("Target_Name").Value) Then
                        tmpStr = tmpStr & " ; "
                    End If
                End If
                ' A NULL v1 still adds an empty " ; " field, so the quantity columns keep their
                ' positions.
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("v1").Value) Then
                    ' Negative quantities are multiplied by -1, so the printed quantity is always
                    ' the absolute value.
                    If DatabaseHandles.CacheRecordset.Fields("v1").Value < 0 Then
                        tmpStr = tmpStr & " ; " & KPMainQtyFormat(DatabaseHandles.CacheRecordset.Fields("v1").Value * (-1)) & " "
                    Else
                        tmpStr = tmpStr & " ; " & KPMainQtyFormat(DatabaseHandles.CacheRecordset.Fields("v1").Value) & " "
                    End If
                Else
                    tmpStr = tmpStr & " ; "
                End If
                ' v2 is printed only when munit differs from Aunit; when they are equal, neither
                ' v2 nor v3 is added, even if Sunit is different.
                If DatabaseHandles.CacheRecordset.Fields("munit").Value <> DatabaseHandles.CacheRecordset.Fields("Aunit").Value Then
                    If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("v2").Value) Then
                        If DatabaseHandles.CacheRecordset.Fields("v2").Value < 0 Then
                            tmpStr = tmpStr & " ; " & KPMainQtyFormat(DatabaseHandles.CacheRecordset.Fields("v2").Value * (-1)) & " "
                        Else
                            tmpStr = tmpStr & " ; " & KPMainQtyFormat(DatabaseHandles.CacheRecordset.Fields("v2").Value) & " "
                        End If
                    Else
                        tmpStr = tmpStr & " ; "
                    End If
                    ' v3 is nested inside the v2 branch, so it appears only when munit differs
                    ' from Aunit and Aunit differs from Sunit.
                    If DatabaseHandles.CacheRecordset.Fields("Aunit").Value <> DatabaseHandles.CacheRecordset.Fields("Sunit").Value Then
                        If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("v3").Value) Then
                            If DatabaseHandles.CacheRecordset.Fields("v3").Value < 0 Then
                                tmpStr = tmpStr & " ; " & KPMainQtyFormat(DatabaseHandles.CacheRecordset.Fields("v3").Value * (-1)) & " "
                            Else
                                tmpStr = tmpStr & " ; " & KPMainQtyFormat(DatabaseHandles.CacheRecordset.Fields("v3").Value) & " "
                            End If
                        Else
                            tmpStr = tmpStr & " ; "
                        End If
                    End If
                End If
                ' The row marker is added even when every field is empty, so any bin item makes
                ' the final text non-blank.
                tmpStr = tmpStr & "<NewRow>"
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If
        ' With no bin items the text is empty, and the function returns its single-space default
        ' without a TEXT wrapper.
        If Len(Trim(tmpStr)) > 0 Then
            ' CharSize and CharAlign are inserted as the size and alignment arguments of the TEXT
            ' directive.
            Bin_Continues = "{TEXT," & tmpStr & "," & CharSize & "," & CharAlign & "}"
        End If
    End Function

End Class
