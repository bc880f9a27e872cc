/*
 * Builds the product tables for all XCP boxes by asking the UART, LIN and CAN box classes for
 * theirs and merging them, in that order, into three new dictionaries. Merge only adds keys that
 * are not present yet, so on any clash the entry from the earlier table wins.
 */
using System.Collections.Generic;
using GarroVik.Communication.Base.DataTypes;

namespace GarroVik.Communication.Base.CB
{
    public partial class ControlBoxXCP
    {
        /// <summary>
        /// Products of all XCP boxes: the tables of the UART, LIN and CAN box classes, merged in that order
        /// (a name, product type or device already taken is kept from the first table).
        /// </summary>
        public static new Dictionary<EDevice, SProduct> GetSupportedProducts(out Dictionary<string, EDevice> dicSupportedCBNameEnum, out Dictionary<EInternalProductType, Dictionary<EInternalProductVariant, List<SDeviceDisplay>>> dicSupportedCBVariantName)
        {
            Dictionary<EDevice, SProduct> dicProducts = new Dictionary<EDevice, SProduct>();
            dicSupportedCBNameEnum = new Dictionary<string, EDevice>();
            dicSupportedCBVariantName = new Dictionary<EInternalProductType, Dictionary<EInternalProductVariant, List<SDeviceDisplay>>>();

            // The same out variables are reused for each call; Merge copies their entries before
            // the next call replaces them.
            Merge(UART.Base.UnknownXCPOnUARTControlbox.GetSupportedProducts(out Dictionary<string, EDevice> dicNames, out var dicVariants), dicNames, dicVariants, dicProducts, dicSupportedCBNameEnum, dicSupportedCBVariantName);
            Merge(LIN.Base.UnknownXCPOnLINControlbox.GetSupportedProducts(out dicNames, out dicVariants), dicNames, dicVariants, dicProducts, dicSupportedCBNameEnum, dicSupportedCBVariantName);
            Merge(CAN.Base.UnknownXCPOnCANControlbox.GetSupportedProducts(out dicNames, out dicVariants), dicNames, dicVariants, dicProducts, dicSupportedCBNameEnum, dicSupportedCBVariantName);
            return dicProducts;
        }

        /// <summary>
        /// For variants only the product type key is compared: a later table's inner dictionary for
        /// a type already present is dropped whole rather than merged, and inner dictionaries are
        /// added by reference, not copied.
        /// </summary>
        private static void Merge(Dictionary<EDevice, SProduct> dicProductsFrom, Dictionary<string, EDevice> dicNamesFrom, Dictionary<EInternalProductType, Dictionary<EInternalProductVariant, List<SDeviceDisplay>>> dicVariantsFrom,
            Dictionary<EDevice, SProduct> dicProducts, Dictionary<string, EDevice> dicNames, Dictionary<EInternalProductType, Dictionary<EInternalProductVariant, List<SDeviceDisplay>>> dicVariants)
        {
            foreach (KeyValuePair<EDevice, SProduct> kvp in dicProductsFrom)
            {
                if (!dicProducts.ContainsKey(kvp.Key)) dicProducts.Add(kvp.Key, kvp.Value);
            }
            foreach (KeyValuePair<string, EDevice> kvp in dicNamesFrom)
            {
                if (!dicNames.ContainsKey(kvp.Key)) dicNames.Add(kvp.Key, kvp.Value);
            }
            foreach (var kvp in dicVariantsFrom)
            {
                if (!dicVariants.ContainsKey(kvp.Key)) dicVariants.Add(kvp.Key, kvp.Value);
            }
        }
    }
}
