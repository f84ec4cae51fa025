// Stand-in for the host program (the real host can't be had here). It creates a database
// extension's manager by ProgId, drives it through the EViewsEdx interfaces with typed commands
// and prints what comes back; `browse` shows the browser control in a window and answers its
// BrowserEvent messages as the host would.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Security;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;
using EViewsEdx;

static class Program
{
    const string DefaultClient = "EViews13 2024-06-01";
    const string Usage = @"EdxHost: the host program's stand-in. Creates <ProgId> and runs each command in turn.
usage: mono EdxHost.exe [--close-dialogs] <ProgId> <command> [<command> ...]
       mono EdxHost.exe [--close-dialogs] <ProgId> -f <file>     (a command a line; - reads stdin; # comments)
Each command is one argument (quote it); its words split at blanks, ""..."" keeps blanks.
  handshake [client info]          GetAttributes; default """ + DefaultClient + @""".
                                   Proxy options follow the build date, no blanks:
                                   ""EViews13 2024-06-01 (proxyserver=host:port,proxyuser=u,proxypwd=p)""
  setprefs <prefs>                 SetPreferences (the rest of the line, e.g. ApiKey:KEY)
  configprefs [server [user [pw]]] ConfigurePreferences (shows the part's dialog), prints the prefs
  dbids [server [user [pw]]]       GetDatabaseIds
  open <databaseId> [server [user [pw]]]   OpenDb(FileOpen, FileReadOnly)
  dbattr                           the open database's GetAttributes
  read <objectId> [freq]           ReadObject: attributes, then values by id
  readattr <objectId> [freq]       ReadObjectAttributes
  search [expression [attrNames]]  SearchByAttributes, then SearchNext until it returns False
  browse [args]                    SearchByBrowser: shows the control in a window, answers its BrowserEvent
  propose <objectId> [workfile|database] [freq]   ProposeName
  closedb                          the database's Close
  close                            closes the database, then the manager
--close-dialogs  prints and closes every modal dialog the part shows (message boxes included)
Exit code 1 if any command failed.";

    static IDatabaseManager mgr;
    static IDatabase db;
    static string prefs = "";
    static bool failed;
    static Form browseForm;
    static List<string> added = new List<string>();
    static MessageId lastMessage;

    [STAThread]
    static int Main(string[] argv)
    {
        bool closeDialogs = argv.Contains("--close-dialogs");
        var args = argv.Where(a => a != "--close-dialogs").ToList();
        if (args.Count < 1) { Console.WriteLine(Usage); return 2; }

        // CreateObject finds the class among the loaded assemblies, so load every part beside the exe.
        foreach (var dll in Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.dll"))
            try { Assembly.LoadFrom(dll); } catch (Exception e) { Console.WriteLine("(not loaded: " + Path.GetFileName(dll) + ": " + e.Message + ")"); }

        // The web API stand-in's certificate is self-signed: accept it for loopback hosts only.
        ServicePointManager.SecurityProtocol |= SecurityProtocolType.Tls12;
        ServicePointManager.ServerCertificateValidationCallback = (sender, cert, chain, errors) =>
            errors == SslPolicyErrors.None ||
            (sender is HttpWebRequest r && (r.RequestUri.Host == "127.0.0.1" || r.RequestUri.Host == "localhost"));

        if (closeDialogs)
        {
            var timer = new Timer { Interval = 300 };
            timer.Tick += (s, e) =>
            {
                foreach (var f in Application.OpenForms.Cast<Form>().Where(f => f.Modal && f != browseForm).ToList())
                {
                    var text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance)?.GetValue(f);
                    Console.WriteLine("  (dialog closed: " + f.Text + (text != null ? ": " + text : "") + ")");
                    f.Close();
                }
            };
            timer.Start();
        }

        try
        {
            object obj = Microsoft.VisualBasic.Interaction.CreateObject(args[0]);
            mgr = obj as IDatabaseManager ?? throw new InvalidCastException(obj.GetType().FullName + " is not an EViewsEdx.IDatabaseManager");
            Console.WriteLine("created " + args[0] + ": " + obj.GetType().FullName);
        }
        catch (Exception e) { Console.WriteLine("create " + args[0]); Report(e); return 1; }

        IEnumerable<string> lines = args.Skip(1);
        if (args.Count > 2 && args[1] == "-f")
            lines = args[2] == "-" ? ReadLines(Console.In) : File.ReadAllLines(args[2]);
        foreach (var line in lines)
        {
            var w = Split(line);
            if (w.Count == 0 || w[0].StartsWith("#")) continue;
            Console.WriteLine("> " + line);
            try { Run(w); }
            catch (Exception e) { Report(e); }
        }
        return failed ? 1 : 0;
    }

    static IEnumerable<string> ReadLines(TextReader r)
    {
        for (string l; (l = r.ReadLine()) != null;) yield return l;
    }

    static List<string> Split(string line)
    {
        var r = new List<string>();
        var sb = new StringBuilder();
        bool quoted = false, any = false;
        foreach (char c in line)
        {
            if (c == '"') { quoted = !quoted; any = true; }
            else if (!quoted && char.IsWhiteSpace(c)) { if (any) r.Add(sb.ToString()); sb.Clear(); any = false; }
            else { sb.Append(c); any = true; }
        }
        if (any) r.Add(sb.ToString());
        return r;
    }

    static IDatabase Db() => db ?? throw new InvalidOperationException("no database open: run open first");

    static void Run(List<string> w)
    {
        string A(int i, string d = "") => i < w.Count ? w[i] : d;
        string rest = string.Join(" ", w.Skip(1));
        switch (w[0].ToLowerInvariant())
        {
            case "handshake":
                Print("attributes", mgr.GetAttributes(w.Count > 1 ? rest : DefaultClient));
                break;
            case "setprefs":
                mgr.SetPreferences(prefs = rest);
                Console.WriteLine("  done");
                break;
            case "configprefs":
                bool ok = mgr.ConfigurePreferences(A(1), A(2), A(3), ref prefs);
                Console.WriteLine("  returned " + ok + ", prefs: " + prefs);
                break;
            case "dbids":
                Print("database ids", mgr.GetDatabaseIds(A(1), A(2), A(3)));
                break;
            case "open":
                db = mgr.OpenDb(A(1), OpenCreateMode.FileOpen, ReadWriteMode.FileReadOnly, A(2), A(3), A(4));
                Console.WriteLine("  opened: " + (db == null ? "(nothing)" : db.GetType().FullName));
                break;
            case "dbattr":
                Print("database attributes", Db().GetAttributes());
                break;
            case "read":
                ReadAndPrint(A(1), A(2));
                break;
            case "readattr":
                object attr = null;
                Db().ReadObjectAttributes(A(1), A(2), ref attr);
                Print("attributes", attr);
                break;
            case "search":
                Db().SearchByAttributes(A(1), A(2, "name,description"));
                Enumerate("found");
                break;
            case "browse":
                Browse(w.Count > 1 ? rest : null);
                break;
            case "propose":
                string id = A(1);
                var fmt = A(2, "workfile").StartsWith("d", StringComparison.OrdinalIgnoreCase) ? DbFormat.EViewsDatabase : DbFormat.EViewsWorkfile;
                bool proposed = mgr.ProposeName(ref id, fmt, A(3));
                Console.WriteLine("  returned " + proposed + ", name: " + id);
                break;
            case "closedb":
                Db().Close();
                db = null;
                Console.WriteLine("  closed");
                break;
            case "close":
                db?.Close();
                db = null;
                mgr.Close();
                Console.WriteLine("  closed");
                break;
            default:
                throw new ArgumentException("unknown command " + w[0] + " (run EdxHost with no arguments for the usage)");
        }
    }

    static void ReadAndPrint(string id, string freq = "")
    {
        object attr = null, vals = null, ids = null;
        Db().ReadObject(id, freq, ref attr, ref vals, ref ids);
        Console.WriteLine("  object " + id);
        Print("attributes", attr);
        if (vals is Array v && ids is Array d && v.Rank == 1 && d.Rank == 1 && v.Length == d.Length)
        {
            Console.WriteLine("  values (" + v.Length + "):");
            for (int i = 0; i < v.Length; i++)
                Console.WriteLine("    " + Scalar(d.GetValue(d.GetLowerBound(0) + i)) + "  " + Scalar(v.GetValue(v.GetLowerBound(0) + i)));
        }
        else { Print("values", vals); Print("ids", ids); }
    }

    // Runs SearchNext until it returns False, printing each id and its attributes.
    static List<string> Enumerate(string label)
    {
        var ids = new List<string>();
        string id = null;
        object attr = null;
        while (Db().SearchNext(ref id, ref attr))
        {
            ids.Add(id);
            Console.WriteLine("  " + label + " " + id);
            Dump(attr, "      ", 0);
            id = null; attr = null;
        }
        Console.WriteLine("  (" + ids.Count + " " + label + ")");
        return ids;
    }

    static void Browse(string browserArgs)
    {
        string attrNames = "";
        object result = Db().SearchByBrowser(browserArgs, ref attrNames);
        Console.WriteLine("  attrNames: " + attrNames);
        if (result == null) { Enumerate("selected"); return; }  // the part ran its own dialog; the selection waits in SearchNext
        var control = result as Control ?? throw new InvalidCastException("SearchByBrowser returned " + result.GetType().FullName + ", not a control");
        var ev = control.GetType().GetEvent("BrowserEvent");
        if (ev == null) Console.WriteLine("  (" + control.GetType().FullName + " has no BrowserEvent)");
        else ev.AddEventHandler(control, Delegate.CreateDelegate(ev.EventHandlerType,
            typeof(Program).GetMethod(nameof(OnBrowserEvent), BindingFlags.Static | BindingFlags.NonPublic)));
        Console.WriteLine("  showing " + control.GetType().FullName);
        using (browseForm = new Form { Text = "EdxHost - " + control.GetType().Name, ClientSize = new Size(Math.Max(control.Width, 640), Math.Max(control.Height, 480)) })
        {
            control.Dock = DockStyle.Fill;
            browseForm.Controls.Add(control);
            // The host tells the control that its window closes.
            browseForm.FormClosing += (s, e) =>
            {
                if (control is IDatabaseBrowser b)
                    try { Console.WriteLine("  EViewsEvent(Exit) returned " + Scalar(b.EViewsEvent(MessageId.Exit, null))); }
                    catch (Exception x) { Report(x); }
            };
            browseForm.ShowDialog();
        }
        browseForm = null;
        Console.WriteLine("  window closed");
    }

    static void OnBrowserEvent(MessageId id, object args, ref object result)
    {
        Console.WriteLine("  BrowserEvent " + id + (args == null ? "" : ": " + Scalar(args)));
        try
        {
            switch (id)
            {
                case MessageId.UserControlSize:
                    var p = (args as string ?? "").Split('x');
                    if (browseForm != null && p.Length == 2 && int.TryParse(p[0], out int wd) && int.TryParse(p[1], out int ht) && wd > 0 && ht > 0)
                        browseForm.ClientSize = new Size(wd, ht);
                    break;
                case MessageId.AddSelected:
                    added = Enumerate("added");
                    break;
                case MessageId.ExportToWorkfile:
                    // A control may send AddSelected, then ExportToWorkfile for the same selection: export what was added.
                    List<string> ids = null;
                    try { ids = Enumerate("exported"); }
                    catch (Exception) when (lastMessage == MessageId.AddSelected) { }
                    if ((ids == null || ids.Count == 0) && lastMessage == MessageId.AddSelected)
                    {
                        Console.WriteLine("  (selection already read at AddSelected: exporting the " + added.Count + " added)");
                        ids = added;
                    }
                    foreach (var s in ids) ReadAndPrint(s);
                    break;
                case MessageId.PreviewSelected:
                    foreach (var s in Enumerate("previewed")) ReadAndPrint(s);
                    break;
                case MessageId.CopySelected:
                    Enumerate("copied");
                    break;
                case MessageId.DragSelected:
                case MessageId.DragSelectedAsLink:
                    var bytes = Encoding.UTF8.GetBytes(string.Join("\n", Enumerate("dragged")));
                    Console.WriteLine("  (" + bytes.Length + " bytes handed back)");
                    result = bytes;
                    break;
                case MessageId.Exit:
                    if (browseForm != null && browseForm.Visible) browseForm.Close();
                    break;
            }
        }
        catch (Exception e) { Report(e); }
        lastMessage = id;
    }

    static void Report(Exception e)
    {
        failed = true;
        while (e is TargetInvocationException && e.InnerException != null) e = e.InnerException;
        Console.WriteLine("  error: " + e.GetType().FullName + (e is ExternalException x ? " 0x" + x.ErrorCode.ToString("X8") : "") + ": " + e.Message +
                          (e.InnerException != null ? " (" + e.InnerException.GetType().Name + ": " + e.InnerException.Message + ")" : ""));
    }

    static void Print(string label, object v)
    {
        Console.WriteLine("  " + label + ":");
        Dump(v, "    ", 0);
    }

    static string Scalar(object v)
    {
        switch (v)
        {
            case null: return "(nothing)";
            case string s: return s;
            case DateTime t: return t.TimeOfDay == TimeSpan.Zero ? t.ToString("yyyy-MM-dd") : t.ToString("yyyy-MM-dd HH:mm:ss");
            case IFormattable f when v.GetType().IsPrimitive || v is decimal || v is Enum: return f.ToString(null, CultureInfo.InvariantCulture);
            case bool b: return b.ToString();
            case DBNull _: return "(null)";
            case byte[] bytes: return "(" + bytes.Length + " bytes)";
            default: return v.GetType().IsPrimitive ? v.ToString() : null;
        }
    }

    // Prints a value readably: scalars, Hashtables, arrays (name/value tables), lists and objects' public members.
    static void Dump(object v, string ind, int depth)
    {
        string s = Scalar(v);
        if (s != null) { foreach (var l in s.Split('\n')) Console.WriteLine(ind + l.TrimEnd('\r')); return; }
        if (depth > 5) { Console.WriteLine(ind + v); return; }
        if (v is IDictionary d)
        {
            var keys = d.Keys.Cast<object>().OrderBy(k => Scalar(k) ?? k.ToString(), StringComparer.Ordinal).ToList();
            if (keys.Count == 0) Console.WriteLine(ind + "(empty " + v.GetType().Name + ")");
            foreach (var k in keys) Entry(Scalar(k) ?? k.ToString(), d[k], ind, depth);
        }
        else if (v is Array a && a.Rank == 2)
        {
            int r0 = a.GetLowerBound(0), c0 = a.GetLowerBound(1), cols = a.GetLength(1);
            for (int r = r0; r < r0 + a.GetLength(0); r++)
                if (cols == 2 && a.GetValue(r, c0) is string name) Entry(name, a.GetValue(r, c0 + 1), ind, depth);
                else Console.WriteLine(ind + string.Join(" | ", Enumerable.Range(c0, cols).Select(c => Scalar(a.GetValue(r, c)) ?? a.GetValue(r, c).ToString())));
        }
        else if (v is IEnumerable e)
        {
            var items = e.Cast<object>().ToList();
            if (items.All(i => Scalar(i) != null && !Scalar(i).Contains("\n")))
                Console.WriteLine(ind + "(" + items.Count + ") " + string.Join(", ", items.Select(Scalar)));
            else
                for (int i = 0; i < items.Count; i++) Entry("[" + i + "]", items[i], ind, depth);
        }
        else
        {
            Console.WriteLine(ind + v.GetType().FullName);
            var t = v.GetType();
            foreach (var f in t.GetFields(BindingFlags.Public | BindingFlags.Instance)) Entry(f.Name, f.GetValue(v), ind + "  ", depth);
            foreach (var p in t.GetProperties(BindingFlags.Public | BindingFlags.Instance).Where(p => p.CanRead && p.GetIndexParameters().Length == 0))
            {
                object pv;
                try { pv = p.GetValue(v); } catch (Exception x) { pv = "(" + x.GetType().Name + ")"; }
                Entry(p.Name, pv, ind + "  ", depth);
            }
        }
    }

    static void Entry(string name, object v, string ind, int depth)
    {
        string s = Scalar(v);
        if (s != null && !s.Contains("\n")) Console.WriteLine(ind + name + " = " + s);
        else { Console.WriteLine(ind + name + ":"); Dump(v, ind + "    ", depth + 1); }
    }
}
