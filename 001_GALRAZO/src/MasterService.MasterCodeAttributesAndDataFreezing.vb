' Looks up single fields of master, parameter, voucher and reference records by code through ADO
' recordsets on the shared cache connection. It also deletes master and series records, computes
' the next free codes, checks the trial balance and decides whether data freezing blocks an entry.
' Each lookup builds a SQL string, opens a client-side recordset and returns the first row's first
' field, or a default when nothing matches. Freezing checks read the mode and per-type flags from
' AppGlobals.GeneralSettings, and only the voucher-type mode also queries DataFeezeConfig. No
' state is kept between calls beyond the shared connection.
Imports ADODB
Imports ADODB.CursorLocationEnum
Imports ADODB.CursorTypeEnum
Imports ADODB.LockTypeEnum


Partial Public Class MasterService


    ''' <summary>
    ''' Returns v64 of the master only when its b9 flag is -1 (True as stored by the database); a
    ''' missing code or a cleared flag leaves the result 0.
    ''' </summary>
    Public Function MasterCode2TDSAccount(ByVal Master_Code As Long) As Long
        ' Any runtime error jumps to ErrorHandler, which is also reached by falling through, so
        ' errors yield the default 0 instead of reaching the caller.
        On Error GoTo ErrorHandler
        Dim sSql As String
        Dim sSql1 As String
        Dim rsMisc As ADODB.Recordset
        Dim lTDS_AcCode As Long = 0
        sSql1 = "Select v64  from master1 where [code] = " & Master_Code & " and [b9]=-1"
        rsMisc = New ADODB.Recordset
        ' A client-side cursor fetches the rows locally, so RecordCount reports the real row count
        ' and the RecordCount > 0 test works; a server-side cursor can report -1.
        rsMisc.CursorLocation = adUseClient
        If rsMisc.State = 1 Then rsMisc.Close()
        rsMisc.Open(sSql1, DatabaseHandles.CacheConnection, adOpenDynamic, adLockOptimistic)
        sSql = ""
        If rsMisc.RecordCount > 0 Then
            ' The value is converted to Long implicitly, so a Null v64 raises an error that the
            ' handler turns into the default 0.
            lTDS_AcCode = rsMisc.Fields(0).Value
        End If
ErrorHandler:
        Return lTDS_AcCode
    End Function
    ''' <summary>
    ''' Any nonzero b9 counts as applicable, so both -1 and 1 give True; no row or an error gives
    ''' False.
    ''' </summary>
    Public Function MasterCode2TDSApplicable(ByVal Master_Code As Long) As Boolean
        On Error GoTo ErrorHandler
        Dim sSql As String
        Dim sSql1 As String
        Dim rsMisc As ADODB.Recordset
        Dim bTDS_Applicable As Boolean = False
        sSql1 = "Select b9  from master1 where [code] = " & Master_Code & " "
        rsMisc = New ADODB.Recordset
        rsMisc.CursorLocation = adUseClient
        If rsMisc.State = 1 Then rsMisc.Close()
        rsMisc.Open(sSql1, DatabaseHandles.CacheConnection, adOpenDynamic, adLockOptimistic)
        sSql = ""
        If rsMisc.RecordCount > 0 Then
            If rsMisc.Fields(0).Value = 0 Then
                bTDS_Applicable = False
            Else
                bTDS_Applicable = True
            End If
        End If
