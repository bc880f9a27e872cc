using System;
using System.Windows.Forms;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.Text;

namespace GarroVik.UserControls2
{

    /// <summary>
    /// Receives Trace/Debug output and shows it in a RichTextBox. All text changes are posted to
    /// the parent control's UI thread. While the box has focus, messages are held in a ring buffer
    /// and shown with a banner once it loses focus.
    /// </summary>
    public class RichTextBoxTraceListener : TraceListener
    {
        [DllImport("user32.dll", EntryPoint = "SendMessage")]
        private static extern IntPtr SendMessage(IntPtr hWnd, int msg, IntPtr wp, IntPtr lp);

        /// <summary>
        /// Default for TBLimit. LimitLines treats TBLimit as a number of lines, not characters.
        /// </summary>
        private const int C_LIMIT = 500000; // TextBox Limit

        private RichTextBox tBox;
        /// <summary>
        /// Only the six-argument constructor keeps this initial buffer of 500000 / 10 = 50000
        /// slots. The other constructors replace it with a TBLimit / 5 sized one.
        /// </summary>
        private RingStringBuffer limitLinesBuffer = new RingStringBuffer(C_LIMIT / 10);
        private int limit = C_LIMIT;
        /// <summary>
        /// WriteLine increments this and Write resets it to 0 after trimming. A trim check happens
        /// when counter % LimitLinesCheckInterval is 0, which includes the very first Write.
        /// </summary>
        private int counter;//Counter for line number register - default is 0
        private bool UseLimitLimitLines = false;
        public bool UseBufferedDisplayDelay = false;
        private StringBuilder displayBuffer = new StringBuilder(50000);
        /// <summary>
        /// Start of the current display-delay window. It is reset only when displayBuffer is
        /// flushed to the box.
        /// </summary>
        private DateTime startTime = DateTime.Now;
        /// <summary>
        /// Time of the last posted ScrollToCaret. It throttles scrolling to at most once per
        /// UpdateDisplayScrollTime.
        /// </summary>
        DateTime updateTime = DateTime.Now;

        public bool UpdateDisabledTextbox = true; //Update textbox even if disabled
        /// <summary>
        /// Default of 500000 / 5 = 100000 WriteLine calls between trim checks. The two- and
        /// six-argument constructors recompute it from TBLimit.
        /// </summary>
        int LimitLinesCheckInterval = 1* C_LIMIT/5;
        public int BufferedDisplayDelayInMs = 2000; //max interval for adding text to display
        public int UpdateDisplayScrollTime = 2000;  //update scroll to line maximum
        public int DisplayDelayBufferSize = 50000; //size of display buffer

        public RichTextBoxTraceListener(RichTextBox box)
        {
            this.tBox = box;
            // TBLimit still holds its default here, so the focus buffer gets 500000 / 5 = 100000
            // slots.
            this.limitLinesBuffer = new RingStringBuffer(TBLimit/5);
            this.UseLimitLimitLines = false;
            this.UseBufferedDisplayDelay = false;
            // In .NET Framework, Debug.Listeners and Trace.Listeners are the same collection. This
            // is why Close can remove the listener through Trace.Listeners.
            Debug.Listeners.Add(this);
        }

        public RichTextBoxTraceListener(RichTextBox box, int tbLimit)
        {
            this.tBox = box;
            this.TBLimit = tbLimit;
            // For example, tbLimit 1000 gives a trim check every 200 lines and a 200-slot focus
            // buffer.
            this.LimitLinesCheckInterval = TBLimit / 5;
            this.limitLinesBuffer = new RingStringBuffer(TBLimit / 5);
            this.UseLimitLimitLines = false;
            this.UseBufferedDisplayDelay = false;
            Debug.Listeners.Add(this);
        }
        public RichTextBoxTraceListener(RichTextBox box, //Parentclass
                              int tbLimit, //Textboxlimit Textbox
                              bool useBufferedDisplayDelay, //use buffered delay
                              int bufferedDisplayDelayInMs, // max time to wait for adding text
                              int updateDisplayScrollDelay, // delay scroll visible
                              int displayDelayBufferSize) // Display delay buffer size
        {
            this.tBox = box;
            this.TBLimit = tbLimit;
            this.UseLimitLimitLines = false;
            this.UseBufferedDisplayDelay = useBufferedDisplayDelay;
            this.DisplayDelayBufferSize = displayDelayBufferSize;
            this.BufferedDisplayDelayInMs = bufferedDisplayDelayInMs;
            this.LimitLinesCheckInterval = TBLimit / 5;
            // Values of 500 or less are raised to 500. For example, 300 becomes 500 and 800 stays
            // 800.
            this.UpdateDisplayScrollTime = (updateDisplayScrollDelay <= 500) ? 500 : updateDisplayScrollDelay; // below 1/2 sec is not allowed - will not be displayed
            Debug.Listeners.Add(this);
        }

