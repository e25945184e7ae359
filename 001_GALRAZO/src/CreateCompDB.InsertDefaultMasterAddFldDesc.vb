#Region "Imports"

Imports System.Data.OleDb
Imports System.Math

#End Region

Partial Public Class CreateCompDB
    ''' <summary>
    ''' Runs sixteen inserts in order: 270, 269, 1375, then 1485. Nothing here checks for existing
    ''' rows, so each call sends all sixteen statements again.
    ''' </summary>
    Public Sub InsertDefaultMasterAddFldDesc()

        ' Reused for every statement. Each assignment replaces the whole text, so each
        ' ExecuteOnConnection call receives exactly one INSERT.
        Dim SQRW As String = ""


        SQRW = " INSERT INTO MasterAddFldDesc ([MasterCode],[SrNo],[Caption],[ChrSize],[PickItemInfo],[AddDesType],[NatureValue],[MapWith],[ValueThrough]) values (270,1,'Line 1',50,0,1,'','','')"
        ExecuteOnConnection(SQRW, 1)

        SQRW = " INSERT INTO MasterAddFldDesc ([MasterCode],[SrNo],[Caption],[ChrSize],[PickItemInfo],[AddDesType],[NatureValue],[MapWith],[ValueThrough]) values (270,2,'Line 2',50,0,1,'','','')"
        ExecuteOnConnection(SQRW, 1)

        SQRW = " INSERT INTO MasterAddFldDesc ([MasterCode],[SrNo],[Caption],[ChrSize],[PickItemInfo],[AddDesType],[NatureValue],[MapWith],[ValueThrough]) values (270,3,'Line 3',50,0,1,'','','')"
        ExecuteOnConnection(SQRW, 1)

        SQRW = " INSERT INTO MasterAddFldDesc ([MasterCode],[SrNo],[Caption],[ChrSize],[PickItemInfo],[AddDesType],[NatureValue],[MapWith],[ValueThrough]) values (270,4,'Line 4',50,0,1,'','','')"
        ExecuteOnConnection(SQRW, 1)

        ' Second block, for master code 269. It differs from the 270 block only in MasterCode.
        SQRW = " INSERT INTO MasterAddFldDesc ([MasterCode],[SrNo],[Caption],[ChrSize],[PickItemInfo],[AddDesType],[NatureValue],[MapWith],[ValueThrough]) values (269,1,'Line 1',50,0,1,'','','')"
        ExecuteOnConnection(SQRW, 1)

        SQRW = " INSERT INTO MasterAddFldDesc ([MasterCode],[SrNo],[Caption],[ChrSize],[PickItemInfo],[AddDesType],[NatureValue],[MapWith],[ValueThrough]) values (269,2,'Line 2',50,0,1,'','','')"
        ExecuteOnConnection(SQRW, 1)

        SQRW = " INSERT INTO MasterAddFldDesc ([MasterCode],[SrNo],[Caption],[ChrSize],[PickItemInfo],[AddDesType],[NatureValue],[MapWith],[ValueThrough]) values (269,3,'Line 3',50,0,1,'','','')"
        ExecuteOnConnection(SQRW, 1)

        SQRW = " INSERT INTO MasterAddFldDesc ([MasterCode],[SrNo],[Caption],[ChrSize],[PickItemInfo],[AddDesType],[NatureValue],[MapWith],[ValueThrough]) values (269,4,'Line 4',50,0,1,'','','')"
        ExecuteOnConnection(SQRW, 1)

        ' Third block, for master code 1375. It repeats the same four SrNo and caption pairs.
        SQRW = " INSERT INTO MasterAddFldDesc ([MasterCode],[SrNo],[Caption],[ChrSize],[PickItemInfo],[AddDesType],[NatureValue],[MapWith],[ValueThrough]) values (1375,1,'Line 1',50,0,1,'','','')"
        ExecuteOnConnection(SQRW, 1)

        SQRW = " INSERT INTO MasterAddFldDesc ([MasterCode],[SrNo],[Caption],[ChrSize],[PickItemInfo],[AddDesType],[NatureValue],[MapWith],[ValueThrough]) values (1375,2,'Line 2',50,0,1,'','','')"
        ExecuteOnConnection(SQRW, 1)

        SQRW = " INSERT INTO MasterAddFldDesc ([MasterCode],[SrNo],[Caption],[ChrSize],[PickItemInfo],[AddDesType],[NatureValue],[MapWith],[ValueThrough]) values (1375,3,'Line 3',50,0,1,'','','')"
        ExecuteOnConnection(SQRW, 1)

        SQRW = " INSERT INTO MasterAddFldDesc ([MasterCode],[SrNo],[Caption],[ChrSize],[PickItemInfo],[AddDesType],[NatureValue],[MapWith],[ValueThrough]) values (1375,4,'Line 4',50,0,1,'','','')"
        ExecuteOnConnection(SQRW, 1)

        ' Last block, for master code 1485. Adding another master code means copying four
        ' statements with SrNo 1 to 4.
        SQRW = " INSERT INTO MasterAddFldDesc ([MasterCode],[SrNo],[Caption],[ChrSize],[PickItemInfo],[AddDesType],[NatureValue],[MapWith],[ValueThrough]) values (1485,1,'Line 1',50,0,1,'','','')"
        ExecuteOnConnection(SQRW, 1)

        SQRW = " INSERT INTO MasterAddFldDesc ([MasterCode],[SrNo],[Caption],[ChrSize],[PickItemInfo],[AddDesType],[NatureValue],[MapWith],[ValueThrough]) values (1485,2,'Line 2',50,0,1,'','','')"
        ExecuteOnConnection(SQRW, 1)

        SQRW = " INSERT INTO MasterAddFldDesc ([MasterCode],[SrNo],[Caption],[ChrSize],[PickItemInfo],[AddDesType],[NatureValue],[MapWith],[ValueThrough]) values (1485,3,'Line 3',50,0,1,'','','')"
        ExecuteOnConnection(SQRW, 1)

        SQRW = " INSERT INTO MasterAddFldDesc ([MasterCode],[SrNo],[Caption],[ChrSize],[PickItemInfo],[AddDesType],[NatureValue],[MapWith],[ValueThrough]) values (1485,4,'Line 4',50,0,1,'','','')"
        ExecuteOnConnection(SQRW, 1)

    End Sub

End Class
