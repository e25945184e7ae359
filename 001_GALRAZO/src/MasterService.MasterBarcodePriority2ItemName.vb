' Resolves a scanned or typed code to an item name by trying up to five lookup strategies in a
' caller-chosen order, then rejects the match if the item is flagged or blocked for the voucher
' type. Each priority argument picks one strategy code from 0 to 10, and the first strategy that
' yields a non-empty name wins; later stages are skipped with a jump to the block check. Most
' strategies delegate to other lookup methods of MasterService, while the composite (8) and GS1
' (9) strategies query tables directly through QueryExecutor and read InventorySettings. The block
' check turns the name back into a master code, reads the item's b44 flag from master1 and the
' masterhelp block list, and clears the whole result if either applies.
Imports System.Data.OleDb
Imports System.Management
Imports System.Drawing.Printing
Imports System.Data.SqlClient
Imports System.Security.Cryptography

Partial Public Class MasterService
    ''' <summary>
    ''' Returns a udtMasterBarcodePriority whose ItemName, BarcodePriority and SearchBarcode fields
    ''' describe the match, or Nothing when no stage matches or the matched item is rejected at
    ''' CheckBlocked. Priority1 to Priority5 are tried strictly in that order, and a value outside
    ''' 0..10 makes its stage do nothing. With the defaults the order is codes 0, 1, 2, 3, 4.
    ''' MasterType is passed only to the alias lookups. Vchtype is only read here, to build the
    ''' block-list pattern.
    ''' </summary>
    Public Function MasterBarcodePriority2ItemName(ByVal MasterName As String, ByVal MasterType As Integer, Optional ByRef Vchtype As Long = 0, Optional ByVal Priority1 As Integer = 0, Optional ByVal Priority2 As Integer = 1, Optional ByVal Priority3 As Integer = 2, Optional ByVal Priority4 As Integer = 3, Optional ByVal Priority5 As Integer = 4) As udtMasterBarcodePriority
        ' The empty-string test after each stage decides whether to go on, so ItemName must start
        ' empty; a stage whose code matches no branch leaves it empty and the next stage runs.
        MasterBarcodePriority2ItemName.ItemName = ""
        If Priority1 = 0 Then
            ' Codes 0 and 4 make the same MasterNameAlias2Name call; they differ only in the
            ' BarcodePriority value stamped on the result.
            MasterBarcodePriority2ItemName.ItemName = MasterNameAlias2Name(MasterName, MasterType)
            MasterBarcodePriority2ItemName.BarcodePriority = 0
            ' SearchBarcode is always the full input string, even in the composite branch where
            ' only part of it is used for the lookup.
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        ElseIf Priority1 = 1 Then
            MasterBarcodePriority2ItemName.ItemName = MasterBatchNumber2ItemName(MasterName)
            ' Each branch stamps BarcodePriority with its own code, so the caller can tell which
            ' strategy produced the name.
            MasterBarcodePriority2ItemName.BarcodePriority = 1
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        ElseIf Priority1 = 2 Then
            MasterBarcodePriority2ItemName.ItemName = MasterSRNo2ItemName(MasterName)
            MasterBarcodePriority2ItemName.BarcodePriority = 2
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        ElseIf Priority1 = 3 Then
            MasterBarcodePriority2ItemName.ItemName = MasterBCN2ItemName(MasterName)
            MasterBarcodePriority2ItemName.BarcodePriority = 3
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        ElseIf Priority1 = 4 Then
            MasterBarcodePriority2ItemName.ItemName = Me.MasterNameAlias2Name(MasterName, MasterType)
            MasterBarcodePriority2ItemName.BarcodePriority = 4
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        ElseIf Priority1 = 5 Then
            MasterBarcodePriority2ItemName.ItemName = MasterBatch2ItemName(MasterName)
            MasterBarcodePriority2ItemName.BarcodePriority = 5
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        ElseIf Priority1 = 6 Then
            MasterBarcodePriority2ItemName.ItemName = MasterLotNo2ItemName(MasterName)
            MasterBarcodePriority2ItemName.BarcodePriority = 6
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        ElseIf Priority1 = 7 Then
            MasterBarcodePriority2ItemName.ItemName = MasterBundle2ItemName(MasterName)
            MasterBarcodePriority2ItemName.BarcodePriority = 7
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        ElseIf Priority1 = 8 Then
            ' Composite barcodes come in two layouts: BarCodeType 0 uses fixed widths from a
            ' stored structure, and any other value uses a separator character.
            Dim MasterBarcode As ADODB.Recordset
            Dim Strsql As String
            If InventorySettings.udtInvCompositeBarcodeDet.BarCodeType = 0 Then
                ' DefaultStucture is concatenated without quotes, so StucCode is compared as a
                ' number.
                Strsql = "Select * from CompositeBarcodeStucConfig where StucCode = " & InventorySettings.udtInvCompositeBarcodeDet.DefaultStucture & ""
                MasterBarcode = New ADODB.Recordset
                MasterBarcode = QueryExecutor.RunSqlQueryReturn(Strsql, 1)
                ' With no configuration row for the structure, this stage sets nothing and the
                ' next priority runs.
                If MasterBarcode.RecordCount > 0 Then
                    Do Until MasterBarcode.EOF
                        ' The first CompWidth1 characters form the item part; for example
                        ' "ABC12345" with CompWidth1 = 3 looks up "ABC". Mid with a width past the
                        ' end returns the whole string, so "AB" with width 5 looks up "AB".
                        MasterBarcodePriority2ItemName.ItemName = MasterNameAlias2Name(Mid(MasterName, 1, MasterBarcode.Fields("CompWidth1").Value), MasterType)
                        MasterBarcodePriority2ItemName.BarcodePriority = 8
                        MasterBarcodePriority2ItemName.SearchBarcode = MasterName
                        ' Every row overwrites the result, so with several rows for one structure
                        ' only the last row's width counts.
                        MasterBarcode.MoveNext()
                    Loop
                End If
            Else
                Dim MasterDets() As String
                ' Binary comparison makes the separator match case-sensitive; for example
                ' "ITEM01|B7" with SpecialChar "|" gives ("ITEM01", "B7").
                MasterDets = Split(MasterName, InventorySettings.udtInvCompositeBarcodeDet.SpecialChar, , CompareMethod.Binary)
                ' UBound is 0 when the separator does not occur, so a string with no separator is
                ' not treated as composite, and this stage leaves the name empty.
                If UBound(MasterDets) > 0 Then
                    ' Only the first segment is resolved; later segments are ignored here.
                    MasterBarcodePriority2ItemName.ItemName = MasterNameAlias2Name(MasterDets(0), MasterType)
                    MasterBarcodePriority2ItemName.BarcodePriority = 8
                    MasterBarcodePriority2ItemName.SearchBarcode = MasterName
                End If
            End If
            ' In the separator layout the recordset is never assigned, so it is closed only when
            ' the fixed-width query actually ran.
            If MasterBarcode IsNot Nothing Then MasterBarcode.Close()

        ElseIf Priority1 = 9 Then
            '' Added to fetch the GS1 Master Barcode Check
            Dim MasterBarcode As ADODB.Recordset
            Dim Strsql As String
            ' Single quotes in the input are doubled so they stay inside the SQL literal; for
            ' example "O'NEIL" is sent as 'O''NEIL'. The subquery turns the row's itemcode into
            ' the master1 Name, returned as ItmName.
            Strsql = "Select *,(select Name from master1 where code = p.itemcode) as ItmName  from PreDefineGS1Master as p where BCN = '" & Replace(MasterName, "'", "''") & "'"
            MasterBarcode = New ADODB.Recordset
            MasterBarcode = QueryExecutor.RunSqlQueryReturn(Strsql, 1)
            ' If no GS1 row has this BCN, the name stays empty and the next stage runs.
            If MasterBarcode.RecordCount > 0 Then
                Do Until MasterBarcode.EOF
                    ' When several rows share the BCN, the loop keeps the last row's item name.
                    MasterBarcodePriority2ItemName.ItemName = MasterBarcode.Fields("ItmName").Value
                    MasterBarcodePriority2ItemName.BarcodePriority = 9
                    MasterBarcodePriority2ItemName.SearchBarcode = MasterName
                    MasterBarcode.MoveNext()
                Loop
            End If
            ' Here the query always runs, so the recordset is closed without a null check.
            MasterBarcode.Close()
            '' ENDs adding Fetch gs1master barcode
        ElseIf Priority1 = 10 Then
            ' Code 10 is the last strategy code; any higher value matches no branch.
            MasterBarcodePriority2ItemName.ItemName = MasterMRPBCN2ItemName(MasterName)
            MasterBarcodePriority2ItemName.BarcodePriority = 10
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        End If
        ' A non-empty name ends the cascade at once; the lower priorities are never evaluated, and
        ' only the block check remains.
        If MasterBarcodePriority2ItemName.ItemName <> "" Then GoTo CheckBlocked
        ' Stage two runs only when stage one found nothing; its default of 1 tries the
        ' batch-number lookup next.
        If Priority2 = 0 Then
            MasterBarcodePriority2ItemName.ItemName = MasterNameAlias2Name(MasterName, MasterType)
            MasterBarcodePriority2ItemName.BarcodePriority = 0
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        ElseIf Priority2 = 1 Then
            MasterBarcodePriority2ItemName.ItemName = MasterBatchNumber2ItemName(MasterName)
            MasterBarcodePriority2ItemName.BarcodePriority = 1
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        ElseIf Priority2 = 2 Then
            MasterBarcodePriority2ItemName.ItemName = MasterSRNo2ItemName(MasterName)
            MasterBarcodePriority2ItemName.BarcodePriority = 2
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        ElseIf Priority2 = 3 Then
            MasterBarcodePriority2ItemName.ItemName = MasterBCN2ItemName(MasterName)
            MasterBarcodePriority2ItemName.BarcodePriority = 3
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        ElseIf Priority2 = 4 Then
            MasterBarcodePriority2ItemName.ItemName = Me.MasterNameAlias2Name(MasterName, MasterType)
            MasterBarcodePriority2ItemName.BarcodePriority = 4
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        ElseIf Priority2 = 5 Then
            MasterBarcodePriority2ItemName.ItemName = MasterBatch2ItemName(MasterName)
            MasterBarcodePriority2ItemName.BarcodePriority = 5
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        ElseIf Priority2 = 6 Then
            MasterBarcodePriority2ItemName.ItemName = MasterLotNo2ItemName(MasterName)
            MasterBarcodePriority2ItemName.BarcodePriority = 6
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        ElseIf Priority2 = 7 Then
            MasterBarcodePriority2ItemName.ItemName = MasterBundle2ItemName(MasterName)
            MasterBarcodePriority2ItemName.BarcodePriority = 7
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        ElseIf Priority2 = 8 Then
            Dim MasterBarcode As ADODB.Recordset
            Dim Strsql As String
            If InventorySettings.udtInvCompositeBarcodeDet.BarCodeType = 0 Then
                ' This is the same fixed-width composite query as stage one; the composite
                ' settings are read again at each stage that uses code 8.
                Strsql = "Select * from CompositeBarcodeStucConfig where StucCode = " & InventorySettings.udtInvCompositeBarcodeDet.DefaultStucture & ""
                MasterBarcode = New ADODB.Recordset
                MasterBarcode = QueryExecutor.RunSqlQueryReturn(Strsql, 1)
                If MasterBarcode.RecordCount > 0 Then
                    Do Until MasterBarcode.EOF
                        ' A CompWidth1 of 0 gives an empty prefix, which is passed to the alias
                        ' lookup as is.
                        MasterBarcodePriority2ItemName.ItemName = MasterNameAlias2Name(Mid(MasterName, 1, MasterBarcode.Fields("CompWidth1").Value), MasterType)
                        MasterBarcodePriority2ItemName.BarcodePriority = 8
                        MasterBarcodePriority2ItemName.SearchBarcode = MasterName
                        MasterBarcode.MoveNext()
                    Loop
                End If
            Else
                Dim MasterDets() As String
                ' A separator longer than one character is matched as a whole substring by Split.
                MasterDets = Split(MasterName, InventorySettings.udtInvCompositeBarcodeDet.SpecialChar, , CompareMethod.Binary)
                If UBound(MasterDets) > 0 Then
                    MasterBarcodePriority2ItemName.ItemName = MasterNameAlias2Name(MasterDets(0), MasterType)
                    MasterBarcodePriority2ItemName.BarcodePriority = 8
                    MasterBarcodePriority2ItemName.SearchBarcode = MasterName
                End If
            End If
            ' The recordset is declared inside this branch, so each stage closes its own instance.
            If MasterBarcode IsNot Nothing Then MasterBarcode.Close()
        ElseIf Priority2 = 9 Then
            '' Added to fetch the GS1 Master Barcode Check
            Dim MasterBarcode As ADODB.Recordset
            Dim Strsql As String
            ' The GS1 query matches BCN exactly against the full input; no part of the string is
            ' extracted first.
            Strsql = "Select *,(select Name from master1 where code = p.itemcode) as ItmName  from PreDefineGS1Master as p where BCN = '" & Replace(MasterName, "'", "''") & "'"
            MasterBarcode = New ADODB.Recordset
            MasterBarcode = QueryExecutor.RunSqlQueryReturn(Strsql, 1)
            If MasterBarcode.RecordCount > 0 Then
                Do Until MasterBarcode.EOF
                    MasterBarcodePriority2ItemName.ItemName = MasterBarcode.Fields("ItmName").Value
                    MasterBarcodePriority2ItemName.BarcodePriority = 9
                    MasterBarcodePriority2ItemName.SearchBarcode = MasterName
                    MasterBarcode.MoveNext()
                Loop
            End If
            MasterBarcode.Close()
            '' ENDs adding Fetch gs1master barcode
        ElseIf Priority2 = 10 Then
            MasterBarcodePriority2ItemName.ItemName = MasterMRPBCN2ItemName(MasterName)
            MasterBarcodePriority2ItemName.BarcodePriority = 10
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        End If
        ' Stage two's result is tested the same way as stage one's before stage three is tried.
        If MasterBarcodePriority2ItemName.ItemName <> "" Then GoTo CheckBlocked

        ' Stage three defaults to 2, the serial-number lookup, so with the defaults it is tried
        ' only after alias and batch-number lookups fail.
        If Priority3 = 0 Then
            MasterBarcodePriority2ItemName.ItemName = MasterNameAlias2Name(MasterName, MasterType)
            MasterBarcodePriority2ItemName.BarcodePriority = 0
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        ElseIf Priority3 = 1 Then
            MasterBarcodePriority2ItemName.ItemName = MasterBatchNumber2ItemName(MasterName)
            MasterBarcodePriority2ItemName.BarcodePriority = 1
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        ElseIf Priority3 = 2 Then
            MasterBarcodePriority2ItemName.ItemName = MasterSRNo2ItemName(MasterName)
            MasterBarcodePriority2ItemName.BarcodePriority = 2
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        ElseIf Priority3 = 3 Then
            MasterBarcodePriority2ItemName.ItemName = MasterBCN2ItemName(MasterName)
            MasterBarcodePriority2ItemName.BarcodePriority = 3
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        ElseIf Priority3 = 4 Then
            MasterBarcodePriority2ItemName.ItemName = Me.MasterNameAlias2Name(MasterName, MasterType)
            MasterBarcodePriority2ItemName.BarcodePriority = 4
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        ElseIf Priority3 = 5 Then
            MasterBarcodePriority2ItemName.ItemName = MasterBatch2ItemName(MasterName)
            MasterBarcodePriority2ItemName.BarcodePriority = 5
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        ElseIf Priority3 = 6 Then
            MasterBarcodePriority2ItemName.ItemName = MasterLotNo2ItemName(MasterName)
            MasterBarcodePriority2ItemName.BarcodePriority = 6
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        ElseIf Priority3 = 7 Then
            MasterBarcodePriority2ItemName.ItemName = MasterBundle2ItemName(MasterName)
            MasterBarcodePriority2ItemName.BarcodePriority = 7
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        ElseIf Priority3 = 8 Then
            Dim MasterBarcode As ADODB.Recordset
            Dim Strsql As String
            ' The BarCodeType setting is read when this stage runs, not once for the whole call.
            If InventorySettings.udtInvCompositeBarcodeDet.BarCodeType = 0 Then
                Strsql = "Select * from CompositeBarcodeStucConfig where StucCode = " & InventorySettings.udtInvCompositeBarcodeDet.DefaultStucture & ""
                MasterBarcode = New ADODB.Recordset
                MasterBarcode = QueryExecutor.RunSqlQueryReturn(Strsql, 1)
                If MasterBarcode.RecordCount > 0 Then
                    Do Until MasterBarcode.EOF
                        MasterBarcodePriority2ItemName.ItemName = MasterNameAlias2Name(Mid(MasterName, 1, MasterBarcode.Fields("CompWidth1").Value), MasterType)
                        MasterBarcodePriority2ItemName.BarcodePriority = 8
                        MasterBarcodePriority2ItemName.SearchBarcode = MasterName
                        MasterBarcode.MoveNext()
                    Loop
                End If
            Else

                Dim MasterDets() As String
                MasterDets = Split(MasterName, InventorySettings.udtInvCompositeBarcodeDet.SpecialChar, , CompareMethod.Binary)
                ' With two separators, for example "A|B|C", UBound is 2 and only "A" is looked up.
                If UBound(MasterDets) > 0 Then
                    MasterBarcodePriority2ItemName.ItemName = MasterNameAlias2Name(MasterDets(0), MasterType)
                    MasterBarcodePriority2ItemName.BarcodePriority = 8
                    MasterBarcodePriority2ItemName.SearchBarcode = MasterName
                End If
            End If
            If MasterBarcode IsNot Nothing Then MasterBarcode.Close()
        ElseIf Priority3 = 9 Then
            '' Added to fetch the GS1 Master Barcode Check
            Dim MasterBarcode As ADODB.Recordset
            Dim Strsql As String
            Strsql = "Select *,(select Name from master1 where code = p.itemcode) as ItmName  from PreDefineGS1Master as p where BCN = '" & Replace(MasterName, "'", "''") & "'"
            MasterBarcode = New ADODB.Recordset
            ' The query is built and run afresh here with the same text as the earlier stages.
            MasterBarcode = QueryExecutor.RunSqlQueryReturn(Strsql, 1)
            If MasterBarcode.RecordCount > 0 Then
                Do Until MasterBarcode.EOF
                    MasterBarcodePriority2ItemName.ItemName = MasterBarcode.Fields("ItmName").Value
                    MasterBarcodePriority2ItemName.BarcodePriority = 9
                    MasterBarcodePriority2ItemName.SearchBarcode = MasterName
                    MasterBarcode.MoveNext()
                Loop
            End If
            MasterBarcode.Close()
            '' ENDs adding Fetch gs1master barcode
        ElseIf Priority3 = 10 Then
            MasterBarcodePriority2ItemName.ItemName = MasterMRPBCN2ItemName(MasterName)
            MasterBarcodePriority2ItemName.BarcodePriority = 10
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        End If
        ' If stage three also finds nothing, the fourth priority is tried next.
        If MasterBarcodePriority2ItemName.ItemName <> "" Then GoTo CheckBlocked

        ' Stage four defaults to 3, the MasterBCN2ItemName lookup.
        If Priority4 = 0 Then
            MasterBarcodePriority2ItemName.ItemName = MasterNameAlias2Name(MasterName, MasterType)
            MasterBarcodePriority2ItemName.BarcodePriority = 0
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        ElseIf Priority4 = 1 Then
            MasterBarcodePriority2ItemName.ItemName = MasterBatchNumber2ItemName(MasterName)
            MasterBarcodePriority2ItemName.BarcodePriority = 1
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        ElseIf Priority4 = 2 Then
            MasterBarcodePriority2ItemName.ItemName = MasterSRNo2ItemName(MasterName)
            MasterBarcodePriority2ItemName.BarcodePriority = 2
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        ElseIf Priority4 = 3 Then
            MasterBarcodePriority2ItemName.ItemName = MasterBCN2ItemName(MasterName)
            MasterBarcodePriority2ItemName.BarcodePriority = 3
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        ElseIf Priority4 = 4 Then
            MasterBarcodePriority2ItemName.ItemName = Me.MasterNameAlias2Name(MasterName, MasterType)
            MasterBarcodePriority2ItemName.BarcodePriority = 4
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        ElseIf Priority4 = 5 Then
            MasterBarcodePriority2ItemName.ItemName = MasterBatch2ItemName(MasterName)
            MasterBarcodePriority2ItemName.BarcodePriority = 5
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        ElseIf Priority4 = 6 Then
            MasterBarcodePriority2ItemName.ItemName = MasterLotNo2ItemName(MasterName)
            MasterBarcodePriority2ItemName.BarcodePriority = 6
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        ElseIf Priority4 = 7 Then
            MasterBarcodePriority2ItemName.ItemName = MasterBundle2ItemName(MasterName)
            MasterBarcodePriority2ItemName.BarcodePriority = 7
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        ElseIf Priority4 = 8 Then
            Dim MasterBarcode As ADODB.Recordset
            Dim Strsql As String
            If InventorySettings.udtInvCompositeBarcodeDet.BarCodeType = 0 Then
                Strsql = "Select * from CompositeBarcodeStucConfig where StucCode = " & InventorySettings.udtInvCompositeBarcodeDet.DefaultStucture & ""
                MasterBarcode = New ADODB.Recordset
                MasterBarcode = QueryExecutor.RunSqlQueryReturn(Strsql, 1)
                If MasterBarcode.RecordCount > 0 Then
                    Do Until MasterBarcode.EOF
                        ' A structure with many configuration rows runs the alias lookup once per
                        ' row; only the final call's result is kept.
                        MasterBarcodePriority2ItemName.ItemName = MasterNameAlias2Name(Mid(MasterName, 1, MasterBarcode.Fields("CompWidth1").Value), MasterType)
                        MasterBarcodePriority2ItemName.BarcodePriority = 8
                        MasterBarcodePriority2ItemName.SearchBarcode = MasterName
                        MasterBarcode.MoveNext()
                    Loop
                End If
            Else
                Dim MasterDets() As String
                MasterDets = Split(MasterName, InventorySettings.udtInvCompositeBarcodeDet.SpecialChar, , CompareMethod.Binary)
                ' An input that starts with the separator, such as "|X", gives an empty first
                ' segment, which is passed to the alias lookup.
                If UBound(MasterDets) > 0 Then
                    MasterBarcodePriority2ItemName.ItemName = MasterNameAlias2Name(MasterDets(0), MasterType)
                    MasterBarcodePriority2ItemName.BarcodePriority = 8
                    MasterBarcodePriority2ItemName.SearchBarcode = MasterName
                End If
            End If
            If MasterBarcode IsNot Nothing Then MasterBarcode.Close()
        ElseIf Priority4 = 9 Then
            '' Added to fetch the GS1 Master Barcode Check
            Dim MasterBarcode As ADODB.Recordset
            Dim Strsql As String
            Strsql = "Select *,(select Name from master1 where code = p.itemcode) as ItmName  from PreDefineGS1Master as p where BCN = '" & Replace(MasterName, "'", "''") & "'"
            MasterBarcode = New ADODB.Recordset
            MasterBarcode = QueryExecutor.RunSqlQueryReturn(Strsql, 1)
            ' The RecordCount guard means an empty GS1 result leaves the stage-four name empty.
            If MasterBarcode.RecordCount > 0 Then
                Do Until MasterBarcode.EOF
                    MasterBarcodePriority2ItemName.ItemName = MasterBarcode.Fields("ItmName").Value
                    MasterBarcodePriority2ItemName.BarcodePriority = 9
                    MasterBarcodePriority2ItemName.SearchBarcode = MasterName
                    MasterBarcode.MoveNext()
                Loop
            End If
            MasterBarcode.Close()
            '' ENDs adding Fetch gs1master barcode
        ElseIf Priority4 = 10 Then
            MasterBarcodePriority2ItemName.ItemName = MasterMRPBCN2ItemName(MasterName)
            MasterBarcodePriority2ItemName.BarcodePriority = 10
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        End If
        ' Reaching stage five means the first four chosen strategies all returned empty names.
        If MasterBarcodePriority2ItemName.ItemName <> "" Then GoTo CheckBlocked

        ' Stage five defaults to 4, so with all defaults the final stage calls the same alias
        ' lookup as stage one, stamped with priority 4.
        If Priority5 = 0 Then
            MasterBarcodePriority2ItemName.ItemName = MasterNameAlias2Name(MasterName, MasterType)
            MasterBarcodePriority2ItemName.BarcodePriority = 0
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        ElseIf Priority5 = 1 Then
            MasterBarcodePriority2ItemName.ItemName = MasterBatchNumber2ItemName(MasterName)
            MasterBarcodePriority2ItemName.BarcodePriority = 1
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        ElseIf Priority5 = 2 Then
            MasterBarcodePriority2ItemName.ItemName = MasterSRNo2ItemName(MasterName)
            MasterBarcodePriority2ItemName.BarcodePriority = 2
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        ElseIf Priority5 = 3 Then
            MasterBarcodePriority2ItemName.ItemName = MasterBCN2ItemName(MasterName)
            MasterBarcodePriority2ItemName.BarcodePriority = 3
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        ElseIf Priority5 = 4 Then
            MasterBarcodePriority2ItemName.ItemName = Me.MasterNameAlias2Name(MasterName, MasterType)
            MasterBarcodePriority2ItemName.BarcodePriority = 4
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        ElseIf Priority5 = 5 Then
            MasterBarcodePriority2ItemName.ItemName = MasterBatch2ItemName(MasterName)
            MasterBarcodePriority2ItemName.BarcodePriority = 5
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        ElseIf Priority5 = 6 Then
            MasterBarcodePriority2ItemName.ItemName = MasterLotNo2ItemName(MasterName)
            MasterBarcodePriority2ItemName.BarcodePriority = 6
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        ElseIf Priority5 = 7 Then
            MasterBarcodePriority2ItemName.ItemName = MasterBundle2ItemName(MasterName)
            MasterBarcodePriority2ItemName.BarcodePriority = 7
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        ElseIf Priority5 = 8 Then
            Dim MasterBarcode As ADODB.Recordset
            Dim Strsql As String
            If InventorySettings.udtInvCompositeBarcodeDet.BarCodeType = 0 Then
                Strsql = "Select * from CompositeBarcodeStucConfig where StucCode = " & InventorySettings.udtInvCompositeBarcodeDet.DefaultStucture & ""
                MasterBarcode = New ADODB.Recordset
                MasterBarcode = QueryExecutor.RunSqlQueryReturn(Strsql, 1)
                If MasterBarcode.RecordCount > 0 Then
                    Do Until MasterBarcode.EOF
                        ' As in the earlier stages, the fixed-width prefix is always taken from
                        ' the first character of the input.
                        MasterBarcodePriority2ItemName.ItemName = MasterNameAlias2Name(Mid(MasterName, 1, MasterBarcode.Fields("CompWidth1").Value), MasterType)
                        MasterBarcodePriority2ItemName.BarcodePriority = 8
                        MasterBarcodePriority2ItemName.SearchBarcode = MasterName
                        MasterBarcode.MoveNext()
                    Loop
                End If
            Else
                Dim MasterDets() As String
                MasterDets = Split(MasterName, InventorySettings.udtInvCompositeBarcodeDet.SpecialChar, , CompareMethod.Binary)
                If UBound(MasterDets) > 0 Then
                    ' Only a successful split sets BarcodePriority to 8; otherwise every field
                    ' stays as it was.
                    MasterBarcodePriority2ItemName.ItemName = MasterNameAlias2Name(MasterDets(0), MasterType)
                    MasterBarcodePriority2ItemName.BarcodePriority = 8
                    MasterBarcodePriority2ItemName.SearchBarcode = MasterName
                End If
            End If
            If MasterBarcode IsNot Nothing Then MasterBarcode.Close()
        ElseIf Priority5 = 9 Then
            '' Added to fetch the GS1 Master Barcode Check
            Dim MasterBarcode As ADODB.Recordset
            Dim Strsql As String
            Strsql = "Select *,(select Name from master1 where code = p.itemcode) as ItmName  from PreDefineGS1Master as p where BCN = '" & Replace(MasterName, "'", "''") & "'"
            MasterBarcode = New ADODB.Recordset
            MasterBarcode = QueryExecutor.RunSqlQueryReturn(Strsql, 1)
            ' A GS1 match whose item code has no master1 row gives an ItmName with no name behind
            ' it.
            If MasterBarcode.RecordCount > 0 Then
                Do Until MasterBarcode.EOF
                    MasterBarcodePriority2ItemName.ItemName = MasterBarcode.Fields("ItmName").Value
                    MasterBarcodePriority2ItemName.BarcodePriority = 9
                    MasterBarcodePriority2ItemName.SearchBarcode = MasterName
                    MasterBarcode.MoveNext()
                Loop
            End If
            MasterBarcode.Close()
            '' ENDs adding Fetch gs1master barcode
        ElseIf Priority5 = 10 Then
            ' Code 10 delegates to MasterMRPBCN2ItemName, like the other single-call strategies.
            MasterBarcodePriority2ItemName.ItemName = MasterMRPBCN2ItemName(MasterName)
            MasterBarcodePriority2ItemName.BarcodePriority = 10
            MasterBarcodePriority2ItemName.SearchBarcode = MasterName
        End If
        ' Only when all five stages fail does the function return Nothing without running the
        ' block check.
        If MasterBarcodePriority2ItemName.ItemName = "" Then
            MasterBarcodePriority2ItemName = Nothing
            Exit Function
        End If
