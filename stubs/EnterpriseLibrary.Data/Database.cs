// Replaces Enterprise Library's Data Access block, which is not served here.
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Reflection;
using System.Runtime.ExceptionServices;

namespace Microsoft.Practices.EnterpriseLibrary.Data
{
    /// <summary>
    /// Runs commands over a provider's DbProviderFactory. Without a transaction a call opens and
    /// closes its own connection; with one it runs on the transaction's connection and leaves
    /// commit and rollback to the caller.
    /// </summary>
    public abstract class Database
    {
        // Discovered parameters, per connection string and procedure, until ClearParameterCache.
        private static readonly Dictionary<string, DbParameter[]> parameterCache = new Dictionary<string, DbParameter[]>();
        private readonly string connectionString;
        private readonly DbProviderFactory factory;

        protected Database(string connectionString, DbProviderFactory factory)
        {
            this.connectionString = connectionString;
            this.factory = factory;
        }

        public DbConnection CreateConnection()
        {
            DbConnection connection = factory.CreateConnection();
            connection.ConnectionString = connectionString;
            return connection;
        }

        public DbCommand GetSqlStringCommand(string query)
        {
            // Enterprise Library throws ArgumentException when the command text or procedure name
            // given to GetSqlStringCommand or GetStoredProcCommand is null or empty; this stub
            // passes such text on to the command unchecked.
            return CreateCommand(CommandType.Text, query);
        }

        public DbCommand GetStoredProcCommand(string storedProcedureName)
        {
            return CreateCommand(CommandType.StoredProcedure, storedProcedureName);
        }

        /// <summary>The values go by position to the procedure's parameters; a return value takes none.</summary>
        public DbCommand GetStoredProcCommand(string storedProcedureName, params object[] parameterValues)
        {
            DbCommand command = GetStoredProcCommand(storedProcedureName);
            List<DbParameter> parameters = AddCachedParameters(command);
            if (parameters.Count != parameterValues.Length)
                throw new InvalidOperationException("The number of parameters does not match the number of values for " + storedProcedureName + ".");
            for (int i = 0; i < parameterValues.Length; i++)
                parameters[i].Value = parameterValues[i] ?? DBNull.Value;
            return command;
        }

        /// <summary>Binds each parameter to the source column at the same position.</summary>
        public DbCommand GetStoredProcCommandWithSourceColumns(string storedProcedureName, params string[] sourceColumns)
        {
            DbCommand command = GetStoredProcCommand(storedProcedureName);
            List<DbParameter> parameters = AddCachedParameters(command);
            for (int i = 0; i < sourceColumns.Length; i++)
                parameters[i].SourceColumn = sourceColumns[i];
            return command;
        }

        public DbDataAdapter GetDataAdapter()
        {
            return factory.CreateDataAdapter();
        }

        public void LoadDataSet(DbCommand command, DataSet dataSet, string[] tableNames)
        {
            LoadDataSet(command, dataSet, tableNames, null);
        }

        /// <summary>The result sets fill the tables named, in order.</summary>
        public void LoadDataSet(DbCommand command, DataSet dataSet, string[] tableNames, DbTransaction transaction)
        {
            Run(command, transaction, c =>
            {
                using (DbDataAdapter adapter = GetDataAdapter())
                {
                    adapter.SelectCommand = c;
                    // Enterprise Library rejects a null or empty tableNames array with an
                    // exception before running the command; this stub has no such check, so an
                    // empty array adds no mapping and the first result set lands in a table named
                    // Table, and a null array fails here only after the command has been given its
                    // connection.
                    for (int i = 0; i < tableNames.Length; i++)
                        adapter.TableMappings.Add(i == 0 ? "Table" : "Table" + i, tableNames[i]);
                    return adapter.Fill(dataSet);
                }
            });
        }

        public void LoadDataSet(string storedProcedureName, DataSet dataSet, string[] tableNames, params object[] parameterValues)
        {
            LoadDataSet(GetStoredProcCommand(storedProcedureName, parameterValues), dataSet, tableNames, null);
        }

        public void LoadDataSet(DbTransaction transaction, string storedProcedureName, DataSet dataSet, string[] tableNames, params object[] parameterValues)
        {
            LoadDataSet(GetStoredProcCommand(storedProcedureName, parameterValues), dataSet, tableNames, transaction);
        }

