' Holds the salesman master and per-voucher salesman layouts used during voucher regeneration,
' plus three database helpers that run through AppGlobals.QueryExecutor. GetMax_RefCode reads the
' highest RefCode in MasterOpening and returns the next free value. isStockSetting writes the v65
' flag for one voucher's rows in tran2, ItemParameterDetails and MasterBinItem, choosing 1 or 0
' from the voucher type, an inventory setting, tType and the series code. VchPostApprovalStatus
' copies one approval status into seventeen voucher-detail tables. The helpers keep no state of
' their own and can be called in any order.
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports System.Data.SqlClient
Partial Public Class InventryVchRegenrate

    ''' <summary>
    ''' Salesman master record: identity, contact lines, commission terms and the account codes used
    ''' when salesman postings are made for sales, purchases, receipts and payments.
    ''' </summary>
    Public Structure udtMasterSalesMan
        Dim MasterCode As Long
        Dim Name As String
        Dim AliasName As String
        Dim PrintName As String
        Dim Add1 As String
        Dim Add2 As String
        Dim Add3 As String
        Dim Add4 As String
        Dim Telno As String
        Dim MobNo As String
        Dim Email As String
        Dim CommDetails As Boolean
        Dim CommMode As Long
        Dim Commision As Double
        Dim CommFrz As Boolean
        Dim SalesManCreditAcc As Long
        Dim SalesManDebitSaleAcc As Long
        Dim SalesManDebitSaleAmt As Long
        Dim SalesManAppliedOn As Integer
        Dim SalesManDebitPurAcc As Long
        Dim SalesManDebitPurAmt As Long
        Dim SalesManType As Integer
        Dim SalesManDebitReceiptMode As Long
        Dim SalesManDebitReceiptAcc As Long
        Dim SalesManDebitPaymentMode As Long
        Dim SalesManDebitPaymentAcc As Long
    End Structure

    ''' <summary>
    ''' Per-voucher salesman data with three fixed slots; fields ending in 1, 2 and 3 belong to the
    ''' first, second and third salesman, and AccountPostDefaultCredit is shared by all three.
    ''' </summary>
    Structure udtVchSaleman
        Dim AccountPostDefaultCredit As Long
        Dim SpecifySalesman1 As Boolean
        Dim SalesmanName1 As Long
        Dim SalesManAppliedOn1 As Integer
        Dim Mode1 As Long
        Dim Commission1 As Double
        Dim CommissionAmt1 As Double
        Dim AccountPostSaleAcc1 As Long
        Dim AccountPostPurAcc1 As Long

        ''' <summary>
        ''' Second slot, with the same fields and meaning as the first.
        ''' </summary>
        Dim SpecifySalesman2 As Boolean
        Dim SalesmanName2 As Long
        Dim SalesManAppliedOn2 As Integer
        Dim Mode2 As Long
        Dim Commission2 As Double
        Dim CommissionAmt2 As Double
        Dim AccountPostSaleAcc2 As Long
        Dim AccountPostPurAcc2 As Long

        ''' <summary>
        ''' Third slot, with the same fields and meaning as the first.
        ''' </summary>
        Dim SpecifySalesman3 As Boolean
        Dim SalesmanName3 As Long
        Dim SalesManAppliedOn3 As Integer
        Dim Mode3 As Long
        Dim Commission3 As Double
        Dim CommissionAmt3 As Double
        Dim AccountPostSaleAcc3 As Long
        Dim AccountPostPurAcc3 As Long
    End Structure
    ''' <summary>
    ''' Returns one more than the largest RefCode in MasterOpening, or 1 when the table has no rows
    ''' or only null RefCodes; for example, a maximum of 57 gives 58.
    ''' </summary>
    Public Function GetMax_RefCode() As Long
        Dim RsTemp As ADODB.Recordset
        ' Starting at 1 is what makes an empty table yield 1, because MAX over no rows returns a
        ' single null row and the assignment below is skipped.
        Dim OsrefCode As Long = 1
        RsTemp = New ADODB.Recordset
        RsTemp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        RsTemp = AppGlobals.QueryExecutor.RunSqlQueryReturn("SELECT max(RefCode) as mxRef FROM MasterOpening ", 1)

        ' The aggregate query returns exactly one row, so this loop body runs once.
        While (RsTemp.EOF = False)
            If IsDBNull(RsTemp.Fields("mxRef").Value) = False Then OsrefCode = RsTemp.Fields("mxRef").Value + 1
            RsTemp.MoveNext()
        End While
        RsTemp.Close()

        Return OsrefCode
    End Function

    ''' <summary>
    ''' Sets v65 on all three tables together so they always agree for the voucher; voucher types
    ''' matched by no Case leave existing flags untouched.
    ''' </summary>
    Public Sub isStockSetting(tvchtype As Long, tvchcode As Long, tType As Integer, tSeriesCode As Long)
        Select Case tvchtype ' GENERATE THE JOB WORK OUT ?
            Case 39
                ' For type 39 the flag follows the job-work-out transfer-quantity setting: 1 when
                ' it is enabled and 0 otherwise, whatever tType and series code are.
                If AppGlobals.InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
                    AppGlobals.QueryExecutor.RunSqlQueryExecute("Update  tran2 set [v65] = 1  where vchcode = " & tvchcode, 1, 0, "", False, False)
                    AppGlobals.QueryExecutor.RunSqlQueryExecute("Update  ItemParameterDetails set [v65] = 1  where vchcode = " & tvchcode, 1, 0, "", False, False)
                    AppGlobals.QueryExecutor.RunSqlQueryExecute("Update  MasterBinItem set [v65] = 1  where vchcode = " & tvchcode, 1, 0, "", False, False)

                Else
                    AppGlobals.QueryExecutor.RunSqlQueryExecute("Update  tran2 set [v65] = 0  where vchcode = " & tvchcode, 1, 0, "", False, False)
                    AppGlobals.QueryExecutor.RunSqlQueryExecute("Update  ItemParameterDetails set [v65] = 0  where vchcode = " & tvchcode, 1, 0, "", False, False)
                    AppGlobals.QueryExecutor.RunSqlQueryExecute("Update  MasterBinItem set [v65] = 0  where vchcode = " & tvchcode, 1, 0, "", False, False)
                End If

            ' These types always get 0, with tType and the series code ignored.
            Case 12, 13, 26, 27, 28, 29, 30, 31, 35, 36, 42, 43
                AppGlobals.QueryExecutor.RunSqlQueryExecute("Update  tran2 set [v65] = 0  where vchcode = " & tvchcode, 1, 0, "", False, False)
                AppGlobals.QueryExecutor.RunSqlQueryExecute("Update  ItemParameterDetails set [v65] = 0  where vchcode = " & tvchcode, 1, 0, "", False, False)
                AppGlobals.QueryExecutor.RunSqlQueryExecute("Update  MasterBinItem set [v65] = 0  where vchcode = " & tvchcode, 1, 0, "", False, False)
            ' These types get 1 unless tType is 1; for example, tType 2 gives 1 and tType 1 gives
            ' 0.
            Case 2, 3, 9, 10
                If tType <> 1 Then
                    AppGlobals.QueryExecutor.RunSqlQueryExecute("Update  tran2 set [v65] = 1  where vchcode = " & tvchcode, 1, 0, "", False, False) 'UPDATING FLAG FOR THESE VCHTYPES AS
                    AppGlobals.QueryExecutor.RunSqlQueryExecute("Update  ItemParameterDetails set [v65] = 1  where vchcode = " & tvchcode, 1, 0, "", False, False)
                    AppGlobals.QueryExecutor.RunSqlQueryExecute("Update  MasterBinItem set [v65] = 1  where vchcode = " & tvchcode, 1, 0, "", False, False)
                Else
                    AppGlobals.QueryExecutor.RunSqlQueryExecute("Update  tran2 set [v65] = 0  where vchcode = " & tvchcode, 1, 0, "", False, False) 'UPDATING FLAG FOR THESE VCHTYPES AS
                    AppGlobals.QueryExecutor.RunSqlQueryExecute("Update  ItemParameterDetails set [v65] = 0  where vchcode = " & tvchcode, 1, 0, "", False, False)
                    AppGlobals.QueryExecutor.RunSqlQueryExecute("Update  MasterBinItem set [v65] = 0  where vchcode = " & tvchcode, 1, 0, "", False, False)
                End If

            ' These types get 1 only when tType is not 1 and the series code is outside the listed
            ' set; otherwise they get 0.
            Case 4, 5, 6, 7, 8, 11, 40, 41
                ' VB's And does not short-circuit, so every comparison is evaluated. For example,
                ' tType 2 with series 1000 passes and writes 1, tType 2 with series 1290 fails and
                ' writes 0, and tType 1 writes 0 for any series.
                If tType <> 1 And tSeriesCode <> 1289 And tSeriesCode <> 1289 And tSeriesCode <> 1290 And tSeriesCode <> 1291 And tSeriesCode <> 1374 And tSeriesCode <> 1375 And tSeriesCode <> 1485 And tSeriesCode <> 1486 And tSeriesCode <> 1487 And tSeriesCode <> 1488 And tSeriesCode <> 1489 And tSeriesCode <> 1490 And tSeriesCode <> 1491 Then
                    AppGlobals.QueryExecutor.RunSqlQueryExecute("Update  tran2 set [v65] = 1  where vchcode = " & tvchcode, 1, 0, "", False, False)
                    AppGlobals.QueryExecutor.RunSqlQueryExecute("Update  ItemParameterDetails set [v65] = 1  where vchcode = " & tvchcode, 1, 0, "", False, False)
                    AppGlobals.QueryExecutor.RunSqlQueryExecute("Update  MasterBinItem set [v65] = 1  where vchcode = " & tvchcode, 1, 0, "", False, False)
                Else
                    AppGlobals.QueryExecutor.RunSqlQueryExecute("Update  tran2 set [v65] = 0  where vchcode = " & tvchcode, 1, 0, "", False, False)
                    AppGlobals.QueryExecutor.RunSqlQueryExecute("Update  ItemParameterDetails set [v65] = 0  where vchcode = " & tvchcode, 1, 0, "", False, False)
                    AppGlobals.QueryExecutor.RunSqlQueryExecute("Update  MasterBinItem set [v65] = 0  where vchcode = " & tvchcode, 1, 0, "", False, False)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Writes the same status to every listed table for one voucher code; the parameters are ByRef
    ''' but are only read. Each update is a separate call, so all seventeen statements run one after
    ''' another.
    ''' </summary>
    Public Sub VchPostApprovalStatus(ByRef vchcode As Long, ByRef PostStstus As Integer)
        ' The values are joined into the SQL as numeric text; for example, status 2 and voucher
        ' 105 give "where vchcode = 105" with "[PostApprovalStatus] = 2".
        AppGlobals.QueryExecutor.RunSqlQueryExecute("Update  BatchDetails set [PostApprovalStatus] = " & PostStstus & " where vchcode = " & vchcode, 1, 0, "", False, False)
        AppGlobals.QueryExecutor.RunSqlQueryExecute("Update  BundleUID set [PostApprovalStatus] = " & PostStstus & " where vchcode = " & vchcode, 1, 0, "", False, False)
        AppGlobals.QueryExecutor.RunSqlQueryExecute("Update  FGParameterDetails set [PostApprovalStatus] = " & PostStstus & " where vchcode = " & vchcode, 1, 0, "", False, False)
        AppGlobals.QueryExecutor.RunSqlQueryExecute("Update  GSTSummary set [PostApprovalStatus] = " & PostStstus & " where vchcode = " & vchcode, 1, 0, "", False, False)
        ' The missing space after the equals sign still yields valid SQL, because the number
        ' follows the operator directly.
        AppGlobals.QueryExecutor.RunSqlQueryExecute("Update  GSTSummaryOtherVch set [PostApprovalStatus] =" & PostStstus & " where vchcode = " & vchcode, 1, 0, "", False, False)
        AppGlobals.QueryExecutor.RunSqlQueryExecute("Update  ItemMRPWiseDetails set [PostApprovalStatus] = " & PostStstus & " where vchcode = " & vchcode, 1, 0, "", False, False)
        AppGlobals.QueryExecutor.RunSqlQueryExecute("Update  ItemParameterDetails set [PostApprovalStatus] = " & PostStstus & " where vchcode = " & vchcode, 1, 0, "", False, False)
        AppGlobals.QueryExecutor.RunSqlQueryExecute("Update  ItemSerialNumer set [PostApprovalStatus] = " & PostStstus & " where vchcode = " & vchcode, 1, 0, "", False, False)
        AppGlobals.QueryExecutor.RunSqlQueryExecute("Update  MasterBinItem set [PostApprovalStatus] = " & PostStstus & " where vchcode = " & vchcode, 1, 0, "", False, False)
        AppGlobals.QueryExecutor.RunSqlQueryExecute("Update  MasterBundle set [PostApprovalStatus] = " & PostStstus & " where vchcode = " & vchcode, 1, 0, "", False, False)
        ' MasterOpening is also the table GetMax_RefCode reads, so its rows carry both a RefCode
        ' and this approval status.
        AppGlobals.QueryExecutor.RunSqlQueryExecute("Update  MasterOpening set [PostApprovalStatus] = " & PostStstus & " where vchcode = " & vchcode, 1, 0, "", False, False)
        AppGlobals.QueryExecutor.RunSqlQueryExecute("Update  TrackFinishGoods set [PostApprovalStatus] = " & PostStstus & " where vchcode = " & vchcode, 1, 0, "", False, False)
        AppGlobals.QueryExecutor.RunSqlQueryExecute("Update  TranCostCenter set [PostApprovalStatus] = " & PostStstus & " where vchcode = " & vchcode, 1, 0, "", False, False)
        AppGlobals.QueryExecutor.RunSqlQueryExecute("Update  VchBundleParameterDetails set [PostApprovalStatus] = " & PostStstus & " where vchcode = " & vchcode, 1, 0, "", False, False)
        AppGlobals.QueryExecutor.RunSqlQueryExecute("Update  VchItemRef set [PostApprovalStatus] = " & PostStstus & " where vchcode = " & vchcode, 1, 0, "", False, False)
        AppGlobals.QueryExecutor.RunSqlQueryExecute("Update  VchJobDetails set [PostApprovalStatus] = " & PostStstus & " where vchcode = " & vchcode, 1, 0, "", False, False)
        AppGlobals.QueryExecutor.RunSqlQueryExecute("Update  VchWeighBridgeRef set [PostApprovalStatus] = " & PostStstus & " where vchcode = " & vchcode, 1, 0, "", False, False)
    End Sub
End Class
