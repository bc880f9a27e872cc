namespace GarroVik.Communication.Base.DataTypes
{
    #region Using

    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Linq;
    using System.Reflection;

    #endregion Using

    /// <summary>
    /// Usful struct to hold Informations from Stack Trace
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public struct SStackTrace
    {
        #region Fields

        /// <summary>
        /// Assembly from call
        /// </summary>
        public Assembly Assembly;

        /// <summary>
        /// Name of Assembly (Dll)
        /// </summary>
        public string AssemblyName;

        /// <summary>
        /// Uniqe identifier for assembly
        /// </summary>
        public string AssemblyIdentifier;

        /// <summary>
        /// Assembly from frame (Line call)
        /// </summary>
        public Assembly AssemblyFrame;

        /// <summary>
        /// Uniqe identifier for assembly
        /// </summary>
        public string AssemblyFrameIdentifier;

        /// <summary>
        /// Name from frame call assemly
        /// </summary>
        public string AssemblyNameFrame;

        /// <summary>
        /// Class name
        /// </summary>
        public string ClassName;

        /// <summary>
        /// Method
        /// </summary>
        public string Method;

        /// <summary>
        /// Type
        /// </summary>
        public string RType;

        /// <summary>
        /// Line in File
        /// </summary>
        public int FileLine;

        /// <summary>
        /// Line in Intermediate Language
        /// </summary>
        public int IlLine;

        #endregion Fields

        #region Constructors and Destructors

        /// <summary>
        /// Initializes a new instance of the <see cref="SStackTrace" /> struct.
        /// </summary>
        /// <param name="frame">The frame.</param>
        public SStackTrace(StackFrame frame)
        {
            // Assembly.GetCallingAssembly reports the assembly whose code invoked this
            // constructor, which can differ from the frame's assembly; JIT inlining of the caller
            // can shift which assembly is reported.
            this.Assembly = System.Reflection.Assembly.GetCallingAssembly();
            // The identifier joins the full display name and the escaped code base with a newline,
            // so two loads of the same name from different paths stay distinguishable.
            this.AssemblyIdentifier = System.Reflection.Assembly.GetCallingAssembly().FullName.ToString() + System.Environment.NewLine + Assembly.GetCallingAssembly().EscapedCodeBase.ToString();
            this.AssemblyName = System.Reflection.Assembly.GetCallingAssembly().GetName().Name.ToString(); // Assembly calling this struct
            // Every frame-based field reads frame.GetMethod(); a frame without a method, or a
            // method without a declaring type (such as a dynamic method), throws
            // NullReferenceException here.
            this.AssemblyFrame = frame.GetMethod().DeclaringType.Assembly;
            this.AssemblyFrameIdentifier = frame.GetMethod().DeclaringType.Assembly.FullName.ToString() + System.Environment.NewLine + frame.GetMethod().DeclaringType.Assembly.EscapedCodeBase.ToString();
            this.AssemblyNameFrame = frame.GetMethod().DeclaringType.Assembly.GetName().Name.ToString(); // Assembly of the frame method
            this.ClassName = frame.GetMethod().DeclaringType.Name.ToString(); // Class caller
            this.Method = frame.GetMethod().Name.ToString(); // Method
            // ReflectedType names the type the method was obtained through, which for an inherited
            // method can be a derived class, while ClassName names the type that declares it.
            this.RType = frame.GetMethod().ReflectedType.Name.ToString(); // Variable Base
            // GetFileLineNumber returns 0 when no debug symbols are available, so a zero line
            // means "unknown", not line zero.
            this.FileLine = frame.GetFileLineNumber(); // Line in File
            // The IL offset is still available without symbols and can locate the call when
            // FileLine is 0.
            this.IlLine = frame.GetILOffset(); // Offset in Intermediate Language
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SStackTrace"/> struct.
        /// </summary>
        /// <param name="sAssemblyName">Name of the s assembly dll.</param>
        /// <param name="sAssemblyIdentifier">The s assembly identifier.</param>
        /// <param name="sAssemblyNameFrame">The s assembly name frame.</param>
        /// <param name="sAssemblyFrameIdentifier">The s assembly frame identifier.</param>
        /// <param name="sClassName">Name of the s class.</param>
        /// <param name="sMethod">The s method.</param>
        /// <param name="sRType">Type of the s r.</param>
        /// <param name="iLineFile">The i line file.</param>
        /// <param name="iLineIL">The i line il.</param>
        public SStackTrace(string sAssemblyName, string sAssemblyIdentifier, string sAssemblyNameFrame, string sAssemblyFrameIdentifier, string sClassName, string sMethod, string sRType, int iLineFile, int iLineIL)
        {
            // Built from stored strings, so the Assembly references stay null; consumers must rely
            // on the string fields only.
            this.AssemblyName = sAssemblyName;
            this.AssemblyIdentifier = sAssemblyIdentifier;
            this.AssemblyNameFrame = sAssemblyNameFrame;
            this.AssemblyFrameIdentifier = sAssemblyFrameIdentifier;
            this.ClassName = sClassName;
            this.Method = sMethod;
            this.RType = sRType;
            this.FileLine = iLineFile;
            this.IlLine = iLineIL;
            this.Assembly = null;
            this.AssemblyFrame = null;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SStackTrace"/> struct.
        /// </summary>
        /// <param name="sAssemblyName">Name of the s assembly.</param>
        /// <param name="sAssemblyNameFrame">The s assembly name frame.</param>
        /// <param name="sClassName">Name of the s class.</param>
        /// <param name="sMethod">The s method.</param>
        /// <param name="sRType">Type of the s r.</param>
        /// <param name="iLineFile">The i line file.</param>
        /// <param name="iLineIL">The i line il.</param>
        public SStackTrace(string sAssemblyName, string sAssemblyNameFrame, string sClassName, string sMethod, string sRType, int iLineFile, int iLineIL)
        {
            // This overload leaves both identifiers null as well, so ToString and any comparison
            // must tolerate null identifiers.
            this.AssemblyName = sAssemblyName;
            this.AssemblyNameFrame = sAssemblyNameFrame;
            this.ClassName = sClassName;
            this.Method = sMethod;
            this.RType = sRType;
            this.FileLine = iLineFile;
            this.IlLine = iLineIL;
            this.Assembly = null;
            this.AssemblyIdentifier = null;
            this.AssemblyFrame = null;
            this.AssemblyFrameIdentifier = null;
        }

        #endregion Constructors and Destructors

        #region Methods

        /// <summary>
        /// Convert Struct to String
        /// </summary>
        /// <returns>StackTrace as String</returns>
        public override string ToString()
        {
            // The identifier fields are left out, so entries from same-named assemblies loaded
            // from different paths print identically.
            return "Assembly: " + this.AssemblyName + " (" + this.AssemblyNameFrame + ") "
                    + "Type: " + this.RType + " "
                    + "Meth: " + this.Method + " "
                    + "(" + this.ClassName + ") "
                    + "L: " + this.FileLine + " "
                    + ": " + this.IlLine;
        }
        #endregion Methods
    }
}
