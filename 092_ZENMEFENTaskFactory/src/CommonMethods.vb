' Shared helpers for SSIS component editors: they get database connections from package connection
' managers, list tables, and fill DevExpress and WinForms pickers with package variables, enum
' members, column actions, data types and input columns. Most pickers are bound to lists of
' ListItem. The picker shows each item's Text, and the caller reads back its Value, which is an
' enum member, a lineage ID, or a reserved number such as 0 or -1. GatewayProviderInfo matches
' phone text against a provider pattern and builds an email address from it, and GenericListItem
' is a typed variant of ListItem.
Imports DevExpress.XtraEditors
Imports System.ComponentModel
Imports System.Reflection
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.Controls
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Data.OleDb
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper

''' <summary>
''' Every member is Shared and keeps no state, so the methods can be called in any order and each
''' works only on the objects passed in.
''' </summary>
Public Class CommonMethods

    ''' <summary>
    ''' Returns Nothing when there is no manager. A manager whose CreationName contains "ADO"
    ''' (case-sensitive) is treated as ADO.NET, and its inner object acquires a connection within
    ''' the given transaction object. Any other manager is treated as OLE DB: it is asked for its
    ''' schema connection, which is cast to OleDbConnection.
    ''' </summary>
    Public Shared Function GetConnectionFromConnectionManager(ByVal tx As Object, ByVal manager As Microsoft.SqlServer.Dts.Runtime.ConnectionManager) As System.Data.Common.DbConnection
        If manager Is Nothing Then Return Nothing
        Dim connection As System.Data.Common.DbConnection = Nothing
        If manager.CreationName.Contains("ADO") Then
            connection = TryCast(TryCast(manager.InnerObject, ConnectionManagerAdoNet).AcquireConnection(tx), System.Data.Common.DbConnection)
        Else
            connection = CType(CType(manager.InnerObject, IDTSConnectionManagerDatabaseParameters100).GetConnectionForSchema(), OleDbConnection)
        End If

        Return connection
    End Function

    ''' <summary>
    ''' Reads the provider's Tables schema collection and keeps only rows typed "TABLE" or "BASE
    ''' TABLE", so views are dropped, sorted by schema and then by name. When nothing matches, an
    ''' information box names the database and Nothing is returned rather than an empty array, so
    ''' callers must test for Nothing.
    ''' </summary>
    Public Shared Function GetTablesFromDatabase(ByVal SqlConnection As System.Data.Common.DbConnection) As DataRow()
        Dim tableRows() As DataRow = SqlConnection.GetSchema("Tables").Select("table_type='TABLE' OR table_type='BASE TABLE'", "table_schema, table_name")

        If tableRows.Length > 0 Then
            Return tableRows
        Else
            MessageHandler.ShowMessage(String.Format("Could not find any tables in {0}", SqlConnection.Database), "Information", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information, Nothing)
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Shorthand that leaves system variables out.
    ''' </summary>
    Public Shared Sub LoadVariablesIntoComboBox(ByVal comboBox As ComboBoxEdit, ByVal defaultValue As String, ByVal variables As Microsoft.SqlServer.Dts.Runtime.Variables, ByVal type As System.TypeCode)
        LoadVariablesIntoComboBox(comboBox, defaultValue, variables, type, False)
    End Sub
    ''' <summary>
    ''' Rebuilds the item list from scratch, so the two placeholder entries always sit at indexes 0
    ''' and 1 and real variables start at index 2. Each variable is shown by its qualified name,
    ''' such as User::Count, and TypeCode.Empty turns the type filter off. defaultValue must not be
    ''' Nothing, because its Length is read.
    ''' </summary>
    Public Shared Sub LoadVariablesIntoComboBox(ByVal comboBox As ComboBoxEdit, ByVal defaultValue As String, ByVal variables As Microsoft.SqlServer.Dts.Runtime.Variables, ByVal type As System.TypeCode, ByVal loadSysVars As Boolean)
        comboBox.Properties.Items.Clear()

        comboBox.Properties.Items.Add("<Select Variable>")
        comboBox.Properties.Items.Add("<Create New Variable...>")

        ' The first pass adds only non-system variables, so they come before any system ones.
        Dim variableEnum As Microsoft.SqlServer.Dts.Runtime.VariableEnumerator = variables.GetEnumerator()
        While variableEnum.MoveNext
            If Not variableEnum.Current.SystemVariable Then
                If type = TypeCode.Empty OrElse variableEnum.Current.DataType = type Then
                    comboBox.Properties.Items.Add(variableEnum.Current.QualifiedName)
                End If
            End If
        End While

        If loadSysVars Then
            ' A second enumerator walks the same collection again, so system variables are
            ' appended after all user variables rather than mixed in with them.
            Dim sysVarEnum As Microsoft.SqlServer.Dts.Runtime.VariableEnumerator = variables.GetEnumerator()
            While sysVarEnum.MoveNext
                With sysVarEnum.Current
                    If .SystemVariable Then
                        If type = TypeCode.Empty OrElse .DataType = type Then
                            comboBox.Properties.Items.Add(.QualifiedName)
                        End If
                    End If
                End With
            End While
        End If

        ' Set the selected value
        If defaultValue.Length > 0 Then
            comboBox.SelectedItem = defaultValue
        Else
            ' An empty default falls back to the "<Select Variable>" placeholder, never to a real
            ' variable.
            comboBox.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Copies element references into a new BindingList for data binding; a Nothing input gives an
    ''' empty list, never Nothing.
    ''' </summary>
    Public Shared Function ConvertColumnsToBindingList(Of T)(ByVal columns As List(Of T)) As BindingList(Of T)
        Dim list As BindingList(Of T) = New BindingList(Of T)

        If columns IsNot Nothing Then
            For Each c As T In columns
                list.Add(c)
            Next
        End If

        Return list
    End Function

    ''' <summary>
    ''' Reverse of ConvertColumnsToBindingList, with the same empty-list result for Nothing;
    ''' elements are added as they are, without cloning.
    ''' </summary>
    Public Shared Function ConvertBindingListToList(Of T)(ByVal columns As BindingList(Of T)) As List(Of T)
        Dim list As List(Of T) = New List(Of T)

        If columns IsNot Nothing Then
            For Each c As T In columns
                list.Add(c)
            Next
        End If

        Return list
    End Function

    ''' <summary>
    ''' Fills the lookup repository only while it has no DataSource, so later calls leave it
    ''' unchanged, even with other arguments. Text is the member's Description if present, otherwise
    ''' its name, with underscores optionally made spaces; every occurrence of textToReplace is then
    ''' removed, and exclusions are matched against member names. Example: member Data_Type with no
    ''' description and textToReplace "Data " shows as "Type".
    ''' </summary>
    Public Shared Sub LoadComboBoxWithEnum(ByVal ComboBox As RepositoryItemLookUpEdit, ByVal enumType As Type, ByVal dropDownCaption As String, Optional ByVal textToReplace As String = "", Optional ByVal removeUnderscores As Boolean = True, Optional ByVal valuesToExclude() As String = Nothing)
        If ComboBox.DataSource Is Nothing Then
            Dim list As List(Of ListItem) = New List(Of ListItem)
            For Each v As Object In [System].Enum.GetValues(enumType)
                ' The field is looked up by member name to read its Description; GetValues yields
                ' only defined members, so a field with that name exists.
                Dim attributes() As ComponentModel.DescriptionAttribute = CType(v.GetType.GetField(v.ToString).GetCustomAttributes(GetType(System.ComponentModel.DescriptionAttribute), False), ComponentModel.DescriptionAttribute())
                Dim text As String = String.Empty

                If attributes.Length > 0 Then
                    text = attributes(0).Description
                Else
                    If removeUnderscores = True Then
                        text = [System].Enum.GetName(enumType, v).Replace("_", " ")
                    Else
                        text = [System].Enum.GetName(enumType, v)
                    End If
                End If

                ' Remove unwanted text
                If textToReplace.Length > 0 Then text = text.Replace(textToReplace, "")

                ' Add only if no values are specified that are to be excluded, otherwise check that the value is not one of the exclusions
                If valuesToExclude Is Nothing OrElse Not valuesToExclude.Contains(v.ToString) Then list.Add(New ListItem With {.Value = v, .Text = text})
            Next
            ' Column indexes 0 and 1 assume the Columns collection started empty; the Value column
            ' is hidden, so only Text shows, under the caption.
            ComboBox.Columns.Add(New LookUpColumnInfo("Value"))
            ComboBox.Columns.Item(0).Visible = False
            ComboBox.Columns.Add(New LookUpColumnInfo("Text"))
            ComboBox.Columns.Item(1).Caption = dropDownCaption

            ComboBox.DisplayMember = "Text"
            ComboBox.ValueMember = "Value"

            ' DataSource is assigned last, after members and columns are set, and a non-Nothing
            ' DataSource is what marks the repository as loaded.
            ComboBox.DataSource = list
        End If
    End Sub

    ''' <summary>
    ''' Loads every member with no exclusions; the Hashtable cast selects the overload that takes
    ''' exclusions.
    ''' </summary>
    Public Shared Sub LoadComboBoxWithEnum(ByVal ComboBox As LookUpEdit, ByVal enumType As Type, ByVal dropDownCaption As String)
        LoadComboBoxWithEnum(ComboBox, enumType, dropDownCaption, CType(Nothing, Hashtable))
    End Sub

    ''' <summary>
    ''' Works like the repository overload but on a LookUpEdit: underscores are always replaced and
    ''' no text is removed. Exclusions are Hashtable keys compared with the boxed enum value, so
    ''' keys must be members of the same enum. An Integer key 3 never matches a member whose value
    ''' is 3, because boxed values of different types are not equal.
    ''' </summary>
    Public Shared Sub LoadComboBoxWithEnum(ByVal ComboBox As LookUpEdit, ByVal enumType As Type, ByVal dropDownCaption As String, ByVal excludeItems As Hashtable)
        If ComboBox.Properties.DataSource Is Nothing Then
            Dim list As List(Of ListItem) = New List(Of ListItem)
            For Each v As Object In [System].Enum.GetValues(enumType)
                If excludeItems Is Nothing OrElse Not excludeItems.ContainsKey(v) Then
                    Dim attributes() As ComponentModel.DescriptionAttribute = CType(v.GetType.GetField(v.ToString).GetCustomAttributes(GetType(System.ComponentModel.DescriptionAttribute), False), ComponentModel.DescriptionAttribute())
                    Dim text As String = String.Empty
                    If attributes.Length > 0 Then
                        text = attributes(0).Description
                    Else
                        text = [System].Enum.GetName(enumType, v).Replace("_", " ")
                    End If
                    list.Add(New ListItem With {.Value = v, .Text = text})
                End If
            Next
            ComboBox.Properties.Columns.Add(New LookUpColumnInfo("Value"))
            ComboBox.Properties.Columns.Item(0).Visible = False
            ComboBox.Properties.Columns.Add(New LookUpColumnInfo("Text"))
            ComboBox.Properties.Columns.Item(1).Caption = dropDownCaption

            ComboBox.Properties.DisplayMember = "Text"
            ComboBox.Properties.ValueMember = "Value"

            ComboBox.Properties.DataSource = list
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds a WinForms ComboBox on every call. DataSource is cleared first because Items cannot
    ''' be changed while the control is bound. ValueMember and DisplayMember are set before the new
    ''' DataSource, so SelectedValue gives the enum member.
    ''' </summary>
    Public Shared Sub LoadComboBoxWithEnum(ByVal comboBox As ComboBox, ByVal enumType As Type)
        comboBox.DataSource = Nothing
        comboBox.Items.Clear()
        Dim list As List(Of ListItem) = New List(Of ListItem)

        For Each v As Object In [System].Enum.GetValues(enumType)
            Dim attributes() As ComponentModel.DescriptionAttribute = CType(v.GetType.GetField(v.ToString).GetCustomAttributes(GetType(System.ComponentModel.DescriptionAttribute), False), ComponentModel.DescriptionAttribute())
            Dim text As String = String.Empty

            If attributes.Length > 0 Then
                text = attributes(0).Description
            Else
                text = [System].Enum.GetName(enumType, v).Replace("_", " ")
            End If

            list.Add(New ListItem With {.Value = v, .Text = text})
        Next

        comboBox.ValueMember = "Value"
        comboBox.DisplayMember = "Text"
        comboBox.DataSource = list
    End Sub
    ''' <summary>
    ''' Adds ListItem objects directly to the editor's items. The shown text therefore comes from
    ''' ListItem.ToString, and the selected item is a ListItem whose Value holds the enum member.
    ''' Exclusions follow the same boxed-enum key rule as the LookUpEdit overload.
    ''' </summary>
    Public Shared Sub LoadComboBoxWithEnum(ByVal ComboBox As ComboBoxEdit, ByVal enumType As Type, ByVal excludeItems As Hashtable)
        ComboBox.Properties.Items.Clear()

        For Each v As Object In [System].Enum.GetValues(enumType)
            If excludeItems Is Nothing OrElse Not excludeItems.ContainsKey(v) Then
                Dim attributes() As ComponentModel.DescriptionAttribute = CType(v.GetType.GetField(v.ToString).GetCustomAttributes(GetType(System.ComponentModel.DescriptionAttribute), False), ComponentModel.DescriptionAttribute())
                Dim text As String = String.Empty
                If attributes.Length > 0 Then
                    text = attributes(0).Description
                Else
                    text = [System].Enum.GetName(enumType, v).Replace("_", " ")
                End If
                ComboBox.Properties.Items.Add(New ListItem With {.Value = v, .Text = text})
            End If
        Next
    End Sub