        public void LoadDataSet(CommandType commandType, string commandText, DataSet dataSet, string[] tableNames)
        {
            LoadDataSet(CreateCommand(commandType, commandText), dataSet, tableNames, null);
        }

        public void LoadDataSet(DbTransaction transaction, CommandType commandType, string commandText, DataSet dataSet, string[] tableNames)
        {
            LoadDataSet(CreateCommand(commandType, commandText), dataSet, tableNames, transaction);
        }

        public DataSet ExecuteDataSet(DbCommand command)
        {
            return ExecuteDataSet(command, null);
        }

        public DataSet ExecuteDataSet(DbCommand command, DbTransaction transaction)
        {
            DataSet dataSet = new DataSet();
            LoadDataSet(command, dataSet, new[] { "Table" }, transaction);
            return dataSet;
        }

        public DataSet ExecuteDataSet(string storedProcedureName, params object[] parameterValues)
        {
            return ExecuteDataSet(GetStoredProcCommand(storedProcedureName, parameterValues), null);
        }

        public DataSet ExecuteDataSet(DbTransaction transaction, string storedProcedureName, params object[] parameterValues)
        {
            return ExecuteDataSet(GetStoredProcCommand(storedProcedureName, parameterValues), transaction);
        }

        public DataSet ExecuteDataSet(CommandType commandType, string commandText)
        {
            return ExecuteDataSet(CreateCommand(commandType, commandText), null);
        }

        public DataSet ExecuteDataSet(DbTransaction transaction, CommandType commandType, string commandText)
        {
            return ExecuteDataSet(CreateCommand(commandType, commandText), transaction);
        }

        public object ExecuteScalar(DbCommand command)
        {
            return ExecuteScalar(command, null);
        }

        public object ExecuteScalar(DbCommand command, DbTransaction transaction)
        {
            return Run(command, transaction, c => c.ExecuteScalar());
        }

        public object ExecuteScalar(string storedProcedureName, params object[] parameterValues)
        {
            return ExecuteScalar(GetStoredProcCommand(storedProcedureName, parameterValues), null);
        }

        public object ExecuteScalar(DbTransaction transaction, string storedProcedureName, params object[] parameterValues)
        {
            return ExecuteScalar(GetStoredProcCommand(storedProcedureName, parameterValues), transaction);
        }

        public object ExecuteScalar(CommandType commandType, string commandText)
        {
            return ExecuteScalar(CreateCommand(commandType, commandText), null);
        }

        public object ExecuteScalar(DbTransaction transaction, CommandType commandType, string commandText)
        {
            return ExecuteScalar(CreateCommand(commandType, commandText), transaction);
        }

        public int ExecuteNonQuery(DbCommand command)
        {
            return ExecuteNonQuery(command, null);
        }

        public int ExecuteNonQuery(DbCommand command, DbTransaction transaction)
        {
            return Run(command, transaction, c => c.ExecuteNonQuery());
        }

        public int ExecuteNonQuery(string storedProcedureName, params object[] parameterValues)
        {
            return ExecuteNonQuery(GetStoredProcCommand(storedProcedureName, parameterValues), null);
        }

        public int ExecuteNonQuery(DbTransaction transaction, string storedProcedureName, params object[] parameterValues)
        {
            return ExecuteNonQuery(GetStoredProcCommand(storedProcedureName, parameterValues), transaction);
        }

        public int ExecuteNonQuery(CommandType commandType, string commandText)
        {
            return ExecuteNonQuery(CreateCommand(commandType, commandText), null);
        }

        public int ExecuteNonQuery(DbTransaction transaction, CommandType commandType, string commandText)
        {
            return ExecuteNonQuery(CreateCommand(commandType, commandText), transaction);
        }

        /// <summary>Without a transaction the reader keeps its own connection until it is closed.</summary>
        public IDataReader ExecuteReader(DbCommand command)
        {
            return ExecuteReader(command, null);
        }

        public IDataReader ExecuteReader(DbCommand command, DbTransaction transaction)
        {
            if (transaction != null)
                return Run(command, transaction, c => c.ExecuteReader());
            DbConnection connection = OpenConnection();
            command.Connection = connection;
            try
            {
                return command.ExecuteReader(CommandBehavior.CloseConnection);
            }
            catch
            {
                connection.Dispose();
                throw;
            }
        }

