using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.DirectoryServices.AccountManagement;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.IO.Ports;
using System.Linq;
using System.Management;
using System.Net;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Security.AccessControl;
using System.Security.Principal;
using System.Security.Cryptography;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using static GarroVik.Tools2.clsWMI;

using GarroVik.Tools2.FileSystem;

namespace GarroVik.Tools2.Utilities
{
    public class clsSysInfo
    {
        private static Assembly _objParentAssembly;

        /// <summary>
        ///     Retrieves the number of milliseconds that have elapsed since the system was started.
        /// </summary>
        /// <returns>
        ///     Number of milliseconds that have elapsed since the system was started.
        /// </returns>
        [DllImport("kernel32")]
        private static extern ulong GetTickCount64();

        #region --------------öffentliche Funktionen----------------

        /// <summary>
        ///     Retrieves the directory that the main executable file of the application is executed from.
        /// </summary>
        /// <param name="bSlash">
        ///     'controls wether the returned string ends with a back slash
        /// </param>
        /// <returns>A path</returns>
        public static string GetStartupPath(bool bSlash)
        {
            return bSlash ? Application.StartupPath + "\\" : Application.StartupPath;
        }

        /// <summary>
        ///     Gets the current ip.
        /// </summary>
        /// <returns>The current ip.</returns>
        public static string GetCurrentIP()
        {
            try
            {
                return Dns.GetHostEntry(Dns.GetHostName()).AddressList[0].ToString();
            }
            catch (Exception)
            {
                return "127.0.0.1";
            }
        }

        /// <summary>
        ///     Retrieves the NetBIOSname of the local computer.
        /// </summary>
        /// <returns>
        ///     The netbios name of the computer running the calling application.
        /// </returns>
        public static string GetPCName()
        {
            return Environment.MachineName;
        }

        /// <summary>
        ///     Retrieves the current identity of the calling thread.
        /// </summary>
        /// <returns>
        ///     The domain and username of the identity this thread is impersonating.
        /// </returns>
        public static string GetUserIdentity()
        {
            //Determine running user
            var tmpUserIdentity = GetCurrentWindowsIdentity();
            //check if windows identity returned anything usable
            if (string.IsNullOrEmpty(tmpUserIdentity))
            {
                //.Net environment
                tmpUserIdentity = GetCurrentEnvironmentIdentity();
            }
            return tmpUserIdentity;
        }

        public static string GetUptime(bool bShort)
        {
            var str = string.Empty;
            // Any failure leaves the string as far as it got, and an empty string is returned when
            // nothing was appended.
            try
            {
                var ticks = (long)GetTickCount64();
                if (bShort)
                {
                    // The 64-bit millisecond count is read once, so it does not wrap the way
                    // Environment.TickCount does and all parts below come from the same value.
                    str = str + Math.Round((double)(ticks / 86400000)) + "d ";
                    str = str + Math.Round((double)(ticks / 3600000 % 24)) + "h ";
                    str = str + Math.Round((double)(ticks / 60000 % 60)) + "m ";
                    str = str + Math.Round((double)(ticks / 1000 % 60)) + "s";
                }
                else
                {
                    // Same arithmetic as the short form, only with long unit words. Both branches
                    // have to change together to stay consistent.
                    str = str + Math.Round((double)(ticks / 86400000)) + " days ";
                    str = str + Math.Round((double)(ticks / 3600000 % 24)) + " hours ";
                    str = str + Math.Round((double)(ticks / 60000 % 60)) + " minutes ";
                    str = str + Math.Round((double)(ticks / 1000 % 60)) + " seconds";
                }
            }
            catch (Exception)
            {
            }
            return str;
        }

        /// <summary>
        /// Erstellt eine Uptime über ein Performance Counter <para/>
        /// </summary>
        /// <returns></returns>
        /// <remarks>Fehler wenn nicht als <see cref="WindowsBuiltInRole.Administrator"/> ausgeführt.</remarks>
        public static TimeSpan GetUpTimePerformanceCounter()
        {
            try
            {
                using (var upTime = new PerformanceCounter("System", "System Up Time"))
                {
                    //upTime.NextValue() *must* be called once 
                    //before accessing NextValue()
                    upTime.NextValue();

                    return TimeSpan.FromSeconds(upTime.NextValue());
                }
            }
            catch (Exception)
            {
                // An empty TimeSpan (zero) stands for "could not read the counter". It is also
                // returned when the counter is unavailable without admin rights, as the remarks
                // say.
                return new TimeSpan();
            }
        }

        /// <summary>
        /// Erstellt die Uptime über die API.
        /// </summary>
        /// <returns></returns>
        public static TimeSpan GetUpTimeApi()
        {
            // This 64-bit tick count does not wrap the way Environment.TickCount does.
            return TimeSpan.FromMilliseconds(GetTickCount64());
        }

        public static TimeSpan GetUptime()
        {
            var bootTime = GetBootTime();
            // Both sides are converted to UTC, so a daylight saving change between boot and now
            // does not shift the result by an hour.
            return DateTime.Now.ToUniversalTime() - bootTime.ToUniversalTime();
        }

