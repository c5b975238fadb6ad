' Declares five enumerations that are serialized as XML types under the partner SOAP namespace.
' None of them sets explicit values, so each member is numbered by its position from zero.
' XmlSerializer writes and reads enum members by their names, so those names are what appears in
' the XML and must match it exactly.
Imports ZENMEFEN.TaskFactory.SalesForce.Service

Namespace SalesForce.Service

    ''' <summary>
    ''' Members run from Highest as 0 to Lowest as 4, so a smaller number means a higher priority;
    ''' inserting a member shifts every number after it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"), System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(Namespace:="urn:partner.soap.sforce.com")> _
    Public Enum EmailPriority

        '''<remarks/>
        Highest

        '''<remarks/>
        High

        '''<remarks/>
        Normal

        '''<remarks/>
        Low

        '''<remarks/>
        Lowest
    End Enum

    ''' <summary>
    ''' Unlike its neighbours this enum carries no remarks, but it is serialized the same way.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"), System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(Namespace:="urn:partner.soap.sforce.com")> _
    Public Enum Article

        ''' <summary>
        ''' None is 0 and so is the value an Article field holds before anything is assigned.
        ''' </summary>
        None

        Indefinite

        Definite

    End Enum

    ''' <summary>
    ''' XmlSerializer cannot write a number that matches none of these three names and fails instead
    ''' of writing it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"), System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(Namespace:="urn:partner.soap.sforce.com")> _
    Public Enum AppMenuType

        '''<remarks/>
        AppSwitcher

        '''<remarks/>
        Salesforce1

        '''<remarks/>
        NetworkTabs
    End Enum

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"), System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(Namespace:="urn:partner.soap.sforce.com")> _
    Public Enum CaseType

        '''<remarks/>
        Nominative

        '''<remarks/>
        Accusative

        '''<remarks/>
        Genitive

        '''<remarks/>
        Dative

        '''<remarks/>
        Inessive

        '''<remarks/>
        Elative

        '''<remarks/>
        Illative

        '''<remarks/>
        Adessive

        '''<remarks/>
        Ablative

        '''<remarks/>
        Allative

        '''<remarks/>
        Essive

        '''<remarks/>
        Translative

        '''<remarks/>
        Partitive

        '''<remarks/>
        Objective

        '''<remarks/>
        Subjective

        '''<remarks/>
        Instrumental

        '''<remarks/>
        Prepositional

        '''<remarks/>
        Locative

        '''<remarks/>
        Vocative

        '''<remarks/>
        Sublative

        '''<remarks/>
        Superessive

        '''<remarks/>
        Delative

        '''<remarks/>
        Causalfinal

        '''<remarks/>
        Essiveformal

        '''<remarks/>
        Termanative

        '''<remarks/>
        Distributive

        '''<remarks/>
        Ergative

        '''<remarks/>
        Adverbial

        '''<remarks/>
        Abessive

        '''<remarks/>
        Comitative
    End Enum

    ''' <summary>
    ''' A name in incoming XML that is not one of these three fails to deserialize rather than
    ''' falling back to None.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"), System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(Namespace:="urn:partner.soap.sforce.com")> _
    Public Enum DebugLevel
        ''' <summary>
        ''' None is 0, DebugOnly is 1 and Db is 2.
        ''' </summary>
        None
        DebugOnly
        Db
    End Enum

End Namespace
