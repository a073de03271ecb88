Imports System.Web

''' <summary>
''' Holds connection settings in Shared fields, so every caller and request in the process sees the
''' same values.
''' </summary>
Public Class ConfigManager

#Region "Private variables"

    Dim Shared _connectionStringName As String
    Dim Shared _isSessionWideConnectionString As Boolean
    Dim Shared _sessionVariableForConnectionStringName As String
    Private Shared _commandTimeOut As Integer

#End Region

#Region "Properties"

#Region "Shared Properties"
    ''' <summary>
    ''' Use this property to get the connection string.
    ''' </summary>
    ''' <value>ConnectionStringName</value>
    ''' <returns>Returns the Connection string</returns>
    ''' <remarks>
    ''' Retrievs the ConnectionString from the Session if the variable is set to True.
    ''' </remarks>
    Public Shared Property ConnectionStringName() As String
        Get
            ' When session-wide mode is on, this reads the current web session, so it needs an
            ' ASP.NET request with session state; outside one, HttpContext.Current is Nothing and
            ' this throws.
            If IsSessionWideConnectionString Then
                Return CStr(HttpContext.Current.Session(SessionVariableForConnectionStringName))
            Else
                Return _connectionStringName
            End If
        End Get
        Set(ByVal Value As String)
            ' Writes only the Shared field, so while session-wide mode is on, setting this does
            ' not change what the getter returns.
            _connectionStringName = Value
        End Set
    End Property

    ''' <summary>
    ''' Use this property to decide wheter to keep the ConnectionString at the Session level or not
    ''' </summary>
    ''' <value>IsSessionWideConnectionString</value>
    ''' <returns>Returns True / False according to Database Requirement</returns>
    ''' <remarks>
    ''' Need to have the session variable name set in SessionVariableForConnectionStringName
    ''' </remarks>
    Public Shared Property IsSessionWideConnectionString() As Boolean
        Get
            Return _isSessionWideConnectionString
        End Get
        Set(ByVal Value As Boolean)
            _isSessionWideConnectionString = Value
        End Set
    End Property

    ''' <summary>
    ''' Use this property to get the Name of the Session variable
    ''' </summary>
    ''' <value>SessionVariableForConnectionStringName</value>
    ''' <returns>Returns the name of the Session Variable</returns>
    Public Shared Property SessionVariableForConnectionStringName() As String
        Get
            ' This names the session key, and it must be set before session-wide mode is turned
            ' on.
            Return _sessionVariableForConnectionStringName
        End Get
        Set(ByVal Value As String)
            _sessionVariableForConnectionStringName = Value
        End Set
    End Property


    ''' <summary>
    ''' Property to handle commandtimeout.
    ''' </summary>
    ''' <value>Command Time Out</value>
    Public Shared Property CommandTimeOut() As Integer
        Get
            Return _commandTimeOut
        End Get
        Set(ByVal Value As Integer)
            _commandTimeOut = Value
        End Set
    End Property

    ''' <summary>
    ''' The default timeout value.
    ''' </summary>
    Public Shared ReadOnly Property DefaultCommandTimeout() As Integer
        Get
        End Get
    End Property

#End Region

#End Region

End Class