' Reached either by a GoTo from any stage that found a name or by falling through after a
' successful stage five.
CheckBlocked:
        Dim MC As Long
        Dim Multiserial As Boolean
        ' The name is turned back into a code with a fixed second argument of 6, whatever
        ' MasterType the caller passed.
        MC = MasterData.MasterName2Code(MasterBarcodePriority2ItemName.ItemName, 6)
        Dim rs As ADODB.Recordset
        Dim Str As String
        ' MC is concatenated as a number; if no master has this name, the query simply finds no
        ' row.
        Str = "Select b44  from master1 where code = " & MC & ""
        rs = New ADODB.Recordset
        ' A client-side cursor makes RecordCount report the real row count, which the next check
        ' depends on.
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' A new recordset is never open, so this guard only matters if the object is reused.
        If rs.State = 1 Then rs.Close()
        ' This query goes straight to CacheConnection, while the block-list query below goes
        ' through QueryExecutor.
        rs.Open(Str, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' Multiserial starts False and becomes True when the item's b44 value converts to True;
        ' with no row it stays False.
        If rs.RecordCount > 0 Then Multiserial = rs.Fields(0).Value
        Dim CHKStr As String
        ' Vchtype is wrapped in commas so that it matches a whole list entry; for example ",3,17,"
        ' matches Vchtype 17 but not 7 or 1.
        CHKStr = "select mastercode,blockmaster from masterhelp where mastercode=" & MC & " and  blockvchtype like '%," & Vchtype & ",%' "
        ' The first recordset is closed before the variable is reused for the block-list result.
        rs.Close()
        rs = QueryExecutor.RunSqlQueryReturn(CHKStr, 1)
        If rs.RecordCount > 0 Then
            ' Only a blockmaster of -1 marks the item as blocked; any other value leaves
            ' Multiserial unchanged.
            If rs.Fields("blockmaster").Value = -1 Then
                Multiserial = True
            End If
        End If
        ' Both recordsets are closed before the final decision, so no cursor stays open on any
        ' path through CheckBlocked.
        rs.Close()
        ' A flagged or blocked item is reported the same way as no match, so the caller cannot
        ' tell a rejected item from an unknown code.
        If Multiserial Then MasterBarcodePriority2ItemName = Nothing
    End Function

End Class
