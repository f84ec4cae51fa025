// Stand-in for the vendor's Bloomberglp.Blpapi library: the data behind its answers, read from data/blpdata.txt.
// Daily (or monthly) values are generated deterministically from a few parameters per series, minute ticks likewise.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;

namespace Bloomberglp.Blpapi
{
    class FieldDef
    {
        public string Mnemonic, DataType, FType, Description, Documentation, Id;
        public char Kind;            // S static only, H history (and a current value), R real-time only
        public string[] Sectors, Overrides;
    }

    class SeriesDef { public string Field, Mode; public double Base, Drift, Vol; public long Seed; }

    class BarsDef { public DateTime Start; public int Minutes; public double Price, Vol, Volume; public long Seed; }

    class Tick { public DateTime Time; public double Open, High, Low, Close, Volume; public int Events; }

    class Security
    {
        public string Id, YellowKey, Description;
        public char Freq;
        public DateTime Start, End;
        public readonly Dictionary<string, object> Ref = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        public readonly List<SeriesDef> Series = new List<SeriesDef>();
        public BarsDef Bars;
        public string Ticker { get { return Id.Substring(0, Id.Length - YellowKey.Length).Trim(); } }
    }

    class Store
    {
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
        public readonly List<FieldDef> Fields = new List<FieldDef>();
        public readonly List<Security> Securities = new List<Security>();
        public readonly Dictionary<string, string> YellowKeyCodes = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

        // Lines are "KIND|value|value|...": Y yellow key code, F field, S security, R reference value, H series, B bars.
        public static Store Load(string path)
        {
            var store = new Store();
            foreach (string raw in File.ReadAllLines(path))
            {
                string line = raw.Trim();
                if (line.Length == 0 || line[0] == '#') continue;
                string[] p = line.Split('|');
                switch (p[0])
                {
                    case "Y": store.YellowKeyCodes[p[1]] = p[2]; break;
                    case "F":
                        store.Fields.Add(new FieldDef
                        {
                            Mnemonic = p[1], DataType = p[2], FType = p[3], Kind = p[4][0],
                            Sectors = List(p[5]), Overrides = List(p[6]), Description = p[7], Documentation = p[8],
                            Id = p.Length > 9 ? p[9] : null
                        });
                        break;
                    case "S":
                        store.Securities.Add(new Security
                        {
                            Id = p[1], YellowKey = p[2], Description = p[3], Freq = p[4][0],
                            Start = DateTime.ParseExact(p[5], "yyyy-MM-dd", Inv), End = DateTime.ParseExact(p[6], "yyyy-MM-dd", Inv)
                        });
                        break;
                    case "R": store.Find(p[1]).Ref[p[2]] = Typed(p[3]); break;
                    case "H":
                        store.Find(p[1]).Series.Add(new SeriesDef
                        {
                            Field = p[2], Mode = p[3], Base = Num(p[4]), Drift = Num(p[5]), Vol = Num(p[6]), Seed = long.Parse(p[7], Inv)
                        });
                        break;
                    case "B":
                        store.Find(p[1]).Bars = new BarsDef
                        {
                            Start = DateTime.ParseExact(p[2], "yyyy-MM-dd HH:mm", Inv), Minutes = int.Parse(p[3], Inv),
                            Price = Num(p[4]), Vol = Num(p[5]), Volume = Num(p[6]), Seed = long.Parse(p[7], Inv)
                        };
                        break;
                }
            }
            return store;
        }

        static string[] List(string s) { return s.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries); }
        static double Num(string s) { return double.Parse(s, Inv); }

        static object Typed(string s)
        {
            DateTime d;
            double x;
            if (DateTime.TryParseExact(s, "yyyy-MM-dd", Inv, DateTimeStyles.None, out d)) return new Datetime(d);
            if (double.TryParse(s, NumberStyles.Float, Inv, out x)) return x;
            return s;
        }

