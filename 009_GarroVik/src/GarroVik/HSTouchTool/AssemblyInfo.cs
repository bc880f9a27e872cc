using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Reflection;
using System.Windows.Forms;

namespace GarroVik.HSTouchTool
{
    // Simple class to gather assembly info.
    internal class AssemblyInfo
    {
        /// <summary>
        /// Attribute strings are read on first access and held in these fields.
        /// </summary>
        private Assembly _assembly;
        private string _companyName;
        private string _copyright;
        private string _description;
        private string _productName;
        private string _title;
        private string _trademark;

        // [-------------------------------------------]

        public AssemblyInfo(Assembly currentAssembly)
        {
            // A null assembly is rejected here, so the members below use _assembly without further
            // checks.
            if (currentAssembly is null)
            {
                throw new NullReferenceException("Es muss eine Assembly übergeben werden");
            }

            _assembly = currentAssembly;
        }

        // [-------------------------------------------]

        public string AssemblyFullName
        {
            get
            {
                return _assembly.FullName;
            }
        }

        public string AssemblyName
        {
            get
            {
                return _assembly.GetName().Name;
            }
        }

        public string CompanyName
        {
            get
            {
                // An empty string counts as not yet read. When the attribute is missing or empty
                // it is looked up again on every access, and the other string properties follow
                // the same rule.
                if (string.IsNullOrEmpty(_companyName))
                {
                    var myAttr = GetAttribute<AssemblyCompanyAttribute>();
                    if (myAttr is null)
                    {
                        _companyName = string.Empty;
                    }
                    else
                    {
                        _companyName = myAttr.Company;
                    }
                }

                return _companyName;
            }
        }

        public string Copyright
        {
            get
            {
                if (string.IsNullOrEmpty(_copyright))
                {
                    var myAttr = GetAttribute<AssemblyCopyrightAttribute>();
                    if (myAttr is null)
                    {
                        _copyright = string.Empty;
                    }
                    else
                    {
                        _copyright = myAttr.Copyright;
                    }
                }

                return _copyright;
            }
        }

        public string Description
        {
            get
            {
                if (string.IsNullOrEmpty(_description))
                {
                    var myAttr = GetAttribute<AssemblyDescriptionAttribute>();
                    if (myAttr is null)
                    {
                        _description = string.Empty;
                    }
                    else
                    {
                        _description = myAttr.Description;
                    }
                }

                return _description;
            }
        }

        public string ProductName
        {
            get
            {
                if (string.IsNullOrEmpty(_productName))
                {
                    var MyAttr = GetAttribute<AssemblyProductAttribute>();
                    if (MyAttr is null)
                    {
                        _productName = string.Empty;
                    }
                    else
                    {
                        _productName = MyAttr.Product;
                    }
                }

                return _productName;
            }
        }

        public string Title
        {
            get
            {
                if (string.IsNullOrEmpty(_title))
                {
                    var myAttr = GetAttribute<AssemblyTitleAttribute>();
                    if (myAttr is null)
                    {
                        _title = string.Empty;
                    }
                    else
                    {
                        _title = myAttr.Title;
                    }
                }

                return _title;
            }
        }

        public string Trademark
        {
            get
            {

                if (string.IsNullOrEmpty(_trademark))
                {
                    var myAttr = GetAttribute<AssemblyTrademarkAttribute>();
                    if (myAttr is null)
                    {
                        _trademark = string.Empty;
                    }
                    else
                    {
                        _trademark = myAttr.Trademark;
                    }
                }

                return _trademark;
            }
        }

        public Version Version
        {
            get
            {
                // This is the assembly version from the assembly name, not a file version.
                return _assembly.GetName().Version;
            }
        }

        public long WorkingSet
        {
            get
            {
                // Process-wide figure, unrelated to the wrapped assembly.
                return Environment.WorkingSet;
            }
        }

        public string DirectoryPath
        {
            get
            {
                return System.IO.Path.GetDirectoryName(_assembly.Location);
            }
        }

        public string StackTrace
        {
            get
            {
                // Stack of the calling thread at the moment of access.
                return Environment.StackTrace;
            }
        }

        public ReadOnlyCollection<Assembly> LoadedAssemblies
        {
            get
            {
                // A new snapshot per access, so assemblies loaded later are not in an earlier
                // result.
                var oAssemblyList = new List<Assembly>();

                var assemblies = AppDomain.CurrentDomain.GetAssemblies();

                for (var i = 0; i < assemblies.Length; i++)
                {
                    oAssemblyList.Add(assemblies[i]);
                }

                return new ReadOnlyCollection<Assembly>(oAssemblyList);
            }
        }

        private T GetAttribute<T>() where T : Attribute
        {
            // Inherited attributes are included. The cast relies on the array being created with
            // the requested attribute type, and when several are present the first is used.
            var attributes = (T[])_assembly.GetCustomAttributes(typeof(T), true);
            if (attributes.Length == 0)
            {
                return null;
            }
            else
            {
                return (T)attributes[0];
            }
        }
    }
}
