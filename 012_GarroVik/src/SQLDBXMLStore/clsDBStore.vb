Option Explicit On

Imports GarroVik.ObjectData

Namespace SQLDBXMLStore
    ''' <summary>
    ''' Database-backed store. It only supplies the connection string and the enum-to-table-name
    ''' map, and the querying is inherited.
    ''' </summary>
    Public Class clsDBStore

        Inherits clsDBConnector

#Region "Attributes"
#End Region

#Region "Constructor"
        ''' <summary>
        ''' String.Format writes a Nothing argument as an empty value. Arguments are placed as
        ''' given, so none may contain ';' without turning into an extra keyword.
        ''' </summary>
        Public Sub New(oSessionData As ISessionData, ByVal sDatabase As String, ByVal sDBSource As String, ByVal sDBUser As String, ByVal sDBPWD As String)
            ' MyBase.New has to be the first statement of a Visual Basic constructor, so the base
            ' receives the session data before any connection string or table map exists.
            MyBase.New(oSessionData)

            ' Any exception during formatting is swallowed here, so construction still completes
            ' and init still runs with an empty connection string instead of the error reaching
            ' the caller.
            Try
                ' With sDatabase "db1", sDBSource "srv", sDBUser "u" and sDBPWD "x", this yields
                ' "Database=db1;Data Source=srv;User Id=u;Password=x". Values appear in that fixed
                ' key order.
                ConnectionString = String.Format("Database={0};Data Source={1};User Id={2};Password={3}", sDatabase, sDBSource, sDBUser, sDBPWD)
            Catch ex As Exception
                ' The empty string set here is what the rest of the store sees after a formatting
                ' failure. init below does not look at the connection string.
                ConnectionString = ""
            End Try
            ' Both constructors set ConnectionString before init. init then replaces TableNames
            ' and Tables2Check with fresh collections.
            init()
        End Sub

        ''' <summary>
        ''' This overload takes an already complete connection string. It is stored exactly as
        ''' given, with no formatting and no try/catch.
        ''' </summary>
        Public Sub New(ByVal oSessionData As ISessionData, ByVal sDBConnectionString As String)
            MyBase.New(oSessionData)
            ' The string is assigned unchanged, so a Nothing or malformed value is only noticed
            ' later, when the inherited code uses it.
            ConnectionString = sDBConnectionString
            init()
        End Sub

        ''' <summary>
        ''' init builds two inherited collections from the same list of enTableNames members.
        ''' TableNames maps a member to its table name, and Tables2Check holds the members in
        ''' insertion order. After it runs, TableNames has 47 entries and Tables2Check has 41.
        ''' </summary>
        Private Sub init()
            ' Dictionary.Add throws ArgumentException on a repeated key, so each enTableNames
            ' member may be mapped only once. Table names may repeat.
            TableNames = New Dictionary(Of enTableNames, String)
            ' The list is a separate collection from the dictionary, so a member can be mapped
            ' without being checked. The last six entries below rely on this.
            Tables2Check = New List(Of enTableNames)

            'Mapping of table name
            TableNames.Add(enTableNames.ControlBox, "controlbox")
            ' Each mapped table is also added to Tables2Check, in the same order as the mapping.
            Tables2Check.Add(enTableNames.ControlBox)
            ' Each pair of lines keeps the two collections in step. Leaving out the Tables2Check
            ' line maps the table but drops it from the checked list.
            TableNames.Add(enTableNames.ControlBoxCustomName, "cb_customname")
            Tables2Check.Add(enTableNames.ControlBoxCustomName)
            TableNames.Add(enTableNames.Customer, "customer")
            Tables2Check.Add(enTableNames.Customer)
            ' PCParameterDefaultValue later maps to the same "p_defaultvalue" table, so renaming
            ' this table means changing both entries.
            TableNames.Add(enTableNames.DefaultValue, "p_defaultvalue")
            Tables2Check.Add(enTableNames.DefaultValue)
            ' Table names are lowercase literals passed through unchanged. Only the six unchecked
            ' entries at the end use mixed case.
            TableNames.Add(enTableNames.Firmware, "firmware")
            Tables2Check.Add(enTableNames.Firmware)
            TableNames.Add(enTableNames.FirmwareParameter, "f_parameter")
            Tables2Check.Add(enTableNames.FirmwareParameter)
            TableNames.Add(enTableNames.FirmwareStruct, "f_struct")
            Tables2Check.Add(enTableNames.FirmwareStruct)
            TableNames.Add(enTableNames.FWParameterGroup, "f_parametergroup")
            Tables2Check.Add(enTableNames.FWParameterGroup)
            TableNames.Add(enTableNames.FWParameterSet, "f_parameterset")
            Tables2Check.Add(enTableNames.FWParameterSet)
            TableNames.Add(enTableNames.FWParameterSetCollection, "f_parametersetcollection")
            Tables2Check.Add(enTableNames.FWParameterSetCollection)
            TableNames.Add(enTableNames.FWParameterSetDetail, "f_parametersetdetail")
            Tables2Check.Add(enTableNames.FWParameterSetDetail)
            TableNames.Add(enTableNames.FWRelationType, "f_relationtype")
            Tables2Check.Add(enTableNames.FWRelationType)
            ' Mapped names need not echo the enum member. Help resolves to "p_help", so code that
            ' looks up by enum gets the prefixed name.
            TableNames.Add(enTableNames.Help, "p_help")
            Tables2Check.Add(enTableNames.Help)
            TableNames.Add(enTableNames.Language, "language")
            Tables2Check.Add(enTableNames.Language)
            TableNames.Add(enTableNames.Metadata, "f_metadata")
            Tables2Check.Add(enTableNames.Metadata)
            TableNames.Add(enTableNames.MetadataTemplate, "f_metadata_template")
            Tables2Check.Add(enTableNames.MetadataTemplate)
            TableNames.Add(enTableNames.MetadataType, "f_metadatatype")
            Tables2Check.Add(enTableNames.MetadataType)
            TableNames.Add(enTableNames.PCFWMapping, "pc_fw_mapping")
            Tables2Check.Add(enTableNames.PCFWMapping)
            TableNames.Add(enTableNames.PCFWMappingArgument, "pc_fw_mapping_arg")
            Tables2Check.Add(enTableNames.PCFWMappingArgument)
            TableNames.Add(enTableNames.PCFWMappingType, "pc_fw_mapping_type")
            Tables2Check.Add(enTableNames.PCFWMappingType)
            ' PCParameterDefinition and PCParameterExtended point to two different tables,
            ' "parameter_def" and "parameter_ext".
            TableNames.Add(enTableNames.PCParameterDefinition, "parameter_def")
            Tables2Check.Add(enTableNames.PCParameterDefinition)
            TableNames.Add(enTableNames.PCParameterExtended, "parameter_ext")
            Tables2Check.Add(enTableNames.PCParameterExtended)
            ' Both DefaultValue and PCParameterDefaultValue are also added to Tables2Check. The
            ' list therefore holds two members that resolve to the same "p_defaultvalue" table.
            TableNames.Add(enTableNames.PCParameterDefaultValue, "p_defaultvalue")
            Tables2Check.Add(enTableNames.PCParameterDefaultValue)
            TableNames.Add(enTableNames.PCParameterGroup, "p_group_mapping")
            Tables2Check.Add(enTableNames.PCParameterGroup)
            TableNames.Add(enTableNames.PCParameterType, "parameter_type")
            Tables2Check.Add(enTableNames.PCParameterType)
            TableNames.Add(enTableNames.Rules, "p_rules")
            Tables2Check.Add(enTableNames.Rules)
            TableNames.Add(enTableNames.RulesArgument, "p_rules_arg")
            Tables2Check.Add(enTableNames.RulesArgument)
            TableNames.Add(enTableNames.SecurityRole, "p_securityrole")
            Tables2Check.Add(enTableNames.SecurityRole)
            TableNames.Add(enTableNames.SoftwareSettings, "swsettings")
            Tables2Check.Add(enTableNames.SoftwareSettings)
            TableNames.Add(enTableNames.UserStick, "userstick")
            Tables2Check.Add(enTableNames.UserStick)
            TableNames.Add(enTableNames.View, "p_view")
            Tables2Check.Add(enTableNames.View)
            ' ParameterFirmwareMapping ("p_firmware_mapping") and PCFWMapping ("pc_fw_mapping")
            ' are separate tables despite similar member names.
            TableNames.Add(enTableNames.ParameterFirmwareMapping, "p_firmware_mapping")
            Tables2Check.Add(enTableNames.ParameterFirmwareMapping)
            TableNames.Add(enTableNames.Log, "log")
            Tables2Check.Add(enTableNames.Log)
            TableNames.Add(enTableNames.ListOfValue, "p_listofvalues")
            Tables2Check.Add(enTableNames.ListOfValue)
            ' BigFlatTable resolves to "f_parameter_stage", a name unrelated to the member name.
            ' Searching for the member name will not find the table.
            TableNames.Add(enTableNames.BigFlatTable, "f_parameter_stage")
            Tables2Check.Add(enTableNames.BigFlatTable)
            TableNames.Add(enTableNames.Branding, "c_branding")
            Tables2Check.Add(enTableNames.Branding)
            ' CBFWMapping and CBFWInterlock both use the "cb_fw_" prefix but point to different
            ' tables, "cb_fw_mapping" and "cb_fw_interlocking".
            TableNames.Add(enTableNames.CBFWMapping, "cb_fw_mapping")
            Tables2Check.Add(enTableNames.CBFWMapping)
            TableNames.Add(enTableNames.ExtendedParameterBlock, "f_extendedparameterblock")
            Tables2Check.Add(enTableNames.ExtendedParameterBlock)
            TableNames.Add(enTableNames.CBFWInterlock, "cb_fw_interlocking")
            Tables2Check.Add(enTableNames.CBFWInterlock)
            TableNames.Add(enTableNames.ApplicationSettings, "a_settings")
            Tables2Check.Add(enTableNames.ApplicationSettings)
            ' TestSetCollection is the last checked entry. A new checked table added below it is
            ' appended to the end of Tables2Check.
            TableNames.Add(enTableNames.TestSetCollection, "f_testsetcollection")
            Tables2Check.Add(enTableNames.TestSetCollection)

            ' These six are mapped for name lookup only and are deliberately left out of
            ' Tables2Check.
            TableNames.Add(enTableNames.PCCDummy, "PCCDummy")
            ' These mixed-case names come back from a TableNames lookup in exactly this form, with
            ' no case change applied.
            TableNames.Add(enTableNames.ComparerElement, "ComparerElement")
            TableNames.Add(enTableNames.HeaderElement, "HeaderElement")
            ' ConversionFormula resolves to "ConversionElement", so the returned name differs from
            ' the member name.
            TableNames.Add(enTableNames.ConversionFormula, "ConversionElement")
            TableNames.Add(enTableNames.ParamSetModificationFile, "ParamSetModificationFile")
            ' This is the last mapping. A member of enTableNames that is not added anywhere in
            ' init has no entry in TableNames at all.
            TableNames.Add(enTableNames.ParamSetModificationParameter, "ParamSetModificationParameter")

        End Sub

#End Region

#Region "PROPERTIES"

#End Region

#Region "Methods"

#End Region
    End Class
End Namespace
