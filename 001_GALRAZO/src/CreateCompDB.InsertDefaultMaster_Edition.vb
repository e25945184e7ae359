' Fills two tables, EditionSetting and Setting, with a fixed catalogue of entries through the one
' method InsertDefaultMaster_Edition. The entries are masters, voucher types, reports,
' configuration items and user items, and each row carries a Name and a TagName. Each row is built
' as a complete INSERT text from integer locals and SQL string literals, then handed at once to
' ExecuteOnConnection, one statement per call, in source order. EditionSetting rows are keyed by
' ID 1 to 4 and a SrNo running from 1 to 231. Setting rows use NodeID 1 to 4 with their own SrNo
' values and deeper grouping columns. Nothing is read or checked first, so every call issues the
' whole set of INSERTs again.
Partial Public Class CreateCompDB

    '================================================================================================
    '================================= INSERTION IN Master Type Records ===========================
    '================================================================================================


    Public Sub InsertDefaultMaster_Edition()
        ' LedgerBS, StockJournal, MATERIAL_RECEIPT and QCInpectionJournal supply the [Type] column
        ' of the EditionSetting rows that name them, and Sundry supplies [Grp]. They are spliced
        ' into the SQL text with &, so changing one value here changes every row that uses it. For
        ' example, setting StockJournal to 5 would turn the Account row into VALUES (
        ' 1,1,5,0,...). Later rows that write Type as a bare literal are not affected by these
        ' locals.
        Dim LedgerBS As Integer = 1
        ' StockJournal (2) is the Type for all twenty ID 1 rows and for nine ID 2 rows: Purchase,
        ' Stock Transfer, Purchase Return, Receipt, Contra, Journal, Debit Note, Credit Note and
        ' Payment. Changing it shifts all twenty-nine rows together.
        Dim StockJournal As Integer = 2
        ' MATERIAL_RECEIPT (3) supplies Type for nine ID 2 rows, from Material Receipt at SrNo 23
        ' to PStk Tracking at SrNo 49. Despite the capitals it is an ordinary Dim Integer, not a
        ' Const, and its value is what gets spliced when each statement is built.
        Dim MATERIAL_RECEIPT As Integer = 3
        ' QCInpectionJournal (4) is the Type for the seven ID 2 rows at SrNo 41 to 47, Gate Pass
        ' In through QC Material Out. The report rows further on write Type as the literal 4,
        ' which has the same value but is not read from this local.
        Dim QCInpectionJournal As Integer = 4
        Dim NotForEButPages As Integer = 1
        ' Sundry (0) is the only value concatenated into [Grp]. Every EditionSetting row in this
        ' sub ends up with Grp 0, whether the value comes from Sundry or is typed as a literal in
        ' the later report and configuration rows.
        Dim Sundry As Integer = 0


        ' These locals become the EditionSetting [ID]: 1 for the twenty rows Account through
        ' Std.Narration (SrNo 1-20), 2 for the rows at SrNo 21-49, and 4 for the rows at SrNo
        ' 217-231. The report rows at SrNo 50-216 write their ID as the literal 3, which matches
        ' MyGroup3 in value but is not taken from it.
        Dim MyEditionID As Integer = 1
        Dim MyGroup2 As Integer = 2
        Dim MyGroup3 As Integer = 3
        ' MyButtonPages (4) is used only by the Configuration and UserConfig rows from SrNo 217
        ' onward, where it is spliced in as the ID. It shares the value 4 with QCInpectionJournal,
        ' but the two feed different columns, ID and Type.
        Dim MyButtonPages As Integer = 4

        ' StrQuery is overwritten in full before each call, so each ExecuteOnConnection call
        ' receives exactly one INSERT statement. Nothing carries over or is appended from one
        ' statement to the next.
        Dim StrQuery As String = ""

        ' With MyEditionID = 1, StockJournal = 2 and Sundry = 0, the concatenation yields VALUES (
        ' 1,1,2,0,'','','Account','AccAdd'). The integers need no SQL quotes because & turns them
        ' into their decimal text. The PrntGrp and SubGrp columns receive empty SQL strings here,
        ' not NULL.
        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyEditionID & ",1," & StockJournal & "," & Sundry & ",'','','Account','AccAdd')"
        ' Each statement runs as soon as it is built. The sub has no Try/Catch of its own, so an
        ' exception raised by any call ends the sub at that point and none of the later statements
        ' are sent. The second argument is 0 on every call in this file.
        ExecuteOnConnection(StrQuery, 0)

        ' SrNo is numbered by hand and rises by one per row through the whole EditionSetting
        ' sequence, from 1 to 231. SrNo stays distinct across these rows only as long as later
        ' literals are renumbered whenever a row is added or removed in the middle.
        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyEditionID & ",2," & StockJournal & "," & Sundry & ",'','','Account Group','AccGrpAdd')"
        ExecuteOnConnection(StrQuery, 0)

        ' Each TagName among these twenty rows is a short code followed by Add: AccAdd, AccGrpAdd,
        ' ItemAdd and so on. The same TagName strings appear again in the Setting rows for NodeID
        ' 1 at the same SrNo values, 1 to 20.
        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyEditionID & ",3," & StockJournal & "," & Sundry & ",'','','Item','ItemAdd')"
        ExecuteOnConnection(StrQuery, 0)

        ' Rows 1 to 20 differ only in SrNo, Name and TagName. ID, Type and Grp come from the same
        ' three locals, so editing MyEditionID, StockJournal or Sundry moves all twenty rows at
        ' once.
        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyEditionID & ",4," & StockJournal & "," & Sundry & ",'','','Item Group','ItemGrpAdd')"
        ExecuteOnConnection(StrQuery, 0)

        ' Name holds a label with spaces and TagName a compact form without spaces. Both are
        ' single-quoted SQL literals written straight into the VB string. A label containing an
        ' apostrophe would need it doubled ('') to keep the statement valid, because nothing here
        ' escapes the text.
        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyEditionID & ",5," & StockJournal & "," & Sundry & ",'','','Material Center','MCAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyEditionID & ",6," & StockJournal & "," & Sundry & ",'','','Material Center Group','MCGrpAdd')"
        ExecuteOnConnection(StrQuery, 0)

        ' For this row the built text ends in VALUES ( 1,7,2,0,'','','Unit','UnitAdd'). The
        ' leading space before INSERT and the double space before the column list are plain
        ' whitespace inside the SQL and do not affect the statement.
        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyEditionID & ",7," & StockJournal & "," & Sundry & ",'','','Unit','UnitAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyEditionID & ",8," & StockJournal & "," & Sundry & ",'','','Unit Conversion','UnitConAdd')"
        ExecuteOnConnection(StrQuery, 0)

        ' 'Bill Sundry' is ordinary text in Name. It has no connection to the Sundry local, which
        ' only fills Grp with 0 on this and every other concatenated row.
        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyEditionID & ",9," & StockJournal & "," & Sundry & ",'','','Bill Sundry','BSAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyEditionID & ",10," & StockJournal & "," & Sundry & ",'','','Sale Type','STAdd')"
        ExecuteOnConnection(StrQuery, 0)

        ' Sale Type and Purchase Type at SrNo 10 and 11 are separate rows with their own TagNames,
        ' STAdd and PTAdd. The Setting rows at NodeID 1, SrNo 10 and 11 reuse these TagNames, with
        ' STModify/STList and PTModify/PTList beside them.
        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyEditionID & ",11," & StockJournal & "," & Sundry & ",'','','Purchase Type','PTAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyEditionID & ",12," & StockJournal & "," & Sundry & ",'','','Tax Category','TCAdd')"
        ExecuteOnConnection(StrQuery, 0)

        ' Account Category and Account Category Group at SrNo 13 and 14 follow the same pattern as
        ' the Item Category pair at SrNo 15 and 16: the group entry's TagName inserts Grp before
        ' Add, as in ACAdd and ACGrpAdd.
        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyEditionID & ",13," & StockJournal & "," & Sundry & ",'','','Account Category','ACAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyEditionID & ",14," & StockJournal & "," & Sundry & ",'','','Account Category Group','ACGrpAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyEditionID & ",15," & StockJournal & "," & Sundry & ",'','','Item Category','ICAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyEditionID & ",16," & StockJournal & "," & Sundry & ",'','','Item Category Group','ICGrpAdd')"
        ExecuteOnConnection(StrQuery, 0)

        ' Salesman sits at SrNo 17. Its TagName SalesmanAdd spells the word out in full, unlike
        ' the abbreviated codes such as MC or BS, so TagNames cannot be derived mechanically from
        ' Name.
        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyEditionID & ",17," & StockJournal & "," & Sundry & ",'','','Salesman','SalesmanAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyEditionID & ",18," & StockJournal & "," & Sundry & ",'','','Discount Structure','DisStructureAdd')"
        ExecuteOnConnection(StrQuery, 0)

        ' Markup Structure at SrNo 19 mirrors Discount Structure at SrNo 18; both TagNames end in
        ' StructureAdd.
        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyEditionID & ",19," & StockJournal & "," & Sundry & ",'','','Markup Structure','MarkupStructureAdd')"
        ExecuteOnConnection(StrQuery, 0)

        ' The dot in 'Std.Narration' is ordinary text inside the SQL string literal and needs no
        ' escaping. This row closes the ID 1 block at SrNo 20, and the next row continues SrNo at
        ' 21 under a different ID.
        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyEditionID & ",20," & StockJournal & "," & Sundry & ",'','','Std.Narration','StdNarrAdd')"
        ExecuteOnConnection(StrQuery, 0)

        ' ID now switches to MyGroup2 (2) while SrNo keeps counting from 21, so SrNo does not
        ' restart per ID in EditionSetting. This row traces to VALUES (
        ' 2,21,2,0,'','','Purchase','PURCHASE'). TagNames in this block are upper case with
        ' underscores and are not the strings used by the NodeID 2 Setting rows; for example,
        ' Purchase is tagged PURCHASE here and PurcAdd there.
        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyGroup2 & ",21," & StockJournal & "," & Sundry & ",'','','Purchase','PURCHASE')"
        ExecuteOnConnection(StrQuery, 0)

        ' Type varies row by row in the ID 2 block. Four rows take LedgerBS (1): Sale Return,
        ' Stock Journal, Sales and Unassemble. Here that gives VALUES ( 2,22,1,0,'','','Sale
        ' Return','SALE_RETURN').
        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyGroup2 & ",22," & LedgerBS & "," & Sundry & ",'','','Sale Return','SALE_RETURN')"
        ExecuteOnConnection(StrQuery, 0)

        ' This row traces to VALUES ( 2,23,3,0,'','','Material Receipt','MATERIAL_RECEIPT'). The
        ' TagName and the local supplying Type share a spelling, but the TagName is fixed text and
        ' would not change if the local did.
        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyGroup2 & ",23," & MATERIAL_RECEIPT & "," & Sundry & ",'','','Material Receipt','MATERIAL_RECEIPT')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyGroup2 & ",24," & StockJournal & "," & Sundry & ",'','','Stock Transfer','STOCK_TRANSFER')"
        ExecuteOnConnection(StrQuery, 0)

        ' Production also takes MATERIAL_RECEIPT as its Type. Which local each row uses is chosen
        ' per statement, so moving a row to another Type means editing the name in that single
        ' concatenation.
        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyGroup2 & ",25," & MATERIAL_RECEIPT & "," & Sundry & ",'','','Production','PRODUCTION')"
        ExecuteOnConnection(StrQuery, 0)

        ' Here Type comes from LedgerBS, giving VALUES ( 2,26,1,0,'','','Stock
        ' Journal','STOCK_JOURNAL'). The Name text and the local that supplies Type are
        ' independent of each other, so renaming or re-valuing locals never changes any stored
        ' Name.
        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyGroup2 & ",26," & LedgerBS & "," & Sundry & ",'','','Stock Journal','STOCK_JOURNAL')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyGroup2 & ",27," & LedgerBS & "," & Sundry & ",'','','Sales','SALE')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyGroup2 & ",28," & LedgerBS & "," & Sundry & ",'','','Unassemble','UNASSEMBLE')"
        ExecuteOnConnection(StrQuery, 0)

        ' Purchase Return takes StockJournal (2). Its TagName, PURCHASE_RETURN, follows the
        ' upper-case-with-underscore form used through SrNo 40.
        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyGroup2 & ",29," & StockJournal & "," & Sundry & ",'','','Purchase Return','PURCHASE_RETURN')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyGroup2 & ",30," & MATERIAL_RECEIPT & "," & Sundry & ",'','','Material Issue','MATERIAL_ISSUE')"
        ExecuteOnConnection(StrQuery, 0)

        ' Sale Order and Purchase Order at SrNo 31 and 32 both take MATERIAL_RECEIPT (3). So do
        ' Sale Quotation and Purchase Quotation at SrNo 39 and 40.
        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyGroup2 & ",31," & MATERIAL_RECEIPT & "," & Sundry & ",'','','Sale Order','SALE_ORDER')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyGroup2 & ",32," & MATERIAL_RECEIPT & "," & Sundry & ",'','','Purchase Order','PURCHASE_ORDER')"
        ExecuteOnConnection(StrQuery, 0)

        ' Receipt, Contra, Journal, Debit Note, Credit Note and Payment (SrNo 33-38) all
        ' concatenate StockJournal, so each of them stores Type 2.
        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyGroup2 & ",33," & StockJournal & "," & Sundry & ",'','','Receipt','RECEIPT')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyGroup2 & ",34," & StockJournal & "," & Sundry & ",'','','Contra','CONTRA')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyGroup2 & ",35," & StockJournal & "," & Sundry & ",'','','Journal','JOURNAL')"
        ExecuteOnConnection(StrQuery, 0)

        ' The Debit Note and Credit Note TagNames are abbreviated as DR_NOTE and CR_NOTE, while
        ' Name carries the full words. Code that looks up rows must use the exact TagName strings
        ' written here.
        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyGroup2 & ",36," & StockJournal & "," & Sundry & ",'','','Debit Note','DR_NOTE')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyGroup2 & ",37," & StockJournal & "," & Sundry & ",'','','Credit Note','CR_NOTE')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyGroup2 & ",38," & StockJournal & "," & Sundry & ",'','','Payment','PAYMENT')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyGroup2 & ",39," & MATERIAL_RECEIPT & "," & Sundry & ",'','','Sale Quotation','SALE_QUOTATION')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyGroup2 & ",40," & MATERIAL_RECEIPT & "," & Sundry & ",'','','Purchase Quotation','PURCHASE_QUOTATION')"
        ExecuteOnConnection(StrQuery, 0)

        ' This row starts the QCInpectionJournal run and traces to VALUES ( 2,41,4,0,'','','Gate
        ' Pass In','Gate_Pass_IN'). From here the TagNames change style to mixed case with
        ' underscores.
        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyGroup2 & ",41," & QCInpectionJournal & "," & Sundry & ",'','','Gate Pass In','Gate_Pass_IN')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyGroup2 & ",42," & QCInpectionJournal & "," & Sundry & ",'','','Gate Pass Out','Gate_Pass_Out')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyGroup2 & ",43," & QCInpectionJournal & "," & Sundry & ",'','','Work Order','Work_Order')"
        ExecuteOnConnection(StrQuery, 0)

        ' Indent uses the same text for Name and TagName. This is the one ID 2 row where the two
        ' match exactly.
        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyGroup2 & ",44," & QCInpectionJournal & "," & Sundry & ",'','','Indent','Indent')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyGroup2 & ",45," & QCInpectionJournal & "," & Sundry & ",'','','Purchase Requisition','Purchase_Requisition')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyGroup2 & ",46," & QCInpectionJournal & "," & Sundry & ",'','','QC Material In','QCMaterial_In')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyGroup2 & ",47," & QCInpectionJournal & "," & Sundry & ",'','','QC Material Out','QCMaterial_Out')"
        ExecuteOnConnection(StrQuery, 0)

        ' Packing List returns to MATERIAL_RECEIPT after the seven QCInpectionJournal rows. The
        ' Type value depends only on which local is written in each statement, not on the row's
        ' position.
        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyGroup2 & ",48," & MATERIAL_RECEIPT & "," & Sundry & ",'','','Packing List','Packing_List')"
        ExecuteOnConnection(StrQuery, 0)

        ' PStk Tracking is the last ID 2 row, SrNo 49. Its Name and TagName differ in wording, so
        ' the two columns must be kept in step by hand if either is edited.
        StrQuery = " INSERT INTO EditionSetting  ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES ( " & MyGroup2 & ",49," & MATERIAL_RECEIPT & "," & Sundry & ",'','','PStk Tracking','PStk_Taking')"
        ExecuteOnConnection(StrQuery, 0)

        ' From here every report statement is a complete literal: ID 3, Type 4 and Grp 0 are typed
        ' into the SQL, so the locals at the top have no effect on SrNo 50-216. The & inside
        ' 'Profit & Loss A/c' lies within the VB string literal and is stored as text rather than
        ' acting as concatenation. PrntGrp and SubGrp now carry text: the first row of a heading
        ' sets PrntGrp, and later rows leave it '' while repeating SubGrp.
        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,50,4,0,'Final Results','Final Results','Profit & Loss A/c','ProfitAndLoss')"
        ExecuteOnConnection(StrQuery, 0)

        ' TagName 'Balance' is used again at SrNo 57, so within EditionSetting a TagName does not
        ' pick out a single row. SrNo, which runs from 1 to 231 without repeats, is the value that
        ' differs on every row inserted here.
        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,51,4,0,'','Final Results','Balance Sheet','Balance')"
        ExecuteOnConnection(StrQuery, 0)


        ' When a heading has a sub-level, PrntGrp holds a path joined with >> and SubGrp holds
        ' only the top heading, for example 'Trail Balance >>Opening Trial' under 'Trail Balance'.
        ' The spacing around >> varies between rows (compare SrNo 52 and 55), so the stored text
        ' differs even where the pattern is the same.
        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,52,4,0,'Trail Balance >>Opening Trial','Trail Balance','Alphabetical','Opening Trial - Alphabetical')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,53,4,0,'','Trail Balance','Grouped','Opening Trial - Grouped')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,54,4,0,'','Trail Balance','Hierarchical','Opening Trial - Hierarchical')"
        ExecuteOnConnection(StrQuery, 0)

        ' Names such as 'Balances Only' and 'Detailed' recur under several PrntGrp paths. On the
        ' rows that follow a PrntGrp-bearing row, PrntGrp is ''. On those rows the only stored
        ' values that tell one sub-heading from another are the SrNo values.
        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,55,4,0,'Trail Balance >> Closing Trial - Alphabetical','Trail Balance','Balances Only','Balances Only')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,56,4,0,'','Trail Balance','Detailed','Detailed')"
        ExecuteOnConnection(StrQuery, 0)

        ' SubGrp switches to 'Closing Trial' on this row and on SrNo 59-60, while SrNo 58 in
        ' between still reads 'Trail Balance'. SubGrp therefore does not hold one constant value
        ' across the Trail Balance rows.
        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,57,4,0,'Trail Balance >>Closing Trial - Grouped','Closing Trial','Balance Only','Balance')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,58,4,0,'','Trail Balance','Detailed','Detailed')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,59,4,0,'Trail Balance >>Closing Trial - Hierarchical','Closing Trial','Balance Only','Balance Only')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,60,4,0,'','Closing Trial','Detailed','Detailed')"
        ExecuteOnConnection(StrQuery, 0)


        ' A heading with a single entry sets PrntGrp, SubGrp, Name and TagName all to the same
        ' text on its only row, as 'Daily Balances' does here.
        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,61,4,0,'Daily Balances','Daily Balances','Daily Balances','Daily Balances')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,62,4,0,'Account Books','Account Books','Day Book','')"
        ExecuteOnConnection(StrQuery, 0)

        ' Parentheses inside a quoted SQL literal, as in 'Day Book (profeshional)', need no
        ' escaping. The spelling is stored exactly as written and is also used as the TagName.
        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,63,4,0,'','Account Books','Day Book (profeshional)','Day Book (profeshional)')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,64,4,0,'','Account Books','Ledger','Ledger')"
        ExecuteOnConnection(StrQuery, 0)

        ' This first register row sets PrntGrp to 'Account Books >> Account Registers', while
        ' SubGrp stays 'Account Books'. The nine following rows (SrNo 66-74) leave PrntGrp empty
        ' and are told apart only by Name and TagName, which are identical on each of them.
        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,65,4,0,'Account Books >> Account Registers','Account Books','Sales Register','Sales Register')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,66,4,0,'','Account Books','Purchase Register','Purchase Register')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,67,4,0,'','Account Books','Sales Return Register','Sales Return Register')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,68,4,0,'','Account Books','Purchase Return Register','Purchase Return Register')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,69,4,0,'','Account Books','Payment Register','Payment Register')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,70,4,0,'','Account Books','Receipt Register','Receipt Register')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,71,4,0,'','Account Books','Journal Register','Journal Register')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,72,4,0,'','Account Books','Contra Register','Contra Register')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,73,4,0,'','Account Books','Debit Note Register','Debit Note Register')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,74,4,0,'','Account Books','Credit Note Register','Credit Note Register')"
        ExecuteOnConnection(StrQuery, 0)

        ' Outstanding Analysis covers SrNo 75-82. Only the first row carries the heading in
        ' PrntGrp, and all eight repeat it in SubGrp.
        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,75,4,0,'Outstanding Analysis','Outstanding Analysis','Bills Receivable','Bills Receivable')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,76,4,0,'','Outstanding Analysis','Bills Payable','Bills Payable')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,77,4,0,'','Outstanding Analysis','Ageing (Receivables)','Ageing (Receivables)')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,78,4,0,'','Outstanding Analysis','Ageing (Payable)','Ageing (Payable)')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,79,4,0,'','Outstanding Analysis','On Account Entries','On Account Entries')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,80,4,0,'','Outstanding Analysis','Bill Reference Details','Bill Reference Details')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,81,4,0,'','Outstanding Analysis','Bills Summary','Bills Summary')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,82,4,0,'','Outstanding Analysis','Bill Wise Statement','Bill Wise Statement')"
        ExecuteOnConnection(StrQuery, 0)

        ' Interest Calculation covers SrNo 83-86. 'Bills Receivable' and 'Bills Payable' appear
        ' here with the same Name and TagName as in the Outstanding Analysis block at SrNo 75-76,
        ' so only SrNo and SubGrp separate them.
        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,83,4,0,'Interest Calculation','Interest Calculation','Product Basis','Product Basis')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,84,4,0,'','Interest Calculation','Mahajani','Mahajani')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,85,4,0,'','Interest Calculation','Bills Receivable','Bills Receivable')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,86,4,0,'','Interest Calculation','Bills Payable','Bills Payable')"
        ExecuteOnConnection(StrQuery, 0)

        ' Stock Status covers SrNo 87-100. The first five rows are single entries, followed by
        ' three sub-headings of three rows each: Closing Stock - Alphabetical (92-94), Closing
        ' Stock - Hierarchical (95-97) and Opening Stock - Alphabetical (98-100).
        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,87,4,0,'Stock Status','Stock Status','Closing Stock - Group Wise','Closing Stock - Group Wise')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,88,4,0,'','Stock Status','Closing Stock - MC Wise','Closing Stock - MC Wise')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,89,4,0,'','Stock Status','Stock Status(HSN Code-Wise)','Stock Status(HSN Code-Wise)')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,90,4,0,'','Stock Status','Opening Stock - Grouped','Opening Stock - Grouped')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,91,4,0,'','Stock Status','Opening Stock - Hierarchical','Opening Stock - Hierarchical')"
        ExecuteOnConnection(StrQuery, 0)

        ' The three names Balances Only, Detailed and Columnar recur under three PrntGrp paths,
        ' and SubGrp is 'Stock Status' on all nine rows. The only thing placing SrNo 93 under
        ' 'Closing Stock - Alphabetical' rather than another heading is that its SrNo follows 92,
        ' so these triples must keep their SrNo order when edited.
        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,92,4,0,'Stock Status >> Closing Stock - Alphabetical','Stock Status','Balances Only','Balances Only')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,93,4,0,'','Stock Status','Detailed','Detailed')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,94,4,0,'','Stock Status','Columnar','Columnar')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,95,4,0,'Stock Status >> Closing Stock - Hierarchical','Stock Status','Balances Only','Balances Only')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,96,4,0,'','Stock Status','Detailed','Detailed')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,97,4,0,'','Stock Status','Columnar','Columnar')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,98,4,0,'Stock Status >> Opening Stock - Alphabetical','Stock Status','Balances Only','Balances Only')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,99,4,0,'','Stock Status','Detailed','Detailed')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,100,4,0,'','Stock Status','Columnar','Columnar')"
        ExecuteOnConnection(StrQuery, 0)

        ' Inventory Books covers SrNo 101-124: one Day Book row, then Stock Ledger (102-107),
        ' Inventory Registers (Standard) (108-117) and Inventory Registers (Columnar) (118-124).
        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,101,4,0,'Inventory Books','Inventory Books','Day Book','Day Book')"
        ExecuteOnConnection(StrQuery, 0)

        ' 'Item - Wise' with spaced hyphens is stored verbatim as both Name and TagName. The same
        ' text is used again at SrNo 135 and 149 under other headings.
        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,102,4,0,'Inventory Books >> Stock Ledger','Inventory Books','Item - Wise','Item - Wise')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,103,4,0,'','Inventory Books','Merged Items','Merged Items')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,104,4,0,'','Inventory Books','Bill Sundry Ledger','Bill Sundry Ledger')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,105,4,0,'','Inventory Books','Item Day Book','Item Day Book')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,106,4,0,'','Inventory Books','Item MC Ledger','Item MC Ledger')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,107,4,0,'','Inventory Books','Material Centre','Material Centre')"
        ExecuteOnConnection(StrQuery, 0)

        ' The Standard register block has ten rows (108-117), ending with Stock Journal Register.
        ' The Columnar block that follows has seven rows (118-124) and stops at Stock Transfer
        ' Register.
        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,108,4,0,'Inventory Books >> Inventory Registers (Standard)','Inventory Books','Sales Register','Sales Register')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,109,4,0,'','Inventory Books','Purchase Register','Purchase Register')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,110,4,0,'','Inventory Books','Sales Return Register','Sales Return Register')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,111,4,0,'','Inventory Books','Purchase Return Register','Purchase Return Register')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,112,4,0,'','Inventory Books','Material Issue Register','Material Issue Register')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,113,4,0,'','Inventory Books','Material Receipt Register','Material Receipt Register')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,114,4,0,'','Inventory Books','Stock Transfer Register','Stock Transfer Register')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,115,4,0,'','Inventory Books','Production Register','Production Register')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,116,4,0,'','Inventory Books','Unassemble Register','Unassemble Register')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,117,4,0,'','Inventory Books','Stock Journal Register','Stock Journal Register')"
        ExecuteOnConnection(StrQuery, 0)

        ' The Columnar registers reuse the Names and TagNames of the first seven Standard
        ' registers. Only SrNo and the PrntGrp text on this first row mark them as a separate
        ' group.
        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,118,4,0,'Inventory Books >> Inventory Registers (Columnar)','Inventory Books','Sales Register','Sales Register')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,119,4,0,'','Inventory Books','Purchase Register','Purchase Register')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,120,4,0,'','Inventory Books','Sales Return Register','Sales Return Register')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,121,4,0,'','Inventory Books','Purchase Return Register','Purchase Return Register')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,122,4,0,'','Inventory Books','Material Issue Register','Material Issue Register')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,123,4,0,'','Inventory Books','Material Receipt Register','Material Receipt Register')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,124,4,0,'','Inventory Books','Stock Transfer Register','Stock Transfer Register')"
        ExecuteOnConnection(StrQuery, 0)

        ' Inventory Summary covers SrNo 125-140: eight single rows, then Monthly Summary
        ' (133-134), Consolidated Summary (135-136), Item Critical Level (137-139) and Vendor
        ' Stock Details (140).
        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,125,4,0,'Inventory Summary','Inventory Summary','Daily Balances','Daily Balances')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,126,4,0,'','Inventory Summary','Daily Summary','Daily Summary')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,127,4,0,'','Inventory Summary','Transaction Summary','Transaction Summary')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,128,4,0,'','Inventory Summary','Min./Max. Balances','Min./Max. Balances')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,129,4,0,'','Inventory Summary','Check Negative Stock','Check Negative Stock')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,130,4,0,'','Inventory Summary','Unmoved Items','Unmoved Items')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,131,4,0,'','Inventory Summary','Item-Wise Discount','Item-Wise Discount')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,132,4,0,'','Inventory Summary','Stock Ageing FIFO Basis','Stock Ageing FIFO Basis')"
        ExecuteOnConnection(StrQuery, 0)

        ' Monthly Summary has two rows, Vertical and Horizontal, with matching TagNames. The
        ' sub-heading exists only in this row's PrntGrp.
        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,133,4,0,'Inventory Summary >> Monthly Summary','Inventory Summary','Vertical','Vertical')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,134,4,0,'','Inventory Summary','Horizontal','Horizontal')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,135,4,0,'Inventory Summary >> Consolidated Summary','Inventory Summary','Item - Wise','Item - Wise')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,136,4,0,'','Inventory Summary','Item Group - Wise','Item Group - Wise')"
        ExecuteOnConnection(StrQuery, 0)

        ' Item Critical Level covers Minimum, Maximum and Reorder Level at SrNo 137-139. The last
        ' two have PrntGrp '' and belong to this heading only by SrNo order.
        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,137,4,0,'Inventory Summary >> Item Critical Level','Inventory Summary','Minimum Level','Minimum Level')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,138,4,0,'','Inventory Summary','Maximum Level','Maximum Level')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,139,4,0,'','Inventory Summary','Reorder Level','Reorder Level')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,140,4,0,'Inventory Summary >> Vendor Stock Details','Inventory Summary','Vendor-Item Wise Stock','Vendor-Item Wise Stock')"
        ExecuteOnConnection(StrQuery, 0)

        ' The MIS Reports rows, SrNo 141-149, are the only report rows written with Type 1; every
        ' other ID 3 row has Type 4. The 1 is a literal that equals LedgerBS in value but is not
        ' read from it.
        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,141,1,0,'MIS Reports','MIS Reports','Cash Flow','Cash Flow')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,142,1,0,'','MIS Reports','Funds Flow','Funds Flow')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,143,1,0,'','MIS Reports','Ratio Analysis','Ratio Analysis')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,144,1,0,'','MIS Reports','Multi Company Results','Multi Company Results')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,145,1,0,'','MIS Reports','Party Abstract','Party Abstract')"
        ExecuteOnConnection(StrQuery, 0)

        ' Profitability Report holds four rows (146-149): Bill, Party, MC and Item wise. The
        ' sub-heading path 'MIS Reports >> Profitability Report' is stored on this first row only.
        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,146,1,0,'MIS Reports >> Profitability Report','MIS Reports','Bill - Wise','Bill - Wise')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,147,1,0,'','MIS Reports','Party - Wise','Party - Wise')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,148,1,0,'','MIS Reports','MC - Wise','MC - Wise')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,149,1,0,'','MIS Reports','Item - Wise','Item - Wise')"
        ExecuteOnConnection(StrQuery, 0)

        ' Check List covers SrNo 150-158 with Type 4. Its first four rows are plain, and the next
        ' five sit under the Voucher Numbering Reports sub-heading.
        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,150,4,0,'Check List','Check List','Master Statistic','Master Statistic')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,151,4,0,'','Check List','Vouchers Statistics','Vouchers Statistics')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,152,4,0,'','Check List','List of Blocked Masters','List of Blocked Masters')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,153,4,0,'','Check List','List of De - Activated Masters','List of De - Activated Masters')"
        ExecuteOnConnection(StrQuery, 0)

        ' The Voucher Numbering rows (154-158) each end their Name and TagName with 'Nos.'. The
        ' trailing dot is part of the stored text.
        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,154,4,0,'Check List >> Voucher Numbering Reports','Check List','Blank Voucher Nos.','Blank Voucher Nos.')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,155,4,0,'','Check List','Duplicate Voucher Nos.','Duplicate Voucher Nos.')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,156,4,0,'','Check List','Missing Voucher Nos.','Missing Voucher Nos.')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,157,4,0,'','Check List','Unsequenced Voucher Nos.','Unsequenced Voucher Nos.')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,158,4,0,'','Check List','Cancelled Voucher Nos.','Cancelled Voucher Nos.')"
        ExecuteOnConnection(StrQuery, 0)


        ' Sales Analysis covers SrNo 159-188: ten plain rows, then four sub-headings (Item, Party,
        ' Item Group and Party Group wise) of five rows each.
        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,159,4,0,'Sales Analysis','Sales Analysis','Item Wise - Party Wise','Item Wise - Party Wise')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,160,4,0,'','Sales Analysis','Party Wise - Item Wise','Party Wise - Item Wise')"
        ExecuteOnConnection(StrQuery, 0)


        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,161,4,0,'','Sales Analysis','One Party - All Items','One Party - All Items')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,162,4,0,'','Sales Analysis','One Party - Group of Items','One Party - Group of Items')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,163,4,0,'','Sales Analysis','One Party - All Item Groups','One Party - All Item Groups')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,164,4,0,'','Sales Analysis','One Party Group - All Items','One Party Group - All Items')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,165,4,0,'','Sales Analysis','One Item - All Parties','One Item - All Parties')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,166,4,0,'','Sales Analysis','One Item - Group of Parties','One Item - Group of Parties')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,167,4,0,'','Sales Analysis','One Item - All Party Groups','One Item - All Party Groups')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,168,4,0,'','Sales Analysis','One Item Group - All Parties','One Item Group - All Parties')"
        ExecuteOnConnection(StrQuery, 0)


        ' The Item-Wise and Party-Wise sub-headings start with 'Standard - Date/Voucher - Wise'.
        ' The Item Group and Party Group sub-headings start with 'Standard - Date Range' instead;
        ' the other four Names repeat across all four groups.
        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,169,4,0,'Sales Analysis >> Item - Wise','Sales Analysis','Standard - Date/Voucher - Wise','Standard - Date/Voucher - Wise')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,170,4,0,'','Sales Analysis','Standard - Monthly','Standard - Monthly')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,171,4,0,'','Sales Analysis','Standard - Quarterly','Standard - Quarterly')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,172,4,0,'','Sales Analysis','Columnar (Self Configured)','Columnar (Self Configured)')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,173,4,0,'','Sales Analysis','Columnar (Auto Configured)','Columnar (Auto Configured)')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,174,4,0,'Sales Analysis >> Party - Wise','Sales Analysis','Standard - Date/Voucher - Wise','Standard - Date/Voucher - Wise')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,175,4,0,'','Sales Analysis','Standard - Monthly','Standard - Monthly')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,176,4,0,'','Sales Analysis','Standard - Quarterly','Standard - Quarterly')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,177,4,0,'','Sales Analysis','Columnar (Self Configured)','Columnar (Self Configured)')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,178,4,0,'','Sales Analysis','Columnar (Auto Configured)','Columnar (Auto Configured)')"
        ExecuteOnConnection(StrQuery, 0)

        ' Here the first Name becomes 'Standard - Date Range'. Monthly, Quarterly and the two
        ' Columnar rows then repeat the Names used in the sub-headings before it.
        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,179,4,0,'Sales Analysis >> Item Group - Wise','Sales Analysis','Standard - Date Range','Standard - Date Range')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,180,4,0,'','Sales Analysis','Standard - Monthly','Standard - Monthly')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,181,4,0,'','Sales Analysis','Standard - Quarterly','Standard - Quarterly')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,182,4,0,'','Sales Analysis','Columnar (Self Configured)','Columnar (Self Configured)')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,183,4,0,'','Sales Analysis','Columnar (Auto Configured)','Columnar (Auto Configured)')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,184,4,0,'Sales Analysis >> Party Group - Wise','Sales Analysis','Standard - Date Range','Standard - Date Range')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,185,4,0,'','Sales Analysis','Standard - Monthly','Standard - Monthly')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,186,4,0,'','Sales Analysis','Standard - Quarterly','Standard - Quarterly')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,187,4,0,'','Sales Analysis','Columnar (Self Configured)','Columnar (Self Configured)')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,188,4,0,'','Sales Analysis','Columnar (Auto Configured)','Columnar (Auto Configured)')"
        ExecuteOnConnection(StrQuery, 0)

        ' Purchase Analysis covers SrNo 189-216. Its eight plain rows (189-196) repeat the eight
        ' Sales Analysis rows at SrNo 161-168 name for name, and four five-row sub-headings
        ' follow, as in Sales.
        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,189,4,0,'Purchase Analysis','Purchase Analysis','One Party - All Items','One Party - All Items')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,190,4,0,'','Purchase Analysis','One Party - Group of Items','One Party - Group of Items')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,191,4,0,'','Purchase Analysis','One Party - All Item Groups','One Party - All Item Groups')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,192,4,0,'','Purchase Analysis','One Party Group - All Items','One Party Group - All Items')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,193,4,0,'','Purchase Analysis','One Item - All Parties','One Item - All Parties')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,194,4,0,'','Purchase Analysis','One Item - Group of Parties','One Item - Group of Parties')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,195,4,0,'','Purchase Analysis','One Item - All Party Groups','One Item - All Party Groups')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,196,4,0,'','Purchase Analysis','One Item Group - All Parties','One Item Group - All Parties')"
        ExecuteOnConnection(StrQuery, 0)

        ' The Purchase sub-headings copy the Sales ones exactly, with the same Names and TagNames.
        ' The SubGrp value 'Purchase Analysis' and the SrNo range are the only stored differences
        ' from their Sales counterparts.
        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,197,4,0,'Purchase Analysis >> Item - Wise','Purchase Analysis','Standard - Date/Voucher - Wise','Standard - Date/Voucher - Wise')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,198,4,0,'','Purchase Analysis','Standard - Monthly','Standard - Monthly')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,199,4,0,'','Purchase Analysis','Standard - Quarterly','Standard - Quarterly')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,200,4,0,'','Purchase Analysis','Columnar (Self Configured)','Columnar (Self Configured)')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,201,4,0,'','Purchase Analysis','Columnar (Auto Configured)','Columnar (Auto Configured)')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,202,4,0,'Purchase Analysis >> Party - Wise','Purchase Analysis','Standard - Date/Voucher - Wise','Standard - Date/Voucher - Wise')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,203,4,0,'','Purchase Analysis','Standard - Monthly','Standard - Monthly')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,204,4,0,'','Purchase Analysis','Standard - Quarterly','Standard - Quarterly')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,205,4,0,'','Purchase Analysis','Columnar (Self Configured)','Columnar (Self Configured)')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,206,4,0,'','Purchase Analysis','Columnar (Auto Configured)','Columnar (Auto Configured)')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,207,4,0,'Purchase Analysis >> Item Group - Wise','Purchase Analysis','Standard - Date Range','Standard - Date Range')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,208,4,0,'','Purchase Analysis','Standard - Monthly','Standard - Monthly')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,209,4,0,'','Purchase Analysis','Standard - Quarterly','Standard - Quarterly')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,210,4,0,'','Purchase Analysis','Columnar (Self Configured)','Columnar (Self Configured)')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,211,4,0,'','Purchase Analysis','Columnar (Auto Configured)','Columnar (Auto Configured)')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,212,4,0,'Purchase Analysis >> Party Group - Wise','Purchase Analysis','Standard - Date Range','Standard - Date Range')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,213,4,0,'','Purchase Analysis','Standard - Monthly','Standard - Monthly')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,214,4,0,'','Purchase Analysis','Standard - Quarterly','Standard - Quarterly')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,215,4,0,'','Purchase Analysis','Columnar (Self Configured)','Columnar (Self Configured)')"
        ExecuteOnConnection(StrQuery, 0)

        ' This is the last ID 3 row, SrNo 216. The next statement returns to concatenation, taking
        ' its ID from MyButtonPages.
        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (3,216,4,0,'','Purchase Analysis','Columnar (Auto Configured)','Columnar (Auto Configured)')"
        ExecuteOnConnection(StrQuery, 0)


        ' The ID is spliced in again, so this row traces to VALUES
        ' (4,217,4,0,'Configuration','Configuration','Company Features','FeatureOptions'). Type is
        ' still the literal 4. Configuration covers SrNo 217-228 and UserConfig covers 229-231.
        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (" & MyButtonPages & ",217,4,0,'Configuration','Configuration','Company Features','FeatureOptions')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (" & MyButtonPages & ",218,4,0,'','Configuration','Voucher Configuration','VoucherConfig')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (" & MyButtonPages & ",219,4,0,'','Configuration','Invoice / Document Printing','InvDocPrintConfig')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (" & MyButtonPages & ",220,4,0,'','Configuration','Accounting Voucher Printing','AccVchPrintConfig')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (" & MyButtonPages & ",221,4,0,'','Configuration','Masters Configuration','MastersConfig')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (" & MyButtonPages & ",222,4,0,'','Configuration','Hardware Configuration','HardwareConfig')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (" & MyButtonPages & ",223,4,0,'','Configuration','Backup Configuration','BackupConfig')"
        ExecuteOnConnection(StrQuery, 0)

        ' The TagNames of SrNo 224-231, from WarningAlarams to UserList, reappear on the Setting
        ' rows for NodeID 4 at SrNo 221-228, three lower than here. The TagNames at SrNo 217-223
        ' do not appear among the Setting rows inserted by this sub.
        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (" & MyButtonPages & ",224,4,0,'','Configuration','Warning Alarms','WarningAlarams')"
        ExecuteOnConnection(StrQuery, 0)
        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (" & MyButtonPages & ",225,4,0,'','Configuration','Backup Configuration','BackupConfiguration')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (" & MyButtonPages & ",226,4,0,'','Configuration','Ageing Time Slabs Account','AgeSlabsAccount')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (" & MyButtonPages & ",227,4,0,'','Configuration','Ageing Time Slabs Inventory','AgeSlabsInventory')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (" & MyButtonPages & ",228,4,0,'','Configuration','Barcode Config','BarcodeConfig')"
        ExecuteOnConnection(StrQuery, 0)

        ' UserConfig starts a new heading within ID 4. PrntGrp and SubGrp both read 'UserConfig'
        ' on this row, and the Add, Modify and List rows take the TagNames UserAdd, UserModify and
        ' UserList.
        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (" & MyButtonPages & ",229,4,0,'UserConfig','UserConfig','Add','UserAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (" & MyButtonPages & ",230,4,0,'','UserConfig','Modify','UserModify')"
        ExecuteOnConnection(StrQuery, 0)

        ' This is the last EditionSetting statement, SrNo 231. Every statement after it targets
        ' the Setting table.
        StrQuery = " INSERT INTO EditionSetting ([ID],[SrNo],[Type],[Grp],[PrntGrp],[SubGrp],[Name],[TagName]) VALUES (" & MyButtonPages & ",231,4,0,'','UserConfig','List','UserList')"
        ExecuteOnConnection(StrQuery, 0)

        ' Setting takes fourteen columns. Beyond the EditionSetting set, it adds Caption and five
        ' deeper levels, SubGrp1 to SubGrp5, and uses NodeID and EditionType. Every value in these
        ' statements is a literal, so no local from the top reaches Setting. Each master row names
        ' three tags: PrntGrp holds the Modify form, SubGrp the List form and TagName the Add
        ' form, as in AccModify, AccList and AccAdd.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (1, 1, 1, 0, '','AccModify','AccList', '', '', '', '', '','Account','AccAdd')"
        ExecuteOnConnection(StrQuery, 0)

        ' All twenty-nine NodeID 1 rows use EditionType 1 and Grp 0, with Caption and SubGrp1-5
        ' set to empty strings. They differ only in SrNo, the three tags and Name.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (1, 2, 1, 0, '','AccGrpModify','AccGrpList', '', '', '', '', '','Account Group','AccGrpAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (1, 3, 1, 0, '','ItemModify','ItemList', '', '', '', '', '','Item','ItemAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (1, 4, 1, 0, '','ItemGrpModify','ItemGrpList', '', '', '', '', '','Item Group','ItemGrpAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (1, 5, 1, 0, '','MCModify','MCList', '', '', '', '', '','Material Center','MCAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (1, 6, 1, 0, '','MCGrpModify','MCGrpList', '', '', '', '', '','Material Center Group','MCGrpAdd')"
        ExecuteOnConnection(StrQuery, 0)

        ' The tag trio stays in step with Name through SrNo 20. For Unit it is UnitModify,
        ' UnitList and UnitAdd, and UnitAdd matches the EditionSetting TagName at SrNo 7.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (1, 7, 1, 0, '','UnitModify','UnitList', '', '', '', '', '','Unit','UnitAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (1, 8, 1, 0, '','UnitConModify','UnitConList', '', '', '', '', '','Unit Conversion','UnitConAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (1, 9, 1, 0, '','BSModify','BSList', '', '', '', '', '','Bill Sundry','BSAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (1, 10, 1, 0, '','STModify','STList', '', '', '', '', '','Sale Type','STAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (1, 11, 1, 0, '','PTModify','PTList', '', '', '', '', '','Purchase Type','PTAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (1, 12, 1, 0, '','TCModify','TCList', '', '', '', '', '','Tax Category','TCAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (1, 13, 1, 0, '','ACModify','ACList', '', '', '', '', '','Account Category','ACAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (1, 14, 1, 0, '','ACGrpModify','ACGrpList', '', '', '', '', '','Account Category Group','ACGrpAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (1, 15, 1, 0, '','ICModify','ICList', '', '', '', '', '','Item Category','ICAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (1, 16, 1, 0, '','ICGrpModify','ICGrpList', '', '', '', '', '','Item Category Group','ICGrpAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (1, 17, 1, 0, '','SalesmanModify','SalesmanList', '', '', '', '', '','Salesman','SalesmanAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (1, 18, 1, 0, '','DisStructureModify','DisStructureList', '', '', '', '', '','Discount Structure','DisStructureAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (1, 19, 1, 0, '','MarkupStructureModify','MarkupStructureList', '', '', '', '', '','Markup Structure','MarkupStructureAdd')"
        ExecuteOnConnection(StrQuery, 0)

        ' Std.Narration at SrNo 20 ends the contiguous run. SrNo 1-20 here line up one-to-one with
        ' EditionSetting SrNo 1-20 by Name and TagName.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (1, 20, 1, 0, '','StdNarrModify','StdNarrList', '', '', '', '', '','Std.Narration','StdNarrAdd')"
        ExecuteOnConnection(StrQuery, 0)

        ' After SrNo 20 the master rows continue at 235-238 and then 243-247. NodeID 3 also uses
        ' SrNo 235-238, so in Setting SrNo is distinct only within one NodeID, not across the
        ' whole table.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (1, 235, 1, 0, '','ContactModify','ContactList', '', '', '', '', '','Contact','ContactAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (1, 236, 1, 0, '','ContactGrpModify','ContactGrpList', '', '', '', '', '','Contact Group','ContactGrpAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (1, 237, 1, 0, '','CurrencyModify','CurrencyList', '', '', '', '', '','Currency','CurrencyAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (1, 238, 1, 0, '','CurrencyCoversionModify','CurrencyCoversionList', '', '', '', '', '','Currency Coversion','CurrencyCoversion')"
        ExecuteOnConnection(StrQuery, 0)

        ' State starts the second run at SrNo 243. SrNo 239-242 are not used by any NodeID 1 row
        ' in this sub.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (1, 243, 1, 0, '','StateModify','StateList', '', '', '', '', '','State','StateAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (1, 244, 1, 0, '','CityModify','CityList', '', '', '', '', '','City','CityAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (1, 245, 1, 0, '','CountryModify','CountryList', '', '', '', '', '','Country','CountryAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (1, 246, 1, 0, '','TransportModify','TransportList', '', '', '', '', '','Transport','TransportAdd')"
        ExecuteOnConnection(StrQuery, 0)

        ' Bin at SrNo 247 is the last NodeID 1 row. The NodeID 2 rows that follow restart SrNo at
        ' 21.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (1, 247, 1, 0, '','BinModify','BinList', '', '', '', '', '','Bin','BinAdd')"
        ExecuteOnConnection(StrQuery, 0)

        'Purchase  
        '------------------------------------------

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (2, 21, 4, 0, '','PurchRequisitionMod','PurchRequisitionList', '', '', '', '', '','Purchase Requisition','PurchRequisitionAdd')"
        ExecuteOnConnection(StrQuery, 0)


        ' EditionType 3 here, as on Purchase Order, Sale Quotation, Sale Order, Packing List,
        ' Material Receipt and Production. Grp stays 0 on every NodeID 2 row.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (2, 22, 3, 0, '','PurchQuotationMod','PurchQuotationList', '', '', '', '', '','Purchase Quotation','PurchQuotationAdd')"
        ExecuteOnConnection(StrQuery, 0)


        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (2, 23, 3, 0, '','PurchOrderMod','PurchOrderList', '', '', '', '', '','Purchase Order','PurchOrderAdd')"
        ExecuteOnConnection(StrQuery, 0)

        ' The SrNo values in this block do not line up with EditionSetting. Purchase is SrNo 24
        ' here but SrNo 21 with TagName PURCHASE there, so the two tables cannot be paired on SrNo
        ' for voucher rows.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (2, 24, 2, 0, '','PurcMod','PurcList', '', '', '', '', '','Purchase','PurcAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (2, 25, 2, 0, '','PurchReturnMod','PurchReturnList', '', '', '', '', '','Purchase Return','PurchReturnAdd')"
        ExecuteOnConnection(StrQuery, 0)

        'Sales

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (2, 26, 3, 0, '','SaleQuotationMod','SaleQuotationList', '', '', '', '', '','Sale Quotation','SaleQuotationAdd')"
        ExecuteOnConnection(StrQuery, 0)

        ' Open Sales Order has no row in EditionSetting. It takes EditionType 4, as do Purchase
        ' Requisition, Open Purchase Order and several other rows in this block.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (2, 27, 4, 0, '','OpenSalesOrderMod','OpenSalesOrderList', '', '', '', '', '','Open Sales Order','OpenSalesOrderAdd')"
        ExecuteOnConnection(StrQuery, 0)


        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (2, 28, 3, 0, '','SaleOrderMod','SaleOrderList', '', '', '', '', '','Sale Order','SaleOrderAdd')"
        ExecuteOnConnection(StrQuery, 0)

        ' Sales is the only NodeID 2 row with EditionType 1. The rest use 2, 3 or 4.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (2, 29, 1, 0, '','SalesMod','SalesList', '', '', '', '', '','Sales','SalesAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (2, 30, 3, 0, '','PackingListMod','PackingListList', '', '', '', '', '','Packing List','PackingListAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (2, 31, 2, 0, '','SalesRetMod','SalesRetList', '', '', '', '', '','Sale Return','SalesRetAdd')"
        ExecuteOnConnection(StrQuery, 0)


        'misc and Final 
        'Receipt 
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (2, 32, 2, 0, '','RecMod','RecList', '', '', '', '', '','Receipt','RecAdd')"
        ' Receipt, Payment, Journal, Contra, Debit Note and Credit Note all take EditionType 2 and
        ' follow the Mod, List, Add tag pattern with short stems such as Rec, Pay and Jour.
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (2, 33, 2, 0, '','PayMod','PayList', '', '', '', '', '','Payment','PayAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (2, 34, 2, 0, '','JourMod','JourList', '', '', '', '', '','Journal','JourAdd')"
        ExecuteOnConnection(StrQuery, 0)


        ' Open Purchase Order sits between Journal and Contra in SrNo order. Where a row appears
        ' in this sequence is fixed only by its SrNo literal, since statements carry no other
        ' ordering value.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (2, 35, 4, 0, '','OpenPurchaseOrderMod','OpenPurchaseOrderList', '', '', '', '', '','Open Purchase Order','OpenPurchaseOrderAdd')"
        ExecuteOnConnection(StrQuery, 0)


        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (2, 36, 2, 0, '','ContraMod','ContraList', '', '', '', '', '','Contra','ContraAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (2, 37, 2, 0, '','DrNoteMod','DrNoteList', '', '', '', '', '','Debit Note','DrNoteAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (2, 38, 2, 0, '','CrNoteMod','CrNoteList', '', '', '', '', '','Credit Note','CrNoteAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (2, 39, 4, 0, '','GatePassInMod','GatePassInList', '', '', '', '', '','Gate Pass In','GatePassInAdd')"
        ExecuteOnConnection(StrQuery, 0)


        ' For Material Receipt the tag stem is MatRet, giving MatRetMod, MatRetList and MatRetAdd.
        ' Lookups must use these exact strings, which are not built from the Name.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (2, 40, 3, 0, '','MatRetMod','MatRetList', '', '', '', '', '','Material Receipt','MatRetAdd')"
        ExecuteOnConnection(StrQuery, 0)


        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (2, 41, 4, 0, '','QCMaterialInMod','QCMaterialInList', '', '', '', '', '','QC Material In','QCMaterialInAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (2, 42, 4, 0, '','QCMaterialOutMod','QCMaterialOutList', '', '', '', '', '','QC Material Out','QCMaterialOutAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (2, 43, 4, 0, '','MatIssueMod','MatIssueList', '', '', '', '', '','Material Issue','MatIssueAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (2, 44, 4, 0, '','GatePassOutMod','GatePassOutList', '', '', '', '', '','Gate Pass Out','GatePassOutAdd')"
        ExecuteOnConnection(StrQuery, 0)


        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (2, 45, 4, 0, '','IndentMod','IndentList', '', '', '', '', '','Indent','IndentAdd')"
        ExecuteOnConnection(StrQuery, 0)

        ' Stock Transfer and Stock Journal take EditionType 2 with the stems StkTrans and
        ' StkJournal. The Production row between them takes EditionType 3.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (2, 46, 2, 0, '','StkTransMod','StkTransList', '', '', '', '', '','Stock Transfer','StkTransAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (2, 47, 4, 0, '','PStkVerificationMod','PStkVerificationList', '', '', '', '', '','PStk Verification','PStkVerificationAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (2, 48, 4, 0, '','WorkOrderMod','WorkOrderList', '', '', '', '', '','Work Order','WorkOrderAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (2, 49, 3, 0, '','ProductionMod','ProductionList', '', '', '', '', '','Production','ProductionAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (2, 50, 2, 0, '','StkJournalMod','StkJournalList', '', '', '', '', '','Stock Journal','StkJournalAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (2, 51, 4, 0, '','UnassembleMod','UnassembleList', '', '', '', '', '','Unassemble','UnassembleAdd')"
        ExecuteOnConnection(StrQuery, 0)


        'new add
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (2, 52, 4, 0, '','IntChallanOutMod','IntChallanOutList', '', '', '', '', '','Internal Challan Out (ICO)','IntChallanOutAdd')"
        ExecuteOnConnection(StrQuery, 0)


        ' Internal Challan In at SrNo 53 is the last NodeID 2 row. NodeID 3 then restarts at SrNo
        ' 50, so SrNo 50-53 occur under both NodeIDs.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (2, 53, 4, 0, '','IntChallanInMod','IntChallanInList', '', '', '', '', '','Internal Challan In (ICI)','IntChallanInAdd')"
        ExecuteOnConnection(StrQuery, 0)

        ' In report rows, Caption holds the heading on the first row of each group and '' on the
        ' rest, while PrntGrp repeats the top heading on every row. 'Final Accounts' fills both
        ' columns here and PrntGrp only on the next two rows.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 50, 1, 0, 'Final Accounts','Final Accounts', '', '', '', '', '', '','Balance Sheet','BalanceSheet')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 51, 1, 0,'','Final Accounts', '', '', '', '', '', '','Trading/Mfg Account','TradingAccount')"
        ExecuteOnConnection(StrQuery, 0)

        ' SrNo is written as 51.1, the only fractional SrNo in the sub. Compared numerically, it
        ' places the Profit & Loss row between Trading/Mfg Account (51) and the first Trail
        ' Balance row (52).
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 51.1, 1, 0, '','Final Accounts', '', '', '', '', '', '','Profit & Loss A/c','ProfitAndLoss')"
        ExecuteOnConnection(StrQuery, 0)

        ' These rows fill deeper levels: PrntGrp 'Final Accounts', SubGrp 'Trail Balance', and
        ' SubGrp1 and SubGrp2 both 'Opening Trial Balances', leaving SubGrp3-5 empty. Grp is 2 on
        ' the three opening rows and 3 on the six closing rows, although both sets fill SubGrp
        ' through SubGrp2.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 52, 1, 2,'Trail Balance >>Opening Trial','Final Accounts','Trail Balance','Opening Trial Balances','Opening Trial Balances', '', '', '','Alphabetical','OpnTrialAlphabetical')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 53, 1, 2, '','Final Accounts','Trail Balance','Opening Trial Balances','Opening Trial Balances', '', '', '','Grouped','OpnTrialGrouped')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 54, 1, 2, '','Final Accounts','Trail Balance','Opening Trial Balances','Opening Trial Balances', '', '', '','Hierarchical','OpnTrialHierarchical')"
        ExecuteOnConnection(StrQuery, 0)

        ' On the closing rows SubGrp1 stays fixed, and SubGrp2 names the variant: Alphabetical,
        ' Grouped or Hierarchical. The SubGrp1 text 'Closing Trial  Balances' has two spaces after
        ' Trial on all six rows, so it compares equal among them but not to a single-spaced
        ' spelling.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 55, 1, 3,'Trail Balance >> Closing Trial - Alphabetical','Final Accounts','Trail Balance','Closing Trial  Balances','Closing Trial - Alphabetical', '', '', '','Balances Only','BalancesOnly')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 56, 1, 3, '','Final Accounts','Trail Balance','Closing Trial  Balances','Closing Trial - Alphabetical', '', '', '','Detailed','ClosingTrialAlphabetical')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 57, 1, 3,'Trail Balance >>Closing Trial - Grouped','Final Accounts','Trail Balance','Closing Trial  Balances','Closing Trial - Grouped', '', '', '','Balance Only','ClosingTrialGrpBalance')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 58, 1, 3, '','Final Accounts','Trail Balance','Closing Trial  Balances','Closing Trial - Grouped', '', '', '','Detailed','ClosingTrialDetailed')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 59, 1, 3,'Trail Balance >>Closing Trial - Hierarchical','Final Accounts','Trail Balance','Closing Trial  Balances','Closing Trial - Hierarchical', '', '', '','Balance Only','ClosingTrialHierarchicalBalanceOnly')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 60, 1, 3, '','Final Accounts','Trail Balance','Closing Trial  Balances','Closing Trial - Hierarchical', '', '', '','Detailed','ClosingTrialHierarchicalDetailed')"
        ExecuteOnConnection(StrQuery, 0)

        ' Account Books covers SrNo 61-76. Five plain Grp 0 rows come first, then eleven Grp 1
        ' rows whose SubGrp is 'Account Registers'.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 61, 1, 0,'Account Books','Account Books', '', '', '', '', '', '','Day Book','DayBook')"
        ExecuteOnConnection(StrQuery, 0)

        ' Day Book (profeshional) has EditionType 4, while the Day Book, Ledger, Mutli Currency
        ' Ledger and Daily Balances rows around it have EditionType 1.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 62, 4, 0, '','Account Books', '', '', '', '', '', '','Day Book (profeshional)','DayBookprofeshional')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 63, 1, 0, '','Account Books', '', '', '', '', '', '','Ledger','Ledger')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 64, 1, 0, '','Account Books', '', '', '', '', '', '','Mutli Currency Ledger','MutliCurrencyLedger')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 65, 1, 0, '','Account Books', '', '', '', '', '', '','Daily Balances','DailyBalances')"
        ExecuteOnConnection(StrQuery, 0)

        ' The register rows set Grp 1 and fill SubGrp with 'Account Registers'. The Caption path
        ' is stored on this first row only. Sales Register alone has EditionType 1; SrNo 67-76 use
        ' 2.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 66, 1, 1,'Account Books >> Account Registers','Account Books','Account Registers', '', '', '', '', '','Sales Register','SalesRegister')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 67, 2, 1, '','Account Books','Account Registers', '', '', '', '', '','Purchase Register','PurchaseRegister')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 68, 2, 1, '','Account Books','Account Registers', '', '', '', '', '','Sales Return Register','SalesReturnRegister')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 69, 2, 1, '','Account Books','Account Registers', '', '', '', '', '','Purchase Return Register','PurchaseReturnRegister')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 70, 2, 1, '','Account Books','Account Registers', '', '', '', '', '','Payment Register','PaymentRegister')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 71, 2, 1, '','Account Books','Account Registers', '', '', '', '', '','Receipt Register','ReceiptRegister')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 72, 2, 1, '','Account Books','Account Registers', '', '', '', '', '','Journal Register','JournalRegister')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 73, 2, 1, '','Account Books','Account Registers', '', '', '', '', '','Contra Register','ContraRegister')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 74, 2, 1, '','Account Books','Account Registers', '', '', '', '', '','Debit Note Register','DebitNoteRegister')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 75, 2, 1, '','Account Books','Account Registers', '', '', '', '', '','Credit Note Register','CreditNoteRegister')"
        ExecuteOnConnection(StrQuery, 0)

        ' Pending PDC at SrNo 76 is the last Account Registers row. Its TagName PDCReport does not
        ' follow the Name-without-spaces form used by the other registers.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 76, 2, 1, '','Account Books','Account Registers', '', '', '', '', '','Pending PDC','PDCReport')"
        ExecuteOnConnection(StrQuery, 0)

        ' Outstanding Analysis covers SrNo 77-84 with Grp 0. EditionType is 4 on Bills Payable and
        ' Ageing (Payable) and 1 on the other six rows.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 77, 1, 0,'Outstanding Analysis','Outstanding Analysis', '', '', '', '', '', '','Bills Receivable','OutstandingBillsReceivable')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 78, 4, 0, '','Outstanding Analysis', '', '', '', '', '', '','Bills Payable','OutstandingBillsPayable')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 79, 1, 0, '','Outstanding Analysis', '', '', '', '', '', '','Ageing (Receivables)','AgeingReceivables')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 80, 4, 0, '','Outstanding Analysis', '', '', '', '', '', '','Ageing (Payable)','AgeingPayable')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 81, 1, 0, '','Outstanding Analysis', '', '', '', '', '', '','On Account Entries','OnAccountEntries')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 82, 1, 0, '','Outstanding Analysis', '', '', '', '', '', '','Bill Reference Details','BillReferenceDetails')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 83, 1, 0, '','Outstanding Analysis', '', '', '', '', '', '','Bills Summary','BillsSummary')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 84, 1, 0, '','Outstanding Analysis', '', '', '', '', '', '','Bill Wise Statement','BillWiseStatement')"
        ExecuteOnConnection(StrQuery, 0)

        ' Interest Calculation covers SrNo 85-88, all with EditionType 4. 'Bills Receivable' and
        ' 'Bills Payable' reappear here with TagNames BillsReceivable and BillsPayable, which
        ' differ from the Outstanding tags at SrNo 77 and 78.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 85, 4, 0,'Interest Calculation','Interest Calculation', '', '', '', '', '', '','Product Basis','ProductBasis')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 86, 4, 0, '','Interest Calculation', '', '', '', '', '', '','Mahajani','Mahajani')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 87, 4, 0, '','Interest Calculation', '', '', '', '', '', '','Bills Receivable','BillsReceivable')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 88, 4, 0, '','Interest Calculation', '', '', '', '', '', '','Bills Payable','BillsPayable')"
        ExecuteOnConnection(StrQuery, 0)

        ' Stock Status covers SrNo 89-94 here and resumes at 95-102 near the end of the sub, after
        ' the Credit Limit row. Statement order does not change a stored SrNo, so those later
        ' statements can be moved without altering their values.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 89, 4, 0,'Stock Status','Stock Status', '', '', '', '', '', '','Stock Status(HSN Code-Wise)','StockStatusHSNCode-Wise')"
        ExecuteOnConnection(StrQuery, 0)


        ' Opening Stock - Grouped and Opening Stock - Hierarchical take Grp 1 with SubGrp 'Opening
        ' Stock'. The three alphabetical variants that follow take Grp 2 and add SubGrp1.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 90, 4, 1,'Stock Status >> Opening Stock','Stock Status','Opening Stock', '', '', '', '', '','Opening Stock - Grouped','OpeningStockGrouped')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 91, 4, 1, '','Stock Status','Opening Stock', '', '', '', '', '','Opening Stock - Hierarchical','OpeningStockHierarchical')"
        ExecuteOnConnection(StrQuery, 0)

        ' Caption here is the unquoted SQL keyword NULL, not an empty string. It is the only
        ' Setting row in this sub whose Caption is not a quoted literal.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 92, 4, 2, NULL,'Stock Status','Opening Stock','Opening Stock - Alphabetical', '', '', '', '','Balances Only','OpeningStockAlphabeticalBalancesOnly')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 93, 4, 2, '','Stock Status','Opening Stock','Opening Stock - Alphabetical', '', '', '', '','Detailed','OpeningStockAlphabeticalDetailed')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 94, 4, 2, '','Stock Status','Opening Stock','Opening Stock - Alphabetical', '', '', '', '','Columnar','OpeningStockAlphabeticalColumnar')"
        ExecuteOnConnection(StrQuery, 0)

        ' Inventory Books covers SrNo 103-126. In EditionSetting the same Day Book entry is SrNo
        ' 101, so report SrNo values differ between the two tables.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 103, 4, 0,'Inventory Books','Inventory Books', '', '', '', '', '', '','Day Book','InventoryBooksDayBook')"
        ExecuteOnConnection(StrQuery, 0)


        ' Stock Ledger covers SrNo 104-109 with Grp 1. Only this Item - Wise row has EditionType
        ' 1; the other five use 4.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 104, 1, 1,'Inventory Books >> Stock Ledger','Inventory Books','Stock Ledger', '', '', '', '', '','Item - Wise','StockLedgerItemWise')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 105, 4, 1, '','Inventory Books','Stock Ledger', '', '', '', '', '','Merged Items','MergedItems')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 106, 4, 1, '','Inventory Books','Stock Ledger', '', '', '', '', '','Bill Sundry Ledger','BillSundryLedger')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 107, 4, 1, '','Inventory Books','Stock Ledger', '', '', '', '', '','Item Day Book','ItemDayBook')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 108, 4, 1, '','Inventory Books','Stock Ledger', '', '', '', '', '','Item MC Ledger','ItemMCLedger')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 109, 4, 1, '','Inventory Books','Stock Ledger', '', '', '', '', '','Material Centre','StockLedgerMaterialCentre')"
        ExecuteOnConnection(StrQuery, 0)


        ' The ten Standard register rows here (SrNo 110-119) are Sales, Purchase, their two
        ' returns, Receipt, Payment, Journal, Contra, Debit Note and Credit Note. The
        ' EditionSetting Standard block at SrNo 108-117 lists a different set that ends with Stock
        ' Journal Register.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 110, 4, 1,'Inventory Books >> Inventory Registers (Standard)','Inventory Books','Inventory Registers (Standard)', '', '', '', '', '','Sales Register','InvRegStdSalesRegister')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 111, 4, 1, '','Inventory Books','Inventory Registers (Standard)', '', '', '', '', '','Purchase Register','InvRegStdPurchaseRegister')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 112, 4, 1, '','Inventory Books','Inventory Registers (Standard)', '', '', '', '', '','Sales Return Register','InvRegStdSalesReturnRegister')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 113, 4, 1, '','Inventory Books','Inventory Registers (Standard)', '', '', '', '', '','Purchase Return Register','InvRegStdPurchaseReturnRegister')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 114, 4, 1, '','Inventory Books','Inventory Registers (Standard)', '', '', '', '', '','Receipt Register','InvRegStdReceiptRegister')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 115, 4, 1, '','Inventory Books','Inventory Registers (Standard)', '', '', '', '', '','Payment Register','InvRegStdPaymentRegister')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 116, 4, 1, '','Inventory Books','Inventory Registers (Standard)', '', '', '', '', '','Journal Register','InvRegStdJournalRegister')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 117, 4, 1, '','Inventory Books','Inventory Registers (Standard)', '', '', '', '', '','Contra Register','InvRegStdContraRegister')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 118, 4, 1, '','Inventory Books','Inventory Registers (Standard)', '', '', '', '', '','Debit Note Register','InvRegStdDebitNoteRegister')"
        ExecuteOnConnection(StrQuery, 0)


        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 119, 4, 1, '','Inventory Books','Inventory Registers (Standard)', '', '', '', '', '','Credit Note Register','InvRegStdStockCreditNoteRegister')"
        ExecuteOnConnection(StrQuery, 0)

        ' Inventory Registers (Columnar) covers SrNo 120-126, seven rows. Each tag has the prefix
        ' InvRegCol, which keeps them distinct from the InvRegStd tags that share their Names.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 120, 4, 1,'Inventory Books >> Inventory Registers (Columnar)','Inventory Books','Inventory Registers (Columnar)', '', '', '', '', '','Sales Register','InvRegColSalesRegister')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 121, 4, 1, '','Inventory Books','Inventory Registers (Columnar)', '', '', '', '', '','Purchase Register','InvRegColPurchaseRegister')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 122, 4, 1, '','Inventory Books','Inventory Registers (Columnar)', '', '', '', '', '','Sales Return Register','InvRegColSalesReturnRegister')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 123, 4, 1, '','Inventory Books','Inventory Registers (Columnar)', '', '', '', '', '','Purchase Return Register','InvRegColPurchaseReturnRegister')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 124, 4, 1, '','Inventory Books','Inventory Registers (Columnar)', '', '', '', '', '','Material Issue Register','InvRegColMaterialIssueRegister')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 125, 4, 1, '','Inventory Books','Inventory Registers (Columnar)', '', '', '', '', '','Material Receipt Register','InvRegColMaterialReceiptRegister')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 126, 4, 1, '','Inventory Books','Inventory Registers (Columnar)', '', '', '', '', '','Stock Transfer Register','InvRegColStockTransferRegister')"
        ExecuteOnConnection(StrQuery, 0)

        ' Inventory Summary covers SrNo 127-142. Daily Balances is the only EditionType 1 row
        ' here, and its TagName ItemDailyBalances keeps it apart from the DailyBalances tag at
        ' SrNo 65.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 127, 1, 0,'Inventory Summary','Inventory Summary', '', '', '', '', '', '','Daily Balances','ItemDailyBalances')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 128, 4, 0, '','Inventory Summary', '', '', '', '', '', '','Daily Summary','DailySummary')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 129, 4, 0, '','Inventory Summary', '', '', '', '', '', '','Transaction Summary','TransactionSummary')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 130, 4, 0, '','Inventory Summary', '', '', '', '', '', '','Min./Max. Balances','MinMaxBalances')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 131, 4, 0, '','Inventory Summary', '', '', '', '', '', '','Check Negative Stock','CheckNegativeStock')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 132, 4, 0, '','Inventory Summary', '', '', '', '', '', '','Unmoved Items','UnmovedItems')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 133, 4, 0, '','Inventory Summary', '', '', '', '', '', '','Item-Wise Discount','ItemWiseDiscount')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 134, 4, 0, '','Inventory Summary', '', '', '', '', '', '','Stock Ageing FIFO Basis','StockAgeingFIFOBasis')"
        ExecuteOnConnection(StrQuery, 0)

        ' Monthly Summary, Consolidated Summary, Item Critical Level and Vendor Stock Details
        ' switch to Grp 1 and name their sub-heading in SubGrp. Each sub-heading's Caption path
        ' appears on its first row only.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 135, 4, 1,'Inventory Summary >> Monthly Summary','Inventory Summary','Monthly Summary', '', '', '', '', '','Vertical','InventorySummaryVertical')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 136, 4, 1, '','Inventory Summary','Monthly Summary', '', '', '', '', '','Horizontal','MonthlySummaryHorizontal')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 137, 4, 1,'Inventory Summary >> Consolidated Summary','Inventory Summary','Consolidated Summary', '', '', '', '', '','Item - Wise','ConsolidatedSummaryItemWise')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 138, 4, 1, '','Inventory Summary','Consolidated Summary', '', '', '', '', '','Item Group - Wise','ItemGroupWise')"
        ExecuteOnConnection(StrQuery, 0)

        ' The three Item Critical Level rows (139-141) share SubGrp 'Item Critical Level' and
        ' differ in Name and TagName, with the ItemCritical prefix on each tag.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 139, 4, 1,'Inventory Summary >> Item Critical Level','Inventory Summary','Item Critical Level', '', '', '', '', '','Minimum Level','ItemCriticalMinimumLevel')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 140, 4, 1, '','Inventory Summary','Item Critical Level', '', '', '', '', '','Maximum Level','ItemCriticalMaximumLevel')"
        ExecuteOnConnection(StrQuery, 0)


        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 141, 4, 1, '','Inventory Summary','Item Critical Level', '', '', '', '', '','Reorder Level','ItemCriticalReorderLevel')"
        ExecuteOnConnection(StrQuery, 0)

        ' Vendor Stock Details has a single row, SrNo 142, so its Caption and SubGrp both sit on
        ' this one row.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 142, 4, 1,'Inventory Summary >> Vendor Stock Details','Inventory Summary','Vendor Stock Details', '', '', '', '', '','Vendor-Item Wise Stock','InventorySummaryVendorItemWiseStock')"
        ExecuteOnConnection(StrQuery, 0)


        ' MIS Reports covers SrNo 143-151, all with EditionType 1. Five plain rows come first,
        ' then four Profitability rows at Grp 1.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 143, 1, 0,'MIS Reports','MIS Reports', '', '', '', '', '', '','Cash Flow','CashFlow')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 144, 1, 0, '','MIS Reports', '', '', '', '', '', '','Funds Flow','FundsFlow')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 145, 1, 0, '','MIS Reports', '', '', '', '', '', '','Ratio Analysis','RatioAnalysis')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 146, 1, 0, '','MIS Reports', '', '', '', '', '', '','Multi Company Results','MultiCompanyResults')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 147, 1, 0, '','MIS Reports', '', '', '', '', '', '','Party Abstract','PartyAbstract')"
        ExecuteOnConnection(StrQuery, 0)

        ' The four Profitability rows (148-151) share SubGrp 'Profitability Report'. Their tags
        ' take the Profitability prefix, so 'Item - Wise' here is ProfitabilityItemWise rather
        ' than a bare name.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 148, 1, 1,'MIS Reports >> Profitability Report','MIS Reports','Profitability Report', '', '', '', '', '','Bill - Wise','ProfitabilityBillWise')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 149, 1, 1, '','MIS Reports','Profitability Report', '', '', '', '', '','Party - Wise','ProfitabilityPartyWise')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 150, 1, 1, '','MIS Reports','Profitability Report', '', '', '', '', '','MC - Wise','ProfitabilityMCWise')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 151, 1, 1, '','MIS Reports','Profitability Report', '', '', '', '', '','Item - Wise','ProfitabilityItemWise')"
        ExecuteOnConnection(StrQuery, 0)

        ' Check List covers SrNo 152-160 with EditionType 1. Four Grp 0 rows come first, then five
        ' Voucher Numbering rows at Grp 1.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 152, 1, 0,'Check List','Check List', '', '', '', '', '', '','Master Statistic','MasterStatistic')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 153, 1, 0, '','Check List', '', '', '', '', '', '','Vouchers Statistics','VouchersStatistics')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 154, 1, 0, '','Check List', '', '', '', '', '', '','List of Blocked Masters','ListofBlockedMasters')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 155, 1, 0, '','Check List', '', '', '', '', '', '','List of De - Activated Masters','ListofDeActivatedMasters')"
        ExecuteOnConnection(StrQuery, 0)

        ' The Voucher Numbering tags drop the trailing 'Nos.' punctuation, as in BlankVoucherNos,
        ' while Name keeps it.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 156, 1, 1,'Check List >> Voucher Numbering Reports','Check List','Voucher Numbering Reports', '', '', '', '', '','Blank Voucher Nos.','BlankVoucherNos')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 157, 1, 1, '','Check List','Voucher Numbering Reports', '', '', '', '', '','Duplicate Voucher Nos.','DuplicateVoucherNos')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 158, 1, 1, '','Check List','Voucher Numbering Reports', '', '', '', '', '','Missing Voucher Nos.','MissingVoucherNos')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 159, 1, 1, '','Check List','Voucher Numbering Reports', '', '', '', '', '','Unsequenced Voucher Nos.','UnsequencedVoucherNos')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 160, 1, 1, '','Check List','Voucher Numbering Reports', '', '', '', '', '','Cancelled Voucher Nos.','CancelledVoucherNos')"
        ExecuteOnConnection(StrQuery, 0)

        ' Sales Analysis covers SrNo 161-192: twelve plain rows (161-172) and four five-row
        ' sub-headings. EditionType mixes 1 and 4 across the plain rows.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 161, 1, 0,'Sales Analysis','Sales Analysis', '', '', '', '', '', '','Item Wise - Party Wise','SalesItemWisePartyWise')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 162, 1, 0, '','Sales Analysis', '', '', '', '', '', '','Party Wise - Item Wise','SalesPartyWiseItemWise')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 163, 1, 0, '','Sales Analysis', '', '', '', '', '', '','One Party - All Items','SalesOnePartyAllItems')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 164, 4, 0, '','Sales Analysis', '', '', '', '', '', '','One Party - Group of Items','SalesOnePartyGroupofItems')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 165, 4, 0, '','Sales Analysis', '', '', '', '', '', '','One Party - All Item Groups','SalesOnePartyAllItemGroups')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 166, 4, 0, '','Sales Analysis', '', '', '', '', '', '','One Party Group - All Items','SalesOnePartyGroupAllItems')"
        ExecuteOnConnection(StrQuery, 0)

        ' 'One Party Group - Group of Items' here, and 'One Item Group - Group of Parties' at SrNo
        ' 172, have no equivalent among the EditionSetting Sales Analysis rows. That is why the
        ' plain block has twelve rows here against ten there.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 167, 4, 0, '','Sales Analysis', '', '', '', '', '', '','One Party Group - Group of Items','SalesOnePartyGroupGroupItems')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 168, 1, 0, '','Sales Analysis', '', '', '', '', '', '','One Item - All Parties','SalesOneItemAllParties')"
        ExecuteOnConnection(StrQuery, 0)


        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 169, 1, 0, '','Sales Analysis', '', '', '', '', '', '','One Item - Group of Parties','SalesOneItemGroupofParties')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 170, 4, 0, '','Sales Analysis', '', '', '', '', '', '','One Item - All Party Groups','SalesOneItemAllPartyGroups')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 171, 4, 0, '','Sales Analysis', '', '', '', '', '', '','One Item Group - All Parties','SalesOneItemGroupAllParties')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 172, 4, 0, '','Sales Analysis', '', '', '', '', '', '','One Item Group - Group of Parties','SalesOneItemGroupGroupParties')"
        ExecuteOnConnection(StrQuery, 0)

        ' In the Item - Wise and Party - Wise sub-headings, the three Standard rows use
        ' EditionType 1 and the two Columnar rows use 4. The Item Group and Party Group
        ' sub-headings use 4 on every row.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 173, 1, 1,'Sales Analysis >> Item - Wise','Sales Analysis','Item - Wise', '', '', '', '', '','Standard - Date/Voucher - Wise','SalesItemWiseStandardDateVoucherWise')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 174, 1, 1, '','Sales Analysis','Item - Wise', '', '', '', '', '','Standard - Monthly','SalesItemWiseStandardMonthly')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 175, 1, 1, '','Sales Analysis','Item - Wise', '', '', '', '', '','Standard - Quarterly','SalesItemWiseStandardQuarterly')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 176, 4, 1, '','Sales Analysis','Item - Wise', '', '', '', '', '','Columnar (Self Configured)','SalesItemWiseColumnarSelfConfigured')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 177, 4, 1, '','Sales Analysis','Item - Wise', '', '', '', '', '','Columnar (Auto Configured)','SalesItemWiseColumnarAutoConfigured')"
        ExecuteOnConnection(StrQuery, 0)


        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 178, 1, 1,'Sales Analysis >> Party - Wise','Sales Analysis','Party - Wise', '', '', '', '', '','Standard - Date/Voucher - Wise','SalesPartyWiseStandardDateVoucherWise')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 179, 1, 1, '','Sales Analysis','Party - Wise', '', '', '', '', '','Standard - Monthly','SalesPartyWiseStandardMonthly')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 180, 1, 1, '','Sales Analysis','Party - Wise', '', '', '', '', '','Standard - Quarterly','SalesPartyWiseStandardQuarterly')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 181, 4, 1, '','Sales Analysis','Party - Wise', '', '', '', '', '','Columnar (Self Configured)','SalesPartyWiseColumnarSelfConfigured')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 182, 4, 1, '','Sales Analysis','Party - Wise', '', '', '', '', '','Columnar (Auto Configured)','SalesPartyWiseColumnarAutoConfigured')"
        ExecuteOnConnection(StrQuery, 0)

        ' The Item Group - Wise sub-heading covers SrNo 183-187. Its TagNames are stored exactly
        ' as written, including the embedded spaces in some of them.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 183, 4, 1,'Sales Analysis >> Item Group - Wise','Sales Analysis','Item Group - Wise', '', '', '', '', '','Standard - Date Range','SalesItemGroupWiseStandardDate Range')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 184, 4, 1, '','Sales Analysis','Item Group - Wise', '', '', '', '', '','Standard - Monthly','SalesItemGroupWiseStandardMonthly')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 185, 4, 1, '','Sales Analysis','Item Group - Wise', '', '', '', '', '','Standard - Quarterly','SalesItemGroupWiseStandardQuarterly')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 186, 4, 1, '','Sales Analysis','Item Group - Wise', '', '', '', '', '','Columnar (Self Configured)','SalesItemGroupWiseColumnarSelf Configured')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 187, 4, 1, '','Sales Analysis','Item Group - Wise', '', '', '', '', '','Columnar (Auto Configured)','SalesItemGroupWiseColumnarAuto Configured')"
        ExecuteOnConnection(StrQuery, 0)


        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 188, 4, 1,'Sales Analysis >> Party Group - Wise','Sales Analysis','Party Group - Wise', '', '', '', '', '','Standard - Date Range','SalesPartyGroupWiseStandardDate Range')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 189, 4, 1, '','Sales Analysis','Party Group - Wise', '', '', '', '', '','Standard - Monthly','SalesPartyGroupWiseStandardMonthly')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 190, 4, 1, '','Sales Analysis','Party Group - Wise', '', '', '', '', '','Standard - Quarterly','SalesPartyGroupWiseStandardQuarterly')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 191, 4, 1, '','Sales Analysis','Party Group - Wise', '', '', '', '', '','Columnar (Self Configured)','SalesPartyGroupWiseColumnarSelf Configured')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 192, 4, 1, '','Sales Analysis','Party Group - Wise', '', '', '', '', '','Columnar (Auto Configured)','SalesPartyGroupWiseColumnarAuto Configured')"
        ExecuteOnConnection(StrQuery, 0)

        ' Purchase Analysis covers SrNo 193-220, with EditionType 4 on every row. Eight plain rows
        ' are followed by four five-row sub-headings, mirroring the Sales block without its two
        ' 'Group of' extras.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 193, 4, 0,'Purchase Analysis','Purchase Analysis', '', '', '', '', '', '','One Party - All Items','PurchaseOnePartyAllItems')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 194, 4, 0, '','Purchase Analysis', '', '', '', '', '', '','One Party - Group of Items','PurchaseOnePartyGroupofItems')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 195, 4, 0, '','Purchase Analysis', '', '', '', '', '', '','One Party - All Item Groups','PurchaseOnePartyAllItemGroups')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 196, 4, 0, '','Purchase Analysis', '', '', '', '', '', '','One Party Group - All Items','PurchaseOne Party Group - All Items')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 197, 4, 0, '','Purchase Analysis', '', '', '', '', '', '','One Item - All Parties','PurchaseOneItemAllParties')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 198, 4, 0, '','Purchase Analysis', '', '', '', '', '', '','One Item - Group of Parties','PurchaseOneItemGroupofParties')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 199, 4, 0, '','Purchase Analysis', '', '', '', '', '', '','One Item - All Party Groups','PurchaseOneItemAllPartyGroups')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 200, 4, 0, '','Purchase Analysis', '', '', '', '', '', '','One Item Group - All Parties','PurchaseOneItemGroupAllParties')"
        ExecuteOnConnection(StrQuery, 0)

        ' The Purchase sub-heading tags use the Purchase prefix in place of Sales, for example
        ' PurchaseItemWiseStandardDateVoucherWise. This keeps them distinct even though the Names
        ' match the Sales rows.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 201, 4, 1,'Purchase Analysis >> Item - Wise','Purchase Analysis','Item - Wise', '', '', '', '', '','Standard - Date/Voucher - Wise','PurchaseItemWiseStandardDateVoucherWise')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 202, 4, 1, '','Purchase Analysis','Item - Wise', '', '', '', '', '','Standard - Monthly','PurchaseItemWiseStandardMonthly')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 203, 4, 1, '','Purchase Analysis','Item - Wise', '', '', '', '', '','Standard - Quarterly','PurchaseItemWiseStandardQuarterly')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 204, 4, 1, '','Purchase Analysis','Item - Wise', '', '', '', '', '','Columnar (Self Configured)','PurchaseItemWiseColumnarSelfConfigured')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 205, 4, 1, '','Purchase Analysis','Item - Wise', '', '', '', '', '','Columnar (Auto Configured)','PurchaseItemWiseColumnarAutoConfigured')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 206, 4, 1,'Purchase Analysis >> Party - Wise','Purchase Analysis','Party - Wise', '', '', '', '', '','Standard - Date/Voucher - Wise','PurchasePartyWiseStandardDateVoucherWise')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 207, 4, 1, '','Purchase Analysis','Party - Wise', '', '', '', '', '','Standard - Monthly','PurchasePartyWiseStandardMonthly')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 208, 4, 1, '','Purchase Analysis','Party - Wise', '', '', '', '', '','Standard - Quarterly','PurchasePartyWiseStandardQuarterly')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 209, 4, 1, '','Purchase Analysis','Party - Wise', '', '', '', '', '','Columnar (Self Configured)','PurchasePartyWiseColumnarSelfConfigured')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 210, 4, 1, '','Purchase Analysis','Party - Wise', '', '', '', '', '','Columnar (Auto Configured)','PurchasePartyWiseColumnarAutoConfigured')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 211, 4, 1,'Purchase Analysis >> Item Group - Wise','Purchase Analysis','Item Group - Wise', '', '', '', '', '','Standard - Date Range','PurchaseItemGroupWiseStandardDateRange')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 212, 4, 1, '','Purchase Analysis','Item Group - Wise', '', '', '', '', '','Standard - Monthly','PurchaseItemGroupWiseStandardMonthly')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 213, 4, 1, '','Purchase Analysis','Item Group - Wise', '', '', '', '', '','Standard - Quarterly','PurchaseItemGroupWiseStandardQuarterly')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 214, 4, 1, '','Purchase Analysis','Item Group - Wise', '', '', '', '', '','Columnar (Self Configured)','PurchaseItemGroupWiseColumnarSelfConfigured')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 215, 4, 1, '','Purchase Analysis','Item Group - Wise', '', '', '', '', '','Columnar (Auto Configured)','PurchaseItemGroupWiseColumnarAutoConfigured')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 216, 4, 1,'Purchase Analysis >> Party Group - Wise','Purchase Analysis','Party Group - Wise', '', '', '', '', '','Standard - Date Range','PurchasePartyGroupWiseStandardDateRange')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 217, 4, 1, '','Purchase Analysis','Party Group - Wise', '', '', '', '', '','Standard - Monthly','PurchasePartyGroupWiseStandardMonthly')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 218, 4, 1, '','Purchase Analysis','Party Group - Wise', '', '', '', '', '','Standard - Quarterly','PurchasePartyGroupWiseStandardQuarterly')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 219, 4, 1, '','Purchase Analysis','Party Group - Wise', '', '', '', '', '','Columnar (Self Configured)','PurchasePartyGroupWiseColumnarSelfConfigured')"
        ExecuteOnConnection(StrQuery, 0)

        ' This row, SrNo 220, ends the Purchase Analysis block. The next statements move to NodeID
        ' 4, and NodeID 3 resumes later at SrNo 229.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 220, 4, 1, '','Purchase Analysis','Party Group - Wise', '', '', '', '', '','Columnar (Auto Configured)','PurchasePartyGroupWiseColumnarAutoConfigured')"
        ExecuteOnConnection(StrQuery, 0)

        'final


        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (4, 221, 1, 0,'Configuration', '','Configuration', '', '', '', '', '','Warning Alarms','WarningAlarams')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (4, 222, 1, 0, '', '','Configuration', '', '', '', '', '','Backup Configuration','BackupConfiguration')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (4, 223, 1, 0, '', '','Configuration', '', '', '', '', '','Ageing Time Slabs Account','AgeSlabsAccount')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (4, 224, 1, 0, '', '','Configuration', '', '', '', '', '','Ageing Time Slabs Inventory','AgeSlabsInventory')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (4, 225, 1, 0, '', '','Configuration', '', '', '', '', '','Barcode Config','BarcodeConfig')"
        ExecuteOnConnection(StrQuery, 0)

        ' UserConfig starts with Caption 'Configuration>>UserConfig' and PrntGrp 'UserConfig'. The
        ' Modify and List rows leave both empty and keep SubGrp 'UserConfig'.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (4, 226, 1, 0,'Configuration>>UserConfig','UserConfig','UserConfig', '', '', '', '', '','Add','UserAdd')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (4, 227, 1, 0, '', '','UserConfig', '', '', '', '', '','Modify','UserModify')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (4, 228, 1, 0, '', '','UserConfig', '', '', '', '', '','List','UserList')"
        ExecuteOnConnection(StrQuery, 0)


        ' NodeID returns to 3 here and SrNo continues from 229. Within NodeID 3 the values
        ' therefore skip 221-228, which are used only by NodeID 4 in this sub.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 229, 1, 0,'GST Reports >> GST Summeries','GST Reports','GST Summeries', '', '', '', '', '','GST Summary','GSTSummary')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 230, 1, 0, '','GST Reports','Item-Wise Sales GST Summary', '', '', '', '', '','Item-Wise Sales GST Summary','ItmWiseSalesGSTSumM')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 231, 1, 0, '','GST Reports','Bill-Wise Sales GST Summary', '', '', '', '', '','Bill-Wise Sales GST Summary','BillWiseSalesGSTSumm')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 232, 1, 0, '','GST Reports','HSN-Wise Sales GST Summary', '', '', '', '', '','HSN-Wise Sales GST Summary','HSNWiseSalesGSTSumm')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 233, 1, 0, '','GST Reports','Sale Type Summary', '', '', '', '', '','Sale Type Summary','SaleTypeSummary')"
        ExecuteOnConnection(StrQuery, 0)

        ' Bank Reconciliation covers SrNo 234-237 with Grp 0. As in the GST block above, SubGrp
        ' repeats the Name on each row.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 234, 1, 0,'Bank Reconciliation >> Bank Reconciliation','Bank Reconciliation','Show All Entries', '', '', '', '', '','Show All Entries','BankAllEntries')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 235, 1, 0, '','Bank Reconciliation','Show Uncleared Entries', '', '', '', '', '','Show Uncleared Entries','BankUnclearEntries')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 236, 1, 0, '','Bank Reconciliation','Show Cleared Entries', '', '', '', '', '','Show Cleared Entries','BankClearEntries')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 237, 1, 0, '','Bank Reconciliation','Reconciliation Statement', '', '', '', '', '','Reconciliation Statement','ReconciliationStatement')"
        ExecuteOnConnection(StrQuery, 0)

        ' Commission Report covers SrNo 238-241 at Grp 1, split into two SubGrp values, 'Voucher
        ' Wise' and 'Item Wise'. Name 'Salesman Wise' occurs under both, with different TagNames.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 238, 1, 1,'Commission Report >>Voucher Wise','Commission Report','Voucher Wise', '', '', '', '', '','Bill Wise','SalemanBillWise')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 239, 1, 1, '','Commission Report','Voucher Wise', '', '', '', '', '','Salesman Wise','SalemanVoucherWise')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 240, 1, 1, '','Commission Report','Item Wise', '', '', '', '', '','Item Wise','SalemanItemWise')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 241, 1, 1, '','Commission Report','Item Wise', '', '', '', '', '','Salesman Wise','SalemanVchItemWise')"
        ExecuteOnConnection(StrQuery, 0)

        ' Credit Limit is a single row at SrNo 242 and has the highest SrNo in NodeID 3. The
        ' statements after it fill in Stock Status SrNo 95-102.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 242, 1, 0,'Credit Limit >> Credit Limit','Credit Limit','Credit Limit', '', '', '', '', '','Credit Limit','PartyWiseCreditLimit')"
        ExecuteOnConnection(StrQuery, 0)

        ' The SrNo values in this last run are inserted in the order 96, 95, 98, 97, 99, 101, 102,
        ' 100, not ascending. Each statement's SrNo literal is what is stored, whatever the order
        ' of the statements.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 96, 1, 1, '','Stock Status','Closing Stock', '', '', '', '', '','Closing Stock - MC Wise','ClosingStockMCWise')"
        ExecuteOnConnection(StrQuery, 0)

        ' This row at SrNo 95 carries the Caption 'Stock Status >> Closing Stock' for the closing
        ' group. It is written after SrNo 96, so the Caption-bearing row is not the first Closing
        ' Stock statement executed.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 95, 1, 1,'Stock Status >> Closing Stock','Stock Status','Closing Stock', '', '', '', '', '','Closing Stock - Group Wise','ClosingStockGroupWise')"
        ExecuteOnConnection(StrQuery, 0)


        ' The Closing Stock - Alphabetical rows (SrNo 97-99) take Grp 2 and fill SubGrp1, in the
        ' same way as the Opening Stock - Alphabetical rows at SrNo 92-94.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 98, 1, 2, '','Stock Status','Closing Stock','Closing Stock - Alphabetical', '', '', '', '','Detailed','ClosingStockAlphabeticalDetailed')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 97, 1, 2, '','Stock Status','Closing Stock','Closing Stock - Alphabetical', '', '', '', '','Balances Only','ClosingStockAlphabeticalBalancesOnly')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 99, 1, 2, '','Stock Status','Closing Stock','Closing Stock - Alphabetical', '', '', '', '','Columnar','ClosingStockAlphabeticalColumnar')"
        ExecuteOnConnection(StrQuery, 0)


        ' In the Closing Stock - Hierarchical group, Detailed (101) and Columnar (102) use
        ' EditionType 4, while Balances Only (100) uses 1 and is inserted after them.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 101, 4, 2, '','Stock Status','Closing Stock','Closing Stock - Hierarchical', '', '', '', '','Detailed','ClosingStockHierarchicalDetailed')"
        ExecuteOnConnection(StrQuery, 0)

        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 102, 4, 2, '','Stock Status','Closing Stock','Closing Stock - Hierarchical', '', '', '', '','Columnar','ClosingStockHierarchicalColumnar')"
        ExecuteOnConnection(StrQuery, 0)

        ' This is the last statement. The sub then returns with no value, and the NodeID 3 Stock
        ' Status rows span SrNo 89-102 with no gaps.
        StrQuery = " INSERT INTO Setting([NodeID],[SrNo],[EditionType],[Grp],[Caption],[PrntGrp],[SubGrp],[SubGrp1],[SubGrp2],[SubGrp3],[SubGrp4],[SubGrp5],[Name],[TagName]) VALUES (3, 100, 1, 2, '','Stock Status','Closing Stock','Closing Stock - Hierarchical', '', '', '', '','Balances Only','ClosingStockHierarchicalBalancesOnly')"
        ExecuteOnConnection(StrQuery, 0)


    End Sub

End Class
