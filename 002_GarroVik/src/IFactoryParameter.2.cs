/*
 * Declares how a factory parameter image is built from parameter values and parsed back, keyed by
 * the config version of the image. Per-version definitions live in two LazyDictionary lookups, one
 * sorted by id and one a plain dictionary. GetParameterDefinition, GetFactoryImageSize and
 * IsConfigRevisionSupported answer per-version questions. Build takes PC values as decimal and
 * firmware values as long or raw bytes, Parse returns decimal values, and both report problems
 * through lstErrors. GetMFTHeaderConfigVersion reads a config version out of an existing image.
 */
using GarroVik.Communication.LIN.ParameterImage;
using GarroVik.Communication.Utilities;
using System;
using System.Collections.Generic;

/// <summary>
/// Interface for building and parsing factory parameter images
/// </summary>
public interface IFactoryParameter
{
    Version FactoryConfigVersion
    {
        get;
    }

    List<Version> SupportedVersions
    {
        get;
    }

    Dictionary<int, long> Payload
    {
        get;
    }

    byte[] PData
    {
        get;
    }

    LazyDictionary<Version, SortedList<int, SParameterDefinition>> ParameterSetDefinitions
    {
        get;
    }

    LazyDictionary<Version, Dictionary<int, SParameterDefinition>> ParameterSetDefinitionsDict
    {
        get;
    }

    bool IsConfigRevisionSupported (Version oConfigVersion);

    bool HasResponsibilityFilter (Version oVersion);

    List<string> getResponsibilityFilterList (Version oVersion);

    SParameterDefinition GetParameterDefinition (Version oConfigVersion, int iID);

    int GetFactoryImageSize (Version oConfigRev);

    bool Build (Version oConfigVersion, out byte[] btEEPROMImage, Dictionary<int, decimal> dictMergePCParameter, Dictionary<int, long> dictMergeFWParameter, out List<string> lstErrors);
    bool Build (Version oConfigVersion, out byte[] btEEPROMImage, Dictionary<int, long> dictMergeFWParameter, out List<string> lstErrors);
    /// <summary>
    /// Unlike the other overloads, the image is passed by ref, so the caller's existing array goes
    /// in and the variable may come back replaced.
    /// </summary>
    bool Build (Version oConfigVersion, ref byte[] btEEPROMImage, Dictionary<int, byte[]> dictMergeFWParameter, out List<string> lstErrors);
    bool Build (Version oConfigVersion, out byte[] btEEPROMImage, Dictionary<int, decimal> dictMergePCParameter, out List<string> lstErrors, bool bMergeUploadedImage = false);

    bool Parse (Version oConfigVersion, byte[] btEEPROM, out List<string> lstErrors, out Dictionary<int, decimal> dictParsedPCValues, bool includePseudoPCParameter = false);

    bool CheckParameterStructure (Version oConfigVersion, Dictionary<int, decimal> dictPCParameter, out List<string> lstErrors);

    bool GetMFTHeaderConfigVersion (byte[] btEEPROM, out Version oConfigRev);

    bool ConvertParameterImage (Version oSourceConfigVersion, Dictionary<int, decimal> dictSourcePCValues, Version oTargetConfigVersion, out Dictionary<int, decimal> dictParsedPCValues, out List<int> missingParameter, out List<string> lstErrors);
    /// <summary>
    /// This takes an extra dictionary of PC values beside the source values, which the overload
    /// above lacks.
    /// </summary>
    bool ConvertParameterImage (Version oSourceConfigVersion, Dictionary<int, decimal> dictSourcePCValues, Version oTargetConfigVersion, Dictionary<int, decimal> dictMissingOrMergePCParameter, out Dictionary<int, decimal> dictParsedPCValues, out List<int> missingParameter, out List<string> lstErrors);
}