        public override void Close()
        {
            Trace.Flush();
            // Removal happens before Trace.Close, so this listener is not closed again through the
            // collection.
            if (Trace.Listeners.Contains(this))
            {
                Trace.Listeners.Remove(this);
            }
            Trace.Close();

            base.Close();
        }
        /// <summary>
        /// Runs on the finalizer thread, and only while the listener is no longer referenced.
        /// Because it is still in Trace.Listeners, that normally happens only after Close.
        /// </summary>
        ~RichTextBoxTraceListener()
        {
            Trace.Flush();
            if (Trace.Listeners.Contains(this))
            {
                Trace.Listeners.Remove(this);
            }
            Trace.Close();
        }
        
        public int TBLimit
        {
            get { return this.limit; }
            set { this.limit = value; }
        }
        
        /// <summary>
        /// Must be paired with EndUpdate on the same handle. The first call suspends repainting of
        /// the box and EndUpdate resumes it.
        /// </summary>
        private void BeginUpdate()
        {
            SendMessage(this.tBox.Handle, 0x000B, (IntPtr)0, IntPtr.Zero);
        }
        private void EndUpdate()
        {
            SendMessage(this.tBox.Handle, 0x000B, (IntPtr)1, IntPtr.Zero);
        }

        /// <summary>
        /// Keeps only the newest `limit` lines of the box. The work is posted to the UI thread, so
        /// it runs after the update that queued it has finished.
        /// </summary>
        private void LimitLines(int limit, bool beginEndUpdate=false)
        {
            try
            {
                // Doesn't work if the object has been disposed
                if (this.tBox != null)
                {
                    if (UpdateDisabledTextbox || this.tBox.Enabled)
                    {
                        // Use invoke to ensure thread safety
                        this.tBox?.Parent?.BeginInvoke(new MethodInvoker(delegate
                        {
                            if (this.tBox.Lines.Length > limit)
                            {
                                string[] lines = new string[limit];
                                // For example, 1200 lines with limit 1000 gives start 200. Lines
                                // 200 to 1199 are kept.
                                int start = this.tBox.Lines.Length - limit;
                                Array.Copy(this.tBox.Lines, start, lines, 0, limit);
                                if (beginEndUpdate) 
                                { 
                                    BeginUpdate();
                                }
                                // Assigning Lines replaces the whole text, which also moves the
                                // caret. Write sets SelectionStart again on its next run.
                                this.tBox.Lines = lines;
                                if (beginEndUpdate)
                                { 
                                    EndUpdate(); 
                                    this.tBox.Invalidate(); 
                                }
                            }
                        }));
                    }
                }
            }
            catch (Exception)
            {
                // I tried everything but I can't fix logging errors thrown 
                // from other threads when the form is being closed
            }
        }

