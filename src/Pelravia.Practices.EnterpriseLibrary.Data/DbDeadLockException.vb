''' <summary>
''' Returned by DbExceptionTranslator for SqlException number 1205 when no error is 50000 or above.
''' </summary>
Public class DbDeadLockException
inherits databaseException
	Public sub new()
	end sub
	Public sub new(message as string)		
		MyBase.New(message)
	end sub
	Public sub new(message as string, innerException as Exception)		
		MyBase.New(message, innerException)
	end sub
End class