        public static DateTime GetBootTime()
        {
            // Only the primary OS instance is asked for. The loop returns on its first row.
            var objOS = new ManagementObjectSearcher(new SelectQuery("SELECT LastBootUpTime FROM Win32_OperatingSystem WHERE Primary='true'"));

            foreach (ManagementObject objMgmt in objOS.Get().Cast<ManagementObject>())
            {
                var dtBoot = objMgmt.Properties["LastBootUpTime"].Value.ToString();
                return ManagementDateTimeConverter.ToDateTime(dtBoot);
            }

            // When WMI returns no row, the result is DateTime.MinValue. GetUptime then yields the
            // whole span since year 1.
            return new DateTime();
        }

        public static string GetCurrentDomain()
        {
            try
            {
                return Environment.UserDomainName;
            }
            catch (Exception)
            {
                return "";
            }
        }

        public static string GenerateShortHash(string input, int length = 2)
        {
            using (var md5 = MD5.Create())
            {
                var bytes = System.Text.Encoding.UTF8.GetBytes(input);
                var hash = md5.ComputeHash(bytes);
                // A length outside 1..16 (the MD5 size) quietly falls back to 2 bytes. Each byte
                // becomes two hex digits, so the default gives a 4-character result.
                if ((length <= 0 || length > hash.Length))
                {
                    length = 2;
                }

                System.Text.StringBuilder sb = new System.Text.StringBuilder();
                for (int i = 0; i < length; i++)
                {
                    sb.Append(hash[i].ToString("X2"));
                }
                return sb.ToString();
            }
        }

        public static string GetPseudoAnonymous(string input)
        {
            // The first alternative handles dotted input: two word characters at the start, the
            // shortest run up to the first dot, then the two word characters after that dot. The
            // second alternative takes the first two and last two word characters. For example,
            // "john.smith" gives "jo.sm-" and "johnsmith" gives "jo_th-".
            var regPattern = @"^(\w{2})(?:.*?\.)(\w{2})|^(\w{2}).*(\w{2})$";
            // Input that matches neither alternative, for example shorter than four word
            // characters, keeps its full text in front of the hash.
            var strStart = input + "-";

            try
            {
                var match = System.Text.RegularExpressions.Regex.Match(input, regPattern);
                if (match.Success)
                {
                    if (match.Groups[2].Success)
                        strStart = match.Groups[1].Value + "." + match.Groups[2].Value + "-";
                    else
                        strStart = match.Groups[3].Value + "_" + match.Groups[4].Value + "-";
                }
            }
            catch (Exception)
            {
                // On a regex failure only an underscore is used as the prefix, so the clear text
                // is not put into the output.
                strStart = "_";
            }
            // The hash is always taken from the unchanged input. Equal inputs therefore always
            // give the same pseudonym.
            input = strStart + GenerateShortHash(input);

            return input;
        }

        /// <summary>Retrieves the current Windows identity</summary>
        /// <returns>The current Windows identity</returns>
        public static string GetCurrentWindowsIdentity()
        {
            try
            {
                return WindowsIdentity.GetCurrent().Name;
            }
            catch (Exception)
            {
                //Don't have to log
                return "";
            }
        }

        public static string GetCurrentEnvironmentUserName()
        {
            try
            {
                return Environment.UserName;
            }
            catch (Exception)
            {
                return "";
            }
        }

        /// <summary>
        /// Retrieves the current identity for the environment
        /// </summary>
        /// <returns>The current built in environment identity</returns>
        public static string GetCurrentEnvironmentIdentity()
        {
            try
            {
                return Environment.UserDomainName + "\\" + Environment.UserName;
            }
            catch (Exception)
            {
                return "";
            }
        }

        public static bool Is64BitOS()
        {
            return GetOSBits() == 64;
        }

        public static int GetOSBits()
        {
            // Result codes: -1 is only the initial value, -2 means the WMI lookup threw, and
            // otherwise it is the address width of the first CPU (32 or 64).
            var tmpVal = -1;

            try
            {
                // Only the instance "cpu0" is read. AddressWidth reflects the running OS, not what
                // the processor is capable of.
                var processor = new
                    ManagementObject("root\\CIMV2:Win32_Processor='cpu0'");
                tmpVal = Convert.ToInt32(processor["AddressWidth"]);
            }
            catch (Exception)
            {
                tmpVal = -2;
            }
            return tmpVal;
        }

        public static bool IsStartedOnVistaOrHigher()
        {
            // A major version of 6 or higher counts as Vista or later.
            return Environment.OSVersion.Version.Major >= 6;
        }

        public static string GetDateSeparator()
        {
            return DateTimeFormatInfo.CurrentInfo.DateSeparator;
        }

        public static string GetTimeSeparator()
        {
            return DateTimeFormatInfo.CurrentInfo.TimeSeparator;
        }

        /// <summary> returns NumberFormatInfo.NumberDecimalSeparator </summary>
        /// <returns></returns>
        public static string GetDecimalSeperator()
        {
            //return the decimal seperator
            return NumberFormatInfo.CurrentInfo.NumberDecimalSeparator;
        }

        /// <summary> returns NumberFormatInfo.NumberGroupSeparator </summary>
        /// <returns></returns>
        public static string GetGroupSeperator()
        {
            return NumberFormatInfo.CurrentInfo.NumberGroupSeparator;
        }

