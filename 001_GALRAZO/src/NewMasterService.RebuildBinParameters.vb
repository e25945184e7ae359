' Rewrites the parameter rows of one bin and item that have no voucher (vchcode = 0). It reads the
' rows, deletes them, then inserts them again one at a time in Srno order. While doing so it
' copies each row into the caller's udtMbin.udtItmParameterRef array, so the caller ends up
' holding in memory the same data that was written back. Every reinserted row gets 0 for
' PostApprovalStatus and v65, whatever those columns held before. All statements run on
' DatabaseHandles.CacheConnection, and the read must come before the delete because the loop works
' from rows already fetched.
Partial Public Class NewMasterService

    ''' <summary>
    ''' vcode is the bin code and Itemcode the item code, and both the select and the delete use
    ''' them. With the default Itemcode of 0, only rows whose ItemCode is 0 are touched. When
    ''' nothing matches, the array is left unchanged and the delete removes nothing.
    ''' </summary>
    Private Sub RebuildBinParameters(ByVal vchtype As Integer, ByRef udtMbin As udtMasterOpnItemMCBin, ByRef vcode As Long, Optional ByRef Itemcode As Long = 0)

        Dim i As Integer
        Dim rsDelData As New ADODB.Recordset
        Dim rsDelcode As ADODB.Recordset

        Dim rssrnoAdo As ADODB.Recordset
        Dim QryAdo As String
        Dim FINDInAddo As String


        rsDelcode = New ADODB.Recordset
        ' rsDelcode only runs the DELETE and INSERT commands, which return no rows, so its State
        ' check only closes a recordset that a previous command left open.
        rsDelcode.CursorLocation = ADODB.CursorLocationEnum.adUseClient


        rssrnoAdo = New ADODB.Recordset
        ' A client-side cursor copies the selected rows to the client when the recordset opens, so
        ' the loop can still read them after the DELETE below has removed them from the table.
        rssrnoAdo.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Only voucher-less rows for this bin and item are rebuilt, and ordering by Srno makes the
        ' inserts follow serial order.
        FINDInAddo = "SELECT *  FROM ItemParameterDetails  where vchcode = 0 and  bincode = " & vcode & " and ItemCode = " & Itemcode & "  order by Srno "
        i = 0

        If rssrnoAdo.State = ADODB.ObjectStateEnum.adStateOpen Then rssrnoAdo.Close()
        rssrnoAdo.Open(FINDInAddo, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic, ADODB.ExecuteOptionEnum.adOptionUnspecified)

        If rsDelcode.State = ADODB.ObjectStateEnum.adStateOpen Then rsDelcode.Close()
        ' The delete must follow the select and come before the inserts; otherwise each reinserted
        ' row would sit beside its own original and the table would hold every row twice.
        rsDelcode.Open("Delete from  ItemParameterDetails  where vchcode = 0 and  bincode = " & vcode & " and ItemCode = " & Itemcode & "  ", DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic, ADODB.ExecuteOptionEnum.adOptionUnspecified)

        Do While Not rssrnoAdo.EOF

            ' ReDim Preserve to i + 1 keeps earlier entries and always leaves one unused slot at
            ' the end. After three rows, for example, the array runs from 0 to 3 with index 3
            ' empty.
            ReDim Preserve udtMbin.udtItmParameterRef(i + 1)
            udtMbin.udtItmParameterRef(i).Vchcode = rssrnoAdo.Fields("Vchcode").Value
            udtMbin.udtItmParameterRef(i).Vchtype = rssrnoAdo.Fields("Vchtype").Value
            udtMbin.udtItmParameterRef(i).Vchtype = rssrnoAdo.Fields("Vchtype").Value
            udtMbin.udtItmParameterRef(i).Rectype = rssrnoAdo.Fields("Rectype").Value
            udtMbin.udtItmParameterRef(i).VchNo = rssrnoAdo.Fields("VchNo").Value
            ' Dates are kept as dd-MM-yyyy text in the structure and are turned back into SQL
            ' literals by SqlFormatter.FormatDateLiteral when the INSERT is built.
            udtMbin.udtItmParameterRef(i).VchDate = Format(rssrnoAdo.Fields("VchDate").Value, "dd-MM-yyyy")
            udtMbin.udtItmParameterRef(i).Dated = Format(rssrnoAdo.Fields("Dated").Value, "dd-MM-yyyy")
            udtMbin.udtItmParameterRef(i).ItemCode = rssrnoAdo.Fields("ItemCode").Value
            udtMbin.udtItmParameterRef(i).MasterCode1 = rssrnoAdo.Fields("MasterCode1").Value
            udtMbin.udtItmParameterRef(i).MasterCode2 = rssrnoAdo.Fields("MasterCode2").Value
            udtMbin.udtItmParameterRef(i).BinCode = rssrnoAdo.Fields("BinCode").Value

            udtMbin.udtItmParameterRef(i).ItemSrno = rssrnoAdo.Fields("ItemSrno").Value
            udtMbin.udtItmParameterRef(i).Srno = rssrnoAdo.Fields("Srno").Value
            udtMbin.udtItmParameterRef(i).MainQty = rssrnoAdo.Fields("MainQty").Value
            udtMbin.udtItmParameterRef(i).MainPrice = rssrnoAdo.Fields("MainPrice").Value
            udtMbin.udtItmParameterRef(i).AltQty = rssrnoAdo.Fields("AltQty").Value
            udtMbin.udtItmParameterRef(i).AltPrice = rssrnoAdo.Fields("AltPrice").Value
            udtMbin.udtItmParameterRef(i).SubQty = rssrnoAdo.Fields("SubQty").Value
            udtMbin.udtItmParameterRef(i).SubPrice = rssrnoAdo.Fields("SubPrice").Value
            udtMbin.udtItmParameterRef(i).MRP = rssrnoAdo.Fields("MRP").Value
            udtMbin.udtItmParameterRef(i).SalePrice1 = rssrnoAdo.Fields("SalePrice1").Value
            udtMbin.udtItmParameterRef(i).SalePrice2 = rssrnoAdo.Fields("SalePrice2").Value
            udtMbin.udtItmParameterRef(i).SalePrice3 = rssrnoAdo.Fields("SalePrice3").Value
            udtMbin.udtItmParameterRef(i).Narration = rssrnoAdo.Fields("Narration").Value
            udtMbin.udtItmParameterRef(i).LotNo = rssrnoAdo.Fields("LotNo").Value
            udtMbin.udtItmParameterRef(i).Para1 = rssrnoAdo.Fields("Para1").Value
            udtMbin.udtItmParameterRef(i).Para2 = rssrnoAdo.Fields("Para2").Value
            udtMbin.udtItmParameterRef(i).Para3 = rssrnoAdo.Fields("Para3").Value
            udtMbin.udtItmParameterRef(i).Para4 = rssrnoAdo.Fields("Para4").Value
            udtMbin.udtItmParameterRef(i).Para5 = rssrnoAdo.Fields("Para5").Value
            udtMbin.udtItmParameterRef(i).ListPrice = rssrnoAdo.Fields("ListPrice").Value
            udtMbin.udtItmParameterRef(i).Discount = rssrnoAdo.Fields("Discount").Value

            udtMbin.udtItmParameterRef(i).Markup = rssrnoAdo.Fields("Markup").Value
            udtMbin.udtItmParameterRef(i).Amount = rssrnoAdo.Fields("Amount").Value
            udtMbin.udtItmParameterRef(i).BCN = rssrnoAdo.Fields("BCN").Value
            udtMbin.udtItmParameterRef(i).AutoBCN = rssrnoAdo.Fields("AutoBCN").Value
            udtMbin.udtItmParameterRef(i).LotNo = rssrnoAdo.Fields("LotNo").Value
            udtMbin.udtItmParameterRef(i).SupplierName = rssrnoAdo.Fields("Supplier").Value
            udtMbin.udtItmParameterRef(i).ManuFacDate = Format(rssrnoAdo.Fields("MfgDated").Value, "dd-MM-yyyy")
            udtMbin.udtItmParameterRef(i).ExpiryDate = Format(rssrnoAdo.Fields("ExpDated").Value, "dd-MM-yyyy")
            udtMbin.udtItmParameterRef(i).BatchNo = rssrnoAdo.Fields("BatchNo").Value
            ' The column list and the VALUES list must stay in the same order. The last two values
            ' are the constant zeros for PostApprovalStatus and v65.
            QryAdo = " INSERT INTO ItemParameterDetails ([vchcode],[VchType],[Rectype],[VchNo],[VchDate],[Dated],[ItemCode]" & _
                                  " , [MasterCode1], [MasterCode2] ,[bincode] ,[ItemSrno]  ,[Srno] ,MainQty,MainPrice, AltQty,AltPrice" & _
                                  "  ,SubQty,SubPrice, MRP, SalePrice1, SalePrice2 ,SalePrice3 , Narration, Para1, Para2 , Para3, Para4, Para5," & _
                                  " ListPrice, Discount, Markup, Amount , BCN, AutoBCN , LotNo, Supplier,ExpDated,MfgDated,BatchNo,PostApprovalStatus,v65) VALUES " & _
                                 " ("
            ' Text fields have single quotes doubled so that each forms a valid SQL string
            ' literal. Numeric fields are concatenated as they stand.
            QryAdo = QryAdo & _
                                  " " & udtMbin.udtItmParameterRef(i).Vchcode & " ," & udtMbin.udtItmParameterRef(i).Vchtype & "," & udtMbin.udtItmParameterRef(i).Rectype & ",'" & Replace(udtMbin.udtItmParameterRef(i).VchNo, "'", "''") & "'," & SqlFormatter.FormatDateLiteral(udtMbin.udtItmParameterRef(i).VchDate, 0, False) & "," & SqlFormatter.FormatDateLiteral(udtMbin.udtItmParameterRef(i).Dated, 0, False) & _
                                  "," & udtMbin.udtItmParameterRef(i).ItemCode & " , " & udtMbin.udtItmParameterRef(i).MasterCode1 & " ," & udtMbin.udtItmParameterRef(i).MasterCode2 & _
                                  " ," & udtMbin.udtItmParameterRef(i).BinCode & " ," & udtMbin.udtItmParameterRef(i).ItemSrno & " ," & udtMbin.udtItmParameterRef(i).Srno & _
                                    " , " & udtMbin.udtItmParameterRef(i).MainQty & " ," & udtMbin.udtItmParameterRef(i).MainPrice & ", " & udtMbin.udtItmParameterRef(i).AltQty & _
                                    " , " & udtMbin.udtItmParameterRef(i).AltPrice & " , " & udtMbin.udtItmParameterRef(i).SubQty & " , " &
                                    udtMbin.udtItmParameterRef(i).SubPrice & ", " & udtMbin.udtItmParameterRef(i).MRP & ", " & udtMbin.udtItmParameterRef(i).SalePrice1 & ", " & udtMbin.udtItmParameterRef(i).SalePrice2 & " ," & udtMbin.udtItmParameterRef(i).SalePrice3 & " , '" & Replace(udtMbin.udtItmParameterRef(i).Narration, "'", "''") & "', '" & _
                                      Replace(udtMbin.udtItmParameterRef(i).Para1, "'", "''") & "', '" & Replace(udtMbin.udtItmParameterRef(i).Para2, "'", "''") & "' , '" & Replace(udtMbin.udtItmParameterRef(i).Para3, "'", "''") & "', '" & Replace(udtMbin.udtItmParameterRef(i).Para4, "'", "''") & "', '" & Replace(udtMbin.udtItmParameterRef(i).Para5, "'", "''") & "', " & udtMbin.udtItmParameterRef(i).ListPrice & ", " & _
                                 udtMbin.udtItmParameterRef(i).Discount & ", " _
                                 & udtMbin.udtItmParameterRef(i).Markup & ", " & udtMbin.udtItmParameterRef(i).Amount & " , '" & Replace(udtMbin.udtItmParameterRef(i).BCN, "'", "''") & "', " & udtMbin.udtItmParameterRef(i).AutoBCN & " , '" & Replace(udtMbin.udtItmParameterRef(i).LotNo, "'", "''") & "', " & udtMbin.udtItmParameterRef(i).SupplierName & " ," & SqlFormatter.FormatDateLiteral(udtMbin.udtItmParameterRef(i).ExpiryDate, 0, False) & "," & SqlFormatter.FormatDateLiteral(udtMbin.udtItmParameterRef(i).ManuFacDate, 0, False) & " ,'" & Replace(udtMbin.udtItmParameterRef(i).BatchNo, "'", "''") & "',0,0"
            QryAdo = QryAdo + " )"


            If rsDelcode.State = ADODB.ObjectStateEnum.adStateOpen Then rsDelcode.Close()
            ' Each row is inserted by its own statement as soon as it is read. Within this method
            ' nothing restores the deleted rows if one of these inserts fails.
            rsDelcode.Open(QryAdo, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic, ADODB.ExecuteOptionEnum.adOptionUnspecified)

            i = i + 1
            rssrnoAdo.MoveNext()

        Loop
        rssrnoAdo.Close()

    End Sub

End Class
