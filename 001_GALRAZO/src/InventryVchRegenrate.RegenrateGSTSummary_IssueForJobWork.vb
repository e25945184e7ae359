Imports [Interface]
Partial Public Class InventryVchRegenrate

    ''' <summary>
    ''' Rewrites the GST summary rows of one voucher from its tran2 lines with trantype 1. It
    ''' chooses IGST or CGST/SGST by comparing PartyState with the code MasterName2Code returns for
    ''' CompStateName. Vchcode and PartyState are only read and concatenated into the SQL text, so
    ''' they must be the numeric codes of an existing voucher and state.
    ''' </summary>
    Public Sub RegenrateGSTSummary_IssueForJobWork(ByRef Vchcode As Long, ByRef PartyState As Long, Optional FormID As String = "", Optional CompStateName As String = "")
        Dim strSQLqry As String
        Dim intNoOfColumns As Integer
        Dim intNoOfRows As Integer
        Dim sngColumWidthArr As String
        Dim blnHideColumnZeroWidth As Boolean
        Dim blnHideFirstColumn As Boolean
        Dim lCode As Long

        ' Both branches set the same columns. Acc_Model gets the comma-joined UPDATE form and
        ' every other model gets the UPDATE alias FROM INNER JOIN form, so a column change must be
        ' made in all four statements.
        If DatabaseHandles.ActiveModel = "Acc_Model" Then
            ' When the party state differs from the code looked up for CompStateName, the full rate v129
            ' is booked as IGST. Otherwise it is split into CGST (v130) and SGST (v131).
            If PartyState <> AppGlobals.MasterData.MasterName2Code(CompStateName, 56, lCode) Then

                ' Rows join on srno and vchcode, and summary rows without a matching trantype 1
                ' line are left as they were. Example: TaxAmt 1000 with v129 18 gives IGSTAmt 180,
                ' while CGSTAmt and SGSTAmt are forced to 0.
                strSQLqry = "UPDATE GSTSummaryOtherVch g,  tran2 t SET g.LocalInterstate = 1 , g.ZeroTaxType = 4 , g.PartyState = " & PartyState & " , g.taxrate = t.v129, g.IGSTPer = t.v129, g.IGSTAmt = (g.TaxAmt * t.v129)/100 ,g.CGSTAmt =0,g.SGSTAmt=0 , g.TaxationType = 2   WHERE  g.srno = t.srno and g.vchcode = t.vchcode and t.trantype = 1 and t.vchcode = " & Vchcode & " "
                intNoOfColumns = 1
                intNoOfRows = 0
                sngColumWidthArr = ""
                blnHideColumnZeroWidth = False
                blnHideFirstColumn = False
                AppGlobals.QueryExecutor.RunSqlQueryExecute(strSQLqry, intNoOfColumns, intNoOfRows, sngColumWidthArr, blnHideColumnZeroWidth, blnHideFirstColumn)

            Else

                ' Example: TaxAmt 1000 with v130 9 and v131 9 gives CGSTAmt 90, SGSTAmt 90 and
                ' IGSTAmt 0, while taxrate still takes the full v129.
                strSQLqry = "UPDATE GSTSummaryOtherVch g,  tran2 t SET g.LocalInterstate = 0 , g.ZeroTaxType = 4 , g.PartyState = " & PartyState & " , g.taxrate = t.v129, g.CGSTPer = t.v130, g.SGSTPer = t.v131,g.IGSTAmt = 0, g.CGSTAmt = (g.TaxAmt * t.v130)/100, g.SGSTAmt = (g.TaxAmt * t.v131)/100 , g.TaxationType = 2   WHERE  g.srno = t.srno and g.vchcode = t.vchcode and t.trantype = 1 and t.vchcode = " & Vchcode & " "
                intNoOfColumns = 1
                intNoOfRows = 0
                sngColumWidthArr = ""
                blnHideColumnZeroWidth = False
                blnHideFirstColumn = False
                AppGlobals.QueryExecutor.RunSqlQueryExecute(strSQLqry, intNoOfColumns, intNoOfRows, sngColumWidthArr, blnHideColumnZeroWidth, blnHideFirstColumn)

            End If
        Else
            ' This is the same state test as in the Acc_Model branch, and lCode is passed to the
            ' lookup but not read afterwards.
            If PartyState <> AppGlobals.MasterData.MasterName2Code(CompStateName, 56, lCode) Then

                strSQLqry = "UPDATE g SET LocalInterstate = 1 ,ZeroTaxType = 4 , PartyState = " & PartyState & " , taxrate = t.v129, IGSTPer = t.v129, IGSTAmt = (TaxAmt * t.v129)/100 ,CGSTAmt =0,SGSTAmt=0, TaxationType = 2  FROM GSTSummaryOtherVch g INNER JOIN tran2 t ON g.srno = t.srno and g.vchcode = t.vchcode where t.trantype = 1 and t.vchcode = " & Vchcode & " "
                intNoOfColumns = 1
                intNoOfRows = 0
                sngColumWidthArr = ""
                blnHideColumnZeroWidth = False
                blnHideFirstColumn = False
                AppGlobals.QueryExecutor.RunSqlQueryExecute(strSQLqry, intNoOfColumns, intNoOfRows, sngColumWidthArr, blnHideColumnZeroWidth, blnHideFirstColumn)

            Else

                strSQLqry = "UPDATE g SET LocalInterstate = 0 , ZeroTaxType = 4 , PartyState = " & PartyState & " , taxrate = t.v129, CGSTPer = t.v130, SGSTPer = t.v131, IGSTAmt = 0, CGSTAmt = (TaxAmt * t.v130)/100, SGSTAmt = (TaxAmt * t.v131)/100 , TaxationType = 2  FROM GSTSummaryOtherVch g INNER JOIN tran2 t ON g.srno = t.srno and g.vchcode = t.vchcode where t.trantype = 1 and t.vchcode = " & Vchcode & " "
                intNoOfColumns = 1
                intNoOfRows = 0
                sngColumWidthArr = ""
                blnHideColumnZeroWidth = False
                blnHideFirstColumn = False
                AppGlobals.QueryExecutor.RunSqlQueryExecute(strSQLqry, intNoOfColumns, intNoOfRows, sngColumWidthArr, blnHideColumnZeroWidth, blnHideFirstColumn)

            End If
        End If


        ' Runs after either branch. Rows just updated carry ZeroTaxType 4, which is outside this
        ' list, so only the voucher's other summary rows with these types have their rates zeroed,
        ' and their amount columns are not touched.
        strSQLqry = "UPDATE GSTSummaryOtherVch set TaxRate = 0 , IGSTPer = 0, CGSTPer = 0 , SGSTPer = 0 ,Surcharge = 0 , ACessRate = 0   where vchcode = " & Vchcode & " and ZeroTaxType in (0,3,6,1,2 )"
        intNoOfColumns = 1
        intNoOfRows = 0
        sngColumWidthArr = ""
        blnHideColumnZeroWidth = False
        blnHideFirstColumn = False
        AppGlobals.QueryExecutor.RunSqlQueryExecute(strSQLqry, intNoOfColumns, intNoOfRows, sngColumWidthArr, blnHideColumnZeroWidth, blnHideFirstColumn)

    End Sub

End Class
