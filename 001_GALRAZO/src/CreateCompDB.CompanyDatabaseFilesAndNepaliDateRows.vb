' Creates storage for a new company. It picks the next unused COMPnnnn folder under the data
' directory read from the registry, builds two Jet databases in it, and points the shared
' connections in DatabaseHandles at those files. ACCDatabase must run first, because the execute
' helper and the Nepali date inserts below write through CompanyConnection or Connection2, which
' it opens. The chosen folder name is left in CompanyCode and the fiscal-year database path in
' CompanyDatabase_path.
Imports System.IO

Partial Public Class CreateCompDB
#Region "Variable Declaration"
    Private _companyFolderName As String
    ''' <summary>
    ''' Numeric part of the folder name, starting at 1 and shown as four digits.
    ''' </summary>
    Private _companySequence As Integer
#End Region


#Region "Properties Variable"

    Public CompanyDatabase_path As String
    Public CompanyCode As String
#End Region
#Region "Functions"
    ''' <summary>
    ''' Returns True only when a new folder was made and both databases were built. StartFYear needs
    ''' at least four characters, because its last four name the fiscal-year file: "2015-2016" gives
    ''' db2016.dds.
    ''' </summary>
    Public Function ACCDatabase(ByRef StartFYear As String) As Boolean
        Dim ReturnVar As Boolean = False
        Dim AccountDBPath As String
        Dim FiscalStartYearDBPath As String
        Dim lngFolderNumber As Long
        Dim RegKey As String = Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\DollarERP\", "SetDataDir", Nothing)
        _companySequence = 1
        _companyFolderName = "COMP" & Format(_companySequence, "0000")
        Dim CompanyNameVar As String
        Dim CompanyFDBNameVar As String

        ' This first pass only steps the number when a folder name exactly equals the current
        ' candidate, so it walks the folders in name order.
        For Each CompanyNameVar In Directory.GetDirectories(RegKey, "COMP*").OrderBy(Function(n) n)
            ' For example, with COMP0001, COMP0002 and COMP0004 the sequence climbs to 3 and
            ' stops, because COMP0004 never equals COMP0003.
            If Replace(CompanyNameVar, RegKey & Path.DirectorySeparatorChar, "") = "COMP" & Format(_companySequence, "0000") Then
                _companySequence = _companySequence + 1
            End If
        Next

        'Find Existing Database count and increase the last count
        For Each CompanyFDBNameVar In Directory.GetDirectories(RegKey, "COMP*")
            lngFolderNumber = 0
            ' Val reads the leading digits once the prefix is stripped, so a suffix with no digits
            ' yields 0 and never matches. This pass catches names that differ in text but carry
            ' the same number.
            lngFolderNumber = CLng(Val(Replace(CompanyFDBNameVar, RegKey & Path.DirectorySeparatorChar, "").Replace("COMP", "")))

            If _companySequence = lngFolderNumber Then
                _companySequence = _companySequence + 1
            End If
        Next

        _companyFolderName = "COMP" & Format(_companySequence, "0000")

        ' If the folder already exists, nothing is created and the function returns False, yet
        ' CompanyCode is still set below.
        If Not System.IO.Directory.Exists(RegKey & "\" & _companyFolderName) Then
            System.IO.Directory.CreateDirectory(RegKey & "\" & _companyFolderName)

            Dim objAdoxCatalogNepal As ADOX.Catalog
            Dim objAdoxCatalogCompany As ADOX.Catalog

            objAdoxCatalogNepal = New ADOX.Catalog
            objAdoxCatalogCompany = New ADOX.Catalog
            AccountDBPath = "Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=YOUR_DB_PASSWORD;" & _
                                                  "Data Source=" & RegKey & "\" & _companyFolderName & "\db.dds"
            ' Create leaves a connection open on the new file, and closing it releases the file
            ' before the connections below reopen it.
            objAdoxCatalogNepal.Create(AccountDBPath)
            objAdoxCatalogNepal.ActiveConnection.Close()
            objAdoxCatalogNepal = Nothing

            FiscalStartYearDBPath = "Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=YOUR_DB_PASSWORD;Data Source=" & RegKey & "\" & _companyFolderName & "\db" & Mid(StartFYear, Len(StartFYear) - 3) & ".dds"
            objAdoxCatalogCompany.Create(FiscalStartYearDBPath)
            objAdoxCatalogCompany.ActiveConnection.Close()
            objAdoxCatalogCompany = Nothing

            ' Connection2 may not exist yet on the first call, hence the null check before it is
            ' replaced with a fresh object.
            If DatabaseHandles.Connection2 IsNot Nothing AndAlso DatabaseHandles.Connection2.State = ADODB.ObjectStateEnum.adStateOpen Then
                DatabaseHandles.Connection2.Close()
            End If
            DatabaseHandles.Connection2 = New ADODB.Connection
            If DatabaseHandles.CompanyConnection.State = ADODB.ObjectStateEnum.adStateOpen Then
                DatabaseHandles.CompanyConnection.Close()
            End If
            ' CompanyConnection is opened on the shared db.dds, and Connection2 on the fiscal-year
            ' file.
            With DatabaseHandles.CompanyConnection
                .ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=YOUR_DB_PASSWORD;" & _
                               "Data source = " & RegKey & "\" & _companyFolderName & "\db.dds"
                .Open()
            End With
            ' AdoDBPath keeps the bare file path, without any provider text.
            DatabaseHandles.AdoDBPath = RegKey & "\" & _companyFolderName & "\db" & Mid(StartFYear, Len(StartFYear) - 3) & ".dds"

            If DatabaseHandles.Connection2.State = ADODB.ObjectStateEnum.adStateOpen Then
                DatabaseHandles.Connection2.Close()
            End If
            With DatabaseHandles.Connection2
                .ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=YOUR_DB_PASSWORD;" & _
                "Data source = " & RegKey & "\" & _companyFolderName & "\db" & Mid(StartFYear, Len(StartFYear) - 3) & ".dds"
                .Open()
            End With

            CompanyDatabase_path = RegKey & "\" & _companyFolderName & "\db" & Mid(StartFYear, Len(StartFYear) - 3) & ".dds"
            ' CreateSchema runs only after both connections are open.
            CreateSchema()
            ReturnVar = True
        End If
        CompanyCode = _companyFolderName

        Return ReturnVar
    End Function

    Private Sub ExecuteOnConnection(ByVal query As String, ByVal DbType As Integer)
        Dim RegKey As String = Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\DollarERP\", "StringModel", Nothing)

        ' DbType 0 targets db.dds and 1 targets the fiscal-year database; any other value runs
        ' nothing.
        If DbType = 0 Then
            DatabaseHandles.CompanyConnection.Execute(query)
        End If

        If DbType = 1 Then
            DatabaseHandles.Connection2.Execute(query)
        End If
    End Sub

    Public Sub NepalidateAcess()

        ' Access form: the Gregorian date is a #...# literal. The row pairs Nepali date 2071-09-17
        ' with 1 January 2015, in a 30-day month.
        DatabaseHandles.CompanyConnection.Execute("INSERT INTO  Nepalidate ([NepaliDate],[RomanDate],[NepaliDay],[NepaliMonth],[NepaliYear],[NepaliDaysInMonth]) VALUES ('2071-09-17',#01-Jan-2015#,17,9,2071,30)")

    End Sub

    Public Sub NepalidateSql()

        ' Same row as the Access version, but here the Gregorian date is a quoted string instead
        ' of a # literal.
        DatabaseHandles.CompanyConnection.Execute("INSERT INTO  Nepalidate ([NepaliDate],[RomanDate],[NepaliDay],[NepaliMonth],[NepaliYear],[NepaliDaysInMonth]) VALUES ('2071-09-17','01-Jan-2015',17,9,2071,30)")

    End Sub

#End Region

End Class
