/*
 * Declares, outside any namespace, a factory parameter set handled per configuration Version. It
 * covers which versions are supported, the parameter definitions for each, and conversion between
 * an EEPROM image and a map from parameter ID to value. Build writes values into an image, Parse
 * reads them back, and ConvertParameterImage moves values from one version's layout to another's.
 */
using GarroVik.Communication.Utilities;
using System;
using System.Collections.Generic;
using GarroVik.Communication.LIN.ParameterImage;

public interface IFactoryParameter
{
    Version FactoryConfigVersion { get; }

    List<Version> SupportedVersions { get; }

    Dictionary<int, long> Payload { get; }
    byte[] PData { get; }

    /// <summary>
    /// These are two views of the definitions per Version: a SortedList ordered by parameter ID,
    /// and a Dictionary for lookup by ID.
    /// </summary>
    LazyDictionary<Version, SortedList<int, SParameterDefinition>> ParameterSetDefinitions { get; }
    LazyDictionary<Version, Dictionary<int, SParameterDefinition>> ParameterSetDefinitionsDict { get; }

    bool IsConfigRevisionSupported(Version oConfigVersion);
    bool HasResponsibilityFilter(Version oVersion);
    List<string> getResponsibilityFilterList(Version oVersion);
    SParameterDefinition GetParameterDefinition(Version oConfigVersion, int iID);
    int GetFactoryImageSize(Version oConfigRev);
    bool Build(Version oConfigVersion, out byte[] btEEPROMImage, Dictionary<int, decimal> dictMergePCParameter, Dictionary<int, long> dictMergeFWParameter, out List<string> lstErrors);
    bool Build(Version oConfigVersion, out byte[] btEEPROMImage, Dictionary<int, long> dictMergeFWParameter, out List<string> lstErrors);
    /// <summary>
    /// This overload takes the image by ref, so it works on an array the caller passes in. The
    /// other Build forms deliver the image through out.
    /// </summary>
    bool Build(Version oConfigVersion, ref byte[] btEEPROMImage, Dictionary<int, byte[]> dictMergeFWParameter, out List<string> lstErrors);
    bool Build(Version oConfigVersion, out byte[] btEEPROMImage, Dictionary<int, decimal> dictMergePCParameter, out List<string> lstErrors, bool bMergeUploadedImage = false);
    bool Parse(Version oConfigVersion, byte[] btEEPROM, out List<string> lstErrors, out Dictionary<int, decimal> dictParsedPCValues, bool includePseudoPCParameter = false);
    bool CheckParameterStructure(Version oConfigVersion, Dictionary<int, decimal> dictPCParameter, out List<string> lstErrors);
    bool GetMFTHeaderConfigVersion(byte[] btEEPROM, out Version oConfigRev);
    bool ConvertParameterImage(Version oSourceConfigVersion, Dictionary<int, decimal> dictSourcePCValues, Version oTargetConfigVersion, out Dictionary<int, decimal> dictParsedPCValues, out List<int> missingParameter, out List<string> lstErrors);
    /// <summary>
    /// This form adds dictMissingOrMergePCParameter to the inputs. Both forms report parameter IDs
    /// through missingParameter.
    /// </summary>
    bool ConvertParameterImage(Version oSourceConfigVersion, Dictionary<int, decimal> dictSourcePCValues, Version oTargetConfigVersion, Dictionary<int, decimal> dictMissingOrMergePCParameter, out Dictionary<int, decimal> dictParsedPCValues, out List<int> missingParameter, out List<string> lstErrors);
}