        public IDataReader ExecuteReader(string storedProcedureName, params object[] parameterValues)
        {
            return ExecuteReader(GetStoredProcCommand(storedProcedureName, parameterValues), null);
        }

        public IDataReader ExecuteReader(DbTransaction transaction, string storedProcedureName, params object[] parameterValues)
        {
            return ExecuteReader(GetStoredProcCommand(storedProcedureName, parameterValues), transaction);
        }

        public IDataReader ExecuteReader(CommandType commandType, string commandText)
        {
            return ExecuteReader(CreateCommand(commandType, commandText), null);
        }

        public IDataReader ExecuteReader(DbTransaction transaction, CommandType commandType, string commandText)
        {
            return ExecuteReader(CreateCommand(commandType, commandText), transaction);
        }

        /// <summary>
        /// Standard stops at a failing row, Continue skips it, Transactional runs all rows in one
        /// transaction and rolls back on a failure.
        /// </summary>
        public int UpdateDataSet(DataSet dataSet, string tableName, DbCommand insertCommand, DbCommand updateCommand, DbCommand deleteCommand, UpdateBehavior updateBehavior)
        {
            using (DbConnection connection = OpenConnection())
            {
                if (updateBehavior != UpdateBehavior.Transactional)
                    return Update(dataSet.Tables[tableName], insertCommand, updateCommand, deleteCommand, connection, null, updateBehavior == UpdateBehavior.Continue);
                DbTransaction transaction = connection.BeginTransaction();
                try
                {
                    int rows = Update(dataSet.Tables[tableName], insertCommand, updateCommand, deleteCommand, connection, transaction, false);
                    transaction.Commit();
                    return rows;
                }
                catch
                {
                    transaction.Rollback();
                    throw;
                }
            }
        }

        public int UpdateDataSet(DataSet dataSet, string tableName, DbCommand insertCommand, DbCommand updateCommand, DbCommand deleteCommand, DbTransaction transaction)
        {
            return Update(dataSet.Tables[tableName], insertCommand, updateCommand, deleteCommand, transaction.Connection, transaction, false);
        }

        public void AddParameter(DbCommand command, string name, DbType dbType, int size, ParameterDirection direction, bool nullable, byte precision, byte scale, string sourceColumn, DataRowVersion sourceVersion, object value)
        {
            DbParameter parameter = command.CreateParameter();
            parameter.ParameterName = BuildParameterName(name);
            parameter.DbType = dbType;
            parameter.Size = size;
            parameter.Direction = direction;
            parameter.IsNullable = nullable;
            parameter.Precision = precision;
            parameter.Scale = scale;
            parameter.SourceColumn = sourceColumn;
            parameter.SourceVersion = sourceVersion;
            parameter.Value = value ?? DBNull.Value;
            command.Parameters.Add(parameter);
        }

        public void AddParameter(DbCommand command, string name, DbType dbType, ParameterDirection direction, string sourceColumn, DataRowVersion sourceVersion, object value)
        {
            AddParameter(command, name, dbType, 0, direction, false, 0, 0, sourceColumn, sourceVersion, value);
        }

        public void AddOutParameter(DbCommand command, string name, DbType dbType, int size)
        {
            AddParameter(command, name, dbType, size, ParameterDirection.Output, true, 0, 0, string.Empty, DataRowVersion.Default, null);
        }

        public void AddInParameter(DbCommand command, string name, DbType dbType)
        {
            AddParameter(command, name, dbType, ParameterDirection.Input, string.Empty, DataRowVersion.Default, null);
        }

        public void AddInParameter(DbCommand command, string name, DbType dbType, object value)
        {
            AddParameter(command, name, dbType, ParameterDirection.Input, string.Empty, DataRowVersion.Default, value);
        }

        public void AddInParameter(DbCommand command, string name, DbType dbType, string sourceColumn, DataRowVersion sourceVersion)
        {
            AddParameter(command, name, dbType, ParameterDirection.Input, sourceColumn, sourceVersion, null);
        }

