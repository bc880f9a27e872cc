' Declares the contract for a component that builds a byte image from parameter values for a
' chosen configuration Version and parses such images back into values. It also exposes
' per-version parameter definitions and converts value sets between versions. Almost every member
' takes a Version that selects the definition set to use, and the Build, Parse, check and convert
' calls return Boolean success while reporting messages through a ByRef list of strings.
Imports GarroVik.Communication.Utilities

Namespace GarroVik.Communication
Public Interface IFactoryParameter

    ReadOnly Property FactoryConfigVersion As Version
    ReadOnly Property SupportedVersions As List(Of Version)
    ''' <summary>
    ''' Definitions are keyed first by Version and then by integer parameter ID, held in a
    ''' SortedList that keeps the IDs in ascending order.
    ''' </summary>
    ReadOnly Property ParameterSetDefinitions As LazyDictionary(Of Version, SortedList(Of Integer, SParameterDefinition))
    ''' <summary>
    ''' Holds the same key shape as ParameterSetDefinitions, but in an unordered Dictionary.
    ''' </summary>
    ReadOnly Property ParameterSetDefinitionsDict As LazyDictionary(Of Version, Dictionary(Of Integer, SParameterDefinition))
    ''' <summary>
    ''' A parameterized read-only property, so each Version can give a different answer.
    ''' </summary>
    ReadOnly Property HasResponsibilityFilter(oVersion As Version) As Boolean
    Function getResponsibilityFilterList(oVersion As Version) As List(Of String)
    ReadOnly Property PData As Byte()

    Function GetParameterDefinition(oConfigVersion As Version, iID As Integer) As SParameterDefinition
    Function GetFactoryImageSize(ByVal oConfigRev As Version) As Integer


    ''' <summary>
    ''' The Build overloads differ mainly in the values merged in: Decimal PC values, Long FW
    ''' values, or raw Byte() values. The image is passed ByRef, so an implementation may replace
    ''' the caller's array rather than only fill it.
    ''' </summary>
    Function Build(ByVal oConfigVersion As Version,
                   ByRef btEEPROMImage() As Byte,
                   ByVal dictMergePCParameter As Dictionary(Of Integer, Decimal),
                   ByVal dictMergeFWParameter As Dictionary(Of Integer, Long),
                   ByRef lstErrors As List(Of String)) As Boolean


    Function Build(ByVal oConfigVersion As Version,
                   ByRef btEEPROMImage() As Byte,
                   ByVal dictMergeFWParameter As Dictionary(Of Integer, Long),
                   ByRef lstErrors As List(Of String)) As Boolean


    Function Build(ByVal oConfigVersion As Version,
                   ByRef btEEPROMImage() As Byte,
                   ByVal dictMergeFWParameter As Dictionary(Of Integer, Byte()),
                   ByRef lstErrors As List(Of String)) As Boolean

    ''' <summary>
    ''' VB requires the Optional merge flag to come after all required parameters.
    ''' </summary>
    Function Build(ByVal oConfigVersion As Version,
                   ByRef btEEPROMImage() As Byte,
                   ByVal dictMergePCParameter As Dictionary(Of Integer, Decimal),
                   ByRef lstErrors As List(Of String),
                   Optional bMergeUploadedImage As Boolean = False) As Boolean


    ''' <summary>
    ''' The Optional ByRef result dictionary defaults to Nothing, so callers that only need the
    ''' Boolean result and the error list can leave it out.
    ''' </summary>
    Function Parse(ByVal oConfigVersion As Version,
                   ByVal btEEPROM() As Byte,
                   ByRef lstErrors As List(Of String),
                   Optional ByRef dictParsedPCValues As Dictionary(Of Integer, Decimal) = Nothing,
                   Optional includePseudoPCParameter As Boolean = False) As Boolean


    Function CheckParameterStructure(ByVal oConfigVersion As Version,
                                     ByVal dictPCParameter As Dictionary(Of Integer, Decimal),
                                     ByRef lstErrors As List(Of String)) As Boolean

    ''' <summary>
    ''' The version read from the image comes back through the ByRef argument, and the Boolean
    ''' reports whether it could be read.
    ''' </summary>
    Function GetMFTHeaderConfigVersion(ByVal btEEPROM() As Byte, ByRef oConfigRev As Version) As Boolean


    Function ConvertParameterImage(ByVal oSourceConfigVersion As Version,
                                   ByVal dictSourcePCValues As Dictionary(Of Integer, Decimal),
                                   ByVal oTargetConfigVersion As Version,
                                   ByRef dictParsedPCValues As Dictionary(Of Integer, Decimal),
                                   ByRef missingParameter As List(Of Integer),
                                   ByRef lstErrors As List(Of String)) As Boolean


    ''' <summary>
    ''' Unlike the overload above, this one also takes a dictionary of PC values that can supply
    ''' missing parameters or be merged in. IDs that are still missing are returned in
    ''' missingParameter.
    ''' </summary>
    Function ConvertParameterImage(ByVal oSourceConfigVersion As Version,
                                   ByVal dictSourcePCValues As Dictionary(Of Integer, Decimal),
                                   ByVal oTargetConfigVersion As Version,
                                   ByVal dictMissingOrMergePCParameter As Dictionary(Of Integer, Decimal),
                                   ByRef dictParsedPCValues As Dictionary(Of Integer, Decimal),
                                   ByRef missingParameter As List(Of Integer),
                                   ByRef lstErrors As List(Of String)) As Boolean

End Interface
End Namespace
