' Resolves per-line item details for printing: an item's default vendor and default location, a
' JPEG path for an item or parameter image, and the extra text fields attached to a voucher line.
' Most functions build a SQL string from a voucher code and serial number, close the shared
' DatabaseHandles.CacheRecordset if it is open, reopen it on CacheConnection and read the first
' row. The bulk branches of the image-parameter functions get their recordset from
' AppGlobals.QueryExecutor instead. Because the lookups share one cached recordset, each call
' discards whatever an earlier call left in it, so callers must use the returned string rather
' than that recordset.
Imports ADODB
Imports System.Data.SqlClient
Imports System.Math

Partial Public Class PrintFuntions

    'Item_Default_Vendor
    'Item_Default_Location_Name
    'Item_Default_Location_Print_Name
    'Item_Default_Location_Alias
    'Item_Default_Location_Print_Alias
    'Item_Stock_Val_Method ****STOCK VAL METHOD PENDING
    'Item_Notes

    Public Function Item_Default_Vendor(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' The lookup returns an empty string when no row matches or the selected field is null, so
        ' a printed field stays blank instead of failing.
        Dim IVALUE As String = "" 'FROM ITEM MASTER
        Dim tTABLE, tSTRING As String
        tSTRING = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT V37 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " ))"

        ' A negative serial number changes what TMPVCHCODE means: it is then the item's own master
        ' code, so the item can be resolved without a voucher. For example, (1234, -1) reads V37
        ' straight from master 1234.
        If TMPSRNO < 0 Then
            tSTRING = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT V37 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & ")  "
        End If

        ' ADO raises an error when Open is called on a recordset that is already open, so the
        ' shared recordset is closed first whatever query last used it.
        If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tSTRING, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim tSQLCom As String = ""
        ' Only the first field of the current (first) row is read, so if the subqueries match
        ' several masters, whichever row the provider returns first wins.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                IVALUE = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return IVALUE
    End Function

    Public Function Item_Default_Location_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim IVALUE As String = "" 'FROM ITEM MASTER
        Dim tTABLE, tSTRING As String
        ' Same route as the vendor lookup, but through the item's V36 column; the print-name and
        ' alias functions below follow this V36 route too and differ only in the column they
        ' return.
        tSTRING = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT V36 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " ))"

        If TMPSRNO < 0 Then
            tSTRING = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT V36 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & ")  "
        End If


        If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tSTRING, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim tSQLCom As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                IVALUE = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return IVALUE
    End Function

    Public Function Item_Default_Location_Print_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim IVALUE As String = "" 'FROM ITEM MASTER
        Dim tTABLE, tSTRING As String
        ' Returns PRINTNAME of the master referenced by V36, with the same negative-SRNO shortcut
        ' that treats TMPVCHCODE as the item code.
        tSTRING = "SELECT PRINTNAME FROM MASTER1 WHERE CODE IN (SELECT V36 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " ))"

        If TMPSRNO < 0 Then
            tSTRING = "SELECT PRINTNAME FROM MASTER1 WHERE CODE IN (SELECT V36 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & ")  "
        End If

        If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tSTRING, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim tSQLCom As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                IVALUE = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return IVALUE
    End Function

    Public Function Item_Default_Location_Alias(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim IVALUE As String = "" 'FROM ITEM MASTER
        Dim tTABLE, tSTRING As String
        ' Returns ALIAS of the master referenced by V36; an empty string results when the item has
        ' no V36 value or the alias is null.
        tSTRING = "SELECT ALIAS FROM MASTER1 WHERE CODE IN (SELECT V36 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " ))"

        If TMPSRNO < 0 Then
            tSTRING = "SELECT ALIAS FROM MASTER1 WHERE CODE IN (SELECT V36 FROM MASTER1 WHERE CODE = " & TMPVCHCODE & ")  "
        End If


        If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tSTRING, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim tSQLCom As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                IVALUE = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return IVALUE
    End Function

    Public Function Item_Stock_Val_Method(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Return "PENDING ****************"
    End Function

    Public Function Item_Notes(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Return "PENDING ****************"
    End Function

    Public Function Item_Image(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim IVALUE As String = ""
        ' The image folder and the naming basis come from inventory settings on every call, so a
        ' settings change takes effect on the next print without reloading anything here.
        Dim ImgpathP As String = AppGlobals.InventorySettings.ImgItmFolder
        ' ItemImageBasis picks the column that names the file: 0 uses NAME, 1 uses Alias, 2 uses
        ' PrintName, and any other value leaves the result empty.
        Dim IPart As Integer = AppGlobals.InventorySettings.ItemImageBasis
        Dim tSTRING2 As String = ""
        Dim tTABLE, tSTRING As String
        ' All three name columns are fetched in one query so the basis setting can choose among
        ' them after the fetch without a second round trip.
        tSTRING = "SELECT NAME,Alias,PrintName FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " )"

        If TMPSRNO < 0 Then
            tSTRING = "SELECT NAME,Alias,PrintName FROM MASTER1 WHERE CODE = " & TMPVCHCODE & ""
        End If

        If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tSTRING, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim tSQLCom As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IPart = 0 Then
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("NAME").Value) Then
                    ' The path is plain concatenation of folder, backslash, name and ".jpg"; for
                    ' folder "Pics" and name "Shirt" the result is "Pics\Shirt.jpg". Whether the
                    ' file exists is not checked here.
                    IVALUE = ImgpathP & "\" & DatabaseHandles.CacheRecordset.Fields("NAME").Value & ".jpg"
                End If
            End If
            If IPart = 1 Then
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("Alias").Value) Then
                    IVALUE = ImgpathP & "\" & DatabaseHandles.CacheRecordset.Fields("Alias").Value & ".jpg"
                End If
            End If
            If IPart = 2 Then
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("PrintName").Value) Then
                    IVALUE = ImgpathP & "\" & DatabaseHandles.CacheRecordset.Fields("PrintName").Value & ".jpg"
                End If
            End If
        End If
        tSTRING2 = IVALUE
        Return tSTRING2
    End Function

    Public Function Image_Item(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' Builds exactly the same path as Item_Image from the same settings and queries, so any
        ' change to the naming rule has to be made in both functions to keep them in step.
        Dim IVALUE As String = ""
        Dim ImgpathP As String = AppGlobals.InventorySettings.ImgItmFolder
        Dim IPart As Integer = AppGlobals.InventorySettings.ItemImageBasis
        Dim tSTRING2 As String = ""
        Dim tTABLE, tSTRING As String
        tSTRING = "SELECT NAME,Alias,PrintName FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " )"

        If TMPSRNO < 0 Then
            tSTRING = "SELECT NAME,Alias,PrintName FROM MASTER1 WHERE CODE = " & TMPVCHCODE & ""
        End If

        If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tSTRING, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim tSQLCom As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IPart = 0 Then
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("NAME").Value) Then
                    IVALUE = ImgpathP & "\" & DatabaseHandles.CacheRecordset.Fields("NAME").Value & ".jpg"
                End If
            End If
            If IPart = 1 Then
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("Alias").Value) Then
                    IVALUE = ImgpathP & "\" & DatabaseHandles.CacheRecordset.Fields("Alias").Value & ".jpg"
                End If
            End If
            If IPart = 2 Then
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("PrintName").Value) Then
                    IVALUE = ImgpathP & "\" & DatabaseHandles.CacheRecordset.Fields("PrintName").Value & ".jpg"
                End If
            End If
        End If
        tSTRING2 = IVALUE
        Return tSTRING2
    End Function

    Public Function Image_Parameter(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim IVALUE As String = ""
        ' Parameter images share the barcode image folder from the UBC parameter settings; only
        ' the file name differs between the functions that use this folder.
        Dim ImgpathP As String = AppGlobals.InventorySettings.udtInvParameterDet.udtInvParameterUBCDet.BarcodeImagePath
        Dim tSTRING2 As String = ""
        Dim tTABLE, tSTRING, Bcn As String

        ' A voucher code of zero selects bulk barcode printing: TMPSRNO is then the SrNo of a
        ' BulkUBCPrint row rather than a voucher line, and ParaSrno is ignored.
        If TMPVCHCODE <> 0 Then ''NOT BULK ENTRY
            ' The row is identified by voucher, item line and parameter serial; ParaSrno defaults
            ' to 1, so without it the first parameter row of the line is used.
            tSTRING = "select Para1 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""
            If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(tSTRING, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            Bcn = ""
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("Para1").Value) Then
                    ' Para1 holds a master parameter code, which MasterParameterCode2Name turns
                    ' into the name used as the file name; for a code whose name is "Blue" the
                    ' result is the folder plus "\Blue.jpg".
                    IVALUE = ImgpathP & "\" & MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields("Para1").Value) & ".jpg"
                End If
            End If
        Else ' IF BULK ENTRY BuLK UBC PRINTING (TMPVCHCODE = 0)
            tSTRING = "select P1 from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim rsquery As ADODB.Recordset
            rsquery = New ADODB.Recordset
            ' The bulk branch works on its own recordset returned by the query executor, so in
            ' this path the shared cache recordset is left as it was.
            rsquery = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(tSTRING, 1)
            If rsquery.RecordCount > 0 Then
                If Not IsDBNull(rsquery.Fields("P1").Value) Then
                    ' In bulk mode the file is named from P1 of the BulkUBCPrint row, again
                    ' converted from a parameter code to its name.
                    IVALUE = ImgpathP & "\" & MasterParameterCode2Name(rsquery.Fields("P1").Value) & ".jpg"
                End If
            End If

        End If
        tSTRING2 = IVALUE
        Return tSTRING2
    End Function

    Public Function Image_Parameter_LotNo(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim IVALUE As String = ""
        ' Lot images come from a separate LotNo image folder, unlike the other parameter image
        ' functions, which use the barcode folder.
        Dim ImgpathP As String = AppGlobals.InventorySettings.udtInvParameterDet.LotNoImagePath
        Dim tSTRING2 As String = ""
        Dim tTABLE, tSTRING, Bcn As String

        If TMPVCHCODE <> 0 Then ''NOT BULK ENTRY
            tSTRING = "select LotNo from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""
            If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(tSTRING, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            Bcn = ""
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("LotNo").Value) Then
                    ' In the voucher branch the lot number is used as the file name as stored,
                    ' with no code-to-name conversion; for lot "L07" the result is the folder plus
                    ' "\L07.jpg".
                    IVALUE = ImgpathP & "\" & DatabaseHandles.CacheRecordset.Fields("LotNo").Value & ".jpg"
                End If
            End If
        Else ' IF BULK ENTRY BuLK UBC PRINTING (TMPVCHCODE = 0)
            tSTRING = "select P1 from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim rsquery As ADODB.Recordset
            rsquery = New ADODB.Recordset
            rsquery = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(tSTRING, 1)
            If rsquery.RecordCount > 0 Then
                If Not IsDBNull(rsquery.Fields("P1").Value) Then
                    ' The bulk branch still names the file from the converted P1 parameter, so the
                    ' two branches can give different file names for the same item.
                    IVALUE = ImgpathP & "\" & MasterParameterCode2Name(rsquery.Fields("P1").Value) & ".jpg"
                End If
            End If

        End If
        tSTRING2 = IVALUE
        Return tSTRING2
    End Function

    Public Function Image_Parameter_UBC(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim IVALUE As String = ""
        Dim ImgpathP As String = AppGlobals.InventorySettings.udtInvParameterDet.udtInvParameterUBCDet.BarcodeImagePath
        Dim tSTRING2 As String = ""
        Dim tTABLE, tSTRING, Bcn As String

        If TMPVCHCODE <> 0 Then ''NOT BULK ENTRY
            ' The stored barcode number (BCN) is used directly as the file name, so each barcode
            ' is expected to have its own image named after it.
            tSTRING = "select BCN from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""
            If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(tSTRING, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            Bcn = ""
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("BCN").Value) Then
                    IVALUE = ImgpathP & "\" & DatabaseHandles.CacheRecordset.Fields("BCN").Value & ".jpg"
                End If
            End If
        Else ' IF BULK ENTRY BuLK UBC PRINTING (TMPVCHCODE = 0)
            tSTRING = "select P1 from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim rsquery As ADODB.Recordset
            rsquery = New ADODB.Recordset
            rsquery = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(tSTRING, 1)
            If rsquery.RecordCount > 0 Then
                If Not IsDBNull(rsquery.Fields("P1").Value) Then
                    IVALUE = ImgpathP & "\" & MasterParameterCode2Name(rsquery.Fields("P1").Value) & ".jpg"
                End If
            End If

        End If
        tSTRING2 = IVALUE
        Return tSTRING2
    End Function

    Public Function Image_Parameter_BatchNo(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim IVALUE As String = ""
        ' Batch images are looked up in the barcode image folder, not the lot folder.
        Dim ImgpathP As String = AppGlobals.InventorySettings.udtInvParameterDet.udtInvParameterUBCDet.BarcodeImagePath
        Dim tSTRING2 As String = ""
        Dim tTABLE, tSTRING, Bcn As String

        If TMPVCHCODE <> 0 Then ''NOT BULK ENTRY
            tSTRING = "select BatchNo from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""
            If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(tSTRING, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            Bcn = ""
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("BatchNo").Value) Then
                    ' The batch number is used as stored to form the file name; the bulk branch
                    ' falls back to the converted P1 parameter, as in the other parameter image
                    ' functions.
                    IVALUE = ImgpathP & "\" & DatabaseHandles.CacheRecordset.Fields("BatchNo").Value & ".jpg"
                End If
            End If
        Else ' IF BULK ENTRY BuLK UBC PRINTING (TMPVCHCODE = 0)
            tSTRING = "select P1 from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim rsquery As ADODB.Recordset
            rsquery = New ADODB.Recordset
            rsquery = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(tSTRING, 1)
            If rsquery.RecordCount > 0 Then
                If Not IsDBNull(rsquery.Fields("P1").Value) Then
                    IVALUE = ImgpathP & "\" & MasterParameterCode2Name(rsquery.Fields("P1").Value) & ".jpg"
                End If
            End If

        End If
        tSTRING2 = IVALUE
        Return tSTRING2
    End Function

    Public Function Item_Add_Field_In_Line(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPSR1 As Long = 1) As String
        Dim tSTRING2 As String = ""
        Dim tTABLE, tSTRING As String
        Dim tT1, tT2, tT3 As String
        tT1 = "" : tT2 = "" : tT3 = "" : tSTRING2 = ""
        ' TMPSR1 selects one row of the line's other-info records, defaulting to 1; because srno
        ' is fixed by the filter, the ORDER BY matters only if several rows share that serial.
        tSTRING = "select t1,t2,t3 from multivchotherinfo where itemsrno=" & TMPSRNO & "  and vchcode=" & TMPVCHCODE & " and srno=" & TMPSR1 & " order by srno"
        If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tSTRING, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim tSQLCom As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                tT1 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If

            ' t2 and t3 get a "/" prefix only when present, so missing fields leave no empty
            ' separators: t1 "Red", t2 null, t3 "XL" gives "Red/XL". When t1 is null the result
            ' starts with "/".
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(1).Value) Then
                tT2 = "/" & DatabaseHandles.CacheRecordset.Fields(1).Value
            End If

            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(2).Value) Then
                tT3 = "/" & DatabaseHandles.CacheRecordset.Fields(2).Value
            End If
            ' A trailing comma is appended after the joined values and stripped again at the end
            ' of the function.
            tSTRING2 = tSTRING2 & "" & tT1 & "" & tT2 & "" & tT3 & ","
        End If
        ' Left with a negative length would throw, so when no row was found the empty string is
        ' returned before the trailing comma is removed.
        If Microsoft.VisualBasic.Len(tSTRING2) = 0 Then Return tSTRING2
        ' Drops the final comma: "Red/M/XL," becomes "Red/M/XL".
        Return Microsoft.VisualBasic.Left(tSTRING2, Microsoft.VisualBasic.Len(tSTRING2) - 1)
    End Function

    Public Function Item_Add_Field_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPSR1 As Long = 1) As String
        Dim IVALUE As String = "" 'FROM ITEM MASTER
        Dim tTABLE, tSTRING As String
        ' Reads the same other-info row as the in-line version but joins the three fields with " ,
        ' " instead of slashes.
        tSTRING = "select t1,t2,t3 from multivchotherinfo where itemsrno=" & TMPSRNO & "  and vchcode=" & TMPVCHCODE & " and srno=" & TMPSR1 & " order by srno"

        If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tSTRING, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim tSQLCom As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                ' The result depends on t1 alone: when t1 is null the function returns an empty
                ' string even if t2 or t3 hold text; otherwise "Red", "M", "XL" gives "Red , M ,
                ' XL".
                IVALUE = DatabaseHandles.CacheRecordset.Fields(0).Value & " , " & DatabaseHandles.CacheRecordset.Fields(1).Value & " , " & DatabaseHandles.CacheRecordset.Fields(2).Value
            End If
        End If
        Return IVALUE
    End Function

    Public Function Item_Add_Field_Continue_1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPSR1 As Long = 1) As String
        Dim IVALUE As String = "" 'FROM ITEM MASTER
        Dim tTABLE, tSTRING As String
        ' Only t1 of the selected other-info row is read and returned unchanged, giving an empty
        ' string when the row is missing or t1 is null.
        tSTRING = "select t1 from multivchotherinfo where itemsrno=" & TMPSRNO & "  and vchcode=" & TMPVCHCODE & " and srno=" & TMPSR1 & " order by srno"

        If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tSTRING, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim tSQLCom As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                IVALUE = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        Return IVALUE
    End Function

End Class
