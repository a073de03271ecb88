''' <summary>
''' Returned by DbExceptionTranslator for SqlException numbers 18456, 4060 and 17, absent errors of
''' 50000+.
''' </summary>
Public class DbLoginException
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
