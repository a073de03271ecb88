Imports System.Data.SqlClient
Imports System.Data.OleDb

Public class DbExceptionTranslator
	''' <summary>
	''' Wraps the SqlException as the inner exception of each result, so the original errors stay
	''' available.
	''' </summary>
	Public Shared Function Translate(ByVal ex as SqlException) As exception
		Dim customEx as exception = Nothing
		'determine if one of our custom business logic exceptions
		For Each sqlError As SqlError In ex.Errors
			' Error numbers at or above 50000 count as custom errors, and when several are
			' present, the last one's message is used.
			If sqlError.Number >= 50000 Then
				customEx = New DatabaseException(sqlError.Message, ex)
			End If
		Next

		' Codes are checked only when no custom error was found, so custom errors always take
		' priority.
		If customEx Is Nothing Then
			'not a custom business logic exception, so check other codes
			Select Case ex.Number
				Case 18456, 4060, 17
					customEx = New DbLoginException(ex.Message, ex)
				Case 547
					customEx = New DbForeignKeyException(ex.Message, ex)
				Case 1205
					customEx = New DbDeadLockException(ex.Message, ex)
				Case 2627, 2601
					customEx = New DbUniqueConstraintException(ex.Message, ex)
				Case Else
					'general database error so map to business exception
					customEx = New DatabaseException(ex.Message, ex)
			End Select
		End If
		return customEx	
	End Function
End class