        public override void Write(string msg)
        {
            try
            {
                // Doesn't work if the object has been disposed
                if (this.tBox != null)
                {
                    if (UpdateDisabledTextbox || this.tBox.Enabled)
                    {
                        // Use invoke to ensure thread safety
                        this.tBox?.Parent?.BeginInvoke(new MethodInvoker(delegate 
                        {
                            // The focus test runs on the UI thread when the delegate executes, not
                            // when the message was logged.
                            if (!this.tBox.Focused)
                            {
                                if (UseBufferedDisplayDelay)
                                {
                                    // In delay mode each message is collected here. It reaches the
                                    // box only when a later Write finds the delay window expired.
                                    displayBuffer.Append(msg);
                                }
                                //Item 1: msg = entry, text to add
                                BeginUpdate();

                                //Item 2: if buffer has entries, add them to textbox
                                if (!this.limitLinesBuffer.IsEmpty)
                                {
                                    //Insert separator/ header
                                    this.tBox.Text += "\r\n\r\n==================\r\n";
                                    // Held messages are written before the current message, so the
                                    // text keeps arrival order.
                                    this.tBox.Text += "\r\n<FROM BUFFER Data:\r\n";
                                    // Writes the held messages oldest first. If the ring wrapped,
                                    // a notice comes first.
                                    this.tBox.Text += this.limitLinesBuffer.ToString();
                                    this.tBox.Text += "\r\nFROM BUFFER/>\r\n";
                                    this.tBox.Text += "\r\n==================\r\n\r\n";

                                    //Clear Buffer for next fill (until not focused again)
                                    this.limitLinesBuffer.Clear();
                                }
                                //Item 3: if Use buffered display and msg added, wait bufferdelay
                                if (UseBufferedDisplayDelay)
                                {
                                    // There is no timer. For example, with 2000 ms, messages
                                    // logged within 2 s of the last flush wait for the first Write
                                    // after that, and the final batch stays hidden until another
                                    // Write arrives.
                                    if (DateTime.Now.Subtract(startTime).TotalMilliseconds > BufferedDisplayDelayInMs)
                                    {
                                        this.tBox.Text += displayBuffer.ToString();
                                        displayBuffer.Clear();
                                        startTime = DateTime.Now;
                                    }
                                }
                                else //Add text immediately
                                {
                                    // Every += rewrites the entire Text, so the cost grows with
                                    // the length of the box.
                                    this.tBox.Text += msg;
                                }

                                //Item 4: limit lines to Buffer
                                if (!UseLimitLimitLines && counter % LimitLinesCheckInterval == 0)
                                {
                                    LimitLines(TBLimit);
                                    counter = 0;
                                }

                                // Moving the caret to the end is what lets ScrollToCaret show the
                                // newest line.
                                this.tBox.SelectionStart = this.tBox.TextLength; // scroll down
                                if (DateTime.Now.Subtract(updateTime).TotalMilliseconds > UpdateDisplayScrollTime)
                                {
                                    // Posted separately, so the scroll runs after EndUpdate and
                                    // the repaint.
                                    this.tBox.BeginInvoke(new Action(() => this.tBox.ScrollToCaret()));
                                    updateTime = DateTime.Now;
                                }
                                EndUpdate();
                                this.tBox.Invalidate();
                            }
                            else //if focused
                            {
                                // Append adds the text to the most recently added slot instead of
                                // taking a new one. Before any Add, it takes a new slot.
                                this.limitLinesBuffer.Append(msg);
                            }
                        }));
                    }
                }
            }
            catch (Exception)
            {
                // I tried everything but I can't fix logging errors thrown 
                // from other threads when the form is being closed
            }
        }

        public override void WriteLine(string msg)
        {
            try
            {
                // Doesn't work if the object has been disposed
                if (this.tBox != null)
                {
                    if (UpdateDisabledTextbox || this.tBox.Enabled)
                    {
                        // Use invoke to ensure thread safety
                        this.tBox?.Parent?.BeginInvoke(new MethodInvoker(delegate
                        {
                            if (!this.tBox.Focused)
                            {
                                // This calls Write while already on the UI thread. Write posts
                                // again, so its delegate runs later, and it may find the box
                                // focused by then.
                                Write(msg + "\r\n");
                                // The increment happens before the nested Write delegate runs, so
                                // that delegate sees the updated count.
                                counter++;
                            }
                            else //if focused
                            {
                                // Each focused WriteLine takes a new ring slot without a line
                                // break. ToString adds the line breaks.
                                this.limitLinesBuffer.Add(msg);
                            }
                        }));
                    }
                }
            }
            catch (Exception)
            {
                // I tried everything but I can't fix logging errors thrown 
                // from other threads when the form is being closed
            }
        }
    }

    /// <summary>
    /// Same behaviour as RichTextBoxTraceListener, but for a plain TextBox. Keep both classes in
    /// step when changing either one.
    /// </summary>
    public class TextBoxTraceListener : TraceListener
    {
        #region // Invokeravw
        [DllImport("user32.dll", EntryPoint = "SendMessage")]
        private static extern IntPtr SendMessage(IntPtr hWnd, int msg, IntPtr wp, IntPtr lp);

        private const int C_LIMIT = 500000; // TextBox Limit

        private TextBox tBox;
        private RingStringBuffer limitLinesBuffer = new RingStringBuffer(C_LIMIT / 10);
        #endregion

        private int limit = C_LIMIT;
        private int counter;//Counter for line number register - default is 0
        private bool UseLimitLimitLines = false;
        public bool UseBufferedDisplayDelay = false;
        private StringBuilder displayBuffer = new StringBuilder(50000);
        private DateTime startTime = DateTime.Now;
        DateTime updateTime = DateTime.Now;

