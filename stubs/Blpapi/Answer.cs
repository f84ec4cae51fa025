// Stand-in for the vendor's Bloomberglp.Blpapi library: works out the reply to each request from the Store.
// Reply layouts follow what part 003 reads (Database.vb, DatabaseManager.vb).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace Bloomberglp.Blpapi
{
    /// <summary>
    /// Turns a request's root element into the response elements the caller reads, looking up
    /// securities, fields, dates and ticks in a Store instead of asking a server. Reply dispatches
    /// on the operation name, and any unknown name falls through to the field search. Reference,
    /// bar, instrument and field requests give one message, and historical requests give one
    /// message per security. Bad arguments give a single response holding a responseError or
    /// fieldSearchError element.
    /// </summary>
    class Answer
    {
        readonly Store store;
        public Answer(Store store) { this.store = store; }

        public List<Element> Reply(Request request)
        {
            switch (request.Operation)
            {
                case "ReferenceDataRequest": return Reference(request.Root);
                case "HistoricalDataRequest": return Historical(request.Root);
                case "IntradayBarRequest": return One(Bars(request.Root));
                case "instrumentListRequest": return One(Instruments(request.Root));
                case "FieldInfoRequest": return One(FieldInfo(request.Root));
                default: return One(FieldSearch(request.Root));
            }
        }

        static List<Element> One(Element e) { return new List<Element> { e }; }

        static Element Error(string name, string category, string message, string subcategory)
        {
            var e = new Element(name);
            e.Add("source", "blpapi-stand-in");
            e.Add("code", category == "BAD_SEC" ? 15 : category == "BAD_FLD" ? 9 : 2);
            e.Add("category", category);
            e.Add("message", message);
            if (subcategory != null) e.Add("subcategory", subcategory);
            return e;
        }

        static Element Response(string name, Element error) { var r = new Element(name); r.Add(error); return r; }

        static List<string> Strings(Element root, string name)
        {
            Element e = root.Find(name);
            return e == null ? new List<string>() : e.Values.Select(v => Convert.ToString(v, CultureInfo.InvariantCulture)).ToList();
        }

        static string Str(Element root, string name)
        {
            object v = root.Scalar(name);
            return v == null ? null : Convert.ToString(v, CultureInfo.InvariantCulture);
        }

        static Element FieldException(string field, Element error)
        {
            var e = new Element("fieldExceptions");
            e.Add("fieldId", field);
            e.Add(error);
            return e;
        }

        List<Element> Reference(Element req)
        {
            List<string> secs = Strings(req, "securities"), fields = Strings(req, "fields");
            if (secs.Count == 0 || fields.Count == 0)
                return One(Response("ReferenceDataResponse", Error("responseError", "BAD_ARGS", "No securities or fields specified", "INVALID_REQUEST")));
            var root = new Element("ReferenceDataResponse");
            Element data = root.Add(Element.Array("securityData"));
            for (int i = 0; i < secs.Count; i++)
            {
                var sd = new Element("securityData");
                data.AddValue(sd);
                sd.Add("security", secs[i]);
                sd.Add("sequenceNumber", i);
                Element exceptions = sd.Add(Element.Array("fieldExceptions"));
                Element fieldData = sd.Add(new Element("fieldData"));
                Security sec = store.Find(secs[i]);
                if (sec == null)
                {
                    sd.Add(Error("securityError", "BAD_SEC", "Unknown/Invalid security", "INVALID_SECURITY"));
                    continue;
                }
                var seen = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
                foreach (string f in fields)
                {
                    if (!seen.Add(f)) continue;
                    FieldDef def = store.Field(f);
                    if (def == null)
                        exceptions.AddValue(FieldException(f, Error("errorInfo", "BAD_FLD", "Invalid field", "INVALID_FIELD")));
                    else if (def.Kind == 'R')
                        exceptions.AddValue(FieldException(f, Error("errorInfo", "BAD_FLD", "Field not valid for reference data", "NOT_APPLICABLE_TO_REF_DATA")));
                    else
                    {
                        object v = store.Value(sec, def.Mnemonic);
                        if (v != null) fieldData.Add(def.Mnemonic, v);
                    }
                }
            }
            return One(root);
        }

        // Daily values summed up into weeks, months, quarters or years: open first, high highest, low lowest,
        // volume summed, anything else the last value of the period, dated at the period's last observation.
        static int Period(DateTime d, string periodicity)
        {
            switch (periodicity)
            {
                case "WEEKLY": return (int)((d - new DateTime(1900, 1, 1)).TotalDays / 7);
                case "MONTHLY": return d.Year * 12 + d.Month;
                case "QUARTERLY": return d.Year * 4 + (d.Month - 1) / 3;
                case "YEARLY": return d.Year;
                default: return (int)(d - new DateTime(1900, 1, 1)).TotalDays;
            }
        }

        static double Aggregate(string field, List<double> v)
        {
            switch (field)
            {
                case "PX_OPEN": return v[0];
                case "PX_HIGH": return v.Max();
                case "PX_LOW": return v.Min();
                case "PX_VOLUME": return v.Sum();
                default: return v[v.Count - 1];
            }
        }

        List<Element> Historical(Element req)
        {
            List<string> secs = Strings(req, "securities"), fields = Strings(req, "fields");
            string periodicity = (Str(req, "periodicitySelection") ?? "DAILY").ToUpperInvariant();
            DateTime start, end = DateTime.MaxValue;
            if (secs.Count == 0 || fields.Count == 0)
                return One(Response("HistoricalDataResponse", Error("responseError", "BAD_ARGS", "No securities or fields specified", "INVALID_REQUEST")));
            if (!DateTime.TryParseExact(Str(req, "startDate") ?? "", "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, out start))
                return One(Response("HistoricalDataResponse", Error("responseError", "BAD_ARGS", "Invalid start date specified", "INVALID_START_DATE")));
            if (Str(req, "endDate") != null && !DateTime.TryParseExact(Str(req, "endDate"), "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, out end))
                return One(Response("HistoricalDataResponse", Error("responseError", "BAD_ARGS", "Invalid end date specified", "INVALID_END_DATE")));
            // SEMI_ANNUALLY, which the historical data service accepts as a periodicity, is
            // rejected here as invalid.
            if (!new[] { "DAILY", "WEEKLY", "MONTHLY", "QUARTERLY", "YEARLY" }.Contains(periodicity))
                return One(Response("HistoricalDataResponse", Error("responseError", "BAD_ARGS", "Invalid periodicity " + periodicity, "INVALID_PERIODICITY")));
            int maxPoints = req.Scalar("maxDataPoints") == null ? int.MaxValue : Convert.ToInt32(req.Scalar("maxDataPoints"));
            var overrides = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            Element ovr = req.Find("overrides");
            if (ovr != null)
                foreach (Element o in ovr.Values) overrides[Str(o, "fieldId")] = Str(o, "value");

            var messages = new List<Element>();
            for (int i = 0; i < secs.Count; i++)
            {
                var root = new Element("HistoricalDataResponse");
                Element sd = root.Add(new Element("securityData"));
                sd.Add("security", secs[i]);
                sd.Add("sequenceNumber", i);
                Element exceptions = sd.Add(Element.Array("fieldExceptions"));
                Element rows = sd.Add(Element.Array("fieldData"));
                messages.Add(root);
                Security sec = store.Find(secs[i]);
                if (sec == null)
                {
                    sd.Add(Error("securityError", "BAD_SEC", "Unknown/Invalid security", "INVALID_SECURITY"));
                    continue;
                }
                var series = new List<KeyValuePair<string, double[]>>();
                foreach (string f in fields.Distinct(StringComparer.OrdinalIgnoreCase))
                {
                    FieldDef def = store.Field(f);
                    if (def == null)
                        exceptions.AddValue(FieldException(f, Error("errorInfo", "BAD_FLD", "Invalid field", "INVALID_FIELD")));
                    else if (def.Kind != 'H')
                        exceptions.AddValue(FieldException(f, Error("errorInfo", "BAD_FLD", "Not valid historical field", "NOT_APPLICABLE_TO_HIST_DATA")));
                    else
                    {
                        // Only the overrides that the field takes change its values.
                        long salt = 0;
                        foreach (var kv in overrides.Where(kv => def.Overrides.Contains(kv.Key, StringComparer.OrdinalIgnoreCase)).OrderBy(kv => kv.Key))
                            foreach (char c in kv.Key.ToUpperInvariant() + "=" + kv.Value) salt = salt * 31 + c;
                        double[] h = store.History(sec, def.Mnemonic, salt);
                        if (h != null) series.Add(new KeyValuePair<string, double[]>(def.Mnemonic, h));
                    }
                }
                List<DateTime> dates = store.Dates(sec);
                var picked = new List<Element>();
                int k = 0;
                while (k < dates.Count && series.Count > 0)
                {
                    if (dates[k] < start || dates[k] > end) { k++; continue; }
                    int period = Period(dates[k], periodicity), first = k;
                    while (k < dates.Count && dates[k] <= end && Period(dates[k], periodicity) == period) k++;
                    var row = new Element("fieldData");
                    row.Add("date", new Datetime(dates[k - 1]));
                    foreach (var s in series)
                        row.Add(s.Key, Aggregate(s.Key, s.Value.Skip(first).Take(k - first).ToList()));
                    picked.Add(row);
                }
                foreach (Element row in picked.Skip(Math.Max(0, picked.Count - maxPoints))) rows.AddValue(row);
            }
            return messages;
        }

        Element Bars(Element req)
        {
            string id = Str(req, "security");
            object interval = req.Scalar("interval");
            var from = req.Scalar("startDateTime") as Datetime;
            var to = req.Scalar("endDateTime") as Datetime;
            Security sec = store.Find(id);
            int minutes = interval == null ? 1 : Convert.ToInt32(interval);
            if (from == null || to == null)
                return Response("IntradayBarResponse", Error("responseError", "BAD_ARGS", "Start and end date-times are required", "INVALID_REQUEST"));
            if (minutes < 1 || minutes > 1440)
                return Response("IntradayBarResponse", Error("responseError", "BAD_ARGS", "Invalid interval " + minutes, "INVALID_INTERVAL"));
            if (sec == null)
                return Response("IntradayBarResponse", Error("responseError", "BAD_SEC", "Unknown/Invalid security " + id, "INVALID_SECURITY"));
            var root = new Element("IntradayBarResponse");
            Element barData = root.Add(new Element("barData"));
            barData.Add(Element.Array("eidData"));
            Element bars = barData.Add(Element.Array("barTickData"));
            // Any eventType other than TRADE gives an empty bar list here, whereas the intraday
            // bar service also builds bars from BID, ASK and other event types.
            if ((Str(req, "eventType") ?? "TRADE").ToUpperInvariant() != "TRADE") return root;
            DateTime start = from.ToSystemDateTime(), end = to.ToSystemDateTime();
            foreach (var bar in store.Ticks(sec).Where(t => t.Time >= start && t.Time < end)
                                     .GroupBy(t => (long)((t.Time - start).TotalMinutes / minutes)))
            {
                List<Tick> t = bar.ToList();
                var e = new Element("barTickData");
                e.Add("time", new Datetime(start.AddMinutes(bar.Key * minutes)));
                e.Add("open", t[0].Open);
                e.Add("high", t.Max(x => x.High));
                e.Add("low", t.Min(x => x.Low));
                e.Add("close", t[t.Count - 1].Close);
                e.Add("volume", t.Sum(x => x.Volume));
                e.Add("numEvents", t.Sum(x => x.Events));
                e.Add("value", Math.Round(t.Sum(x => x.Close * x.Volume), 2));
                bars.AddValue(e);
            }
            return root;
        }

        static bool Matches(string text, params string[] targets)
        {
            string[] words = (text ?? "").Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            return words.All(w => targets.Any(t => t.IndexOf(w, StringComparison.OrdinalIgnoreCase) >= 0
                                                || t.Replace('_', ' ').IndexOf(w, StringComparison.OrdinalIgnoreCase) >= 0));
        }

        Element Instruments(Element req)
        {
            string filter = Str(req, "yellowKeyFilter") ?? "YK_FILTER_NONE";
            object max = req.Scalar("maxResults");
            string key = null;
            if (filter != "YK_FILTER_NONE")
            {
                key = store.YellowKeyCodes.Where(kv => "YK_FILTER_" + kv.Value == filter).Select(kv => kv.Key).FirstOrDefault();
                if (key == null)
                    return Response("InstrumentListResponse", Error("responseError", "BAD_ARGS", "Invalid yellowKeyFilter " + filter, "INVALID_YELLOW_KEY_FILTER"));
            }
            var root = new Element("InstrumentListResponse");
            Element results = root.Add(Element.Array("results"));
            foreach (Security s in store.Securities.Where(s => (key == null || s.YellowKey == key) && Matches(Str(req, "query"), s.Ticker, s.Description))
                                                   .Take(max == null ? 10 : Convert.ToInt32(max)))
            {
                var e = new Element("results");
                e.Add("security", s.Ticker + "<" + s.YellowKey.ToLowerInvariant() + ">");
                e.Add("description", s.Description);
                results.AddValue(e);
            }
            return root;
        }

        static Element FieldEntry(string id, FieldDef def, bool documentation)
        {
            var e = new Element("fieldData");
            e.Add("id", id);
            if (def == null)
            {
                e.Add(Error("fieldError", "BAD_FLD", "Unknown Field Id/Mnemonic", "INVALID_FIELD"));
                return e;
            }
            Element info = e.Add(new Element("fieldInfo"));
            info.Add("mnemonic", def.Mnemonic);
            info.Add("description", def.Description);
            info.Add("datatype", def.DataType);
            info.Add("ftype", def.FType);
            Element categories = info.Add(Element.Array("categoryName"));
            foreach (string s in def.Sectors) categories.AddValue(s);
            info.Add(Element.Array("property"));
            Element overrides = info.Add(Element.Array("overrides"));
            foreach (string o in def.Overrides) overrides.AddValue(o);
            if (documentation) info.Add("documentation", def.Documentation);
            return e;
        }

        static bool Wanted(Element req) { object v = req.Scalar("returnFieldDocumentation"); return v != null && Convert.ToBoolean(v); }

        Element FieldInfo(Element req)
        {
            var root = new Element("fieldResponse");
            Element data = root.Add(Element.Array("fieldData"));
            foreach (string id in Strings(req, "id")) data.AddValue(FieldEntry(id, store.Field(id), Wanted(req)));
            return root;
        }

        static string Sector(string s) { s = (s ?? "All").Replace("-", "").ToUpperInvariant(); return s == "COMDTY" ? "CMDTY" : s; }

        Element FieldSearch(Element req)
        {
            string spec = Str(req, "searchSpec");
            Element include = req.Find("include") ?? new Element("include");
            string type = (Str(include, "fieldType") ?? "All").ToUpperInvariant();
            string product = Sector(Str(include, "productType"));
            if (string.IsNullOrWhiteSpace(spec))
                return Response("fieldResponse", Error("fieldSearchError", "BAD_ARGS", "Empty search specification", "INVALID_SEARCH_SPEC"));
            if (type != "ALL" && type != "STATIC" && type != "REALTIME")
                return Response("fieldResponse", Error("fieldSearchError", "BAD_ARGS", "Invalid fieldType " + type, "INVALID_FIELD_TYPE"));
            if (product != "ALL" && !store.YellowKeyCodes.Keys.Any(k => Sector(k) == product))
                return Response("fieldResponse", Error("fieldSearchError", "BAD_ARGS", "Invalid productType " + product, "INVALID_PRODUCT_TYPE"));
            var root = new Element("fieldResponse");
            Element data = root.Add(Element.Array("fieldData"));
            foreach (FieldDef f in store.Fields)
            {
                bool typeOk = type == "ALL" || (type == "STATIC" ? f.Kind != 'R' : f.Kind != 'S');
                bool productOk = product == "ALL" || f.Sectors.Any(s => s == "All" || Sector(s) == product);
                if (typeOk && productOk && Matches(spec, f.Mnemonic, f.Description))
                    data.AddValue(FieldEntry(f.Mnemonic, f, Wanted(req)));
            }
            return root;
        }
    }
}
