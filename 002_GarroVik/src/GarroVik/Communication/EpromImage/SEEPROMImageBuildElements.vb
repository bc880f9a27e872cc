Namespace GarroVik.Communication.EpromImage
  ''' <summary>
  ''' Contains all configuration and metadata that is to be written into a binary image file which later gets
  ''' programmed via Cyclone programmer
  ''' </summary>
  <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
  Public Structure SEEPROMImageBuildElements
        Public ImageType As clsHardwareInfo.enFWParameterGroupType

        'Meta-data
        Public PointerToOverAllCRC As Int32
        ''' <summary>
        ''' Version is a class, so ConfigVersion is Nothing in a default instance until set.
        ''' </summary>
        Public ConfigVersion As Version
        Public ConfigBuild As Int32
        Public Password As Int32
        Public Branding As Int32

        'PayloadData
        Public PointerToPayloadDataStart As Int32

        'RestMetaData
        Public PointerToMetadataStart As Int32
    End Structure

End Namespace