        public bool UpdateDisabledTextbox = true; //Update textbox even if disabled
        int LimitLinesCheckInterval = 1* C_LIMIT/5;
        public int BufferedDisplayDelayInMs = 2000; //max interval for adding text to display
        public int UpdateDisplayScrollTime = 2000;  //update scroll to line maximum
        public int DisplayDelayBufferSize = 50000; //size of display buffer

        public TextBoxTraceListener(TextBox box)
        {
            this.tBox = box;
            // TBLimit still holds its default here, so the focus buffer gets 100000 slots.
            this.limitLinesBuffer = new RingStringBuffer(TBLimit/5);
            this.UseLimitLimitLines = false;
            this.UseBufferedDisplayDelay = false;
            Debug.Listeners.Add(this);
        }

        public TextBoxTraceListener(TextBox box, int tbLimit)
        {
            this.tBox = box;
            this.TBLimit = tbLimit;
            this.LimitLinesCheckInterval = TBLimit / 5;
            this.limitLinesBuffer = new RingStringBuffer(TBLimit / 5);
            this.UseLimitLimitLines = false;
            this.UseBufferedDisplayDelay = false;
            Debug.Listeners.Add(this);
        }
        public TextBoxTraceListener(TextBox box, //Parentclass
                              int tbLimit, //Textboxlimit Textbox
                              bool useBufferedDisplayDelay, //use buffered delay
                              int bufferedDisplayDelayInMs, // max time to wait for adding text
                              int updateDisplayScrollDelay, // delay scroll visible
                              int displayDelayBufferSize) // Display delay buffer size
        {
            this.tBox = box;
            this.TBLimit = tbLimit;
            this.UseLimitLimitLines = false;
            this.UseBufferedDisplayDelay = useBufferedDisplayDelay;
            this.DisplayDelayBufferSize = displayDelayBufferSize;
            this.BufferedDisplayDelayInMs = bufferedDisplayDelayInMs;
            this.LimitLinesCheckInterval = TBLimit / 5;
            // Values of 500 or less are raised to 500.
            this.UpdateDisplayScrollTime = (updateDisplayScrollDelay <= 500) ? 500 : updateDisplayScrollDelay; // below 1/2 sec is not allowed - will not be displayed
            Debug.Listeners.Add(this);
        }

        public override void Close()
        {
            Trace.Flush();
            if (Trace.Listeners.Contains(this))
            {
                Trace.Listeners.Remove(this);
            }
            Trace.Close();

            base.Close();
        }
        ~TextBoxTraceListener()
        {
            Trace.Flush();
            if (Trace.Listeners.Contains(this))
            {
                Trace.Listeners.Remove(this);
            }
            Trace.Close();
        }
        
        public int TBLimit
        {
            get { return this.limit; }
            set { this.limit = value; }
        }
        
        private void BeginUpdate()
        {
            // Must be paired with EndUpdate on the same handle, or the box stays unpainted.
            SendMessage(this.tBox.Handle, 0x000B, (IntPtr)0, IntPtr.Zero);
        }
        private void EndUpdate()
        {
            SendMessage(this.tBox.Handle, 0x000B, (IntPtr)1, IntPtr.Zero);
        }

        private void LimitLines(int limit, bool beginEndUpdate=false)
        {
            try
            {
                // Doesn't work if the object has been disposed
                if (this.tBox != null)
                {
                    if (UpdateDisabledTextbox || this.tBox.Enabled)
                    {
                        // Use invoke to ensure thread safety
                        this.tBox?.Parent?.BeginInvoke(new MethodInvoker(delegate
                        {
                            if (this.tBox.Lines.Length > limit)
                            {
                                string[] lines = new string[limit];
                                // For example, 1200 lines with limit 1000 keeps lines 200 to 1199.
                                int start = this.tBox.Lines.Length - limit;
                                Array.Copy(this.tBox.Lines, start, lines, 0, limit);
                                if (beginEndUpdate) 
                                { 
                                    BeginUpdate();
                                }
                                this.tBox.Lines = lines;
                                if (beginEndUpdate)
                                { 
                                    EndUpdate(); 
                                    this.tBox.Invalidate(); 
                                }
                            }
                        }));
                    }
                }
            }
            catch (Exception)
            {
                // I tried everything but I can't fix logging errors thrown 
                // from other threads when the form is being closed
            }
        }