ErrorHandler:
        Return bTDS_Applicable
    End Function
    ''' <summary>
    ''' Same pattern as the TDS check, but it reads the B10 flag.
    ''' </summary>
    Public Function MasterCode2TCSApplicable(ByVal Master_Code As Long) As Boolean
        On Error GoTo ErrorHandler
        Dim sSql As String
        Dim sSql1 As String
        Dim rsMisc As ADODB.Recordset
        Dim bTCS_Applicable As Boolean = False
        sSql1 = "Select B10  from master1 where [code] = " & Master_Code & " "
        rsMisc = New ADODB.Recordset
        rsMisc.CursorLocation = adUseClient
        If rsMisc.State = 1 Then rsMisc.Close()
        rsMisc.Open(sSql1, DatabaseHandles.CacheConnection, adOpenDynamic, adLockOptimistic)
        sSql = ""
        If rsMisc.RecordCount > 0 Then
            If rsMisc.Fields(0).Value = 0 Then
                bTCS_Applicable = False
            Else
                bTCS_Applicable = True
            End If
        End If
ErrorHandler:
        Return bTCS_Applicable
    End Function
    ''' <summary>
    ''' Reads the name from PreDefineParameter, not master1, and returns an empty string when no
    ''' parameter has this code or on error.
    ''' </summary>
    Public Function MasterCode2ParaName(ByVal Master_Code As Long) As String
        On Error GoTo ErrorHandler
        Dim sSql As String
        Dim sSql1 As String
        Dim rsMisc As ADODB.Recordset
        Dim mName As String
        sSql1 = "Select Name  from PreDefineParameter where [MasterCode] = " & Master_Code & ""
        rsMisc = New ADODB.Recordset
        rsMisc.CursorLocation = adUseClient
        If rsMisc.State = 1 Then rsMisc.Close()
        rsMisc.Open(sSql1, DatabaseHandles.CacheConnection, adOpenDynamic, adLockOptimistic)
        sSql = ""
        mName = ""
        If rsMisc.RecordCount > 0 Then
            mName = rsMisc.Fields(0).Value
        End If
ErrorHandler:
        Return mName
    End Function
    ''' <summary>
    ''' Has no error handler, so a database error or a Null v1 reaches the caller instead of
    ''' returning 0.
    ''' </summary>
    Public Function MasterTaxCategry2Goods_Service(ByVal Master_Code As Long) As Integer
        Dim sSql As String
        Dim sSql1 As String
        Dim rsMisc As ADODB.Recordset
        Dim mGS As Integer = 0
        sSql1 = "Select v1  from master1 where [code] = " & Master_Code & ""
        rsMisc = New ADODB.Recordset
        rsMisc.CursorLocation = adUseClient
        If rsMisc.State = 1 Then rsMisc.Close()
        rsMisc.Open(sSql1, DatabaseHandles.CacheConnection, adOpenDynamic, adLockOptimistic)
        sSql = ""
        If rsMisc.RecordCount > 0 Then
            mGS = rsMisc.Fields(0).Value
        End If
        Return mGS
    End Function
    ''' <summary>
    ''' Works in the reverse direction of MasterBin2Def_MC_Code: it finds the first master whose v1
    ''' points at the given code and whose b2 flag is -1, and returns 0 if there is none.
    ''' </summary>
    Public Function MasterMC2BinDefCode(ByVal Master_Code As Long) As Long
        Dim mBinDefCode As Long = 0
        Dim sSql As String = ""
        Dim rsMisc As ADODB.Recordset
        rsMisc = New ADODB.Recordset
        rsMisc.CursorLocation = adUseClient

        sSql = "SELECT Code  FROM master1 where v1 = " & Master_Code & " and b2 = -1"
        If rsMisc.State = 1 Then rsMisc.Close()
        rsMisc.Open(sSql, DatabaseHandles.CacheConnection, adOpenDynamic, adLockOptimistic)
        If rsMisc.RecordCount > 0 Then
            mBinDefCode = rsMisc.Fields(0).Value
        End If
        Return mBinDefCode
    End Function
    Public Function MasterBin2Def_MC_Code(ByVal Master_Code As Long) As Long
        Dim mBin2Def As Long = 0
        Dim sSql As String = ""
        Dim rsMisc As ADODB.Recordset
        rsMisc = New ADODB.Recordset
        rsMisc.CursorLocation = adUseClient

        ' Returns the v1 link stored on the given master, or 0 when the code does not exist.
        sSql = "SELECT v1  FROM master1 where Code = " & Master_Code & " "
        If rsMisc.State = 1 Then rsMisc.Close()
        rsMisc.Open(sSql, DatabaseHandles.CacheConnection, adOpenDynamic, adLockOptimistic)
        If rsMisc.RecordCount > 0 Then
            mBin2Def = rsMisc.Fields(0).Value
        End If
        Return mBin2Def
    End Function
    Public Function MasterCode2Alias(ByVal Master_Code As Long) As String
        Dim sSql As String
        Dim sSql1 As String
        Dim rsMisc As ADODB.Recordset
        Dim mAlias As String = ""
        sSql = ""
        sSql1 = "Select Alias  from master1 where [code] = " & Master_Code & ""
        rsMisc = New ADODB.Recordset
        rsMisc.CursorLocation = adUseClient
        If rsMisc.State = 1 Then rsMisc.Close()
        rsMisc.Open(sSql1, DatabaseHandles.CacheConnection, adOpenDynamic, adLockOptimistic)
        If rsMisc.RecordCount > 0 Then
            mAlias = rsMisc.Fields(0).Value
        End If
        Return mAlias
    End Function
    ''' <summary>
    ''' Deci is the caller's fallback and is returned unchanged when the code is missing or B1 is
    ''' not -1; for example, passing 2 for a code without B1 = -1 returns 2.
    ''' </summary>
    Public Function MasterUnit2Decimal(ByVal Master_Code As Long, Deci As Integer) As Integer
        Dim sSql As String
        Dim sSql1 As String
        Dim rsMisc As ADODB.Recordset
        Dim mDeci As Integer = Deci
        sSql = ""
        sSql1 = "Select v1  from master1 where [code] = " & Master_Code & " and B1 = -1"
        rsMisc = New ADODB.Recordset
        rsMisc.CursorLocation = adUseClient
        If rsMisc.State = 1 Then rsMisc.Close()
        rsMisc.Open(sSql1, DatabaseHandles.CacheConnection, adOpenDynamic, adLockOptimistic)
        If rsMisc.RecordCount > 0 Then
            mDeci = rsMisc.Fields(0).Value
        End If
        Return mDeci
    End Function
    Public Function VchCode2SeriesCode(ByVal Master_Code As Long) As Long
        Dim sSql As String
        Dim sSql1 As String
        Dim rsMisc As ADODB.Recordset
        Dim mSeriesCode As Long = 0
        sSql = ""
        ' Despite the parameter name, the value is matched against Tran1.vchcode, so a voucher
        ' code is expected.
        sSql1 = "Select SeriesCode  from Tran1 where [vchcode] = " & Master_Code & ""
        rsMisc = New ADODB.Recordset
        rsMisc.CursorLocation = adUseClient
        If rsMisc.State = 1 Then rsMisc.Close()
        rsMisc.Open(sSql1, DatabaseHandles.CacheConnection, adOpenDynamic, adLockOptimistic)
        If rsMisc.RecordCount > 0 Then
            mSeriesCode = rsMisc.Fields(0).Value
        End If
        Return mSeriesCode
    End Function


    Public Sub MasterCode2Delete(ByVal MasterCode As Long)
        ' For a Long, Nothing equals 0, so code 0 is ignored and nothing is deleted.
        If MasterCode = Nothing Then
            Exit Sub
        End If
        DatabaseHandles.CacheConnection.Execute("delete   from master1 where code = " & MasterCode)
    End Sub
    ''' <summary>
    ''' Removes the series master row and its rows in the six dependent tables keyed by the same
    ''' code. The statements run one at a time, so an error in a later delete does not restore rows
    ''' already removed.
    ''' </summary>
    Public Sub SeriesCodeDelete(ByVal MasterCode As Long)
        If MasterCode = Nothing Then
            Exit Sub
        End If
        DatabaseHandles.CacheConnection.Execute("delete   from Master1 where code = " & MasterCode)
        DatabaseHandles.CacheConnection.Execute("delete   from SeriesConfig where code = " & MasterCode)
        DatabaseHandles.CacheConnection.Execute("delete   from SeriesConfig2 where code = " & MasterCode)
        DatabaseHandles.CacheConnection.Execute("delete   from GridSetting where SeriesCode = " & MasterCode)
        DatabaseHandles.CacheConnection.Execute("delete   from SeriesSideWays where code = " & MasterCode)
        DatabaseHandles.CacheConnection.Execute("delete   from MasterAddFldDesc where MasterCode = " & MasterCode)
        DatabaseHandles.CacheConnection.Execute("delete   from MasterOptional where MasterCode = " & MasterCode)
    End Sub

    ''' <summary>
    ''' Returns the next free master code as the highest code plus one, so a highest code of 57
    ''' gives 58. An empty table makes Max return Null, and the result stays 0.
    ''' </summary>
    Public Function MasterMaxCode() As Long
        Dim rsSeriesCode As ADODB.Recordset
        Dim sSql As String
        Dim mCode As Long = 0
        sSql = "Select Max(Code) from master1 "
        rsSeriesCode = New ADODB.Recordset
        rsSeriesCode.CursorLocation = adUseClient
        If rsSeriesCode.State = 1 Then rsSeriesCode.Close()
        rsSeriesCode.Open(sSql, DatabaseHandles.CacheConnection, adOpenDynamic, adLockOptimistic)
        If rsSeriesCode.RecordCount > 0 Then
            If Not IsDBNull(rsSeriesCode.Fields(0).Value) Then
                mCode = rsSeriesCode.Fields(0).Value + 1
            End If
        End If
        MasterMaxCode = mCode
    End Function
    Public Function ParaMaxCode() As Long
        Dim rsSeriesCode As ADODB.Recordset
        Dim sSql As String
        ' Starts at 1, unlike MasterMaxCode, so an empty PreDefineParameter table yields 1 as the
        ' first code.
        Dim mCode As Long = 1
        sSql = "Select Max(MasterCode) from PreDefineParameter "
        rsSeriesCode = New ADODB.Recordset
        rsSeriesCode.CursorLocation = adUseClient
        If rsSeriesCode.State = 1 Then rsSeriesCode.Close()
        rsSeriesCode.Open(sSql, DatabaseHandles.CacheConnection, adOpenDynamic, adLockOptimistic)
        If rsSeriesCode.RecordCount > 0 Then
            If Not IsDBNull(rsSeriesCode.Fields(0).Value) Then
                mCode = rsSeriesCode.Fields(0).Value + 1
            End If
        End If
        ParaMaxCode = mCode
    End Function
    ''' <summary>
    ''' Finds the master by name and type with B3 set, then turns its v4 code into a name via
    ''' MasterCode2Name. The placeholder text is returned when no row matches or the name comes back
    ''' empty.
    ''' </summary>
    Public Function MasterItmGrpCateory(ByVal MasterName As String, ByVal MasterType As Integer) As String
        Dim rsSeriesCode As ADODB.Recordset
        Dim mCode As String = "<<---None--->>"
        ' Single quotes in the name are doubled, so a name containing an apostrophe stays inside
        ' the SQL string literal.
        Dim sSql As String = "Select v4  from master1 where [Name] = '" & Replace(MasterName, "'", "''") & "' and B3<>0 and Mastertype = " & MasterType
        rsSeriesCode = New ADODB.Recordset
        rsSeriesCode.CursorLocation = adUseClient
        If rsSeriesCode.State = 1 Then rsSeriesCode.Close()
        rsSeriesCode.Open(sSql, DatabaseHandles.CacheConnection, adOpenDynamic, adLockOptimistic)
        If rsSeriesCode.RecordCount > 0 Then
            mCode = MasterCode2Name(CLng(rsSeriesCode.Fields(0).Value))
        End If
        If mCode = "" Then mCode = "<<---None--->>"
        Return mCode
    End Function
    Public Function MasterItmGrpHSNCode(ByVal MasterName As String, ByVal MasterType As Integer) As String
        Dim rsSeriesCode As ADODB.Recordset
        Dim mCode As String = ""
        ' Same name lookup as the category method, but it requires B2 set and returns t1, or an
        ' empty string when nothing matches.
        Dim sSql As String = "Select t1  from master1 where [Name] = '" & Replace(MasterName, "'", "''") & "' and B2<>0  and Mastertype = " & MasterType
        rsSeriesCode = New ADODB.Recordset
        rsSeriesCode.CursorLocation = adUseClient
        If rsSeriesCode.State = 1 Then rsSeriesCode.Close()
        rsSeriesCode.Open(sSql, DatabaseHandles.CacheConnection, adOpenDynamic, adLockOptimistic)
        If rsSeriesCode.RecordCount > 0 Then
            mCode = rsSeriesCode.Fields(0).Value
        End If
        Return mCode
    End Function
    ''' <summary>
    ''' Adds the summed opening balances (v12) of all type-2 masters to the summed v8 of their tran2
    ''' rows. Any nonzero total is reported as a difference, and an exact zero gives an empty
    ''' string.
    ''' </summary>
    Public Function GetTrialBalance() As String
        Dim mERR As String = ""
        Dim rsAct As ADODB.Recordset
        Dim Sql As String
        rsAct = New ADODB.Recordset
        rsAct.CursorLocation = adUseClient
        If rsAct.State = 1 Then rsAct.Close()
        Dim oBalance, dBalance, cBalance As Double
        cBalance = 0
        Sql = "select sum(v12) as opnBal from master1 where mastertype=2"
        rsAct.Open(Sql, DatabaseHandles.CacheConnection, adOpenDynamic, adLockOptimistic)
        If rsAct.RecordCount > 0 Then
            cBalance = rsAct.Fields!opnBal.Value
        End If
        If rsAct.State = 1 Then rsAct.Close()
        oBalance = 0
        dBalance = 0
        ' The subquery limits tran2 rows to the same type-2 masters whose openings were summed
        ' above, so both sums cover the same accounts.
        Sql = "select sum(v8) as DrBal from tran2 where mastercode1 in (select code from master1 where  mastertype=2)"
        rsAct.Open(Sql, DatabaseHandles.CacheConnection, adOpenDynamic, adLockOptimistic)
        If rsAct.RecordCount > 0 Then
            If Not IsDBNull(rsAct.Fields!DrBal.Value) Then
                dBalance = rsAct.Fields!DrBal.Value
            End If
        End If
        ' The sign only picks the branch, and the amount shown is always positive: totals of
        ' -150.5 and 150.5 both report 150.5 formatted to two decimals.
        oBalance = dBalance + cBalance
        If oBalance = 0 Then
            mERR = ""
        ElseIf oBalance < 0 Then
            mERR = "Difference in Trial Balance for " & NumberToWords.FormatAmount(oBalance * (-1), 2)
        Else
            mERR = "Difference in Trial Balance for " & NumberToWords.FormatAmount(oBalance, 2)
        End If
        Return mERR
    End Function


    ''' <summary>
    ''' b44 is converted to Boolean, so any nonzero stored value means deactivated; a missing code
    ''' gives False.
    ''' </summary>
    Public Function IsMasterDeactivate(ByVal Code As Long) As Boolean
        IsMasterDeactivate = False
        Dim sSql As String
        Dim rsMisc As ADODB.Recordset
        sSql = "Select b44  from master1 where code=" & Code & ""
        rsMisc = New ADODB.Recordset
        rsMisc.CursorLocation = adUseClient
        If rsMisc.State = 1 Then rsMisc.Close()
        rsMisc.Open(sSql, DatabaseHandles.CacheConnection, adOpenDynamic, adLockOptimistic)
        If rsMisc.RecordCount > 0 Then
            IsMasterDeactivate = rsMisc.Fields(0).Value
        End If
        rsMisc.Close()
    End Function

    ''' <summary>
    ''' Looks up the due date on the Method = 1 row for this reference. Dated is returned unchanged
    ''' as the fallback when no such row exists.
    ''' </summary>
    Public Function Refcode2DueDate(ByVal Refcode As Long, ByRef Dated As Date) As Date
        Dim sSql As String
        Dim rsMiscEntry As ADODB.Recordset
        Dim mDueDate As Date = Dated
        sSql = "Select DueDate  from vchitemRef where Refcode=" & Refcode & " and Method = 1 "
        rsMiscEntry = New ADODB.Recordset
        rsMiscEntry.CursorLocation = adUseClient
        If rsMiscEntry.State = 1 Then rsMiscEntry.Close()
        rsMiscEntry.Open(sSql, DatabaseHandles.CacheConnection, adOpenDynamic, adLockOptimistic)
        If rsMiscEntry.RecordCount > 0 Then
            mDueDate = rsMiscEntry.Fields(0).Value
        End If
        rsMiscEntry.Close()
        Return mDueDate
    End Function
    ''' <summary>
    ''' Encrypts the text with RC4 using a fixed 128-bit key given in hex, and returns the
    ''' ciphertext as a hex string.
    ''' </summary>
    Public Function EncyptData(ByVal P_Response As String) As String

        Dim crypt As New Chilkat_v9_5_0.ChilkatCrypt2
        Dim encrypted As String
        Dim key As String

        crypt.CryptAlgorithm = "arc4"
        crypt.KeyLength = 128
        crypt.EncodingMode = "hex"


        key = "<ENCRYPTION_KEY_HEX>"
        crypt.SetEncodedKey(key, "hex")

        ' EncryptStringENC applies the EncodingMode set above, which is why the result is hex
        ' text; decrypting it needs the same algorithm, key and encoding.
        encrypted = crypt.EncryptStringENC(P_Response)
        Return encrypted

    End Function

    ''' <summary>
    ''' Returns an empty string when the entry may be saved, or otherwise a message naming the
    ''' freeze date that blocks it.
    ''' </summary>
    Public Function DataFreezig(ByVal Vchtype As Long, ByVal SeriesCode As Long, ByVal Dated As Date) As String
        Dim mERR As String = ""
        Dim bData As Boolean
        Dim rs As ADODB.Recordset
        Dim sSql As String
        If AppGlobals.GeneralSettings.DataFreezing = 0 Then '0 - Not Applicable 1-Freeze 2-Vch Type Base
            mERR = ""
        ElseIf AppGlobals.GeneralSettings.DataFreezing = 1 Then
            ' Mode 1 freezes every voucher type: a voucher dated on or before the freezing date,
            ' including that same day, is rejected.
            If CDate(AppGlobals.GeneralSettings.DataFreezingDate) >= Dated Then
                mERR = "Data has been frozen upto - " & Microsoft.VisualBasic.Format(CDate(AppGlobals.GeneralSettings.DataFreezingDate), "dd-MM-yyyy")
            End If
        ElseIf AppGlobals.GeneralSettings.DataFreezing = 2 Then
            '0 - Not Applicable 1-Freeze 2-Vch Type Base
            bData = False
            mERR = ""


            ' Each voucher type number is paired with its own flag. All the numbers are different,
            ' so at most one test can set bData, and any type not listed stays unfrozen in this
            ' mode.
            If Vchtype = 26 And AppGlobals.GeneralSettings.udtDataFreezDet.Sale_Quotation = True Then bData = True ''[1] 
            If Vchtype = 12 And AppGlobals.GeneralSettings.udtDataFreezDet.Sale_Order = True Then bData = True ''[2] 
            If Vchtype = 11 And AppGlobals.GeneralSettings.udtDataFreezDet.Delivery_Note = True Then bData = True ''[3] 
            If Vchtype = 9 And AppGlobals.GeneralSettings.udtDataFreezDet.Sales = True Then bData = True ''[4] 
            If Vchtype = 3 And AppGlobals.GeneralSettings.udtDataFreezDet.Sale_Return = True Then bData = True ''[5] 
            If Vchtype = 29 And AppGlobals.GeneralSettings.udtDataFreezDet.Gate_Pass_Out = True Then bData = True ''[6] 


            If Vchtype = 27 And AppGlobals.GeneralSettings.udtDataFreezDet.Purchase_Quotation = True Then bData = True ''[7] 
            If Vchtype = 13 And AppGlobals.GeneralSettings.udtDataFreezDet.Purchase_Order = True Then bData = True ''[8] 
            If Vchtype = 4 And AppGlobals.GeneralSettings.udtDataFreezDet.Material_Receipt_Note = True Then bData = True ''[9] 
            If Vchtype = 2 And AppGlobals.GeneralSettings.udtDataFreezDet.Purchase = True Then bData = True ''[10] 
            If Vchtype = 10 And AppGlobals.GeneralSettings.udtDataFreezDet.Purchase_Return = True Then bData = True ''[11] 
            If Vchtype = 28 And AppGlobals.GeneralSettings.udtDataFreezDet.Gate_Pass_In = True Then bData = True ''[12] 


            If Vchtype = 39 And AppGlobals.GeneralSettings.udtDataFreezDet.Job_Work_Transfer = True Then bData = True ''[13] 


            If Vchtype = 14 And AppGlobals.GeneralSettings.udtDataFreezDet.Receipt = True Then bData = True ''[14] 
            If Vchtype = 19 And AppGlobals.GeneralSettings.udtDataFreezDet.Payment = True Then bData = True ''[15] 
            If Vchtype = 16 And AppGlobals.GeneralSettings.udtDataFreezDet.Journal = True Then bData = True ''[16] 
            If Vchtype = 15 And AppGlobals.GeneralSettings.udtDataFreezDet.Contra = True Then bData = True ''[17] 
            If Vchtype = 17 And AppGlobals.GeneralSettings.udtDataFreezDet.Debit_Note = True Then bData = True ''[18] 
            If Vchtype = 18 And AppGlobals.GeneralSettings.udtDataFreezDet.Credit_Note = True Then bData = True ''[19] 


            If Vchtype = 40 And AppGlobals.GeneralSettings.udtDataFreezDet.Internal_Challan_Out = True Then bData = True ''[20] 
            If Vchtype = 41 And AppGlobals.GeneralSettings.udtDataFreezDet.Internal_Challan_In = True Then bData = True ''[21] 

            If Vchtype = 5 And AppGlobals.GeneralSettings.udtDataFreezDet.Stock_Transfer = True Then bData = True ''[22] 
            If Vchtype = 8 And AppGlobals.GeneralSettings.udtDataFreezDet.Stock_Journal = True Then bData = True ''[23] 
            If Vchtype = 6 And AppGlobals.GeneralSettings.udtDataFreezDet.Production = True Then bData = True ''[24] 
            If Vchtype = 7 And AppGlobals.GeneralSettings.udtDataFreezDet.Unassemble = True Then bData = True ''[25] 


            If Vchtype = 31 And AppGlobals.GeneralSettings.udtDataFreezDet.Indent = True Then bData = True ''[26] 
            If Vchtype = 42 And AppGlobals.GeneralSettings.udtDataFreezDet.Job_Card = True Then bData = True ''[27] 
            If Vchtype = 30 And AppGlobals.GeneralSettings.udtDataFreezDet.Work_Order = True Then bData = True ''[28] 
            If Vchtype = 35 And AppGlobals.GeneralSettings.udtDataFreezDet.Packing_List = True Then bData = True ''[29] 

            ' A type flag only enables the check; the actual freeze date comes from
            ' DataFeezeConfig for the same voucher type and series. For example, type 9 with the
            ' Sales flag on, dated a week before a configured TillDate, finds the row and is
            ' rejected, while a date after TillDate passes.
            If bData = True Then
                rs = New ADODB.Recordset
                sSql = "Select Vchtype,SeriesCode,TillDate  from DataFeezeConfig "
                ' TillDate >= Dated means the freeze covers the TillDate itself.
                sSql = sSql & " where Vchtype=" & Vchtype & " and SeriesCode= " & SeriesCode & " and TillDate>=" & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " "
                rs.CursorLocation = adUseClient
                If rs.State = 1 Then rs.Close()
                rs.Open(sSql, DatabaseHandles.CacheConnection, adOpenDynamic, adLockOptimistic)
                If rs.RecordCount > 0 Then
                    ' The message shows the TillDate of the first matching row in day-month-year
                    ' form.
                    mERR = "Data has been frozen upto - " & Microsoft.VisualBasic.Format(CDate(rs.Fields("TillDate").Value), "dd-MM-yyyy")
                End If
                rs.Close()
            End If
        End If
        Return mERR
    End Function
    ''' <summary>
    ''' Returns True when masters of this type are frozen. In mode 1 every type is frozen; in mode 2
    ''' only type 2 or type 6 is, and only when the matching opening-balance flag is on.
    ''' </summary>
    Public Function DataFreezigMaster(ByVal Mastertype As Long) As Boolean
        Dim mERR As Boolean = False
        If AppGlobals.GeneralSettings.DataFreezing = 0 Then '0 - Not Applicable 1-Freeze 2-Vch Type Base
            mERR = False
        ElseIf AppGlobals.GeneralSettings.DataFreezing = 1 Then
            mERR = True
        ElseIf AppGlobals.GeneralSettings.DataFreezing = 2 Then
            '0 - Not Applicable 1-Freeze 2-Vch Type Base
            If Mastertype = 2 Then
                If AppGlobals.GeneralSettings.udtDataFreezDet.Accounts_Opening_Bal = True Then mERR = True
            End If
            If Mastertype = 6 Then
                If AppGlobals.GeneralSettings.udtDataFreezDet.Items_Opening_Bal = True Then mERR = True
            End If
        End If

        Return mERR
    End Function
End Class
