' Defines one class per XCP controlbox model, each a thin subclass of UnknownXCPControlbox that
' supplies only its own identity. Every class keeps its text identifiers and its EnumDevice value
' in shared fields, and its constructor hands the port wrapper, that enum value and the main
' identifier straight to the base constructor, where the communication behaviour lives. Extra
' identifier strings (alternative, eco, numbered, OV, sga and KB variants) sit beside the main
' one, but no constructor here passes them to the base. Only SimplicityFrame and LIBERTY change
' base behaviour, and they do so by overriding the two reconnect-after-firmware-flash timeout
' properties.
Namespace GarroVik.Communication


    ' All controlbox types which subclass from XCP need to be listed here
    ' so that their versions only get assigned if the matching controlboxtype
    ' is connected

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    Public Class BasicS
        Inherits UnknownXCPControlbox
        ''' <summary>
        ''' Main identifier passed to the base on construction. It is Friend Shared but not
        ''' ReadOnly, so any code in the assembly can reassign it, and every instance constructed
        ''' after that gets the new text.
        ''' </summary>
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "BasicS"
        ''' <summary>
        ''' Paired with the identifier above: the constructor sends both, so the base receives the
        ''' text name and the numeric device type together.
        ''' </summary>
        Friend Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.BasicS

        ''' <summary>
        ''' Only forwards its arguments. The port wrapper goes on unchanged, and this class sets no
        ''' port options of its own.
        ''' </summary>
        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        End Sub
    End Class

#Region " CBCs"

    ''' --------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Class for Keyboard CBCs
    ''' </summary>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------------------------------------------
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    Public Class CBCKB
        Inherits UnknownXCPControlbox
        ''' <summary>
        ''' The constructor passes this field, not the alternative one below.
        ''' </summary>
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "CBC-KB"
        ''' <summary>
        ''' Holds the same text as C_CONTROLBOX_IDENTIFIER, so comparing against either field gives
        ''' the same result.
        ''' </summary>
        Friend Shared C_CONTROLBOX_ALTERNATIVE_IDENTIFIER As String = "CBC-KB"

        ''' <summary>
        ''' The eco strings follow the pattern main + "-e" and main + "-e+". For example, "CBC-KB"
        ''' becomes "CBC-KB-e". The constructor never passes them, so an instance is always built
        ''' with the main identifier.
        ''' </summary>
        Friend Shared C_CONTROLBOX_ECO_IDENTIFIER As String = "CBC-KB-e"
        Friend Shared C_CONTROLBOX_ECO_PLUS_IDENTIFIER As String = "CBC-KB-e+"
        ' Integer Value from Enum EnumDevice - Do not change - Values may be stored in logs
        Friend Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.CBCKB

        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            ' Uses the shared fields. VB runs the shared initializers before the first instance
            ' constructor, so they already hold their declared values here.
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)

        End Sub

    End Class

    ''' --------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Class for a customer specific CBC Controlbox
    ''' </summary>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------------------------------------------
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    Public Class CBCLAZBOY
        Inherits UnknownXCPControlbox
        ' Integer Value from Enum EnumDevice - Do not change - Values may be stored in logs
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "Flex-LAZ"
        ''' <summary>
        ''' Unlike CBCKB, the alternative text differs entirely from the main identifier, so the two
        ''' fields are not interchangeable.
        ''' </summary>
        Friend Shared C_CONTROLBOX_ALTERNATIVE_IDENTIFIER As String = "CBC-ELRERIX"

        ''' <summary>
        ''' This value is the one that must stay fixed. The existing note above the identifier
        ''' refers to it.
        ''' </summary>
        Friend Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.CBCLAZBOY

        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)

            ' Only the main identifier "Flex-LAZ" reaches the base. The alternative string stays a
            ' separate shared field.
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)

        End Sub

    End Class

#End Region

#Region " LAL Learning Display controls"


#End Region

#Region " Shields"


#End Region

#Region " FLEX controls"

#End Region

#Region " Compact controls"

    ''' --------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Class for the Compact Basic control
    ''' </summary>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------------------------------------------
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    Public Class CompactBasic
        Inherits UnknownXCPControlbox
        ''' <summary>
        ''' In the Compact family, the trailing number distinguishes the models: "-2" here and "-3"
        ''' in CompactComfort, each with its own enum value.
        ''' </summary>
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "COMPACT-2"
        ''' <summary>
        ''' The eco forms insert "-e" or "-e+" before the model number. For example, "COMPACT-2"
        ''' becomes "COMPACT-e-2", not "COMPACT-2-e".
        ''' </summary>
        Friend Shared C_CONTROLBOX_ECO_IDENTIFIER As String = "COMPACT-e-2"
        Friend Shared C_CONTROLBOX_ECO_PLUS_IDENTIFIER As String = "COMPACT-e+-2"

        ' Integer Value from Enum EnumDevice - Do not change - Values may be stored in logs
        Friend Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.COMPACT_2

        ''' <summary>
        ''' Always constructed with "COMPACT-2" and COMPACT_2, whichever of the three strings is
        ''' relevant to the caller.
        ''' </summary>
        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        End Sub

    End Class

    ''' --------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Class for the Compact Comfort Controlbox 
    ''' </summary>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------------------------------------------
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    Public Class CompactComfort
        Inherits UnknownXCPControlbox
        ''' <summary>
        ''' Same layout as CompactBasic with the number "-3". Keep the two classes parallel when
        ''' adding variants.
        ''' </summary>
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "COMPACT-3"
        Friend Shared C_CONTROLBOX_ECO_IDENTIFIER As String = "COMPACT-e-3"
        Friend Shared C_CONTROLBOX_ECO_PLUS_IDENTIFIER As String = "COMPACT-e+-3"

        ' Integer Value from Enum EnumDevice - Do not change - Values may be stored in logs
        Friend Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.COMPACT_3
        ''' <summary>
        ''' Passes COMPACT_3, which keeps log entries for this model apart from CompactBasic.
        ''' </summary>
        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        End Sub

    End Class