        public static bool IsStartedOnWindows10OrHigher()
        {
            // The version reported here depends on how the process manifest declares OS support,
            // so a process without such a manifest can report an older major version.
            return Environment.OSVersion.Version.Major >= 10;
        }

        public static bool IsStartedOnWindows10()
        {
            // The registry product name and build number are read; Windows 11 still reports a
            // Windows 10 product name but a build of 22000 or higher. A missing key or
            // value makes this throw a NullReferenceException rather than return false.
            using (var key = Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\Windows NT\\CurrentVersion"))
                return key.GetValue("ProductName").ToString().StartsWith("Windows 10") && Convert.ToInt32(key.GetValue("CurrentBuildNumber")) < 22000;
        }

        /// <summary>Returns whether the code is run as an Administrator</summary>
        /// <returns>True if running as Admin, false otherwise.</returns>
        public static bool IsAdmin()
        {
            return new WindowsPrincipal(WindowsIdentity.GetCurrent()).IsInRole(WindowsBuiltInRole.Administrator);
        }

        /// <summary>Checks if the admin administrator has write permission to the application folder</summary>
        /// <returns>True if Assembly is in a Admin protected folder and run as admin or the assembly folder is writable.</returns>
        public static bool IsAdminOrAppLocationWriteable()
        {
            // Under a protected install folder, elevation counts as write access. Otherwise an
            // actual writability check on the folder decides.
            if ((IsAssemblyInKnownAdminDirectory() && IsAdmin()))
                return true;

            return IsAssemblyDirectoryWriteable();
        }

        public static bool IsDirectoryAdmin(string path)
        {
            var oDirInfo = new DirectoryInfo(path);
            // A folder that does not exist is reported as not writable.
            if (!oDirInfo.Exists)
                return false;

            //https://stackoverflow.com/questions/3833974/determine-if-a-specified-directory-requires-elevation-to-write
            var identity = WindowsIdentity.GetCurrent();
            new WindowsPrincipal(identity);
            oDirInfo.GetAccessControl().GetAccessRules(true, true, typeof(SecurityIdentifier));
            // Only explicit and inherited rules that are bound to SIDs are listed, so the SID
            // string comparisons below work.
            var rules = oDirInfo.GetAccessControl().GetAccessRules(true, true, typeof(SecurityIdentifier));

            // Group membership is resolved through a domain context. On a machine that is not in a
            // domain, the local machine context is used instead.
            var groups = GetACLUserGroups(identity);
            var granted = false;

            foreach (AuthorizationRule rule in rules)
            {
                foreach (var group in groups)
                {
                    if (rule.IdentityReference.Value.ToString().Equals(group.Sid.ToString(), StringComparison.CurrentCultureIgnoreCase))
                    {
                        var dirRule = (FileSystemAccessRule)rule;
                        // Only the WriteData bit matters. Any other right on its own does not
                        // grant write access here.
                        if ((dirRule.FileSystemRights & FileSystemRights.WriteData) > 0)
                        {
                            if (dirRule.AccessControlType != AccessControlType.Deny)
                            {
                                granted = true;
                            }
                            else
                                return false;//explicit deny
                        }
                    }
                }
                // Rules for the user's own SID are evaluated as well, with the same rule that a
                // deny wins.
                if (rule.IdentityReference.Value.ToString().Equals(identity.User.Value.ToString(), StringComparison.CurrentCultureIgnoreCase))
                {
                    var dirRule = (FileSystemAccessRule)rule;
                    if ((dirRule.FileSystemRights & FileSystemRights.WriteData) > 0)
                    {
                        if (dirRule.AccessControlType != AccessControlType.Deny)
                        {
                            granted = true;
                        }
                        else
                            return false;//explicit deny
                    }
                }
            }
            // Without any matching allow rule, the result is false.
            return granted;
        }

        //share a common generic function
        public static List<GroupPrincipal> GetACLUserGroups(WindowsIdentity identity)
        {
            return GetACLUserGroups(identity.Name);
        }

        public static List<GroupPrincipal> GetACLUserGroups(string userName)
        {
            var result = new List<GroupPrincipal>();

            // establish context
            PrincipalContext domainPrincipalContext;
            try
            {
                domainPrincipalContext = new PrincipalContext(ContextType.Domain);
            }
            catch (PrincipalException)
            {
                domainPrincipalContext = new PrincipalContext(ContextType.Machine);
            }

            // find your user
            var objUsr = UserPrincipal.FindByIdentity(domainPrincipalContext, userName);

            // if found - grab its groups
            if (objUsr != null)
            {
                // GetAuthorizationGroups also returns nested and transitive security groups, not
                // only direct memberships.
                var grps = objUsr.GetAuthorizationGroups();

                // iterate over all groups
                foreach (Principal p in grps)
                {
                    // make sure to add only group principals
                    if (p is GroupPrincipal grp)
                    {
                        result.Add(grp);
                    }
                }
            }
            return result;
        }

        /// <summary>Checks if the Assembly is in a Admin protected folder</summary>
        /// <returns>True if the Assembly is in a Admin protected folder, false if not.</returns>
        public static bool IsAssemblyInKnownAdminDirectory()
        {
            return IsAssemblyInKnownAdminDirectory(Path.GetDirectoryName(Assembly.GetEntryAssembly().Location));
        }

        /// <summary>Checks if the Assembly is in a Admin protected folder</summary>
        /// <returns>True if the Assembly is in a Admin protected folder, false if not.</returns>
        public static bool IsAssemblyInKnownAdminDirectory(string folderPath)
        {
            try
            {
                //protected paths, general write access not allowed
                //this method should be safer then Directory.Exists as it would allow impersonation ..
                if (Path.GetFullPath(folderPath).ToUpperInvariant().StartsWith(Path.GetFullPath(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86)).ToUpperInvariant()))
                    return true;

                if (Path.GetFullPath(folderPath).ToUpperInvariant().StartsWith(Path.GetFullPath(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)).ToUpperInvariant()))
                    return true;

                if (Path.GetFullPath(folderPath).ToUpperInvariant().StartsWith(Path.GetFullPath(Environment.GetFolderPath(Environment.SpecialFolder.CommonDesktopDirectory)).ToUpperInvariant()))
                    return true;
            }
            catch (Exception)
            {
                // When the check fails, the folder is treated as protected. Callers then need
                // admin rights instead of being told the folder is writable.
                return true;//just to be safe - there is some weird stuff going on
            }
            return false;
        }

