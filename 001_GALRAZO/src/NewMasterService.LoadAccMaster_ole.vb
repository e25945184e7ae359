' Loads one account master record, chosen by its code, into a udtMasterAcc structure. It queries
' in turn Master1, a name lookup on Master1, MasterMiscInfo, MasterMultiAlias, MasterCategory and
' master2 over the shared generic connection, then opens BankRCOpn rows on the shared ADO cache
' recordset. Each query builds an OleDb or SqlClient command to match that connection and drains
' and disposes its reader before the next command runs, so only one reader is open at a time.
' Columns are copied by name as text or through CBool. Any failure stops the load quietly and
' leaves the result partly filled.
Imports System.Data.SqlClient : Imports Excel = Microsoft.Office.Interop.Excel : Imports System.IO : Imports System.Math : Imports VB = Microsoft.VisualBasic

Partial Public Class NewMasterService

    ''' <summary>
    ''' Master_Code selects the record in every query. Because it is a Long, the SQL text built from
    ''' it holds only digits and an optional minus sign.
    ''' </summary>
    Function LoadAccMaster_ole(ByVal Master_Code As Long, ByVal tmppVchcode As Long) As udtMasterAcc
        ' Any error ends the function. The caller gets the structure as filled up to the failing
        ' statement and no error is raised to it.
        Try
        ' One command variable is reused for every query, while each query gets its own reader
        ' variable. Every reader is disposed in its Finally block before the next command is
        ' created.
        Dim tmpCmd As IDbCommand
        Dim tmpRs As IDataReader
        Dim tmprs1 As IDataReader
        Dim tmprs2 As IDataReader
        Dim tmprs3 As IDataReader
        Dim tmprs4 As IDataReader
        Dim tmprs5 As IDataReader
        Dim Cnt As Integer
        Dim Sql As String
        Dim ChkOpn As Integer
        ' Name and AliasName start empty and MasterCode holds the argument. When no Master1 row
        ' matches, the caller still gets the requested code and empty names.
        LoadAccMaster_ole.Name = "" : LoadAccMaster_ole.AliasName = ""
        LoadAccMaster_ole.MasterCode = Master_Code
        ' For Master_Code 205 the text becomes "SELECT * FROM Master1 where Code = 205 ", with the
        ' number inlined as literal text.
        Sql = "SELECT * FROM Master1 where Code = " & Master_Code & " "
        Dim uaa, uab, uac As Integer
        ' The command class must match the provider of the shared connection. Any other connection
        ' type throws, and that error is also caught.
        If (TypeOf DatabaseHandles.GenericConnection Is OleDb.OleDbConnection) Then
            ' The command is bound to the shared connection but does not open it. ExecuteReader
            ' throws if the connection is closed, and the outer Catch absorbs that error.
            tmpCmd = New OleDb.OleDbCommand(Sql, DatabaseHandles.GenericConnection)
        ElseIf (TypeOf DatabaseHandles.GenericConnection Is SqlClient.SqlConnection) Then
            tmpCmd = New SqlClient.SqlCommand(Sql, DatabaseHandles.GenericConnection)
        Else
            ' Reaching this Throw jumps straight to the outer Catch. The caller then receives only
            ' the values set before the first query.
            Throw New InvalidOperationException("Connection is not initialized or of an unknown type.")
        End If
        tmpRs = tmpCmd.ExecuteReader
        Try
            ' If several Master1 rows share the code, each pass overwrites the fields, and the
            ' last row read supplies the result. With zero rows the loop body never runs.
            While tmpRs.Read
                ' MasterCode is reassigned from the stored Code column, replacing the value copied
                ' from the argument.
                LoadAccMaster_ole.Name = tmpRs.Item("Name").ToString : LoadAccMaster_ole.MasterCode = tmpRs.Item("Code").ToString
                LoadAccMaster_ole.AliasName = tmpRs.Item("Alias").ToString : LoadAccMaster_ole.PrintName = tmpRs.Item("PrintName").ToString
                ' The numbered V, T and B columns are generic. The link between each column and
                ' its field exists only in these assignments, so a change to a column must be made
                ' here by name.
                LoadAccMaster_ole.UnderGrp = tmpRs.Item("ParentGrp").ToString : LoadAccMaster_ole.OpnBal = tmpRs.Item("V1").ToString
                LoadAccMaster_ole.CountryName = tmpRs.Item("V2").ToString : LoadAccMaster_ole.CreditDayPur = tmpRs.Item("V3").ToString
                LoadAccMaster_ole.CreditDaySale = tmpRs.Item("V4").ToString : LoadAccMaster_ole.DefaultSaleType = tmpRs.Item("V5").ToString
                LoadAccMaster_ole.OpnBalDRCR = tmpRs.Item("V6").ToString : LoadAccMaster_ole.PrvBal = tmpRs.Item("V7").ToString
                LoadAccMaster_ole.PrvBalDRCR = tmpRs.Item("V8").ToString : LoadAccMaster_ole.DefaultPurcType = tmpRs.Item("V9").ToString
                LoadAccMaster_ole.StateName = tmpRs.Item("V10").ToString : LoadAccMaster_ole.TypeDealer = tmpRs.Item("V11").ToString
                LoadAccMaster_ole.StateNameAlt = tmpRs.Item("V14").ToString : LoadAccMaster_ole.CountryNameAlt = tmpRs.Item("V15").ToString
                LoadAccMaster_ole.MultiOpDefCurr = tmpRs.Item("v16").ToString
                LoadAccMaster_ole.MultiDefCurr = tmpRs.Item("v17").ToString : LoadAccMaster_ole.City = tmpRs.Item("v18").ToString
                ' StateName and CountryName were already set from V10 and V2 above. Reading V19
                ' and V20 here replaces them, so the caller receives the V19 and V20 values.
                LoadAccMaster_ole.StateName = tmpRs.Item("v19").ToString : LoadAccMaster_ole.CountryName = tmpRs.Item("v20").ToString
                ' StateNameAlt was filled from V14 above. It is replaced here by v22, just as
                ' CountryNameAlt from V15 is replaced by v23 on the next line.
                LoadAccMaster_ole.CityAlt = tmpRs.Item("v21").ToString : LoadAccMaster_ole.StateNameAlt = tmpRs.Item("v22").ToString
                LoadAccMaster_ole.CountryNameAlt = tmpRs.Item("v23").ToString : LoadAccMaster_ole.MaxCrLmt = tmpRs.Item("V24").ToString
                LoadAccMaster_ole.TaxType = tmpRs.Item("V25").ToString : LoadAccMaster_ole.AnnualDepRate = tmpRs.Item("V26").ToString
                LoadAccMaster_ole.HalfDepRate = tmpRs.Item("V27").ToString : LoadAccMaster_ole.BalanceCompAct = tmpRs.Item("V28").ToString
                LoadAccMaster_ole.ITCEligibilty = tmpRs.Item("V29").ToString
                LoadAccMaster_ole.GSTCate = tmpRs.Item("V30").ToString : LoadAccMaster_ole.Mode = tmpRs.Item("V33").ToString
                LoadAccMaster_ole.AccCategory1 = tmpRs.Item("V34").ToString : LoadAccMaster_ole.AccCategory2 = tmpRs.Item("V35").ToString
                LoadAccMaster_ole.PartyPayee = tmpRs.Item("V36").ToString : LoadAccMaster_ole.BankName = tmpRs.Item("V37").ToString
                ' Salesman names, modes and commissions for three slots come from V38 to V46 and
                ' go into the nested udtSalemanDetails. The matching Specify flags come later from
                ' B14 to B16.
                LoadAccMaster_ole.udtSalemanDetails.SalesmanName1 = tmpRs.Item("V38").ToString
                LoadAccMaster_ole.udtSalemanDetails.Mode1 = tmpRs.Item("V39").ToString : LoadAccMaster_ole.udtSalemanDetails.Commission1 = tmpRs.Item("V40").ToString
                LoadAccMaster_ole.udtSalemanDetails.SalesmanName2 = tmpRs.Item("V41").ToString : LoadAccMaster_ole.udtSalemanDetails.Mode2 = tmpRs.Item("V42").ToString
                LoadAccMaster_ole.udtSalemanDetails.Commission2 = tmpRs.Item("V43").ToString : LoadAccMaster_ole.udtSalemanDetails.SalesmanName3 = tmpRs.Item("V44").ToString
                LoadAccMaster_ole.udtSalemanDetails.Mode3 = tmpRs.Item("V45").ToString : LoadAccMaster_ole.udtSalemanDetails.Commission3 = tmpRs.Item("V46").ToString
                LoadAccMaster_ole.Contact = tmpRs.Item("V50").ToString : LoadAccMaster_ole.ChequeFormatName = tmpRs.Item("V51").ToString
                LoadAccMaster_ole.TagSalesPList = tmpRs.Item("V52").ToString : LoadAccMaster_ole.TagPurPList = tmpRs.Item("V53").ToString
                LoadAccMaster_ole.AutoAliasSrNo = tmpRs.Item("V59").ToString
                LoadAccMaster_ole.Parameter_SalePrice = tmpRs.Item("V60").ToString : LoadAccMaster_ole.Batch_SalePrice = tmpRs.Item("V61").ToString
                LoadAccMaster_ole.ItemSRNo_SalePrice = tmpRs.Item("V62").ToString : LoadAccMaster_ole.MRP_SalePrice = tmpRs.Item("V63").ToString
                LoadAccMaster_ole.TDSTCSAccount = tmpRs.Item("V64").ToString
                LoadAccMaster_ole.Bundle_SalePrice = tmpRs.Item("V65").ToString
                ' The T-numbered columns supply the text details. Numbers that do not appear here,
                ' such as T20, T23 and T36, are not read.
                LoadAccMaster_ole.AadhaarNo = tmpRs.Item("T1").ToString
                LoadAccMaster_ole.Add1 = tmpRs.Item("T2").ToString
                LoadAccMaster_ole.Add2 = tmpRs.Item("T3").ToString
                LoadAccMaster_ole.Add3 = tmpRs.Item("T4").ToString
                LoadAccMaster_ole.Add4 = tmpRs.Item("T5").ToString
                LoadAccMaster_ole.ContactPerson = tmpRs.Item("T6").ToString
                LoadAccMaster_ole.CSTNo = tmpRs.Item("T7").ToString
                LoadAccMaster_ole.EMAil = tmpRs.Item("T8").ToString
                LoadAccMaster_ole.Fax = tmpRs.Item("T9").ToString
                LoadAccMaster_ole.GSTIN = tmpRs.Item("T10").ToString
                LoadAccMaster_ole.IECode = tmpRs.Item("T11").ToString
                LoadAccMaster_ole.ITPan = tmpRs.Item("T12").ToString
                LoadAccMaster_ole.Station = tmpRs.Item("T13").ToString
                LoadAccMaster_ole.TelNo = tmpRs.Item("T14").ToString
                LoadAccMaster_ole.TIN = tmpRs.Item("T15").ToString
                LoadAccMaster_ole.Transport = tmpRs.Item("T16").ToString
                LoadAccMaster_ole.Ward = tmpRs.Item("T17").ToString
                LoadAccMaster_ole.MobileNo = tmpRs.Item("T18").ToString
                LoadAccMaster_ole.MobileNoAlt = tmpRs.Item("T19").ToString
                LoadAccMaster_ole.Website = tmpRs.Item("T21").ToString
                LoadAccMaster_ole.LSTNo = tmpRs.Item("T22").ToString

                LoadAccMaster_ole.AddAlt1 = tmpRs.Item("T24").ToString
                LoadAccMaster_ole.AddAlt2 = tmpRs.Item("T25").ToString
                LoadAccMaster_ole.AddAlt3 = tmpRs.Item("T26").ToString
                LoadAccMaster_ole.AddAlt4 = tmpRs.Item("T27").ToString
                LoadAccMaster_ole.TelNoAlt = tmpRs.Item("T28").ToString
                LoadAccMaster_ole.ContactPersonAlt = tmpRs.Item("T29").ToString
                LoadAccMaster_ole.EMAilAlt = tmpRs.Item("T30").ToString
                LoadAccMaster_ole.SkypeAlt = tmpRs.Item("T31").ToString
                LoadAccMaster_ole.WebsiteAlt = tmpRs.Item("T32").ToString

                LoadAccMaster_ole.DrugLic1 = tmpRs.Item("T33").ToString
                LoadAccMaster_ole.DrugLic2 = tmpRs.Item("T34").ToString


                LoadAccMaster_ole.ChequeName = tmpRs.Item("T35").ToString
                LoadAccMaster_ole.BankAccNo = tmpRs.Item("T37").ToString
                LoadAccMaster_ole.BranchName = tmpRs.Item("T38").ToString
                LoadAccMaster_ole.IFSCCode = tmpRs.Item("T39").ToString
                LoadAccMaster_ole.Notes1 = tmpRs.Item("T40").ToString
                LoadAccMaster_ole.Notes2 = tmpRs.Item("T41").ToString
                LoadAccMaster_ole.Notes3 = tmpRs.Item("T42").ToString
                LoadAccMaster_ole.Notes4 = tmpRs.Item("T43").ToString
                LoadAccMaster_ole.Notes5 = tmpRs.Item("T44").ToString
                LoadAccMaster_ole.Notes6 = tmpRs.Item("T45").ToString
                LoadAccMaster_ole.Notes7 = tmpRs.Item("T46").ToString
                LoadAccMaster_ole.Notes8 = tmpRs.Item("T47").ToString
                LoadAccMaster_ole.Notes9 = tmpRs.Item("T48").ToString

                LoadAccMaster_ole.Notes10 = tmpRs.Item("T49").ToString
                LoadAccMaster_ole.HSNCode = tmpRs.Item("T50").ToString
                LoadAccMaster_ole.OptFld1 = tmpRs.Item("T51").ToString
                LoadAccMaster_ole.OptFld2 = tmpRs.Item("T52").ToString
                LoadAccMaster_ole.OptFld3 = tmpRs.Item("T53").ToString
                LoadAccMaster_ole.OptFld4 = tmpRs.Item("T54").ToString
                LoadAccMaster_ole.OptFld5 = tmpRs.Item("T55").ToString
                LoadAccMaster_ole.OptFld6 = tmpRs.Item("T56").ToString
                LoadAccMaster_ole.OptFld7 = tmpRs.Item("T57").ToString
                LoadAccMaster_ole.OptFld8 = tmpRs.Item("T58").ToString
                LoadAccMaster_ole.OptFld9 = tmpRs.Item("T59").ToString

                LoadAccMaster_ole.OptFld10 = tmpRs.Item("T60").ToString
                LoadAccMaster_ole.OptFld11 = tmpRs.Item("T61").ToString : LoadAccMaster_ole.OptFld12 = tmpRs.Item("T62").ToString
                LoadAccMaster_ole.OptFld13 = tmpRs.Item("T63").ToString : LoadAccMaster_ole.OptFld14 = tmpRs.Item("T64").ToString : LoadAccMaster_ole.OptFld15 = tmpRs.Item("T65").ToString : LoadAccMaster_ole.OptFld16 = tmpRs.Item("T66").ToString : LoadAccMaster_ole.OptFld17 = tmpRs.Item("T67").ToString : LoadAccMaster_ole.OptFld18 = tmpRs.Item("T68").ToString : LoadAccMaster_ole.OptFld19 = tmpRs.Item("T69").ToString : LoadAccMaster_ole.OptFld20 = tmpRs.Item("T70").ToString
                LoadAccMaster_ole.PinCode = tmpRs.Item("T71").ToString : LoadAccMaster_ole.Distance = tmpRs.Item("T72").ToString
                LoadAccMaster_ole.DateofBirth = tmpRs.Item("T90").ToString : LoadAccMaster_ole.DateOfAnniversary = tmpRs.Item("T91").ToString
                LoadAccMaster_ole.ReverseCharge = tmpRs.Item("T92").ToString
                '---- B Type fields -----
                LoadAccMaster_ole.BillByBill = CBool(tmpRs.Item("B1").ToString) : LoadAccMaster_ole.FreezePurType = CBool(tmpRs.Item("B2").ToString)
                ' CBool accepts text such as "True" or "False", and numeric text where "0" gives
                ' False and other numbers give True. A NULL column turns into an empty string
                ' through ToString, and CBool rejects it with an InvalidCastException. That error
                ' ends the whole load at that point.
                LoadAccMaster_ole.FreezeSaleType = CBool(tmpRs.Item("B3").ToString)
                LoadAccMaster_ole.SpcDefPurType = CBool(tmpRs.Item("B4").ToString) : LoadAccMaster_ole.SpcDefSaleType = CBool(tmpRs.Item("B5").ToString)
                LoadAccMaster_ole.MultiCurrency = CBool(tmpRs.Item("b6").ToString) : LoadAccMaster_ole.GSTApplicaple = CBool(tmpRs.Item("B7").ToString)
                ' ReverseCharge was set from T92 earlier in the loop. Assigning B8 here replaces
                ' it, so the B8 value is the one returned.
                LoadAccMaster_ole.ReverseCharge = tmpRs.Item("B8").ToString
                LoadAccMaster_ole.TDSApplicable = CBool(tmpRs.Item("B9").ToString)
                LoadAccMaster_ole.TCSApplicable = CBool(tmpRs.Item("B10").ToString)
                LoadAccMaster_ole.MaintainCr = CBool(tmpRs.Item("B11").ToString)
                LoadAccMaster_ole.SpcDateofBirth = CBool(tmpRs.Item("B12").ToString)
                LoadAccMaster_ole.SpcDateOfAnniversry = CBool(tmpRs.Item("B13").ToString)
                ' These three flags share the nested salesman structure with the names and
                ' commissions read from V38 to V46.
                LoadAccMaster_ole.udtSalemanDetails.SpecifySalesman1 = CBool(tmpRs.Item("B14").ToString)
                LoadAccMaster_ole.udtSalemanDetails.SpecifySalesman2 = CBool(tmpRs.Item("B15").ToString)
                LoadAccMaster_ole.udtSalemanDetails.SpecifySalesman3 = CBool(tmpRs.Item("B16").ToString)
                LoadAccMaster_ole.SpcSalesman = CBool(tmpRs.Item("B17").ToString)
                LoadAccMaster_ole.SpcContact = CBool(tmpRs.Item("B18").ToString)
                LoadAccMaster_ole.AllocateItemCost = CBool(tmpRs.Item("B20").ToString)
            End While
        Finally
            ' The Finally block disposes the reader even when a column read throws. An open reader
            ' left on the shared connection would block the next command, because SqlClient allows
            ' one open reader per connection unless multiple active result sets are enabled.
            If Not tmpRs Is Nothing Then
                tmpRs.Dispose()
            End If
        End Try
        ' Each correlated subquery finds the Master1 row whose Code equals this row's v19, v5 or
        ' v9 and returns that row's Name, turning stored codes into display names. If v5 holds 12,
        ' DefaultSaleTypeName is the Name of the row with Code 12. With no such row the subquery
        ' yields NULL.
        Sql = "SELECT (select name from Master1 as M where M.code= master1.v19) as StateNameString,(select name from Master1 as M where M.code= master1.v5) as DefaultSaleTypeName,(select name from Master1 as M where M.code= master1.v9) as DefaultPurcTypeName " & _
              " FROM Master1 where Code = " & Master_Code & " "
        If (TypeOf DatabaseHandles.GenericConnection Is OleDb.OleDbConnection) Then
            tmpCmd = New OleDb.OleDbCommand(Sql, DatabaseHandles.GenericConnection)
        ElseIf (TypeOf DatabaseHandles.GenericConnection Is SqlClient.SqlConnection) Then
            tmpCmd = New SqlClient.SqlCommand(Sql, DatabaseHandles.GenericConnection)
        Else
            Throw New InvalidOperationException("Connection is not initialized or of an unknown type.")
        End If
        tmprs1 = tmpCmd.ExecuteReader
        Try
            While tmprs1.Read
                ' A NULL lookup result arrives here as an empty string, because DBNull converts to
                ' "" through ToString.
                LoadAccMaster_ole.StateNameString = tmprs1.Item("StateNameString").ToString
                If IsDBNull(tmprs1.Item("DefaultSaleTypeName").ToString) = False Then LoadAccMaster_ole.DefaultSaleTypeName = tmprs1.Item("DefaultSaleTypeName").ToString
                If IsDBNull(tmprs1.Item("DefaultPurcTypeName").ToString) = False Then LoadAccMaster_ole.DefaultPurcTypeName = tmprs1.Item("DefaultPurcTypeName").ToString

            End While
        Finally
            If Not tmprs1 Is Nothing Then
                tmprs1.Dispose()
            End If
        End Try
        ' MasterMiscInfo is matched on Code like Master1. Only Date1 and Date2 are copied, as
        ' text, and the last row read wins.
        Sql = "SELECT *  FROM MasterMiscInfo where Code = " & Master_Code & " "
        If (TypeOf DatabaseHandles.GenericConnection Is OleDb.OleDbConnection) Then
            tmpCmd = New OleDb.OleDbCommand(Sql, DatabaseHandles.GenericConnection)
        ElseIf (TypeOf DatabaseHandles.GenericConnection Is SqlClient.SqlConnection) Then
            tmpCmd = New SqlClient.SqlCommand(Sql, DatabaseHandles.GenericConnection)
        Else
            Throw New InvalidOperationException("Connection is not initialized or of an unknown type.")
        End If
        tmprs2 = tmpCmd.ExecuteReader
        Try
            While tmprs2.Read
                ' Because these fields go through ToString, their text form depends on the column
                ' type the provider returns.
                LoadAccMaster_ole.DrugExpiryDate1 = tmprs2.Item("Date1").ToString
                LoadAccMaster_ole.DrugExpiryDate2 = tmprs2.Item("Date2").ToString
            End While
        Finally
            If Not tmprs2 Is Nothing Then
                tmprs2.Dispose()
            End If
        End Try
        ' Alias rows are matched on MasterCode rather than Code. Each row adds one entry to the
        ' contact details array.
        Sql = "SELECT *  FROM MasterMultiAlias where MasterCode = " & Master_Code & " "

        Cnt = 0
        ' ReDim with bound 100 creates 101 slots, indexes 0 to 100, and discards any earlier
        ' contents. A 102nd row raises IndexOutOfRangeException, which ends the load through the
        ' outer Catch. Slots after the last row read keep default values.
        ReDim LoadAccMaster_ole.udtMasterMultiContactDetails(100)
        If (TypeOf DatabaseHandles.GenericConnection Is OleDb.OleDbConnection) Then
            tmpCmd = New OleDb.OleDbCommand(Sql, DatabaseHandles.GenericConnection)
        ElseIf (TypeOf DatabaseHandles.GenericConnection Is SqlClient.SqlConnection) Then
            tmpCmd = New SqlClient.SqlCommand(Sql, DatabaseHandles.GenericConnection)
        Else
            Throw New InvalidOperationException("Connection is not initialized or of an unknown type.")
        End If
        tmprs3 = tmpCmd.ExecuteReader
        Try
            While tmprs3.Read
                ' Cnt is the next free slot. Three alias rows fill indexes 0, 1 and 2 and leave
                ' Cnt at 3.
                LoadAccMaster_ole.udtMasterMultiContactDetails(Cnt).SrNo = tmprs3.Item("v1").ToString
                LoadAccMaster_ole.udtMasterMultiContactDetails(Cnt).ContactName = tmprs3.Item("v2").ToString
                Cnt = Cnt + 1
            End While
        Finally
            If Not tmprs3 Is Nothing Then
                tmprs3.Dispose()
            End If
        End Try
        ' OpnInfo gets indexes 0 to 100, and OpnInfohh gets 101 by 101 entries. Both replace any
        ' earlier arrays in the structure.
        ReDim LoadAccMaster_ole.OpnInfo(100)
        ReDim LoadAccMaster_ole.OpnInfohh(100, 100)
        ' Ordering by SNo makes the array order follow SNo rather than storage order. Rows with
        ' SNo 3, 1 and 2 land at indexes 2, 0 and 1.
        Sql = "SELECT *  FROM MasterCategory where MasterCode = " & Master_Code & " order by SNo"
        ' Cnt is reset so that categories start at index 0 of their own array, independent of the
        ' alias count above.
        Cnt = 0
        ' The category array also has 101 slots. More rows than that end the load in the same way
        ' as the alias array.
        ReDim LoadAccMaster_ole.udtMasterCategoryDetail(100)
        If (TypeOf DatabaseHandles.GenericConnection Is OleDb.OleDbConnection) Then
            tmpCmd = New OleDb.OleDbCommand(Sql, DatabaseHandles.GenericConnection)
        ElseIf (TypeOf DatabaseHandles.GenericConnection Is SqlClient.SqlConnection) Then
            tmpCmd = New SqlClient.SqlCommand(Sql, DatabaseHandles.GenericConnection)
        Else
            Throw New InvalidOperationException("Connection is not initialized or of an unknown type.")
        End If
        tmprs4 = tmpCmd.ExecuteReader
        Try
            While tmprs4.Read
                LoadAccMaster_ole.udtMasterCategoryDetail(Cnt).SrNo = tmprs4.Item("SNo").ToString
                LoadAccMaster_ole.udtMasterCategoryDetail(Cnt).CateCode = tmprs4.Item("CateCode").ToString

                Cnt = Cnt + 1
            End While
        Finally
            If Not tmprs4 Is Nothing Then
                tmprs4.Dispose()
            End If
        End Try
        ' master2 holds more settings for the same Code. As with the other single-record queries,
        ' the last row read supplies the values.
        Sql = "select * from master2  where code= " & Master_Code & " "
        If (TypeOf DatabaseHandles.GenericConnection Is OleDb.OleDbConnection) Then
            tmpCmd = New OleDb.OleDbCommand(Sql, DatabaseHandles.GenericConnection)
        ElseIf (TypeOf DatabaseHandles.GenericConnection Is SqlClient.SqlConnection) Then
            tmpCmd = New SqlClient.SqlCommand(Sql, DatabaseHandles.GenericConnection)
        Else
            Throw New InvalidOperationException("Connection is not initialized or of an unknown type.")
        End If
        tmprs5 = tmpCmd.ExecuteReader
        Try
            While tmprs5.Read
                If IsDBNull(tmprs5.Item("v9").ToString) = False Then LoadAccMaster_ole.TagItemCategory = tmprs5.Item("v9").ToString
                ' B1 and B2 are assigned here from their text form without CBool, unlike the B
                ' columns of Master1.
                If IsDBNull(tmprs5.Item("B1").ToString) = False Then LoadAccMaster_ole.EnableTagItemCategory = tmprs5.Item("B1").ToString
                If IsDBNull(tmprs5.Item("B2").ToString) = False Then LoadAccMaster_ole.TDSTCSApplicable = tmprs5.Item("B2").ToString
                If IsDBNull(tmprs5.Item("v10").ToString) = False Then LoadAccMaster_ole.TDS194Q = tmprs5.Item("v10").ToString
                If IsDBNull(tmprs5.Item("v11").ToString) = False Then LoadAccMaster_ole.TCS206C = tmprs5.Item("v11").ToString
            End While
        Finally
            ' The reader is disposed before the ADO part below runs. The ADO part uses a separate
            ' cache connection rather than the generic one.
            If Not tmprs5 Is Nothing Then
                tmprs5.Dispose()
            End If
        End Try

        ' State 1 means the recordset is open. Opening an ADO Recordset that is already open
        ' raises an error, so it is closed first.
        ChkOpn = 0 : Sql = "SELECT *  FROM BankRCOpn where  MasterCode1 = " & Master_Code & " and type = 0 "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        ' The recordset is shared through DatabaseHandles. Opening it here replaces whatever query
        ' another caller left on it.
        DatabaseHandles.CacheRecordset.Open(Sql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic, -1)

        ' The same close-then-open order is repeated for the type 1 rows. This closes the type 0
        ' result opened just above.
        Cnt = 0 : Sql = "SELECT *  FROM BankRCOpn where  MasterCode1 = " & Master_Code & " and type = 1 " : If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        ' When the method returns normally, the shared CacheRecordset stays open on the type 1
        ' BankRCOpn rows. The next call of this method closes it again before reopening.
        DatabaseHandles.CacheRecordset.Open(Sql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic, -1) : Cnt = 0
        Catch
        End Try
    End Function

End Class
