' Loads one account master record from the database into a udtMasterAcc structure, running a fixed
' sequence of ADODB queries on DatabaseHandles.Connection2. Every query goes through the single
' Recordset rs, which is closed if open and then reopened with new SQL, so each block must finish
' reading before the next Open replaces its rows. Master1 supplies most members. Later queries
' resolve names for codes held in Master1, then read dates, alias/contact rows, category rows and
' Master2 flags into the same structure. Any exception stops loading where it occurs, and the
' structure filled so far is still returned.
Option Strict Off
Option Explicit On

Imports ADODB
Partial Public Class NewMasterService
    ''' <summary>
    ''' Master_Code is concatenated into every query's WHERE clause, while tmppVchcode is used only
    ''' in the MasterOpening query. The result is built in a local copy and returned after the Try
    ''' block, so the caller receives a structure even when no Master1 row matches the code.
    ''' </summary>
    Public Function LoadAccMaster(ByVal Master_Code As Long, ByVal tmppVchcode As Long) As udtMasterAcc
        Dim rs As Recordset
        Dim rs1 As Recordset
        Dim rs2 As Recordset
        Dim qrystr As String
        Dim i As Integer, j As Integer
        Dim udtTempMasterDetail As New udtMasterAcc
        Dim RCounter As Integer
        Dim RCounter1 As Integer
        Dim RCounter2 As Integer

        Try
            ' These defaults are what the caller sees when Master1 has no row for the code: empty
            ' Name and AliasName, and MasterCode echoing the requested code.
            udtTempMasterDetail.Name = ""
            udtTempMasterDetail.AliasName = ""
            udtTempMasterDetail.MasterCode = Master_Code
            rs = New Recordset
            ' A client-side cursor makes ADO materialise the rows locally and use a static cursor
            ' whatever cursor type each Open requests. The setting stays on rs for every later
            ' Open in this method.
            rs.CursorLocation = CursorLocationEnum.adUseClient
            ' State 1 is adStateOpen. The same close-if-open guard comes before every reuse of rs
            ' below, because Open on an already open Recordset raises an error.
            If rs.State = 1 Then rs.Close()
            ' The final -1 leaves the command type unspecified, so ADO works out that the text is
            ' SQL. The code is a Long, so the concatenated SQL holds only digits there.
            rs.Open("SELECT * FROM Master1 where Code = " & Master_Code & " ", DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic, -1)
            ' Each pass overwrites every member, so if several rows shared the code, the last row
            ' read would win. Under Option Strict Off, each Field.Value is converted to the
            ' member's type at run time. A DBNull in a column whose member cannot hold it raises
            ' an exception that ends loading here.
            While Not rs.EOF
                udtTempMasterDetail.Name = rs.Fields("Name").Value
                udtTempMasterDetail.MasterCode = rs.Fields("Code").Value
                udtTempMasterDetail.AliasName = rs.Fields("Alias").Value
                udtTempMasterDetail.PrintName = rs.Fields("PrintName").Value
                udtTempMasterDetail.UnderGrp = rs.Fields("ParentGrp").Value
                udtTempMasterDetail.OpnBal = rs.Fields("V1").Value
                udtTempMasterDetail.CountryName = rs.Fields("V2").Value
                udtTempMasterDetail.CreditDayPur = rs.Fields("V3").Value
                udtTempMasterDetail.CreditDaySale = rs.Fields("V4").Value
                udtTempMasterDetail.DefaultSaleType = rs.Fields("V5").Value
                udtTempMasterDetail.OpnBalDRCR = rs.Fields("V6").Value
                udtTempMasterDetail.PrvBal = rs.Fields("V7").Value
                udtTempMasterDetail.PrvBalDRCR = rs.Fields("V8").Value
                udtTempMasterDetail.DefaultPurcType = rs.Fields("V9").Value
                ' StateName, CountryName, StateNameAlt and CountryNameAlt are assigned again from
                ' v19 to v23 further down the loop. After a full pass, those later columns hold
                ' the final values.
                udtTempMasterDetail.StateName = rs.Fields("V10").Value
                udtTempMasterDetail.TypeDealer = rs.Fields("V11").Value
                udtTempMasterDetail.StateNameAlt = rs.Fields("V14").Value
                udtTempMasterDetail.CountryNameAlt = rs.Fields("V15").Value
                ' ADO matches field names without regard to case, so "v16" and "V16" find the same
                ' column.
                udtTempMasterDetail.MultiOpDefCurr = rs.Fields("v16").Value
                udtTempMasterDetail.MultiDefCurr = rs.Fields("v17").Value
                udtTempMasterDetail.City = rs.Fields("v18").Value
                udtTempMasterDetail.StateName = rs.Fields("v19").Value
                udtTempMasterDetail.CountryName = rs.Fields("v20").Value
                udtTempMasterDetail.CityAlt = rs.Fields("v21").Value
                udtTempMasterDetail.StateNameAlt = rs.Fields("v22").Value
                udtTempMasterDetail.CountryNameAlt = rs.Fields("v23").Value
                udtTempMasterDetail.MaxCrLmt = rs.Fields("V24").Value
                udtTempMasterDetail.TaxType = rs.Fields("V25").Value
                udtTempMasterDetail.AnnualDepRate = rs.Fields("V26").Value
                udtTempMasterDetail.HalfDepRate = rs.Fields("V27").Value
                udtTempMasterDetail.BalanceCompAct = rs.Fields("V28").Value
                udtTempMasterDetail.ITCEligibilty = rs.Fields("V29").Value
                udtTempMasterDetail.GSTCate = rs.Fields("V30").Value
                udtTempMasterDetail.Mode = rs.Fields("V33").Value
                udtTempMasterDetail.AccCategory1 = rs.Fields("V34").Value
                udtTempMasterDetail.AccCategory2 = rs.Fields("V35").Value
                udtTempMasterDetail.PartyPayee = rs.Fields("V36").Value
                udtTempMasterDetail.BankName = rs.Fields("V37").Value
                ' The three salesman slots come from consecutive columns in groups of name, mode
                ' and commission: V38–V40, V41–V43 and V44–V46. Their on/off flags are B14–B16
                ' further down.
                udtTempMasterDetail.udtSalemanDetails.SalesmanName1 = rs.Fields("V38").Value
                udtTempMasterDetail.udtSalemanDetails.Mode1 = rs.Fields("V39").Value
                udtTempMasterDetail.udtSalemanDetails.Commission1 = rs.Fields("V40").Value
                udtTempMasterDetail.udtSalemanDetails.SalesmanName2 = rs.Fields("V41").Value
                udtTempMasterDetail.udtSalemanDetails.Mode2 = rs.Fields("V42").Value
                udtTempMasterDetail.udtSalemanDetails.Commission2 = rs.Fields("V43").Value
                udtTempMasterDetail.udtSalemanDetails.SalesmanName3 = rs.Fields("V44").Value
                udtTempMasterDetail.udtSalemanDetails.Mode3 = rs.Fields("V45").Value
                udtTempMasterDetail.udtSalemanDetails.Commission3 = rs.Fields("V46").Value
                udtTempMasterDetail.Contact = rs.Fields("V50").Value
                udtTempMasterDetail.ChequeFormatName = rs.Fields("V51").Value
                udtTempMasterDetail.TagSalesPList = rs.Fields("V52").Value
                udtTempMasterDetail.TagPurPList = rs.Fields("V53").Value
                udtTempMasterDetail.AutoAliasSrNo = rs.Fields("V59").Value
                udtTempMasterDetail.Parameter_SalePrice = rs.Fields("V60").Value
                udtTempMasterDetail.Batch_SalePrice = rs.Fields("V61").Value
                udtTempMasterDetail.ItemSRNo_SalePrice = rs.Fields("V62").Value
                udtTempMasterDetail.MRP_SalePrice = rs.Fields("V63").Value
                udtTempMasterDetail.TDSTCSAccount = rs.Fields("V64").Value
                udtTempMasterDetail.Bundle_SalePrice = rs.Fields("V65").Value
                udtTempMasterDetail.AadhaarNo = rs.Fields("T1").Value
                udtTempMasterDetail.Add1 = rs.Fields("T2").Value
                udtTempMasterDetail.Add2 = rs.Fields("T3").Value
                udtTempMasterDetail.Add3 = rs.Fields("T4").Value
                udtTempMasterDetail.Add4 = rs.Fields("T5").Value
                udtTempMasterDetail.ContactPerson = rs.Fields("T6").Value
                udtTempMasterDetail.CSTNo = rs.Fields("T7").Value
                udtTempMasterDetail.EMAil = rs.Fields("T8").Value
                udtTempMasterDetail.Fax = rs.Fields("T9").Value
                udtTempMasterDetail.GSTIN = rs.Fields("T10").Value
                udtTempMasterDetail.IECode = rs.Fields("T11").Value
                udtTempMasterDetail.ITPan = rs.Fields("T12").Value
                udtTempMasterDetail.Station = rs.Fields("T13").Value
                udtTempMasterDetail.TelNo = rs.Fields("T14").Value
                udtTempMasterDetail.TIN = rs.Fields("T15").Value
                udtTempMasterDetail.Transport = rs.Fields("T16").Value
                udtTempMasterDetail.Ward = rs.Fields("T17").Value
                udtTempMasterDetail.MobileNo = rs.Fields("T18").Value
                udtTempMasterDetail.MobileNoAlt = rs.Fields("T19").Value
                udtTempMasterDetail.Website = rs.Fields("T21").Value
                udtTempMasterDetail.LSTNo = rs.Fields("T22").Value
                udtTempMasterDetail.AddAlt1 = rs.Fields("T24").Value
                udtTempMasterDetail.AddAlt2 = rs.Fields("T25").Value
                udtTempMasterDetail.AddAlt3 = rs.Fields("T26").Value
                udtTempMasterDetail.AddAlt4 = rs.Fields("T27").Value
                udtTempMasterDetail.TelNoAlt = rs.Fields("T28").Value
                udtTempMasterDetail.ContactPersonAlt = rs.Fields("T29").Value
                udtTempMasterDetail.EMAilAlt = rs.Fields("T30").Value
                udtTempMasterDetail.SkypeAlt = rs.Fields("T31").Value
                udtTempMasterDetail.WebsiteAlt = rs.Fields("T32").Value
                udtTempMasterDetail.DrugLic1 = rs.Fields("T33").Value
                udtTempMasterDetail.DrugLic2 = rs.Fields("T34").Value
                udtTempMasterDetail.ChequeName = rs.Fields("T35").Value
                udtTempMasterDetail.BankAccNo = rs.Fields("T37").Value
                udtTempMasterDetail.BranchName = rs.Fields("T38").Value
                udtTempMasterDetail.IFSCCode = rs.Fields("T39").Value
                udtTempMasterDetail.Notes1 = rs.Fields("T40").Value
                udtTempMasterDetail.Notes2 = rs.Fields("T41").Value
                udtTempMasterDetail.Notes3 = rs.Fields("T42").Value
                udtTempMasterDetail.Notes4 = rs.Fields("T43").Value
                udtTempMasterDetail.Notes5 = rs.Fields("T44").Value
                udtTempMasterDetail.Notes6 = rs.Fields("T45").Value
                udtTempMasterDetail.Notes7 = rs.Fields("T46").Value
                udtTempMasterDetail.Notes8 = rs.Fields("T47").Value
                udtTempMasterDetail.Notes9 = rs.Fields("T48").Value
                udtTempMasterDetail.Notes10 = rs.Fields("T49").Value
                udtTempMasterDetail.HSNCode = rs.Fields("T50").Value
                udtTempMasterDetail.OptFld1 = rs.Fields("T51").Value
                udtTempMasterDetail.OptFld2 = rs.Fields("T52").Value
                udtTempMasterDetail.OptFld3 = rs.Fields("T53").Value
                udtTempMasterDetail.OptFld4 = rs.Fields("T54").Value
                udtTempMasterDetail.OptFld5 = rs.Fields("T55").Value
                udtTempMasterDetail.OptFld6 = rs.Fields("T56").Value
                udtTempMasterDetail.OptFld7 = rs.Fields("T57").Value
                udtTempMasterDetail.OptFld8 = rs.Fields("T58").Value
                udtTempMasterDetail.OptFld9 = rs.Fields("T59").Value
                udtTempMasterDetail.OptFld10 = rs.Fields("T60").Value
                udtTempMasterDetail.OptFld11 = rs.Fields("T61").Value
                udtTempMasterDetail.OptFld12 = rs.Fields("T62").Value
                udtTempMasterDetail.OptFld13 = rs.Fields("T63").Value
                udtTempMasterDetail.OptFld14 = rs.Fields("T64").Value
                udtTempMasterDetail.OptFld15 = rs.Fields("T65").Value
                udtTempMasterDetail.OptFld16 = rs.Fields("T66").Value
                udtTempMasterDetail.OptFld17 = rs.Fields("T67").Value
                udtTempMasterDetail.OptFld18 = rs.Fields("T68").Value
                udtTempMasterDetail.OptFld19 = rs.Fields("T69").Value
                udtTempMasterDetail.OptFld20 = rs.Fields("T70").Value
                udtTempMasterDetail.PinCode = rs.Fields("T71").Value
                udtTempMasterDetail.Distance = rs.Fields("T72").Value
                udtTempMasterDetail.DateofBirth = rs.Fields("T90").Value
                udtTempMasterDetail.DateOfAnniversary = rs.Fields("T91").Value
                ' ReverseCharge is assigned again from B8 below, so after a full pass it holds the
                ' B8 value rather than T92.
                udtTempMasterDetail.ReverseCharge = rs.Fields("T92").Value
                udtTempMasterDetail.BillByBill = rs.Fields("B1").Value
                udtTempMasterDetail.FreezePurType = rs.Fields("B2").Value
                udtTempMasterDetail.FreezeSaleType = rs.Fields("B3").Value
                udtTempMasterDetail.SpcDefPurType = rs.Fields("B4").Value
                udtTempMasterDetail.SpcDefSaleType = rs.Fields("B5").Value
                ' This b6 value later decides whether the MultiCurrency table is queried.
                udtTempMasterDetail.MultiCurrency = rs.Fields("b6").Value
                udtTempMasterDetail.GSTApplicaple = rs.Fields("B7").Value
                udtTempMasterDetail.ReverseCharge = rs.Fields("B8").Value
                udtTempMasterDetail.TDSApplicable = rs.Fields("B9").Value
                udtTempMasterDetail.TCSApplicable = rs.Fields("B10").Value
                udtTempMasterDetail.MaintainCr = rs.Fields("B11").Value
                udtTempMasterDetail.SpcDateofBirth = rs.Fields("B12").Value
                udtTempMasterDetail.SpcDateOfAnniversry = rs.Fields("B13").Value
                udtTempMasterDetail.udtSalemanDetails.SpecifySalesman1 = rs.Fields("B14").Value
                udtTempMasterDetail.udtSalemanDetails.SpecifySalesman2 = rs.Fields("B15").Value
                udtTempMasterDetail.udtSalemanDetails.SpecifySalesman3 = rs.Fields("B16").Value
                udtTempMasterDetail.SpcSalesman = rs.Fields("B17").Value
                udtTempMasterDetail.SpcContact = rs.Fields("B18").Value
                udtTempMasterDetail.AllocateItemCost = rs.Fields("B20").Value
                rs.MoveNext()
            End While

            If rs.State = 1 Then rs.Close()
            ' Each correlated subquery looks up the Master1 row whose Code equals a code stored in
            ' this master's v19, v5 or v9 column and returns its Name. For example, if v5 holds
            ' 12, DefaultSaleTypeName becomes the Name of Master1 row 12. A subquery with no match
            ' yields NULL. The state lookup uses v19, which is the column that last set StateName
            ' in the loop above.
            rs.Open("SELECT (select name from Master1 as M where M.code= master1.v19) as StateNameString,(select name from Master1 as M where M.code= master1.v5) as DefaultSaleTypeName,(select name from Master1 as M where M.code= master1.v9) as DefaultPurcTypeName  FROM Master1 where Code = " & Master_Code & " ", DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic, -1)
            While Not rs.EOF
                ' Each name is read with an IsDBNull guard, so it keeps its previous value when the
                ' lookup finds no row.
                If Not IsDBNull(rs.Fields("StateNameString").Value) Then udtTempMasterDetail.StateNameString = rs.Fields("StateNameString").Value
                If Not IsDBNull(rs.Fields("DefaultSaleTypeName").Value) Then udtTempMasterDetail.DefaultSaleTypeName = rs.Fields("DefaultSaleTypeName").Value
                If Not IsDBNull(rs.Fields("DefaultPurcTypeName").Value) Then udtTempMasterDetail.DefaultPurcTypeName = rs.Fields("DefaultPurcTypeName").Value
                rs.MoveNext()
            End While

            rs2 = New ADODB.Recordset
            If rs.State = 1 Then rs.Close()
            ' MasterMiscInfo is keyed by the same Code. Date1 and Date2 are read without an
            ' IsDBNull guard, so a null date fails conversion and stops loading at this point.
            rs.Open("SELECT *  FROM MasterMiscInfo where Code = " & Master_Code & " ", DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic, -1)
            While Not rs.EOF
                udtTempMasterDetail.DrugExpiryDate1 = rs.Fields("Date1").Value
                udtTempMasterDetail.DrugExpiryDate2 = rs.Fields("Date2").Value
                rs.MoveNext()
            End While

            qrystr = "SELECT *  FROM MasterOpening where VchCode = " & tmppVchcode & " and  MasterCode = " & Master_Code & " "
            rs1 = New ADODB.Recordset
            If rs.State = 1 Then rs.Close()
            rs.Open(qrystr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic, -1)
            i = 0
            ' This query text is built here but only opened after the contact array is sized
            ' below.
            qrystr = "SELECT *  FROM MasterMultiAlias where MasterCode = " & Master_Code & " "

            i = 0
            ' ReDim with an upper bound of 100 gives 101 slots, indexed 0 to 100, with all earlier
            ' contents discarded. With three MasterMultiAlias rows, slots 0, 1 and 2 are filled
            ' and the rest keep default values. A 102nd row would go out of bounds and end loading
            ' through the Catch.
            ReDim udtTempMasterDetail.udtMasterMultiContactDetails(100)
            If rs.State = 1 Then rs.Close()
            rs.Open(qrystr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic, -1)
            While Not rs.EOF
                udtTempMasterDetail.udtMasterMultiContactDetails(i).SrNo = rs.Fields("v1").Value
                udtTempMasterDetail.udtMasterMultiContactDetails(i).ContactName = rs.Fields("v2").Value
                i = i + 1
                rs.MoveNext()
            End While


            ' OpnInfo gets slots 0 to 100, and OpnInfohh gets a 101 by 101 grid. Both are freshly
            ' allocated, so any earlier contents are discarded.
            ReDim udtTempMasterDetail.OpnInfo(100)
            ReDim udtTempMasterDetail.OpnInfohh(100, 100)
            ' Ordering by SNo makes array position follow SNo. For example, rows with SNo 5 and 2
            ' land at index 0 as 2 and at index 1 as 5.
            qrystr = "SELECT *  FROM MasterCategory where MasterCode = " & Master_Code & " order by SNo"
            i = 0
            ' The same 101-slot limit applies here as for the contact array.
            ReDim udtTempMasterDetail.udtMasterCategoryDetail(100)
            If rs.State = 1 Then rs.Close()
            rs.Open(qrystr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic, -1)
            While Not rs.EOF
                udtTempMasterDetail.udtMasterCategoryDetail(i).SrNo = rs.Fields("SNo").Value
                udtTempMasterDetail.udtMasterCategoryDetail(i).CateCode = rs.Fields("CateCode").Value
                i = i + 1
                rs.MoveNext()
            End While

            ' The MultiCurrency table is queried only when the b6 flag read from Master1 is True.
            ' After the loop, i equals the number of MultiCurrency rows for this code.
            If udtTempMasterDetail.MultiCurrency = True Then
                qrystr = "SELECT *  FROM MultiCurrency where  Code = " & Master_Code & " "
                If rs.State = 1 Then rs.Close()
                rs.Open(qrystr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic, -1)
                i = 0
                While Not rs.EOF
                    i = i + 1
                    rs.MoveNext()
                End While
            End If

            ' Master2 shares the master's code. Each column is copied only when not null, so
            ' missing values leave the member at whatever it already held. TDSTCSApplicable here
            ' is a separate member from TDSTCSAccount, which was read from V64.
            qrystr = "select * from master2  where code= " & Master_Code & " "
            If rs.State = 1 Then rs.Close()
            rs.Open(qrystr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic, -1)
            While Not rs.EOF
                If Not IsDBNull(rs.Fields("v9").Value) Then udtTempMasterDetail.TagItemCategory = rs.Fields("v9").Value
                If Not IsDBNull(rs.Fields("B1").Value) Then udtTempMasterDetail.EnableTagItemCategory = rs.Fields("B1").Value
                If Not IsDBNull(rs.Fields("B2").Value) Then udtTempMasterDetail.TDSTCSApplicable = rs.Fields("B2").Value
                If Not IsDBNull(rs.Fields("v10").Value) Then udtTempMasterDetail.TDS194Q = rs.Fields("v10").Value
                If Not IsDBNull(rs.Fields("v11").Value) Then udtTempMasterDetail.TCS206C = rs.Fields("v11").Value
                rs.MoveNext()
            End While

            RCounter = 0
            qrystr = "SELECT *  FROM BankRCOpn where  MasterCode1 = " & Master_Code & " and type = 0 "
            If rs.State = 1 Then rs.Close()
            rs.Open(qrystr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic, -1)
            i = 0
            qrystr = "SELECT *  FROM BankRCOpn where  MasterCode1 = " & Master_Code & " and type = 1 "
            If rs.State = 1 Then rs.Close()
            rs.Open(qrystr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic, -1)
            i = 0
        Catch ex As Exception
        Finally
            ' Finally runs on both normal and exceptional exit, so the Recordset is closed either
            ' way. The Nothing check covers a failure before rs was created.
            If rs IsNot Nothing AndAlso rs.State = 1 Then rs.Close()
        End Try
        ' Returning after the Try block means an exception midway still hands back the partially
        ' filled structure. The caller gets no error value to tell a complete load from a partial
        ' one.
        Return udtTempMasterDetail
    End Function


End Class