        /// <summary>
        /// Checks if the current user has write permission to the AssemblyFolder folder.
        /// </summary>
        /// <returns>
        /// True if the current user has write access to the assembly folder, false otherwise.
        /// </returns>
        public static bool IsAssemblyDirectoryWriteable()
        {
            return DirectoryUtils.IsWritable(Path.GetFullPath(Path.GetDirectoryName(Assembly.GetEntryAssembly().Location)));
        }

        /// <summary>
        /// Checks if a subdirectory in the assembly location exists and if the file can be written.
        /// </summary>
        /// <param name="subDirName">Name of the sub directory.</param>
        /// <returns></returns>
        public static bool IsAssemblySubDirectoryWriteable(string subDirName)
        {
            return DirectoryUtils.IsWritable(Path.Combine(Path.GetDirectoryName(Assembly.GetEntryAssembly().Location), subDirName));
        }

        /// <summary>
        /// Checks if the current user has write permission to a user-specified folder.
        /// </summary>
        /// <param name="folderPath">
        /// The folder where you would like to check the current user's write permission.
        /// </param>
        /// <returns>
        /// True if the current user has write access to the passed though folder, false otherwise.
        /// </returns>
        /// <remarks>Just an alias for <see cref="DirectoryUtils.IsWritable"/></remarks>
        public static bool IsDirectoryWriteable(string folderPath)
        {
            return DirectoryUtils.IsWritable(Path.GetFullPath(folderPath));
        }

        /// <summary>
        /// Gets the assembly guid from the GUID attribute
        /// </summary>
        public static string GetAssemblyGuid
        {
            get
            {
                // A null entry assembly (for example when the code is hosted from unmanaged code)
                // makes this throw.
                var attributes = Assembly.GetEntryAssembly().GetCustomAttributes(typeof(GuidAttribute), false);

                if (attributes.Length == 0) return string.Empty;

                return ((GuidAttribute)attributes[0]).Value;
            }
        }

        /// <summary>
        /// Gets the assembly title from the Title attribute or, if not available, the name of the assembly
        /// </summary>
        public static string GetAssemblyTitle
        {
            get
            {
                // Get all Title attributes on this assembly
                var attributes = Assembly.GetEntryAssembly().GetCustomAttributes(typeof(AssemblyTitleAttribute), false);

                // If there is at least one Title attribute
                if (attributes.Length > 0)
                {
                    // Select the first one
                    var titleAttribute = (AssemblyTitleAttribute)attributes[0];

                    // If it is not an empty string, return it
                    if (titleAttribute.Title != "") return titleAttribute.Title;
                }

                // If there was no Title attribute, or if the Title attribute was the empty string, return the .exe name
                return Path.GetFileNameWithoutExtension(Assembly.GetEntryAssembly().CodeBase);
            }
        }

        /// <summary>
        /// Returns the Assembly either by using the entry or calling assembly.
        /// </summary>
        public static Assembly GetParentAssembly()
        {
            // The first result is cached for the life of the process. GetCallingAssembly is the
            // assembly that called this method on that first call, so which one gets cached
            // depends on the first caller.
            if (_objParentAssembly == (Assembly)null)
            {
                if (Assembly.GetEntryAssembly() == (Assembly)null)
                    _objParentAssembly = Assembly.GetCallingAssembly();
                else
                    _objParentAssembly = Assembly.GetEntryAssembly();
            }
            return _objParentAssembly;
        }

