' Holds one key/name/value row of the SoftwareSettings table, mapped through field descriptor
' attributes. The integer key is also exposed as the GUICommunication.enSWSettingKey enum through
' the read-only KeyEn. Unlike the other classes here, it is neither marked Serializable nor given
' a toXML method.
#Region "Imports"

Imports Garrovik.SQLDBXMLStore

#End Region ' Imports

Namespace ObjectData
<clsClassDescriptorAttribut(enTableNames.SoftwareSettings)> _
Public Class clsSoftwareSettings

#Region "Constructor"
    Public Sub New()

    End Sub
#End Region ' constructor

#Region "Fields"
    Private iID As Integer

    ''' <summary>
    ''' Stored as a plain integer so it maps straight onto the S_Key column; KeyEn gives the typed
    ''' view.
    ''' </summary>
    Private iKey As Integer


    Private sName As String

    Private sValue As String

#End Region ' Fields

#Region "Properties"
    <clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.SoftwareSettings, True)> _
    Property ID As Integer
        Get
            Return iID
        End Get
        Set(ByVal value As Integer)
            iID = value
        End Set
    End Property

    <clsFieldDescriptor("S_Key", GetType(Integer), -1, False, enTableNames.SoftwareSettings, False)> _
    Property Key As Integer
        Get
            Return iKey
        End Get
        Set(ByVal value As Integer)
            iKey = value
        End Set
    End Property

    ''' <summary>
    ''' The cast does not check the value, so a stored key with no matching enum member still
    ''' converts, keeping its number, and -1 comes back when no key was set.
    ''' </summary>
    Public ReadOnly Property KeyEn As GUICommunication.enSWSettingKey
        Get
            Return CType(Key, GUICommunication.enSWSettingKey)
        End Get
    End Property


    <clsFieldDescriptor("S_Name", GetType(String), "", False, enTableNames.SoftwareSettings, False)> _
    Property Name As String
        Get
            Return sName
        End Get
        Set(ByVal value As String)
            sName = value
        End Set
    End Property

    ''' <summary>
    ''' Always a string, whatever kind of setting it holds; callers convert it themselves.
    ''' </summary>
    <clsFieldDescriptor("S_Value", GetType(String), "", False, enTableNames.SoftwareSettings, False)> _
    Property Value As String
        Get
            Return sValue
        End Get
        Set(ByVal value As String)
            sValue = value
        End Set
    End Property
#End Region

End Class
End Namespace
