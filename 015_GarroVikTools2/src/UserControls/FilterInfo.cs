using System;
using System.Collections.Generic;

namespace GarroVik.Tools2.UserControls
{
    /// <summary>
    /// Strukturtype für Typinformation
    /// </summary>
    public struct FilterInfo
    {
        /// <summary>
        /// Titel des Filters
        /// </summary>
        public string Title;
        /// <summary>
        /// die anzuzeigenden Filtererweiterungen (z.B. *.TXT)
        /// </summary>
        public string[] VisibleExtensions;
        /// <summary>
        /// die zu verwendenden Filtererweiterungen (z.B. *.TXT)
        /// </summary>
        public string[] Extensions;
        /// <summary>
        /// Konstruktor
        /// </summary>
        public FilterInfo(string sTtitle)
        {
            Title = sTtitle;
            // Both fields start null; the params constructor fills them afterwards through
            // setExtenstions.
            Extensions = VisibleExtensions = null;
        }

        /// <summary>
        /// Konstruktor mit den Titel und anzuzeigenden/auszuwertenden Extensions
        /// </summary>
        /// <param name="sTitle">Titel des Filters</param>
        /// <param name="aExtensions">die zu verwendenden Filtererweiterungen (z.B. *.TXT)</param>
        public FilterInfo(string sTitle, params string[] aExtensions)
            : this(sTitle)
        {
            // Called with no extensions, params passes an empty array, so both fields become empty
            // arrays rather than null.
            setExtenstions(aExtensions);
        }

        /// <summary>
        /// Methode zum Setzen der möglichen Filtererweiterungen
        /// </summary>
        /// <param name="aExtensions">Array mit den Filtererweiterungen (z.B. *.TXT)</param>
        public void setExtenstions(params string[] aExtensions)
        {
            string[] aExt = new string[0],
                    aVE = new string[0];

            // A null argument sets both fields to null.
            if (aExtensions != null)
            {

                int iLength = aExtensions.Length;

                aExt = new string[iLength];
                aVE = new string[iLength];

                // Each field gets its own copy, so later changes to the caller's array or to one
                // field leave the other untouched.
                aExtensions.CopyTo(aExt, 0);
                aExtensions.CopyTo(aVE, 0);
            }
            else
                aExt = aVE = null;



            VisibleExtensions = aExt;
            Extensions = aVE;
        }
    }
}