        public static DateTime GetAssemblyBuildDate(Assembly oAssembly, bool bForceFileDate = false)
        {
            var version = oAssembly.GetName().Version;
            DateTime dtresult;

            if (bForceFileDate)
            {
                dtresult = GetAssemblyFileTime(oAssembly);
            }
            else
            {
                // This follows the auto-increment version scheme: Build is days since 1 Jan 2000
                // and Revision is seconds since midnight divided by two. For example, Build 8000
                // and Revision 21600 give 2021-11-25 12:00:00.
                var normalized_version_to_2000 = new DateTime(2000, 1, 1);
                normalized_version_to_2000 = normalized_version_to_2000.AddDays(version.Build);
                dtresult = normalized_version_to_2000.AddSeconds(version.Revision * 2);

                // The daylight saving check uses the current date, not the build date, so a build
                // made in another season can end up one hour off.
                var utcAdjust = TimeZone.CurrentTimeZone.GetDaylightChanges(DateTime.Now.Year);
                if (TimeZone.IsDaylightSavingTime(DateTime.Now, utcAdjust))
                {
                    dtresult = dtresult.AddHours(1);
                }
                // The non-short-circuit | means every condition is evaluated. A date in the
                // future, a Build below 730 (before 2002) or a zero Revision means the version
                // does not hold such a stamp, and the file write time is used instead.
                if (dtresult > DateTime.Now | version.Build < 730 | version.Revision == 0)
                {
                    //We will make him correct by the file write time
                    //we have overwritten date time here - the Assembly tables overall are not affected.
                    dtresult = GetAssemblyFileTime(oAssembly);
                }
            }
            return dtresult;
        }

        public static Assembly GetEntryAssembly()
        {
            if (Assembly.GetEntryAssembly() == (Assembly)null)
            {
                // GetCallingAssembly refers to the assembly that called this method.
                return Assembly.GetCallingAssembly();
            }
            else
            {
                return Assembly.GetEntryAssembly();
            }
        }

        /// <summary>Retrieves the timestamp of the specified assembly</summary>
        /// <param name="objAssembly">Assembly to find date for</param>
        /// <returns></returns>
        public static DateTime GetAssemblyFileTime(Assembly objAssembly)
        {
            try
            {
                return File.GetLastWriteTime(objAssembly.Location);
            }
            catch (Exception)
            {
                //there are a few exceptions to this ..
                return DateTime.MaxValue;//very late
            }
        }

        private string GetMyNamespace()
        {
            return GetNamespace(GetType());
        }

        public static string GetNamespace(Type oType)
        {
            return oType.Namespace;
        }

        /// <summary>
        /// Retrieves the namespace of the executing assembly
        /// </summary>
        /// <param name="bFullNamespace">
        /// determines wether the full namespace should be cut (eg ...x.x.My)
        /// </param>
        public static string GetExecutingAssemblyNamespace(bool bFullNamespace)
        {
            var result = "";
            // The entry point's namespace is used. An executing assembly without an entry point,
            // such as a library, throws here.
            var strNS = Assembly.GetExecutingAssembly().EntryPoint.ReflectedType.Namespace;

            var strMy = ".My";
            // The ".My" suffix is only cut when it is the very end. Otherwise the short form is an
            // empty string.
            if (strNS.EndsWith(strMy))
                result = strNS.Substring(0, strNS.LastIndexOf(strMy));

            if (bFullNamespace)
                return strNS;
            else
                return result;
        }

        /// <summary>
        /// Gets the application path adress
        /// </summary>
        /// <param name="bDot">Determines if the string is returned with a dot at the end</param>
        /// <returns>a string containing the application path useable for the ini</returns>
        public static string GetApplicationPath(bool bDot = true)
        {
            var strEnd = "";
            if (bDot)
                strEnd = ".";

            //If this is a URL we will fix the path as it contains stuff that can't translate to a folder for sure (http://)
            if (GetParentAssembly().CodeBase.StartsWith("http://"))
            {
                return "c:\\" + Regex.Replace(GetParentAssembly().CodeBase, @"[\/\\\:\*\?\""\<\>\|]", "_") + strEnd;
            }
            else
                return AppDomain.CurrentDomain.BaseDirectory + AppDomain.CurrentDomain.FriendlyName + strEnd;
        }

        private DateTime GetAssemblyBuildDate()
        {
            return File.GetLastWriteTime(Assembly.GetExecutingAssembly().Location);
        }

        public string GetMimeTypeInfo(string aFile)
        {
            RegistryKey key = null;

            try
            {
                // A missing extension key makes key null, and the catch then returns null.
                key = Registry.ClassesRoot.OpenSubKey(Path.GetExtension(aFile));
                return key.GetValue("Content Type").ToString().ToLower();
            }
            catch
            {
                // When there is no Content Type, the coarser PerceivedType is returned, for
                // example "text" or "image".
                return key?.GetValue("PerceivedType")?.ToString().ToLower();
            }
        }

        private static void GetAllCultureInfo()
        {
            foreach (var culture in CultureInfo.GetCultures(CultureTypes.SpecificCultures))
            {
            }
        }

        /// <summary>Retrieves a list of all hardwares registered in Pnp</summary>
        /// <returns>An alphabetically sorted array of hardwares, empty if no hardware was found.</returns>
        public static string[] GetPnPEntites()
        {
            var oPnPEntites = new List<string>();

            try
            {
                var ManagementSearcher = new ManagementObjectSearcher("Select * from Win32_PnPEntity");
                // An entity whose properties cannot be read is skipped, so one bad device does not
                // drop the whole list.
                foreach (ManagementObject oEntity in ManagementSearcher.Get())
                {
                    try
                    {
                        oPnPEntites.Add(Convert.ToString(oEntity["Name"]) + " (" + Convert.ToString(oEntity["Manufacturer"]) + " - " + Convert.ToString(oEntity["DeviceID"]) + ")");
                    }
                    catch (Exception)
                    {
                    }
                }
            }
            catch (ManagementException)
            {
            }
            catch (Exception)
            {
            }
            // Ordinal-culture sort by the composed "Name (Manufacturer - DeviceID)" string, so
            // sorting is by name first.
            oPnPEntites.Sort();
            return oPnPEntites.ToArray();
        }

