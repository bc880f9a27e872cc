/*
 * Subversion details, also stored only as strings; every field defaults to null.
 */
namespace GarroVik.FlashTool.AppHeader.AppInfoHeaderAbstract
{
    public struct SSVNInfo
    {
        public string iRevision;
        public string iNumberOfChangedFiles;
        public string iPackageAuthor;
        public string iAuthor;
        public string iRepositoryURL;
        public string iDate;
    }
}
