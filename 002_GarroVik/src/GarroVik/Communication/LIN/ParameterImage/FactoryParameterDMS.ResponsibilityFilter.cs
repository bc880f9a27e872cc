/*
 * Builds, for one parameter-set version, a sorted list of distinct responsibility tokens from all
 * its parameter definitions and stores it in ResponsibiltyFilter, replacing any older list for
 * that version; returns true on success and false when the version is unknown or an exception
 * occurs.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GarroVik.Communication.Base;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Utilities;
using GarroVik.Communication.LIN.DataTypes;

namespace GarroVik.Communication.LIN.ParameterImage
{
    public partial class FactoryParameterDMS : IFactoryParameter
    {
        protected Boolean parseResponsibilityFilter(Version oVersion)
        {
            Boolean bRet = false;

            try
            {
                if (this.ParameterSetDefinitions.ContainsKey(oVersion))            // Filter nur bei gültiger Version parsen
                {
                    if (this.ResponsibiltyFilter.ContainsKey(oVersion))
                    {
                        // The old entry is removed before parsing, so if an exception occurs
                        // later, such as a null Responsibility, the version is left with no filter
                        // at all.
                        this.ResponsibiltyFilter.Remove(oVersion);
                    }

                    List<String> lResponsibiltyFilter = new List<String>();

                    foreach (SParameterDefinition oParameterDefinition in this.ParameterSetDefinitions[oVersion].Values)
                    {
                        // Each Responsibility is upper-cased, stripped of spaces and split on ';',
                        // and only new tokens are added; for example "ab; CD" and "cd;EF;" give
                        // AB, CD, EF and one empty token.
                        lResponsibiltyFilter.AddRange(oParameterDefinition.Responsibility.ToUpper().Replace(" ", "").Split(';').ToList().Except(lResponsibiltyFilter));
                    }

                    if (lResponsibiltyFilter.Contains(""))
                    {
                        // Empty or trailing-';' entries yield one "" token; the Except above keeps
                        // it to a single copy, so one Remove clears it.
                        lResponsibiltyFilter.Remove("");
                    }

                    lResponsibiltyFilter.Sort();

                    this.ResponsibiltyFilter.Add(oVersion, lResponsibiltyFilter);
                    bRet = true;
                }
            }
            catch (Exception)
            {
                bRet = false;
            }
            return bRet;
        }

        static private String C_DEBUG_NAME = "LD2_FACTORYPAR";

    }
}