        public static SGetNetworkAdapterConfiguration[] GetNetworkAdapterConfigurationList()
        {
            return clsWMI.GetWMIElementList<SGetNetworkAdapterConfiguration>("Win32_NetworkAdapterConfiguration");
        }

        public struct SGetNetworkAdapterConfiguration : IComparer<SGetNetworkAdapterConfiguration>, IComparable<SGetNetworkAdapterConfiguration>
        {
            public bool IPEnabled;
            public string Caption;
            public string Description;
            public string DHCPServer;
            public string DNSDomain;
            public string DNSHostName;
            public string MACAddress;
            public string ServiceName;

            public string[] IPAddress;

            public string[] IPSubnet;

            public int CompareTo(SGetNetworkAdapterConfiguration other)
            {
                return Compare(this, other);
            }

            public int Compare(SGetNetworkAdapterConfiguration x, SGetNetworkAdapterConfiguration y)
            {
                // Culture-sensitive comparison. A null Caption sorts before any text.
                return string.Compare(x.Caption, y.Caption);
            }
        }

        public static SStartupCommand[] GetStartupCommandList()
        {
            return clsWMI.GetWMIElementList<SStartupCommand>("Win32_StartupCommand");
        }

        public struct SStartupCommand : IComparer<SStartupCommand>, IComparable<SStartupCommand>
        {
            public string Caption;
            public string Command;
            public string User;
            public string Location;

            public int CompareTo(SStartupCommand other)
            {
                return Compare(this, other);
            }

            public int Compare(SStartupCommand x, SStartupCommand y)
            {
                // Entries are grouped by startup location, then by caption within each location.
                var loc = string.Compare(x.Location, y.Location);
                if (loc == 0)
                    return string.Compare(x.Caption, y.Caption);
                return loc;
            }
        }

        public static SHotFix[] GetHotFixList()
        {
            return clsWMI.GetWMIElementList<SHotFix>("Win32_QuickFixEngineering");
        }

        public struct SHotFix : IComparer<SHotFix>, IComparable<SHotFix>
        {
            public string Caption;
            public string Description;
            public string HotFixID;
            public string InstalledBy;
            public string InstalledOn;
            public string InstallDate;

            public int CompareTo(SHotFix other)
            {
                return Compare(this, other);
            }

            public int Compare(SHotFix x, SHotFix y)
            {
                try
                {
                    // Versuch, die Datumswerte als DateTime-Objekte zu parsen
                    if (DateTime.TryParse(x.InstalledOn, new System.Globalization.CultureInfo("en-US"), System.Globalization.DateTimeStyles.None, out DateTime dateX) &&
                        DateTime.TryParse(y.InstalledOn, new System.Globalization.CultureInfo("en-US"), System.Globalization.DateTimeStyles.None, out DateTime dateY))
                    {
                        // Wenn das Datum unterschiedlich ist, gib den Vergleich des Datums zurück
                        int dateComparison = DateTime.Compare(dateX, dateY);

                        // Falls das Datum gleich ist, nach HotFixID sortieren
                        if (dateComparison == 0)
                        {
                            return string.Compare(x.HotFixID, y.HotFixID);
                        }

                        return dateComparison; // Andernfalls nach Datum sortieren
                    }
                    else
                    {
                        // Falls das Datum nicht geparst werden konnte, fallback auf HotFixID
                        return string.Compare(x.HotFixID, y.HotFixID);
                    }
                }
                catch (Exception)
                {
                    // Fallback auf die HotFixID, falls beim Parsing ein Fehler auftritt
                    return string.Compare(x.HotFixID, y.HotFixID);
                }
            }
        }

        public static SShortCut[] GetAllShortcuts()
        {
            return clsWMI.GetWMIElementList<SShortCut>("Win32_ShortcutFile");
        }

        public struct SShortCut : IComparer<SShortCut>, IComparable<SShortCut>
        {
            public string Caption;
            public string Name;
            public string Target;
            public string FileName;
            public string Path;
            public string InstallDate;
            public string LastAccessed;
            public string LastModified;
            public string Status;

            public int CompareTo(SShortCut other)
            {
                return Compare(this, other);
            }

            public int Compare(SShortCut x, SShortCut y)
            {
                // Sorted by file name, then by path when two file names are the same.
                int fileNameComparison = string.Compare(x.FileName, y.FileName);
                if (fileNameComparison == 0)
                    return string.Compare(x.Path, y.Path);
                return fileNameComparison;
            }
        }

