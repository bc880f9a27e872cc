/*
 * Version-control details stored entirely as strings, including counts and dates. Every field of a
 * default instance is null.
 */
namespace GarroVik.FlashTool.AppHeader.AppInfoHeaderAbstract
{
    public struct SGITInfo
    {
        public string iRevision;
        public string iObjectType;
        public string iNumberOfChangedFiles;
        public string iPackageCommitId;
        public string iBranch;
        public string iTag;
        public string iAuthorDate;
        public string iAuthor;
        public string iCommiterDate;
        public string iCommiter;
    }
}
