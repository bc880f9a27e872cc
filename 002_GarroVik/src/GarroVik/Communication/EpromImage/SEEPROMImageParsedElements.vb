Namespace GarroVik.Communication.EpromImage
  ''' <summary>
  ''' Contains configuration and metadata that has been read out from a programmed firmware in the UC. Can be compared whith
  ''' a image file later to check if both are equal or has been changed
  ''' </summary>
  <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
  Public Structure SEEPROMImageParsedElements
        ''' <summary>
        ''' Fields named as in SEEPROMImageBuildElements have the same types. FirmwareIdentity,
        ''' PointerToMftCRC, ConfigVersionApplicable and the fields from AlignmentLimit on exist
        ''' only here.
        ''' </summary>
        Public ImageType As clsHardwareInfo.enFWParameterGroupType

        'Meta-data
        Public FirmwareIdentity As SFirmwareIdentity
        Public PointerToMftCRC As Int32
        Public PointerToOverAllCRC As Int32
        ''' <summary>
        ''' This is Nothing in a default instance, as Version is a class.
        ''' </summary>
        Public ConfigVersion As Version
        Public ConfigBuild As Int32
        Public ConfigVersionApplicable As Boolean
        Public Password As Int32
        Public Branding As Int32

        'PayloadData
        Public PointerToPayloadDataStart As Int32

        'RestMetaData
        Public PointerToMetadataStart As Int32
        Public AlignmentLimit As Int32
        Public AlignmentModel As clsHardwareInfo.enAlignmentModel
        Public ImageVersion As Int32
        Public EpromImageSize As Int32
        Public OverallCrc As Int32

    End Structure
End Namespace
