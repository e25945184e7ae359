' Rewrites the opening rows (voucher code 0) for one master item and copies their values into
' in-memory structures. LoadMasterBins reads the item's bin rows from MasterBinItem, deletes them,
' and inserts each one back with its leading columns reset, filling udtItemBinRef as it goes. For
' each bin it then passes the bin's entry, bin code and master code to the serial-number, batch,
' parameter and MRP routines, so each bin's child rows are rewritten before the next bin row is
' read. LoadSerialNumbers and LoadMrpDetails follow the same select, delete and re-insert order.
' Every statement is concatenated SQL text run on DatabaseHandles.CacheConnection.
Option Explicit On

Imports System.Data.OleDb
Imports System.Data.SqlClient
Partial Public Class NewMasterService

    ''' <summary>
    ''' Copies the opening serial-number rows of one bin and item into udtItemBin.udtItemSRNoRef and
    ''' writes each row back to ItemSerialNumer. The mcno argument is not read here. ItemCode
    ''' becomes 0 when it is omitted, so the filter then matches item code 0.
    ''' </summary>
    Private Sub LoadSerialNumbers(ByVal mcno As Integer, ByRef udtItemBin As udtMasterOpnItemMCBin, ByRef BinCode As Long, Optional ByRef ItemCode As Long = Nothing)
        Dim SQLQuery As String
        Dim rsOpening As New ADODB.Recordset
        Dim rsOpeningSub As New ADODB.Recordset
        Dim i As Integer
        ' A client-side cursor fetches the whole result into memory when it is opened. That is why
        ' rsOpeningSub can still be walked after the delete below removes the same rows from the
        ' table.
        rsOpening.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        rsOpeningSub = New ADODB.Recordset
        rsOpeningSub.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Rows come back in GridSN order, so index 0 of udtItemSRNoRef holds the lowest GridSN.
        ' BinCode and ItemCode are placed in the text as bare numbers.
        SQLQuery = "SELECT *  FROM ItemSerialNumer  where vchcode = 0 and BinCode = " & BinCode & " and ItemCode = " & ItemCode & " order by GridSN "
        i = 0
        rsOpeningSub.Open(SQLQuery, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        ' A State of 1 means the recordset is open. rsOpening is reused for every statement, so
        ' this check comes before each Open on it.
        If rsOpening.State = 1 Then rsOpening.Close()
        ' Deletes the rows just read by the select above: voucher 0, this bin code and the given item.
        rsOpening.Open("Delete from  ItemSerialNumer  where vchcode = 0 and bincode = " & BinCode & " and ItemCode = " & ItemCode & "  ", DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        With udtItemBin
            Do While Not rsOpeningSub.EOF
                ' ReDim Preserve keeps earlier entries and sets the upper bound to i + 1, which
                ' leaves one default element past the last filled one. For example, after three
                ' rows the upper bound is 3 and index 3 is unfilled. If no rows match, the array
                ' is left as it was passed in.
                ReDim Preserve .udtItemSRNoRef(i + 1)
                .udtItemSRNoRef(i).VchCode = rsOpeningSub.Fields("VchCode").Value
                .udtItemSRNoRef(i).VchType = rsOpeningSub.Fields("VchType").Value
                .udtItemSRNoRef(i).VchNo = rsOpeningSub.Fields("VchNo").Value
                .udtItemSRNoRef(i).VchItemSN = rsOpeningSub.Fields("VchItemSN").Value
                .udtItemSRNoRef(i).Dated = rsOpeningSub.Fields("Dated").Value
                .udtItemSRNoRef(i).ItemCode = rsOpeningSub.Fields("ItemCode").Value
                .udtItemSRNoRef(i).MCCode = rsOpeningSub.Fields("MCCode").Value
                .udtItemSRNoRef(i).BINCode = rsOpeningSub.Fields("BINCode").Value
                .udtItemSRNoRef(i).GridSN = rsOpeningSub.Fields("GridSN").Value
                .udtItemSRNoRef(i).AutoSrNo = rsOpeningSub.Fields("AutoSrNo").Value
                .udtItemSRNoRef(i).MonthVal = rsOpeningSub.Fields("MonthVal").Value
                .udtItemSRNoRef(i).WarrantyMonth = rsOpeningSub.Fields("WarrantyMonth").Value
                .udtItemSRNoRef(i).SerialNum = rsOpeningSub.Fields("SerialNo").Value
                ' Dated is read a second time into SerialDate, and SerialDate is the date the
                ' insert writes back.
                .udtItemSRNoRef(i).SerialDate = rsOpeningSub.Fields("Dated").Value
                .udtItemSRNoRef(i).AltUnit = rsOpeningSub.Fields("AltQty").Value
                .udtItemSRNoRef(i).SubUnit = rsOpeningSub.Fields("SubQty").Value
                .udtItemSRNoRef(i).MRP = rsOpeningSub.Fields("MRP").Value
                ' Each sale price is stored as returned by NumberToWords.FormatAmount with 2 as
                ' its second argument. The insert writes this stored value, not the raw field.
                .udtItemSRNoRef(i).SalePrice1 = NumberToWords.FormatAmount(rsOpeningSub.Fields("SalePrice1").Value, 2)

                .udtItemSRNoRef(i).SalePrice2 = NumberToWords.FormatAmount(rsOpeningSub.Fields("SalePrice2").Value, 2)

                .udtItemSRNoRef(i).SalePrice3 = NumberToWords.FormatAmount(rsOpeningSub.Fields("SalePrice3").Value, 2)

                .udtItemSRNoRef(i).Desc1 = rsOpeningSub.Fields("Des1").Value
                .udtItemSRNoRef(i).Desc2 = rsOpeningSub.Fields("Des2").Value
                .udtItemSRNoRef(i).Desc3 = rsOpeningSub.Fields("Des3").Value
                .udtItemSRNoRef(i).Desc4 = rsOpeningSub.Fields("Des4").Value
                .udtItemSRNoRef(i).Desc5 = rsOpeningSub.Fields("Des5").Value
                .udtItemSRNoRef(i).Desc6 = rsOpeningSub.Fields("Des6").Value
                .udtItemSRNoRef(i).Desc7 = rsOpeningSub.Fields("Des7").Value
                .udtItemSRNoRef(i).Desc8 = rsOpeningSub.Fields("Des8").Value
                .udtItemSRNoRef(i).Desc9 = rsOpeningSub.Fields("Des9").Value
                .udtItemSRNoRef(i).Desc10 = rsOpeningSub.Fields("Des10").Value
                .udtItemSRNoRef(i).Desc11 = rsOpeningSub.Fields("Des11").Value
                .udtItemSRNoRef(i).Desc12 = rsOpeningSub.Fields("Des12").Value
                .udtItemSRNoRef(i).Desc13 = rsOpeningSub.Fields("Des13").Value
                .udtItemSRNoRef(i).Desc14 = rsOpeningSub.Fields("Des14").Value
                .udtItemSRNoRef(i).Desc15 = rsOpeningSub.Fields("Des15").Value
                .udtItemSRNoRef(i).Desc16 = rsOpeningSub.Fields("Des16").Value
                .udtItemSRNoRef(i).Desc17 = rsOpeningSub.Fields("Des17").Value
                .udtItemSRNoRef(i).Desc18 = rsOpeningSub.Fields("Des18").Value
                .udtItemSRNoRef(i).Desc19 = rsOpeningSub.Fields("Des19").Value
                .udtItemSRNoRef(i).Desc20 = rsOpeningSub.Fields("Des20").Value

                ' The generic columns v1 to v4 fill amount, after-discount amount, costing and
                ' supplier, and the insert writes them back in that same order at the end of the
                ' row.
                .udtItemSRNoRef(i).MainAmount = rsOpeningSub.Fields("v1").Value
                .udtItemSRNoRef(i).MainAfterDiscount = rsOpeningSub.Fields("v2").Value
                .udtItemSRNoRef(i).MainRsCosting = rsOpeningSub.Fields("v3").Value
                .udtItemSRNoRef(i).Supplier = rsOpeningSub.Fields("v4").Value
                If rsOpening.State = 1 Then rsOpening.Close()
                ' The insert lists its values by position with no column names, so it depends on
                ' the table's column order. The first three values (0, 0 and an empty string) and
                ' the 1 after WarrantyMonth are constants, not copies from the row. Text fields
                ' have their single quotes doubled so they stay inside their SQL literals. Numbers
                ' and the formatted date are concatenated as they are.
                rsOpening.Open("Insert into  ItemSerialNumer VALUES ( 0,0,''," _
                                    & .udtItemSRNoRef(i).VchItemSN & " ," _
                                    & SqlFormatter.FormatDateLiteral(.udtItemSRNoRef(i).SerialDate, 0, False) & " , " _
                                    & .udtItemSRNoRef(i).ItemCode & "," & .udtItemSRNoRef(i).MCCode & "," _
                                    & .udtItemSRNoRef(i).BINCode & " , " _
                                    & .udtItemSRNoRef(i).GridSN & ", '" _
                                    & Replace(.udtItemSRNoRef(i).SerialNum, "'", "''") & "', " _
                                    & .udtItemSRNoRef(i).AutoSrNo & ", " _
                                    & .udtItemSRNoRef(i).MonthVal & "," _
                                    & .udtItemSRNoRef(i).WarrantyMonth & ",1, " _
                                    & .udtItemSRNoRef(i).AltUnit & " ," _
                                    & .udtItemSRNoRef(i).SubUnit & ", " _
                                    & .udtItemSRNoRef(i).MRP & ", " _
                                    & .udtItemSRNoRef(i).SalePrice1 & ", " _
                                    & .udtItemSRNoRef(i).SalePrice2 & " ," _
                                    & .udtItemSRNoRef(i).SalePrice3 & ", '" _
                                    & Replace(.udtItemSRNoRef(i).Desc1, "'", "''") & "', '" _
                                    & Replace(.udtItemSRNoRef(i).Desc2, "'", "''") & "', '" _
                                    & Replace(.udtItemSRNoRef(i).Desc3, "'", "''") & "', '" _
                                    & Replace(.udtItemSRNoRef(i).Desc4, "'", "''") & "', '" _
                                    & Replace(.udtItemSRNoRef(i).Desc5, "'", "''") & "', '" _
                                    & Replace(.udtItemSRNoRef(i).Desc6, "'", "''") & "', '" _
                                    & Replace(.udtItemSRNoRef(i).Desc7, "'", "''") & "', '" _
                                    & Replace(.udtItemSRNoRef(i).Desc8, "'", "''") & "', '" _
                                    & Replace(.udtItemSRNoRef(i).Desc9, "'", "''") & "', '" _
                                    & Replace(.udtItemSRNoRef(i).Desc10, "'", "''") & "', '" _
                                    & Replace(.udtItemSRNoRef(i).Desc11, "'", "''") & "', '" _
                                    & Replace(.udtItemSRNoRef(i).Desc12, "'", "''") & "', '" _
                                    & Replace(.udtItemSRNoRef(i).Desc13, "'", "''") & "', '" _
                                    & Replace(.udtItemSRNoRef(i).Desc14, "'", "''") & "', '" _
                                    & Replace(.udtItemSRNoRef(i).Desc15, "'", "''") & "', '" _
                                    & Replace(.udtItemSRNoRef(i).Desc16, "'", "''") & "', '" _
                                    & Replace(.udtItemSRNoRef(i).Desc17, "'", "''") & "', '" _
                                    & Replace(.udtItemSRNoRef(i).Desc18, "'", "''") & "', '" _
                                    & Replace(.udtItemSRNoRef(i).Desc19, "'", "''") & "', '" _
                                    & Replace(.udtItemSRNoRef(i).Desc20, "'", "''") & "'," _
                                    & .udtItemSRNoRef(i).MainAmount & "," _
                                    & .udtItemSRNoRef(i).MainAfterDiscount & "," _
                                    & .udtItemSRNoRef(i).MainRsCosting & "," _
                                    & .udtItemSRNoRef(i).Supplier & ") ", DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
                i = i + 1

                rsOpeningSub.MoveNext()
            Loop
        End With
        rsOpeningSub.Close()
    End Sub

    ''' <summary>
    ''' Loads the opening bin rows of master mcode at item position mcno into udtItem.udtItemBinRef,
    ''' re-inserts each one into MasterBinItem, and then rewrites that bin's child data. mcode
    ''' becomes 0 when it is omitted.
    ''' </summary>
    Private Sub LoadMasterBins(ByVal mcno As Integer, ByRef udtItem As udtMasterOpnItem, Optional ByRef mcode As Long = Nothing)
        Dim SQLQuery As String
        Dim rsOpening As New ADODB.Recordset
        Dim rsOpeningSub As New ADODB.Recordset
        Dim i As Integer
        rsOpening.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        rsOpeningSub = New ADODB.Recordset
        rsOpeningSub.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' A row counts as opening data only when both vchcode and vchtype are 0. Because rows come
        ' in SrNo order, udtItemBinRef keeps the bins in serial order.
        SQLQuery = "SELECT *  FROM MasterBinItem  where mastercode = " & mcode & " and  MCSrNo = " & (mcno + 1) & " and vchcode = 0 and vchtype = 0 order by SrNo "
        i = 0
        rsOpeningSub.Open(SQLQuery, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        If rsOpening.State = 1 Then rsOpening.Close()
        ' mcno is zero-based and MCSrNo is one-based: mcno 0 targets MCSrNo 1. This delete uses
        ' the same filter as the select above.
        rsOpening.Open("Delete from  MasterBinItem  where mastercode = " & mcode & " and MCSrNo = " & (mcno + 1) & " and vchcode = 0 and vchtype = 0", DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        With udtItem
            Do While Not rsOpeningSub.EOF
                ' As with the serial array, the upper bound ends one past the last filled bin, and
                ' an empty result leaves the array unchanged.
                ReDim Preserve .udtItemBinRef(i + 1)
                .udtItemBinRef(i).SrNo = rsOpeningSub.Fields("SrNo").Value
                .udtItemBinRef(i).MCSrNo = rsOpeningSub.Fields("MCSrNo").Value
                ' MasterCode1 fills MCCode and MasterCode2 fills Bin. Bin is the value later
                ' passed to the child routines as BinCode.
                .udtItemBinRef(i).MCCode = rsOpeningSub.Fields("MasterCode1").Value
                .udtItemBinRef(i).Bin = rsOpeningSub.Fields("MasterCode2").Value
                .udtItemBinRef(i).MainQty = rsOpeningSub.Fields("v1").Value
                .udtItemBinRef(i).AltQty = rsOpeningSub.Fields("v2").Value
                .udtItemBinRef(i).SubQty = rsOpeningSub.Fields("v3").Value
                .udtItemBinRef(i).Amount = rsOpeningSub.Fields("v4").Value
                .udtItemBinRef(i).Discount = rsOpeningSub.Fields("v5").Value
                .udtItemBinRef(i).NetAmt = rsOpeningSub.Fields("v6").Value

                If rsOpening.State = 1 Then rsOpening.Close()
                ' The values come straight from the recordset fields, not from the structure just
                ' filled. Only the date is formatted, through FormatDateLiteral. The trailing
                ' 0,0,'','',1,0 are constants for the columns that follow v6, which relies on the
                ' table's column order.
                rsOpening.Open("Insert into  MasterBinItem VALUES (0,0,''," _
                                    & SqlFormatter.FormatDateLiteral(rsOpeningSub.Fields("Dated").Value, 0, False) & "," _
                                    & rsOpeningSub.fields("MasterCode").Value & "," _
                                    & rsOpeningSub.Fields("MCSrNo").Value & "," _
                                    & rsOpeningSub.Fields("SrNo").Value & "," _
                                    & rsOpeningSub.Fields("MasterCode1").Value & "," _
                                    & rsOpeningSub.Fields("MasterCode2").Value & "," _
                                    & rsOpeningSub.Fields("v1").Value & "," _
                                    & rsOpeningSub.Fields("v2").Value & "," _
                                    & rsOpeningSub.Fields("v3").Value & "," _
                                    & rsOpeningSub.Fields("v4").Value & "," _
                                    & rsOpeningSub.Fields("v5").Value & "," _
                                    & rsOpeningSub.Fields("v6").Value & ",0,0,'','',1,0) ", DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)

                ' Each child routine receives this bin's array entry ByRef, so anything it sets
                ' lands inside udtItem. It also gets mcode as its item-code filter and i, the
                ' bin's zero-based position, as mcno. The calls run while this bin row is current,
                ' so its serial, batch, parameter and MRP rows are rewritten before the loop moves
                ' on.
                LoadSerialNumbers((i), .udtItemBinRef(i), .udtItemBinRef(i).Bin, mcode)
                LoadItemBatches(i, .udtItemBinRef(i), .udtItemBinRef(i).Bin, mcode)
                RebuildBinParameters(i, .udtItemBinRef(i), .udtItemBinRef(i).Bin, mcode)
                LoadMrpDetails(i, .udtItemBinRef(i), .udtItemBinRef(i).Bin, mcode)
                i = i + 1
                rsOpeningSub.MoveNext()
            Loop
        End With
        rsOpeningSub.Close()
    End Sub

    ''' <summary>
    ''' Rewrites the opening MRP rows for one bin and item in ItemMRPWiseDetails. Unlike
    ''' LoadSerialNumbers, it fills nothing in udtItemBin, and the counter i does not affect what is
    ''' written.
    ''' </summary>
    Private Sub LoadMrpDetails(ByVal mcno As Integer, ByRef udtItemBin As udtMasterOpnItemMCBin, ByRef BinCode As Long, Optional ByRef ItemCode As Long = Nothing)
        Dim SQLQuery As String
        Dim rsOpening As New ADODB.Recordset
        Dim rsOpeningSub As New ADODB.Recordset
        Dim i As Integer
        rsOpening.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        rsOpeningSub = New ADODB.Recordset
        rsOpeningSub.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' As in LoadSerialNumbers, the client cursor holds these rows in memory, so the delete
        ' below does not empty the loop. The rows are reinserted in SrNo order.
        SQLQuery = "SELECT *  FROM ItemMRPWiseDetails  where vchcode = 0 and BinCode = " & BinCode & " and ItemCode = " & ItemCode & " order by SrNo "
        i = 0
        rsOpeningSub.Open(SQLQuery, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        If rsOpening.State = 1 Then rsOpening.Close()
        ' Deletes the MRP rows just read by the select above: voucher 0, this bin code and the
        ' given item.
        rsOpening.Open("Delete from  ItemMRPWiseDetails  where vchcode = 0 and bincode = " & BinCode & " and ItemCode = " & ItemCode & "  ", DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        With udtItemBin
            Do While Not rsOpeningSub.EOF
                If rsOpening.State = 1 Then rsOpening.Close()
                ' The insert depends on the table's column order. VchType is kept from the source
                ' row, while the other header values become 0 and an empty string. Dated is
                ' written twice, and a literal 1 comes before Srno. The value after V1 is a
                ' literal 0, so V2 is not carried over while V3 is.
                rsOpening.Open("Insert into  ItemMRPWiseDetails VALUES ( 0," & rsOpeningSub.fields("VchType").Value & ",0,'' ," & SqlFormatter.FormatDateLiteral(rsOpeningSub.Fields("Dated").Value, 0, False) & " ," & SqlFormatter.FormatDateLiteral(rsOpeningSub.Fields("Dated").Value, 0, False) & " , " & rsOpeningSub.Fields("ItemCode").Value & "," & rsOpeningSub.Fields("Mastercode1").Value & " ," & rsOpeningSub.Fields("BinCode").Value & " ,1, " & rsOpeningSub.Fields("Srno").Value & ", " & rsOpeningSub.Fields("MainQty").Value & "," & rsOpeningSub.Fields("AltQty").Value & " ," & rsOpeningSub.Fields("SubQty").Value & ", " & rsOpeningSub.Fields("MRP").Value & ", " & rsOpeningSub.Fields("SalePrice1").Value & ", " & rsOpeningSub.Fields("SalePrice2").Value & " ," & rsOpeningSub.Fields("SalePrice3").Value & ", " & rsOpeningSub.Fields("V1").Value & ", 0, " & rsOpeningSub.Fields("V3").Value & ") ", DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
                i = i + 1
                rsOpeningSub.MoveNext()
            Loop
        End With
        rsOpeningSub.Close()
    End Sub

End Class
