' Shared helpers for SSIS component editors: getting a DbConnection from a connection manager and
' listing its tables, filling DevExpress and WinForms pickers with variables, enum members, column
' actions and data types, reading XML attributes, and rebuilding a column-mapping lookup so input
' columns already used by mappings are hidden. The enum loaders share one labelling rule: a
' Description attribute wins, otherwise the member name with underscores turned to spaces.
' ReloadLookupEditColumns filters the available columns and passes the result to
' ConfigureLookupEditColumn, which sorts it and puts '<ignore>' (value 0) first.
' GatewayProviderInfo separately holds trimmed provider settings and matches phone-based addresses
' against a wildcard pattern.
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports System.ComponentModel
Imports System.Data
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Xml
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.Utils
Imports DevExpress.XtraTreeList.Columns


Public Class CommonMethods

	#Region " ADO.NET Related Methods "

	''' <summary>
	''' Gets a valid connection object from a connection manager.
	''' </summary>
	''' <param name="tx">The ITransaction object for ADO.NET Connections.</param>
	Public Shared Function GetConnectionFromConnectionManager(ByVal tx As Object, ByVal manager As ConnectionManager) As DbConnection
		' A missing manager gives Nothing rather than an exception.
		If manager Is Nothing Then Return Nothing
		Dim result As DbConnection = Nothing
		' The branch is chosen by a substring test on CreationName: any creation name containing
		' "ADO" takes the ADO.NET path and acquires a connection inside the given transaction
		' object; all others are treated as OLE DB and asked for a schema connection.
		If manager.CreationName.Contains("ADO") Then
			result = TryCast(CType(TryCast(manager.InnerObject, Microsoft.SqlServer.Dts.Runtime.Wrapper.ConnectionManagerAdoNet), Microsoft.SqlServer.Dts.Runtime.Wrapper.IDTSConnectionManager100).AcquireConnection(tx), DbConnection)
		Else
			' CType throws InvalidCastException if the schema connection is not an
			' OleDbConnection.
			result = CType(CType(manager.InnerObject, Microsoft.SqlServer.Dts.Runtime.Wrapper.IDTSConnectionManagerDatabaseParameters100).GetConnectionForSchema(), OleDbConnection)
		End If
		Return result
	End Function

	''' <summary>
	''' Gets a list of tables (as DataRows) from a database.
	''' </summary>
	Public Shared Function GetTablesFromDatabase(ByVal SqlConnection As DbConnection) As DataRow()
		' Keeps only rows typed 'TABLE' (OLE DB) or 'BASE TABLE' (ADO.NET SQL), so views are left
		' out. Rows are ordered by schema, then name.
		Dim rows As DataRow() = SqlConnection.GetSchema("Tables").[Select]("table_type='TABLE' OR table_type='BASE TABLE'", "table_schema, table_name")
		' When nothing matched, callers get Nothing rather than an empty array, after the user has
		' been shown an information message naming the database.
		If rows.Length > 0 Then
			Return rows
		Else
			MessageHandler.ShowMessage(String.Format("Could not find any tables in {0}", SqlConnection.Database), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
			Return Nothing
		End If
	End Function

	#End Region

	#Region " Dialog Load Related Methods "

	''' <summary>
	''' Loads any variables that are available to the package/project into the
	''' specified combo box.
	''' 
	''' The user will have the option to create a new variable once the box is loaded.
	''' </summary>
	Public Shared Sub LoadVariablesIntoComboBox(ByVal comboBox As ComboBoxEdit, ByVal defaultValue As String, ByVal variables As Variables, ByVal type As TypeCode)
		' Passes False, so system variables are left out.
		LoadVariablesIntoComboBox(comboBox, defaultValue, variables, type, False)
	End Sub

	''' <summary>
	''' Loads any variables that are available to the package/project into the
	''' specified combo box.
	''' 
	''' The user will have the option to create a new variable once the box is loaded.
	''' </summary>
	Public Shared Sub LoadVariablesIntoComboBox(ByVal comboBox As ComboBoxEdit, ByVal defaultValue As String, ByVal variables As Variables, ByVal type As TypeCode, ByVal loadSysVars As Boolean)
		' Indexes 0 and 1 are always the two placeholder entries, so the first real variable sits
		' at index 2.
		comboBox.Properties.Items.Clear()
		comboBox.Properties.Items.Add("<Select Variable>")
		comboBox.Properties.Items.Add("<Create New Variable...>")

		' User variables come first and system variables, when asked for, after them, each group
		' in collection order. TypeCode.Empty disables the type filter; otherwise only variables
		' whose DataType equals the code are listed.
		For Each currentVar As Variable In variables
			If Not currentVar.SystemVariable Then
				If type = TypeCode.Empty OrElse currentVar.DataType = type Then
					comboBox.Properties.Items.Add(currentVar.QualifiedName)
				End If
			End If
		Next

		If loadSysVars = True Then
			For Each currentVar As Variable In variables
				If currentVar.SystemVariable Then
					If type = TypeCode.Empty OrElse currentVar.DataType = type Then
						comboBox.Properties.Items.Add(currentVar.QualifiedName)
					End If
				End If
			Next
		End If

		' defaultValue must not be Nothing, since its Length is read; an empty string selects the
		' '<Select Variable>' placeholder.
		If defaultValue.Length > 0 Then
			comboBox.SelectedItem = defaultValue
		Else
			comboBox.SelectedIndex = 0
		End If
	End Sub

	''' <summary>
	''' Copies the elements into a new BindingList so a grid can bind to it; Nothing yields an empty
	''' list rather than Nothing.
	''' </summary>
	Public Shared Function ConvertColumnsToBindingList(Of T)(ByVal columns As List(Of T)) As BindingList(Of T)
		Dim bindListColumns As New BindingList(Of T)()

		If columns IsNot Nothing Then
			For Each thing As T In columns
				bindListColumns.Add(thing)
			Next
		End If

		Return bindListColumns
	End Function

	''' <summary>
	''' Reverse of ConvertColumnsToBindingList, with the same empty-list result for Nothing.
	''' </summary>
	Public Shared Function ConvertBindingListToList(Of T)(ByVal columns As BindingList(Of T)) As List(Of T)
		Dim listColumns As New List(Of T)()

		If columns IsNot Nothing Then
			For Each thing As T In columns
				listColumns.Add(thing)
			Next
		End If

		Return listColumns
	End Function

	''' <summary>
	''' Loads enumerations into dropdowns for clean data display.
	''' </summary>
	Public Shared Sub LoadComboBoxWithEnum(ByVal ComboBox As RepositoryItemLookUpEdit, ByVal enumType As Type, ByVal dropDownCaption As String, Optional ByVal textToReplace As String = "", Optional ByVal removeUnderscores As Boolean = True, Optional ByVal valuesToExclude() As String = Nothing)
		' Filling happens only while the editor has no DataSource, so a second call on the same
		' editor changes nothing, even with other exclusions or captions.
		If ComboBox.DataSource Is Nothing Then
			Dim options As New List(Of ListItem)()

			For Each i As Object In System.Enum.GetValues(enumType)
				' Looks up the enum member's field by its name to read its Description attribute.
				Dim attributes As DescriptionAttribute() = DirectCast(i.[GetType]().GetField(i.ToString()).GetCustomAttributes(GetType(DescriptionAttribute), False), DescriptionAttribute())
				Dim desc As String = String.Empty
				' Label rule: Description if present, else the member name, with underscores
				' turned to spaces unless removeUnderscores is False.
				If attributes.Length > 0 Then
					desc = attributes(0).Description
				Else
					If removeUnderscores Then
						desc = System.Enum.GetName(enumType, i).Replace("_", " ")
					Else
						desc = System.Enum.GetName(enumType, i)
					End If

				End If

				' textToReplace is removed after the label is chosen, from Description text too.
				' Example: member Not_Started without a Description becomes "Not Started", and
				' with textToReplace "Not " it becomes "Started".
				If textToReplace.Length > 0 Then
					desc = desc.Replace(textToReplace, "")
				End If

				' Exclusion here compares member names (i.ToString()), not values, so
				' valuesToExclude holds names such as "Not_Started".
				If valuesToExclude IsNot Nothing Then
					If valuesToExclude.Contains(i.ToString()) Then
						Continue For
					End If
				End If

				options.Add(New ListItem() With {.Value = i, .Text = desc})
			Next
			' Column 0 holds the hidden enum value and column 1 the visible caption; the indexes
			' assume the Columns collection started empty.
			ComboBox.Columns.Add(New LookUpColumnInfo("Value"))
			ComboBox.Columns(0).Visible = False
			ComboBox.Columns.Add(New LookUpColumnInfo("Text"))
			ComboBox.Columns(1).Caption = dropDownCaption
			ComboBox.DisplayMember = "Text"
			ComboBox.ValueMember = "Value"
			ComboBox.DataSource = options
		End If
	End Sub

	''' <summary>
	''' Loads enumerations into dropdowns for clean data display.
	''' </summary>
	Public Shared Sub LoadComboBoxWithEnum(ByVal ComboBox As LookUpEdit, ByVal enumType As Type, ByVal dropDownCaption As String)
		' Passes no exclusions, so every member is listed.
		LoadComboBoxWithEnum(ComboBox, enumType, dropDownCaption, CType(Nothing, Hashtable))
	End Sub

	''' <summary>
	''' Loads enumerations into dropdowns for clean data display.
	''' </summary>
	Public Shared Sub LoadComboBoxWithEnum(ByVal ComboBox As LookUpEdit, ByVal enumType As Type, ByVal dropDownCaption As String, ByVal excludeItems As Hashtable)
		' As with the repository overload, nothing happens once Properties.DataSource is set.
		If ComboBox.Properties.DataSource Is Nothing Then
			Dim options As New List(Of ListItem)()

			For Each i As Object In System.Enum.GetValues(enumType)
				' Hashtable keys are compared by Equals against the boxed enum value, so they must
				' be values of enumType itself; an Integer key with the same number does not
				' match.
				If excludeItems Is Nothing OrElse Not excludeItems.ContainsKey(i) Then
					Dim attributes As DescriptionAttribute() = DirectCast(i.[GetType]().GetField(i.ToString()).GetCustomAttributes(GetType(DescriptionAttribute), False), DescriptionAttribute())
					Dim desc As String = String.Empty
					If attributes.Length > 0 Then
						desc = attributes(0).Description
					Else
						' Underscores are always replaced here; this overload has no option to
						' keep them.
						desc = System.Enum.GetName(enumType, i).Replace("_", " ")
					End If

					options.Add(New ListItem() With {.Value = i, .Text = desc})
				End If
			Next
			ComboBox.Properties.Columns.Add(New LookUpColumnInfo("Value"))
			ComboBox.Properties.Columns(0).Visible = False
			ComboBox.Properties.Columns.Add(New LookUpColumnInfo("Text"))
			ComboBox.Properties.Columns(1).Caption = dropDownCaption
			ComboBox.Properties.DisplayMember = "Text"
			ComboBox.Properties.ValueMember = "Value"
			ComboBox.Properties.DataSource = options
		End If
	End Sub

	''' <summary>
	''' Loads enumerations into dropdowns for clean data display.
	''' </summary>
	Public Shared Sub LoadComboBoxWithEnum(ByVal comboBox As System.Windows.Forms.ComboBox, ByVal enumType As Type)
		' DataSource is cleared first because WinForms does not allow Items to be changed while
		' the box is bound; unlike the lookup overloads, this one rebuilds the list on every call.
		comboBox.DataSource = Nothing
		comboBox.Items.Clear()
		Dim options As New List(Of ListItem)()

		For Each i As Object In System.[Enum].GetValues(enumType)
			Dim attributes As DescriptionAttribute() = DirectCast(i.[GetType]().GetField(i.ToString()).GetCustomAttributes(GetType(DescriptionAttribute), False), DescriptionAttribute())
			Dim desc As String = String.Empty
			If attributes.Length > 0 Then
				desc = attributes(0).Description
			Else
				desc = System.Enum.GetName(enumType, i).Replace("_", " ")
			End If

			options.Add(New ListItem() With {.Value = i, .Text = desc})

		Next
		' SelectedValue then returns the enum value while the box shows the Text label.
		comboBox.ValueMember = "Value"
		comboBox.DisplayMember = "Text"
		comboBox.DataSource = options
	End Sub

	''' <summary>
	''' Loads enumerations into dropdowns for clean data display.
	''' </summary>
	Public Shared Sub LoadComboBoxWithEnum(ByVal ComboBox As ComboBoxEdit, ByVal enumType As Type, ByVal excludeItems As Hashtable)
		' Items are cleared on each call, and ListItem objects are added directly rather than
		' bound, so how each one is shown depends on ListItem itself.
		ComboBox.Properties.Items.Clear()
        For Each i As Object In System.[Enum].GetValues(enumType)

            ' Exclusion follows the same value-keyed Hashtable rule as the LookUpEdit overload.
            If excludeItems IsNot Nothing Then
                If excludeItems.ContainsKey(i) Then
                    Continue For
                End If
            End If

            Dim attributes As DescriptionAttribute() = DirectCast(i.[GetType]().GetField(i.ToString()).GetCustomAttributes(GetType(DescriptionAttribute), False), DescriptionAttribute())
            Dim desc As String = String.Empty
            If attributes.Length > 0 Then
                desc = attributes(0).Description
            Else
                desc = System.Enum.GetName(enumType, i).Replace("_", " ")
            End If

            ComboBox.Properties.Items.Add(New ListItem() With {.Value = i, .Text = desc})

        Next
	End Sub

	#End Region

	#Region " SSIS-Specific Methods "

	''' <summary>
	''' Returns a list items which contains the actions that can be completed on an SSIS Column.
	''' </summary>
	Public Shared Function GetSSISColumnActionList(ByVal vInput As IDTSVirtualInput100, ByVal excludeIDList As Hashtable, ByVal showReplace As Boolean) As List(Of ListItem)
		' The result always starts with two fixed actions, Value 0 for a new column and -1 for a
		' variable expression; any further entries carry a column LineageID as their Value.
		Dim items As New List(Of ListItem)()

		items.Add(New ListItem() With {.Value = 0, .Text = "<add as new column>"})
		items.Add(New ListItem() With {.Value = -1, .Text = "<variable expression>"})

		If showReplace Then
			' First pass counts each column name, capping at 2 since only "seen more than once"
			' matters.
			Dim duplicates As New Dictionary(Of String, Integer)()
			For Each col As IDTSVirtualInputColumn100 In vInput.VirtualInputColumnCollection
				If duplicates.ContainsKey(col.Name) Then
					duplicates(col.Name) = 2
				Else
					duplicates.Add(col.Name, 1)
				End If
			Next

			' Second pass builds the Replace entries. A name shared by several columns is
			' qualified with its source component, e.g. two columns named Id from sources A and B
			' give "Replace [A.Id]" and "Replace [B.Id]", while a unique name gives "Replace
			' [Name]".
			For Each col As IDTSVirtualInputColumn100 In vInput.VirtualInputColumnCollection
				' Excluded columns are still counted in the first pass, so a name stays qualified
				' even when its twin is hidden.
				If excludeIDList Is Nothing OrElse Not excludeIDList.ContainsKey(col.LineageID) Then
					If duplicates(col.Name) > 1 Then
						items.Add(New ListItem() With {.Value = col.LineageID, .Text = String.Format("Replace [{0}.{1}]", col.SourceComponent, col.Name)})
					Else
						items.Add(New ListItem() With {.Value = col.LineageID, .Text = String.Format("Replace [{0}]", col.Name)})
					End If
				End If
			Next
		End If

		Return items
	End Function

	''' <summary>
	''' Returns a list of items which contains the data types that an SSIS 
	''' Column may be changed to.
	''' </summary>
	Public Shared Function GetSSISDataTypeList() As List(Of ListItem)
		' Keys 0 to 7 put eight common types first in a fixed order; every other type gets a
		' running key from 101 upward in enum order, and the SortedDictionary's key order becomes
		' the list order.
		Dim sortedList As New SortedDictionary(Of Integer, ListItem)()
		Dim dt As ListItem
		' i is raised for every member, including those that take a fixed slot, so running keys
		' may skip numbers; the first member computes 101 either way.
		Dim i As Integer = 100

		For Each dataType As Enums.DataTypeEnum In System.[Enum].GetValues(GetType(Enums.DataTypeEnum))
			dt = New ListItem() With {.Value = dataType, .Text = System.[Enum].GetName(GetType(Enums.DataTypeEnum), dataType)}
			i += 1

			' Members at or below 11 are checked only for DT_I4 and DT_BOOL, larger ones only for
			' the six other fixed types; an unmatched member in either branch takes its running
			' key.
			If dataType <= 11 Then
				Select Case dataType
					Case Enums.DataTypeEnum.DT_I4
						sortedList.Add(2, dt)
					Case Enums.DataTypeEnum.DT_BOOL
						sortedList.Add(4, dt)
					Case Else
						sortedList.Add(i, dt)
				End Select
			Else
				Select Case dataType
					Case Enums.DataTypeEnum.DT_STR
						sortedList.Add(0, dt)
					Case Enums.DataTypeEnum.DT_WSTR
						sortedList.Add(1, dt)
					Case Enums.DataTypeEnum.DT_DBTIMESTAMP
						sortedList.Add(3, dt)
					Case Enums.DataTypeEnum.DT_NUMERIC
						sortedList.Add(5, dt)
					Case Enums.DataTypeEnum.DT_TEXT
						sortedList.Add(6, dt)
					Case Enums.DataTypeEnum.DT_NTEXT
						sortedList.Add(7, dt)
					Case Else
						sortedList.Add(i, dt)
				End Select
			End If
		Next

		Return New List(Of ListItem)(sortedList.Values)
	End Function

	#End Region

	#Region " Reflection Methods "

	''' <summary>
	''' Returns the [Description] attribute for an enum if it has one, if not, 
	''' it will return the return value of e.ToString()
	''' </summary>
	Public Shared Function GetEnumDescription(ByVal e As [Enum]) As String
		' Without a Description the plain member name is returned with underscores kept, unlike
		' the combo loaders.
		Dim attributes As DescriptionAttribute() = DirectCast(e.[GetType]().GetField(e.ToString()).GetCustomAttributes(GetType(DescriptionAttribute), False), DescriptionAttribute())
		If attributes.Length > 0 Then
			Return attributes(0).Description
		End If
		Return e.ToString()
	End Function

	#End Region

	#Region " XML Reading Methods "

	Public Shared Function XMLGetAttributeValue(ByVal xmlnd As XmlNode, ByVal attrname As String) As Object
		' Defaults to a case-sensitive lookup.
		Return XMLGetAttributeValue(xmlnd, attrname, True)
	End Function
	Public Shared Function XMLGetAttributeValue(ByVal xmlnd As XmlNode, ByVal attrname As String, ByVal bcasesensetive As Boolean) As Object
		' Case-insensitive mode compares upper-cased names and returns the first match in
		' attribute order.
		If Not bcasesensetive Then
			For Each itm As XmlAttribute In xmlnd.Attributes
				If itm.Name.ToUpper() = attrname.ToUpper() Then
					Return itm.Value
				End If
			Next
		Else
			' Case-sensitive mode uses the name indexer; a missing attribute or any exception,
			' such as a node whose Attributes is Nothing, gives Nothing.
			Try
				Dim attr As XmlAttribute = xmlnd.Attributes(attrname)
				If attr IsNot Nothing Then
					Return attr.Value
				End If
				Return Nothing
			Catch ex As Exception
				Return Nothing
			End Try
		End If
		Return Nothing
	End Function

	#End Region

	#Region " Dialog Load Related Methods "

	''' <summary>
	''' Sets a combo box to a value where the text in the combo box equals the item.
	''' </summary>
	Public Shared Sub SetComboItemByText_DevX(ByVal lst As ComboBoxEdit, ByVal sText As String, Optional ByVal bCaseSensetive As Boolean = True)
		' The first item whose ToString equals sText is selected; with no match the selection is
		' left as it was.
		For i As Integer = 0 To lst.Properties.Items.Count - 1
			If bCaseSensetive Then
				If lst.Properties.Items(i).ToString() = sText Then
					lst.SelectedIndex = i
					Exit For
				End If
			ElseIf lst.Properties.Items(i).ToString().ToUpper() = sText.ToUpper() Then
				lst.SelectedIndex = i
				Exit For
			End If
		Next
	End Sub

	''' <summary>
	''' Returns the index of an image given the key it was created with.
	''' </summary>
	Public Shared Function GetImageIndexFromKey(ByVal imgLst As ImageList, ByVal key As String) As Integer
		' IndexOfKey gives -1 for an unknown key, and the catch maps any exception to the same -1.
		Try
			Return imgLst.Images.IndexOfKey(key)
		Catch
			Return -1
		End Try
	End Function

	#End Region

    Public Shared Sub ReloadLookupEditColumns(ByVal currentEditor As DevExpress.XtraEditors.LookUpEdit, ByVal availableColumns As List(Of ListItem), ByVal mappings As List(Of ExternalColumnMapping))
        Dim currentItem As ListItem = Nothing
        ' The editor's current selection is remembered, except when blank or '<ignore>', so it
        ' stays choosable even though its own mapping uses it.
        If Not String.IsNullOrEmpty(currentEditor.Text) Then

            If Not currentEditor.Text = "<ignore>" Then
                currentItem = New ListItem(currentEditor.Text, currentEditor.Properties.GetKeyValueByDisplayText(currentEditor.Text))
            End If

        End If

        ' ToList makes a copy, so the removals below and the sort in ConfigureLookupEditColumn
        ' leave the caller's availableColumns untouched.
        Dim listOfItems As List(Of ListItem) = availableColumns.ToList()

        For Each mapping As ExternalColumnMapping In mappings
            ' Mappings with InputColumnID 0 or less are unmapped (0 is the '<ignore>' value) and
            ' hide nothing; each used ID removes the first item whose Value converts to that
            ' integer.
            If mapping.InputColumnID > 0 Then
                Dim inputCol As ListItem = listOfItems.Where(Function(x) CInt(x.Value) = mapping.InputColumnID).FirstOrDefault()

                If inputCol IsNot Nothing Then
                    listOfItems.Remove(inputCol)
                End If
            End If
        Next
        ' Example: available A(5) and B(7), a mapping uses 7 and this editor shows B: B is removed
        ' above and added back here, so this editor lists A and B while the others list only A.
        If (currentItem IsNot Nothing) Then
            listOfItems.Add(currentItem)
        End If

        ConfigureLookupEditColumn(currentEditor, listOfItems)
    End Sub
    ''' <summary>
    ''' Similar to the ComboBox Loading, except that it allows an ignore column to be set
    ''' </summary>
    Private Shared Sub ConfigureLookupEditColumn(ByVal currentEditor As DevExpress.XtraEditors.LookUpEdit, ByVal availableColumns As List(Of ListItem))
        ' Clearing DataSource and Columns first lets the method rerun on an editor that was
        ' already set up without stacking duplicate columns.
        currentEditor.Properties.DataSource = Nothing
        currentEditor.Properties.Columns.Clear()

        ' Sorts the given list in place by Text with culture-aware comparison; '<ignore>' is
        ' inserted afterwards so it always stays first with Value 0.
        availableColumns.Sort(Function(x, y) String.Compare(x.Text, y.Text))

        availableColumns.Insert(0, New ListItem() With {.Value = 0, .Text = "<ignore>"})

        With currentEditor.Properties
            .Columns.Add(New LookUpColumnInfo("Value"))
            .Columns(0).Visible = False
            .Columns.Add(New LookUpColumnInfo("Text"))
            .Columns(1).Caption = "Input Columns"
            .DisplayMember = "Text"
            .ValueMember = "Value"
            .DataSource = availableColumns
        End With
    End Sub
End Class

''' <summary>
''' Gateway provider information class
''' </summary>
Public Class GatewayProviderInfo

