// Stand-in for the vendor's Bloomberglp.Blpapi library (the library and its communication server can't be had here).
// Written from the calls that part 003 makes: only those members, with requests answered in process (Answer.cs)
// from the data file data/blpdata.txt beside the assembly.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;

namespace Bloomberglp.Blpapi
{
    /// <summary>
    /// Imitates the few Bloomberglp.Blpapi types the caller uses and answers every request in
    /// process. Start loads the Store from data/blpdata.txt beside the assembly, SendRequest passes
    /// the request to Answer and queues the reply as one RESPONSE event, and NextEvent dequeues it.
    /// Requests and replies share one Element type, whose children are found by name ignoring case.
    /// SessionOptions are stored but never read, so no server is contacted.
    /// </summary>
    public class Name
    {
        readonly string text;
        public Name(string name) { text = name; }
        public override string ToString() { return text; }
    }

    public class Datetime
    {
        readonly DateTime value;
        public Datetime(DateTime value) { this.value = value; }
        public DateTime ToSystemDateTime() { return value; }
        public override string ToString()
        {
            return value.ToString(value.TimeOfDay == TimeSpan.Zero ? "yyyy-MM-dd" : "yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture);
        }
    }

    public class SessionOptions
    {
        public string ServerHost { get; set; } = "localhost";
        public int ServerPort { get; set; } = 8194;
    }

    public class CorrelationID { }

    /// <summary>A named node: a scalar, an array of values or elements, or a sequence of named elements.</summary>
    public class Element
    {
        readonly string name;
        readonly List<Element> children = new List<Element>();
        readonly List<object> values = new List<object>();
        bool isArray;

        internal Element(string name) { this.name = name; }
        internal Element(string name, object value) : this(name) { values.Add(value); }
        internal static Element Array(string name) { return new Element(name) { isArray = true }; }

        public Name Name { get { return new Name(name); } }
        public int NumValues { get { return isArray ? values.Count : Math.Min(values.Count, 1); } }
        public int NumElements { get { return children.Count; } }
        public object this[int index] { get { return values[index]; } }

        public bool HasElement(string elementName) { return Find(elementName) != null; }
        public Element GetElement(int index) { return children[index]; }
        public Element GetElement(Name elementName) { return GetElement(elementName.ToString()); }
        public Element GetElement(string elementName)
        {
            Element e = Find(elementName);
            // A missing name throws KeyNotFoundException here, where the library throws its own
            // NotFoundException.
            if (e == null) throw new KeyNotFoundException("Element '" + elementName + "' not found in '" + name + "'");
            return e;
        }
        public string GetElementAsString(string elementName) { return GetElement(elementName).GetValueAsString(); }
        public int GetElementAsInt32(string elementName) { return GetElement(elementName).GetValueAsInt32(); }

        public object GetValue(int index = 0) { return values[index]; }
        public Element GetValueAsElement(int index = 0) { return (Element)values[index]; }
        public int GetValueAsInt32(int index = 0) { return Convert.ToInt32(values[index], CultureInfo.InvariantCulture); }
        public double GetValueAsFloat64(int index = 0)
        {
            object v = values[index];
            return v is string ? double.Parse((string)v, CultureInfo.InvariantCulture) : Convert.ToDouble(v, CultureInfo.InvariantCulture);
        }
        public string GetValueAsString(int index = 0)
        {
            object v = values[index];
            return v is IFormattable ? ((IFormattable)v).ToString(null, CultureInfo.InvariantCulture) : Convert.ToString(v);
        }
        public Datetime GetValueAsDatetime(int index = 0)
        {
            object v = values[index];
            if (v is Datetime) return (Datetime)v;
            if (v is DateTime) return new Datetime((DateTime)v);
            return new Datetime(DateTime.Parse(Convert.ToString(v), CultureInfo.InvariantCulture));
        }
        public Datetime GetValueAsTime(int index = 0) { return GetValueAsDatetime(index); }

        public void AppendValue(string value) { isArray = true; values.Add(value); }
        public Element AppendElement()
        {
            isArray = true;
            var e = new Element(name);
            values.Add(e);
            return e;
        }
        public void SetElement(string elementName, string value) { Set(elementName, value); }

        internal Element Find(string elementName)
        {
            foreach (Element c in children) if (string.Equals(c.name, elementName, StringComparison.OrdinalIgnoreCase)) return c;
            return null;
        }
        internal Element Child(string elementName)
        {
            Element e = Find(elementName);
            if (e == null) { e = new Element(elementName); children.Add(e); }
            return e;
        }
        internal void Set(string elementName, object value)
        {
            Element e = Child(elementName);
            e.values.Clear();
            e.isArray = false;
            e.values.Add(value);
        }
        internal Element Add(Element child) { children.Add(child); return child; }
        internal Element Add(string elementName, object value) { return Add(new Element(elementName, value)); }
        internal void AddValue(object value) { isArray = true; values.Add(value); }
        internal IList<object> Values { get { return values; } }
        internal object Scalar(string elementName)
        {
            Element e = Find(elementName);
            return e == null || e.values.Count == 0 ? null : e.values[0];
        }
    }