#End Region

#Region " Topstack & Mercury & Primus"

    ''' --------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Class for the FLEX Comfort Controlbox
    ''' </summary>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------------------------------------------
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    Public Class FlexComfort
        Inherits UnknownXCPControlbox
        ''' <summary>
        ''' The main, TP and Mercury fields all hold "FlexC". Changing one does not change the
        ''' others, because each is a separate shared string.
        ''' </summary>
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "FlexC"
        Friend Shared C_CONTROLBOX_TP_IDENTIFIER As String = "FlexC"
        Friend Shared C_CONTROLBOX_MERCURY_IDENTIFIER As String = "FlexC"
        ''' <summary>
        ''' The spelled-out form contains a space, so an exact string comparison must use the same
        ''' spacing and case.
        ''' </summary>
        Friend Shared C_CONTROLBOX_ALTERNATIVE_IDENTIFIER As String = "FLEX Comfort"

        ' Integer Value from Enum EnumDevice - Do not change - Values may be stored in logs
        Friend Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.FLEXComfort

        ''' <summary>
        ''' Built with "FlexC" and FLEXComfort. The TP, Mercury and alternative strings are not
        ''' passed on.
        ''' </summary>
        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        End Sub
    End Class

    ''' --------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Class for the FLEX Basic Controlbox
    ''' </summary>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------------------------------------------
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    Public Class FlexBasic
        Inherits UnknownXCPControlbox

        ''' <summary>
        ''' Must stay declared above C_CONTROLBOX_DISPLAYNAME. VB initialises shared fields in
        ''' textual order, so moving it below would leave the display name Nothing.
        ''' </summary>
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "FlexB"
        ''' <summary>
        ''' Copies the identifier's value once, during type initialisation. Later assignments to
        ''' C_CONTROLBOX_IDENTIFIER do not update this field.
        ''' </summary>
        Friend Shared C_CONTROLBOX_DISPLAYNAME As String = C_CONTROLBOX_IDENTIFIER
        ' Integer Value from Enum EnumDevice - Do not change - Values may be stored in logs
        Friend Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.FLEXBasic

        ''' <summary>
        ''' Passes only the identifier. The display name is not handed to the base.
        ''' </summary>
        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        End Sub
    End Class

    ''' <summary>
    ''' Has a single identifier with no alternative, eco or numbered variants, so construction is
    ''' the whole of the class.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    Public Class CBCRenlatix
        Inherits UnknownXCPControlbox
        ' Integer Value from Enum EnumDevice - Do not change - Values may be stored in logs
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "CBC-RENLATIX"
        ''' <summary>
        ''' Set directly from EnumDevice.CBCRenlatix. The integer behind it is the value that ends
        ''' up in logs.
        ''' </summary>
        Friend Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.CBCRenlatix
        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)

            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)

        End Sub

    End Class