#Region "Property Defs"
    ''' <summary>
    ''' Plain public fields, trimmed once by the constructor and not checked afterwards.
    ''' </summary>
    Public CountryCode As String
    Public CountryName As String
    Public EmailFormat As String
    Public ProviderName As String
    Public EmailPattern As String
#End Region

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New(ByVal sCountryCode As String, _
                   ByVal sCountryName As String, _
                   ByVal sEmailFormat As String, _
                   ByVal sProviderName As String, _
                   ByVal sEmailPattern As String)
        ' Every argument must be non-Nothing, since Trim is called on each.
        CountryCode = sCountryCode.Trim
        CountryName = sCountryName.Trim
        EmailFormat = sEmailFormat.Trim
        ProviderName = sProviderName.Trim
        EmailPattern = sEmailPattern.Trim
    End Sub

    ''' <summary>
    ''' Determine if this provider is a match for a phone number
    ''' </summary>
    Public Function IsMatch(ByVal sPhone As String) As Boolean
        ' Uses the VB Like operator after lower-casing both sides: each "{n}" in EmailPattern
        ' becomes "*" and a leading "*" is added, so any prefix is allowed. Example: pattern
        ' "{n}suffix" becomes "**suffix", which "123suffix" matches. Characters such as "#", "?"
        ' and "[" in EmailPattern keep their Like meanings.
        If sPhone.ToLower Like "*" & EmailPattern.ToLower.Replace("{n}", "*") Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Builds the gateway e-mail address for a phone number
    ''' </summary>
    Public Function GetEmailAddrFromPhoneNum(ByVal sPhone As String) As String
        ' Keeps EmailFormat from its first "@" onward and puts sPhone in front, so whatever
        ' precedes "@" in EmailFormat is dropped; EmailFormat must contain "@", or IndexOf gives
        ' -1 and Substring throws.
        Return sPhone & EmailFormat.Substring(EmailFormat.IndexOf("@"))
    End Function
End Class