    public class Request
    {
        internal readonly string Operation;
        internal readonly Element Root;
        internal Request(string operation) { Operation = operation; Root = new Element(operation); }

        public Element GetElement(string name) { return Root.Child(name); }
        public void Append(string name, string value) { Root.Child(name).AppendValue(value); }
        public void Set(string name, string value) { Root.Set(name, value); }
        public void Set(string name, bool value) { Root.Set(name, value); }
        public void Set(string name, int value) { Root.Set(name, value); }
        public void Set(string name, Datetime value) { Root.Set(name, value); }
    }

    public class Message
    {
        readonly Element root;
        internal Message(Element root) { this.root = root; }
        public bool HasElement(string name) { return root.HasElement(name); }
        public Element GetElement(string name) { return root.GetElement(name); }
    }

    public class Event : IEnumerable<Message>
    {
        /// <summary>
        /// Only three event types exist here, and only RESPONSE and TIMEOUT are ever produced; the
        /// library also has session, service and subscription status types, among others.
        /// </summary>
        public enum EventType { TIMEOUT, RESPONSE, PARTIAL_RESPONSE }

        readonly List<Message> messages;
        internal Event(EventType type, List<Message> messages) { Type = type; this.messages = messages; }
        public EventType Type { get; private set; }
        public IEnumerator<Message> GetEnumerator() { return messages.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    public class Service
    {
        readonly string name;
        readonly string[] operations;
        internal Service(string name, params string[] operations) { this.name = name; this.operations = operations; }
        public string Name { get { return name; } }

        public Request CreateRequest(string operation)
        {
            if (System.Array.IndexOf(operations, operation) < 0)
                throw new ArgumentException("Service " + name + " has no operation " + operation);
            return new Request(operation);
        }
    }

    /// <summary>Answers each request in process: SendRequest queues one RESPONSE event, NextEvent hands it out.</summary>
    public class Session
    {
        static readonly Service[] Services = {
            new Service("//blp/refdata", "ReferenceDataRequest", "HistoricalDataRequest", "IntradayBarRequest"),
            new Service("//blp/instruments", "instrumentListRequest"),
            new Service("//blp/apiflds", "FieldInfoRequest", "FieldSearchRequest") };

        readonly SessionOptions options;
        readonly Dictionary<string, Service> opened = new Dictionary<string, Service>();
        readonly Queue<Event> pending = new Queue<Event>();
        Answer answer;

        public Session(SessionOptions options) { this.options = options; }

        /// <summary>False when the data file beside the assembly can't be read.</summary>
        public bool Start()
        {
            // Beside the assembly, also when a test runner has shadow-copied it elsewhere.
            string path = new[] { typeof(Session).Assembly.Location, new Uri(typeof(Session).Assembly.CodeBase).LocalPath }
                .Select(a => Path.Combine(Path.GetDirectoryName(a), "data", "blpdata.txt")).FirstOrDefault(File.Exists);
            // Unlike the library, Start queues no SessionStarted event, and OpenService queues no
            // ServiceOpened event.
            if (path == null) return false;
            answer = new Answer(Store.Load(path));
            return true;
        }

        public bool OpenService(string uri)
        {
            if (answer == null) return false;
            foreach (Service s in Services)
                if (s.Name == uri) { opened[uri] = s; return true; }
            return false;
        }

        public Service GetService(string uri)
        {
            Service s;
            if (!opened.TryGetValue(uri, out s)) throw new InvalidOperationException("Service " + uri + " is not open");
            return s;
        }

        public void SendRequest(Request request, CorrelationID correlationId)
        {
            if (answer == null) throw new InvalidOperationException("Session is not started");
            // The correlation ID is ignored, while the library tags each reply message with it.
            var messages = new List<Message>();
            foreach (Element root in answer.Reply(request)) messages.Add(new Message(root));
            lock (pending) pending.Enqueue(new Event(Event.EventType.RESPONSE, messages));
        }

        public Event NextEvent(int timeoutMs)
        {
            lock (pending)
                if (pending.Count > 0) return pending.Dequeue();
            Thread.Sleep(timeoutMs);
            return new Event(Event.EventType.TIMEOUT, new List<Message>());
        }

        public void Stop() { answer = null; opened.Clear(); lock (pending) pending.Clear(); }
    }
}
