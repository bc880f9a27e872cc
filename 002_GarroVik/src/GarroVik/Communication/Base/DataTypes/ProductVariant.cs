/*
 * Answers lookups for product variants. GetProductVariantRegister builds the list of variants an
 * internal product type offers, each with a product-specific display name. GetProductVariant
 * returns the same variant values per type without names. The overload of
 * GetProductVariantAsString that takes an EInternalProductType looks a variant up in that
 * register. The overload that takes an EProductType instead casts the variant's numeric value into
 * a product-specific enum to find its name. Nothing is cached or shared, so every call builds a
 * new list and callers may change the result freely.
 */
namespace GarroVik.Communication.Base.DataTypes
{
    #region Using

    using System.Collections.Generic;
    using System.ComponentModel;

    #endregion Using

    /// <summary>
    /// Converts product types with string formatting
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class ProductVariant
    {
        /// <summary>
        /// Gets the product variant register.
        /// </summary>
        /// <param name="o">The o.</param>
        /// <returns></returns>
        public static List<SProductVariant> GetProductVariantRegister(EInternalProductType o)
        {
            // Every list starts with a STANDARD entry named "STANDARD". Cases that only add
            // entries append after it, so STANDARD stays at index 0 and keeps the generic name.
            List<SProductVariant> lRtn = new List<SProductVariant>
            {
                { new SProductVariant(EInternalProductVariant.STANDARD, "STANDARD") }
            };
            // LOGICDRIVE, LOGICDRIVE_KB and every type not listed below keep just the single
            // STANDARD entry.
            switch (o)
            {
                // Flex_C yields three entries: STANDARD, COMPACT_ECO named "FLEXC_TP" and
                // COMPACT_ECO_PLUS named "FLEXC_MERCURY".
                case EInternalProductType.Flex_C:
                    lRtn.Add(new SProductVariant(EInternalProductVariant.COMPACT_ECO, "FLEXC_TP"));
                    lRtn.Add(new SProductVariant(EInternalProductVariant.COMPACT_ECO_PLUS, "FLEXC_MERCURY"));
                    break;

                case EInternalProductType.LIBERTY:
                    // The list is replaced rather than extended, so STANDARD gets the product's
                    // own name, "LIBERTYCONTROL_BASIC", instead of "STANDARD".
                    lRtn = new List<SProductVariant>
                    {
                        { new SProductVariant(EInternalProductVariant.STANDARD, "LIBERTYCONTROL_BASIC") },
                        { new SProductVariant(EInternalProductVariant.COMPACT_ECO, "LIBERTYCONTROL_HM") },
                        { new SProductVariant(EInternalProductVariant.COMPACT_ECO_PLUS, "LIBERTYCONTROL_PLUS") }
                    };
                    break;

                // COMPACT_3 and COMPACT_2 share one set of four entries, whose names equal the
                // variant enum names.
                case EInternalProductType.COMPACT_3:
                case EInternalProductType.COMPACT_2:
                    lRtn.Add(new SProductVariant(EInternalProductVariant.COMPACT_ECO, "COMPACT_ECO"));
                    lRtn.Add(new SProductVariant(EInternalProductVariant.COMPACT_ECO_PLUS, "COMPACT_ECO_PLUS"));
                    lRtn.Add(new SProductVariant(EInternalProductVariant.COMPACT_SINGLE_HALL, "COMPACT_SINGLE_HALL"));
                    break;

                // These are the same variant values as the compact types, but with different
                // names. The meaning of a variant value is therefore only clear together with its
                // product type.
                case EInternalProductType.SMART_2:
                    lRtn.Add(new SProductVariant(EInternalProductVariant.COMPACT_ECO, "SMART_PLUS"));
                    lRtn.Add(new SProductVariant(EInternalProductVariant.COMPACT_ECO_PLUS, "SMART_KB"));
                    lRtn.Add(new SProductVariant(EInternalProductVariant.COMPACT_SINGLE_HALL, "SMART_KB_PLUS"));
                    break;

                case EInternalProductType.CBCKB:
                    lRtn.Add(new SProductVariant(EInternalProductVariant.COMPACT_ECO, "CBCKB_ECO"));
                    lRtn.Add(new SProductVariant(EInternalProductVariant.COMPACT_ECO_PLUS, "CBCKB_ECO_PLUS"));
                    break;

                case EInternalProductType.SMART_NEO:
                case EInternalProductType.SMART_NEO_PRO:
                case EInternalProductType.SMART_NEO_2G:
                case EInternalProductType.SMART_NEO_PRO_2G:
                    // Clear drops the default STANDARD entry so that it can be added again under
                    // the name "SMART_NEO". All four SMART_NEO types get the same list.
                    lRtn.Clear();
                    lRtn.Add(new SProductVariant(EInternalProductVariant.STANDARD, "SMART_NEO"));
                    lRtn.Add(new SProductVariant(EInternalProductVariant.COMPACT_ECO, "SMART_NEO_OV"));
                    lRtn.Add(new SProductVariant(EInternalProductVariant.COMPACT_ECO_PLUS, "SMART_NEO_KB"));
                    lRtn.Add(new SProductVariant(EInternalProductVariant.COMPACT_SINGLE_HALL, "SMART_NEO_SGA"));
                    break;

                // These two cases behave exactly like default and return only STANDARD.
                case EInternalProductType.LOGICDRIVE:
                    break;
                case EInternalProductType.LOGICDRIVE_KB:
                    break;
                default:
                    break;
            }
            return lRtn;
        }

        /// <summary>
        /// Gets the product variant.
        /// </summary>
        /// <param name="o">The o.</param>
        /// <returns></returns>
        public static List<EInternalProductVariant> GetProductVariant(EInternalProductType o)
        {
            // For each product type, the variant values here match those of
            // GetProductVariantRegister in the same order. A product or variant added to one
            // method must also be added to the other, or the two lists disagree.
            List<EInternalProductVariant> lRtn = new List<EInternalProductVariant>
            {
                { EInternalProductVariant.STANDARD }
            };
            switch (o)
            {
                case EInternalProductType.Flex_C:
                    lRtn.Add(EInternalProductVariant.COMPACT_ECO);
                    lRtn.Add(EInternalProductVariant.COMPACT_ECO_PLUS);
                    break;

                case EInternalProductType.LIBERTY:
                    // Clearing and adding STANDARD again gives the same list as appending would.
                    // It mirrors how the register handles LIBERTY.
                    lRtn.Clear();
                    lRtn.Add(EInternalProductVariant.STANDARD);
                    lRtn.Add(EInternalProductVariant.COMPACT_ECO);
                    lRtn.Add(EInternalProductVariant.COMPACT_ECO_PLUS);
                    break;

                case EInternalProductType.COMPACT_3:
                case EInternalProductType.COMPACT_2:
                    lRtn.Add(EInternalProductVariant.COMPACT_ECO);
                    lRtn.Add(EInternalProductVariant.COMPACT_ECO_PLUS);
                    lRtn.Add(EInternalProductVariant.COMPACT_SINGLE_HALL);
                    break;

                case EInternalProductType.SMART_2:
                    lRtn.Add(EInternalProductVariant.COMPACT_ECO);
                    lRtn.Add(EInternalProductVariant.COMPACT_ECO_PLUS);
                    lRtn.Add(EInternalProductVariant.COMPACT_SINGLE_HALL);
                    break;

                case EInternalProductType.CBCKB:
                    lRtn.Add(EInternalProductVariant.COMPACT_ECO);
                    lRtn.Add(EInternalProductVariant.COMPACT_ECO_PLUS);
                    break;

                case EInternalProductType.SMART_NEO:
                case EInternalProductType.SMART_NEO_PRO:
                case EInternalProductType.SMART_NEO_2G:
                case EInternalProductType.SMART_NEO_PRO_2G:
                    lRtn.Clear();
                    lRtn.Add(EInternalProductVariant.STANDARD);
                    lRtn.Add(EInternalProductVariant.COMPACT_ECO);
                    lRtn.Add(EInternalProductVariant.COMPACT_ECO_PLUS);
                    lRtn.Add(EInternalProductVariant.COMPACT_SINGLE_HALL);
                    break;

                case EInternalProductType.LOGICDRIVE:
                    break;
                case EInternalProductType.LOGICDRIVE_KB:
                    break;
                default:
                    break;
            }
            return lRtn;
        }

        /// <summary>
        /// Gets the product variant as string.
        /// </summary>
        /// <param name="oProductType">Type of the product.</param>
        /// <param name="oProductVariant">The product variant.</param>
        /// <returns></returns>
        public static string GetProductVariantAsString(EProductType oProductType, EInternalProductVariant oProductVariant)
        {
            // Every branch of the switch overwrites this value, so the empty string is never
            // returned as-is.
            string sRtn = "";
            switch (oProductType)
            {
                case EProductType.HSTOUCH:
                    // The cast keeps the numeric value and reads it as a product-specific enum.
                    // IsDefined checks whether that enum has a member with that value; if so, that
                    // member's name is returned. Otherwise the generic enum's ToString is used,
                    // which gives the member name, or the number when EInternalProductVariant
                    // itself has no member for it. The cases below follow the same pattern, each
                    // with its own enum.
                    if (System.Enum.IsDefined(typeof(EInternalProductVariant_HSTouch), (EInternalProductVariant_HSTouch)oProductVariant))
                    {
                        sRtn = System.Enum.GetName(typeof(EInternalProductVariant_HSTouch), (EInternalProductVariant_HSTouch)oProductVariant);
                    }
                    else
                    {
                        sRtn = oProductVariant.ToString();
                    }
                    break;

                case EProductType.COMPACT_3:
                // COMPACT_3 and COMPACT_2 resolve names through the same enum, as they do in the
                // register.
                case EProductType.COMPACT_2:
                    if (System.Enum.IsDefined(typeof(EInternalProductVariant_COMPACT), (EInternalProductVariant_COMPACT)oProductVariant))
                    {
                        sRtn = System.Enum.GetName(typeof(EInternalProductVariant_COMPACT), (EInternalProductVariant_COMPACT)oProductVariant);
                    }
                    else
                    {
                        sRtn = oProductVariant.ToString();
                    }
                    break;

                case EProductType.CBCKB:
                    if (System.Enum.IsDefined(typeof(EInternalProductVariant_CBCKB), (EInternalProductVariant_CBCKB)oProductVariant))
                    {
                        sRtn = System.Enum.GetName(typeof(EInternalProductVariant_CBCKB), (EInternalProductVariant_CBCKB)oProductVariant);
                    }
                    else
                    {
                        sRtn = oProductVariant.ToString();
                    }
                    break;

                case EProductType.Flex_C:
                    if (System.Enum.IsDefined(typeof(EInternalProductVariant_Flex_C), (EInternalProductVariant_Flex_C)oProductVariant))
                    {
                        sRtn = System.Enum.GetName(typeof(EInternalProductVariant_Flex_C), (EInternalProductVariant_Flex_C)oProductVariant);
                    }
                    else
                    {
                        sRtn = oProductVariant.ToString();
                    }
                    break;

                case EProductType.LIBERTY:
                    if (System.Enum.IsDefined(typeof(EInternalProductVariant_Liberty), (EInternalProductVariant_Liberty)oProductVariant))
                    {
                        sRtn = System.Enum.GetName(typeof(EInternalProductVariant_Liberty), (EInternalProductVariant_Liberty)oProductVariant);
                    }
                    else
                    {
                        sRtn = oProductVariant.ToString();
                    }
                    break;

                case EProductType.SMART_2:
                    if (System.Enum.IsDefined(typeof(EInternalProductVariant_SMART), (EInternalProductVariant_SMART)oProductVariant))
                    {
                        sRtn = System.Enum.GetName(typeof(EInternalProductVariant_SMART), (EInternalProductVariant_SMART)oProductVariant);
                    }
                    else
                    {
                        sRtn = oProductVariant.ToString();
                    }
                    break;

                case EProductType.SMART_NEO:
                // All four SMART_NEO product types share one enum for variant names.
                case EProductType.SMART_NEO_PRO:
                case EProductType.SMART_NEO_V2:
                case EProductType.SMART_NEO_PRO_V2:
                    if (System.Enum.IsDefined(typeof(EInternalProductVariant_SMARTneo), (EInternalProductVariant_SMARTneo)oProductVariant))
                    {
                        sRtn = System.Enum.GetName(typeof(EInternalProductVariant_SMARTneo), (EInternalProductVariant_SMARTneo)oProductVariant);
                    }
                    else
                    {
                        sRtn = oProductVariant.ToString();
                    }
                    break;

                case EProductType.SMART_NEO_3G:
                    // For SMART_NEO_3G only STANDARD is named through the SMART enum, not a
                    // SMART_NEO one. Every other value uses the generic enum's ToString.
                    if (oProductVariant == EInternalProductVariant.STANDARD)
                    {
                        sRtn = System.Enum.GetName(typeof(EInternalProductVariant_SMART), (EInternalProductVariant_SMART)oProductVariant);
                    }
                    else
                    {
                        sRtn = oProductVariant.ToString();
                    }
                    break;

                case EProductType.DMUI_TOUCH_BASIC:
                case EProductType.DMUI_TOUCH_COMFORT:
                    // For the DMUI touch types, any variant other than STANDARD is written as its
                    // number. For example, a variant with value 3 becomes "3", not a name.
                    if (oProductVariant == EInternalProductVariant.STANDARD)
                    {
                        sRtn = "STANDARD";
                    }
                    else
                    {
                        sRtn = ((int)oProductVariant).ToString();
                    }
                    break;

                default:

                    // Product types without their own case are handled like the DMUI types:
                    // "STANDARD" or the variant's numeric value as text.
                    if (oProductVariant == EInternalProductVariant.STANDARD)
                    {
                        sRtn = "STANDARD";
                    }
                    else
                    {
                        System.Enum.IsDefined(typeof(EInternalProductVariantCombined), (EInternalProductVariantCombined)oProductVariant);

                        sRtn = ((int)oProductVariant).ToString();
                    }
                    break;
            }
            return sRtn;
        }

        /// <summary>
        /// Gets the product variant as string.
        /// </summary>
        /// <param name="oProductVariant">The product variant.</param>
        /// <returns></returns>
        public static string GetProductVariantAsString(EInternalProductType oProductType, EInternalProductVariant oProductVariant)
        {
            // The generic enum name is the fallback, used when the type's register has no such
            // variant. For example, COMPACT_SINGLE_HALL for Flex_C returns its enum name.
            string sRtn = oProductVariant.ToString();
            // A fresh register is built on every call. Each type lists a variant at most once, so
            // the first match is the only match. For example, LIBERTY with COMPACT_ECO returns
            // "LIBERTYCONTROL_HM".
            foreach (SProductVariant o in ProductVariant.GetProductVariantRegister(oProductType))
            {
                if (o.ProductVariant == oProductVariant)
                {
                    sRtn = o.Name;
                    break;
                }
            }
            return sRtn;
        }

        /// <summary>
        /// Struct to hold product variants
        /// </summary>
        public struct SProductVariant
        {
            /// <summary>
            /// The product variant
            /// </summary>
            public EInternalProductVariant ProductVariant;

            /// <summary>
            /// Name of Modul (ECO => HSTouch ECO)
            /// </summary>
            public string Name;

            /// <summary>
            /// Number of MF Channels
            /// </summary>
            public int MFChannels;

            /// <summary>
            /// Initializes a new instance of the <see cref="SProductVariant"/> struct.
            /// </summary>
            /// <param name="oProductVariant">The product variant.</param>
            /// <param name="iNumberOfMFChannels">The number of MF channels.</param>
            /// <param name="sName">Name of the s.</param>
            public SProductVariant(EInternalProductVariant oProductVariant, int iNumberOfMFChannels, string sName)
            {
                // Use this constructor when the channel count is known. The register methods above
                // never call it.
                this.ProductVariant = oProductVariant;
                this.Name = sName;
                this.MFChannels = iNumberOfMFChannels;
            }

            /// <summary>
            /// Initializes a new instance of the <see cref="SProductVariant"/> struct.
            /// </summary>
            /// <param name="oProductVariant">The product variant.</param>
            /// <param name="sName">Name of the s.</param>
            public SProductVariant(EInternalProductVariant oProductVariant, string sName)
            {
                this.ProductVariant = oProductVariant;
                this.Name = sName;
                // Every entry built by GetProductVariantRegister uses this constructor, so
                // MFChannels is 0 in each entry it returns.
                this.MFChannels = 0;
            }

            /// <summary>
            /// Converts to string.
            /// </summary>
            /// <returns></returns>
            public override string ToString()
            {
                // Returns only the display name, so two entries with the same name print the same
                // even when their variant values differ.
                return this.Name;
            }
        }
    }
}