        static string Key(string id) { return string.Join(" ", id.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries)).ToUpperInvariant(); }

        public Security Find(string id)
        {
            return Securities.FirstOrDefault(s => Key(s.Id) == Key(id ?? ""));
        }

        // A field is asked for by its mnemonic or by its id.
        public FieldDef Field(string mnemonic)
        {
            string name = (mnemonic ?? "").Trim();
            return Fields.FirstOrDefault(f => string.Equals(f.Mnemonic, name, StringComparison.OrdinalIgnoreCase)
                                            || string.Equals(f.Id, name, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>Observation dates: weekdays for daily data, month ends for monthly data.</summary>
        public List<DateTime> Dates(Security sec)
        {
            var dates = new List<DateTime>();
            if (sec.Freq == 'M')
            {
                for (var m = new DateTime(sec.Start.Year, sec.Start.Month, 1); m <= sec.End; m = m.AddMonths(1))
                    dates.Add(m.AddMonths(1).AddDays(-1));
            }
            else
            {
                for (DateTime d = sec.Start; d <= sec.End; d = d.AddDays(1))
                    if (d.DayOfWeek != DayOfWeek.Saturday && d.DayOfWeek != DayOfWeek.Sunday) dates.Add(d);
            }
            return dates;
        }

        /// <summary>One value per date of Dates(sec), or null when the security has no such series.
        /// salt (from the request's overrides) gives another deterministic path.</summary>
        public double[] History(Security sec, string field, long salt)
        {
            SeriesDef def = sec.Series.FirstOrDefault(s => string.Equals(s.Field, field, StringComparison.OrdinalIgnoreCase));
            int n = Dates(sec).Count;
            if (def != null) return Generate(def, n, salt);
            SeriesDef last = sec.Series.FirstOrDefault(s => s.Field == "PX_LAST");
            string f = field.ToUpperInvariant();
            if (last == null || (f != "PX_OPEN" && f != "PX_HIGH" && f != "PX_LOW")) return null;
            // Open, high and low follow the close: open near the previous close, high and low around both.
            double[] close = Generate(last, n, 0), v = new double[n];
            var rng = new Rng(last.Seed + 101);
            for (int i = 0; i < n; i++)
            {
                double open = (i == 0 ? last.Base : close[i - 1]) * (1 + 0.003 * rng.Z());
                double hi = Math.Max(open, close[i]) * (1 + 0.004 * Math.Abs(rng.Z()));
                double lo = Math.Min(open, close[i]) * (1 - 0.004 * Math.Abs(rng.Z()));
                v[i] = Round(f == "PX_OPEN" ? open : f == "PX_HIGH" ? hi : lo, last.Base);
            }
            return v;
        }

        static double[] Generate(SeriesDef def, int n, long salt)
        {
            var rng = new Rng(def.Seed ^ salt);
            var v = new double[n];
            double x = def.Base;
            for (int i = 0; i < n; i++)
            {
                if (def.Mode == "walk") { if (i > 0) x *= Math.Exp(def.Drift + def.Vol * rng.Z()); }
                else x = def.Base * (1 + def.Drift * i) * (1 + def.Vol * rng.Z());
                v[i] = Round(x, def.Base);
            }
            return v;
        }

        static double Round(double x, double scale) { return Math.Round(x, Math.Abs(scale) < 10 ? 4 : Math.Abs(scale) < 100000 ? 2 : 0); }

        /// <summary>The current (reference) value of a field: given in the file, a history date, or the last history value.</summary>
        public object Value(Security sec, string field)
        {
            object v;
            if (sec.Ref.TryGetValue(field, out v)) return v;
            List<DateTime> dates = Dates(sec);
            string f = field.ToUpperInvariant();
            if (f == "HISTORY_START_DT") return new Datetime(dates[0]);
            if (f == "LAST_UPDATE_DT" || f == "LAST_UPDATE_DATE_EOD") return new Datetime(dates[dates.Count - 1]);
            double[] h = History(sec, field, 0);
            return h == null ? null : (object)h[h.Length - 1];
        }

        /// <summary>One-minute trade ticks of the security's bar day.</summary>
        public List<Tick> Ticks(Security sec)
        {
            var ticks = new List<Tick>();
            BarsDef b = sec.Bars;
            if (b == null) return ticks;
            var rng = new Rng(b.Seed);
            double price = b.Price;
            for (int i = 0; i < b.Minutes; i++)
            {
                var t = new Tick { Time = b.Start.AddMinutes(i), Open = price };
                price = Math.Round(price * Math.Exp(b.Vol * rng.Z()), 2);
                t.Close = price;
                t.High = Math.Round(Math.Max(t.Open, t.Close) * (1 + b.Vol * Math.Abs(rng.Z()) / 2), 2);
                t.Low = Math.Round(Math.Min(t.Open, t.Close) * (1 - b.Vol * Math.Abs(rng.Z()) / 2), 2);
                t.Volume = Math.Round(b.Volume * (0.5 + rng.U()));
                t.Events = 1 + (int)(t.Volume / 100);
                ticks.Add(t);
            }
            return ticks;
        }
    }

    /// <summary>A small deterministic generator (xorshift), with roughly normal draws from twelve uniforms.</summary>
    class Rng
    {
        ulong s;
        public Rng(long seed) { s = (ulong)seed * 6364136223846793005UL + 1442695040888963407UL; if (s == 0) s = 1; }
        public double U() { s ^= s << 13; s ^= s >> 7; s ^= s << 17; return (s >> 11) * (1.0 / 9007199254740992.0); }
        public double Z() { double t = 0; for (int i = 0; i < 12; i++) t += U(); return t - 6; }
    }
}
