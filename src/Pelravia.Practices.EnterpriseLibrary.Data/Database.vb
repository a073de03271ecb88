' Wraps one Enterprise Library database object, built by DatabaseFactory from a configured name,
' and exposes its command-building, parameter and execution calls through a class of the same
' name. Every public instance member forwards to that wrapped object, so behaviour, exceptions and
' connection handling are the library's; the single-table LoadDataSet overloads only wrap
' tableName in an array first. A typical order is: get a command (stored procedure or SQL text),
' add or set its parameters, run it through an Execute, LoadDataSet or UpdateDataSet overload,
' then read output values with GetParameterValue. The only state is the wrapped object, fixed at
' construction.
Imports System
Imports System.Data
Imports System.Data.Common

Imports Microsoft.Practices.EnterpriseLibrary
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Configuration
Imports Microsoft.Practices.EnterpriseLibrary.Data

''' <summary>
''' Overloads come in pairs: the plain form lets the library open and close its own connection for
''' the call, while the form taking a DbTransaction runs on that transaction's connection and leaves
''' commit, rollback and closing to the caller.
''' </summary>
Public Class Database

#Region " Variables "
        
	''' <summary>
	''' Set once in the constructor and never reassigned, so every call on one instance goes to the
	''' same configured database.
	''' </summary>
	Private _dataBase As Microsoft.Practices.EnterpriseLibrary.Data.Database

#End Region

#Region " Constructors "

    ''' <summary>
    ''' name is looked up among the application's configured connection strings; an unknown name
    ''' makes the factory throw, so no instance is created.
    ''' </summary>
    Public Sub New(ByVal name As String)
        _dataBase = DatabaseFactory.CreateDatabase(name)
    End Sub

#End Region

    ''' <summary>
    ''' Returns a new, unopened connection for the configured database; the caller opens and
    ''' disposes it, for example to begin the transaction passed to the transaction overloads.
    ''' </summary>
    Public Function CreateConnection() As System.Data.Common.DbConnection
        Return _dataBase.CreateConnection()
    End Function
    
    ''' <summary>
    ''' Builds a stored-procedure command with no parameters; add them with AddInParameter,
    ''' AddOutParameter or AddParameter before executing.
    ''' </summary>
    Public Function GetStoredProcCommand(ByVal storedProcedureName As String) As DbCommand
        Return _dataBase.GetStoredProcCommand(storedProcedureName)
    End Function
    
    ''' <summary>
    ''' parameterValues are bound by position to the procedure's parameters, which the library
    ''' discovers from the database, so their count and order must match the procedure's
    ''' declaration.
    ''' </summary>
    Public Function GetStoredProcCommand(ByVal storedProcedureName As String, ByVal ParamArray parameterValues() As Object) As DbCommand        
        Return _dataBase.GetStoredProcCommand(storedProcedureName, parameterValues)
    End Function
 
    ''' <summary>
    ''' Each name in sourceColumns is set, in order, as the SourceColumn of the discovered
    ''' parameters, so the command can serve as an insert, update or delete command for
    ''' UpdateDataSet.
    ''' </summary>
    Public Function GetStoredProcCommandWithSourceColumns(ByVal storedProcedureName As String, ByVal ParamArray sourceColumns() As String) As DbCommand        
        Return _dataBase.GetStoredProcCommandWithSourceColumns(storedProcedureName, sourceColumns)
    End Function

    ''' <summary>
    ''' The command's type is Text; parameters added to it must carry the provider's naming, which
    ''' BuildParameterName produces.
    ''' </summary>
    Public Function GetSqlStringCommand(ByVal query As String) As DbCommand				
        Return _dataBase.GetSqlStringCommand(query)
    End Function

    'Starts Improvement State  
    'Date : 5/7/06
    'Why : provided ability to Get and update dataset from stored procedure 
    Public Function GetDataAdapter() As DbDataAdapter
        ' The adapter comes with no commands attached; assign its select, insert, update or delete
        ' commands before calling Fill or Update.
        Return _dataBase.GetDataAdapter()
    End Function

    Protected Function GetDataAdapter(ByVal updateBehavior As UpdateBehavior) As DbDataAdapter
    End Function

    Protected Sub SetUpRowUpdatedEvent(ByVal adapter As DbDataAdapter)
        
    End Sub
    'Ends

    Public Sub LoadDataSet(ByVal command As DbCommand, ByVal dataSet As DataSet, ByVal tableName As String)
        
        ' Add table mappings
        _dataBase.LoadDataSet(command, dataSet, New String() {tableName})
    End Sub

    ''' <summary>
    ''' tableName is wrapped in a one-element array, so the first result set fills that table; the
    ''' load runs inside transaction instead of opening a connection.
    ''' </summary>
    Public Sub LoadDataSet(ByVal command As DbCommand, ByVal dataSet As DataSet, ByVal tableName As String, ByVal transaction As DbTransaction)
        
        ' Add table mappings
        _dataBase.LoadDataSet(command, dataSet, New String() {tableName}, transaction)        
    End Sub

    ''' <summary>
    ''' tableNames map result sets in order; for example a procedure returning two selects loaded
    ''' with {"Orders", "Lines"} fills Orders from the first and Lines from the second.
    ''' </summary>
    Public Sub LoadDataSet(ByVal command As DbCommand, ByVal dataSet As DataSet, ByVal tableNames() As String)
        
        _dataBase.LoadDataSet(command, dataSet, tableNames)
    End Sub

    Public Sub LoadDataSet(ByVal command As DbCommand, ByVal dataSet As DataSet, ByVal tableNames() As String, ByVal transaction As DbTransaction)
        
        _dataBase.LoadDataSet(command, dataSet, tableNames, transaction)        
    End Sub

    ''' <summary>
    ''' Combines positional binding of parameterValues to the discovered procedure parameters with
    ''' the in-order table mapping of tableNames.
    ''' </summary>
    Public Sub LoadDataSet(ByVal storedProcedureName As String, ByVal dataSet As DataSet, ByVal tableNames() As String, ByVal ParamArray parameterValues() As Object)
        
        _dataBase.LoadDataSet(storedProcedureName, dataSet, tableNames, parameterValues)        
    End Sub

    ''' <summary>
    ''' transaction comes first because parameterValues, being a ParamArray, must be the last
    ''' parameter.
    ''' </summary>
    Public Sub LoadDataSet(ByVal transaction As DbTransaction, ByVal storedProcedureName As String, ByVal dataSet As DataSet, ByVal tableNames() As String, ByVal ParamArray parameterValues() As Object)        
        
        
        _dataBase.LoadDataSet(transaction, storedProcedureName, dataSet, tableNames, parameterValues)        
    End Sub

    ''' <summary>
    ''' commandType says whether commandText is a procedure name or SQL text; this form has no way
    ''' to supply parameters.
    ''' </summary>
    Public Sub LoadDataSet(ByVal commandType As CommandType, ByVal commandText As String, ByVal dataSet As DataSet, ByVal tableNames() As String)        
        
        _dataBase.LoadDataSet(commandType, commandText, dataSet, tableNames)        
    End Sub

    Public Sub LoadDataSet(ByVal transaction As DbTransaction, ByVal commandType As CommandType, ByVal commandText As String, ByVal dataSet As DataSet, ByVal tableNames() As String)        
        
        
        _dataBase.LoadDataSet(transaction, commandType, commandText, dataSet, tableNames)
    End Sub

    ''' <summary>
    ''' Returns a new DataSet filled from the command's results; use LoadDataSet when the tables
    ''' need specific names or an existing DataSet.
    ''' </summary>
    Public Function ExecuteDataSet(ByVal command As DbCommand) As DataSet
        
        Return _dataBase.ExecuteDataSet(command)        
    End Function

    Public Function ExecuteDataSet(ByVal command As DbCommand, ByVal transaction As DbTransaction) As DataSet
        
        Return _dataBase.ExecuteDataSet(command, transaction)        
    End Function

    ''' <summary>
    ''' Runs the procedure with values bound by position, as in GetStoredProcCommand with values,
    ''' and returns a new DataSet.
    ''' </summary>
    Public Function ExecuteDataSet(ByVal storedProcedureName As String, ByVal ParamArray parameterValues() As Object) As DataSet        
        Return _dataBase.ExecuteDataSet(storedProcedureName, parameterValues)
    End Function

    Public Function ExecuteDataSet(ByVal transaction As DbTransaction, ByVal storedProcedureName As String, ByVal ParamArray parameterValues() As Object) As DataSet
        Return _dataBase.ExecuteDataSet(transaction, storedProcedureName, parameterValues)
    End Function

    Public Function ExecuteDataSet(ByVal commandType As CommandType, ByVal commandText As String) As DataSet        
        Return _dataBase.ExecuteDataSet(commandType, commandText)
    End Function

    Public Function ExecuteDataSet(ByVal transaction As DbTransaction, ByVal commandType As CommandType, ByVal commandText As String) As DataSet
        Return _dataBase.ExecuteDataSet(transaction, commandType, commandText)
    End Function

    ''' <summary>
    ''' Returns the first column of the first row, Nothing when no row comes back, and DBNull.Value
    ''' when that column holds a null.
    ''' </summary>
    Public Function ExecuteScalar(ByVal command As DbCommand) As Object        
        Return _dataBase.ExecuteScalar(command)
    End Function

    Public Function ExecuteScalar(ByVal command As DbCommand, ByVal transaction As DbTransaction) As Object
        Return _dataBase.ExecuteScalar(command, transaction)
    End Function

    Public Function ExecuteScalar(ByVal storedProcedureName As String, ByVal ParamArray parameterValues() As Object) As Object
        Return _dataBase.ExecuteScalar(storedProcedureName, parameterValues)
    End Function

    Public Function ExecuteScalar(ByVal transaction As DbTransaction, ByVal storedProcedureName As String, ByVal ParamArray parameterValues() As Object) As Object
        Return _dataBase.ExecuteScalar(transaction, storedProcedureName, parameterValues)
    End Function

    Public Function ExecuteScalar(ByVal commandType As CommandType, ByVal commandText As String) As Object
        Return _dataBase.ExecuteScalar(commandType, commandText)
    End Function

    Public Function ExecuteScalar(ByVal transaction As DbTransaction, ByVal commandType As CommandType, ByVal commandText As String) As Object
        Return _dataBase.ExecuteScalar(transaction, commandType, commandText)
    End Function

    ''' <summary>
    ''' Returns the count of rows the statement affected as ADO.NET reports it; an UPDATE touching 3
    ''' rows returns 3, while statements with no row count return -1.
    ''' </summary>
    Public Function ExecuteNonQuery(ByVal command As DbCommand) As Integer
        Return _dataBase.ExecuteNonQuery(command)
    End Function

    ''' <summary>
    ''' The change stays pending until the caller commits transaction and is lost if it is rolled
    ''' back.
    ''' </summary>
    Public Function ExecuteNonQuery(ByVal command As DbCommand, ByVal transaction As DbTransaction) As Integer
        
        Return _dataBase.ExecuteNonQuery(command, transaction)        
    End Function

    Public Function ExecuteNonQuery(ByVal storedProcedureName As String, ByVal ParamArray parameterValues() As Object) As Integer
        Return _dataBase.ExecuteNonQuery(storedProcedureName, parameterValues)
    End Function

    Public Function ExecuteNonQuery(ByVal transaction As DbTransaction, ByVal storedProcedureName As String, ByVal ParamArray parameterValues() As Object) As Integer
        Return _dataBase.ExecuteNonQuery(transaction, storedProcedureName, parameterValues)
    End Function

    Public Function ExecuteNonQuery(ByVal commandType As CommandType, ByVal commandText As String) As Integer
        Return _dataBase.ExecuteNonQuery(commandType, commandText)
    End Function

    Public Function ExecuteNonQuery(ByVal transaction As DbTransaction, ByVal commandType As CommandType, ByVal commandText As String) As Integer
        Return _dataBase.ExecuteNonQuery(transaction, commandType, commandText)
    End Function

    ''' <summary>
    ''' The returned reader keeps a connection open while it is read; the caller must close or
    ''' dispose it to release that connection.
    ''' </summary>
    Public Function ExecuteReader(ByVal command As DbCommand) As System.Data.IDataReader
        Return _dataBase.ExecuteReader(command)
    End Function

    ''' <summary>
    ''' Here the connection belongs to the caller's transaction, so closing the reader leaves it
    ''' open; close the reader before running further commands on that connection.
    ''' </summary>
    Public Function ExecuteReader(ByVal command As DbCommand, ByVal transaction As DbTransaction) As IDataReader
        Return _dataBase.ExecuteReader(command, transaction)
    End Function

    Public Function ExecuteReader(ByVal storedProcedureName As String, ByVal ParamArray parameterValues() As Object) As IDataReader
        Return _dataBase.ExecuteReader(storedProcedureName, parameterValues)
    End Function

    Public Function ExecuteReader(ByVal transaction As DbTransaction, ByVal storedProcedureName As String, ByVal ParamArray parameterValues() As Object) As IDataReader
        Return _dataBase.ExecuteReader(transaction, storedProcedureName, parameterValues)
    End Function

    Public Function ExecuteReader(ByVal commandType As CommandType, ByVal commandText As String) As IDataReader
        Return _dataBase.ExecuteReader(commandType, commandText)
    End Function

    Public Function ExecuteReader(ByVal transaction As DbTransaction, ByVal commandType As CommandType, ByVal commandText As String) As IDataReader
        Return _dataBase.ExecuteReader(transaction, commandType, commandText)
    End Function

    ''' <summary>
    ''' updateBehavior sets how row failures are handled: Standard stops at the first failure,
    ''' Continue goes on with later rows, Transactional runs all rows in one transaction and rolls
    ''' back on any failure. Returns the number of rows updated.
    ''' </summary>
    Public Function UpdateDataSet(ByVal dataSet As DataSet, ByVal tableName As String, ByVal insertCommand As DbCommand, ByVal updateCommand As DbCommand, ByVal deleteCommand As DbCommand, ByVal updateBehavior As UpdateBehavior) As Integer
        Return _dataBase.UpdateDataSet(dataSet, tableName, insertCommand, updateCommand, deleteCommand, updateBehavior)
    End Function

    ''' <summary>
    ''' The insert, update and delete commands run inside transaction, which the caller commits or
    ''' rolls back.
    ''' </summary>
    Public Function UpdateDataSet(ByVal dataSet As DataSet, ByVal tableName As String, ByVal insertCommand As DbCommand, ByVal updateCommand As DbCommand, ByVal deleteCommand As DbCommand, ByVal transaction As DbTransaction) As Integer
        Return _dataBase.UpdateDataSet(dataSet, tableName, insertCommand, updateCommand, deleteCommand, transaction)
    End Function

    ''' <summary>
    ''' sourceColumn with sourceVersion lets the parameter take its value from each DataRow during
    ''' UpdateDataSet; value applies when no row supplies one.
    ''' </summary>
    Public Sub AddParameter(ByVal command As DbCommand, ByVal name As String, ByVal dbType As DbType, ByVal size As Integer, ByVal direction As ParameterDirection, ByVal nullable As Boolean, ByVal precision As Byte, ByVal scale As Byte, ByVal sourceColumn As String, ByVal sourceVersion As DataRowVersion, ByVal value As Object)
        _dataBase.AddParameter(command, name, dbType, size, direction, nullable, precision, scale, sourceColumn, sourceVersion, value)
    End Sub

    ''' <summary>
    ''' The short form passes zero for size, precision and scale and False for nullable.
    ''' </summary>
    Public Sub AddParameter(ByVal command As DbCommand, ByVal name As String, ByVal dbType As DbType, ByVal direction As ParameterDirection, ByVal sourceColumn As String, ByVal sourceVersion As DataRowVersion, ByVal value As Object)
        _dataBase.AddParameter(command, name, dbType, direction, sourceColumn, sourceVersion, value)
    End Sub

    ''' <summary>
    ''' size bounds variable-length output such as strings; read the result with GetParameterValue
    ''' after the command has run.
    ''' </summary>
    Public Sub AddOutParameter(ByVal command As DbCommand, ByVal name As String, ByVal dbType As DbType, ByVal size As Integer)
        _dataBase.AddOutParameter(command, name, dbType, size)
    End Sub

    ''' <summary>
    ''' Adds an input parameter with no value; set it later with SetParameterValue, which lets one
    ''' command be run many times with different input.
    ''' </summary>
    Public Sub AddInParameter(ByVal command As DbCommand, ByVal name As String, ByVal dbType As DbType)
        
        _dataBase.AddInParameter(command, name, dbType)        
    End Sub

    Public Sub AddInParameter(ByVal command As DbCommand, ByVal name As String, ByVal dbType As DbType, ByVal value As Object)
        _dataBase.AddInParameter(command, name, dbType, value)
    End Sub

    ''' <summary>
    ''' The value is taken from sourceColumn of each row during UpdateDataSet, using sourceVersion,
    ''' for example Original for the key in a WHERE clause.
    ''' </summary>
    Public Sub AddInParameter(ByVal command As DbCommand, ByVal name As String, ByVal dbType As DbType, ByVal sourceColumn As String, ByVal sourceVersion As DataRowVersion)
        
        
        _dataBase.AddInParameter(command, name, dbType, sourceColumn, sourceVersion)        
    End Sub

    ''' <summary>
    ''' Shared: clears the library's process-wide cache of discovered procedure parameters for all
    ''' instances; needed after a procedure's signature changes, otherwise value-based calls keep
    ''' using the stale parameter list.
    ''' </summary>
    Public Shared Sub ClearParameterCache()
        Microsoft.Practices.EnterpriseLibrary.Data.Database.ClearParameterCache()
    End Sub

    ''' <summary>
    ''' Overwrites the value of a parameter already on command, found by parameterName, so a
    ''' prepared command can be run again with new input.
    ''' </summary>
    Public Sub SetParameterValue(ByVal command As DbCommand, ByVal parameterName As String, ByVal value As Object)        
        _dataBase.SetParameterValue(command, parameterName, value)
    End Sub

    ''' <summary>
    ''' Read output and return-value parameters only after the command has finished, and for a
    ''' reader only after it has been closed.
    ''' </summary>
    Public Function GetParameterValue(ByVal command As DbCommand, ByVal name As String) As Object        
        Return _dataBase.GetParameterValue(command, name)
    End Function

    Protected Shared Sub PrepareCommand(ByVal command As DbCommand, ByVal connection As DbConnection)

        
    End Sub

    Protected Shared Sub PrepareCommand(ByVal command As DbCommand, ByVal transaction As DbTransaction)
        
    End Sub

    Protected Function OpenConnection() As DbConnection

    End Function

    Protected Function SameNumberOfParametersAndValues(ByVal command As DbCommand, ByVal values() As Object) As Boolean

    End Function

    Public Function BuildParameterName(ByVal name As String) As String
        
        Return _dataBase.BuildParameterName(name)        
    End Function

    ''' <summary>
    ''' Asks the database for the procedure's parameters and adds them to command; each call costs a
    ''' round trip to the server.
    ''' </summary>
    Public Sub DiscoverParameters(ByVal command As DbCommand)
        _dataBase.DiscoverParameters(command)
    End Sub

    Private Function CreateCommandByCommandType(ByVal commandType As CommandType, ByVal commandText As String) As DbCommand

    End Function

    Private Function DoUpdateDataSet(ByVal behavior As UpdateBehavior, ByVal dataSet As DataSet, ByVal tableName As String, ByVal insertCommand As DbCommand, ByVal updateCommand As DbCommand, ByVal deleteCommand As DbCommand) As Integer

    End Function

    Private Sub DoLoadDataSet(ByVal command As DbCommand, ByVal dataSet As DataSet, ByVal tableNames() As String)

    End Sub

    Private Function DoExecuteScalar(ByVal command As DbCommand) As Object

    End Function

    Private Function DoExecuteNonQuery(ByVal command As DbCommand) As Integer

    End Function

    Private Function DoExecuteReader(ByVal command As DbCommand, ByVal cmdBehavior As CommandBehavior) As IDataReader

    End Function

    Private Function BeginTransaction(ByVal connection As DbConnection) As DbTransaction

    End Function

    Private Sub RollbackTransaction(ByVal tran As DbTransaction)

    End Sub

    Private Sub CommitTransaction(ByVal tran As DbTransaction)

    End Sub

    Private Sub AssignParameterValues(ByVal command As DbCommand, ByVal values() As Object)

    End Sub

    Protected Function CreateParameter(ByVal name As String, ByVal dbType As DbType, ByVal size As Integer, ByVal direction As ParameterDirection, ByVal nullable As Boolean, ByVal precision As Byte, ByVal scale As Byte, ByVal sourceColumn As String, ByVal sourceVersion As DataRowVersion, ByVal value As Object) As DbParameter

    End Function

    Protected Function CreateParameter(ByVal name As String) As DbParameter

    End Function

    Protected Function UserParametersStartIndex() As Integer

    End Function

    Protected Sub ConfigureParameter(ByVal param As DbParameter, ByVal name As String, ByVal dbType As DbType, ByVal size As Integer, ByVal direction As ParameterDirection, ByVal nullable As Boolean, ByVal precision As Byte, ByVal scale As Byte, ByVal sourceColumn As String, ByVal sourceVersion As DataRowVersion, ByVal value As Object)

    End Sub
      
End Class
