using System.Collections.Generic;
using GarroVik.Communication.UART.DataTypes.Parameter;

namespace GarroVik.Communication.UART.Parameter
{
    /// <summary>
    /// Provides translation string accessor for factory parameters and error codes.
    /// </summary>
    public static class FactoryPCParameterTranslationStrings
    {
        public enum Language
        {
            English,
            German
        }

        /// <summary>
        /// Shared by all callers; changing it switches every later lookup.
        /// </summary>
        public static Language CurrentLanguage { get; set; } = Language.English;

        /// <summary>
        /// Each array holds English at index 0 and German at index 1; both entries must be present.
        /// </summary>
        static readonly Dictionary<EFactoryPCParameterID, string[]> _parameterTranslations = new Dictionary<EFactoryPCParameterID, string[]>
        {
            { EFactoryPCParameterID.PC17000_DUMMY1, new[] { "Dummy1", "Dummy1" } },
            { EFactoryPCParameterID.PC17001_DUMMY2, new[] { "Dummy2", "Dummy2" } },
        };

        static readonly Dictionary<int, string[]> _errorTranslations = new Dictionary<int, string[]>
        {
            { 0, new[] { "OK", "OK" } },
            { 1, new[] { "ERROR 1", "ERROR 1" } },
        };

        /// <summary>
        /// Returns the translation string for a factory parameter ID in the current language.
        /// </summary>
        public static string Get(EFactoryPCParameterID key)
        {
            if (_parameterTranslations.TryGetValue(key, out var translations))
                return CurrentLanguage == Language.German ? translations[1] : translations[0];
            // Unknown IDs return the key in brackets instead of throwing, so missing texts show up
            // on screen.
            return $"[{key}]";
        }

        /// <summary>
        /// Returns the translation string for an error code in the current language.
        /// </summary>
        public static string GetError(int key)
        {
            if (_errorTranslations.TryGetValue(key, out var translations))
                return CurrentLanguage == Language.German ? translations[1] : translations[0];
            // Unknown error codes come back as the number in brackets, e.g. "[7]".
            return $"[{key}]";
        }

    }
}
