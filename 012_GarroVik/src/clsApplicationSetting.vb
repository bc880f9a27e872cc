' Maps one application setting row to the ApplicationSettings table through descriptor attributes
' and serializes it to XML. The integer columns ApplicationIDs and A_Key each have a mirrored enum
' property, and each setter updates its partner, so the stored integer and the enum view always
' agree. ApplicationIDsEn is treated as a flag set that addApplication extends and
' isApplicationSet tests.
Option Explicit On
Option Strict On

Imports System.Xml.Serialization
Imports Garrovik.ObjectData
Imports Garrovik.SQLDBXMLStore

<Serializable()>
<clsClassDescriptorAttribut(enTableNames.ApplicationSettings)> _
Public Class clsApplicationSetting
    Implements SQLDBXMLStore.ISerializationInterface

    ''' <summary>
    ''' Shared field whose only role is to carry the foreign-key descriptor tying FK_C_CustomerID to
    ''' the Customer table's ID column.
    ''' </summary>
    <CLSFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_C_CustomerID", enTableNames.Customer, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")>
    Private Shared oFKCustomer As Object

    Private intID As Integer
    <clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.ApplicationSettings, True)>
    Public Property ID() As Integer
        Get
            Return intID
        End Get
        Set(value As Integer)
            intID = value
        End Set
    End Property

    Private intFKCustomerID As Integer
    <clsFieldDescriptor("FK_C_CustomerID", GetType(Integer), -1, False, enTableNames.ApplicationSettings, True)>
    Public Property FK_CustomerID() As Integer
        Get
            Return intFKCustomerID
        End Get
        Set(value As Integer)
            intFKCustomerID = value
        End Set
    End Property

    Private intApplicationIDs As Integer
    <clsFieldDescriptor("ApplicationIDs", GetType(Integer), -1, False, enTableNames.ApplicationSettings, True)>
    Public Property ApplicationIDs() As Integer
        Get
            Return Me.intApplicationIDs
        End Get
        Set(value As Integer)
            intApplicationIDs = value
            ' Syncing stops after one hop: setting 5 stores 5, pushes 5 into ApplicationIDsEn,
            ' whose setter then sees ApplicationIDs already equal to 5 and does not call back.
            If CInt(Me.ApplicationIDsEn) <> value Then
                Me.ApplicationIDsEn = CType(value, GUICommunication.enApplication)
            End If
        End Set
    End Property

    Private oApplicationIDs As GUICommunication.enApplication = GUICommunication.enApplication.NOT_DEFINED
    Public Property ApplicationIDsEn() As GUICommunication.enApplication
        Get
            Return Me.oApplicationIDs
        End Get
        Set(value As GUICommunication.enApplication)
            Me.oApplicationIDs = value
            ' The enum is compared with its underlying integer value, so assigning an enum equal
            ' to the stored integer does not trigger a second round of syncing.
            If Me.ApplicationIDs <> value Then
                Me.ApplicationIDs = value
            End If
        End Set
    End Property

    Public Sub addApplication(oApplication As GUICommunication.enApplication)
        ' ORs the flag in, so repeated calls with the same application leave the value unchanged,
        ' and the Integer column follows through the synced setter.
        ApplicationIDsEn = ApplicationIDsEn Or oApplication
    End Sub
    Public Function isApplicationSet(oApplication As GUICommunication.enApplication) As Boolean
        ' True only if every bit of the argument is set, so passing a combination of applications
        ' requires all of them.
        Return (ApplicationIDsEn And oApplication) = oApplication
    End Function

    Private intKey As Integer
    <clsFieldDescriptor("A_Key", GetType(Integer), -1, False, enTableNames.ApplicationSettings, False)>
    Public Property Key() As Integer
        Get
            Return intKey
        End Get
        Set(value As Integer)
            intKey = value
            ' Same mirroring as ApplicationIDs: the enum is updated only when it differs, which
            ' ends the mutual setter calls.
            If CInt(Me.ApplicationElementKeyEn) <> value Then
                Me.ApplicationElementKeyEn = CType(value, GUICommunication.enApplicationElement)
            End If
        End Set
    End Property
    Private oApplicationElementKey As GUICommunication.enApplicationElement = GUICommunication.enApplicationElement.UNKNOWN
    Public Property ApplicationElementKeyEn() As GUICommunication.enApplicationElement
        Get
            Return Me.oApplicationElementKey
        End Get
        Set(Value As GUICommunication.enApplicationElement)
            Me.oApplicationElementKey = Value
            If Me.Key <> value Then
                Me.Key = value
            End If
        End Set
    End Property

    Private strValue As String
    <clsFieldDescriptor("A_Value", GetType(String), "", False, enTableNames.ApplicationSettings, False)>
    Public Property Value() As String
        Get
            Return strValue
        End Get
        Set(value As String)
            strValue = value
        End Set
    End Property

    Public Function toXML() As String Implements SQLDBXMLStore.ISerializationInterface.toXML

        Dim str As String
        str = SQLDBXMLStore.clsXmlHelper.getXmlStringFromObject(Of clsApplicationSetting)(Me, Nothing, Nothing, , False)
        Return str
    End Function


    Public Overrides Function ToString() As String
        ' Produces, for example, "ApplicationSetting: X for 12: Y= on", where X and Y are the enum
        ' names of the applications and the element key.
        Return String.Format("ApplicationSetting: {0} for {1}: {2}= {3}", ApplicationIDsEn.ToString, FK_CustomerID, ApplicationElementKeyEn.ToString, Value)
    End Function
End Class