        public override void Write(string msg)
        {
            try
            {
                // Doesn't work if the object has been disposed
                if (this.tBox != null)
                {
                    if (UpdateDisabledTextbox || this.tBox.Enabled)
                    {
                        // Use invoke to ensure thread safety
                        this.tBox?.Parent?.BeginInvoke(new MethodInvoker(delegate 
                        {
                            if (!this.tBox.Focused)
                            {
                                if (UseBufferedDisplayDelay)
                                {
                                    displayBuffer.Append(msg);
                                }
                                //Item 1: msg = entry, text to add
                                BeginUpdate();

                                //Item 2: if buffer has entries, add them to textbox
                                if (!this.limitLinesBuffer.IsEmpty)
                                {
                                    //Insert separator/ header
                                    this.tBox.Text += "\r\n\r\n==================\r\n";
                                    this.tBox.Text += "\r\n<FROM BUFFER Data:\r\n";
                                    this.tBox.Text += this.limitLinesBuffer.ToString();
                                    this.tBox.Text += "\r\nFROM BUFFER/>\r\n";
                                    this.tBox.Text += "\r\n==================\r\n\r\n";

                                    //Clear Buffer for next fill (until not focused again)
                                    this.limitLinesBuffer.Clear();
                                }
                                //Item 3: if Use buffered display and msg added, wait bufferdelay
                                if (UseBufferedDisplayDelay)
                                {
                                    // For example, with 2000 ms, buffered text appears only on the
                                    // first Write more than 2 s after the last flush.
                                    if (DateTime.Now.Subtract(startTime).TotalMilliseconds > BufferedDisplayDelayInMs)
                                    {
                                        this.tBox.Text += displayBuffer.ToString();
                                        displayBuffer.Clear();
                                        startTime = DateTime.Now;
                                    }
                                }
                                else //Add text immediately
                                {
                                    this.tBox.Text += msg;
                                }

                                //Item 4: limit lines to Buffer
                                if (!UseLimitLimitLines && counter % LimitLinesCheckInterval == 0)
                                {
                                    LimitLines(TBLimit);
                                    counter = 0;
                                }

                                this.tBox.SelectionStart = this.tBox.TextLength; // scroll down
                                if (DateTime.Now.Subtract(updateTime).TotalMilliseconds > UpdateDisplayScrollTime)
                                {
                                    this.tBox.BeginInvoke(new Action(() => this.tBox.ScrollToCaret()));
                                    updateTime = DateTime.Now;
                                }
                                EndUpdate();
                                this.tBox.Invalidate();
                            }
                            else //if focused
                            {
                                // Adds to the most recently added slot, so Write output while
                                // focused does not take a new entry.
                                this.limitLinesBuffer.Append(msg);
                            }
                        }));
                    }
                }
            }
            catch (Exception)
            {
                // I tried everything but I can't fix logging errors thrown 
                // from other threads when the form is being closed
            }
        }

        public override void WriteLine(string msg)
        {
            try
            {
                // Doesn't work if the object has been disposed
                if (this.tBox != null)
                {
                    if (UpdateDisabledTextbox || this.tBox.Enabled)
                    {
                        // Use invoke to ensure thread safety
                        this.tBox?.Parent?.BeginInvoke(new MethodInvoker(delegate
                        {
                            if (!this.tBox.Focused)
                            {
                                // The nested Write posts again, so the focus state is checked a
                                // second time when it runs.
                                Write(msg + "\r\n");
                                counter++;
                            }
                            else //if focused
                            {
                                // Each focused WriteLine takes its own ring slot. The oldest slot
                                // is overwritten once the ring is full.
                                this.limitLinesBuffer.Add(msg);
                            }
                        }));
                    }
                }
            }
            catch (Exception)
            {
                // I tried everything but I can't fix logging errors thrown 
                // from other threads when the form is being closed
            }
        }
    }

    /// <summary>
    /// ring string buffer for illegal write operations (to non focused text boxes)
    /// </summary>
    public class RingStringBuffer
    {
        private string[] buffer;
        private bool filled;
        private int nextFree;
        private int limit = 100;//ringbuffer size
        private bool empty = true;

        /// <summary>
        /// linesLimit must be greater than 0, because Add takes the index modulo buffer.Length.
        /// </summary>
        public RingStringBuffer(int linesLimit)
        {
            this.limit = linesLimit;
            this.buffer = new string[linesLimit];
            this.nextFree = 0;
            this.filled = false;
        }