        /// <summary>
        /// Checks for COM ports that have been deleted in the Device Manager, but still have a configuration
        /// in the Windows registry. Such configuration entries can cause startup problems for drivers that 
        /// attempt to use them.
        /// </summary>
        /// <returns><para>Returns a tuple where the first "item1" indicates if no issues were found by "true" and if problems where found by "false".</para>
        /// <para>Is the first tuple entry "false", the second tuple "Item2" entry contains the COM ports that have been deleted in the Device Manager, 
        /// but still have a configuration in the Windows registry. Such configuration entries can cause startup problems for drivers that 
        /// attempt to use them.</para></returns>
        /// <remarks></remarks>
        public static(bool, List<string>) CheckInvalidComPortsConfiguration()
        {
            bool isOk = true;
            var invalidEntries = new List<string>();

            var registeredComPorts = new Dictionary<string, string>();
            // Only devices without a Config Manager error are listed, so devices that are disabled
            // or faulty are not counted.
            var wmiSearcher = new ManagementObjectSearcher(
                @"root\CIMV2",
                "SELECT * FROM Win32_PnPEntity WHERE ConfigManagerErrorCode = 0");

            foreach (var device in wmiSearcher.Get())
            {
                var infFileName = device["Caption"];

                if (infFileName != null)
                {
                    var description = infFileName.ToString();

                    // Check if "COM" and the port number are in the description
                    if (description.IndexOf("(COM", StringComparison.OrdinalIgnoreCase) >= 0)
                    {
                        // Extract the COM port 
                        int startIdx = description.IndexOf("(COM") + 1;
                        int endIdx = description.IndexOf(")", startIdx);

                        if (endIdx > startIdx)
                        {
                            // For example, "USB Serial Port (COM3)" yields "COM3".
                            string comPort = description.Substring(startIdx, endIdx - startIdx);

                            // A port name claimed by a second working device counts as a conflict.
                            // Each duplicate beyond the first adds one more list entry.
                            if (registeredComPorts.ContainsKey(comPort))
                            {
                                isOk = false;
                                invalidEntries.Add(comPort);
                            }
                            else
                            {
                                registeredComPorts.Add(comPort, description);
                            }
                        }
                    }
                }
            }

            return (isOk, invalidEntries);
        }

        /// <summary>Returns a list of all COM ports</summary>
        /// <returns>
        ///     An array of COM ports sorted by their Name (1..x), empty if no COM ports were found.
        /// </returns>
        public static string[] GetAvailableCOMPorts(bool bIncludeUSBToSerialConverter = true)
        {
            var oSortedPorts = new SortedList<string, string>();
            return GetAvailableCOMPorts(ref oSortedPorts, bIncludeUSBToSerialConverter);
        }

        /// <summary>Returns a list of all COM ports</summary>
        /// <returns>An array of COM ports, empty if no COM ports were found.</returns>
        /// <remarks></remarks>
        public static string[] GetAvailableCOMPorts(ref SortedList<string, string> slCOMPortHandler,
                                                    bool bIncludeUSBToSerialConverter = true)
        {
            var slSeriellPorts = new SortedList<int, string>();
            var tmpElementName = "";

            try
            {
                var objWMIquery = new ManagementObjectSearcher(@"root\CIMV2", "SELECT * FROM Win32_SerialPort");
                foreach (ManagementObject objElement in objWMIquery.Get())
                {
                    tmpElementName = objElement["DeviceID"].ToString();
                    // The "COM" prefix is cut off and the number is used as the key, so ports sort
                    // numerically (COM2 before COM10). A DeviceID without a numeric suffix or a
                    // repeated port number throws.
                    slSeriellPorts.Add(System.Convert.ToInt32(tmpElementName.Remove(0, 3)), tmpElementName);
                    // A duplicate port name in the caller's map throws an ArgumentException, so
                    // the map has to start out empty.
                    slCOMPortHandler?.Add(tmpElementName, objElement["PNPDeviceID"].ToString());
                }
            }
            catch (ManagementException)
            {
                throw;
            }
            catch (Exception)
            {
                throw;
            }

            if (bIncludeUSBToSerialConverter)
            {
                var oSlUsb = new SortedList<string, string>();
                var arrSeriellUSBPorts = GetAvailableUSBToSerialCOMPorts(ref oSlUsb);
                foreach (var strElement in arrSeriellUSBPorts)
                {
                    //Entry
                    var intPort = System.Convert.ToInt32(strElement.Remove(0, 3));
                    // A port that WMI already reported as a serial port keeps its WMI entry and is
                    // not added twice.
                    if (!slSeriellPorts.ContainsKey(intPort))
                        slSeriellPorts.Add(intPort, strElement);
                }

                //Update list of port to device type map
                if (slCOMPortHandler != null)
                {
                    foreach (var strElement in oSlUsb.Keys)
                    {
                        //Entry
                        if (!slCOMPortHandler.ContainsKey(strElement))
                            slCOMPortHandler.Add(strElement, oSlUsb[strElement]);
                    }
                }
            }

            //get the COM ports only
            var oCPorts = new List<string>();

            foreach (var strElement in slSeriellPorts.Values)
                oCPorts.Add(strElement);

            return oCPorts.ToArray();
        }

        /// <summary>
        /// Returns a list of all USB-to-serial converter COM ports
        /// </summary>
        /// <returns>An array of USB-to-serial converter COM ports</returns>
        public static string[] GetAvailableUSBToSerialCOMPorts()
        {
            var oSortedPorts = new SortedList<string, string>();
            return GetAvailableUSBToSerialCOMPorts(ref oSortedPorts);
        }