        public static void ClearParameterCache()
        {
            lock (parameterCache)
                parameterCache.Clear();
        }

        public void SetParameterValue(DbCommand command, string parameterName, object value)
        {
            command.Parameters[BuildParameterName(parameterName)].Value = value ?? DBNull.Value;
        }

        public object GetParameterValue(DbCommand command, string name)
        {
            return command.Parameters[BuildParameterName(name)].Value;
        }

        /// <summary>Adds the provider's parameter prefix; the bare name where it has none.</summary>
        public virtual string BuildParameterName(string name)
        {
            return name;
        }

        /// <summary>Fills the command's parameters from the database through the provider's command builder.</summary>
        public void DiscoverParameters(DbCommand command)
        {
            using (DbConnection connection = OpenConnection())
            {
                DbCommand discovery = CreateCommand(command.CommandType, command.CommandText);
                discovery.Connection = connection;
                // Enterprise Library's generic database refuses parameter discovery with
                // NotSupportedException, and its SQL Server and Oracle databases call their own
                // command builders directly; this stub instead looks by reflection for a public
                // static DeriveParameters on whatever command builder the factory makes, so for a
                // provider without one derive is null and the Invoke below throws
                // NullReferenceException.
                MethodInfo derive = factory.CreateCommandBuilder().GetType().GetMethod("DeriveParameters",
                    BindingFlags.Public | BindingFlags.Static, null, new[] { discovery.GetType() }, null);
                try
                {
                    derive.Invoke(null, new object[] { discovery });
                }
                catch (TargetInvocationException e)
                {
                    ExceptionDispatchInfo.Capture(e.InnerException).Throw();
                }
                foreach (DbParameter parameter in discovery.Parameters)
                    command.Parameters.Add(((ICloneable)parameter).Clone());
            }
        }

        private List<DbParameter> AddCachedParameters(DbCommand command)
        {
            string key = connectionString + ":" + command.CommandText;
            DbParameter[] cached;
            lock (parameterCache)
            {
                if (!parameterCache.TryGetValue(key, out cached))
                {
                    DiscoverParameters(command);
                    cached = new DbParameter[command.Parameters.Count];
                    command.Parameters.CopyTo(cached, 0);
                    command.Parameters.Clear();
                    parameterCache[key] = cached;
                }
            }
            List<DbParameter> userParameters = new List<DbParameter>();
            foreach (DbParameter parameter in cached)
            {
                DbParameter copy = (DbParameter)((ICloneable)parameter).Clone();
                command.Parameters.Add(copy);
                if (copy.Direction != ParameterDirection.ReturnValue)
                    userParameters.Add(copy);
            }
            return userParameters;
        }

        private DbCommand CreateCommand(CommandType commandType, string commandText)
        {
            DbCommand command = factory.CreateCommand();
            command.CommandType = commandType;
            command.CommandText = commandText;
            return command;
        }

        private DbConnection OpenConnection()
        {
            DbConnection connection = CreateConnection();
            try
            {
                connection.Open();
            }
            catch
            {
                connection.Dispose();
                throw;
            }
            return connection;
        }

        private T Run<T>(DbCommand command, DbTransaction transaction, Func<DbCommand, T> work)
        {
            if (transaction != null)
            {
                command.Connection = transaction.Connection;
                command.Transaction = transaction;
                return work(command);
            }
            using (DbConnection connection = OpenConnection())
            {
                command.Connection = connection;
                return work(command);
            }
        }

        private int Update(DataTable table, DbCommand insertCommand, DbCommand updateCommand, DbCommand deleteCommand, DbConnection connection, DbTransaction transaction, bool continueOnError)
        {
            using (DbDataAdapter adapter = GetDataAdapter())
            {
                adapter.InsertCommand = Attach(insertCommand, connection, transaction);
                adapter.UpdateCommand = Attach(updateCommand, connection, transaction);
                adapter.DeleteCommand = Attach(deleteCommand, connection, transaction);
                adapter.ContinueUpdateOnError = continueOnError;
                return adapter.Update(table);
            }
        }

        private static DbCommand Attach(DbCommand command, DbConnection connection, DbTransaction transaction)
        {
            if (command != null)
            {
                command.Connection = connection;
                command.Transaction = transaction;
            }
            return command;
        }
    }
}
