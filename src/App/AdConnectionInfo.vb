''' <summary>
''' Picks the database for one call: a connection string name from the application's
''' configuration, or a connection string with its provider's invariant name.
''' </summary>
Public Class AdConnectionInfo
#Region "Private Fields"
    Private _connectionStringName As String
    Private _connectionString As String
    Private _provider As String
#End Region

#Region "Properties"

    Public Property ConnectionStringName() As String
        Get
            Return _connectionStringName
        End Get
        Set(ByVal value As String)
            _connectionStringName = value
        End Set
    End Property

    Public Property ConnectionString() As String
        Get
            Return _connectionString
        End Get
        Set(ByVal value As String)
            _connectionString = value
        End Set
    End Property

    ''' <summary>
    ''' The provider's invariant name, System.Data.SqlClient or System.Data.OracleClient, read
    ''' only when ConnectionString is given without ConnectionStringName.
    ''' </summary>
    Public Property Provider() As String
        Get
            Return _provider
        End Get
        Set(ByVal value As String)
            _provider = value
        End Set
    End Property

#End Region

#Region "Constructors"

    ''' <summary>
    ''' With no name and no connection string, ConfigManager.ConnectionStringName is used.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal connectionStringName As String)
        _connectionStringName = connectionStringName
    End Sub

#End Region

End Class