        /// <summary>
        ///     Returns a list of all USB-to-serial converter COM ports
        /// </summary>
        /// <returns>An array of USB-to-serial converter COM ports sorted by port number.</returns>
        public static string[] GetAvailableUSBToSerialCOMPorts(ref SortedList<string, string> slCOMPortHandler)
        {
            var slCOMPorts = new SortedList<int, string>();
            try
            {
                var strPortNames = SerialPort.GetPortNames();
                var objWMIquery = new
                    ManagementObjectSearcher("Select * from Win32_PnPEntity Where ClassGuid='{4D36E978-E325-11CE-BFC1-08002BE10318}'");

                foreach (ManagementObject oDevice in objWMIquery.Get())
                {
                    var strName = System.Convert.ToString(oDevice["Name"]).ToUpper();
                    // Only devices with "USB" in their friendly name count as converters.
                    if (strName.Contains("USB"))
                    {
                        foreach (var strPort in strPortNames)
                        {
                            // A device is matched when its friendly name ends with the port in
                            // parentheses, for example "(COM4)".
                            if (strName.EndsWith(string.Format("({0})", strPort.ToUpper())))
                            {
                                // Two devices that claim the same port make the Add throw.
                                slCOMPorts.Add(System.Convert.ToInt32(strPort.Remove(0, 3)), strPort);
                                if (slCOMPortHandler == null)
                                    break;
                                slCOMPortHandler.Add(strPort, oDevice["PNPDeviceID"].ToString());
                                break;
                            }
                        }
                    }
                }
            }
            catch (ManagementException)
            {
                throw;
            }
            catch (Exception)
            {
                throw;
            }

            var colReturn = new List<string>();
            foreach (var strElement in slCOMPorts.Values)
                colReturn.Add(strElement);

            return colReturn.ToArray();
        }

        /// <summary>
        /// Returns a list of all COM ports using the .Net serial API.
        /// </summary>
        /// <returns>An array of COM port names.</returns>
        public static string[] GetAvailableCOMPortsSerialPortMethod()
        {
            var lFriendlyNames = new SortedList<string, string>();
            return GetAvailableCOMPortsSerialPortMethod(ref lFriendlyNames);
        }

        /// <summary>
        /// Returns a list of all COM ports using the .Net serial API
        /// </summary>
        /// <returns>An array of COM port names; the passed list is filled with
        /// Key = COM port name and Value = PnP device id.</returns>
        public static string[] GetAvailableCOMPortsSerialPortMethod(ref SortedList<string, string> slCOMPortHandler)
        {
            // Without a map, the WMI lookup is skipped completely and the plain port names come
            // back unsorted.
            var strPortNames = new string[] { };
            //calls the .NET Serial Class for Comports
            if (slCOMPortHandler != null)
            {
                try
                {
                    strPortNames = SerialPort.GetPortNames();
                    var objWMIquery = new
                        ManagementObjectSearcher("Select * from Win32_PnPEntity Where ClassGuid='{4D36E978-E325-11CE-BFC1-08002BE10318}'");

                    foreach (ManagementObject oDevice in objWMIquery.Get())
                    {
                        var strName = System.Convert.ToString(oDevice["Name"]).ToUpper();
                        foreach (var strPort in strPortNames)
                        {
                            if (strName.EndsWith(string.Format("({0})", strPort.ToUpper())))
                            {
                                // Ports listed by the serial API that have no matching device are
                                // left out of the map but still returned.
                                slCOMPortHandler.Add(strPort, oDevice["PNPDeviceID"].ToString());
                                break;
                            }
                        }
                    }
                }
                catch (ManagementException)
                {
                    throw;
                }
                catch (Exception)
                {
                    throw;
                }

                return strPortNames;
            }

            else
                return SerialPort.GetPortNames();
        }

        /// <summary>Returns a list of all COM ports using the .NET serial API, AND returns the name
        ///     of the port with device.</summary>
        /// <returns>Dictionary, where Key = COM port name and 
        /// Value = Full device name in upper case.</returns>
        /// <remarks>For whatever reason, sometimes the .Net Serial getPortNames returns a port
        ///     for which no value is returned from the ManagementSearcher.</remarks>
        public static Dictionary<string, string> GetSerialFriendlyNamesForSerialPortMethod()
        {
            string[] strPortNames = null;
            var lPNPDeviceIDs = new Dictionary<string, string>();
            try
            {
                strPortNames = SerialPort.GetPortNames();
                var objWMIquery = new
                    ManagementObjectSearcher("Select * from Win32_PnPEntity Where ClassGuid='{4D36E978-E325-11CE-BFC1-08002BE10318}'");

                foreach (ManagementObject oDevice in objWMIquery.Get())
                {
                    var strName = System.Convert.ToString(oDevice["Name"]).ToUpper();
                    foreach (var strPort in strPortNames)
                    {
                        if (strName.EndsWith(string.Format("({0})", strPort.ToUpper())))
                        {
                            // No break here, unlike the other methods: a second device that ends
                            // with the same port makes the Add throw.
                            lPNPDeviceIDs.Add(strPort, strName);
                        }
                    }
                }
            }
            catch (ManagementException)
            {
                throw;
            }
            catch (Exception)
            {
                throw;
            }

            return lPNPDeviceIDs;
        }

        #endregion
    }
}
