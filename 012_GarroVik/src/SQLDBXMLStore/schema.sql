-- Schema of the two MySQL/MariaDB databases the object store (clsDBStore, clsDBConfigStore) reads and writes.
-- One table per entity the store maps in init; one column per field descriptor (clsFieldDescriptor) of the entity's class.
-- Load: mysql -u root < schema.sql

CREATE DATABASE IF NOT EXISTS param_intern;
USE param_intern;

CREATE TABLE IF NOT EXISTS controlbox (
  `ID` INT NOT NULL,
  `EpromImageSize` INT NULL,
  `FK_Controlbox_Type` INT NULL,
  `FK_C_FirmwarePlatform_Type` INT NULL,
  `CB_Description` TEXT NULL,
  `CB_Info` TEXT NULL,
  `CB_Name` TEXT NULL,
  `Sec_Visible` TEXT NULL,
  `CB_Order` INT NULL,
  `CBExport` TINYINT(1) NULL,
  `FK_P_ViewID` INT NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS cb_customname (
  `ID` INT NOT NULL,
  `CB_Description` TEXT NULL,
  `CB_Info` TEXT NULL,
  `CB_Name` TEXT NULL,
  `FK_ControlboxID` INT NULL,
  `FK_C_BrandingID` INT NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS customer (
  `ID` INT NOT NULL,
  `C_Name` TEXT NULL,
  `FK_C_BrandingID` INT NULL,
  `FK_P_SecurityRoleID` INT NULL,
  `LDSC` TINYINT(1) NULL,
  `DTSC` TINYINT(1) NULL,
  `CCLT` TINYINT(1) NULL,
  `CustomerKey` TEXT NULL,
  `ShowLCL` INT NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS p_defaultvalue (
  `ID` INT NOT NULL,
  `DefaultValue_Dec` DECIMAL(30,10) NULL,
  `DefaultValue_Bool` TINYINT(1) NULL,
  `DefaultValue_Byte` BIGINT NULL,
  `ArrayIndex` INT NULL,
  `ArrayIndex_X` INT NULL,
  `ArrayIndex_Y` INT NULL,
  `FK_Parameter_extID` INT NULL,
  `BuildNr` INT NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS firmware (
  `ID` INT NOT NULL,
  `FK_ControlboxID` INT NULL,
  `FK_F_ParameterStructure_Type` INT NULL,
  `Endian` CHAR(1) NULL,
  `F_Description` TEXT NULL,
  `ReleaseDate` DATETIME NULL,
  `Released` TINYINT(1) NULL,
  `FWExport` TINYINT(1) NULL,
  `Prototype` TINYINT(1) NULL,
  `Revision` TEXT NULL,
  `ConfigRevision` TEXT NULL,
  `EpromImageSize` INT NULL,
  `Alignment` TINYINT(1) NULL,
  `AlignmentLimit` INT NULL,
  `F_Order` INT NULL,
  `Motorgroup` INT NULL,
  `PWMgroup` INT NULL,
  `MFgroup` INT NULL,
  `Motorchannel` INT NULL,
  `PWMchannel` INT NULL,
  `MFchannel` INT NULL,
  `ActuatorVariant` INT NULL,
  `Magicnumber` INT NULL,
  `MaxBuildNr` INT NULL,
  `MinReqPCRev` TEXT NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS f_parameter (
  `ID` INT NOT NULL,
  `FK_FirmwareID` INT NULL,
  `Container_Size` INT NULL,
  `P_Description` TEXT NULL,
  `FK_StructID` INT NULL,
  `ParentID` INT NULL,
  `Signed_Number` CHAR(1) NULL,
  `Bitcount` INT NULL,
  `Bitoffset` INT NULL,
  `Alignment` INT NULL,
  `FK_F_Parameter_Type` INT NULL,
  `P_Order` INT NULL,
  `BuildNr` INT NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS f_struct (
  `ID` INT NOT NULL,
  `FK_FirmwareID` INT NULL,
  `StructName` TEXT NULL,
  `Signed_Number` CHAR(1) NULL,
  `Bitcount` INT NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS f_parametergroup (
  `ID` INT NOT NULL,
  `Groupname` TEXT NULL,
  `PG_Order` INT NULL,
  `PG_LocalGroup` TINYINT(1) NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS f_parameterset (
  `ID` INT NOT NULL,
  `S_Description` TEXT NULL,
  `S_Name` TEXT NULL,
  `S_ToolTip` TEXT NULL,
  `Handset` INT NULL,
  `FK_FirmwareID` INT NULL,
  `FK_F_ParameterSetCollectionID` INT NULL,
  `FK_F_TestSetCollectionID` INT NULL,
  `UserStickMask` INT NULL,
  `PSGroupNumber` INT NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS f_parametersetcollection (
  `ID` INT NOT NULL,
  `FK_CustomerID` INT NULL,
  `FK_ControlBoxID` INT NULL,
  `FK_FirmwareID` INT NULL,
  `S_Description` TEXT NULL,
  `S_Name` TEXT NULL,
  `S_ToolTip` TEXT NULL,
  `BuildNr` INT NULL,
  `Branding` INT NULL,
  `CustomStationID` TEXT NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS f_parametersetdetail (
  `ID` INT NOT NULL,
  `ArrayIndex` INT NULL,
  `ArrayIndex_X` INT NULL,
  `ArrayIndex_Y` INT NULL,
  `P_Value_Dec` DECIMAL(30,10) NULL,
  `P_Value_Bool` TINYINT(1) NULL,
  `P_Value_Byte` BIGINT NULL,
  `F_Value` INT NULL,
  `FK_F_RelationtypeID` INT NULL,
  `FK_Parameter_defID` INT NULL,
  `FK_F_ParameterID` INT NULL,
  `FK_F_ParametersetID` INT NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS f_relationtype (
  `ID` INT NOT NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS p_help (
  `ID` INT NOT NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS language (
  `ID` INT NOT NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS f_metadata (
  `ID` INT NOT NULL,
  `MD_Name` TEXT NULL,
  `MD_Value` TEXT NULL,
  `MD_Order` INT NULL,
  `FK_MetadataTypeID` INT NULL,
  `FK_F_ParametersetID` INT NULL,
  `FK_F_ParametersetcollectionID` INT NULL,
  `MD_MinReductionSize` INT NULL,
  `MD_MaxReductionSize` INT NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS f_metadata_template (
  `ID` INT NOT NULL,
  `MD_Name` TEXT NULL,
  `MD_Order` INT NULL,
  `FK_MetadataTypeID` INT NULL,
  `FK_F_Metadata_Scope` INT NULL,
  `FK_F_ParameterStructure_Type` INT NULL,
  `MD_MinReductionSize` INT NULL,
  `MD_MaxReductionSize` INT NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS f_metadatatype (
  `ID` INT NOT NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS pc_fw_mapping (
  `ID` INT NOT NULL,
  `Formular` TEXT NULL,
  `Scaling` DECIMAL(30,10) NULL,
  `Multiplier` DECIMAL(30,10) NULL,
  `FK_Parameter_extID` INT NULL,
  `FK_F_ParameterID` INT NULL,
  `FK_FirmwareID` INT NULL,
  `FK_PC_FW_Mapping_TypeID` INT NULL,
  `BuildNr` INT NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS pc_fw_mapping_arg (
  `ID` INT NOT NULL,
  `A_Parameter_argID` INT NULL,
  `A_Order` INT NULL,
  `BuildNr` INT NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS pc_fw_mapping_type (
  `ID` INT NOT NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS parameter_def (
  `FK_P_LocalParamID` INT NULL,
  `ID` INT NOT NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS parameter_ext (
  `ID` INT NOT NULL,
  `MinValue` DECIMAL(30,10) NULL,
  `MaxValue` DECIMAL(30,10) NULL,
  `DecimalPlaces` INT NULL,
  `BinaryDigits` INT NULL,
  `FK_Parameter_defID` INT NULL,
  `FK_FirmwareID` INT NULL,
  `LOVPairID` INT NULL,
  `Sec_Visible_Override` TEXT NULL,
  `Sec_Editable_Override` TEXT NULL,
  `P_LPReadonly` TINYINT(1) NULL,
  `FK_P_Transmutation3DRulesID` TEXT NULL,
  `Transmutation3DRulesLimitation` TEXT NULL,
  `FK_P_Visualization3DRulesID` TEXT NULL,
  `Visualization3DRulesLimitation` TEXT NULL,
  `P_RulesVisualization` INT NULL,
  `FK_P_ValueRulesID` TEXT NULL,
  `OptionalPFParameter` TINYINT(1) NULL,
  `UseTrackbar` TINYINT(1) NULL,
  `TrackbarInvertSlider` TINYINT(1) NULL,
  `Sec_DynamicLimit` TEXT NULL,
  `DynamicLimitMinID` INT NULL,
  `DynamicLimitMaxID` INT NULL,
  `ReferenceParameterID` INT NULL,
  `CCLTLimit` TINYINT(1) NULL,
  `TrackbarTitleList` TEXT NULL,
  `BuildNr` INT NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS p_group_mapping (
  `ParameterTableID` INT NULL,
  `ID` INT NOT NULL,
  `ParentID` INT NULL,
  `FK_Param_defID` INT NULL,
  `P_Order` INT NULL,
  `TreeIcon` INT NULL,
  `FK_P_ViewID` INT NULL,
  `FW_Visible` TEXT NULL,
  `P_LocalGroup` TINYINT(1) NULL,
  `P_ShowSubGroups` TINYINT(1) NULL,
  `P_ShowInBaseGroup` TINYINT(1) NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS parameter_type (
  `ID` INT NOT NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS p_rules (
  `ID` INT NOT NULL,
  `FK_FirmwareID` INT NULL,
  `Formular` TEXT NULL,
  `RulesLimitation` TEXT NULL,
  `ValueRuleUnit` TEXT NULL,
  `ValueRuleDescription` TEXT NULL,
  `ValueRuleUnitType` INT NULL,
  `R_Description` TEXT NULL,
  `FK_P_Rules_TypeID` INT NULL,
  `DependencyID` INT NULL,
  `UpdateParameter_extID` INT NULL,
  `Sec_Execute` TEXT NULL,
  `ExecutionLevel` INT NULL,
  `SolveAllRules` TINYINT(1) NULL,
  `CBType_Execute` TEXT NULL,
  `CBType_SecRolesExclude` TEXT NULL,
  `BuildNr` INT NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS p_rules_arg (
  `ID` INT NOT NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS p_securityrole (
  `ID` INT NOT NULL,
  `S_Role_Description` TEXT NULL,
  `S_LD` TINYINT(1) NULL,
  `S_DT` TINYINT(1) NULL,
  `S_LDLevel` INT NULL,
  `S_User` TEXT NULL,
  `S_Pwd` TEXT NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS swsettings (
  `ID` INT NOT NULL,
  `S_Key` INT NULL,
  `S_Name` TEXT NULL,
  `S_Value` TEXT NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS userstick (
  `ID` INT NOT NULL,
  `U_Description` TEXT NULL,
  `U_ShortName` TEXT NULL,
  `U_MaskIndex` INT NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS p_view (
  `ID` INT NOT NULL,
  `V_Description` TEXT NULL,
  `Passwd` TEXT NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS p_firmware_mapping (
  `FK_FirmwareID` INT NOT NULL,
  `FK_Parameter_defID` INT NULL,
  PRIMARY KEY (`FK_FirmwareID`)
);

CREATE TABLE IF NOT EXISTS log (
  `ID` INT NOT NULL,
  `L_Application` TEXT NULL,
  `L_Date` DATETIME NULL,
  `L_Status` INT NULL,
  `L_Type` INT NULL,
  `L_Identifier` TEXT NULL,
  `L_Message` TEXT NULL,
  `L_Details` TEXT NULL,
  `L_Environment` TEXT NULL,
  `L_Object` TEXT NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS p_listofvalues (
  `ID` INT NOT NULL,
  `L_Name` TEXT NULL,
  `L_Shortname` TEXT NULL,
  `L_Value_Dec` DECIMAL(30,10) NULL,
  `L_Value_Bool` TINYINT(1) NULL,
  `L_Value_Byte` BIGINT NULL,
  `L_PairID` INT NULL,
  `L_Order` INT NULL,
  `BuildNr` INT NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS f_parameter_stage (
  `ID` INT NOT NULL,
  `Comment` TEXT NULL,
  `FK_FirmwareID` INT NULL,
  `BuildNr` INT NULL,
  `Mapping_Type` INT NULL,
  `Formular` TEXT NULL,
  `P_Unit` TEXT NULL,
  `P_Description` TEXT NULL,
  `P_GUI_Type` INT NULL,
  `DecimalPlaces` INT NULL,
  `LOVPairID` INT NULL,
  `FK_P_group_mappingID` INT NULL,
  `P_Group_Mapping_Order` INT NULL,
  `DefVal_Dec` DECIMAL(30,10) NULL,
  `DefVal_Bool` TINYINT(1) NULL,
  `P_Sec_Visible` TEXT NULL,
  `P_Sec_Editable` TEXT NULL,
  `H_Short_Text` TEXT NULL,
  `H_Long_Text` TEXT NULL,
  `Textarea` TEXT NULL,
  `Tooltip` TEXT NULL,
  `F_Description` TEXT NULL,
  `Type` CHAR(1) NULL,
  `Signed_Number` CHAR(1) NULL,
  `Bitcount` INT NULL,
  `Bitoffset` INT NULL,
  `Array` CHAR(1) NULL,
  `FK_StructID` INT NULL,
  `F_ParentID` INT NULL,
  `FK_ParametergroupID` INT NULL,
  `P_Order` INT NULL,
  `FK_F_Parameter_Type` INT NULL,
  `FK_P_LocalParamID` INT NULL,
  `LocalParamReadonly` TINYINT(1) NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS c_branding (
  `ID` INT NOT NULL,
  `Branding` INT NULL,
  `B_Name` TEXT NULL,
  `B_Order` INT NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS cb_fw_mapping (
  `FK_ControlboxID` INT NOT NULL,
  `FK_FirmwareID` INT NULL,
  PRIMARY KEY (`FK_ControlboxID`)
);

CREATE TABLE IF NOT EXISTS f_extendedparameterblock (
  `ID` INT NOT NULL,
  `FK_FirmwareID` INT NULL,
  `FK_F_ParameterSetCollectionID` INT NULL,
  `BuildNr` INT NULL,
  `ConfigRevision` TEXT NULL,
  `RawData` LONGBLOB NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS cb_fw_interlocking (
  `ID` INT NOT NULL,
  `FK_ControlBoxID` INT NULL,
  `FK_Base_FirmwareID` INT NULL,
  `FK_Target_FirmwareID` INT NULL,
  `FK_LCL_FirmwareID` INT NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS a_settings (
  `ID` INT NOT NULL,
  `FK_C_CustomerID` INT NULL,
  `ApplicationIDs` INT NULL,
  `A_Key` INT NULL,
  `A_Value` TEXT NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS f_testsetcollection (
  `ID` INT NOT NULL,
  `FK_CustomerID` INT NULL,
  `FK_ControlBoxID` INT NULL,
  `FK_FirmwareID` INT NULL,
  `S_Description` TEXT NULL,
  `S_Name` TEXT NULL,
  `S_ToolTip` TEXT NULL,
  `BuildNr` INT NULL,
  `Branding` INT NULL,
  `CustomStationID` TEXT NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS PCCDummy (
  `ID` INT NOT NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS ComparerElement (
  `ID` INT NOT NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS HeaderElement (
  `ID` INT NOT NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS ConversionElement (
  `ID` INT NOT NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS ParamSetModificationFile (
  `OptionalModification` TINYINT(1) NULL
);

CREATE TABLE IF NOT EXISTS ParamSetModificationParameter (
  `PCParameterCommonID` INT NOT NULL,
  `Description` TEXT NULL,
  `ArrayIndex` INT NULL,
  `ArrayIndex_X` INT NULL,
  `ArrayIndex_Y` INT NULL,
  `P_Value` TEXT NULL,
  `OptionalModification` TINYINT(1) NULL,
  PRIMARY KEY (`PCParameterCommonID`)
);

CREATE DATABASE IF NOT EXISTS config_store;
USE config_store;

CREATE TABLE IF NOT EXISTS config (
  `ID` INT NOT NULL,
  `CTMin` TEXT NULL,
  `CTMax` TEXT NULL,
  `ConfigRevision` TEXT NULL,
  `SourceDB` TEXT NULL,
  `Description` TEXT NULL,
  `Description2` TEXT NULL,
  `Active` TINYINT(1) NULL,
  PRIMARY KEY (`ID`)
);

CREATE TABLE IF NOT EXISTS configdata (
  `ID` INT NOT NULL,
  `FK_ConfigID` INT NULL,
  `ParameterConfig` LONGBLOB NULL,
  `ParameterHelp` LONGBLOB NULL,
  `Firmware` LONGBLOB NULL,
  PRIMARY KEY (`ID`)
);

