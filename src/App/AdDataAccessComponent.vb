Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Database = Microsoft.Practices.EnterpriseLibrary.Data.Database
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Data.Oracle
Imports System.Reflection
Imports System
Imports System.Text
Imports System.Data
Imports System.Data.Common
Imports Pelravia.Practices.EnterpriseLibrary.Data
''' <summary>
''' Static helper that maps entity classes to database tables by reflection. The table name is the
''' entity type's simple name and the columns are its public property names. Every public property
''' is expected to carry an AdDbColumnInfoAttribute as its first custom attribute, which supplies
''' the DbType, key, auto-increment, nullability and size flags. Each operation has many thin
''' overloads that fill in defaults and forward to one worker that builds and runs the command.
''' </summary>
Public Class AdDataAccessComponent


    ''' <summary>
    ''' Uses the default connection and no transaction. Dictionary keys name stored-procedure
    ''' parameters; output values end up in the options object built by the four-argument overload.
    ''' </summary>
    Public Shared Function Execute(ByVal storedProcedureName As String, _
                ByVal values As Dictionary(Of String, Object)) As DataSet
        Try
            ' The typed Nothing is needed because a bare Nothing would match both the
            ' AdConnectionInfo overload and the overload taking a connection string name, and the
            ' call would be ambiguous.
            Return AdDataAccessComponent.Execute(Nothing, storedProcedureName, values, CType(Nothing, AdConnectionInfo))
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function
    Public Shared Function Execute(ByVal storedProcedureName As String, _
                ByVal values As Dictionary(Of String, Object), ByVal connectionInfo As AdConnectionInfo) As DataSet
        Try
            Return AdDataAccessComponent.Execute(Nothing, storedProcedureName, values, connectionInfo)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function
    Public Shared Function Execute(ByVal transaction As DbTransaction, ByVal storedProcedureName As String, _
                      ByVal values As Dictionary(Of String, Object)) As DataSet
        Try
            Return AdDataAccessComponent.Execute(transaction, storedProcedureName, values, CType(Nothing, AdConnectionInfo))
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Bundles the arguments into an AdDataAccessOptions with the command timeout from
    ''' ConfigManager, so every dictionary-based Execute call gets that configured timeout.
    ''' </summary>
    Public Shared Function Execute(ByVal transaction As DbTransaction, ByVal storedProcedureName As String, _
                      ByVal values As Dictionary(Of String, Object), ByVal connectionInfo As AdConnectionInfo) As DataSet
        Try
            Dim options As New AdDataAccessOptions(storedProcedureName, values, connectionInfo, transaction, Pelravia.Practices.EnterpriseLibrary.Data.ConfigManager.CommandTimeOut)
            Return AdDataAccessComponent.Execute(options)
        Catch ex As System.Exception
            Throw ex
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Worker for dictionary-based stored-procedure calls. It discovers the procedure's parameters,
    ''' sets the supplied values by name, runs the procedure into a DataSet, then copies every
    ''' non-null output, input-output and return value back into options.StoredProcedureParamList.
    ''' Options is ByRef, but the results reach the caller through that dictionary, not by replacing
    ''' the options object.
    ''' </summary>
    Public Shared Function Execute(ByRef options As AdDataAccessOptions) As DataSet
        Try
            Dim database As Database = CreateDatabase(options.ConnectionInfo)
            Dim command As DbCommand = database.GetStoredProcCommand(options.StoredProcedureName)

            ' Discovery fills command.Parameters with the procedure's declared parameters and
            ' directions. SetParameterValue below then only assigns values and never creates
            ' parameters.
            database.DiscoverParameters(command)
            ' Each key must match a discovered parameter name exactly, including any provider
            ' prefix such as the @ that SQL Server discovery reports. Discovered parameters that
            ' have no key keep their default value.
            For Each key As String In options.StoredProcedureParamList.Keys
                database.SetParameterValue(command, key, options.StoredProcedureParamList(key))
            Next
            command.CommandTimeout = options.CommandTimeout
            Dim dataSet As DataSet
            If (options.Transaction Is Nothing) Then
                dataSet = database.ExecuteDataSet(command)
            Else
                dataSet = database.ExecuteDataSet(command, options.Transaction)
            End If
            ' Only output-type parameters are read back. The first two branches are deliberately
            ' empty so that output, input-output and return-value parameters fall through to the
            ' copy below, and plain inputs take Continue For.
            For Each param In command.Parameters
                If param.Direction = ParameterDirection.InputOutput OrElse _
                            param.Direction = ParameterDirection.Output Then
                ElseIf param.Direction = ParameterDirection.ReturnValue Then
                Else
                    Continue For
                End If

                ' A DBNull result leaves any existing dictionary entry untouched. A non-null
                ' result overwrites the entry or adds a new one, for example a discovered return
                ' value parameter.
                If Not IsDBNull(database.GetParameterValue(command, param.ParameterName)) Then
                    options.StoredProcedureParamList(param.ParameterName) = database.GetParameterValue(command, param.ParameterName)
                End If
            Next
            Return dataSet
        Catch ex As System.Exception
            Throw ex
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Insert overloads that pass the literal 0 for newId discard the generated key, because the
    ''' ByRef argument is a temporary. Overloads that take a ByRef newId forward the caller's
    ''' variable so it receives the key.
    ''' </summary>
    Public Shared Sub Insert(ByVal entity As AdEntity)
        AdDataAccessComponent.Insert(entity, Nothing, CType(Nothing, AdConnectionInfo), 0)
    End Sub
    Public Shared Sub Insert(ByVal entity As AdEntity, ByVal connectionInfo As AdConnectionInfo)
        AdDataAccessComponent.Insert(entity, Nothing, connectionInfo, 0)
    End Sub
    ''' <summary>
    ''' The typed Nothing picks the AdConnectionInfo worker over the overload taking a connection
    ''' string name.
    ''' </summary>
    Public Shared Sub Insert(ByVal entity As AdEntity, ByRef newId As Integer)
        AdDataAccessComponent.Insert(entity, Nothing, CType(Nothing, AdConnectionInfo), newId)
    End Sub
    Public Shared Sub Insert(ByVal entity As AdEntity, ByVal connectionInfo As AdConnectionInfo, ByRef newId As Integer)
        AdDataAccessComponent.Insert(entity, Nothing, connectionInfo, newId)
    End Sub
    Public Shared Sub Insert(ByVal entity As AdEntity, ByVal transaction As DbTransaction, ByRef newId As Integer)
        AdDataAccessComponent.Insert(entity, transaction, CType(Nothing, AdConnectionInfo), newId)
    End Sub
    Public Shared Sub Insert(ByVal entity As AdEntity, ByVal transaction As DbTransaction, ByVal connectionInfo As AdConnectionInfo)
        AdDataAccessComponent.Insert(entity, transaction, connectionInfo, 0)
    End Sub
    Public Shared Sub Insert(ByVal entity As AdEntity, ByVal transaction As DbTransaction)
        AdDataAccessComponent.Insert(entity, transaction, CType(Nothing, AdConnectionInfo), 0)
    End Sub
    ''' <summary>
    ''' Worker for entity inserts. It validates the entity, then builds an INSERT with one column
    ''' per property that is not auto-increment and binds the values as parameters. It then returns
    ''' the new key in newId: through scope_identity on SQL Server, through the sequence's currval
    ''' on Oracle, and as 0 when neither applies.
    ''' </summary>
    Public Shared Sub Insert(ByVal entity As AdEntity, ByVal transaction As DbTransaction, ByVal connectionInfo As AdConnectionInfo, ByRef newId As Integer)
        'validate own entities before insert
        Try
            AdDataAccessComponent.ValidateEntityForInsert(entity)
        Catch ex As System.Exception
            Throw ex
        End Try


        'create database
        Dim db As Database = CreateDatabase(connectionInfo)

        'get information of the entity
        Dim columnInfoAttribute As AdDbColumnInfoAttribute
        Dim value As Object
        'get propertiesof the entity
        Dim propertyInfos As PropertyInfo() = entity.GetType().GetProperties()
        'build column list and value list.
        Dim columnList As New StringBuilder
        Dim valueList As New StringBuilder
        Dim hasAutoIncrement As Boolean = False
        Dim sequenceName As String = Nothing
        ' Provider detection compares the simple class name, so only a database object whose type
        ' is named exactly OracleDatabase gets sequence handling. A null sequence name means no
        ' matching sequence exists and the key is bound like any other column.
        If db.GetType().Name = "OracleDatabase" Then
            sequenceName = GetSequenceName(entity.GetType().Name, connectionInfo)
        End If
        'get column information of the entity via propertiesinfo.
        For Each propertyInfo As PropertyInfo In propertyInfos
            ' Index 0 assumes this attribute is the property's first custom attribute. A property
            ' without it fails with an index error, and one whose first attribute is of another
            ' type fails with a cast error.
            columnInfoAttribute = propertyInfo.GetCustomAttributes(True)(0)
            'if column is autoincrement, skip.
            If columnInfoAttribute.IsAutoIncrement Then
                hasAutoIncrement = True
                Continue For
            Else
                columnList.AppendFormat("{0},", QuoteName(propertyInfo.Name, db))
                ' When an Oracle sequence exists, the primary key column takes sequence.nextval
                ' inline in the SQL instead of a parameter. The parameter loop below must skip
                ' exactly the same properties.
                If Not String.IsNullOrEmpty(sequenceName) And columnInfoAttribute.IsPrimaryKey Then
                    valueList.AppendFormat("{0}.nextval,", sequenceName)
                Else
                    valueList.AppendFormat("{0},", ReBuildParamName(db.BuildParameterName(propertyInfo.Name), db))
                End If
            End If
        Next
        'remove last "," in the lists.
        columnList.Remove(columnList.Length - 1, 1)
        ' Both lists need at least one column that is not auto-increment. With none, Length - 1 is
        ' -1 and Remove throws before any SQL runs.
        valueList.Remove(valueList.Length - 1, 1)

        'build sql command.
        Dim commandText As New StringBuilder
        ' On SQL Server, for type Customer with auto-increment Id plus Name and City, this yields
        ' insert into [Customer]([Name],[City]) values(@Name,@City), and the scope_identity select
        ' is appended below.
        commandText.AppendFormat("insert into {0}(", QuoteName(entity.GetType().Name, db))
        commandText.Append(columnList.ToString())
        commandText.Append(") values(")
        commandText.Append(valueList.ToString())
        commandText.Append(")")


        ' On Oracle the insert is wrapped in an anonymous block, because the key must be read back
        ' with a second statement in the same call. The block ends with select SEQ.currval into
        ' the output parameter from dual.
        If Not String.IsNullOrEmpty(sequenceName) Then
            commandText.Insert(0, "begin ")
            commandText.Append(";")
            commandText.AppendFormat(" select {0}.currval into :{0} from dual; ", sequenceName)
            commandText.Append("  end;")
        End If
        ' scope_identity is appended only when the entity has an auto-increment property. Its
        ' result becomes the ExecuteScalar value assigned to newId.
        If db.GetType().Name = "SqlDatabase" AndAlso hasAutoIncrement Then
            commandText.Append(" select scope_identity()")
        End If
        'Retrieve table access command 
        Dim command As DbCommand
        command = db.GetSqlStringCommand(commandText.ToString())
        If Not String.IsNullOrEmpty(sequenceName) Then
            ' The output parameter receives the currval selected inside the Oracle block. It is
            ' declared Decimal because sequence values come back as numbers.
            db.AddOutParameter(command, db.BuildParameterName(sequenceName), DbType.Decimal, 0)
        End If
        ' This loop must make exactly the same skip decisions as the column loop. Otherwise the
        ' number of placeholders and bound parameters would differ.
        For Each propertyInfo As PropertyInfo In propertyInfos
            columnInfoAttribute = propertyInfo.GetCustomAttributes(True)(0)
            If columnInfoAttribute.IsAutoIncrement OrElse (Not String.IsNullOrEmpty(sequenceName) And columnInfoAttribute.IsPrimaryKey) Then
                Continue For
            Else
                value = propertyInfo.GetValue(entity, Nothing)
                ' Properties that are Nothing are sent as DBNull. ValidateEntityForInsert has
                ' already rejected Nothing for columns that do not allow nulls.
                If value Is Nothing Then
                    value = DBNull.Value
                End If

                db.AddInParameter(command, db.BuildParameterName(propertyInfo.Name), columnInfoAttribute.DbType, value)
            End If

        Next
        Try
            If transaction Is Nothing Then
                ' ExecuteScalar returns Object, which is converted implicitly to Integer. A plain
                ' insert yields Nothing, which converts to 0. A scope_identity result such as 17D
                ' becomes 17.
                newId = db.ExecuteScalar(command)
            Else

                newId = db.ExecuteScalar(command, transaction)
            End If
            ' For Oracle the scalar is overwritten with the output parameter filled by the currval
            ' select.
            If Not String.IsNullOrEmpty(sequenceName) Then
                newId = db.GetParameterValue(command, sequenceName)
            End If
        Catch ex As System.Exception
            Throw ex
        End Try

    End Sub
    ''' <summary>
    ''' Same algorithm as the entity Insert worker, but reads the entity, connection and transaction
    ''' from options. It also applies options.CommandTimeout and stores the new key in
    ''' options.NewPkValue instead of a ByRef argument.
    ''' </summary>
    Public Shared Sub Insert(options As AdDataAccessOptions)
        Try
            AdDataAccessComponent.ValidateEntityForInsert(options.Entity)
        Catch ex As System.Exception
            Throw ex
        End Try
        'create database
        Dim db As Database = CreateDatabase(options.ConnectionInfo)

        'get information of the entity
        Dim columnInfoAttribute As AdDbColumnInfoAttribute
        Dim value As Object
        'get propertiesof the entity
        Dim propertyInfos As PropertyInfo() = options.Entity.GetType().GetProperties()
        'build column list and value list.
        Dim columnList As New StringBuilder
        Dim valueList As New StringBuilder
        Dim hasAutoIncrement As Boolean = False
        Dim sequenceName As String = Nothing
        If db.GetType().Name = "OracleDatabase" Then
            sequenceName = GetSequenceName(options.Entity.GetType().Name, options.ConnectionInfo)
        End If
        'get column information of the entity via propertiesinfo.
        For Each propertyInfo As PropertyInfo In propertyInfos
            columnInfoAttribute = propertyInfo.GetCustomAttributes(True)(0)
            'if column is autoincrement, skip.
            If columnInfoAttribute.IsAutoIncrement Then
                hasAutoIncrement = True
                Continue For
            Else
                columnList.AppendFormat("{0},", QuoteName(propertyInfo.Name, db))
                If Not String.IsNullOrEmpty(sequenceName) And columnInfoAttribute.IsPrimaryKey Then
                    valueList.AppendFormat("{0}.nextval,", sequenceName)
                Else
                    valueList.AppendFormat("{0},", ReBuildParamName(db.BuildParameterName(propertyInfo.Name), db))
                End If
            End If
        Next
        'remove last "," in the lists.
        columnList.Remove(columnList.Length - 1, 1)
        valueList.Remove(valueList.Length - 1, 1)

        'build sql command.
        Dim commandText As New StringBuilder
        commandText.AppendFormat("insert into {0}(", QuoteName(options.Entity.GetType().Name, db))
        commandText.Append(columnList.ToString())
        commandText.Append(") values(")
        commandText.Append(valueList.ToString())
        commandText.Append(")")


        If Not String.IsNullOrEmpty(sequenceName) Then
            commandText.Insert(0, "begin ")
            commandText.Append(";")
            commandText.AppendFormat(" select {0}.currval into :{0} from dual; ", sequenceName)
            commandText.Append("  end;")
        End If
        If db.GetType().Name = "SqlDatabase" AndAlso hasAutoIncrement Then
            commandText.Append(" select scope_identity()")
        End If
        'Retrieve table access command 
        Dim command As DbCommand
        command = db.GetSqlStringCommand(commandText.ToString())
        If Not String.IsNullOrEmpty(sequenceName) Then
            db.AddOutParameter(command, db.BuildParameterName(sequenceName), DbType.Decimal, 0)
        End If
        For Each propertyInfo As PropertyInfo In propertyInfos
            columnInfoAttribute = propertyInfo.GetCustomAttributes(True)(0)

            If columnInfoAttribute.IsAutoIncrement OrElse (Not String.IsNullOrEmpty(sequenceName) And columnInfoAttribute.IsPrimaryKey) Then
                Continue For
            Else
                value = propertyInfo.GetValue(options.Entity, Nothing)

                If value Is Nothing Then
                    value = DBNull.Value
                End If

                db.AddInParameter(command, db.BuildParameterName(propertyInfo.Name), columnInfoAttribute.DbType, value)
            End If

        Next
        Try
            ' Only the options-based workers set a timeout. The other overloads run with the
            ' provider's default command timeout.
            command.CommandTimeout = options.CommandTimeout
            If options.Transaction Is Nothing Then
                ' Set in every case. A plain insert stores whatever ExecuteScalar returns; for
                ' Oracle the value is replaced by the sequence read just below.
                options.NewPkValue = db.ExecuteScalar(command)
            Else
                options.NewPkValue = db.ExecuteScalar(command, options.Transaction)
            End If
            If Not String.IsNullOrEmpty(sequenceName) Then
                options.NewPkValue = db.GetParameterValue(command, sequenceName)
            End If
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Update overloads that take no criteria pass Nothing for it. The worker then targets the
    ''' single row identified by the entity's primary key value.
    ''' </summary>
    Public Shared Function Update(ByVal entity As AdEntity) As Integer
        Return AdDataAccessComponent.Update(entity, Nothing, Nothing, CType(Nothing, AdConnectionInfo))
    End Function
    Public Shared Function Update(ByVal entity As AdEntity, ByVal transaction As DbTransaction) As Integer
        Return AdDataAccessComponent.Update(entity, Nothing, transaction, CType(Nothing, AdConnectionInfo))
    End Function
    Public Shared Function Update(ByVal entity As AdEntity, ByVal connectionInfo As AdConnectionInfo) As Integer
        Return AdDataAccessComponent.Update(entity, Nothing, Nothing, connectionInfo)
    End Function
    Public Shared Function Update(ByVal entity As AdEntity, ByVal transaction As DbTransaction, ByVal connectionInfo As AdConnectionInfo) As Integer
        Return AdDataAccessComponent.Update(entity, Nothing, transaction, connectionInfo)
    End Function
    Public Shared Function Update(ByVal entity As AdEntity, ByVal criteria As String) As Integer
        Return AdDataAccessComponent.Update(entity, criteria, Nothing, CType(Nothing, AdConnectionInfo))
    End Function
    Public Shared Function Update(ByVal entity As AdEntity, ByVal criteria As String, ByVal connectionInfo As AdConnectionInfo) As Integer
        Return AdDataAccessComponent.Update(entity, criteria, Nothing, connectionInfo)
    End Function
    Public Shared Function Update(ByVal entity As AdEntity, ByVal criteria As String, ByVal transaction As DbTransaction) As Integer
        Return AdDataAccessComponent.Update(entity, criteria, transaction, CType(Nothing, AdConnectionInfo))
    End Function
    ''' <summary>
    ''' Worker for updates. Only properties whose value is not Nothing and that are neither key nor
    ''' auto-increment go into the SET list, so a Nothing property leaves its column unchanged and
    ''' can never clear it. The row is chosen either by primary key or by a caller-supplied criteria
    ''' string. Returns the affected row count, or 0 without touching the database when no property
    ''' qualifies.
    ''' </summary>
    Public Shared Function Update(ByVal entity As AdEntity, ByVal criteria As String, ByVal transaction As DbTransaction, ByVal connectionInfo As AdConnectionInfo) As Integer
        'validate own entities before update
        Try
            AdDataAccessComponent.ValidateEntityForUpdate(entity)
        Catch ex As System.Exception
            Throw ex
        End Try


        'create database
        Dim db As Database = CreateDatabase(connectionInfo)

        'build update sql command
        Dim commandText As New StringBuilder

        'get columns information of entity.
        Dim propertyInfos As PropertyInfo() = entity.GetType().GetProperties()
        Dim columnInfoAttribute As AdDbColumnInfoAttribute
        Dim value As Object
        Dim pkPropertyInfo As PropertyInfo = Nothing
        Dim pkColumnInfoAttribute As AdDbColumnInfoAttribute = Nothing

        ' The loop does not stop at the first key, so with several key properties the last one
        ' found is used for the WHERE clause.
        For Each propertyInfo As PropertyInfo In propertyInfos
            columnInfoAttribute = propertyInfo.GetCustomAttributes(True)(0)
            If columnInfoAttribute.IsPrimaryKey Then
                pkPropertyInfo = propertyInfo
                pkColumnInfoAttribute = columnInfoAttribute
            End If
            'if column is autoincrement or primary key, skip.
            If columnInfoAttribute.IsAutoIncrement OrElse columnInfoAttribute.IsPrimaryKey Then
                Continue For
            End If
            value = propertyInfo.GetValue(entity, Nothing)
            ' A Nothing value means leave this column alone. The parameter loop below applies the
            ' same test, so placeholders and parameters stay paired.
            If value IsNot Nothing Then
                ' The separator is added before every assignment except the first. Example: Name
                ' and City give [Name] = @Name, [City] = @City on SQL Server.
                If Not String.IsNullOrEmpty(commandText.ToString()) Then
                    commandText.Append(", ")
                End If
                commandText.AppendFormat("{0} = {1}", QuoteName(propertyInfo.Name, db), ReBuildParamName(db.BuildParameterName(propertyInfo.Name), db))
            End If

        Next
        'every column left alone: there is nothing to update.
        If commandText.Length = 0 Then Return 0

        ' Without criteria the entity needs a primary-key property. Otherwise pkPropertyInfo is
        ' Nothing and reading its Name throws.
        If String.IsNullOrEmpty(criteria) Then
            commandText.AppendFormat("  where {0} = {1}", QuoteName(pkPropertyInfo.Name, db), ReBuildParamName(db.BuildParameterName(pkPropertyInfo.Name), db))
        Else
            ' The criteria text is appended verbatim after where, so it must already be valid SQL
            ' for the target provider.
            commandText.AppendFormat(" where {0}", criteria)
        End If
        ' The update prefix is inserted at position 0 only now, because the comma logic above
        ' relies on the builder starting out empty.
        commandText.Insert(0, String.Format("update {0} set ", QuoteName(entity.GetType().Name, db)))

        Dim command As DbCommand
        command = db.GetSqlStringCommand(commandText.ToString())

        ' Mirrors the SET-list loop exactly: same skips and same Nothing test. Every placeholder
        ' gets one parameter.
        For Each propertyInfo As PropertyInfo In propertyInfos
            columnInfoAttribute = propertyInfo.GetCustomAttributes(True)(0)
            'if column is autoincrement or primary key, skip.
            If columnInfoAttribute.IsAutoIncrement OrElse columnInfoAttribute.IsPrimaryKey Then
                Continue For
            End If
            value = propertyInfo.GetValue(entity, Nothing)
            If value IsNot Nothing Then
                db.AddInParameter(command, db.BuildParameterName(propertyInfo.Name), columnInfoAttribute.DbType, value)
            End If
        Next
        If String.IsNullOrEmpty(criteria) Then
            ' The key parameter is bound only when the key-based WHERE clause was generated. With
            ' custom criteria the key value is ignored.
            db.AddInParameter(command, db.BuildParameterName(pkPropertyInfo.Name), pkColumnInfoAttribute.DbType, pkPropertyInfo.GetValue(entity, Nothing))
        End If

        Try
            If transaction Is Nothing Then
                ' ExecuteNonQuery returns the number of rows the provider reports as changed; 0
                ' means no row matched.
                Return db.ExecuteNonQuery(command)
            Else
                Return db.ExecuteNonQuery(command, transaction)
            End If
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Options-based twin of the update worker. It reads entity, criteria, connection and
    ''' transaction from options and also applies options.CommandTimeout.
    ''' </summary>
    Public Shared Function Update(ByVal options As AdDataAccessOptions) As Integer
        'validate own entities before update
        Try
            AdDataAccessComponent.ValidateEntityForUpdate(options.Entity)
        Catch ex As System.Exception
            Throw ex
        End Try


        'create database
        Dim db As Database = CreateDatabase(options.ConnectionInfo)

        'build update sql command
        Dim commandText As New StringBuilder

        'get columns information of entity.
        Dim propertyInfos As PropertyInfo() = options.Entity.GetType().GetProperties()
        Dim columnInfoAttribute As AdDbColumnInfoAttribute
        Dim value As Object
        Dim pkPropertyInfo As PropertyInfo = Nothing
        Dim pkColumnInfoAttribute As AdDbColumnInfoAttribute = Nothing

        For Each propertyInfo As PropertyInfo In propertyInfos
            columnInfoAttribute = propertyInfo.GetCustomAttributes(True)(0)
            If columnInfoAttribute.IsPrimaryKey Then
                pkPropertyInfo = propertyInfo
                pkColumnInfoAttribute = columnInfoAttribute
            End If
            'if column is autoincrement or primary key, skip.
            If columnInfoAttribute.IsAutoIncrement OrElse columnInfoAttribute.IsPrimaryKey Then
                Continue For
            End If
            value = propertyInfo.GetValue(options.Entity, Nothing)
            If value IsNot Nothing Then
                If Not String.IsNullOrEmpty(commandText.ToString()) Then
                    commandText.Append(", ")
                End If
                commandText.AppendFormat("{0} = {1}", QuoteName(propertyInfo.Name, db), ReBuildParamName(db.BuildParameterName(propertyInfo.Name), db))
            End If

        Next
        'every column left alone: there is nothing to update.
        If commandText.Length = 0 Then Return 0

        If String.IsNullOrEmpty(options.Criteria) Then
            commandText.AppendFormat("  where {0} = {1}", QuoteName(pkPropertyInfo.Name, db), ReBuildParamName(db.BuildParameterName(pkPropertyInfo.Name), db))
        Else
            commandText.AppendFormat(" where {0}", options.Criteria)
        End If
        commandText.Insert(0, String.Format("update {0} set ", QuoteName(options.Entity.GetType().Name, db)))

        Dim command As DbCommand
        command = db.GetSqlStringCommand(commandText.ToString())

        For Each propertyInfo As PropertyInfo In propertyInfos
            columnInfoAttribute = propertyInfo.GetCustomAttributes(True)(0)
            'if column is autoincrement or primary key, skip.
            If columnInfoAttribute.IsAutoIncrement OrElse columnInfoAttribute.IsPrimaryKey Then
                Continue For
            End If
            value = propertyInfo.GetValue(options.Entity, Nothing)
            If value IsNot Nothing Then
                db.AddInParameter(command, db.BuildParameterName(propertyInfo.Name), columnInfoAttribute.DbType, value)
            End If
        Next
        If String.IsNullOrEmpty(options.Criteria) Then
            db.AddInParameter(command, db.BuildParameterName(pkPropertyInfo.Name), pkColumnInfoAttribute.DbType, pkPropertyInfo.GetValue(options.Entity, Nothing))
        End If


        Try
            ' The timeout is applied inside the Try, just before execution, after the text and
            ' parameters are complete.
            command.CommandTimeout = options.CommandTimeout
            If options.Transaction Is Nothing Then
                Return db.ExecuteNonQuery(command)
            Else
                Return db.ExecuteNonQuery(command, options.Transaction)
            End If
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' These overloads pass a new AdConnectionInfo instead of Nothing. CreateDatabase treats one
    ''' whose name and connection string are both empty the same as Nothing and uses the default
    ''' connection.
    ''' </summary>
    Public Shared Function Delete(ByVal entity As AdEntity) As Integer
        Return AdDataAccessComponent.Delete(entity, Nothing, Nothing, New AdConnectionInfo())
    End Function
    Public Shared Function Delete(ByVal entity As AdEntity, ByVal transaction As DbTransaction) As Integer
        Return AdDataAccessComponent.Delete(entity, Nothing, transaction, New AdConnectionInfo())
    End Function
    Public Shared Function Delete(ByVal entity As AdEntity, ByVal connectionInfo As AdConnectionInfo) As Integer
        Return AdDataAccessComponent.Delete(entity, Nothing, Nothing, connectionInfo)
    End Function
    Public Shared Function Delete(ByVal entity As AdEntity, ByVal transaction As DbTransaction, ByVal connectionInfo As AdConnectionInfo) As Integer
        Return AdDataAccessComponent.Delete(entity, Nothing, transaction, connectionInfo)
    End Function
    Public Shared Function Delete(ByVal entity As AdEntity, ByVal criteria As String) As Integer
        Return AdDataAccessComponent.Delete(entity, criteria, Nothing, New AdConnectionInfo())
    End Function
    Public Shared Function Delete(ByVal entity As AdEntity, ByVal criteria As String, ByVal connectionInfo As AdConnectionInfo) As Integer
        Return AdDataAccessComponent.Delete(entity, criteria, Nothing, connectionInfo)
    End Function
    Public Shared Function Delete(ByVal entity As AdEntity, ByVal criteria As String, ByVal transaction As DbTransaction) As Integer
        Return AdDataAccessComponent.Delete(entity, criteria, transaction, New AdConnectionInfo())
    End Function
    ''' <summary>
    ''' Worker for deletes. It removes the row whose primary key equals the entity's key value, or
    ''' every row matching the criteria text when criteria is given. Unlike Insert and Update, it
    ''' does not validate the entity first. Returns the provider's affected-row count.
    ''' </summary>
    Public Shared Function Delete(ByVal entity As AdEntity, ByVal criteria As String, ByVal transaction As DbTransaction, ByVal connectionInfo As AdConnectionInfo) As Integer
        'get columns information of entity.
        Dim propertyInfos As PropertyInfo() = entity.GetType().GetProperties()
        'create database
        Dim db As Database = CreateDatabase(connectionInfo)

        Dim pkPropertyInfo As PropertyInfo = Nothing
        Dim pkAttributeInfo As AdDbColumnInfoAttribute = Nothing
        Dim columnInfoAttribute As AdDbColumnInfoAttribute
        ' The whole property list is scanned without Exit For, so the last key property wins. Each
        ' property still needs the column attribute first, even when criteria is supplied.
        For Each propertyInfo As PropertyInfo In propertyInfos
            columnInfoAttribute = propertyInfo.GetCustomAttributes(True)(0)
            If columnInfoAttribute.IsPrimaryKey Then
                pkPropertyInfo = propertyInfo
                pkAttributeInfo = columnInfoAttribute
            End If
        Next

        Dim commandText As New StringBuilder
        commandText.AppendFormat("delete from {0}", QuoteName(entity.GetType().Name, db))
        ' Example on SQL Server with key Id: delete from [Customer] where [Id] = @Id. With
        ' criteria Name = 'x', the text becomes delete from [Customer] where Name = 'x'.
        If String.IsNullOrEmpty(criteria) Then
            commandText.AppendFormat(" where {0} =  {1}", QuoteName(pkPropertyInfo.Name, db), ReBuildParamName(db.BuildParameterName(pkPropertyInfo.Name), db))
        Else
            commandText.AppendFormat(" where {0}", criteria)
        End If

        'Retrieve table access command
        Dim command As DbCommand
        command = db.GetSqlStringCommand(commandText.ToString())
        ' The key parameter is added only for the key-based WHERE clause. With criteria, the
        ' entity's property values play no part.
        If String.IsNullOrEmpty(criteria) Then
            db.AddInParameter(command, db.BuildParameterName(pkPropertyInfo.Name), pkAttributeInfo.DbType, pkPropertyInfo.GetValue(entity, Nothing))
        End If

        Try
            If transaction Is Nothing Then
                Return db.ExecuteNonQuery(command)
            Else
                Return db.ExecuteNonQuery(command, transaction)
            End If
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Options-based delete. It follows the same rules as the worker above but does not apply
    ''' options.CommandTimeout.
    ''' </summary>
    Public Shared Function Delete(ByVal options As AdDataAccessOptions) As Integer
        'get columns information of entity.
        Dim propertyInfos As PropertyInfo() = options.Entity.GetType().GetProperties()
        'create database
        Dim db As Database = CreateDatabase(options.ConnectionInfo)

        Dim pkPropertyInfo As PropertyInfo = Nothing
        Dim pkAttributeInfo As AdDbColumnInfoAttribute = Nothing
        Dim columnInfoAttribute As AdDbColumnInfoAttribute
        For Each propertyInfo As PropertyInfo In propertyInfos
            columnInfoAttribute = propertyInfo.GetCustomAttributes(True)(0)
            If columnInfoAttribute.IsPrimaryKey Then
                pkPropertyInfo = propertyInfo
                pkAttributeInfo = columnInfoAttribute
            End If
        Next

        Dim commandText As New StringBuilder
        commandText.AppendFormat("delete from {0}", QuoteName(options.Entity.GetType().Name, db))
        If String.IsNullOrEmpty(options.Criteria) Then
            commandText.AppendFormat(" where {0} =  {1}", QuoteName(pkPropertyInfo.Name, db), ReBuildParamName(db.BuildParameterName(pkPropertyInfo.Name), db))
        Else
            commandText.AppendFormat(" where {0}", options.Criteria)
        End If

        'Retrieve table access command
        Dim command As DbCommand
        command = db.GetSqlStringCommand(commandText.ToString())
        If String.IsNullOrEmpty(options.Criteria) Then
            db.AddInParameter(command, db.BuildParameterName(pkPropertyInfo.Name), pkAttributeInfo.DbType, pkPropertyInfo.GetValue(options.Entity, Nothing))
        End If

        Try
            If options.Transaction Is Nothing Then
                Return db.ExecuteNonQuery(command)
            Else
                Return db.ExecuteNonQuery(command, options.Transaction)
            End If
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Loads every column of the entity's table into a DataTable, optionally filtered by
    ''' options.Criteria, inside options.Transaction when one is given. No entity attributes are
    ''' read here.
    ''' </summary>
    Public Shared Function RetrieveDataTable(ByVal options As AdDataAccessOptions) As DataTable
        Dim db As Database = CreateDatabase(options.ConnectionInfo)

        ' Example: for type Customer on SQL Server with criteria City = 'Oslo', the query is
        ' select * from [Customer] where City = 'Oslo'.
        Dim query As String = String.Format("select * from {0}", QuoteName(options.EntityType.Name, db))
        If Not String.IsNullOrEmpty(options.Criteria) Then
            query &= " where " & options.Criteria
        End If

        ' Declared outside the Try so the Finally block can close the reader when ExecuteReader or
        ' Load fails.
        Dim dr As IDataReader = Nothing
        Try
            If options.Transaction Is Nothing Then
                dr = db.ExecuteReader(CommandType.Text, query)
            Else
                dr = db.ExecuteReader(options.Transaction, CommandType.Text, query)
            End If
            Dim dt As New DataTable
            dt.Load(dr)
            Return dt
        Catch ex As System.Exception
            Throw ex
        Finally
            ' The IsClosed test prevents closing a reader twice. The null test covers an
            ' ExecuteReader call that threw before assigning dr.
            If dr IsNot Nothing AndAlso Not dr.IsClosed Then
                dr.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Same query as the options overload, but always runs outside any transaction and with the
    ''' default timeout.
    ''' </summary>
    Public Shared Function RetrieveDataTable(ByVal entityType As Type, ByVal criteria As String, ByVal connectionInfo As AdConnectionInfo) As DataTable
        Dim db As Database = CreateDatabase(connectionInfo)
        Dim query As String = String.Format("select * from {0}", QuoteName(entityType.Name, db))
        If Not String.IsNullOrEmpty(criteria) Then
            query &= " where " & criteria
        End If

        Dim dr As IDataReader = Nothing
        Try
            dr = db.ExecuteReader(CommandType.Text, query)
            Dim dt As New DataTable
            dt.Load(dr)
            Return dt
        Catch ex As System.Exception
            Throw ex
        Finally
            If dr IsNot Nothing AndAlso Not dr.IsClosed Then
                dr.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' An empty criteria string and Nothing behave the same here, because both fail IsNullOrEmpty
    ''' and no where clause is added.
    ''' </summary>
    Public Shared Function RetrieveDataTable(ByVal entityType As Type) As DataTable
        Return AdDataAccessComponent.RetrieveDataTable(entityType, String.Empty, CType(Nothing, AdConnectionInfo))
    End Function
    Public Shared Function RetrieveDataTable(ByVal entityType As Type, ByVal criteria As String) As DataTable
        Return AdDataAccessComponent.RetrieveDataTable(entityType, criteria, CType(Nothing, AdConnectionInfo))
    End Function
    Public Shared Function RetrieveDataTable(ByVal entityType As Type, ByVal connectionInfo As AdConnectionInfo) As DataTable
        Return AdDataAccessComponent.RetrieveDataTable(entityType, Nothing, connectionInfo)
    End Function
    ''' <summary>
    ''' Delegates to the non-transactional RetrieveDataTable, so options.Transaction is not used
    ''' here. The result is a List(Of options.EntityType) typed as Object.
    ''' </summary>
    Public Shared Function Retrieve(ByVal options As AdDataAccessOptions) As Object
        Dim dt As DataTable = AdDataAccessComponent.RetrieveDataTable(options.EntityType, options.Criteria, options.ConnectionInfo)
        Return AdDataAccessComponent.ToListOfEntity(options.EntityType, dt)
    End Function
    Public Shared Function Retrieve(ByVal entityType As Type, ByVal criteria As String, ByVal connectionInfo As AdConnectionInfo) As Object
        Dim dt As DataTable = AdDataAccessComponent.RetrieveDataTable(entityType, criteria, connectionInfo)
        Return AdDataAccessComponent.ToListOfEntity(entityType, dt)
    End Function
    ''' <summary>
    ''' Passes a new AdConnectionInfo, which CreateDatabase maps to the default connection when its
    ''' name and connection string are empty.
    ''' </summary>
    Public Shared Function Retrieve(ByVal entityType As Type) As Object
        Return AdDataAccessComponent.Retrieve(entityType, String.Empty, New AdConnectionInfo())
    End Function
    Public Shared Function Retrieve(ByVal entityType As Type, ByVal connectionInfo As AdConnectionInfo) As Object
        Return AdDataAccessComponent.Retrieve(entityType, Nothing, connectionInfo)
    End Function
    Public Shared Function Retrieve(ByVal entityType As Type, ByVal criteria As String) As Object
        Return AdDataAccessComponent.Retrieve(entityType, criteria, New AdConnectionInfo())
    End Function
    ''' <summary>
    ''' Finds the first primary-key property of the entity type and loads the row whose key equals
    ''' options.PkValue. Returns the first matching row, or Nothing when no row matches.
    ''' </summary>
    Public Shared Function RetrieveDataRowByKey(ByVal options As AdDataAccessOptions) As DataRow
        Dim columnInfoAttribute As AdDbColumnInfoAttribute
        Dim propertyInfos As PropertyInfo() = options.EntityType.GetProperties()
        Dim propertyInfo As PropertyInfo = Nothing

        'get primary key's name
        For Each pi As PropertyInfo In propertyInfos
            ' Exit For below means the first key property wins here, unlike Update and Delete,
            ' which keep the last one.
            columnInfoAttribute = pi.GetCustomAttributes(True)(0)
            If columnInfoAttribute.IsPrimaryKey Then
                propertyInfo = pi
                Exit For
            End If
        Next

        ' The criteria is built as unquoted column name, equals sign, and the value's string form.
        ' Example: Id with PkValue 42 gives Id = 42. A type with no key property fails here with a
        ' null reference.
        Dim dt As DataTable = AdDataAccessComponent.RetrieveDataTable(options.EntityType, String.Format("{0} = {1}", propertyInfo.Name, options.PkValue), options.ConnectionInfo)
        ' Only row 0 is returned; any further matches are ignored.
        If dt.Rows.Count = 0 Then
            Return Nothing
        Else
            Return dt.Rows(0)
        End If
    End Function
    ''' <summary>
    ''' Integer-key variant of the lookup above. It works the same way, with id formatted into the
    ''' criteria text.
    ''' </summary>
    Public Shared Function RetrieveDataRowByKey(ByVal entityType As Type, ByVal id As Integer, ByVal connectionInfo As AdConnectionInfo) As DataRow
        Dim columnInfoAttribute As AdDbColumnInfoAttribute
        Dim propertyInfos As PropertyInfo() = entityType.GetProperties()
        Dim propertyInfo As PropertyInfo = Nothing

        'get primary key's name
        For Each pi As PropertyInfo In propertyInfos
            columnInfoAttribute = pi.GetCustomAttributes(True)(0)
            If columnInfoAttribute.IsPrimaryKey Then
                propertyInfo = pi
                Exit For
            End If
        Next

        Dim dt As DataTable = AdDataAccessComponent.RetrieveDataTable(entityType, String.Format("{0} = {1}", propertyInfo.Name, id), connectionInfo)
        If dt.Rows.Count = 0 Then
            Return Nothing
        Else
            Return dt.Rows(0)
        End If
    End Function
    Public Shared Function RetrieveDataRowByKey(ByVal entityType As Type, ByVal id As Integer) As DataRow
        Return AdDataAccessComponent.RetrieveDataRowByKey(entityType, id, Nothing)
    End Function
    ''' <summary>
    ''' Goes through the Integer overload, so options.PkValue is converted to Integer first. A
    ''' missing row yields Nothing, because ToEntity returns Nothing for a Nothing row.
    ''' </summary>
    Public Shared Function RetrieveByKey(ByVal options As AdDataAccessOptions) As Object
        Dim dr As DataRow = AdDataAccessComponent.RetrieveDataRowByKey(options.EntityType, options.PkValue, options.ConnectionInfo)
        Return AdDataAccessComponent.ToEntity(options.EntityType, dr)
    End Function
    Public Shared Function RetrieveByKey(ByVal entityType As Type, ByVal id As Integer, ByVal connectionInfo As AdConnectionInfo) As Object
        Dim dr As DataRow = AdDataAccessComponent.RetrieveDataRowByKey(entityType, id, connectionInfo)
        Return AdDataAccessComponent.ToEntity(entityType, dr)
    End Function
    Public Shared Function RetrieveByKey(ByVal entityType As Type, id As Integer) As Object
        Return AdDataAccessComponent.RetrieveByKey(entityType, id, Nothing)
    End Function
    ''' <summary>
    ''' Passes Nothing for both the criteria and the connection: the whole table is counted on the
    ''' default connection.
    ''' </summary>
    Public Shared Function Count(ByVal entityType As Type) As Integer
        Return AdDataAccessComponent.Count(entityType, Nothing, Nothing)
    End Function
    ''' <summary>
    ''' Counts rows through a scalar query and honours options.Transaction. The Object result is
    ''' converted implicitly to Integer.
    ''' </summary>
    Public Shared Function Count(ByVal options As AdDataAccessOptions) As Integer
        'create database
        Dim db As Database = CreateDatabase(options.ConnectionInfo)

        'build sql command
        Dim commandText As New StringBuilder
        ' Example: select count(0) from [Customer] where City = 'Oslo' on SQL Server.
        commandText.AppendFormat("select count(0) from {0}", QuoteName(options.EntityType.Name, db))
        If Not String.IsNullOrEmpty(options.Criteria) Then
            commandText.AppendFormat(" where {0}", options.Criteria)
        End If
        Dim command As DbCommand
        command = db.GetSqlStringCommand(commandText.ToString())

        'execute sql statement
        Try
            If options.Transaction Is Nothing Then
                Return db.ExecuteScalar(command)
            Else
                Return db.ExecuteScalar(command, options.Transaction)
            End If
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    Public Shared Function Count(ByVal entityType As Type, ByVal connectionInfo As AdConnectionInfo) As Integer
        Return AdDataAccessComponent.Count(entityType, Nothing, connectionInfo)
    End Function
    Public Shared Function Count(ByVal entityType As Type, ByVal criteria As String) As Integer
        Return AdDataAccessComponent.Count(entityType, criteria, Nothing)
    End Function
    ''' <summary>
    ''' Wraps the arguments in a fresh AdDataAccessOptions without a transaction and reuses the
    ''' options worker.
    ''' </summary>
    Public Shared Function Count(ByVal entityType As Type, ByVal criteria As String, ByVal connectionInfo As AdConnectionInfo) As Integer
        Dim options As New AdDataAccessOptions
        With options
            .EntityType = entityType
            .Criteria = criteria
            .ConnectionInfo = connectionInfo
        End With

        Return AdDataAccessComponent.Count(options)
    End Function
    ''' <summary>
    ''' Returns the largest value of options.ColumnName, optionally filtered, converted to Integer.
    ''' </summary>
    Public Shared Function Max(ByVal options As AdDataAccessOptions) As Integer
        'create database
        Dim db As Database = CreateDatabase(options.ConnectionInfo)

        'build sql command
        Dim commandText As New StringBuilder
        ' The column name goes through QuoteName too. Example: select max([Id]) from [Customer].
        commandText.AppendFormat("select max({0}) from {1}", QuoteName(options.ColumnName, db), QuoteName(options.EntityType.Name, db))
        If Not String.IsNullOrEmpty(options.Criteria) Then
            commandText.AppendFormat(" where {0}", options.Criteria)
        End If
        Dim command As DbCommand
        command = db.GetSqlStringCommand(commandText.ToString())

        'execute sql statement
        Try
            Dim value As Object
            If options.Transaction Is Nothing Then
                value = db.ExecuteScalar(command)
            Else
                value = db.ExecuteScalar(command, options.Transaction)
            End If
            'no matching row gives database null.
            Return If(IsDBNull(value), 0, value)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Thin wrappers that build an options object through the four-argument overload; missing
    ''' criteria and connection are passed as Nothing.
    ''' </summary>
    Public Shared Function Max(ByVal entityType As Type, ByVal columnName As String) As Integer
        Return AdDataAccessComponent.Max(entityType, columnName, Nothing, Nothing)
    End Function
    Public Shared Function Max(ByVal entityType As Type, ByVal columnName As String, ByVal connectionInfo As AdConnectionInfo) As Integer
        Return AdDataAccessComponent.Max(entityType, columnName, Nothing, connectionInfo)
    End Function
    Public Shared Function Max(ByVal entityType As Type, ByVal columnName As String, ByVal criteria As String) As Integer
        Return AdDataAccessComponent.Max(entityType, columnName, criteria, Nothing)
    End Function
    Public Shared Function Max(ByVal entityType As Type, ByVal columnName As String, ByVal criteria As String, ByVal connectionInfo As AdConnectionInfo) As Integer
        Dim options As New AdDataAccessOptions
        With options
            .EntityType = entityType
            .ColumnName = columnName
            .Criteria = criteria
            .ConnectionInfo = connectionInfo
        End With

        Return AdDataAccessComponent.Max(options)
    End Function
    ''' <summary>
    ''' Mirror of Max using min(). An empty match also returns 0, so 0 cannot tell an empty result
    ''' apart from a real minimum of 0.
    ''' </summary>
    Public Shared Function Min(ByVal options As AdDataAccessOptions) As Integer
        Dim commandText As New StringBuilder

        'create database
        Dim db As Database = CreateDatabase(options.ConnectionInfo)

        'build sql command
        commandText.AppendFormat("select min({0}) from {1}", QuoteName(options.ColumnName, db), QuoteName(options.EntityType.Name, db))
        If Not String.IsNullOrEmpty(options.Criteria) Then
            commandText.AppendFormat(" where {0}", options.Criteria)
        End If
        Dim command As DbCommand
        command = db.GetSqlStringCommand(commandText.ToString())

        'execute sql statement
        Try
            Dim value As Object
            If options.Transaction Is Nothing Then
                value = db.ExecuteScalar(command)
            Else
                value = db.ExecuteScalar(command, options.Transaction)
            End If
            'no matching row gives database null.
            Return If(IsDBNull(value), 0, value)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function
    Public Shared Function Min(ByVal entityType As Type, ByVal columnName As String) As Integer
        Return AdDataAccessComponent.Min(entityType, columnName, Nothing, Nothing)
    End Function
    Public Shared Function Min(ByVal entityType As Type, ByVal columnName As String, ByVal connectionInfo As AdConnectionInfo) As Integer
        Return AdDataAccessComponent.Min(entityType, columnName, Nothing, connectionInfo)
    End Function
    Public Shared Function Min(ByVal entityType As Type, ByVal columnName As String, ByVal criteria As String) As Integer
        Return AdDataAccessComponent.Min(entityType, columnName, criteria, Nothing)
    End Function
    Public Shared Function Min(ByVal entityType As Type, ByVal columnName As String, ByVal criteria As String, ByVal connectionInfo As AdConnectionInfo) As Integer
        Dim options As New AdDataAccessOptions
        With options
            .EntityType = entityType
            .ColumnName = columnName
            .Criteria = criteria
            .ConnectionInfo = connectionInfo
        End With

        Return AdDataAccessComponent.Min(options)
    End Function
    ''' <summary>
    ''' Finds the entity type's first primary-key property and returns Max over that column.
    ''' Transaction and column name in options are not used.
    ''' </summary>
    Public Shared Function MaxPrimaryKeyValue(ByVal options As AdDataAccessOptions) As Integer
        'get columns information of entity.
        Dim propertyInfos As PropertyInfo() = options.EntityType.GetProperties()
        Dim pkPropertyInfo As PropertyInfo = Nothing
        Dim columnInfoAttribute As AdDbColumnInfoAttribute
        For Each propertyInfo As PropertyInfo In propertyInfos
            columnInfoAttribute = propertyInfo.GetCustomAttributes(True)(0)
            If columnInfoAttribute.IsPrimaryKey Then
                pkPropertyInfo = propertyInfo
                Exit For
            End If
        Next

        ' Example: key Id on an empty table gives select max([Id]) from [Customer], which returns
        ' DBNull, so the result is 0.
        Return AdDataAccessComponent.Max(options.EntityType, pkPropertyInfo.Name, options.Criteria, options.ConnectionInfo)
    End Function
    Public Shared Function MaxPrimaryKeyValue(ByVal entityType As Type) As Integer
        Return AdDataAccessComponent.MaxPrimaryKeyValue(entityType, Nothing, Nothing)
    End Function
    Public Shared Function MaxPrimaryKeyValue(ByVal entityType As Type, ByVal criteria As String) As Integer
        Return AdDataAccessComponent.MaxPrimaryKeyValue(entityType, criteria, Nothing)
    End Function
    Public Shared Function MaxPrimaryKeyValue(ByVal entityType As Type, ByVal criteria As String, ByVal connectionInfo As AdConnectionInfo) As Integer
        Dim options As New AdDataAccessOptions
        With options
            .EntityType = entityType
            .Criteria = criteria
            .ConnectionInfo = connectionInfo
        End With

        Return AdDataAccessComponent.MaxPrimaryKeyValue(options)
    End Function
    ''' <summary>
    ''' Turns each row into an entity of entityType and collects them into a List of that type,
    ''' built at runtime. An empty table gives an empty list, never Nothing.
    ''' </summary>
    Public Shared Function ToListOfEntity(ByVal entityType As Type, ByVal dt As DataTable) As Object
        Dim dr As DataRow
        ' The list's element type is entityType, for example List(Of Customer). It is held as
        ' Object, so later calls on it are late-bound.
        Dim listOfEntity As Object = AdDataAccessComponent.CreateGeneric(GetType(List(Of )), entityType)
        'if no record is found. return empty list of entity.
        If dt.Rows.Count = 0 Then
            Return listOfEntity
        End If
        For index As Integer = 0 To dt.Rows.Count - 1 Step 1
            dr = dt.Rows(index)
            ' Add is resolved at runtime on the Object-typed list. The entity from ToEntity must
            ' therefore be of entityType, or the call throws.
            listOfEntity.Add(AdDataAccessComponent.ToEntity(entityType, dr))
        Next

        Return listOfEntity
    End Function
    ''' <summary>
    ''' Builds one entity from a DataRow by matching each public property to the column of the same
    ''' name. DBNull becomes Nothing, and Int32-typed columns are converted with CInt.
    ''' </summary>
    Public Shared Function ToEntity(ByVal entityType As Type, ByVal dr As DataRow) As Object
        If dr Is Nothing Then
            Return Nothing
        End If
        Dim propertyInfos As PropertyInfo() = entityType.GetProperties()
        ' The entity type needs a public parameterless constructor for Activator.CreateInstance.
        Dim entity As Object = Activator.CreateInstance(entityType)
        Dim attributeInfo As AdDbColumnInfoAttribute
        For index As Integer = 0 To propertyInfos.Length - 1 Step 1
            attributeInfo = propertyInfos(index).GetCustomAttributes(True)(0)
            ' Every public property needs a column with its name in the row; a missing column
            ' makes the DataRow indexer throw. Extra columns in the row are ignored.
            If dr(propertyInfos(index).Name) Is DBNull.Value Then
                propertyInfos(index).SetValue(entity, Nothing, Nothing)
            Else
                ' The attribute's DataType, not the property's own type, decides the conversion.
                ' Example: a Decimal 5 with DataType Int32 becomes the Integer 5, while other
                ' types must already match the property or SetValue throws.
                propertyInfos(index).SetValue(entity, GetValue(dr(propertyInfos(index).Name), attributeInfo.DataType.FullName), Nothing)
            End If
        Next
        Return entity
    End Function
    ''' <summary>
    ''' Truncate overloads pass Nothing for a missing transaction or connection, which means no
    ''' transaction and the default connection.
    ''' </summary>
    Public Shared Function Truncate(ByVal entityType As Type) As Integer
        Return AdDataAccessComponent.Truncate(entityType, Nothing, Nothing)
    End Function
    Public Shared Function Truncate(ByVal entityType As Type, ByVal transaction As DbTransaction) As Integer
        Return AdDataAccessComponent.Truncate(entityType, transaction, Nothing)
    End Function
    Public Shared Function Truncate(ByVal entityType As Type, ByVal connectionInfo As AdConnectionInfo) As Integer
        Return AdDataAccessComponent.Truncate(entityType, Nothing, connectionInfo)
    End Function
    Public Shared Function Truncate(ByVal entityType As Type, ByVal transaction As DbTransaction, ByVal connectionInfo As AdConnectionInfo) As Integer
        'create database
        Dim db As Database = CreateDatabase(connectionInfo)

        'build sql command
        Dim commandText As New StringBuilder
        ' Example: truncate table [Customer] on SQL Server. The table name comes from the type
        ' name, and no criteria applies.
        commandText.AppendFormat("truncate table {0}", QuoteName(entityType.Name, db))
        Dim command As DbCommand
        command = db.GetSqlStringCommand(commandText.ToString())
        Try
            If transaction Is Nothing Then
                ' For a statement that is not an insert, update or delete, ADO.NET's
                ' ExecuteNonQuery usually reports -1, so the return value is not a count of
                ' removed rows.
                Return db.ExecuteNonQuery(command)
            Else
                Return db.ExecuteNonQuery(command, transaction)
            End If
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs arbitrary SQL text from options.Query into a DataSet, with options.CommandTimeout and
    ''' the optional transaction.
    ''' </summary>
    Public Shared Function [Select](ByVal options As AdDataAccessOptions) As DataSet
        Try
            Dim db As Database = CreateDatabase(options.ConnectionInfo)
            Dim sqlCommand As DbCommand = db.GetSqlStringCommand(options.Query)
            sqlCommand.CommandTimeout = options.CommandTimeout
            Dim ds As DataSet
            If options.Transaction Is Nothing Then
                ds = db.ExecuteDataSet(sqlCommand)
            Else
                ds = db.ExecuteDataSet(sqlCommand, options.Transaction)
            End If

            Return ds
        Catch ex As System.Exception
            Throw ex
        Finally

        End Try
    End Function

    ''' <summary>
    ''' The string argument is treated as a connection string name, not a connection string, and is
    ''' wrapped in a new AdConnectionInfo.
    ''' </summary>
    Public Shared Function [Select](ByVal query As String, ByVal connectionStringName As String) As DataSet
        Return AdDataAccessComponent.Select(Nothing, query, New AdConnectionInfo(connectionStringName))
    End Function

    Public Shared Function [Select](ByVal query As String) As DataSet
        Return AdDataAccessComponent.Select(Nothing, query, CType(Nothing, AdConnectionInfo))
    End Function
    Public Shared Function [Select](ByVal query As String, ByVal connectionInfo As AdConnectionInfo) As DataSet
        Return AdDataAccessComponent.Select(Nothing, query, connectionInfo)
    End Function
    Public Shared Function [Select](ByVal transaction As DbTransaction, ByVal query As String) As DataSet
        Return AdDataAccessComponent.Select(transaction, query, CType(Nothing, AdConnectionInfo))
    End Function
    ''' <summary>
    ''' Worker for raw queries. It runs the text with the default timeout, inside the transaction
    ''' when one is given, and returns every result set the query produces.
    ''' </summary>
    Public Shared Function [Select](ByVal transaction As DbTransaction, ByVal query As String, ByVal connectionInfo As AdConnectionInfo) As DataSet
        Try
            Dim db As Database = CreateDatabase(connectionInfo)
            Dim sqlCommand As DbCommand = db.GetSqlStringCommand(query)
            Dim ds As DataSet
            If transaction Is Nothing Then
                ds = db.ExecuteDataSet(sqlCommand)
            Else
                ds = db.ExecuteDataSet(sqlCommand, transaction)
            End If

            Return ds
        Catch ex As System.Exception
            Throw ex
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Only the type name System.Int32 triggers a conversion; every other value passes through
    ''' unchanged. CInt rounds fractional numbers, for example 2.5 becomes 2.
    ''' </summary>
    Private Shared Function GetValue(ByVal value As Object, ByVal typeFullName As String) As Object
        If typeFullName = "System.Int32" Then
            Return CInt(value)
        End If
        Return value
    End Function

    ''' <summary>
    ''' Builds a DataTable whose columns are the public properties of the list's first item, then
    ''' adds one row per item. Returns Nothing, not an empty table, for an empty list.
    ''' </summary>
    Public Shared Function ToDataTable(ByVal list As List(Of AdEntity)) As DataTable
        ' The list must not be Nothing, because its Count is read before anything else.
        If list.Count = 0 Then Return Nothing
        Dim dr As DataRow
        Dim dt As DataTable
        Dim entity As AdEntity
        ' All items are read with the first item's PropertyInfo objects, so every item must be of
        ' that same concrete type.
        Dim propertyInfos() As PropertyInfo = list.Item(0).GetType().GetProperties()

        'get all of the property's name from first item of the list and add it to as the columns
        dt = New DataTable
        For index As Integer = 0 To propertyInfos.Length - 1 Step 1
            ' Generic property types get their type argument as the column type. Example:
            ' Nullable(Of Int32) prints as System.Nullable`1[System.Int32], which the substring
            ' and bracket stripping reduce to System.Int32. DataColumn does not accept Nullable
            ' types directly.
            If propertyInfos(index).PropertyType.IsGenericType Then
                dt.Columns.Add(New DataColumn(propertyInfos(index).Name, [Type].GetType(propertyInfos(index).PropertyType.ToString().Substring(propertyInfos(index).PropertyType.ToString().IndexOf("[")).Replace("[", "").Replace("]", ""), False, True)))
            Else
                dt.Columns.Add(New DataColumn(propertyInfos(index).Name, propertyInfos(index).PropertyType))
            End If

        Next
        'loop through items which was added to entity list and set values to columns
        For index As Integer = 0 To list.Count - 1 Step 1
            entity = list.Item(index)
            dr = dt.NewRow()
            For prIndex As Integer = 0 To propertyInfos.Length - 1 Step 1
                Dim propertyInfo As PropertyInfo = propertyInfos(prIndex)
                ' A Nothing property value is stored as DBNull.Value, which is what a DataRow
                ' expects for a missing value.
                dr(propertyInfo.Name) = If(propertyInfo.GetValue(entity, Nothing), DBNull.Value)
            Next
            dt.Rows.Add(dr)
        Next

        Return dt
    End Function

    ''' <summary>
    ''' Closes a one-argument generic type over innerType and instantiates it, passing args to the
    ''' constructor. With no args, the parameterless constructor is used.
    ''' </summary>
    Private Shared Function CreateGeneric(ByVal generic As Type, ByVal innerType As Type, ByVal ParamArray args() As Object) As Object
        Dim specificType As Type = generic.MakeGenericType(New Type() {innerType})
        Return Activator.CreateInstance(specificType, args)
    End Function

    ''' <summary>
    ''' Rejects an entity before any database call. A property that is neither auto-increment nor
    ''' allowed to be null must not be Nothing, and a non-empty string must not be longer than its
    ''' ColumnSize. The first failing property throws ApplicationException.
    ''' </summary>
    Public Shared Sub ValidateEntityForInsert(ByVal entity As AdEntity)
        Dim columnInfoAttribute As AdDbColumnInfoAttribute
        'get columns information of entity.
        Dim propertyInfos As PropertyInfo() = entity.GetType().GetProperties()
        Dim value As Object
        For Each propertyInfo As PropertyInfo In propertyInfos
            columnInfoAttribute = propertyInfo.GetCustomAttributes(True)(0)
            value = propertyInfo.GetValue(entity, Nothing)


            ' Auto-increment properties are exempt because Insert never sends them.
            If Not columnInfoAttribute.IsAutoIncrement AndAlso Not columnInfoAttribute.AllowDbNull Then
                If value Is Nothing Then
                    Throw New ApplicationException(String.Format("Property does not allow null value. Object Name: {0} and Property: {1}. Insert fails.", entity.ToString(), propertyInfo.Name))
                End If
            End If
            ' Example: ColumnSize 10 and a value of 11 characters throws; exactly 10 characters
            ' passes. Empty or Nothing strings are never length-checked.
            If columnInfoAttribute.DataType Is GetType(System.String) AndAlso (Not String.IsNullOrEmpty(CStr(value))) AndAlso value.ToString().Length > columnInfoAttribute.ColumnSize Then
                Throw New ApplicationException(String.Format("String or binary data would be truncated. Object Name: {0} and Property: {1}. Insert fails.", entity.ToString(), propertyInfo.Name))
            End If


        Next
    End Sub

    ''' <summary>
    ''' Only string lengths are checked, not nulls, because Update skips Nothing properties rather
    ''' than writing them.
    ''' </summary>
    Public Shared Sub ValidateEntityForUpdate(ByVal entity As AdEntity)
        Dim columnInfoAttribute As AdDbColumnInfoAttribute
        'get columns information of entity.
        Dim propertyInfos As PropertyInfo() = entity.GetType().GetProperties()
        Dim value As Object
        For Each propertyInfo As PropertyInfo In propertyInfos
            columnInfoAttribute = propertyInfo.GetCustomAttributes(True)(0)
            value = propertyInfo.GetValue(entity, Nothing)

            ' The IsNot Nothing test comes first and AndAlso short-circuits, so ToString is never
            ' called on Nothing.
            If value IsNot Nothing AndAlso columnInfoAttribute.DataType Is GetType(System.String) AndAlso (Not String.IsNullOrEmpty(CStr(value))) AndAlso value.ToString().Length > columnInfoAttribute.ColumnSize Then
                Throw New ApplicationException(String.Format("String or binary data would be truncated. Object Name: {0} and Property: {1}. Update fails.", entity.ToString(), propertyInfo.Name))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Chooses the database in this order: the configured default when no connection info or both
    ''' its name and connection string are empty; a named configuration when a name is set;
    ''' otherwise a provider-specific database built from the raw connection string.
    ''' </summary>
    Private Shared Function CreateDatabase(ByVal adConnectionInfo As AdConnectionInfo) As Database
        If adConnectionInfo Is Nothing OrElse (String.IsNullOrEmpty(adConnectionInfo.ConnectionStringName) AndAlso String.IsNullOrEmpty(adConnectionInfo.ConnectionString)) Then
            ' The fallback name comes from ConfigManager, and DatabaseFactory resolves it from the
            ' application's configuration.
            Return DatabaseFactory.CreateDatabase(ConfigManager.ConnectionStringName)
        End If

        ' A non-empty name wins over any connection string or provider also set on the same info.
        If Not String.IsNullOrEmpty(adConnectionInfo.ConnectionStringName) Then
            Return DatabaseFactory.CreateDatabase(adConnectionInfo.ConnectionStringName)
        End If

        ' The provider is compared case-insensitively, so system.data.sqlclient also matches. A
        ' Nothing provider throws here when ToLower is called.
        If adConnectionInfo.Provider.ToLower() = "System.Data.SqlClient".ToLower() Then
            Return New SqlDatabase(adConnectionInfo.ConnectionString)
        End If

        If adConnectionInfo.Provider.ToLower() = "System.Data.OracleClient".ToLower() Then
            Return New OracleDatabase(adConnectionInfo.ConnectionString)
        End If

        ' Any other provider yields Nothing. Callers use the result immediately, so this surfaces
        ' as a null reference in the caller.
        Return Nothing
    End Function

    ''' <summary>
    ''' Wraps identifiers in square brackets only for SQL Server, so reserved words such as Order
    ''' work there. Other providers get the name unchanged.
    ''' </summary>
    Private Shared Function QuoteName(ByVal name As String, ByVal db As Database) As String
        If db.GetType().Name = "SqlDatabase" Then
            Return "[" & name & "]"
        Else
            Return name
        End If
    End Function
    ''' <summary>
    ''' SQL Server placeholders keep BuildParameterName's own form. Every other provider gets a
    ''' colon prefix for use as a bind placeholder in SQL text.
    ''' </summary>
    Private Shared Function ReBuildParamName(ByVal paramName As String, ByVal db As Database) As String
        If db.GetType().Name = "SqlDatabase" Then
            Return paramName
        Else
            Return ":" & paramName
        End If
    End Function
    ''' <summary>
    ''' Looks up an Oracle sequence named after the table. Returns the name as stored in
    ''' user_sequences, or Nothing when no such sequence exists.
    ''' </summary>
    Private Shared Function GetSequenceName(ByVal tableName As String, ByVal connectionInfo As AdConnectionInfo) As String
        ' Example: table Customer gives CUSTOMER_SEQ. The name is upper-cased to match the
        ' upper-case names in the dictionary view.
        Dim seqName As String = tableName + "_seq"
        seqName = seqName.ToUpper()
        Dim strSQL As String = String.Format("select sequence_name from user_sequences where sequence_name = '{0}'", seqName)
        ' The lookup is a separate query through Select, outside any transaction the insert itself
        ' uses.
        Dim ds As DataSet = [Select](strSQL, connectionInfo)
        If ds.Tables(0).Rows.Count > 0 Then
            Return ds.Tables(0).Rows(0)("sequence_name").ToString()
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Runs arbitrary non-query SQL from options.Query with options.CommandTimeout and the optional
    ''' transaction, and returns the provider's affected-row count.
    ''' </summary>
    Public Shared Function ExecuteNonQuery(ByVal options As AdDataAccessOptions) As Integer
        Try
            Dim db As Database = CreateDatabase(options.ConnectionInfo)
            Dim sqlCommand As DbCommand = db.GetSqlStringCommand(options.Query)
            sqlCommand.CommandTimeout = options.CommandTimeout
            If options.Transaction Is Nothing Then
                Return db.ExecuteNonQuery(sqlCommand)
            Else
                Return db.ExecuteNonQuery(sqlCommand, options.Transaction)
            End If

        Catch ex As System.Exception
            Throw ex
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Overloads taking a connection string name wrap it in a new AdConnectionInfo, which
    ''' CreateDatabase then resolves through DatabaseFactory by that name.
    ''' </summary>
    Public Shared Sub Insert(ByVal entity As AdEntity, ByVal connectionStringName As String)
        AdDataAccessComponent.Insert(entity, Nothing, New AdConnectionInfo(connectionStringName), 0)
    End Sub

    Public Shared Sub Insert(ByVal entity As AdEntity, ByVal connectionStringName As String, ByRef newId As Integer)
        AdDataAccessComponent.Insert(entity, Nothing, New AdConnectionInfo(connectionStringName), newId)
    End Sub

    Public Shared Sub Insert(ByVal entity As AdEntity, ByVal transaction As DbTransaction, ByVal connectionStringName As String)
        AdDataAccessComponent.Insert(entity, transaction, New AdConnectionInfo(connectionStringName), 0)
    End Sub

    Public Shared Sub Insert(ByVal entity As AdEntity, ByVal transaction As DbTransaction, ByVal connectionStringName As String, ByRef newId As Integer)
        AdDataAccessComponent.Insert(entity, transaction, New AdConnectionInfo(connectionStringName), newId)
    End Sub

    ''' <summary>
    ''' Same as the AdConnectionInfo-based updates, with the connection given by configuration name.
    ''' </summary>
    Public Shared Function Update(ByVal entity As AdEntity, ByVal transaction As DbTransaction, ByVal connectionStringName As String) As Integer
        Return AdDataAccessComponent.Update(entity, Nothing, transaction, New AdConnectionInfo(connectionStringName))
    End Function

    Public Shared Function Update(ByVal entity As AdEntity, ByVal criteria As String, ByVal connectionStringName As String) As Integer
        Return AdDataAccessComponent.Update(entity, criteria, Nothing, New AdConnectionInfo(connectionStringName))
    End Function

    Public Shared Function Update(ByVal entity As AdEntity, ByVal criteria As String, ByVal transaction As DbTransaction, ByVal connectionStringName As String) As Integer
        Return AdDataAccessComponent.Update(entity, criteria, transaction, New AdConnectionInfo(connectionStringName))
    End Function

    ''' <summary>
    ''' Same as the AdConnectionInfo-based deletes, with the connection given by configuration name.
    ''' </summary>
    Public Shared Function Delete(ByVal entity As AdEntity, ByVal transaction As DbTransaction, ByVal connectionStringName As String) As Integer
        Return AdDataAccessComponent.Delete(entity, Nothing, transaction, New AdConnectionInfo(connectionStringName))
    End Function

    Public Shared Function Delete(ByVal entity As AdEntity, ByVal criteria As String, ByVal connectionStringName As String) As Integer
        Return AdDataAccessComponent.Delete(entity, criteria, Nothing, New AdConnectionInfo(connectionStringName))
    End Function

    Public Shared Function Delete(ByVal entity As AdEntity, ByVal criteria As String, ByVal transaction As DbTransaction, ByVal connectionStringName As String) As Integer
        Return AdDataAccessComponent.Delete(entity, criteria, transaction, New AdConnectionInfo(connectionStringName))
    End Function

    ''' <summary>
    ''' Name-based variant of Retrieve: it loads the table without a transaction and converts every
    ''' row into an entity.
    ''' </summary>
    Public Shared Function Retrieve(ByVal entityType As Type, ByVal criteria As String, ByVal connectionStringName As String) As Object
        Dim dt As DataTable = AdDataAccessComponent.RetrieveDataTable(entityType, criteria, New AdConnectionInfo(connectionStringName))
        Return AdDataAccessComponent.ToListOfEntity(entityType, dt)
    End Function

    Public Shared Function RetrieveDataTable(ByVal entityType As Type, ByVal criteria As String, ByVal connectionStringName As String) As DataTable
        Return AdDataAccessComponent.RetrieveDataTable(entityType, criteria, New AdConnectionInfo(connectionStringName))
    End Function

    Public Shared Function [Select](ByVal transaction As DbTransaction, ByVal query As String, ByVal connectionStringName As String) As DataSet
        Return AdDataAccessComponent.Select(transaction, query, New AdConnectionInfo(connectionStringName))
    End Function

    ''' <summary>
    ''' Wraps the name in an AdConnectionInfo and continues through the options-based worker, so the
    ''' configured command timeout applies.
    ''' </summary>
    Public Shared Function Execute(ByVal storedProcedureName As String, _
          ByVal values As Dictionary(Of String, Object), ByVal connectionStringName As String) As DataSet
        Try
            Return AdDataAccessComponent.Execute(Nothing, storedProcedureName, values, New AdConnectionInfo(connectionStringName))
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    Public Shared Function Execute(ByVal transaction As DbTransaction, ByVal storedProcedureName As String, _
               ByVal values As Dictionary(Of String, Object), ByVal connectionStringName As String) As DataSet
        Return AdDataAccessComponent.Execute(transaction, storedProcedureName, values, New AdConnectionInfo(connectionStringName))
    End Function

    ''' <summary>
    ''' Positional variant: values are matched to the procedure's parameters by order, not by name.
    ''' </summary>
    Public Shared Function Execute(ByVal storedProcedureName As String, _
            ByVal values() As Object) As DataSet
        Try
            Return AdDataAccessComponent.Execute(Nothing, storedProcedureName, values, Nothing)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    Public Shared Function Execute(ByVal transaction As DbTransaction, ByVal storedProcedureName As String, _
           ByVal values() As Object) As DataSet
        Try
            Return AdDataAccessComponent.Execute(transaction, storedProcedureName, values, Nothing)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    Public Shared Function Execute(ByVal storedProcedureName As String, _
          ByVal values() As Object, ByVal connectionInfo As AdConnectionInfo) As DataSet
        Try
            Return AdDataAccessComponent.Execute(Nothing, storedProcedureName, values, connectionInfo)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Worker for positional stored-procedure calls. values(i) goes to the i-th discovered
    ''' parameter after any leading return value. After execution, non-null output and input-output
    ''' values are written back into the same slots of the caller's array. Uses the default timeout.
    ''' </summary>
    Public Shared Function Execute(ByVal transaction As DbTransaction, ByVal storedProcedureName As String, _
                      ByVal values() As Object, ByVal connectionInfo As AdConnectionInfo) As DataSet
        Try
            Dim db As Database = CreateDatabase(connectionInfo)
            Dim command As DbCommand = db.GetStoredProcCommand(storedProcedureName)

            db.DiscoverParameters(command)
            'on SQL Server the discovered return value comes first and takes no value.
            Dim startIndex As Integer = If(db.GetType().Name = "SqlDatabase", 1, 0)
            Dim dbParameter As DbParameter
            ' Example on SQL Server for a procedure with @a and @b: Parameters holds
            ' @RETURN_VALUE, @a, @b, so values(0) goes to @a and values(1) goes to @b.
            For index As Integer = 0 To values.Length - 1 Step 1
                ' More values than declared parameters makes this index run past the collection
                ' and throw. Fewer values leave the remaining parameters at their defaults.
                dbParameter = command.Parameters(index + startIndex)
                db.SetParameterValue(command, dbParameter.ParameterName, values(index))
            Next
            Dim dataSet As DataSet
            If (transaction Is Nothing) Then
                dataSet = db.ExecuteDataSet(command)
            Else
                dataSet = db.ExecuteDataSet(command, transaction)
            End If
            ' Walks the same positions as the assignment loop. The SQL Server return value at
            ' index 0 is outside this range, so it is never copied back.
            For index As Integer = 0 To values.Length - 1 Step 1
                dbParameter = command.Parameters(index + startIndex)
                If dbParameter.Direction = ParameterDirection.InputOutput OrElse _
                            dbParameter.Direction = ParameterDirection.Output Then
                ElseIf dbParameter.Direction = ParameterDirection.ReturnValue Then
                Else
                    Continue For
                End If

                If Not IsDBNull(db.GetParameterValue(command, dbParameter.ParameterName)) Then
                    ' Arrays are reference types, so replacing an element here is visible to the
                    ' caller. A DBNull output keeps the caller's original value.
                    values(index) = db.GetParameterValue(command, dbParameter.ParameterName)
                End If
            Next
            Return dataSet
        Catch ex As System.Exception
            Throw ex
        Finally

        End Try
    End Function
End Class
