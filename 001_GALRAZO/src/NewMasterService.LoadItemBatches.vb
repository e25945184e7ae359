' Rebuilds the opening batch rows of one bin. It reads the BatchDetails rows that match a bin code
' and a second master code, deletes those rows, and then walks the rows it read. For each one it
' copies the columns into the next entry of mOpnItemMCBin.udtItemBatchRef and inserts an
' equivalent row. The select has to be opened before the delete, because the client-side cursor
' keeps the fetched rows after they leave the table. LoadMasterBins calls this once per bin,
' passing the bin's index, its array entry, its bin code and the item's master code.
Partial Public Class NewMasterService



    ''' <summary>
    ''' pMasterCode1 is matched against the bincode column and pMasteCode2 against MasterCode2. If
    ''' pMasteCode2 is omitted it is 0, so only rows with MasterCode2 = 0 are read and deleted.
    ''' Neither ByRef code is assigned here.
    ''' </summary>
    Private Sub LoadItemBatches(ByVal mCompType As Integer, ByRef mOpnItemMCBin As udtMasterOpnItemMCBin, _
                                       ByRef pMasterCode1 As Long, Optional ByRef pMasteCode2 As Long = 0)
        ' mRowIndex is both the next array slot to fill and the count of rows copied so far.
        Dim mRowIndex As Integer
        ' mBinBatchRst runs the delete and every insert, and mBinBatchQty holds the rows being
        ' copied.
        Dim mBinBatchRst As New ADODB.Recordset, mBinBatchQty As ADODB.Recordset, rsTemp As New ADODB.Recordset
        Dim strQry As String, strSQl As String
        mBinBatchRst.CursorLocation = ADODB.CursorLocationEnum.adUseClient


        mBinBatchQty = New ADODB.Recordset
        mBinBatchQty.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' The codes are concatenated as unquoted numbers. Ordering by Srno makes the array entries
        ' and the reinserted rows follow Srno order.
        strQry = "SELECT *  FROM BatchDetails  where bincode = " & pMasterCode1 & " and MasterCode2 = " & pMasteCode2 & "  order by Srno "

        mRowIndex = 0
        ' This must run before the delete, or the select would return no rows.
        mBinBatchQty.Open(strQry, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        ' The recordset is freshly created, so this is closed only if a reuse left it open. ADODB
        ' raises an error when Open is called on an open recordset.
        If mBinBatchRst.State = ADODB.ObjectStateEnum.adStateOpen Then mBinBatchRst.Close()
        mBinBatchRst.Open("Delete from  BatchDetails  where bincode = " & pMasterCode1 & " and MasterCode2 = " & pMasteCode2 & "  ", DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        ' If the select returns no rows, the loop never runs and udtItemBatchRef keeps whatever
        ' the caller passed in.
        Do While mBinBatchQty.EOF = False

            ' Sizes the array to mRowIndex + 1, leaving one spare empty slot. For example, two
            ' rows give an upper bound of 2: entries 0 and 1 are filled and entry 2 stays empty.
            ReDim Preserve mOpnItemMCBin.udtItemBatchRef(mRowIndex + 1)
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).Vchcode = mBinBatchQty.Fields("Vchcode").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).Vchtype = mBinBatchQty.Fields("Vchtype").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).Vchtype = mBinBatchQty.Fields("Vchtype").Value

            mOpnItemMCBin.udtItemBatchRef(mRowIndex).Method = mBinBatchQty.Fields("Method").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).VchNo = mBinBatchQty.Fields("VchNo").Value
            ' The three dates are stored as dd-MM-yyyy strings. The insert passes these strings,
            ' not the raw field values, to FormatDateLiteral.
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).Dated = Format(mBinBatchQty.Fields("Dated").Value, "dd-MM-yyyy")
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).ExpDated = Format(mBinBatchQty.Fields("ExpDated").Value, "dd-MM-yyyy")
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).MfgDated = Format(mBinBatchQty.Fields("MfgDated").Value, "dd-MM-yyyy")
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).BatchNo = mBinBatchQty.Fields("BatchNo").Value
            ' MasterCode1, MasterCode2 and BinCode are copied from the row itself, not from the
            ' parameters. They equal the filter values only for the two filtered columns.
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).MasterCode1 = mBinBatchQty.Fields("MasterCode1").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).MasterCode2 = mBinBatchQty.Fields("MasterCode2").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).BinCode = mBinBatchQty.Fields("bincode").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).ItemSrno = mBinBatchQty.Fields("ItemSrno").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).Srno = mBinBatchQty.Fields("Srno").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).MainQty = mBinBatchQty.Fields("MainQty").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).MainPrice = mBinBatchQty.Fields("MainPrice").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).AltQty = mBinBatchQty.Fields("AltQty").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).AltPrice = mBinBatchQty.Fields("AltPrice").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).SubQty = mBinBatchQty.Fields("SubQty").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).SubPrice = mBinBatchQty.Fields("SubPrice").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).MRP = mBinBatchQty.Fields("MRP").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).SalePrice1 = mBinBatchQty.Fields("SalePrice1").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).SalePrice2 = mBinBatchQty.Fields("SalePrice2").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).SalePrice3 = mBinBatchQty.Fields("SalePrice3").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).Narration = mBinBatchQty.Fields("Narration").Value

            ' DrugLic1 and DrugLic2 are kept in the entry but are absent from the INSERT column
            ' list, so the reinserted row does not receive these values.
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).DrugLic1 = mBinBatchQty.Fields("DrugLic1").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).DrugLic2 = mBinBatchQty.Fields("DrugLic2").Value

            mOpnItemMCBin.udtItemBatchRef(mRowIndex).ManufactureName = mBinBatchQty.Fields("ManufactureName").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).SupplierName = mBinBatchQty.Fields("SupplierName").Value

            mOpnItemMCBin.udtItemBatchRef(mRowIndex).Desc1 = mBinBatchQty.Fields("Desc1").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).Desc2 = mBinBatchQty.Fields("Desc2").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).Desc3 = mBinBatchQty.Fields("Desc3").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).Desc4 = mBinBatchQty.Fields("Desc4").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).Desc5 = mBinBatchQty.Fields("Desc5").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).Desc6 = mBinBatchQty.Fields("Desc6").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).Desc7 = mBinBatchQty.Fields("Desc7").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).Desc8 = mBinBatchQty.Fields("Desc8").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).Desc9 = mBinBatchQty.Fields("Desc9").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).Desc10 = mBinBatchQty.Fields("Desc10").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).Desc11 = mBinBatchQty.Fields("Desc11").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).Desc12 = mBinBatchQty.Fields("Desc12").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).Desc13 = mBinBatchQty.Fields("Desc13").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).Desc14 = mBinBatchQty.Fields("Desc14").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).Desc15 = mBinBatchQty.Fields("Desc15").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).Desc16 = mBinBatchQty.Fields("Desc16").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).Desc17 = mBinBatchQty.Fields("Desc17").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).Desc18 = mBinBatchQty.Fields("Desc18").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).Desc19 = mBinBatchQty.Fields("Desc19").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).Desc20 = mBinBatchQty.Fields("Desc20").Value
            ' The lowercase v1 to v3 columns map to V1 to V3 in the entry and are written back to
            ' the same columns.
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).V1 = mBinBatchQty.Fields("v1").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).V2 = mBinBatchQty.Fields("v2").Value
            mOpnItemMCBin.udtItemBatchRef(mRowIndex).V3 = mBinBatchQty.Fields("v3").Value

            ' Columns are named here, so the VALUES list on the next line only has to match this
            ' list's order, not the table's.
            strSQL = "INSERT INTO BatchDetails (Vchcode , Vchtype , Method ,VchNo , Dated , ExpDated , MfgDated , BatchNo,MasterCode1 ,MasterCode2, bincode ,ItemSrno ,Srno, MainQty ,MainPrice ,AltQty,AltPrice,SubQty ,SubPrice ,MRP, SalePrice1, SalePrice2, SalePrice3, Narration,ManufactureName,SupplierName,Desc1,Desc2,Desc3,Desc4,Desc5,Desc6,Desc7,Desc8,Desc9,Desc10,Desc11,Desc12,Desc13,Desc14,Desc15,Desc16,Desc17,Desc18,Desc19,Desc20,v1,v2,v3  ) VALUES  ("
            ' Text values have each ' doubled, e.g. O'Neil becomes O''Neil, so the quote does not
            ' end the literal. ManufactureName, SupplierName, the quantities, prices and V1 to V3
            ' are concatenated unquoted.
            strSQL = strSQL & " " & mOpnItemMCBin.udtItemBatchRef(mRowIndex).Vchcode & "," & mOpnItemMCBin.udtItemBatchRef(mRowIndex).Vchtype & " ,'" & Replace(mOpnItemMCBin.udtItemBatchRef(mRowIndex).Method, "'", "''") & "','" & Replace(mOpnItemMCBin.udtItemBatchRef(mRowIndex).VchNo, "'", "''") & "'," & SqlFormatter.FormatDateLiteral(mOpnItemMCBin.udtItemBatchRef(mRowIndex).Dated, 0, False) & "," & SqlFormatter.FormatDateLiteral(mOpnItemMCBin.udtItemBatchRef(mRowIndex).ExpDated, 0, False) & ", " & SqlFormatter.FormatDateLiteral(mOpnItemMCBin.udtItemBatchRef(mRowIndex).MfgDated, 0, False) & " ,'" & Replace(mOpnItemMCBin.udtItemBatchRef(mRowIndex).BatchNo, "'", "''") & "', " & mOpnItemMCBin.udtItemBatchRef(mRowIndex).MasterCode1 & ", " & mOpnItemMCBin.udtItemBatchRef(mRowIndex).MasterCode2 & " , " & mOpnItemMCBin.udtItemBatchRef(mRowIndex).BinCode & ", " & mOpnItemMCBin.udtItemBatchRef(mRowIndex).ItemSrno & ", " & mOpnItemMCBin.udtItemBatchRef(mRowIndex).Srno & ", " & mOpnItemMCBin.udtItemBatchRef(mRowIndex).MainQty & ", " & mOpnItemMCBin.udtItemBatchRef(mRowIndex).MainPrice & ", " & mOpnItemMCBin.udtItemBatchRef(mRowIndex).AltQty & ", " & mOpnItemMCBin.udtItemBatchRef(mRowIndex).AltPrice & ", " & mOpnItemMCBin.udtItemBatchRef(mRowIndex).SubQty & ", " & mOpnItemMCBin.udtItemBatchRef(mRowIndex).SubPrice & ", " & mOpnItemMCBin.udtItemBatchRef(mRowIndex).MRP & ", " & mOpnItemMCBin.udtItemBatchRef(mRowIndex).SalePrice1 & ", " & mOpnItemMCBin.udtItemBatchRef(mRowIndex).SalePrice2 & " , " & mOpnItemMCBin.udtItemBatchRef(mRowIndex).SalePrice3 & ", '" & Replace(mOpnItemMCBin.udtItemBatchRef(mRowIndex).Narration, "'", "''") & "' , " & mOpnItemMCBin.udtItemBatchRef(mRowIndex).ManufactureName & ", " & mOpnItemMCBin.udtItemBatchRef(mRowIndex).SupplierName & " , '" & Replace(mOpnItemMCBin.udtItemBatchRef(mRowIndex).Desc1, "'", "''") & "', '" & Replace(mOpnItemMCBin.udtItemBatchRef(mRowIndex).Desc2, "'", "''") & "', '" & Replace(mOpnItemMCBin.udtItemBatchRef(mRowIndex).Desc3, "'", "''") & "', '" & Replace(mOpnItemMCBin.udtItemBatchRef(mRowIndex).Desc4, "'", "''") & "', '" & Replace(mOpnItemMCBin.udtItemBatchRef(mRowIndex).Desc5, "'", "''") & "', '" & Replace(mOpnItemMCBin.udtItemBatchRef(mRowIndex).Desc6, "'", "''") & "', '" & Replace(mOpnItemMCBin.udtItemBatchRef(mRowIndex).Desc7, "'", "''") & "', '" & Replace(mOpnItemMCBin.udtItemBatchRef(mRowIndex).Desc8, "'", "''") & "', '" & Replace(mOpnItemMCBin.udtItemBatchRef(mRowIndex).Desc9, "'", "''") & "', '" & Replace(mOpnItemMCBin.udtItemBatchRef(mRowIndex).Desc10, "'", "''") & "', '" & Replace(mOpnItemMCBin.udtItemBatchRef(mRowIndex).Desc11, "'", "''") & "', '" & Replace(mOpnItemMCBin.udtItemBatchRef(mRowIndex).Desc12, "'", "''") & "', '" & Replace(mOpnItemMCBin.udtItemBatchRef(mRowIndex).Desc13, "'", "''") & "', '" & Replace(mOpnItemMCBin.udtItemBatchRef(mRowIndex).Desc14, "'", "''") & "', '" & Replace(mOpnItemMCBin.udtItemBatchRef(mRowIndex).Desc15, "'", "''") & "', '" & Replace(mOpnItemMCBin.udtItemBatchRef(mRowIndex).Desc16, "'", "''") & "', '" & Replace(mOpnItemMCBin.udtItemBatchRef(mRowIndex).Desc17, "'", "''") & "', '" & Replace(mOpnItemMCBin.udtItemBatchRef(mRowIndex).Desc18, "'", "''") & "', '" & Replace(mOpnItemMCBin.udtItemBatchRef(mRowIndex).Desc19, "'", "''") & "', '" & Replace(mOpnItemMCBin.udtItemBatchRef(mRowIndex).Desc20, "'", "''") & "', " & mOpnItemMCBin.udtItemBatchRef(mRowIndex).V1 & ", " & mOpnItemMCBin.udtItemBatchRef(mRowIndex).V2 & ", " & mOpnItemMCBin.udtItemBatchRef(mRowIndex).V3 & " "

            strSQL = strSQL & " )"


            ' The insert reuses mBinBatchRst, which still holds the previous statement, so it is
            ' closed first.
            If mBinBatchRst.State = ADODB.ObjectStateEnum.adStateOpen Then mBinBatchRst.Close()
            ' The insert runs through Recordset.Open. Each row is written as soon as it is built,
            ' not after the loop ends.
            mBinBatchRst.Open(strSQL, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
            ' The index advances only after the insert, so entry mRowIndex and the inserted row
            ' always describe the same source row.
            mRowIndex = mRowIndex + 1
            mBinBatchQty.MoveNext()
        Loop
        ' Only the reading recordset is closed here. The array is left sized to the row count plus
        ' one spare slot.
        mBinBatchQty.Close()

    End Sub

End Class
