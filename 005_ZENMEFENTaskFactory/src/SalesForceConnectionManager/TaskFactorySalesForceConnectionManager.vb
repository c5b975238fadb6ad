' An SSIS connection manager that holds Salesforce login, timeout and optional proxy settings,
' keeps them in its connection string and package XML, and hands out a cached
' SalesForceConnection. Property setters write their backing field, push the value into the live
' connection if there is one, and raise _propertyChanged, so the next AcquireConnection closes
' that connection and builds a fresh one. Assigning ConnectionString parses it into the properties
' and drops the cached connection, while reading it serialises the current properties through
' PropertyPersister. The two passwords also travel as separate sensitive child elements, which
' LoadFromXML applies after the other settings.
Imports System.Xml
Imports System.ComponentModel
Imports Microsoft.SqlServer.Dts.Runtime
Imports GarbeNix.Common.Wrappers


Namespace SalesForceConnectionManager

    <Microsoft.SqlServer.Dts.Runtime.DtsConnection(ConnectionType:="SALESFORCE TF", _
        Description:="Task Factory Connection Manager for SalesForce.com", _
        DisplayName:="Task Factory SalesForce.com Connection Manager", _
        LocalizationType:=GetType(TaskFactorySalesForceConnectionManager), _
        ConnectionContact:="Example Software, Inc; Task Factory (c) 2009 - 2016 Example Software, Inc; http://www.example-software.example;support@example-software.example", _
        UITypeName:="ZENMEFEN.TaskFactory.SalesForceConnectionManager.UI.SalesForceConnectionManagerUI, ZENMEFEN.TaskFactory100.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39")> _
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Class TaskFactorySalesForceConnectionManager
        Inherits ConnectionManagerBase
        Implements Microsoft.SqlServer.Dts.Runtime.IDTSComponentPersist, ISalesForceConnectionManager

        ''' <summary>
        ''' Built lazily by AcquireConnection; closed and replaced when settings change, and closed
        ''' and cleared when ConnectionString is assigned.
        ''' </summary>
        Private mConnection As SalesForceConnection
        ''' <summary>
        ''' Raised by every property setter except ReuseConnectionAcrossAllTasks, and cleared only
        ''' when AcquireConnection rebuilds the connection.
        ''' </summary>
        Private _propertyChanged As Boolean = False
        Private mUseProxy As Boolean = False
        Private mProxyHost As String = String.Empty
        Private mProxyPort As Integer = 0
        Private mProxyUserName As String = String.Empty
        Private mProxyPassword As String = String.Empty
        Private mProxyDomain As String = String.Empty
        Private mUserName As String = String.Empty
        Private mServerURL As String = String.Empty
        ''' <summary>
        ''' Starts at the enum's zero value, the same default HydrateObjectWithConnectionString
        ''' falls back to.
        ''' </summary>
        Private mProxyAuthorizationScheme As GarbeNix.Common.Wrappers.AuthorizationScheme = 0
        Private mPassword As String = String.Empty
        ''' <summary>
        ''' Same default of 60 that HydrateObjectWithConnectionString uses when the string has no
        ''' Timeout key.
        ''' </summary>
        Private mTimeout As Integer = 60
        ''' <summary>
        ''' Its setter raises no change flag, so changing it never forces a new connection.
        ''' </summary>
        Private mReuseConnectionAcrossAllTasks As Boolean = True

        Public Sub LoadFromXML(ByVal node As System.Xml.XmlElement, _
         ByVal infoEvents As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents) _
         Implements Microsoft.SqlServer.Dts.Runtime.IDTSComponentPersist.LoadFromXML

            Dim myName As String = Me.GetType().Name

            ' The element name must equal the runtime type name, which is exactly what SaveToXML
            ' writes.
            If node.Name <> myName Then
                Throw New Exception("Persisted element is not of type " & myName)
            End If
            'read old version    
            Dim connectionString As String = node.GetAttribute("ConnectionString", "")
            ' SaveToXML always writes the ConnectionString attribute, so XML it produced takes
            ' this branch whenever that string is non-empty; PropertyPersister.LoadFromXML runs
            ' only when the attribute is missing or empty.
            If Not String.IsNullOrEmpty(connectionString) Then
                ' This is an old package, so pull the connnection string and set thas as the ConnectionString.  This will
                '  cause the property to be loaded from the existing connection string.
                Me.ConnectionString = connectionString
            Else
                ' This is a newer package,
                Call PropertyPersister.LoadFromXML(Me, node, infoEvents)
            End If

            ' Runs after the settings load, so a Password or ProxyPassword child element overrides
            ' any value the connection string supplied; a missing element leaves the earlier
            ' value.
            For Each childNode As XmlNode In node.ChildNodes
                If childNode.Name = "Password" Then
                    mPassword = childNode.InnerText
                End If
                If childNode.Name = "ProxyPassword" Then
                    mProxyPassword = childNode.InnerText
                End If
            Next
        End Sub

        Public Sub SaveToXML(ByVal doc As System.Xml.XmlDocument, _
         ByVal infoEvents As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents) _
         Implements Microsoft.SqlServer.Dts.Runtime.IDTSComponentPersist.SaveToXML

            Dim myName As String = Me.GetType().Name
            ' Named after the runtime type so that LoadFromXML's name check matches on reload.
            Dim node As XmlElement = doc.CreateElement(String.Empty, myName, String.Empty)
            doc.AppendChild(node)
            Dim attr As XmlAttribute = doc.CreateAttribute("ConnectionString")
            ' Uses the ConnectionString getter, so the attribute reflects the current property
            ' values rather than the last assigned string.
            attr.Value = Me.ConnectionString
            node.Attributes.Append(attr)

            ' Empty passwords write no element, so on reload those fields keep whatever the
            ' connection string gave them.
            If Not String.IsNullOrEmpty(mPassword) Then
                node.AppendChild(ZENMEFEN.TaskFactory.SharedMethods.CreateSensitiveElement(doc, "Password", mPassword))
            End If
            If Not String.IsNullOrEmpty(mProxyPassword) Then
                node.AppendChild(ZENMEFEN.TaskFactory.SharedMethods.CreateSensitiveElement(doc, "ProxyPassword", mProxyPassword))
            End If

        End Sub

        ''' <summary>
        ''' The txn argument is ignored. A new connection is built when none exists or any setting
        ''' changed. For example, setting Timeout to 120 after a connection exists pushes 120 into
        ''' it and raises the flag. The next call then closes that connection and returns a fresh
        ''' one built with 120.
        ''' </summary>
        Public Overrides Function AcquireConnection(ByVal txn As Object) As Object

            If mConnection Is Nothing OrElse _propertyChanged Then
                _propertyChanged = False
                ' The old connection is closed before the reference is replaced.
                If mConnection IsNot Nothing Then
                    mConnection.Close()
                End If
                mConnection = New SalesForceConnection(ZENMEFEN.TaskFactory.SharedMethods.IsNet45Installed)
                With mConnection
                    .Password = mPassword
                    .Timeout = mTimeout
                    .UserName = mUserName
                    .ServerURL = mServerURL

                    ' Proxy fields are copied only when UseProxy is on; otherwise the new
                    ' connection keeps its own defaults for them.
                    If mUseProxy Then
                        mConnection.ProxyAuthorizationScheme = mProxyAuthorizationScheme
                        mConnection.UseProxy = True
                        mConnection.ProxyHost = mProxyHost
                        mConnection.ProxyPassword = mProxyPassword
                        mConnection.ProxyPort = mProxyPort
                        mConnection.ProxyUserName = mProxyUserName
                        mConnection.ProxyDomain = mProxyDomain
                    End If

                End With
            End If

            Return mConnection

        End Function

        ''' <summary>
        ''' Setting stores the raw string on the base, rehydrates the properties from it, then
        ''' closes and clears the cached connection so the next AcquireConnection builds a new one.
        ''' The setters called during hydration also push values into the old connection just before
        ''' it is closed.
        ''' </summary>
        Public Overrides Property ConnectionString() As String

            Set(ByVal value As String)
                MyBase.ConnectionString = value
                Me.HydrateObjectWithConnectionString(value)

                If mConnection Is Nothing Then
                Else
                    mConnection.Close()
                    mConnection = Nothing
                End If

            End Set

            Get
                ' Always re-serialised from the current properties, so later property changes show
                ' up here without the string being reassigned.
                Return PropertyPersister.PersistObjectToConnectionString(Me)

            End Get

        End Property

        ''' <summary>
        ''' A Nothing or empty string changes nothing. Timeout, Username, UseProxy, ProxyHost,
        ''' ServerURL and ProxyUserName are always overwritten, with defaults when a key is missing.
        ''' The remaining keys apply only when present and non-blank. For example, a string carrying
        ''' only Username and Timeout sets both, resets UseProxy to False and ProxyHost, ServerURL
        ''' and ProxyUserName to empty, and leaves ProxyPort, ProxyDomain and both passwords
        ''' unchanged.
        ''' </summary>
        Private Sub HydrateObjectWithConnectionString(ByVal value As String)

            If Not (String.IsNullOrEmpty(value)) Then
                Me.Timeout = Convert.ToInt32(PropertyPersister.GetValueFromConnectionString(Of Integer)(value, "Timeout", 60))
                Me.Username = PropertyPersister.GetValueFromConnectionString(value, "Username", "")
                Me.UseProxy = Convert.ToBoolean(PropertyPersister.GetValueFromConnectionString(Of Boolean)(value, "UseProxy", False))
                Me.ProxyHost = PropertyPersister.GetValueFromConnectionString(value, "ProxyHost", "")
                Me.ServerURL = PropertyPersister.GetValueFromConnectionString(value, "ServerURL", "")

                ' Convert.ToInt32 throws FormatException on non-numeric text; the ToBoolean
                ' conversion of ReuseConnectionAcrossAllTasks below behaves the same way.
                If PropertyPersister.GetValueFromConnectionString(value, "ProxyPort", "").Trim().Length > 0 Then
                    Me.ProxyPort = Convert.ToInt32(PropertyPersister.GetValueFromConnectionString(value, "ProxyPort", ""))
                End If

                Me.ProxyUserName = PropertyPersister.GetValueFromConnectionString(value, "ProxyUserName", "")

                If PropertyPersister.GetValueFromConnectionString(value, "ReuseConnectionAcrossAllTasks", "").Trim().Length > 0 Then
                    Me.ReuseConnectionAcrossAllTasks = Convert.ToBoolean(PropertyPersister.GetValueFromConnectionString(value, "ReuseConnectionAcrossAllTasks", ""))
                End If

                If PropertyPersister.GetValueFromConnectionString(value, "ProxyDomain", "").Trim().Length > 0 Then
                    Me.ProxyDomain = PropertyPersister.GetValueFromConnectionString(value, "ProxyDomain", "")
                End If

                ' Both passwords are written straight to their fields, bypassing the setters, so
                ' they neither reach the live connection nor raise the flag; the ConnectionString
                ' setter discards that connection anyway.
                If PropertyPersister.GetValueFromConnectionString(value, "Password", "").Trim().Length > 0 Then
                    Me.mPassword = PropertyPersister.GetValueFromConnectionString(value, "Password", "")
                End If

                If PropertyPersister.GetValueFromConnectionString(value, "ProxyPassword", "").Trim().Length > 0 Then
                    Me.mProxyPassword = PropertyPersister.GetValueFromConnectionString(value, "ProxyPassword", "")
                End If

                If PropertyPersister.GetValueFromConnectionString(value, "ProxyAuthorizationScheme", "").Trim().Length > 0 Then
                    ' The stored number is cast directly to the enum, with 0 as the fallback.
                    Me.ProxyAuthorizationScheme = CType(PropertyPersister.GetValueFromConnectionString(Of Integer)(value, "ProxyAuthorizationScheme", 0), GarbeNix.Common.Wrappers.AuthorizationScheme)
                End If

            End If

        End Sub

        ''' <summary>
        ''' Checks run in order, and the first failure fires a single error and returns Canceled
        ''' without running the later checks; a proxy host is demanded only when UseProxy is on, and
        ''' base validation runs only if all checks pass.
        ''' </summary>
        Public Overrides Function Validate(ByVal infoEvents As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents) As Microsoft.SqlServer.Dts.Runtime.DTSExecResult

            If mUserName.Length = 0 Then
                infoEvents.FireError(0, "SalesForceConnectionManager2", "A username has not been entered.", "", 0)
                Return DTSExecResult.Canceled
            End If

            If mPassword.Length = 0 Then
                infoEvents.FireError(0, "SalesForceConnectionManager2", "A password has not been entered.", "", 0)
                Return DTSExecResult.Canceled
            End If

            If mUseProxy Then
                If mProxyHost.Length = 0 Then
                    infoEvents.FireError(0, "SalesForceConnectionManager2", "A proxy host has not been entered.", "", 0)
                    Return DTSExecResult.Canceled
                End If
            End If

            Return MyBase.Validate(infoEvents)

        End Function

        ''' <summary>
        ''' Each setter below follows the same steps: store the field, copy the value into the live
        ''' connection if one exists, and raise _propertyChanged so AcquireConnection replaces that
        ''' connection on its next call.
        ''' </summary>
        <TaskProperty()> _
        Public Property ProxyAuthorizationScheme() As GarbeNix.Common.Wrappers.AuthorizationScheme
            Get
                Return mProxyAuthorizationScheme
            End Get
            Set(value As GarbeNix.Common.Wrappers.AuthorizationScheme)
                mProxyAuthorizationScheme = value
                If mConnection IsNot Nothing Then
                    mConnection.ProxyAuthorizationScheme = value
                End If
                _propertyChanged = True
            End Set
        End Property

        <TaskProperty()> _
        Public Property Username() As String
            Get
                Return mUserName
            End Get
            Set(ByVal value As String)
                mUserName = value
                If mConnection IsNot Nothing Then
                    mConnection.UserName = value
                End If
                _propertyChanged = True
            End Set
        End Property

        <TaskProperty()> _
        Public Property ServerURL() As String
            Get
                Return mServerURL
            End Get
            Set(ByVal value As String)
                mServerURL = value
                If mConnection IsNot Nothing Then
                    mConnection.ServerURL = value
                End If
                _propertyChanged = True
            End Set
        End Property

        ''' <summary>
        ''' Write-only and without TaskProperty; callers read the value back through GetPassword.
        ''' </summary>
        <System.ComponentModel.PasswordPropertyText(True)> _
        Public WriteOnly Property Password() As String
            Set(ByVal value As String)
                mPassword = value
                If mConnection IsNot Nothing Then
                    mConnection.Password = value
                End If
                _propertyChanged = True
            End Set
        End Property

        ''' <summary>
        ''' Returns the stored value as held, for the ISalesForceConnectionManager interface.
        ''' </summary>
        Public Function GetPassword() As String Implements ISalesForceConnectionManager.GetPassword
            Return mPassword
        End Function

        <TaskProperty()> _
        Public Property Timeout() As Integer
            Get
                Return mTimeout
            End Get
            Set(ByVal value As Integer)
                mTimeout = value
                If mConnection IsNot Nothing Then
                    mConnection.Timeout = value
                End If
                _propertyChanged = True
            End Set
        End Property

        <TaskProperty()> _
        Public Property UseProxy() As Boolean
            Get
                Return mUseProxy
            End Get
            Set(ByVal value As Boolean)
                mUseProxy = value
                If mConnection IsNot Nothing Then
                    mConnection.UseProxy = value
                End If
                _propertyChanged = True
            End Set
        End Property

        <TaskProperty()> _
        Public Property ProxyHost() As String
            Get
                Return mProxyHost
            End Get
            Set(ByVal value As String)
                ' The order of the two assignments has no effect, because nothing reads mProxyHost
                ' between them.
                If mConnection IsNot Nothing Then
                    mConnection.ProxyHost = value
                End If
                mProxyHost = value
                _propertyChanged = True
            End Set
        End Property

        <TaskProperty()> _
        Public Property ProxyUserName() As String
            Get
                Return mProxyUserName
            End Get
            Set(ByVal value As String)
                If mConnection IsNot Nothing Then
                    mConnection.ProxyUserName = value
                End If
                mProxyUserName = value
                _propertyChanged = True
            End Set
        End Property

        <TaskProperty()> _
        Public Property ProxyDomain() As String
            Get
                Return mProxyDomain
            End Get
            Set(value As String)
                mProxyDomain = value
                If mConnection IsNot Nothing Then
                    mConnection.ProxyDomain = value
                End If
                _propertyChanged = True
            End Set
        End Property

        ''' <summary>
        ''' Write-only like Password; GetProxyPassword exposes the stored value.
        ''' </summary>
        <System.ComponentModel.PasswordPropertyText(True)> _
        Public WriteOnly Property ProxyPassword() As String
            Set(ByVal value As String)
                mProxyPassword = value
                If mConnection IsNot Nothing Then
                    mConnection.ProxyPassword = value
                End If
                _propertyChanged = True
            End Set
        End Property

        Public Function GetProxyPassword() As String Implements ISalesForceConnectionManager.GetProxyPassword
            Return mProxyPassword
        End Function

        <TaskProperty()> _
        Public Property ProxyPort() As Integer
            Get
                Return mProxyPort
            End Get
            Set(ByVal value As Integer)
                mProxyPort = value
                If mConnection IsNot Nothing Then
                    mConnection.ProxyPort = value
                End If
                _propertyChanged = True
            End Set
        End Property

        ''' <summary>
        ''' The setter only stores the value; it neither touches the live connection nor raises
        ''' _propertyChanged, so the current connection survives a change.
        ''' </summary>
        <TaskProperty()> _
        Public Property ReuseConnectionAcrossAllTasks() As Boolean
            Get
                Return mReuseConnectionAcrossAllTasks
            End Get
            Set(ByVal value As Boolean)
                mReuseConnectionAcrossAllTasks = value

            End Set
        End Property

    End Class
End Namespace
