Imports ZENMEFEN.TaskFactory.SalesForce.Service

Namespace SalesForceDestination.UI

    ''' <summary>
    ''' Holds one assignment rule: its name, active flag, the object type it applies to and an
    ''' optional id; TryParse builds one from a query record's XML elements.
    ''' </summary>
    Public Class AssignmentRule

#Region "Constants"

        Private Const colName As String = "Name"
        Private Const colActive As String = "Active"
        Private Const colSobjectType As String = "SobjectType"
        ''' <summary>
        ''' IsStandard compares the lowercased name against this value, so "Standard" and "STANDARD"
        ''' both match.
        ''' </summary>
        Private Const standardRuleName As String = "standard"

#End Region

#Region "Data"

        Private _name As String
        Private _active As Boolean
        Private _sobjectype As String
        ''' <summary>
        ''' Only the four-argument constructor sets the id; rules built by TryParse keep it Nothing.
        ''' </summary>
        Private _id As String

#End Region

#Region "Constructor"

        Public Sub New(ByVal name As String, ByVal active As Boolean, ByVal sobjectType As String)
            Me.Name = name
            Me.Active = active
            Me.SobjectType = sobjectType
        End Sub

        Public Sub New(ByVal name As String, ByVal active As Boolean, ByVal sobjectType As String, ByVal id As String)
            Me.Name = name
            Me.Active = active
            Me.SobjectType = sobjectType
            Me.Id = id
        End Sub

#End Region

#Region "Properties"

        Public Property Name() As String
            Get
                Return Me._name
            End Get
            Set(ByVal value As String)
                Me._name = value
            End Set
        End Property

        Public Property Active() As Boolean
            Get
                Return Me._active
            End Get
            Set(ByVal value As Boolean)
                Me._active = value
            End Set
        End Property

        Public Property SobjectType() As String
            Get
                Return Me._sobjectype
            End Get
            Set(ByVal value As String)
                Me._sobjectype = value
            End Set
        End Property

        Public Property Id() As String
            Get
                Return Me._id
            End Get
            Set(ByVal value As String)
                Me._id = value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' The rule displays as its name wherever it is turned into text.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Me.Name
        End Function

        ''' <summary>
        ''' Matching ignores case and trims only the argument: stored "Lead" with " lead " gives
        ''' True, and a Nothing argument gives False.
        ''' </summary>
        Public Function AppliesTo(ByVal sobjectType As String) As Boolean
            If Not sobjectType Is Nothing Then
                Return Me.SobjectType.ToLower = sobjectType.Trim.ToLower()
            Else
                Return False
            End If
        End Function

        Public Function IsStandard() As Boolean
            Return Me.Name.ToLower = standardRuleName
        End Function

        ''' <summary>
        ''' On any failure it returns False and leaves assignmentRule unchanged, so callers should
        ''' read it only after True.
        ''' </summary>
        Public Shared Function TryParse(ByVal record As sObject, ByRef assignmentRule As AssignmentRule) As Boolean
            If record Is Nothing Then
                Return False
            End If

            ' The record's fields arrive as XML elements; a record with none is rejected.
            Dim xElements = record.Any.ToList
            If xElements Is Nothing OrElse xElements.Count < 1 Then
                Return False
            End If

            ' Element names are matched case-sensitively, and if a field repeats only its first
            ' element is used.
            Dim nameElement = xElements.FirstOrDefault(Function(x) x.LocalName = colName)
            Dim activeElement = xElements.FirstOrDefault(Function(x) x.LocalName = colActive)
            Dim sobjectElement = xElements.FirstOrDefault(Function(x) x.LocalName = colSobjectType)

            If nameElement Is Nothing OrElse activeElement Is Nothing OrElse sobjectElement Is Nothing Then
                Return False
            End If

            Dim active As Boolean = False
            ' Boolean.TryParse accepts "true" or "false" in any case, so a value like "1" rejects
            ' the record.
            If Boolean.TryParse(activeElement.InnerText, active) = False Then
                Return False
            End If

            ' A whitespace-only name or type is rejected, but the text stored below keeps its
            ' surrounding spaces.
            If String.IsNullOrEmpty(nameElement.InnerText.Trim()) OrElse String.IsNullOrEmpty(sobjectElement.InnerText.Trim()) Then
                Return False
            End If

            ' The raw InnerText is stored; AppliesTo later lowercases the type for comparison.
            assignmentRule = New AssignmentRule(nameElement.InnerText, active, sobjectElement.InnerText)
            Return True
        End Function
    End Class
End Namespace
