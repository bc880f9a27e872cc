/*
 * Keeps one process-wide logger object for an SQLite file and writes each trace message as one
 * row. GetInstance creates the object on first use for the current path, and the constructor makes
 * sure the table exists. SwitchLog replaces that object with one for a new path. Every insert
 * opens its own connection, writes one parameterized row and closes it again. All of this runs
 * under the same static lock that guards the singleton, so writes from several threads are
 * serialized.
 */
using System;
using System.IO;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.Wrapper.Base.DataTypes;
using Microsoft.Data.Sqlite;

namespace GarroVik.Communication.SQLite
{
    /// <summary>
    /// Trace log of the communication layer in an SQLite file (Communication.ShowAndLogDebugMessage writes
    /// here when Dbg_TraceLog is on). One table, one row per message; SwitchLog changes the file.
    /// </summary>
    public sealed class TraceLogDB
    {
        private static readonly object oLock = new object();
        private static TraceLogDB oInstance;
        /// <summary>
        /// GetInstance uses this path when no object exists yet. It starts in the user's temp
        /// folder, and SwitchLog replaces it.
        /// </summary>
        private static string sLogFilePath = Path.Combine(Path.GetTempPath(), "GarroVikTraceLog.sqlite");

        private readonly string sFilePath;

        private TraceLogDB(string sPath)
        {
            this.sFilePath = sPath;
            // Opening the connection creates the file if it is missing, and IF NOT EXISTS lets an
            // existing log file be reused with its rows kept.
            using (SqliteConnection oConn = Open())
            using (SqliteCommand oCmd = oConn.CreateCommand())
            {
                oCmd.CommandText = "CREATE TABLE IF NOT EXISTS TraceLog (Id INTEGER PRIMARY KEY AUTOINCREMENT, Time TEXT NOT NULL, Class TEXT, Level INTEGER, Thread TEXT, ErrorCode INTEGER, Message TEXT, PortName TEXT, PortType TEXT)";
                oCmd.ExecuteNonQuery();
            }
        }

        public static TraceLogDB GetInstance
        {
            get
            {
                lock (oLock)
                {
                    // If the constructor throws, for example because the file cannot be opened,
                    // oInstance stays null and the next call tries again.
                    return oInstance ??= new TraceLogDB(sLogFilePath);
                }
            }
        }

        public string FilePath => this.sFilePath;

        /// <summary>Directs the following entries to another file.</summary>
        public static void SwitchLog(string sPath)
        {
            if (string.IsNullOrEmpty(sPath)) return;
            // Callers that kept a reference from an earlier GetInstance still write to the old
            // file, because each object's path is fixed when it is constructed.
            lock (oLock)
            {
                sLogFilePath = sPath;
                oInstance = new TraceLogDB(sPath);
            }
        }

        public void InsertLogData(string sClass, EDebugLevel eLevel, string sThread, int iErrorCode, string sMessage)
        {
            Insert(sClass, eLevel, sThread, iErrorCode, sMessage, null, null);
        }

        public void InsertLogData(string sClass, EDebugLevel eLevel, string sThread, string sMessage, string sPortName, EPortType ePortType)
        {
            // Port messages carry no error code, so 0 is stored, and the port type is stored as
            // its enum name.
            Insert(sClass, eLevel, sThread, 0, sMessage, sPortName, ePortType.ToString());
        }

        private void Insert(string sClass, EDebugLevel eLevel, string sThread, int iErrorCode, string sMessage, string sPortName, string sPortType)
        {
            // The lock is the static one shared with GetInstance and SwitchLog, so inserts from
            // any instance run one at a time and never overlap a replacement of the singleton.
            lock (oLock)
            {
                using (SqliteConnection oConn = Open())
                using (SqliteCommand oCmd = oConn.CreateCommand())
                {
                    oCmd.CommandText = "INSERT INTO TraceLog (Time, Class, Level, Thread, ErrorCode, Message, PortName, PortType) VALUES ($time, $class, $level, $thread, $code, $msg, $port, $type)";
                    // Time is stored as text in the round-trip format "o", which keeps fractional
                    // seconds and the local offset.
                    oCmd.Parameters.AddWithValue("$time", DateTime.Now.ToString("o"));
                    oCmd.Parameters.AddWithValue("$class", (object)sClass ?? DBNull.Value);
                    oCmd.Parameters.AddWithValue("$level", (int)eLevel);
                    oCmd.Parameters.AddWithValue("$thread", (object)sThread ?? DBNull.Value);
                    oCmd.Parameters.AddWithValue("$code", iErrorCode);
                    oCmd.Parameters.AddWithValue("$msg", (object)sMessage ?? DBNull.Value);
                    oCmd.Parameters.AddWithValue("$port", (object)sPortName ?? DBNull.Value);
                    oCmd.Parameters.AddWithValue("$type", (object)sPortType ?? DBNull.Value);
                    oCmd.ExecuteNonQuery();
                }
            }
        }

        private SqliteConnection Open()
        {
            SqliteConnection oConn = new SqliteConnection("Data Source=" + this.sFilePath);
            oConn.Open();
            return oConn;
        }
    }
}