#Region "SSIS Helper Methods"
    ''' <summary>
    ''' Builds the action choices for a column: Value 0 means add as a new column, -1 means use a
    ''' variable expression, and any other Value is the LineageID of an input column to replace.
    ''' Replace entries are added only when showReplace is set, and any column whose LineageID is a
    ''' key in excludeIDList is skipped.
    ''' </summary>
    Public Shared Function GetSSISColumnActionList(ByVal vInput As IDTSVirtualInput100, ByVal excludeIDList As Hashtable, ByVal showReplace As Boolean) As List(Of ListItem)
        Dim list As List(Of ListItem) = New List(Of ListItem)

        list.Add(New ListItem With {.Value = 0, .Text = "<add as new column>"})
        list.Add(New ListItem With {.Value = -1, .Text = "<variable expression>"})

        If showReplace Then
            Dim dict As Dictionary(Of String, Integer) = New Dictionary(Of String, Integer)

            ' Build a count of column names in the virtual input object
            For Each vic As IDTSVirtualInputColumn100 In vInput.VirtualInputColumnCollection
                ' The count stops at 2, because only whether a name is seen more than once
                ' matters.
                If dict.ContainsKey(vic.Name) Then
                    dict(vic.Name) = 2
                Else
                    dict.Add(vic.Name, 1)
                End If
            Next

            ' Names were counted over all columns, excluded ones too, so a name shared with an
            ' excluded column is still qualified. Example: two columns named Id from sources A and
            ' B become "Replace [A.Id]" and "Replace [B.Id]", while a unique column Total stays
            ' "Replace [Total]".
            For Each vic As IDTSVirtualInputColumn100 In vInput.VirtualInputColumnCollection
                If excludeIDList Is Nothing OrElse Not excludeIDList.ContainsKey(vic.LineageID) Then
                    If dict(vic.Name) > 1 Then
                        list.Add(New ListItem With {.Value = vic.LineageID, .Text = String.Format("Replace [{0}.{1}]", vic.SourceComponent, vic.Name)})
                    Else
                        list.Add(New ListItem With {.Value = vic.LineageID, .Text = String.Format("Replace [{0}]", vic.Name)})
                    End If
                End If
            Next
        End If

        Return list
    End Function

    ''' <summary>
    ''' Orders the data type enum for a picker. The eight types in the Select Case take sort keys 0
    ''' to 7 in that order, and every other member takes a key from a counter that starts above 100,
    ''' so those members follow in the order GetValues returns them. SortedDictionary enumerates in
    ''' ascending key order, which gives the final order. Text is the bare member name, with no
    ''' Description lookup.
    ''' </summary>
    Public Shared Function GetSSISDataTypeList() As List(Of ListItem)
        Dim sortedTable As SortedDictionary(Of Integer, ListItem) = New SortedDictionary(Of Integer, ListItem)()
        Dim weight As Integer = 100

        For Each v As Enums.DataTypeEnum In [System].Enum.GetValues(GetType(Enums.DataTypeEnum))
            Dim li As ListItem = New ListItem With {.Value = v, .Text = [System].Enum.GetName(GetType(Enums.DataTypeEnum), v)}
            ' The counter advances for every member, preferred ones included, so keys stay unique:
            ' the fourth member enumerated gets 104 if it is not a preferred type, whatever the
            ' first three were.
            weight += 1

            Select Case v
                Case Enums.DataTypeEnum.DT_STR                          '129
                    sortedTable.Add(0, li)
                Case Enums.DataTypeEnum.DT_WSTR                         '130
                    sortedTable.Add(1, li)
                Case Enums.DataTypeEnum.DT_I4                           '3
                    sortedTable.Add(2, li)
                Case Enums.DataTypeEnum.DT_DBTIMESTAMP                  '135
                    sortedTable.Add(3, li)
                Case Enums.DataTypeEnum.DT_BOOL                         '11
                    sortedTable.Add(4, li)
                Case Enums.DataTypeEnum.DT_NUMERIC                      '131
                    sortedTable.Add(5, li)
                Case Enums.DataTypeEnum.DT_TEXT                         '302
                    sortedTable.Add(6, li)
                Case Enums.DataTypeEnum.DT_IMAGE                        '303
                    sortedTable.Add(7, li)

                Case Else

                    sortedTable.Add(weight, li)
            End Select
        Next

        ' Values come out in ascending key order, so the eight preferred types come first.
        Return New List(Of ListItem)(sortedTable.Values())
    End Function

#End Region

    ''' <summary>
    ''' Returns the member's Description attribute text, or its name when it has none.
    ''' </summary>
    Public Shared Function GetEnumDescription(ByVal e As [Enum]) As String
        Dim attributes() As DescriptionAttribute = CType(e.GetType.GetField(e.ToString).GetCustomAttributes(GetType(DescriptionAttribute), False), ComponentModel.DescriptionAttribute())
        If attributes.Length > 0 Then
            Return attributes(0).Description
        Else
            Return e.ToString
        End If
    End Function

    ''' <summary>
    ''' Case-sensitive by default.
    ''' </summary>
    Public Shared Function XMLGetAttributeValue(ByVal xmlnd As XmlNode, ByVal attrname As String) As Object
        Return XMLGetAttributeValue(xmlnd, attrname, True)
    End Function

    ''' <summary>
    ''' Returns the attribute's string value as Object, or Nothing when the attribute is absent. The
    ''' case-insensitive path scans attributes in document order and returns the first whose
    ''' upper-cased name equals the upper-cased request. The case-sensitive path uses the name
    ''' indexer, and any exception there also yields Nothing.
    ''' </summary>
    Public Shared Function XMLGetAttributeValue(ByVal xmlnd As XmlNode, ByVal attrname As String, ByVal bcasesensetive As Boolean) As Object
        If bcasesensetive = False Then

            For Each att As XmlAttribute In xmlnd.Attributes
                If att.Name.ToUpper = attrname.ToUpper Then
                    Return att.Value
                End If
            Next
        Else
            Try
                Dim att As XmlAttribute = xmlnd.Attributes(attrname)
                If Not att Is Nothing Then
                    Return att.Value
                Else
                    Return Nothing
                End If

            Catch ex As Exception
                Return Nothing
            End Try
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Selects the first item whose ToString equals sText, exactly or ignoring case; for ListItem
    ''' entries ToString is their Text. If no item matches, the current selection stays as it was.
    ''' </summary>
    Public Shared Sub SetComboItemByText_DevX(ByVal lst As ComboBoxEdit, ByVal sText As String, Optional ByVal bCaseSensetive As Boolean = True)


        For i As Integer = 0 To lst.Properties.Items.Count - 1

            If bCaseSensetive Then
                If lst.Properties.Items(i).ToString = sText Then
                    lst.SelectedIndex = i
                    Exit Sub
                End If
            Else
                If lst.Properties.Items(i).ToString.ToUpper = sText.ToUpper Then
                    lst.SelectedIndex = i
                    Exit Sub
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' -1 means not found, whether IndexOfKey reports a missing key or the lookup throws.
    ''' </summary>
    Public Shared Function GetImageIndexFromKey(ByVal imgLst As ImageList, ByVal key As String) As Integer
        Try
            Return imgLst.Images.IndexOfKey(key)
        Catch
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds one mapping editor's input-column choices so that a column used by any mapping
    ''' cannot be picked twice, while this editor's own choice stays. Example: with available
    ''' columns A=5, B=7 and C=9, mappings to 5 and 9, and the editor showing A, both A and C are
    ''' removed and A is added back. The editor then offers &lt;ignore&gt;, A and B.
    ''' </summary>
    Public Shared Sub ReloadLookupEditColumns(ByVal currentEditor As LookUpEdit, ByVal availableColumns As List(Of ListItem), ByVal mappings As List(Of ExternalColumnMapping))
        Dim cmidataSource As List(Of ListItem)
        Dim selectedItem As ListItem = Nothing

        ' Empty text and "<ignore>" mean no column is chosen, so nothing has to be kept; otherwise
        ' the choice is rebuilt from its text and the key found for that text.
        If Not String.IsNullOrEmpty(currentEditor.Text) AndAlso currentEditor.Text <> "<ignore>" Then
            selectedItem = New ListItem(currentEditor.Text, currentEditor.Properties.GetKeyValueByDisplayText(currentEditor.Text))
        End If
        ' ToList copies the caller's list, so the removals, the sort and the insert leave
        ' availableColumns untouched.
        cmidataSource = availableColumns.ToList

        ' Reset the list so that only columns that are not mapped can be selected
        For Each mapping In mappings
            ' An InputColumnID of 0 or less is an unmapped field. Each Value is converted with
            ' CInt, so available Values must be numeric.
            If mapping.InputColumnID > 0 Then
                ' Find the index of the column that is currently mapped to that external field so that it stays in the list
                Dim itemToRemove As ListItem = cmidataSource.Where(Function(item) CInt(item.Value) = mapping.InputColumnID).FirstOrDefault

                If itemToRemove IsNot Nothing Then
                    cmidataSource.Remove(itemToRemove)
                End If
            End If
        Next

        ' The current choice is added back because the loop also removed the column this editor
        ' itself is mapped to.
        If selectedItem IsNot Nothing Then cmidataSource.Add(selectedItem)

        ReloadInputColumnsComboBox(currentEditor, cmidataSource)
    End Sub

    ''' <summary>
    ''' Unbinds the editor and clears its columns before rebuilding. The passed list is then sorted
    ''' by Text and changed in place, and "&lt;ignore&gt;" with Value 0 is inserted after the sort
    ''' so it stays first whatever the column names.
    ''' </summary>
    Private Shared Sub ReloadInputColumnsComboBox(ByVal currentEditor As LookUpEdit, ByVal columns As List(Of ListItem))
        currentEditor.Properties.DataSource = Nothing
        currentEditor.Properties.Columns.Clear()

        columns.Sort(Function(x, y) String.Compare(x.Text, y.Text))
        columns.Insert(0, New ListItem With {.Value = 0, .Text = "<ignore>"})

        With currentEditor.Properties
            .Columns.Add(New LookUpColumnInfo("Value"))
            .Columns.Item(0).Visible = False
            .Columns.Add(New LookUpColumnInfo("Text"))
            .Columns.Item(1).Caption = "Input Columns"

            .DisplayMember = "Text"
            .ValueMember = "Value"

            .DataSource = columns
        End With
    End Sub
End Class

''' <summary>
''' Holds one provider entry with all fields trimmed, and matches or converts phone text using its
''' pattern and format.
''' </summary>
Public Class GatewayProviderInfo
    Public CountryCode As String
    Public CountryName As String
    Public EmailFormat As String
    Public ProviderName As String
    Public EmailPattern As String

    ''' <summary>
    ''' Every argument is trimmed, so none may be Nothing.
    ''' </summary>
    Public Sub New(ByVal sCountryCode As String, _
                    ByVal sCountryName As String, _
                    ByVal sEmailFormat As String, _
                    ByVal sProviderName As String, _
                    ByVal sEmailPattern As String)
        CountryCode = sCountryCode.Trim
        CountryName = sCountryName.Trim
        EmailFormat = sEmailFormat.Trim
        ProviderName = sProviderName.Trim
        EmailPattern = sEmailPattern.Trim
    End Sub

    ''' <summary>
    ''' Compares case-insensitively with the VB Like operator: "{n}" becomes a wildcard and a
    ''' leading "*" is added, so sPhone matches when it ends with the pattern's fixed text. Example:
    ''' pattern "{n}_gw" becomes "**_gw" and matches "5551234_GW". Characters such as #, ? and [ in
    ''' the pattern keep their Like meanings.
    ''' </summary>
    Public Function IsMatch(ByVal sPhone As String) As Boolean
        If sPhone.ToLower Like "*" & EmailPattern.ToLower.Replace("{n}", "*") Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Keeps everything from the first "@" of EmailFormat onward and puts sPhone, unchanged, in
    ''' front of it, so whatever precedes "@" in the format is dropped; EmailFormat must contain
    ''' "@".
    ''' </summary>
    Public Function GetEmailAddrFromPhoneNum(ByVal sPhone As String) As String
        Return sPhone & EmailFormat.Substring(EmailFormat.IndexOf("@"))
    End Function
End Class

''' <summary>
''' A text/value pair for list controls: Text is displayed through ToString and Value carries the
''' key. Tag and ControlItem are kept out of both binary and XML serialization, so a round trip
''' keeps only Text and Value.
''' </summary>
<Serializable()> _
Public Class ListItem
    Implements IComparable
    Private m_Value As Object
    ' can be type of long, integer, long, etc...
    Private m_Text As String
    ' Text to be displayed in the listbox
    <NonSerialized()> _
    Private m_Tag As Object
    <NonSerialized()> _
    Private m_ControlItem As Object
    ' can be used to store the original list from ExpressionEditor

    ' Override ToString so it returns only Text, used for Display purposes
    Public Overrides Function ToString() As String
        Return m_Text
    End Function

    ''' <summary>
    ''' Orders items by Text with culture-aware String.Compare, which lets List.Sort work on
    ''' ListItem; obj must be a non-Nothing ListItem.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Dim comp As ListItem = CType(obj, ListItem)
        Return String.Compare(Me.Text, comp.Text)
    End Function

    ' Parameterless Constructor
    Public Sub New()
    End Sub

    ' Constructor that takes Text and Value
    Public Sub New(ByVal pText As String, ByVal pValue As Object)
        Text = pText
        Value = pValue
    End Sub

    ' Constructor that takes Text and Value and Tag
    Public Sub New(ByVal pText As String, ByVal pValue As Object, ByVal pTag As String)
        Text = pText
        Value = pValue
        Tag = pTag
    End Sub

    ' Constructor that takes Text, Value, tag,  and the originial control item (for Combobox)
    Public Sub New(ByVal pText As String, ByVal pValue As Object, ByVal pTag As Object, ByVal pControlItem As Object)
        Text = pText
        Value = pValue
        Tag = pTag
        ControlItem = pControlItem
    End Sub

    ' Clone an existing object
    Public Sub New(ByVal li As ListItem)
        ' Copies Text, Value and ControlItem but not Tag, whereas Clone copies Tag as well; the
        ' copied references are shared with li.
        Text = li.Text
        Value = li.Value
        ControlItem = li.ControlItem
    End Sub

    ' Value To be retrieved programatically
    Public Property Value() As Object
        Get
            Return m_Value
        End Get
        Set(ByVal value As Object)
            m_Value = value
        End Set
    End Property

    ''' <summary>
    ''' XmlIgnore keeps XmlSerializer from writing Tag, in step with the NonSerialized field for
    ''' binary serialization.
    ''' </summary>
    <XmlIgnore()> _
    Public Property Tag() As Object
        Get
            Return m_Tag
        End Get
        Set(ByVal value As Object)
            m_Tag = value
        End Set
    End Property

    <XmlIgnore()> _
    Public Property ControlItem() As Object
        Get
            Return m_ControlItem
        End Get
        Set(ByVal value As Object)
            m_ControlItem = value
        End Set
    End Property

    ' Text to be displayed
    Public Property Text() As String
        Get
            Return m_Text
        End Get
        Set(ByVal Value As String)
            m_Text = Value
        End Set
    End Property

    ''' <summary>
    ''' Shallow copy that includes Tag: the new item shares the same Value, ControlItem and Tag
    ''' objects.
    ''' </summary>
    Public Function Clone() As ListItem
        Dim newli As ListItem = New ListItem(Me.Text, Me.Value)
        newli.ControlItem = Me.ControlItem
        newli.Tag = Me.Tag
        Return newli
    End Function
End Class

''' <summary>
''' Typed counterpart of ListItem in which Value has type T and ToString gives Text; the copy
''' constructor and Clone both copy only Text and Value.
''' </summary>
<Serializable()> _
Public Class GenericListItem(Of T)
    Private m_Value As T
    ' can be type of long, integer, long, etc...
    Private m_Text As String
    ' Text to be displayed in the listbox
    <NonSerialized()> _
    Private m_Tag As Object
    <NonSerialized()> _
    Private m_ControlItem As T
    ' can be used to store the original list from ExpressionEditor

    ' Override ToString so it returns only Text, used for Display purposes
    Public Overrides Function ToString() As String
        Return m_Text
    End Function

    ' Parameterless Constructor
    Public Sub New()
    End Sub

    ' Constructor that takes Text and Value
    Public Sub New(ByVal pText As String, ByVal pValue As T)
        Text = pText
        Value = pValue
    End Sub

    ' Clone an existing object
    Public Sub New(ByVal li As GenericListItem(Of T))
        Text = li.Text
        Value = li.Value
    End Sub

    ' Value To be retrieved programatically
    Public Property Value() As T
        Get
            Return m_Value
        End Get
        Set(ByVal value As T)
            m_Value = value
        End Set
    End Property

    ' Text to be displayed
    Public Property Text() As String
        Get
            Return m_Text
        End Get
        Set(ByVal Value As String)
            m_Text = Value
        End Set
    End Property

    Public Function Clone() As GenericListItem(Of T)
        Dim newli As New GenericListItem(Of T)(Me.Text, Me.Value)
        Return newli
    End Function
End Class
