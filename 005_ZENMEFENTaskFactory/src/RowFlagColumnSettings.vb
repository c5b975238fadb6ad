''' <summary>
''' Contains data that defines a column that tells whether a row should be either updated or inserted by the UpsertDestination
''' Task.  As an example the column could contain a value of 1 = update, 2 = insert.  For a detailed explination of how the
''' row flag column is used, see the tip on the topic at 
''' <a href="http://www.mssqltips.com/tip.asp?tip=1119">http://www.mssqltips.com/tip.asp?tip=1119</a>.
''' </summary>
Public Class RowFlagColumnSettings
  '''-----------------------------------------------------------------------------------------------
  ''' <summary>
  ''' Class Constructor.  Sets the default values for the differente fields.
  ''' </summary>
  '''-----------------------------------------------------------------------------------------------
  Public Sub New()
    ' The constructor does no work of its own. Every default comes from the field initializers
    ' under Declarations, which run before this body, so a default is changed there.
    MyBase.New()

  End Sub   '  New

  '''-----------------------------------------------------------------------------------------------
  ''' <summary>
  ''' The key setting for determining if the class will be used or not.  If this property is set 
  ''' to TRUE, the class will be used.  If this property is set to FALSE, the class will not be
  ''' used and all data will be inserted into the destination as new rows.
  ''' </summary>
  ''' <remarks>Default value is True.</remarks>
  '''-----------------------------------------------------------------------------------------------
  Public Property IsKeyDefined() As Boolean
    Get
      Return mIsKeyDefined
    End Get

    Set(ByVal Value As Boolean)
      ' Stored as given. Turning this on does not check that RowFlagColumn or any flag value has
      ' been filled in.
      mIsKeyDefined = Value
    End Set
  End Property  '  IsKeyDefined

  '''-----------------------------------------------------------------------------------------------
  ''' <summary>
  ''' The name of the column in the input data that will contain the values that determine which 
  ''' rows will be updated and which one will be inserted into the destination table.
  ''' </summary>
  ''' <remarks>Default value is String.Empty.</remarks>
  '''-----------------------------------------------------------------------------------------------
  Public Property RowFlagColumn() As String
    Get
      Return mRowFlagColumn
    End Get

    Set(ByVal Value As String)
      ' Stored as given, with no check that such a column exists in the input. Nothing is accepted
      ' and replaces the empty default.
      mRowFlagColumn = Value
    End Set
  End Property  '  RowFlagColumn

  '''-----------------------------------------------------------------------------------------------
  ''' <summary>
  ''' The data type of the the row flag column.  The type should be that which is defined in the
  ''' <seealso cref="T:System.Type"/> class, for example System.String.
  ''' </summary>
  ''' <remarks>The default value is System.String.</remarks>
  '''-----------------------------------------------------------------------------------------------
  Public Property ValueType() As System.Type
    Get
      Return mValueType
    End Get

    Set(ByVal Value As System.Type)
      ' No check is made here that the flag strings convert to this type, or that it matches the
      ' actual column. Nothing is accepted.
      mValueType = Value
    End Set
  End Property  '  ValueType

  '''-----------------------------------------------------------------------------------------------
  ''' <summary>
  ''' The value established for the Row Flag Column to indicate that a record should be inserted 
  ''' into the Destination table.  The value is stored as a string but should be converted before
  ''' being used.
  ''' </summary>
  ''' <remarks>The default value is String.Empty.</remarks>
  '''-----------------------------------------------------------------------------------------------
  Public Property InsertValue() As String
    Get
      Return mInsertValue
    End Get

    Set(ByVal Value As String)
      ' All four flag values default to String.Empty, so until they are set they are equal to one
      ' another. Nothing here stops two flags from sharing a value.
      mInsertValue = Value
    End Set
  End Property  '  InsertValue

  '''-----------------------------------------------------------------------------------------------
  ''' <summary>
  ''' The value established for the Row Flag Column to indicate that a record should be updated
  ''' in the Destination table.  The value is stored as a string but should be converted back to
  ''' the data type indicated in the ValueType property before being used.
  ''' </summary>
  ''' <remarks>The default value is String.Empty.</remarks>
  '''-----------------------------------------------------------------------------------------------
  Public Property UpdateValue() As String
    Get
      Return mUpdateValue
    End Get

    Set(ByVal Value As String)
      mUpdateValue = Value
    End Set
  End Property  '  UpdateValue

  '''-----------------------------------------------------------------------------------------------
  ''' <summary>
  ''' Gets or sets the exact value of a row flag that instructs the
  ''' Slowly Changing Insert Destination to skip processing the
  ''' current row even though a match was found.  All processing
  ''' on the row ceases on a REJECT flag.  Any value not associated
  ''' with one of the defined row flags ( I, U, D, R ) is ignored.
  ''' </summary>
  ''' <value>String containing the exact value that signals a row reject</value>
  ''' <returns>String containing the exact value that signals a row reject</returns>
  ''' <remarks>Default value is String.Empty.</remarks>
  '''-----------------------------------------------------------------------------------------------
  Public Property RejectValue() As String
    Get
      Return mRejectValue
    End Get

    Set(ByVal value As String)
      ' Stored exactly as given, with no trimming or case change, so a match depends on the exact
      ' text.
      mRejectValue = value
    End Set
  End Property   '   RejectValue

  '''-----------------------------------------------------------------------------------------------
  ''' <summary>
  ''' Gets or sets the exact value of a row flag that instructs the 
  ''' Slowly Changing Insert Destination to delete the matching 
  ''' row from the destination while ignoring the input data.  All
  ''' processing on the row is ceased on a DELETE flag.
  ''' Any value not associated with one of the defined row flags
  ''' ( I, U, D, R ) is ignored.
  ''' </summary>
  ''' <value>String containing the exact value that signals a row delete</value>
  ''' <returns>String containing the exact value that signals a row delete</returns>
  ''' <remarks>Default value is String.Empty.</remarks>
  '''-----------------------------------------------------------------------------------------------
  Public Property DeleteValue() As String
    Get
      Return mDeleteValue
    End Get

    Set(ByVal value As String)
      mDeleteValue = value
    End Set
  End Property   '   DeleteValue

#Region "Declarations"
  ''' <summary>
  ''' These initializers are the defaults stated in the property remarks, so the two must be kept in
  ''' agreement.
  ''' </summary>
  Dim mRowFlagColumn As String = String.Empty
  Dim mInsertValue As String = String.Empty
  Dim mUpdateValue As String = String.Empty
  Dim mRejectValue As String = String.Empty
  Dim mDeleteValue As String = String.Empty
  ''' <summary>
  ''' Defaulting to String matches how the flag values are stored, so with the defaults no
  ''' conversion type differs from the stored text.
  ''' </summary>
  Dim mValueType As System.Type = GetType(System.String)
  ''' <summary>
  ''' True by default, so a new instance starts with the row flag column in use even though its name
  ''' and values are still empty.
  ''' </summary>
  Dim mIsKeyDefined As Boolean = True
#End Region    'Declarations
End Class  '  RowFlagColumnSetings
