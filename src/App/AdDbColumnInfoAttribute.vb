''' <summary>
''' Describes one database column as metadata placed on a property, since AttributeUsage limits it
''' to property targets and, by that attribute's defaults, allows one instance per property and is
''' inherited. It has no constructor arguments, so every value is given as a named argument such as
''' ColumnName:="Id", and anything not named keeps its field default: Nothing for strings, types and
''' DefaultValue, False for flags, 0 for numbers. Each property is a plain get/set over its own
''' field; none is computed from another and nothing is checked when set.
''' </summary>
<AttributeUsage(AttributeTargets.Property)> _
Public Class AdDbColumnInfoAttribute
    Inherits Attribute

    ''' <summary>
    ''' Left unset, this reads as DbType.AnsiString, the enum's zero member, so an unset value
    ''' cannot be told apart from an explicit AnsiString.
    ''' </summary>
    Private _dbType As System.Data.DbType
    Private _columnDescription As String
    Private _columnName As String
    ''' <summary>
    ''' Declared Int32 while the matching properties use Integer; these are the same type in Visual
    ''' Basic, so no conversion takes place.
    ''' </summary>
    Private _columnOrdinal As Int32
    Private _columnSize As Int32
    Private _isUnique As Boolean
    ''' <summary>
    ''' IsKey, IsUnique and IsPrimaryKey are stored separately and setting one never sets another,
    ''' so a column marked only IsPrimaryKey still reads IsKey as False unless both are named.
    ''' </summary>
    Private _isKey As Boolean
    Private _allowDbNull As Boolean
    Private _isIdentity As Boolean
    Private _isAutoIncrement As Boolean
    Private _dataTypeName As String
    Private _dataType As Type
    Private _isPrimaryKey As Boolean
    ''' <summary>
    ''' Independent of _defaultValue: an unset DefaultValue and one named as Nothing both read
    ''' Nothing, so DefaultValue alone cannot show whether a default was given, and this flag holds
    ''' that separately.
    ''' </summary>
    Private _hasDefaultValue As Boolean
    ''' <summary>
    ''' When named in an attribute, the argument must be a constant, a GetType expression or a
    ''' one-dimensional array of those, as for any Object-typed attribute argument.
    ''' </summary>
    Private _defaultValue As Object
    Private _isReadOnly As Boolean
    Private _isForeignKey As Boolean
    ''' <summary>
    ''' The foreign-key column and table names are not tied to _isForeignKey; either can be set
    ''' without the other.
    ''' </summary>
    Private _fkColumnName As String
    Private _fkTableName As String
    Private _numericPrecision As Int32
    Private _numericScale As Int32
    Private _providerSpecificDataType As Type
    ''' <summary>
    ''' A free-text type name kept alongside the DbType enum and the DataType and
    ''' ProviderSpecificDataType types; nothing keeps these consistent with each other.
    ''' </summary>
    Private _CoreDbType As String

    Public Property DbType() As System.Data.DbType
        Get
            Return _dbType
        End Get
        Set(ByVal Value As System.Data.DbType)
            _dbType = Value
        End Set
    End Property

    Public Property ColumnDescription() As String
        Get
            Return _columnDescription
        End Get
        Set(ByVal Value As String)
            _columnDescription = Value
        End Set
    End Property

    Public Property ColumnName() As String
        Get
            Return _columnName
        End Get
        Set(ByVal Value As String)
            _columnName = Value
        End Set
    End Property


    Public Property ColumnOrdinal() As Integer
        Get
            Return _columnOrdinal
        End Get
        Set(ByVal Value As Integer)
            _columnOrdinal = Value
        End Set
    End Property

    Public Property ColumnSize() As Integer
        Get
            Return _columnSize
        End Get
        Set(ByVal Value As Integer)
            _columnSize = Value
        End Set
    End Property

    Public Property IsUnique() As Boolean
        Get
            Return _isUnique
        End Get
        Set(ByVal Value As Boolean)
            _isUnique = Value
        End Set
    End Property

    Public Property IsKey() As Boolean
        Get
            Return _isKey
        End Get
        Set(ByVal Value As Boolean)
            _isKey = Value
        End Set
    End Property

    Public Property AllowDbNull() As Boolean
        Get
            Return _allowDbNull
        End Get
        Set(ByVal Value As Boolean)
            _allowDbNull = Value
        End Set
    End Property


    Public Property IsIdentity() As Boolean
        Get
            Return _isIdentity
        End Get
        Set(ByVal Value As Boolean)
            _isIdentity = Value
        End Set
    End Property

    Public Property IsAutoIncrement() As Boolean
        Get
            Return _isAutoIncrement
        End Get
        Set(ByVal Value As Boolean)
            _isAutoIncrement = Value
        End Set
    End Property


    Public Property DataTypeName() As String
        Get
            Return _dataTypeName
        End Get
        Set(ByVal Value As String)
            _dataTypeName = Value
        End Set
    End Property


    Public Property DataType() As Type
        Get
            Return _dataType
        End Get
        Set(ByVal Value As Type)
            _dataType = Value
        End Set
    End Property


    Public Property IsPrimaryKey() As Boolean
        Get
            Return _isPrimaryKey
        End Get
        Set(ByVal Value As Boolean)
            _isPrimaryKey = Value
        End Set
    End Property


    Public Property HasDefaultValue() As Boolean
        Get
            Return _hasDefaultValue
        End Get
        Set(ByVal Value As Boolean)
            _hasDefaultValue = Value
        End Set
    End Property


    Public Property DefaultValue() As Object
        Get
            Return _defaultValue
        End Get
        Set(ByVal Value As Object)
            _defaultValue = Value
        End Set
    End Property


    Public Property IsReadOnly() As Boolean
        Get
            Return _isReadOnly
        End Get
        Set(ByVal Value As Boolean)
            _isReadOnly = Value
        End Set
    End Property


    Public Property IsForeignKey() As Boolean
        Get
            Return _isForeignKey
        End Get
        Set(ByVal Value As Boolean)
            _isForeignKey = Value
        End Set
    End Property


    Public Property FkColumnName() As String
        Get
            Return _fkColumnName
        End Get
        Set(ByVal Value As String)
            _fkColumnName = Value
        End Set
    End Property


    Public Property FkTableName() As String
        Get
            Return _fkTableName
        End Get
        Set(ByVal Value As String)
            _fkTableName = Value
        End Set
    End Property


    Public Property NumericPrecision() As Integer
        Get
            Return _numericPrecision
        End Get
        Set(ByVal Value As Integer)
            _numericPrecision = Value
        End Set
    End Property


    Public Property NumericScale() As Integer
        Get
            Return _numericScale
        End Get
        Set(ByVal Value As Integer)
            _numericScale = Value
        End Set
    End Property

    Public Property ProviderSpecificDataType() As Type
        Get
            Return _providerSpecificDataType
        End Get
        Set(ByVal Value As Type)
            _providerSpecificDataType = Value
        End Set
    End Property


    Public Property CoreDbType() As String
        Get
            Return _CoreDbType
        End Get
        Set(ByVal Value As String)
            _CoreDbType = Value
        End Set
    End Property

End Class
