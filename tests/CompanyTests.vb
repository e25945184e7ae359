' Checks what CreateCompDB builds when it makes a company, using ADODB connections held in the
' shared DatabaseHandles. Most tests read the company that CompanyFixture has already created and
' activated, so the row counts and values they assert pin the seeding done at creation. Tests that
' point the data folder elsewhere and create new companies reopen the fixture's company in a
' Finally. DatabaseHandles is shared state, and the other tests expect the fixture's company to be
' the open one. Every count assertion goes through Count.
Imports System.IO
Imports GALRAZO

Public Class CompanyTests
    Implements IClassFixture(Of CompanyFixture)
    ''' <summary>
    ''' xUnit supplies this once for the class through IClassFixture, so every test here sees the
    ''' same created company.
    ''' </summary>
    Private ReadOnly Company As CompanyFixture

    Public Sub New(ByVal company As CompanyFixture)
        Me.Company = company
    End Sub

    ''' <summary>
    ''' Runs SELECT COUNT(*) on the given connection and returns column N as an Integer. The table
    ''' name is concatenated straight into the SQL, so only a literal table name belongs here.
    ''' </summary>
    Private Shared Function Count(ByVal cn As ADODB.Connection, ByVal table As String) As Integer
        Dim rs As New ADODB.Recordset
        rs.Open("SELECT COUNT(*) AS N FROM " & table, cn)
        Count = CInt(rs.Fields("N").Value)
        rs.Close()
    End Function

    <Fact>
    Public Sub AccDatabaseMakesTheCompanyFilesTablesAndDefaultRows()
        ' The fixture's company is the first in its folder, so it takes number one. Each company
        ' gets a db.dds company file and a db<year>.dds year file in a folder of its own.
        Assert.Equal("COMP0001", Company.CompanyCode)
        Assert.True(File.Exists(Path.Combine(Company.DataDir, "COMP0001", "db.dds")))
        Assert.True(File.Exists(Path.Combine(Company.DataDir, "COMP0001", "db2024.dds")))
        ' company file: the edition settings and the Nepali date row
        Assert.Equal(231, Count(DatabaseHandles.CompanyConnection, "EditionSetting"))
        Assert.Equal(256, Count(DatabaseHandles.CompanyConnection, "Setting"))
        Assert.Equal(1, Count(DatabaseHandles.CompanyConnection, "Nepalidate"))
        ' year file: each InsertDefault… procedure's rows, and the tables made last are there
        Assert.Equal(167, Count(DatabaseHandles.Connection2, "MasterHelp"))
        Assert.Equal(318, Count(DatabaseHandles.Connection2, "AccItemListConfig"))
        Assert.Equal(238, Count(DatabaseHandles.Connection2, "AccItemMultiConfig"))
        Assert.Equal(324, Count(DatabaseHandles.Connection2, "ColumnConfig"))
        Assert.Equal(16, Count(DatabaseHandles.Connection2, "MasterAddFldDesc"))
        Assert.Equal(140, Count(DatabaseHandles.Connection2, "SeriesSideWays"))
        Assert.Equal(23, Count(DatabaseHandles.Connection2, "Configuration2"))
        Assert.Equal(32, Count(DatabaseHandles.Connection2, "DisStructure"))
        Assert.Equal(120, Count(DatabaseHandles.Connection2, "MasterTDSConfig"))
        ' These tables are created but not seeded, so each must exist and be empty. Count throws
        ' on a missing table.
        Assert.Equal(0, Count(DatabaseHandles.Connection2, "TB_AccountLedger"))
        Assert.Equal(0, Count(DatabaseHandles.Connection2, "CameraDetails"))
        Assert.Equal(0, Count(DatabaseHandles.Connection2, "Master3"))
        Assert.Equal(0, Count(DatabaseHandles.Connection2, "TB_CustomColumns"))
        ' Configuration2's updates found the rows its inserts made
        Dim rs As New ADODB.Recordset
        ' One Recordset object serves both queries below, so each must be closed before the next
        ' Open, or ADO rejects the reopen.
        rs.Open("SELECT V5, B1 FROM Configuration2 WHERE MasterCode=1 AND MasterType=1", DatabaseHandles.Connection2)
        Assert.Equal(1394.0, CDbl(rs.Fields("V5").Value))
        Assert.True(CBool(rs.Fields("B1").Value))
        rs.Close()
        ' the TDS rows are dated from the start of the year
        rs.Open("SELECT COUNT(*) AS N FROM MasterTDSConfig WHERE Dated = #01-Apr-2024#", DatabaseHandles.Connection2)
        Assert.Equal(120, CInt(rs.Fields("N").Value))
        rs.Close()
    End Sub

    <Fact>
    Public Sub Tran1KeepsOneHeaderPerVoucherCode()
        ' Inserts a header and then a second one with the same VchCode. The second insert must
        ' fail, which shows the year file allows only one Tran1 row per VchCode.
        DatabaseHandles.Connection2.Execute("INSERT INTO Tran1 (VchCode, VchType) VALUES (900001, 9)")
        Try
            Assert.ThrowsAny(Of Exception)(Sub() DatabaseHandles.Connection2.Execute("INSERT INTO Tran1 (VchCode, VchType) VALUES (900001, 10)"))
        Finally
            ' Removes the row even when the assertion fails, so the shared year file is left as
            ' other tests expect.
            DatabaseHandles.Connection2.Execute("DELETE FROM Tran1 WHERE VchCode = 900001")
        End Try
    End Sub

    <Fact>
    Public Sub NextCompanyTakesTheFirstFreeNumber()
        Try
            ' A fresh empty folder makes numbering start again from one, apart from the fixture's
            ' own data folder.
            Dim dir As String = CompanyFile.NewFolder()
            CompanyFixture.SetDataDir(dir)
            Dim db As New CreateCompDB
            ' The year file takes its suffix from the second half of the argument: 2071-2072 makes
            ' db2072.dds.
            Assert.True(db.ACCDatabase("2071-2072"))
            Assert.Equal("COMP0001", db.CompanyCode)
            Assert.True(File.Exists(Path.Combine(dir, "COMP0001", "db2072.dds")))
            ' A second call on the same object takes the next free number rather than reusing
            ' COMP0001.
            Assert.True(db.ACCDatabase("2071-2072"))
            Assert.Equal("COMP0002", db.CompanyCode)
            Assert.True(File.Exists(Path.Combine(dir, "COMP0002", "db.dds")))
            ' a folder further on is stepped over once the numbers reach it
            Directory.CreateDirectory(Path.Combine(dir, "COMP0004"))
            Assert.True(db.ACCDatabase("2071-2072"))
            Assert.Equal("COMP0003", db.CompanyCode)
            ' After COMP0003, the bare COMP0004 folder counts as taken, so the next call lands on
            ' COMP0005. A folder alone is enough to block a number.
            Assert.True(db.ACCDatabase("2071-2072"))
            Assert.Equal("COMP0005", db.CompanyCode)
        Finally
            ' Reopens the fixture's company so DatabaseHandles points back at it for later tests,
            ' even if an assertion above failed.
            Company.Activate()
        End Try
    End Sub

    <Fact>
    Public Sub TmpDatabaseMakesTheWorkingFileAndOpensTheNepaliDates()
        ' The working file named by TmpName sits next to the GALRAZO assembly, not in the data
        ' folder.
        Assert.True(File.Exists(Path.Combine(Path.GetDirectoryName(GetType(CreateCompDB).Assembly.Location), Company.TmpName & ".dds")))
        Dim rs As New ADODB.Recordset
        ' ReportConnection is expected to be open on that working file already. The column count
        ' of 254 pins the ReportLoadData layout.
        rs.Open("SELECT * FROM ReportLoadData", ReportConnection)
        Assert.Equal(254, rs.Fields.Count)
        rs.Close()
        Assert.Equal(0, Count(ReportConnection, "F7_Tran2"))
        ' AuditConnection reaches the Nepalidate table, which maps a Gregorian date to its Nepali
        ' date text.
        rs.Open("SELECT NepaliDate FROM Nepalidate WHERE RomanDate = #01-Jan-2015#", AuditConnection)
        Assert.Equal("2071-09-17", rs.Fields("NepaliDate").Value)
        rs.Close()
    End Sub

    <Fact>
    Public Sub AccDatabaseWithNoModelSetMakesMaster3()
        Try
            CompanyFixture.SetDataDir(CompanyFile.NewFolder())
            ' Deleting the model value from the current user's registry key makes ACCDatabase run
            ' with no model set. Master3 is then made but left empty. The False argument keeps
            ' DeleteValue from throwing when the value is already absent.
            Microsoft.Win32.Registry.CurrentUser.CreateSubKey("DollarERP").DeleteValue("StringModel", False)
            ' A single-year argument is accepted as well as the two-year form.
            Assert.True(New CreateCompDB().ACCDatabase("2024"))
            Assert.Equal(0, Count(DatabaseHandles.Connection2, "Master3"))
        Finally
            Company.Activate()
        End Try
    End Sub
End Class
