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

End Module
