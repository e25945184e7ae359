' Seeds the DisStructure table of a new company database with default rows: a 'Discount 1' and
' 'Discount 2' pair for each master code 501 to 508 under the purchase-bill heading, and a 'Markup
' 1' and 'Markup 2' pair for codes 526 to 532 and 540 under the sales-bill heading. Each row is
' written as a literal INSERT string in iQry and passed to ExecuteOnConnection, a member of the
' partial class CreateCompDB. Only DisCaption, NatureDisc and ValueCalOn change between master
' codes. The other flag columns hold the same values in all 32 rows.
Imports System.Data.OleDb

Partial Public Class CreateCompDB

    ''' <summary>
    ''' Takes no arguments and runs 32 inserts in a fixed order, Srno 1 before Srno 2 for each
    ''' master code. It does not look for existing rows first, so calling it on a table that already
    ''' holds these codes sends the same (Srno, MasterCode) pairs again; whether that fails depends
    ''' on the table's keys.
    ''' </summary>
    Sub InsertDefaultMaster_DisStructure()
        ' iQry is reassigned, not appended to, before every call, so each ExecuteOnConnection call
        ' receives exactly one INSERT statement.
        Dim iQry As String = ""
        'Date-20/06/2011 
        '------------------------------------Purchase Bill
        'PBill - Discount 1, Discount 2
        '------------------------------------
        iQry = " INSERT INTO DisStructure ([Srno],[MasterCode],[DisCaption],[NatureDisc]," & _
               "[ValueCalOn],[AccPost],[AccHeadPost],[AffectCostGoods]," & _
               "[PartyPost],[PartyAccHeadPost]) VALUES (1,501,'Discount 1',0,0,0,0,-1,0,0)"
        ' AffectCostGoods is -1 in every row, the integer value of True in VB. AccPost,
        ' AccHeadPost, PartyPost and PartyAccHeadPost are always 0, and every call passes the same
        ' second argument, 1.
        ExecuteOnConnection(iQry, 1)

        ' Srno numbers the lines inside one MasterCode and matches the digit in the caption, so
        ' (2, 501) and (2, 502) are separate rows.
        iQry = " INSERT INTO DisStructure ([Srno],[MasterCode],[DisCaption],[NatureDisc]," & _
               "[ValueCalOn],[AccPost],[AccHeadPost],[AffectCostGoods]," & _
               "[PartyPost],[PartyAccHeadPost]) VALUES (2,501,'Discount 2',0,0,0,0,-1,0,0)"
        ' The method has no Try block, so an exception from any ExecuteOnConnection call ends it
        ' and the inserts after that call are not attempted.
        ExecuteOnConnection(iQry, 1)

        ' Code 502 differs from 501 only in ValueCalOn, which is 1 instead of 0.
        iQry = " INSERT INTO DisStructure ([Srno],[MasterCode],[DisCaption],[NatureDisc]," & _
               "[ValueCalOn],[AccPost],[AccHeadPost],[AffectCostGoods]," & _
               "[PartyPost],[PartyAccHeadPost]) VALUES (1,502,'Discount 1',0,1,0,0,-1,0,0)"
        ExecuteOnConnection(iQry, 1)

        iQry = " INSERT INTO DisStructure ([Srno],[MasterCode],[DisCaption],[NatureDisc]," & _
               "[ValueCalOn],[AccPost],[AccHeadPost],[AffectCostGoods]," & _
               "[PartyPost],[PartyAccHeadPost]) VALUES (2,502,'Discount 2',0,1,0,0,-1,0,0)"
        ExecuteOnConnection(iQry, 1)

        ' Code 503 repeats the values of 501 exactly, so (NatureDisc 0, ValueCalOn 0) appears
        ' under two purchase codes.
        iQry = " INSERT INTO DisStructure ([Srno],[MasterCode],[DisCaption],[NatureDisc]," & _
               "[ValueCalOn],[AccPost],[AccHeadPost],[AffectCostGoods]," & _
               "[PartyPost],[PartyAccHeadPost]) VALUES (1,503,'Discount 1',0,0,0,0,-1,0,0)"
        ExecuteOnConnection(iQry, 1)

        iQry = " INSERT INTO DisStructure ([Srno],[MasterCode],[DisCaption],[NatureDisc]," & _
               "[ValueCalOn],[AccPost],[AccHeadPost],[AffectCostGoods]," & _
               "[PartyPost],[PartyAccHeadPost]) VALUES (2,503,'Discount 2',0,0,0,0,-1,0,0)"
        ExecuteOnConnection(iQry, 1)


        ' Codes 504 to 507 keep ValueCalOn at 0 and vary NatureDisc instead: 504 uses 2, 505 uses
        ' 3, 506 uses 1 and 507 uses 4.
        iQry = " INSERT INTO DisStructure ([Srno],[MasterCode],[DisCaption],[NatureDisc]," & _
               "[ValueCalOn],[AccPost],[AccHeadPost],[AffectCostGoods]," & _
               "[PartyPost],[PartyAccHeadPost]) VALUES (1,504,'Discount 1',2,0,0,0,-1,0,0)"
        ExecuteOnConnection(iQry, 1)

        iQry = " INSERT INTO DisStructure ([Srno],[MasterCode],[DisCaption],[NatureDisc]," & _
               "[ValueCalOn],[AccPost],[AccHeadPost],[AffectCostGoods]," & _
               "[PartyPost],[PartyAccHeadPost]) VALUES (2,504,'Discount 2',2,0,0,0,-1,0,0)"
        ExecuteOnConnection(iQry, 1)


        ' Code 505 is the only purchase code with NatureDisc 3.
        iQry = " INSERT INTO DisStructure ([Srno],[MasterCode],[DisCaption],[NatureDisc]," & _
               "[ValueCalOn],[AccPost],[AccHeadPost],[AffectCostGoods]," & _
               "[PartyPost],[PartyAccHeadPost]) VALUES (1,505,'Discount 1',3,0,0,0,-1,0,0)"
        ExecuteOnConnection(iQry, 1)

        iQry = " INSERT INTO DisStructure ([Srno],[MasterCode],[DisCaption],[NatureDisc]," & _
               "[ValueCalOn],[AccPost],[AccHeadPost],[AffectCostGoods]," & _
               "[PartyPost],[PartyAccHeadPost]) VALUES (2,505,'Discount 2',3,0,0,0,-1,0,0)"
        ExecuteOnConnection(iQry, 1)

        ' NatureDisc 1 appears here, after 2 and 3, so NatureDisc values are not in ascending
        ' order across the codes.
        iQry = " INSERT INTO DisStructure ([Srno],[MasterCode],[DisCaption],[NatureDisc]," & _
               "[ValueCalOn],[AccPost],[AccHeadPost],[AffectCostGoods]," & _
               "[PartyPost],[PartyAccHeadPost]) VALUES (1,506,'Discount 1',1,0,0,0,-1,0,0)"
        ExecuteOnConnection(iQry, 1)

        iQry = " INSERT INTO DisStructure ([Srno],[MasterCode],[DisCaption],[NatureDisc]," & _
               "[ValueCalOn],[AccPost],[AccHeadPost],[AffectCostGoods]," & _
               "[PartyPost],[PartyAccHeadPost]) VALUES (2,506,'Discount 2',1,0,0,0,-1,0,0)"
        ExecuteOnConnection(iQry, 1)


        ' Code 507 is the only purchase code with NatureDisc 4.
        iQry = " INSERT INTO DisStructure ([Srno],[MasterCode],[DisCaption],[NatureDisc]," & _
               "[ValueCalOn],[AccPost],[AccHeadPost],[AffectCostGoods]," & _
               "[PartyPost],[PartyAccHeadPost]) VALUES (1,507,'Discount 1',4,0,0,0,-1,0,0)"
        ExecuteOnConnection(iQry, 1)

        iQry = " INSERT INTO DisStructure ([Srno],[MasterCode],[DisCaption],[NatureDisc]," & _
               "[ValueCalOn],[AccPost],[AccHeadPost],[AffectCostGoods]," & _
               "[PartyPost],[PartyAccHeadPost]) VALUES (2,507,'Discount 2',4,0,0,0,-1,0,0)"
        ExecuteOnConnection(iQry, 1)


        ' Code 508 sets NatureDisc back to 0 and is the only purchase code with ValueCalOn 2.
        iQry = " INSERT INTO DisStructure ([Srno],[MasterCode],[DisCaption],[NatureDisc]," & _
               "[ValueCalOn],[AccPost],[AccHeadPost],[AffectCostGoods]," & _
               "[PartyPost],[PartyAccHeadPost]) VALUES (1,508,'Discount 1',0,2,0,0,-1,0,0)"
        ExecuteOnConnection(iQry, 1)

        iQry = " INSERT INTO DisStructure ([Srno],[MasterCode],[DisCaption],[NatureDisc]," & _
               "[ValueCalOn],[AccPost],[AccHeadPost],[AffectCostGoods]," & _
               "[PartyPost],[PartyAccHeadPost]) VALUES (2,508,'Discount 2',0,2,0,0,-1,0,0)"
        ExecuteOnConnection(iQry, 1)

        '------------------------------------------End eof Purchase Bill

        '--------------------------------Sales Bill
        'SBill- Markup 1 Markup 2
        iQry = " INSERT INTO DisStructure ([Srno],[MasterCode],[DisCaption],[NatureDisc]," & _
               "[ValueCalOn],[AccPost],[AccHeadPost],[AffectCostGoods]," & _
               "[PartyPost],[PartyAccHeadPost]) VALUES (1,526,'Markup 1',0,0,0,0,-1,0,0)"
        ' Sales rows keep the purchase column list and flag values but use the captions 'Markup 1'
        ' and 'Markup 2'. Their codes start at 526.
        ExecuteOnConnection(iQry, 1)

        iQry = " INSERT INTO DisStructure ([Srno],[MasterCode],[DisCaption],[NatureDisc]," & _
               "[ValueCalOn],[AccPost],[AccHeadPost],[AffectCostGoods]," & _
               "[PartyPost],[PartyAccHeadPost]) VALUES (2,526,'Markup 2',0,0,0,0,-1,0,0)"
        ExecuteOnConnection(iQry, 1)

        ' Code 527 is the sales counterpart of 502, with ValueCalOn 1. Code 528 then repeats 526,
        ' as 503 repeats 501.
        iQry = " INSERT INTO DisStructure ([Srno],[MasterCode],[DisCaption],[NatureDisc]," & _
               "[ValueCalOn],[AccPost],[AccHeadPost],[AffectCostGoods]," & _
               "[PartyPost],[PartyAccHeadPost]) VALUES (1,527,'Markup 1',0,1,0,0,-1,0,0)"
        ExecuteOnConnection(iQry, 1)

        iQry = " INSERT INTO DisStructure ([Srno],[MasterCode],[DisCaption],[NatureDisc]," & _
               "[ValueCalOn],[AccPost],[AccHeadPost],[AffectCostGoods]," & _
               "[PartyPost],[PartyAccHeadPost]) VALUES (2,527,'Markup 2',0,1,0,0,-1,0,0)"
        ExecuteOnConnection(iQry, 1)

        iQry = " INSERT INTO DisStructure ([Srno],[MasterCode],[DisCaption],[NatureDisc]," & _
               "[ValueCalOn],[AccPost],[AccHeadPost],[AffectCostGoods]," & _
               "[PartyPost],[PartyAccHeadPost]) VALUES (1,528,'Markup 1',0,0,0,0,-1,0,0)"
        ExecuteOnConnection(iQry, 1)

        iQry = " INSERT INTO DisStructure ([Srno],[MasterCode],[DisCaption],[NatureDisc]," & _
               "[ValueCalOn],[AccPost],[AccHeadPost],[AffectCostGoods]," & _
               "[PartyPost],[PartyAccHeadPost]) VALUES (2,528,'Markup 2',0,0,0,0,-1,0,0)"
        ExecuteOnConnection(iQry, 1)


        ' The sales side places ValueCalOn 2 at 529, before the NatureDisc variants, while the
        ' purchase side puts it last at 508. The two sides hold the same eight (NatureDisc,
        ' ValueCalOn) combinations, but the code offset is not constant: 501 maps to 526, while
        ' 508 maps to 529.
        iQry = " INSERT INTO DisStructure ([Srno],[MasterCode],[DisCaption],[NatureDisc]," & _
               "[ValueCalOn],[AccPost],[AccHeadPost],[AffectCostGoods]," & _
               "[PartyPost],[PartyAccHeadPost]) VALUES (1,529,'Markup 1',0,2,0,0,-1,0,0)"
        ExecuteOnConnection(iQry, 1)

        iQry = " INSERT INTO DisStructure ([Srno],[MasterCode],[DisCaption],[NatureDisc]," & _
               "[ValueCalOn],[AccPost],[AccHeadPost],[AffectCostGoods]," & _
               "[PartyPost],[PartyAccHeadPost]) VALUES (2,529,'Markup 2',0,2,0,0,-1,0,0)"
        ExecuteOnConnection(iQry, 1)

        ' Codes 530 to 532 repeat the purchase pattern of 504 to 506: NatureDisc 2, then 3, then
        ' 1, with ValueCalOn 0.
        iQry = " INSERT INTO DisStructure ([Srno],[MasterCode],[DisCaption],[NatureDisc]," & _
               "[ValueCalOn],[AccPost],[AccHeadPost],[AffectCostGoods]," & _
               "[PartyPost],[PartyAccHeadPost]) VALUES (1,530,'Markup 1',2,0,0,0,-1,0,0)"
        ExecuteOnConnection(iQry, 1)

        iQry = " INSERT INTO DisStructure ([Srno],[MasterCode],[DisCaption],[NatureDisc]," & _
               "[ValueCalOn],[AccPost],[AccHeadPost],[AffectCostGoods]," & _
               "[PartyPost],[PartyAccHeadPost]) VALUES (2,530,'Markup 2',2,0,0,0,-1,0,0)"
        ExecuteOnConnection(iQry, 1)

        iQry = " INSERT INTO DisStructure ([Srno],[MasterCode],[DisCaption],[NatureDisc]," & _
               "[ValueCalOn],[AccPost],[AccHeadPost],[AffectCostGoods]," & _
               "[PartyPost],[PartyAccHeadPost]) VALUES (1,531,'Markup 1',3,0,0,0,-1,0,0)"
        ExecuteOnConnection(iQry, 1)

        iQry = " INSERT INTO DisStructure ([Srno],[MasterCode],[DisCaption],[NatureDisc]," & _
               "[ValueCalOn],[AccPost],[AccHeadPost],[AffectCostGoods]," & _
               "[PartyPost],[PartyAccHeadPost]) VALUES (2,531,'Markup 2',3,0,0,0,-1,0,0)"
        ExecuteOnConnection(iQry, 1)

        ' Code 532 is the last code in the unbroken sales run.
        iQry = " INSERT INTO DisStructure ([Srno],[MasterCode],[DisCaption],[NatureDisc]," & _
               "[ValueCalOn],[AccPost],[AccHeadPost],[AffectCostGoods]," & _
               "[PartyPost],[PartyAccHeadPost]) VALUES (1,532,'Markup 1',1,0,0,0,-1,0,0)"
        ExecuteOnConnection(iQry, 1)

        iQry = " INSERT INTO DisStructure ([Srno],[MasterCode],[DisCaption],[NatureDisc]," & _
               "[ValueCalOn],[AccPost],[AccHeadPost],[AffectCostGoods]," & _
               "[PartyPost],[PartyAccHeadPost]) VALUES (2,532,'Markup 2',1,0,0,0,-1,0,0)"
        ExecuteOnConnection(iQry, 1)

        ' The NatureDisc 4 markup pair uses code 540, not 533, so the sales codes are 526 to 532
        ' followed by 540. A lookup of the NatureDisc 4 sales row by code finds it at 540.
        iQry = " INSERT INTO DisStructure ([Srno],[MasterCode],[DisCaption],[NatureDisc]," & _
               "[ValueCalOn],[AccPost],[AccHeadPost],[AffectCostGoods]," & _
               "[PartyPost],[PartyAccHeadPost]) VALUES (1,540,'Markup 1',4,0,0,0,-1,0,0)"
        ExecuteOnConnection(iQry, 1)


        ' This Srno 2 row for code 540 is the last row the method inserts.
        iQry = " INSERT INTO DisStructure ([Srno],[MasterCode],[DisCaption],[NatureDisc]," & _
               "[ValueCalOn],[AccPost],[AccHeadPost],[AffectCostGoods]," & _
               "[PartyPost],[PartyAccHeadPost]) VALUES (2,540,'Markup 2',4,0,0,0,-1,0,0)"
        ' Rows are added in source order, so adding a new default pair means adding both Srno
        ' lines, with matching flag values, next to the related code.
        ExecuteOnConnection(iQry, 1)

    End Sub

End Class
