// Stands in for the Symbol barcode reader of the handheld (namespace Symbol.Barcode), whose SDK and
// device can't be had: a plain device whose scans are the lines of the program's standard input.
// A line that arrives while a read is submitted (Actions.Read) fills that read's ReaderData and
// raises ReadNotify on the thread that submitted it (the form's thread); other lines are lost, as
// a scan is when the reader isn't reading.
using System;
using System.Threading;
using Symbol.Exceptions;

namespace Symbol.Barcode
{
    public enum ReaderDataTypes { Text }
    public enum ReaderDataLengths { MaximumLabel }

    public class ReaderData : IDisposable
    {
        public ReaderData(ReaderDataTypes type, ReaderDataLengths length) { }
        public Results Result { get; internal set; }
        public string Source { get; internal set; }
        public string Text { get; internal set; }
        public void Dispose() { }
    }

    public class Actions
    {
        readonly Reader reader;
        internal Actions(Reader reader) { this.reader = reader; }
        public void Enable() { reader.enabled = true; }
        public void Disable() { reader.enabled = false; Reader.Submit(reader, null); }
        public void Read(ReaderData data)
        {
            if (!reader.enabled) throw new InvalidRequestException("Reader not enabled");
            reader.context = SynchronizationContext.Current ?? new SynchronizationContext();
            Reader.Submit(reader, data);
        }
    }

    public class Reader : IDisposable
    {
        static readonly object gate = new object();
        static Reader waiting;
        static ReaderData waitingData;
        static Thread input;

        internal bool enabled;
        internal SynchronizationContext context;
        ReaderData last;

        public Reader() { Actions = new Actions(this); }
        public Actions Actions { get; private set; }
        public event EventHandler ReadNotify;

        public ReaderData GetNextReaderData() { return last; }

        public void Dispose() { Actions.Disable(); }

        // Submits the reader's one pending read; no data withdraws it.
        internal static void Submit(Reader reader, ReaderData data)
        {
            lock (gate)
            {
                if (data == null) { if (waiting == reader) waiting = null; return; }
                waiting = reader;
                waitingData = data;
                if (input != null) return;
                input = new Thread(ReadInput) { IsBackground = true, Name = "scanner" };
                input.Start();
            }
        }

        static void ReadInput()
        {
            string line;
            while ((line = Console.In.ReadLine()) != null)
            {
                string code = line.Trim();
                if (code == "") continue;
                Reader reader; ReaderData data;
                lock (gate)
                {
                    reader = waiting; data = waitingData;
                    waiting = null;
                }
                if (reader == null) continue;
                reader.context.Post(delegate
                {
                    if (!reader.enabled) return;
                    data.Text = code;
                    data.Source = "stdin";
                    data.Result = Results.SUCCESS;
                    reader.last = data;
                    EventHandler h = reader.ReadNotify;
                    if (h != null) h(reader, EventArgs.Empty);
                }, null);
            }
        }
    }
}
