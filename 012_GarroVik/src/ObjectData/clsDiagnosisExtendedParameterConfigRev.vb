' Holds the config revision and build number of a Logicdrive as one record belonging to a
' diagnosis data entry, in the form the SQLDBXMLStore helper stores and turns into XML. The
' clsFieldDescriptor attributes on the properties name the stored fields and their defaults. The
' shared field's attribute carries the foreign-key description linking FK_D_DiagnosisDataID to the
' ID of DiagnosisData. The properties only read and write their private fields, and toXML hands
' the whole object to the helper.
Imports Garrovik.Communication
Imports Garrovik.Communication.enCBIDData
Imports Garrovik.CBCommunicationDataElement
Imports Garrovik.SQLDBXMLStore
Imports System.Reflection
Imports Garrovik.Tools
Imports Garrovik.Tools.Utilities

'*********************************************************************************************************************
Namespace ObjectData

  <Serializable()>
  <clsClassDescriptorAttribut(enTableNames.DiagnosisExtendedParameterConfigRev)>
  Public Class clsDiagnosisExtendedParameterConfigRev
    Implements ISerializationInterface

    ''' <summary>
    ''' Its attribute carries the foreign-key description: FK_D_DiagnosisDataID refers to the ID
    ''' field of the DiagnosisData entry.
    ''' </summary>
    <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY,
    "FK_D_DiagnosisDataID", enTableNames.DiagnosisData, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")>
    Private Shared oDiagnosisDataFileID As Object

#Region "Members"
    ''' <summary>
    ''' The -1 starting values of ID and the foreign key match the defaults their field descriptors
    ''' declare; ConfigRevision and BuildNr likewise start at their descriptor defaults, "" and 0.
    ''' </summary>
    Private intID As Integer = -1
    Private intFK_D_DiagnosisDataID As Integer = -1
    Private strConfigRevision As String = ""
    Private iBuildNr As Integer = 0
#End Region 'Members

#Region "Properties"
    <clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.DiagnosisExtendedParameterConfigRev, True)>
    Public Property ID As Integer
      Get
        Return intID
      End Get
      Set(ByVal value As Integer)
        intID = value
      End Set
    End Property

    <clsFieldDescriptor("FK_D_DiagnosisDataID", GetType(Integer), -1, True, enTableNames.DiagnosisExtendedParameterConfigRev, True)>
    Public Property FK_DiagnosisDataID As Integer
      Get
        Return intFK_D_DiagnosisDataID
      End Get
      Set(ByVal value As Integer)
        intFK_D_DiagnosisDataID = value
      End Set
    End Property

    ''' <summary>
    ''' Config revision for Logicdrives. Gives information:
    ''' Major.minor.maintenace  major: Changes in parameternames; minor: software changes; maintenance: parameterconfigs.xml changes
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <clsFieldDescriptor("ConfigRevision", GetType(String), "", False, enTableNames.DiagnosisExtendedParameterConfigRev)>
    Public Property ConfigRevision As String
      Get
        Return strConfigRevision
      End Get
      Set(value As String)
        strConfigRevision = value
      End Set
    End Property

    ''' <summary>
    ''' BuildNr for Logicdrives. Gives information:
    ''' firmware version
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <clsFieldDescriptor("BuildNr", GetType(Integer), 0, False, enTableNames.DiagnosisExtendedParameterConfigRev)>
    Public Property BuildNr As Integer
      Get
        Return iBuildNr
      End Get
      Set(value As Integer)
        iBuildNr = value
      End Set
    End Property

#End Region 'Properties

#Region "Functions"
    Public Function toXML() As String Implements ISerializationInterface.toXML
      ' The generic form of the helper call is typed to this class, and the three Nothing
      ' arguments are the slots where the parameter definition passes its child lists.
      Return clsXmlHelper.getXmlStringFromObject(Of clsDiagnosisExtendedParameterConfigRev)(Me, Nothing, Nothing, Nothing, False, True)
    End Function
#End Region 'Functions

  End Class
End Namespace
