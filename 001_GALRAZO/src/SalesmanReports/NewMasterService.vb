' Keeps item-related cache tables in step with master data and reads item and tracking details
' back for the salesman reports. The two private rebuild routines work only on the ADODB cache
' connection. Each one reads source rows, clears the target rows, and then writes one insert per
' row. LoadItem_Config_ole instead uses the ADO.NET connection held in
' DatabaseHandles.GenericConnection and returns one filled item structure. LoadTrackingIDData runs
' on the shared DatabaseHandles.CacheRecordset, so it closes that recordset before reusing it and
' leaves it open afterwards.
Imports GALRAZO
Imports SalesmanReports
Imports ADODB
Imports System.Data.OleDb
Imports System.Reflection.Emit
Imports System.Collections.Generic
Imports System.Globalization

Partial  Public Class NewMasterService
    ''' <summary>
    ''' Reads the MasterSerialNumer rows for ItemC into a client-side recordset, deletes those rows
    ''' on the cache connection and then copies each of them back. The select runs first, so it
    ''' reads the table as it is before the delete.
    ''' </summary>
    Private Sub RebuildSerialNumbers(Optional ByRef ItemC As Long = 0)

        Dim rs As New ADODB.Recordset
        Dim rssr As New ADODB.Recordset
        Dim rss As ADODB.Recordset
        Dim sSql As String
        Dim lnSrNo As Integer
        ' The client cursor location is set on rssr, which runs the delete and insert
        ' statements, and on rss so that its rows are held before the delete.
        rssr.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' State 1 is the ADO open state; a recordset must be closed before Open can be called on
        ' it again, and this guard repeats before every Open below.
        If rssr.State = 1 Then rssr.Close()
         
        rss = New ADODB.Recordset
         
        ' ItemC is a Long, so only numeric text reaches the SQL; with the default of 0 the method
        ' works on rows whose ItemCode is 0.
        sSql = "SELECT *  FROM MasterSerialNumer  where ItemCode = " & ItemC & "  "

        lnSrNo = 0
        If rssr.State = 1 Then rssr.Close()
        rss.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rss.Open(sSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic,
                    ADODB.LockTypeEnum.adLockBatchOptimistic)
        ' This runs after rss is opened, so the rows to copy back are already in rss when the
        ' table rows are removed.
        AccountingVoucherUDT.RunParamQuery("Delete from  MasterSerialNumer  where ItemCode = ?", New Object() {ItemC})
        ' If no rows matched, the loop body never runs and the item is simply left with no
        ' serial-number rows.
        Do While Not rss.EOF
            If rssr.State = 1 Then rssr.Close()

            ' The insert has no column list, so the eleven values must match the table's column
            ' order; each field's text is spliced in as it stands, and the statement returns no
            ' rows.
            rssr.Open("Insert into  MasterSerialNumer VALUES (" & rss.Fields("ItemCode").Value & "," & rss.Fields("ItemSerialType").Value & "," & rss.Fields("startingNumber").Value & "," & rss.Fields("RenumberFrequency").Value & "," & rss.Fields("structureName").Value & "," & rss.Fields("PurchaseMonth").Value & "," & rss.Fields("SaleMonth").Value & "," & rss.Fields("InstallationMonth").Value & "," & rss.Fields("TrackPurchase").Value & "," & rss.Fields("TrackSale").Value & "," & rss.Fields("TrackInstallation").Value & ") ", DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)


            ' The counter goes up once per copied row, but nothing in this routine reads it.
            lnSrNo = lnSrNo + 1
            rss.MoveNext()
        Loop
        ' Only rss is closed here; rssr is still open from the last insert when the loop has run
        ' at least once.
        rss.Close()

    End Sub
    ''' <summary>
    ''' Replaces the whole contents of MasterMCItem with the MasterOpnItem rows of one master,
    ''' renumbered from zero; intexcel and MasterOpn are not read by this routine.
    ''' </summary>
    Private Sub RebuildMasterItems(ByVal intexcel As Integer, ByRef MasterOpn As udtMasterOpnItem, Optional ByRef MasterCode As Long = 0)


        Dim rs As New ADODB.Recordset
        Dim rssr As New ADODB.Recordset
        Dim rss As ADODB.Recordset
        Dim sSql As String
        Dim lnSrNo As Integer
        rssr.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If rssr.State = 1 Then rssr.Close()
        ' The delete has no Where clause, so every MasterMCItem row goes, whatever master it came
        ' from, before any source row is read.
        rssr.Open("Delete from  MasterMCItem", DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
         
        rss = New ADODB.Recordset
        
        ' Ordering by SrNo fixes the insert order, which the new zero-based numbers follow.
        sSql = "SELECT *  FROM MasterOpnItem  where MasterCode1 = " & MasterCode & "  order by SrNo "
        lnSrNo = 0
        If rssr.State = 1 Then rssr.Close()
        rss.Open(sSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic,
                     ADODB.LockTypeEnum.adLockBatchOptimistic)
        Do While Not rss.EOF
            If rssr.State = 1 Then rssr.Close()
            ' The new first column is the running counter, not the source SrNo. For example,
            ' source SrNo values 5, 7 and 9 become 0, 1 and 2. The last three of the nine values
            ' are always written as zero.
            rssr.Open("Insert into  MasterMCItem VALUES (" + CStr(lnSrNo) & "," & rss.Fields("MasterCode2").Value & "," & rss.Fields("v1").Value & "," & rss.Fields("v2").Value & "," & rss.Fields("v3").Value & "," & rss.Fields("v4").Value & ",0,0,0) ", DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
             
            lnSrNo += 1
            rss.MoveNext()
        Loop
        rss.Close()

    End Sub

    ''' <summary>
    ''' Fills one udtMasterItem from the Master1 row whose Code equals Master_Code. The caller gets
    ''' back whatever had been set when reading stopped, including after a caught error.
    ''' </summary>
    Public Function LoadItem_Config_ole(ByVal Master_Code As Long) As udtMasterItem
        Dim MasterItem As udtMasterItem
        Dim cmd As IDbCommand
        ' The three subqueries look up other Master1 rows: taxtype is v5 of the row named by this
        ' item's v40, and the two account names come from the rows named by v35 and v34.
        Dim sSql As String = "SELECT v35,v34,Code,Name,ParentGrp,B3,v1,v4,v5,v6,v8,v9,v10,v16,v17,v18,v19,v20,v21,v22,v23,v24,v25,v26,v27,v38,v39,v40,v41,v42,v43,v44,v45,v49,v50,v51,v52,v53,v54,v55,v56,v57,v58,v59,v60,v61,v62,v63,v64,v65,v66,v67,v68,v69,b1,b2,b3,b4,b5,b6,b7,b8,b9,b10,b11,b12,b13,b14,b15,b18,b19,b20,b21,b22,b23,b24,b25,b29,b30,t5,t6,t7,t8,t9,t1,t2,t3,t4,t71,t72,t73,t74,t75,t76,t51,t52,t53,t82,t83,v36 ,(select v5 from master1 where code=m1.v40) as taxtype,(select name from master1 where code=m1.v35) as Puraccname ,(select name from master1 where code=m1.v34) as Saleaccname FROM Master1 as m1 where Code = " & Master_Code & " "

        ' The command type follows the runtime type of the shared connection, so the same query
        ' works over OLE DB or SqlClient.
        If TypeOf DatabaseHandles.GenericConnection Is OleDbConnection Then
            cmd = New OleDbCommand(sSql, CType(DatabaseHandles.GenericConnection, OleDbConnection))
        ElseIf TypeOf DatabaseHandles.GenericConnection Is SqlClient.SqlConnection Then
            cmd = New SqlClient.SqlCommand(sSql, CType(DatabaseHandles.GenericConnection, SqlClient.SqlConnection))
        Else
            ' This throw is outside the Try, so a missing or unexpected connection reaches the
            ' caller instead of being logged.
            Throw New InvalidOperationException("Connection is not initialized or of an unknown type.")
        End If

        Try
            Using reader As IDataReader = cmd.ExecuteReader()
                ' If several rows were returned, every field would be overwritten by each row in
                ' turn, so the last row's values are the ones kept.
                While reader.Read()
                    If Not IsDBNull(reader("v35").ToString) Then
                        MasterItem.PurAccountName = reader("Puraccname").ToString
                    End If
                    If Not IsDBNull(reader("v34").ToString) Then
                        MasterItem.SalesAccountName = reader("Saleaccname").ToString
                    End If
                    ' The raw codes are assigned only when the column holds a value, so a null
                    ' leaves these members at their defaults.
                    If Not IsDBNull(reader("v35")) Then
                        MasterItem.PurAccName = reader("V35")
                    End If
                    If Not IsDBNull(reader("v34")) Then
                        MasterItem.SalesAccName = reader("V34")
                    End If

                    ' Most members are filled from the column's text form, so a null column
                    ' becomes an empty string and any conversion to the member's own type is left
                    ' to the runtime.
                    MasterItem.MasterCode = reader("Code").ToString
                    MasterItem.Name = reader("Name").ToString
                    MasterItem.UnderGrp = reader("ParentGrp").ToString
                    MasterItem.SpcDefMC = reader("B3").ToString
                    MasterItem.MainUnit = reader("V1").ToString


                    MasterItem.AltUnit = reader("V4").ToString
                    MasterItem.AltConFact = reader("V5").ToString
                    MasterItem.AltConType = reader("V6").ToString
                    MasterItem.SubUnit = reader("V8").ToString

                    MasterItem.SubConFact = reader("V9").ToString
                    MasterItem.subConType = reader("V10").ToString
                    MasterItem.SalePriceAppON = reader("V16").ToString
                    MasterItem.PurPriceAppON = reader("V17").ToString

                    MasterItem.SubPriceAppON = reader("V18").ToString
                    MasterItem.MainSalePrice = reader("V19").ToString
                    MasterItem.AltSalePrice = reader("V20").ToString
                    MasterItem.SubSalePrice = reader("V21").ToString
                    MasterItem.MainPurPrice = reader("V22").ToString
                    MasterItem.AltPurPrice = reader("V23").ToString
                    MasterItem.SubPurPrice = reader("V24").ToString
                    MasterItem.MainMRPPrice = reader("V25").ToString
                    MasterItem.AltMRPPrice = reader("V26").ToString
                    MasterItem.SubMRPPrice = reader("V27").ToString
                    MasterItem.DefUnitSale = reader("V38").ToString
                    MasterItem.DefUnitPur = reader("V39").ToString
                    MasterItem.TaxCategory = reader("V40").ToString

                    MasterItem.SaleDisount = reader("V41").ToString
                    MasterItem.PurDiscount = reader("V42").ToString
                    MasterItem.SaleMarkup = reader("V43").ToString
                    MasterItem.PurMarkup = reader("V44").ToString
                    MasterItem.TypeOfItem = reader("V45").ToString
                    MasterItem.SaleSpcDiscount = reader("V49").ToString
                    MasterItem.PurSpcDiscount = reader("V50").ToString
                    MasterItem.SaleSpcMarkup = reader("V51").ToString

                    MasterItem.PurSpcMarkup = reader("V52").ToString
                    MasterItem.PickItemInfo = reader("V53").ToString
                    MasterItem.SalemanMode = reader("V54").ToString
                    MasterItem.SalemanCommission = reader("V55").ToString
                    MasterItem.StkValuation = reader("V56").ToString
                    MasterItem.SaleNotionalValue = reader("V57").ToString

                    MasterItem.PurNotionalValue = reader("V58").ToString
                    MasterItem.AutoAliasSrNo = reader("V59").ToString
                    MasterItem.ExpiryDays = reader("V60").ToString
                    ' The three salesman slots sit in a nested structure, filled in column order
                    ' from v61 through v69.
                    MasterItem.udtSalemanDetails.SalesmanName1 = reader("V61").ToString
                    MasterItem.udtSalemanDetails.SalesmanName2 = reader("V62").ToString
                    MasterItem.udtSalemanDetails.SalesmanName3 = reader("V63").ToString
                    MasterItem.udtSalemanDetails.SalesManAppliedOn1 = reader("V64").ToString
                    MasterItem.udtSalemanDetails.SalesManAppliedOn2 = reader("V65").ToString
                    MasterItem.udtSalemanDetails.SalesManAppliedOn3 = reader("V66").ToString
                    MasterItem.udtSalemanDetails.Mode1 = reader("V67").ToString
                    MasterItem.udtSalemanDetails.Mode2 = reader("V68").ToString
                    MasterItem.udtSalemanDetails.Mode3 = reader("V69").ToString


                    MasterItem.SpcSalesAcc = reader("B1").ToString
                    MasterItem.SpcPurcAcc = reader("B2").ToString
                    MasterItem.SpcDefMC = reader("B3").ToString

                    MasterItem.SpcDefVender = reader("B4").ToString
                    MasterItem.BatchWise = reader("B5").ToString
                    MasterItem.ParameterDet = reader("B6").ToString
                    MasterItem.SerialNoWise = reader("B7").ToString
                    MasterItem.MRPWise = reader("B8").ToString
                    MasterItem.MultiPriceSale = reader("B9").ToString
                    MasterItem.MultiPricePur = reader("B10").ToString
                    MasterItem.SpcSalesDisStru = reader("B11").ToString
                    MasterItem.SpcPurDisStru = reader("B12").ToString
                    MasterItem.SpcSalesMarkStru = reader("B13").ToString
                    MasterItem.SpcPurMarkStru = reader("B14").ToString
                    MasterItem.SetCritical = reader("B15").ToString
                    MasterItem.MaintainStk = reader("B18").ToString
                    MasterItem.SpcSalesAccYesNo = reader("B19").ToString
                    MasterItem.SpcPurcAccYesNo = reader("B20").ToString
                    MasterItem.SpcDefVenderYesNo = reader("B21").ToString
                    MasterItem.EnableSalemanCommision = reader("B22").ToString
                    MasterItem.StkValueMethod = reader("b23").ToString
                    MasterItem.TaxInclusiveSale = reader("B24").ToString
                    MasterItem.TaxInclusivePur = reader("b25").ToString
                    MasterItem.EnableDefaultSaleMultiPriceList = reader("b29").ToString
                    MasterItem.EnableDefaultPurchaseMultiPriceList = reader("b30").ToString
                    MasterItem.HSNCodeGST = reader("T5").ToString



                    MasterItem.SaleCompDis = reader("T6").ToString
                    MasterItem.PurCompDis = reader("T7").ToString
                    MasterItem.SaleCompMarkup = reader("T8").ToString
                    MasterItem.PurCompMarkup = reader("T9").ToString
                    MasterItem.ItmDesc1 = reader("T1").ToString
                    MasterItem.ItmDesc2 = reader("T2").ToString
                    MasterItem.ItmDesc3 = reader("T3").ToString
                    MasterItem.ItmDesc4 = reader("T4").ToString


                    MasterItem.HSNCodeGST = reader("T5").ToString
                    MasterItem.SaleCompDis = reader("T6").ToString
                    MasterItem.PurCompDis = reader("T7").ToString
                    MasterItem.SaleCompMarkup = reader("T8").ToString
                    MasterItem.PurCompMarkup = reader("T9").ToString
                    MasterItem.ItmDesc5 = reader("T71").ToString
                    MasterItem.ItmDesc6 = reader("T72").ToString
                    MasterItem.ItmDesc7 = reader("T73").ToString
                    MasterItem.ItmDesc8 = reader("T74").ToString
                    MasterItem.ItmDesc9 = reader("T75").ToString
                    MasterItem.ItmDesc10 = reader("T76").ToString
                    MasterItem.OptFld1 = reader("T51").ToString
                    MasterItem.OptFld2 = reader("T52").ToString
                    MasterItem.OptFld3 = reader("T53").ToString

                    ' Val reads the leading number and gives 0 for empty or non-numeric text. For
                    ' example, "3 list" yields 3 and a null column yields 0.
                    MasterItem.DefaultSaleMultiPriceList = Val(reader("T82").ToString)
                    MasterItem.DefaultPurchaseMultiPriceList = Val(reader("T83").ToString)
                    ' This member takes the v36 value as it is stored in the Master1 row.
                    MasterItem.MCName = reader("V36").ToString

                    ' Maps the looked-up tax type code to a display name. A null or 0 gives
                    ' Exempt, then 1 to 4 give Zero Rated, Nil Rated, Non GST and Taxable. Any
                    ' other number leaves both members unchanged. The text is compared as a
                    ' number, so non-numeric text raises a conversion error that the Catch below
                    ' handles.
                    If IsDBNull(reader("taxtype")) Then
                        MasterItem.TaxTypeName = "Exempt"
                        MasterItem.TaxTypeNameCode = 0

                    ElseIf (reader("taxtype").ToString = 0) Then
                        MasterItem.TaxTypeName = "Exempt"
                        MasterItem.TaxTypeNameCode = 0

                    ElseIf (reader("taxtype").ToString = 1) Then
                        MasterItem.TaxTypeName = "Zero Rated"
                        MasterItem.TaxTypeNameCode = 1
                    ElseIf (reader("taxtype").ToString = 2) Then
                        MasterItem.TaxTypeName = "Nil Rated"
                        MasterItem.TaxTypeNameCode = 2
                    ElseIf (reader("taxtype").ToString = 3) Then
                        MasterItem.TaxTypeName = "Non GST"
                        MasterItem.TaxTypeNameCode = 3
                    ElseIf (reader("taxtype").ToString = 4) Then
                        MasterItem.TaxTypeName = "Taxable"
                        MasterItem.TaxTypeNameCode = 4
                    End If
                End While
            End Using
        Catch ex As Exception
            ' Errors from the query or from reading are only written to the console and not
            ' rethrown, so a partly filled item is returned.
            Console.WriteLine("An error occurred: " & ex.Message)
        End Try
        Return MasterItem
    End Function
    ''' <summary>
    ''' Collects the voucher codes, reference codes and serial numbers of finished-goods tracking
    ''' rows for the given tracking IDs, as comma-joined strings.
    ''' </summary>
    Public Function LoadTrackingIDData(ByVal TrackingID As String) As UdtTrackingData
        Dim returnData As UdtTrackingData
        ' Each list starts with -11, so a list with nothing appended holds only that starting
        ' value and later entries always follow a comma.
        returnData.Vchcode = "-11"
        returnData.RefCode = "-11"
        returnData.SrNo = "-11"
        Dim sSql As String = "select RefCode ,vchcode,Srno"
        ' pqty totals v1 over all TrackFinishGoods rows sharing the row's RefCode, not only the
        ' rows picked by the outer filter.
        sSql = sSql + " ,(select sum(m1.v1) from TrackFinishGoods as m1 where m1.RefCode =TrackFinishGoods.RefCode ) as pqty "
        ' Only rows with Method 1 are considered, and the ID list is first rebuilt from parsed
        ' numbers by ToTrackIdList.
        sSql = sSql + " from TrackFinishGoods  where TrackID in (" & ToTrackIdList(TrackingID) & ") and Method =1 "
        ' The cache recordset is shared, so it is closed first if a previous caller left it open.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        ' A record count that is not positive skips the loop, and the starting values are returned
        ' unchanged.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Do While Not DatabaseHandles.CacheRecordset.EOF
                ' Rows whose total is null or not above zero add nothing to any of the three
                ' lists.
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("pqty").Value) Then
                    If CDbl(DatabaseHandles.CacheRecordset.Fields("pqty").Value) > 0 Then
                        ' The three lists are appended together for each qualifying row, so the
                        ' nth entries of all three belong to the same row. For example, rows with
                        ' vchcode 10 and 12 give "-11,10,12".
                        returnData.Vchcode = returnData.Vchcode + "," & DatabaseHandles.CacheRecordset.Fields("vchcode").Value
                        returnData.RefCode = returnData.RefCode + "," & DatabaseHandles.CacheRecordset.Fields("RefCode").Value
                        returnData.SrNo = returnData.SrNo + "," & DatabaseHandles.CacheRecordset.Fields("Srno").Value
                    End If
                End If

                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If
        ' The cache recordset stays open on the last query; the next user of it has to close it
        ' first.
        Return returnData


    End Function

    ''' <summary>
    ''' Turns a comma-separated ID string into a list of plain integer text for the SQL IN clause.
    ''' </summary>
    Private Shared Function ToTrackIdList(ByVal ids As String) As String
        ' A Nothing list cannot be split, so it is rejected with the same error as a malformed
        ' one.
        If ids Is Nothing Then Throw New ArgumentException("Invalid tracking id list.", "ids")
        Dim parts As New List(Of String)
        ' An empty string, an empty entry, or a trailing comma produces an empty part. That part
        ' fails to parse, so any of them throws.
        For Each part As String In ids.Split(","c)
            Dim value As Long
            ' The Integer style allows surrounding spaces and a leading sign, and the invariant
            ' culture keeps parsing the same on every machine.
            If Not Long.TryParse(part.Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, value) Then
                Throw New ArgumentException("Invalid tracking id list.", "ids")
            End If
            ' Each part is written back from its parsed value, so " 12, 007,-3" becomes "12,7,-3"
            ' and only digits and signs can reach the query.
            parts.Add(value.ToString(CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", parts)
    End Function


End Class