#End Region

#Region " SMART"

    ''' <summary>
    ''' The SMARTneo classes share one layout: a main identifier, numbered "-1"/"-2" forms and, in
    ''' some classes, OV or sga forms. Only the main one reaches the base.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    Public Class SMARTneo
        Inherits UnknownXCPControlbox
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "SMARTneo"

        ''' <summary>
        ''' The numbered forms append "-1" or "-2" to the main identifier. For example, "SMARTneo"
        ''' becomes "SMARTneo-1".
        ''' </summary>
        Friend Shared C_CONTROLBOX_1_IDENTIFIER As String = "SMARTneo-1"
        Friend Shared C_CONTROLBOX_2_IDENTIFIER As String = "SMARTneo-2"
        Friend Shared C_CONTROLBOX_OV1_IDENTIFIER As String = "CBC-OV-1"
        Friend Shared C_CONTROLBOX_OV2_IDENTIFIER As String = "CBC-OV-2"
        ''' <summary>
        ''' The two suffixes differ only in their last digit, "-C2.1" versus "-C2.0". They are
        ''' stored on their own and are not appended to any identifier in this class.
        ''' </summary>
        Friend Shared C_CONTROLBOX_OV_SENSORENABLED_SUFFIX As String = "-C2.1"
        Friend Shared C_CONTROLBOX_OV_SENSORNOTENABLED_SUFFIX As String = "-C2.0"

        ' Integer Value from Enum EnumDevice - Do not change - Values may be stored in logs
        Friend Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.SMARTneo

        ''' <summary>
        ''' Constructed with "SMARTneo" and SMARTneo regardless of the numbered, OV or suffix
        ''' strings.
        ''' </summary>
        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)

        End Sub

    End Class

    ''' <summary>
    ''' Extends the SMARTneo layout with sga forms. The OV strings use "CBC-pro-OV-" instead of
    ''' "CBC-OV-".
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    Public Class SMARTneoPro
        Inherits UnknownXCPControlbox
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "SMARTneo-pro"

        ''' <summary>
        ''' Built from the main identifier plus "-1"/"-2": "SMARTneo-pro" becomes "SMARTneo-pro-1".
        ''' </summary>
        Friend Shared C_CONTROLBOX_1_IDENTIFIER As String = "SMARTneo-pro-1"
        Friend Shared C_CONTROLBOX_2_IDENTIFIER As String = "SMARTneo-pro-2"
        ''' <summary>
        ''' SMARTneoProV2 holds identical OV strings, so these two fields alone do not tell the two
        ''' classes apart.
        ''' </summary>
        Friend Shared C_CONTROLBOX_OV1_IDENTIFIER As String = "CBC-pro-OV-1"
        Friend Shared C_CONTROLBOX_OV2_IDENTIFIER As String = "CBC-pro-OV-2"
        ''' <summary>
        ''' The sga forms put "-sga" before the number: "SMARTneo-pro-sga-1".
        ''' </summary>
        Friend Shared C_CONTROLBOX_1_SGA_IDENTIFIER As String = "SMARTneo-pro-sga-1"
        Friend Shared C_CONTROLBOX_2_SGA_IDENTIFIER As String = "SMARTneo-pro-sga-2"


        ' Integer Value from Enum EnumDevice - Do not change - Values may be stored in logs
        Friend Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.SMARTneoPro

        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)

        End Sub

    End Class

    ''' <summary>
    ''' Mirrors SMARTneoPro with the prefix "SMARTneo2G-" in place of "SMARTneo-". For example,
    ''' "SMARTneo-pro-1" corresponds to "SMARTneo2G-pro-1".
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    Public Class SMARTneoProV2
        Inherits UnknownXCPControlbox
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "SMARTneo2G-pro"

        Friend Shared C_CONTROLBOX_1_IDENTIFIER As String = "SMARTneo2G-pro-1"
        Friend Shared C_CONTROLBOX_2_IDENTIFIER As String = "SMARTneo2G-pro-2"
        ''' <summary>
        ''' Same text as SMARTneoPro's OV1/OV2, unlike the other fields of this class, which all
        ''' carry the "2G" prefix.
        ''' </summary>
        Friend Shared C_CONTROLBOX_OV1_IDENTIFIER As String = "CBC-pro-OV-1"
        Friend Shared C_CONTROLBOX_OV2_IDENTIFIER As String = "CBC-pro-OV-2"
        Friend Shared C_CONTROLBOX_1_SGA_IDENTIFIER As String = "SMARTneo2G-pro-sga-1"
        Friend Shared C_CONTROLBOX_2_SGA_IDENTIFIER As String = "SMARTneo2G-pro-sga-2"


        ' Integer Value from Enum EnumDevice - Do not change - Values may be stored in logs
        Friend Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.SMARTneoProV2

        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)

        End Sub

    End Class

    ''' <summary>
    ''' Has numbered forms only, with no OV or suffix fields.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    Public Class SMARTneoSga
        Inherits UnknownXCPControlbox
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "SMARTneo-sga"

        ''' <summary>
        ''' The numbered forms extend the main text: "SMARTneo-sga" becomes "SMARTneo-sga-1".
        ''' </summary>
        Friend Shared C_CONTROLBOX_1_IDENTIFIER As String = "SMARTneo-sga-1"
        Friend Shared C_CONTROLBOX_2_IDENTIFIER As String = "SMARTneo-sga-2"

        ' Integer Value from Enum EnumDevice - Do not change - Values may be stored in logs
        Friend Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.SMARTneoSga

        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)

        End Sub

    End Class

    ''' <summary>
    ''' The 2G counterpart of SMARTneoSga, but its main identifier drops the "-sga" part that its
    ''' numbered forms keep.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    Public Class SMARTneoSgaV2
        Inherits UnknownXCPControlbox
        ''' <summary>
        ''' "SMARTneo2G" is also the start of the other 2G identifiers, such as "SMARTneo2G-pro". A
        ''' starts-with comparison on this string would therefore be true for those too.
        ''' </summary>
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "SMARTneo2G"

        Friend Shared C_CONTROLBOX_1_IDENTIFIER As String = "SMARTneo2G-sga-1"
        Friend Shared C_CONTROLBOX_2_IDENTIFIER As String = "SMARTneo2G-sga-2"

        ' Integer Value from Enum EnumDevice - Do not change - Values may be stored in logs
        Friend Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.SMARTneoSgaV2

        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)

        End Sub

    End Class


    ''' <summary>
    ''' Carries only a main identifier and enum value, with no numbered or variant strings.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    Public Class SMARTneo3G
        Inherits UnknownXCPControlbox
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "SMARTneo3G"

        ' Integer Value from Enum EnumDevice - Do not change - Values may be stored in logs
        Friend Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.SMARTneo3G

        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)

        End Sub

    End Class

    ''' <summary>
    ''' In the KB classes, the numbered fields are named KB1/KB2 rather than 1/2, and the number is
    ''' still appended last: "SMARTneo-KB-1".
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    Public Class SMARTneoKB
        Inherits UnknownXCPControlbox
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "SMARTneo-KB"

        ''' <summary>
        ''' Formed as main identifier + "-1". Keep this pattern in step with KB2 below.
        ''' </summary>
        Friend Shared C_CONTROLBOX_KB1_IDENTIFIER As String = "SMARTneo-KB-1"
        Friend Shared C_CONTROLBOX_KB2_IDENTIFIER As String = "SMARTneo-KB-2"

        ' Integer Value from Enum EnumDevice - Do not change - Values may be stored in logs
        Friend Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.SMARTneoKB

        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)

        End Sub

    End Class

    ''' <summary>
    ''' The 2G form of SMARTneoKB. Every string swaps "SMARTneo-" for "SMARTneo2G-", and the "-KB"
    ''' part is unchanged.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    Public Class SMARTneoKBV2
        Inherits UnknownXCPControlbox
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "SMARTneo2G-KB"

        Friend Shared C_CONTROLBOX_KB1_IDENTIFIER As String = "SMARTneo2G-KB-1"
        Friend Shared C_CONTROLBOX_KB2_IDENTIFIER As String = "SMARTneo2G-KB-2"

        ' Integer Value from Enum EnumDevice - Do not change - Values may be stored in logs
        Friend Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.SMARTneoKBV2

        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)

        End Sub

    End Class

    ''' <summary>
    ''' Word order here is "pro" then "KB" ("SMARTneo-pro-KB"), whereas SMARTneoKBProV2 uses "KB"
    ''' then "pro".
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    Public Class SMARTneoKBPro
        Inherits UnknownXCPControlbox
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "SMARTneo-pro-KB"

        Friend Shared C_CONTROLBOX_KB1_IDENTIFIER As String = "SMARTneo-pro-KB-1"
        Friend Shared C_CONTROLBOX_KB2_IDENTIFIER As String = "SMARTneo-pro-KB-2"

        ' Integer Value from Enum EnumDevice - Do not change - Values may be stored in logs
        Friend Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.SMARTneoKBPro

        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)

        End Sub

    End Class
    ''' <summary>
    ''' Its identifiers read "SMARTneo2G-KB-pro…", the reverse order of SMARTneoKBPro's
    ''' "SMARTneo-pro-KB…", so the two cannot be derived from each other by a prefix swap alone.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    Public Class SMARTneoKBProV2
        Inherits UnknownXCPControlbox
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "SMARTneo2G-KB-pro"

        Friend Shared C_CONTROLBOX_KB1_IDENTIFIER As String = "SMARTneo2G-KB-pro-1"
        Friend Shared C_CONTROLBOX_KB2_IDENTIFIER As String = "SMARTneo2G-KB-pro-2"

        ' Integer Value from Enum EnumDevice - Do not change - Values may be stored in logs
        Friend Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.SMARTneoKBProV2

        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)

        End Sub

    End Class

    ''' <summary>
    ''' The number sits after the family name: "SMART-2".
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    Public Class SMART2
        Inherits UnknownXCPControlbox
        ' Integer Value from Enum EnumDevice - Do not change - Values may be stored in logs
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "SMART-2"
        ''' <summary>
        ''' The eco fields follow the "-e"/"-e+" insertion pattern used for Compact: "SMART" + "-e+"
        ''' + "-2".
        ''' </summary>
        Friend Shared C_CONTROLBOX_ECO_IDENTIFIER As String = "SMART-e+-2"
        Friend Shared C_CONTROLBOX_ECO_PLUS_IDENTIFIER As String = "SMART-e-2"

        Friend Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.SMART_2
        ''' <summary>
        ''' Built with "SMART-2" and SMART_2. Neither eco string reaches the base.
        ''' </summary>
        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        End Sub

    End Class
    ''' <summary>
    ''' Appends "-KB" after the model number, so "SMART-2" becomes "SMART-2-KB", and its eco forms
    ''' keep "-KB" last.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    Public Class SMART2KB
        Inherits UnknownXCPControlbox
        ' Integer Value from Enum EnumDevice - Do not change - Values may be stored in logs
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "SMART-2-KB"
        ''' <summary>
        ''' Eco forms insert "-e" or "-e+" before "-2" and keep the "-KB" ending: "SMART-e-2-KB".
        ''' </summary>
        Friend Shared C_CONTROLBOX_ECO_IDENTIFIER As String = "SMART-e-2-KB"
        Friend Shared C_CONTROLBOX_ECO_PLUS_IDENTIFIER As String = "SMART-e+-2-KB"

        Friend Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.SMART_2_KB
        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        End Sub

    End Class


#End Region

#Region " Shields Learning & Slave"

#End Region

#Region " KB Assy"

#End Region

#Region " F2C"

    ''' <summary>
    ''' One of the two classes here that also override base behaviour, replacing both
    ''' reconnect-after-flash timeouts with fixed values.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    Public Class SimplicityFrame
        Inherits UnknownXCPControlbox
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "FRAMEcontrol-SFS"
        ''' <summary>
        ''' As a Public Const, the value is compiled into any assembly that references it. Changing
        ''' it needs those callers rebuilt, unlike the Friend Shared fields.
        ''' </summary>
        Public Const C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MIN As Integer = 1000
        ''' <summary>
        ''' Equal to the minimum, so the reconnect window returned by the two overrides is a single
        ''' value of 1000 rather than a range.
        ''' </summary>
        Public Const C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MAX As Integer = 1000
        Friend Shared C_CONTROLBOX_ALTERNATIVE_IDENTIFIER As String = "SIMPLICITYframe"

        Friend Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.SIMPLICITYframe
        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        End Sub
        ''' <summary>
        ''' Returns the constant directly, so this instance ignores whatever minimum the base class
        ''' would otherwise supply.
        ''' </summary>
        Public Overrides ReadOnly Property ReconnectAfterFirmwareFlashTimeoutMin() As Integer
            Get
                Return C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MIN
            End Get
        End Property
        ''' <summary>
        ''' Paired with the minimum above. Both return 1000, so code that picks any value between
        ''' them always gets 1000.
        ''' </summary>
        Public Overrides ReadOnly Property ReconnectAfterFirmwareFlashTimeoutMax() As Integer
            Get
                Return C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MAX
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Has the same timeout overrides as SimplicityFrame, with its own copies of the constants.
    ''' Editing one class's values leaves the other's unchanged.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    Public Class LIBERTY
        Inherits UnknownXCPControlbox
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "LIBERTY"
        ''' <summary>
        ''' Differs from the main identifier only in letter case ("LIBERTY" versus "Liberty"), so it
        ''' matters only where comparisons are case-sensitive.
        ''' </summary>
        Friend Shared C_CONTROLBOX_ALTERNATIVE_IDENTIFIER As String = "Liberty"

        ''' <summary>
        ''' Declared separately from SimplicityFrame's constants of the same name. Referencing code
        ''' must qualify which class it means.
        ''' </summary>
        Public Const C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MIN As Integer = 1000
        Public Const C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MAX As Integer = 1000

        Friend Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.LIBERTY
        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        End Sub
        ''' <summary>
        ''' Returns LIBERTY's own constant, overriding the base minimum for every instance of this
        ''' class.
        ''' </summary>
        Public Overrides ReadOnly Property ReconnectAfterFirmwareFlashTimeoutMin() As Integer
            Get
                Return C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MIN
            End Get
        End Property
        ''' <summary>
        ''' Returns 1000, the same as the minimum, so the min/max pair collapses to one value for
        ''' LIBERTY as well.
        ''' </summary>
        Public Overrides ReadOnly Property ReconnectAfterFirmwareFlashTimeoutMax() As Integer
            Get
                Return C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MAX
            End Get
        End Property
    End Class
#End Region

End Namespace
