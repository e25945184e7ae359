Module DatabaseHandles
    Public LongValueA As Long
    Public LongValueB As Long
    Public LongValueC As Long
    Public LongValueD As Long
    Public StoredProcedureLevel As Long

    ''' <summary>
    ''' Every handle here is one process-wide instance shared by all callers, so closing or
    ''' reopening it affects every form that uses it. The ADODB objects are created unopened when
    ''' the module is first used.
    ''' </summary>
    Public PrimaryConnection As ADODB.Connection = New ADODB.Connection
    Public PrimaryRecordset As ADODB.Recordset = New ADODB.Recordset
    Public BackupConnection As ADODB.Connection = New ADODB.Connection
    Public BackupRecordset As ADODB.Recordset = New ADODB.Recordset
    ''' <summary>
    ''' Declared without New, so it stays Nothing until it is assigned, unlike the ADODB handles
    ''' around it.
    ''' </summary>
    Public GenericConnection As IDbConnection ' Connection object used to connect to SQL Data Source
    Public ReportConnection As ADODB.Connection = New ADODB.Connection
    Public ReportRecordset As ADODB.Recordset = New ADODB.Recordset
    Public AuditConnection As ADODB.Connection = New ADODB.Connection
    Public AuditRecordset As ADODB.Recordset = New ADODB.Recordset
    Public LogConnection As ADODB.Connection = New ADODB.Connection
    Public LogRecordset As ADODB.Recordset = New ADODB.Recordset
    ' Internal Variables
    Public TempConnection As ADODB.Connection = New ADODB.Connection
    Public TempRecordset As ADODB.Recordset = New ADODB.Recordset
    Public CacheConnection As ADODB.Connection = New ADODB.Connection
    Public CacheRecordset As ADODB.Recordset = New ADODB.Recordset
    Public SecondaryRecordset As ADODB.Recordset = New ADODB.Recordset
    ''' <summary>
    ''' The other names the handles are reached by. CompanyConnection is the company file (DB 0 of
    ''' ExecuteQuery), Connection2 and Recordset2 the year file (any other DB), cnxx the
    ''' GenericConnection the _ole queries run on.
    ''' </summary>
    Public Property CompanyConnection As ADODB.Connection
        Get
            Return BackupConnection
        End Get
        Set(ByVal value As ADODB.Connection)
            BackupConnection = value
        End Set
    End Property
    Public Property Connection2 As ADODB.Connection
        Get
            Return CacheConnection
        End Get
        Set(ByVal value As ADODB.Connection)
            CacheConnection = value
        End Set
    End Property
    Public ReadOnly Property Recordset2 As ADODB.Recordset
        Get
            Return CacheRecordset
        End Get
    End Property
    Public Property cnxx As IDbConnection
        Get
            Return GenericConnection
        End Get
        Set(ByVal value As IDbConnection)
            GenericConnection = value
        End Set
    End Property
    ''' <summary>
    ''' Closed by CompanyInfo's DeActive functions: the temporary file (RunTmpSqlQuery*), the
    ''' licence file (RunTmpLicense*) and the system master file (RunSysMasterSqlQuery).
    ''' </summary>
    Public ReadOnly Property cnSysSql_GenSysMasterV21 As ADODB.Connection
        Get
            Return ReportConnection
        End Get
    End Property
    Public ReadOnly Property cnSysGenLic_SqlMasterV21 As ADODB.Connection
        Get
            Return LogConnection
        End Get
    End Property
    Public ReadOnly Property cnSysSqlFYMasterV21 As ADODB.Connection
        Get
            Return TempConnection
        End Get
    End Property
    Public rsCompInfo As ADODB.Recordset = New ADODB.Recordset
    Public rsSysRptHeading As ADODB.Recordset = New ADODB.Recordset
    Public rsSysFYCompInfo As ADODB.Recordset = New ADODB.Recordset
    Public TextValue1 As String
    Public TextValue2 As String
    Public TextValue3 As String
    Public TextValue4 As String
    Public TextValue5 As String
    Public TextValue6 As String
    Public TextValue7 As String
    Public TimeoutSeconds As Long
    Public RetryCount As Long
    Public TextValue8 As String
    Public LastUpdateTime As Date
    Public TextValue9 As String
    ''' <summary>
    ''' The database model ("Acc_Model" for the company files), set as ActiveModel when a company
    ''' opens and read as TextValue9 or KP_Model.
    ''' </summary>
    Public Property ActiveModel As String
        Get
            Return TextValue9
        End Get
        Set(ByVal value As String)
            TextValue9 = value
        End Set
    End Property
    Public ReadOnly Property KP_Model As String
        Get
            Return TextValue9
        End Get
    End Property
    Public LastLoginTime As Date
    Public TextValue10 As String
    Public TextValue11 As String
    ''' <summary>
    ''' The SqlClient objects also start as Nothing. A SqlConnection cannot run another command
    ''' while a reader on it is open, unless MARS is enabled.
    ''' </summary>
    Public SqlMainConnection As System.Data.SqlClient.SqlConnection
    Public SqlSecondaryConnection As System.Data.SqlClient.SqlConnection
    Public SqlMainCommand As System.Data.SqlClient.SqlCommand
    Public SqlMainReader As System.Data.SqlClient.SqlDataReader
    Public TextValue12 As String
    ' For MS SQL
    Public SqlTempConnection As System.Data.SqlClient.SqlConnection
    Public SqlTempCommand As System.Data.SqlClient.SqlCommand
    Public SqlTempReader As System.Data.SqlClient.SqlDataReader

    ''' <summary>
    ''' CompanyInfo's names for the values it records: the print format's master code and copy
    ''' number the print captions read (LongValueB, SequenceNumber), the page numbers, the two
    ''' server connection strings ExecuteQuery opens for DB 0 and 1, and the year file.
    ''' </summary>
    Public Property glPrintMasterCode As Long
        Get
            Return LongValueB
        End Get
        Set(ByVal value As Long)
            LongValueB = value
        End Set
    End Property
    Public Property glPrintCopyNoCode As Integer
        Get
            Return AppGlobals.SequenceNumber
        End Get
        Set(ByVal value As Integer)
            AppGlobals.SequenceNumber = value
        End Set
    End Property
    Public Property giclassPageNo As Integer
        Get
            Return GlobalConstant.PageNo
        End Get
        Set(ByVal value As Integer)
            GlobalConstant.PageNo = value
        End Set
    End Property
    Public CurrentPage As Integer
    Public TotalPages As Integer
    Public Property gstrCurrentDBPath As String
        Get
            Return TextValue10
        End Get
        Set(ByVal value As String)
            TextValue10 = value
        End Set
    End Property
    Public Property gstrCurrentDBFYPath As String
        Get
            Return TextValue11
        End Get
        Set(ByVal value As String)
            TextValue11 = value
        End Set
    End Property
    Public gstrFYEAR As String
    Public AdoDBPath As String

    ''' <summary>The style the stock reports hand the date literal functions: 0, a plain date.</summary>
    Public Enum DateFunction
        DateVariable = 0
    End Enum
End Module