        public bool IsEmpty
        {
            get
            {
                return this.empty;
            }
        }

        /// <summary>
        /// Writes at nextFree and then advances with wraparound. For example, with size 3, adding
        /// a, b, c leaves nextFree 0 and filled true, and adding d then overwrites a.
        /// </summary>
        public void Add(string s)
        {
            buffer[this.nextFree] = s;
            this.nextFree = (this.nextFree + 1) % buffer.Length;
            // Once set, filled stays true until Clear, even though nextFree keeps moving.
            filled |= (this.nextFree == 0);
            empty = false;
        }

        public void Append(string s)
        {
            // Adds to the text of the last added entry. Before any Add, it takes a new slot.
            if (this.nextFree == 0 && !this.filled) { Add(s); return; }
            buffer[(this.nextFree + buffer.Length - 1) % buffer.Length] += s;
            empty = false;
        }

        public void Clear()
        {
            // Allocates a fresh array instead of clearing the old one, so an array returned
            // earlier by GetBuffer keeps its contents.
            buffer = new string[limit];
            this.nextFree = 0;
            this.filled = false;
            empty = true;
        }

        /// <summary>
        /// Returns the internal array in slot order, not oldest first, and the array can contain
        /// null slots.
        /// </summary>
        public string[] GetBuffer()
        {
            return buffer;
        }

        public override string ToString()
        {
            StringBuilder b = new StringBuilder();
            // When wrapped, the oldest entry is at nextFree. For example, size 4 with nextFree 1
            // outputs slots 1, 2, 3 and then 0.
            int start = filled ? this.nextFree : 0;
            // When not wrapped, only slots 0 to nextFree - 1 are written. An empty buffer gives an
            // empty string.
            int end = filled ? this.limit : this.nextFree;
            if (filled)
            {
                b.AppendLine(" [[( !RINGBUFFER EXCEEDED - ENTRIES REMOVED! )]]\r\n");
            }

            for (int i = start; i < end; i++)
            { //output from OLDEST to NEWEST entry
                // AppendLine puts a line break after every entry, so entries added without one
                // still appear on separate lines.
                b.AppendLine(buffer[i]);
            }
            if (filled)
            {
                for (int i = 0; i < start; i++)
                {
                    b.AppendLine(buffer[i]);
                }
            }
            return b.ToString();
        }
    }

    /// <summary>
    /// Generic form of RingStringBuffer with the same slot rules. Entries are turned into text with
    /// ToString.
    /// </summary>
    public class RingTBuffer<T>
    {
        private T[] buffer;
        private bool filled;
        private int nextFree;
        private int limit = 100;//ringbuffer size
        private bool empty = true;

        public RingTBuffer(int linesLimit)
        {
            this.limit = linesLimit;
            this.buffer = new T[linesLimit];
            this.nextFree = 0;
            this.filled = false;
        }

        public bool IsEmpty
        {
            get
            {
                return this.empty;
            }
        }

        /// <summary>
        /// Same wraparound as RingStringBuffer.Add. The size must be greater than 0.
        /// </summary>
        public void Add(T s)
        {
            buffer[this.nextFree] = s;
            this.nextFree = (this.nextFree + 1) % buffer.Length;
            filled |= (this.nextFree == 0);
            empty = false;
        }

        /// <summary>
        /// Replaces the last added entry rather than adding a new one.
        /// </summary>
        public void Append(T s)
        {
            buffer[this.nextFree == 0 ? 0 : this.nextFree - 1] = s;
            empty = false;
        }

        public void Clear()
        {
            buffer = new T[limit];
            this.nextFree = 0;
            this.filled = false;
            empty = true;
        }

        public T[] GetBuffer()
        {
            return buffer;
        }

        public override string ToString()
        {
            StringBuilder b = new StringBuilder();
            // When wrapped, output starts at nextFree, the oldest entry, then continues from slot
            // 0.
            int start = filled ? this.nextFree : 0;
            int end = filled ? this.limit : this.nextFree;
            if (filled)
            {
                b.AppendLine(" [[( !RINGBUFFER EXCEEDED - ENTRIES REMOVED! )]]\r\n");
            }

            for (int i = start; i < end; i++)
            { //output from OLDEST to NEWEST entry
                b.AppendLine(buffer[i].ToString());
            }
            if (filled)
            {
                for (int i = 0; i < start; i++)
                {
                    b.AppendLine(buffer[i].ToString());
                }
            }
            return b.ToString();
        }
    }
}
