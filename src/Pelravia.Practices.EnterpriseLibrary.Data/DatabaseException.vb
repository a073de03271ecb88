''' <summary>
''' Base of the Db*Exception types; DbExceptionTranslator returns it for unmatched or
''' 50000-and-above errors.
''' </summary>
Public class DatabaseException
inherits exception
	Public sub new()
	end sub
	Public sub new(message as string)		
		MyBase.New(message)
	end sub
	Public sub new(message as string, innerException as Exception)		
		MyBase.New(message, innerException)
	end sub
End class
