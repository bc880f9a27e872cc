' Describes one persisted test set, mapped by attributes to the TestSetCollection table. It has
' foreign keys to a customer, a control box and a firmware, plus a name, a description, a tooltip,
' a build number, branding and a custom station ID. Three shared fields exist only to carry the
' foreign key descriptors for the Firmware, ControlBox and Customer tables. Setting ID to -1 also
' sets ChangeLog to NewEntry. Most properties carry a clone-element attribute, and Name's
' attribute takes an extra argument.
Option Explicit On
Imports Garrovik.Tools.Utilities
Imports Garrovik.SQLDBXMLStore

Namespace ObjectData
    <Serializable()> _
    <clsClassDescriptorAttribut(enTableNames.TestSetCollection)> _
    Partial Public Class clsTestSetCollection : Inherits clsParameterSetCollection

        ''' <summary>
        ''' The attribute declares the FK_FirmwareID column as a foreign key to the ID column of the
        ''' Firmware table.
        ''' </summary>
        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_FirmwareID", enTableNames.Firmware, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> _
        Private Shared oFK_FP_Firmware As Object

        ''' <summary>
        ''' The attribute declares the FK_ControlBoxID column as a foreign key to the ID column of
        ''' the ControlBox table.
        ''' </summary>
        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_ControlBoxID", enTableNames.ControlBox, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> _
        Private Shared oFKControlbox As Object

        ''' <summary>
        ''' The attribute declares the FK_CustomerID column as a foreign key to the ID column of the
        ''' Customer table.
        ''' </summary>
        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_CustomerID", enTableNames.Customer, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> _
        Private Shared oFKCustomer As Object

#Region "Properties"

        ''''<summary>The ID of the test setup</summary>
        <clsFieldDescriptor("ID", GetType(Int32), -1, True, enTableNames.TestSetCollection, True)> _
        Public Property ID() As Integer
            Get
                Return intID
            End Get
            Set(ByVal value As Integer)
                intID = value
                ' Only -1 changes the change log; assigning any other ID leaves ChangeLog as it
                ' was.
                If value = -1 Then
                    ' Setting ID to -1 marks the record as a new entry.
                    ChangeLog = IChangeLogInterface.enChangeLog.NewEntry
                End If
            End Set
        End Property

        '''<summary>FK to the Customer object. Defines the selected customer for this TestSet</summary>
        <clsFieldDescriptor("FK_CustomerID", GetType(Int32), -1, False, enTableNames.TestSetCollection, True)> _
        <clsFieldDescriptorCloneElement(True)> _
        Public Property FK_CustomerID As Integer
            Get
                ' The column descriptor gives -1 as the default for this customer key.
                Return intFKCustomerID
            End Get
            Set(value As Integer)
                intFKCustomerID = value
            End Set
        End Property

        '''<summary>FK to the controlbox object. Defines the selected controlbox for this TestSet</summary>
        <clsFieldDescriptor("FK_ControlBoxID", GetType(Int32), -1, False, enTableNames.TestSetCollection, True)> _
        <clsFieldDescriptorCloneElement(True)> _
        Public Property FK_ControlBoxID As Integer
            Get
                ' The column descriptor gives -1 as the default for this control box key.
                Return intFK_ControlboxID
            End Get
            Set(value As Integer)
                intFK_ControlboxID = value
            End Set
        End Property

        ''' <summary>
        ''' The FK_FirmwareID column links this test set to a Firmware row; its descriptor default
        ''' is -1, and the property takes part in cloning.
        ''' </summary>
        <clsFieldDescriptor("FK_FirmwareID", GetType(Int32), -1, False, enTableNames.TestSetCollection, True)> _
        <clsFieldDescriptorCloneElement(True)>
        Public Property FK_FirmwareID As Integer
            Get
                Return intFK_FirmwareID
            End Get
            Set(value As Integer)
                intFK_FirmwareID = value
            End Set
        End Property
        ''''<summary>The description of the test setup</summary>
        <clsFieldDescriptor("S_Description", GetType(String), "", False, enTableNames.TestSetCollection, False), _
            clsFieldDescriptorUserFriendly("Description", 2, GetType(String), ""), _
            clsFieldDescriptorCloneElement(True)> _
        Public Property Description() As String
            Get
                ' Its user-friendly descriptor labels this "Description" with order 2, after Name
                ' at 1 and before ToolTip at 3.
                Return strDescription
            End Get
            Set(ByVal value As String)
                strDescription = value
            End Set
        End Property

        ''''<summary>The name of the test setup</summary>
        <clsFieldDescriptor("S_Name", GetType(String), "", False, enTableNames.TestSetCollection, False), _
         clsFieldDescriptorUserFriendly("Name", 1, GetType(String), ""), _
         clsFieldDescriptorCloneElement(True, True)> _
        Public Property Name() As String
            Get
                Return strName
            End Get
            Set(ByVal value As String)
                strName = value
            End Set
        End Property

        ''' <summary>
        ''' The tooltip text is stored in S_ToolTip and shown under the user-friendly label
        ''' "ToolTip" with order 3.
        ''' </summary>
        <clsFieldDescriptor("S_ToolTip", GetType(String), "", False, enTableNames.TestSetCollection, False), _
         clsFieldDescriptorUserFriendly("ToolTip", 3, GetType(String), ""), _
           clsFieldDescriptorCloneElement(True)> _
        Public Property ToolTip() As String
            Get
                Return strToolTip
            End Get
            Set(ByVal value As String)
                strToolTip = value
            End Set
        End Property

        ''' <summary>
        ''' The BuildNr column has descriptor default -1 and takes part in cloning.
        ''' </summary>
        <clsFieldDescriptor("BuildNr", GetType(Int32), -1, False, enTableNames.TestSetCollection, False), _
           clsFieldDescriptorCloneElement(True)> _
        Public Property BuildNr As Integer
            Get
                Return intBuildNr
            End Get
            Set(value As Integer)
                intBuildNr = value
            End Set
        End Property

        ''' <summary>
        ''' The Branding column has descriptor default -1 and takes part in cloning.
        ''' </summary>
        <clsFieldDescriptor("Branding", GetType(Int32), -1, False, enTableNames.TestSetCollection, False), _
        clsFieldDescriptorCloneElement(True)> _
        Public Property Branding As Integer
            Get
                Return intBranding
            End Get
            Set(value As Integer)
                intBranding = value
            End Set
        End Property

        ''' <summary>
        ''' The CustomStationID column is backed by the field strDisplayedControlboxName.
        ''' </summary>
        <clsFieldDescriptor("CustomStationID", GetType(String), "", False, enTableNames.TestSetCollection, False), _
         clsFieldDescriptorCloneElement(True)> _
        Public Property CustomStationID As String
            Get
                Return strDisplayedControlboxName
            End Get
            Set(ByVal value As String)
                ' Assigning Nothing stores an empty string instead, so the column is given ""
                ' rather than Nothing after such an assignment.
                If value Is Nothing Then
                    strDisplayedControlboxName = ""
                Else
                    strDisplayedControlboxName = value
                End If
            End Set
        End Property
#End Region

        Public Overrides Function ToString() As String
            ' Shows only the key; for example, ID 7 gives "TestSetCollection: 7 " with a trailing
            ' space.
            Return String.Format("TestSetCollection: {0} ", intID)
        End Function
    End Class

End Namespace
