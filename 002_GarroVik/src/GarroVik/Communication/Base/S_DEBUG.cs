using System;
using System.Runtime.CompilerServices;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.Wrapper.Interfaces;

namespace GarroVik.Communication.Base
{
    /// <summary>
    /// Debug output for classes that log through "using static S_DEBUG" (adapter wrapper, bootloaders):
    /// the same console/trace-database path as Communication.ShowAndLogDebugMessage.
    /// </summary>
    public static class S_DEBUG
    {
        public static void ShowAndLogDebugMessage(Lazy<string> sClass, Lazy<string> sThreadIdentification, Lazy<string> s, EDebugLevel iDebugLevel, IPortIdentifier port = null, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            Communication.ShowAndLogDebugMessage(sClass, sThreadIdentification, s, iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        public static string GetThreadID()
        {
            return Communication.GetThreadID();
        }
    }
}
