' Configures a database-backed store. Both constructors set the connection string on the
' clsDBConnector base and then call init. init fills TableNames with the physical table name for
' each enTableNames value, and fills Tables2Check with the values listed for checking. init always
' creates fresh collections, so both hold only the entries listed here, in the order written.
Imports System.Collections.Generic
Imports Garrovik.ObjectData
Namespace SQLDBXMLStore
Public Class clsDBStore
    Inherits clsDBConnector

    ''' <summary>
    ''' Builds a connection string in the Database/Data Source/User Id/Password keyword form from
    ''' four parts. If formatting throws, the store gets an empty connection string instead of
    ''' failing construction.
    ''' </summary>
    Public Sub New(ByVal oSessionData As ISessionData, ByVal sDatabase As String, ByVal sDBSource As String, ByVal sDBUser As String, ByVal sDBPWD As String)
        MyBase.New(oSessionData)
        Try
            Me.ConnectionString = String.Format("Database={0};Data Source={1};User Id={2};Password={3}", sDatabase, sDBSource, sDBUser, sDBPWD)
        Catch ex As Exception
            Me.ConnectionString = ""
        End Try
        ' init runs after the connection string is set, even on the empty-string fallback, so the
        ' table maps exist even when the string could not be built.
        init()
    End Sub

    ''' <summary>
    ''' Takes a ready-made connection string unchanged; nothing is validated here.
    ''' </summary>
    Public Sub New(ByVal oSessionData As ISessionData, ByVal sDBConnectionString As String)
        MyBase.New(oSessionData)
        Me.ConnectionString = sDBConnectionString
        init()
    End Sub

    ''' <summary>
    ''' Dictionary.Add throws ArgumentException on a repeated key, so each enTableNames value may
    ''' appear only once. Table names may repeat, as p_defaultvalue does for both DefaultValue and
    ''' PCParameterDefaultValue. Most keys also need a Tables2Check entry, which is why the calls
    ''' come in pairs.
    ''' </summary>
    Private Sub init()
        ' Assigned anew rather than cleared, so whatever collections were there before are
        ' replaced.
        Me.TableNames = New Dictionary(Of enTableNames, String)
        Me.Tables2Check = New List(Of enTableNames)

        Me.TableNames.Add(enTableNames.ControlBox, "controlbox")
        Me.Tables2Check.Add(enTableNames.ControlBox)
        Me.TableNames.Add(enTableNames.ControlBoxCustomName, "cb_customname")
        Me.Tables2Check.Add(enTableNames.ControlBoxCustomName)
        Me.TableNames.Add(enTableNames.Customer, "customer")
        Me.Tables2Check.Add(enTableNames.Customer)
        Me.TableNames.Add(enTableNames.DefaultValue, "p_defaultvalue")
        Me.Tables2Check.Add(enTableNames.DefaultValue)
        Me.TableNames.Add(enTableNames.Firmware, "firmware")
        Me.Tables2Check.Add(enTableNames.Firmware)
        Me.TableNames.Add(enTableNames.FirmwareParameter, "f_parameter")
        Me.Tables2Check.Add(enTableNames.FirmwareParameter)
        Me.TableNames.Add(enTableNames.FirmwareStruct, "f_struct")
        Me.Tables2Check.Add(enTableNames.FirmwareStruct)
        Me.TableNames.Add(enTableNames.FWParameterGroup, "f_parametergroup")
        Me.Tables2Check.Add(enTableNames.FWParameterGroup)
        Me.TableNames.Add(enTableNames.FWParameterSet, "f_parameterset")
        Me.Tables2Check.Add(enTableNames.FWParameterSet)
        Me.TableNames.Add(enTableNames.FWParameterSetCollection, "f_parametersetcollection")
        Me.Tables2Check.Add(enTableNames.FWParameterSetCollection)
        Me.TableNames.Add(enTableNames.FWParameterSetDetail, "f_parametersetdetail")
        Me.Tables2Check.Add(enTableNames.FWParameterSetDetail)
        Me.TableNames.Add(enTableNames.FWRelationType, "f_relationtype")
        Me.Tables2Check.Add(enTableNames.FWRelationType)
        Me.TableNames.Add(enTableNames.Help, "p_help")
        Me.Tables2Check.Add(enTableNames.Help)
        Me.TableNames.Add(enTableNames.Language, "language")
        Me.Tables2Check.Add(enTableNames.Language)
        Me.TableNames.Add(enTableNames.Metadata, "f_metadata")
        Me.Tables2Check.Add(enTableNames.Metadata)
        Me.TableNames.Add(enTableNames.MetadataTemplate, "f_metadata_template")
        Me.Tables2Check.Add(enTableNames.MetadataTemplate)
        Me.TableNames.Add(enTableNames.MetadataType, "f_metadatatype")
        Me.Tables2Check.Add(enTableNames.MetadataType)
        Me.TableNames.Add(enTableNames.PCFWMapping, "pc_fw_mapping")
        Me.Tables2Check.Add(enTableNames.PCFWMapping)
        Me.TableNames.Add(enTableNames.PCFWMappingArgument, "pc_fw_mapping_arg")
        Me.Tables2Check.Add(enTableNames.PCFWMappingArgument)
        Me.TableNames.Add(enTableNames.PCFWMappingType, "pc_fw_mapping_type")
        Me.Tables2Check.Add(enTableNames.PCFWMappingType)
        Me.TableNames.Add(enTableNames.PCParameterDefinition, "parameter_def")
        Me.Tables2Check.Add(enTableNames.PCParameterDefinition)
        Me.TableNames.Add(enTableNames.PCParameterExtended, "parameter_ext")
        Me.Tables2Check.Add(enTableNames.PCParameterExtended)
        ' A second key for the same table as DefaultValue; both are added to Tables2Check, so
        ' p_defaultvalue is covered by two entries in that list.
        Me.TableNames.Add(enTableNames.PCParameterDefaultValue, "p_defaultvalue")
        Me.Tables2Check.Add(enTableNames.PCParameterDefaultValue)
        Me.TableNames.Add(enTableNames.PCParameterGroup, "p_group_mapping")
        Me.Tables2Check.Add(enTableNames.PCParameterGroup)
        Me.TableNames.Add(enTableNames.PCParameterType, "parameter_type")
        Me.Tables2Check.Add(enTableNames.PCParameterType)
        Me.TableNames.Add(enTableNames.Rules, "p_rules")
        Me.Tables2Check.Add(enTableNames.Rules)
        Me.TableNames.Add(enTableNames.SecurityRole, "p_securityrole")
        Me.Tables2Check.Add(enTableNames.SecurityRole)
        Me.TableNames.Add(enTableNames.SoftwareSettings, "swsettings")
        Me.Tables2Check.Add(enTableNames.SoftwareSettings)
        Me.TableNames.Add(enTableNames.UserStick, "userstick")
        Me.Tables2Check.Add(enTableNames.UserStick)
        Me.TableNames.Add(enTableNames.View, "p_view")
        Me.Tables2Check.Add(enTableNames.View)
        Me.TableNames.Add(enTableNames.ParameterFirmwareMapping, "p_firmware_mapping")
        Me.Tables2Check.Add(enTableNames.ParameterFirmwareMapping)
        Me.TableNames.Add(enTableNames.Log, "log")
        Me.Tables2Check.Add(enTableNames.Log)
        Me.TableNames.Add(enTableNames.ListOfValue, "p_listofvalues")
        Me.Tables2Check.Add(enTableNames.ListOfValue)
        Me.TableNames.Add(enTableNames.BigFlatTable, "f_parameter_stage")
        Me.Tables2Check.Add(enTableNames.BigFlatTable)
        Me.TableNames.Add(enTableNames.Branding, "c_branding")
        Me.Tables2Check.Add(enTableNames.Branding)
        Me.TableNames.Add(enTableNames.CBFWMapping, "cb_fw_mapping")
        Me.Tables2Check.Add(enTableNames.CBFWMapping)
        Me.TableNames.Add(enTableNames.ExtendedParameterBlock, "f_extendedparameterblock")
        Me.Tables2Check.Add(enTableNames.ExtendedParameterBlock)
        Me.TableNames.Add(enTableNames.CBFWInterlock, "cb_fw_interlocking")
        Me.Tables2Check.Add(enTableNames.CBFWInterlock)
        Me.TableNames.Add(enTableNames.ApplicationSettings, "a_settings")
        Me.Tables2Check.Add(enTableNames.ApplicationSettings)
        Me.TableNames.Add(enTableNames.TestSetCollection, "f_testsetcollection")
        Me.Tables2Check.Add(enTableNames.TestSetCollection)
        ' The last six keys get names in TableNames but are not added to Tables2Check. Their names
        ' are mixed case, and for ConversionFormula the name, ConversionElement, differs from the
        ' key.
        Me.TableNames.Add(enTableNames.PCCDummy, "PCCDummy")
        Me.TableNames.Add(enTableNames.ComparerElement, "ComparerElement")
        Me.TableNames.Add(enTableNames.HeaderElement, "HeaderElement")
        Me.TableNames.Add(enTableNames.ConversionFormula, "ConversionElement")
        Me.TableNames.Add(enTableNames.ParamSetModificationFile, "ParamSetModificationFile")
        Me.TableNames.Add(enTableNames.ParamSetModificationParameter, "ParamSetModificationParameter")
    End Sub


End Class

End Namespace
