using System;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;

namespace GarroVik.UserControls2
{
  /// <summary>
  /// This class extends the TextWriterTraceListener class from the
  /// Diagnostics framework by on top frequenctly flushing output
  /// records to disk.
  /// 
  /// It should be used to ensure that no logging events are lost
  /// if the running app would happen to crash.
  /// 
  /// The flush will happen in the context of the general thread
  /// which athe application is running, and so should be used when
  /// the amount of logging being done is reasonably small.
  /// </summary>
  public class FileTraceListener : TextWriterTraceListener
  {
    /// <summary>
    /// This field is a Stream object that we will be
    /// using to buffer records and flush them to disk.
    /// We hold onto it, so that it cannot be garbage collected.
    /// </summary>
    /// 
    private FileStream objStream;

    /// <summary>
    /// The class can also be used to provide a listener that cannot
    /// be removed by the called.
    /// </summary>
    /// 
    private TextWriterTraceListener objTraceListener;

    /// <summary>
    /// The file writer that StartListener registers in Trace.Listeners.
    /// </summary>
    private TextWriterTraceListener fileWriter;

    /// <summary>
    /// This field holds the file path that we have used to
    /// create our logger. We expose it, so that caller can
    /// get this information if it needs to. (Can also be 
    /// helpful for debugging)
    /// </summary>
    private string filePath = @"C:\\LD_Logs\\CTTraceLogFile_" + DateTime.Now.ToString("yyyyMMdd_HHmmss") + ".log";


    /// <summary>
    /// Default constructor for the class. The log file is created
    /// at the default location with a time stamped name.
    /// </summary>
    /// 
    public FileTraceListener()
      : base()
    {
      // Start listening for trace messages
      StartListener();
    }



    /// <summary>
    /// This version of the constructor is used to indicate
    /// where the output file will be created. You may specify either
    /// a full path or a relative path.  You may also indicate whether
    /// the file is a folder, in which case we will automatically create
    /// a file name to be used and place it in the specified folder.
    /// </summary>
    /// 
    /// <param name="file">name of the file or folder to store trace logs in</param>
    /// <param name="isFolder">indicates whether <paramref>file</paramref> is a folder or a file</param>
    public FileTraceListener(string file, Boolean isFolder)
      : base()
    {
      // Path.GetDirectoryName drops the last segment, so a folder must end with a separator:
      // "a\b\" puts the file in a\b, but "a\b" puts it in a.
      if (isFolder)
      {  // generate a file path
        // The name is stamped to the second, so two instances started within the same second get
        // the same file.
        filePath = Path.Combine(Path.GetDirectoryName(file), "CTTraceLogFile_" + DateTime.Now.ToString("yyyyMMdd_HHmmss") + ".log");
      }
      else
      {
        filePath = file;
      }
      // Start listening for trace messages
      StartListener();
    }


    /// <summary>
    /// This version of the constructor is used if we are to
    /// create our own logging file, based on the specified
    /// file and location.
    /// </summary>
    /// 
    /// <param name="file">Path to the file into which to write
    /// the trace messages (can be a local or UNC path)</param>
    /// 
    public FileTraceListener(string file)
      : base()
    {
      filePath = file;

      // Start listening for trace messages
      StartListener();
    }


        /// <summary>
        /// Exposed accessor for the log file that this instance is writing to.
        /// </summary>
        /// 
        public string FilePath
        {
            get { return filePath; }
        }



        /// <summary>
        /// The destructor for the class. We need this, to ensure
        /// that our underlying file/stream objects are closed
        /// and any pending messages flushed.
        /// </summary>
        /// 
        ~FileTraceListener()
    {
      // Flush all output to disk
      Trace.Flush();

      // detach out stream from the Trace listener (if necessary)
      if (objTraceListener != null)
        Trace.Listeners.Remove(objTraceListener);

      // detach and close our own file writer only
      if (fileWriter != null)
      {
        Trace.Listeners.Remove(fileWriter);
        fileWriter.Close();
      }

      // close the backing stream
      if (objStream != null)
      {
        // close the file stream
        objStream.Close();

        // clean up our fields
        objStream = null;
      }
    }



    /// <summary>
    /// This method handles the creation of a file trace listener. It only
    /// gets called once at start-up from the constructor. Instead of using 
    /// the std TextWriterTraceListener(<filename>) construct, we use this version
    /// so that we have more control over file creation/protection parameters.
    /// </summary>
    /// 
    private void StartListener()
    {
      // Ensure the folder is there to receive our file by
      // creating it (if it's not already there).
      Directory.CreateDirectory(Path.GetDirectoryName(filePath));

      // Create a stream to write to the file
      objStream = new FileStream(filePath, FileMode.Append);

      // Start sending trace messages to the stream
      TextWriterTraceListener writer = new TextWriterTraceListener(objStream);
      fileWriter = writer;

      // The file writer is a separate listener in the global Trace.Listeners and receives every
      // Trace call. Append keeps an existing file and adds new records after its end.
      Trace.Listeners.Add(writer);
    }


        // These 2 routines override the default operation, where we 
        // close the listener when our app. closes. We do this to 
        // ensure that when that control is "offered" to us, we act
        // as an input filter and simply forward these commands on.
        // In this way, we can "keep listening". If this service were
        // a windows service, and not a normal window app, this would
        // not be necessary, since this behaviour would naturally allow
        // us to live beyond the regular close/dispose of a normal app.
        //
        public override void Close()
        {
            // Flush first, so buffered lines reach the file before Trace.Close closes every
            // registered listener, not only the file writer.
            Trace.Flush();
            if (objTraceListener != null)
                Trace.Listeners.Remove(objTraceListener);
            Trace.Close();
            if (objStream != null)
            {
                // Trace.Close already closed the file writer and with it this stream. A second
                // Close does nothing, and nulling the field makes the finalizer skip it.
                objStream.Close();
                objStream = null;
            }

            // call the class that we have implicitly extended for cleanup service
            base.Close();
        }

/// <summary>
    /// Overriden to provide a 'nice' implicit flush
    /// whenever we are asked to log events/messages.
    /// </summary>
    /// 
    /// <param name="msg">Message to write into the log file</param>
    /// 
    public override void WriteLine(string msg)
    {
      base.WriteLine(msg);
      // Trace.Flush flushes every registered listener, including the file writer, so each line is
      // on disk before WriteLine returns. Write without a line end is not flushed here.
      Trace.Flush();
    }

  } // class FileTraceListener

} // namespace
