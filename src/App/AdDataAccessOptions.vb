''' <summary>
''' Carries the inputs for one database call as a mutable settings bag: a stored procedure name, a
''' name-to-value parameter dictionary, connection info, a command timeout and an optional
''' transaction, plus entity, criteria, key, query, column and connection slots. Each property is a
''' plain get/set over its own field, so nothing is validated or required to agree. The four
''' constructors that take arguments set the procedure name, parameters and connection info; without
''' a timeout argument they take ConfigManager.CommandTimeOut, and without a transaction argument
''' the transaction stays Nothing. The dictionary is held by reference, so a caller's later edits
''' show through StoredProcedureParamList; the parameterless constructor leaves references Nothing
''' and Integers 0.
''' </summary>
Public Class AdDataAccessOptions
#Region "Private Fields"
    Private _storedProcedureName As String
    Private _transaction As Data.Common.DbTransaction
    Private _spParamList As Dictionary(Of String, Object)
    Private _connectionInfo As AdConnectionInfo
    Private _commandTimeOut As Integer
    Private _newPkValueId As Integer
    Private _entity As AdEntity
    Private _criteria As String
    Private _pkValue As Integer
    Private _Query As String
    Private _entityType As Type
    Private _columnName As String
    Private _sqlConnection As System.Data.SqlClient.SqlConnection
#End Region

#Region "Properties"

    Public Property StoredProcedureName() As String
        Get
            Return _storedProcedureName
        End Get
        Set(ByVal value As String)
            _storedProcedureName = value
        End Set
    End Property

    Public Property Transaction() As Data.Common.DbTransaction
        Get
            Return _transaction
        End Get
        Set(ByVal value As Data.Common.DbTransaction)
            _transaction = value
        End Set
    End Property

    Public Property StoredProcedureParamList() As Dictionary(Of String, Object)
        Get
            Return _spParamList
        End Get
        Set(ByVal value As Dictionary(Of String, Object))
            _spParamList = value
        End Set
    End Property

    Public Property ConnectionInfo() As AdConnectionInfo
        Get
            Return _connectionInfo
        End Get
        Set(ByVal Value As AdConnectionInfo)
            _connectionInfo = Value
        End Set
    End Property

    Public Property CommandTimeout() As Integer
        Get
            Return _commandTimeOut
        End Get
        Set(ByVal Value As Integer)
            _commandTimeOut = Value
        End Set
    End Property

    Public Property Entity() As AdEntity
        Get
            Return _entity
        End Get
        Set(ByVal value As AdEntity)
            _entity = value
        End Set
    End Property

    Public Property NewPkValue() As Integer
        Get
            Return _newPkValueId
        End Get
        Set(ByVal value As Integer)
            _newPkValueId = value
        End Set
    End Property

    Public Property Criteria() As String
        Get
            Return _criteria
        End Get
        Set(ByVal Value As String)
            _criteria = Value
        End Set
    End Property

    Public Property PkValue() As Integer
        Get
            Return _pkValue
        End Get
        Set(ByVal Value As Integer)
            _pkValue = Value
        End Set
    End Property

    Public Property Query As String
        Get
            Return _Query
        End Get
        Set(ByVal value As String)
            _Query = value
        End Set
    End Property

    Public Property EntityType As Type
        Get
            Return _entityType
        End Get
        Set(value As Type)
            _entityType = value
        End Set
    End Property


    Public Property ColumnName As String
        Get
            Return _columnName
        End Get
        Set(value As String)
            _columnName = value
        End Set
    End Property


    Public Property SqlConnection As System.Data.SqlClient.SqlConnection
        Get
            Return _sqlConnection
        End Get
        Set(value As System.Data.SqlClient.SqlConnection)
            _sqlConnection = value
        End Set
    End Property

#End Region

#Region "Constructors"

    Public Sub New()

    End Sub

    Public Sub New(ByVal spname As String, ByVal spParamList As Dictionary(Of String, Object), ByVal connectionInfo As AdConnectionInfo, ByVal commandTimeout As Integer)

        _storedProcedureName = spname
        _spParamList = spParamList
        _connectionInfo = connectionInfo
        _commandTimeOut = commandTimeout
    End Sub
    Public Sub New(ByVal spname As String, ByVal spParamList As Dictionary(Of String, Object), ByVal connectionInfo As AdConnectionInfo, ByVal transaction As Data.Common.DbTransaction)

        _storedProcedureName = spname
        _spParamList = spParamList
        _connectionInfo = connectionInfo
        _transaction = transaction
        _commandTimeOut = Pelravia.Practices.EnterpriseLibrary.Data.ConfigManager.CommandTimeOut

    End Sub

    Public Sub New(ByVal spname As String, ByVal spParamList As Dictionary(Of String, Object), ByVal connectionInfo As AdConnectionInfo)

        _storedProcedureName = spname
        _spParamList = spParamList
        _connectionInfo = connectionInfo
        _commandTimeOut = Pelravia.Practices.EnterpriseLibrary.Data.ConfigManager.CommandTimeOut

    End Sub


    Public Sub New(ByVal spname As String, ByVal spParamList As Dictionary(Of String, Object), ByVal connectionInfo As AdConnectionInfo, ByVal transaction As Data.Common.DbTransaction, ByVal commandTimeout As Integer)

        _storedProcedureName = spname
        _spParamList = spParamList
        _connectionInfo = connectionInfo
        _transaction = transaction
        _commandTimeOut = commandTimeout
    End Sub


#End Region

End Class
