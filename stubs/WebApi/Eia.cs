// Stand-in for the U.S. Energy Information Administration's open-data web API (v1 and v2), which can't be reached
// here. Routes under /eia: v1 at /eia/series/, /eia/category/, /eia/search/, /eia/bulk/manifest.txt and the bulk files
// the manifest names; v2 at /eia/v2 (route tree, leaf metadata, /facet/{id}, /data, /seriesid/{id}; search and bulk
// are answered there too, since the v2 client builds them on its own base). Only data/eia/eia.json is fixed (keys,
// routes, facet values, categories); series, values and replies are computed from it and from the request. Error
// replies go out with status 200, as bodies the clients read: v1 {data{error}}, v2 {error, code}.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.Json.Nodes;
using Microsoft.AspNetCore.Builder;
using Microsoft.AspNetCore.Http;

namespace WebApi
{
    /// <summary>
    /// Map reads the JSON file once, before the routes are mapped. It builds the route tree and
    /// indexes one series for each leaf, facet-value combination, data column and frequency. The
    /// series id comes from the leaf's pattern, with {data}, {f} and each facet id replaced by its
    /// value. The v1 handlers look series up in that index or walk the category list. The v2
    /// handlers walk the route tree by path segment and make data rows again on each request.
    /// Periods come from the leaf's year range. Values come from a hash of the path, facet ids,
    /// column and frequency, so a series gives the same numbers on every call.
    /// </summary>
    public static class Eia
    {
        class Freq { public string Id, Description, Query, Format; }
        class Facet { public string Id, Description, NameColumn; public List<string[]> Values; }
        class DataCol { public string Id, Alias, Units; public double Base; }
        class Route
        {
            public string Id, Name, Description, Path, SeriesIdPattern;
            public List<Route> Children = new();
            public List<Freq> Freqs;
            public List<Facet> Facets;
            public List<DataCol> Data;
            public int Y0, Y1;
            public bool IsLeaf => Freqs != null;
        }
        // One series: a leaf route, one value of each facet, a data column and a frequency.
        class Series { public string Id, Name; public Route Leaf; public string[][] Combo; public DataCol Col; public Freq F; }
        class Category { public int Id; public int? Parent; public string Name, Notes, Bulk, Route; public string[] Data, F; }

        static HashSet<string> keys;
        static string updated;
        static List<Freq> freqs;
        static Route root;
        static List<Category> categories;
        static Dictionary<string, Series> seriesById;   // every series with a v1 id, by upper-case id

        public static void Map(WebApplication app)
        {
            Load(Path.Combine(Program.DataDir, "eia", "eia.json"));
            app.MapGet("/eia/series", (HttpContext c) => V1(c, V1Series));
            app.MapGet("/eia/category", (HttpContext c) => V1(c, V1Category));
            app.MapGet("/eia/search", (HttpContext c) => V1(c, Search));
            app.MapGet("/eia/bulk/{file}", (HttpContext c, string file) => Bulk(c, file));
            app.MapGet("/eia/v2", (HttpContext c) => V2(c, ""));
            app.MapGet("/eia/v2/{**path}", (HttpContext c, string path) => V2(c, path ?? ""));
        }

        // ---------------------------------------------------------------- data
        static void Load(string file)
        {
            var d = JsonNode.Parse(File.ReadAllText(file));
            keys = d["keys"].AsArray().Select(k => (string)k).ToHashSet();
            updated = (string)d["updated"];
            freqs = d["frequencies"].AsArray().Select(f => new Freq
            {
                Id = (string)f["id"], Description = (string)f["description"], Query = (string)f["query"], Format = (string)f["format"]
            }).ToList();
            root = new Route { Id = "", Name = "EIA Data Sets", Description = "Root of the data sets", Path = "" };
            foreach (var r in d["routes"].AsArray()) root.Children.Add(ReadRoute(r, ""));
            categories = d["categories"].AsArray().Select(c => new Category
            {
                Id = (int)c["category_id"], Parent = (int?)c["parent_category_id"], Name = (string)c["name"], Notes = (string)c["notes"],
                Bulk = (string)c["bulk"], Route = (string)c["route"],
                Data = c["data"]?.AsArray().Select(x => (string)x).ToArray(), F = c["f"]?.AsArray().Select(x => (string)x).ToArray()
            }).ToList();
            seriesById = new Dictionary<string, Series>();
            foreach (var leaf in Leaves(root))
                foreach (var combo in Combos(leaf))
                    foreach (var col in leaf.Data)
                        foreach (var f in leaf.Freqs)
                        {
                            var s = new Series { Leaf = leaf, Combo = combo, Col = col, F = f };
                            s.Id = leaf.SeriesIdPattern.Replace("{data}", col.Id.ToUpperInvariant()).Replace("{f}", f.Query);
                            for (int i = 0; i < combo.Length; i++) s.Id = s.Id.Replace("{" + leaf.Facets[i].Id + "}", combo[i][0]);
                            s.Name = col.Alias + " : " + string.Join(" : ", combo.Select(v => v[1])) + " : " + f.Id;
                            seriesById[s.Id.ToUpperInvariant()] = s;
                        }
        }

        static Route ReadRoute(JsonNode r, string parentPath)
        {
            var route = new Route
            {
                Id = (string)r["id"], Name = (string)r["name"], Description = (string)r["description"],
                Path = parentPath.Length == 0 ? (string)r["id"] : parentPath + "/" + (string)r["id"]
            };
            if (r["routes"] != null)
                foreach (var c in r["routes"].AsArray()) route.Children.Add(ReadRoute(c, route.Path));
            else
            {
                route.Freqs = r["frequency"].AsArray().Select(f => freqs.First(x => x.Id == (string)f)).ToList();
                route.Facets = r["facets"].AsArray().Select(f => new Facet
                {
                    Id = (string)f["id"], Description = (string)f["description"], NameColumn = (string)f["nameColumn"],
                    Values = f["values"].AsArray().Select(v => new[] { (string)v[0], (string)v[1] }).ToList()
                }).ToList();
                route.Data = r["data"].AsObject().Select(p => new DataCol
                {
                    Id = p.Key, Alias = (string)p.Value["alias"], Units = (string)p.Value["units"], Base = (double)p.Value["base"]
                }).ToList();
                route.Y0 = (int)r["years"][0];
                route.Y1 = (int)r["years"][1];
                route.SeriesIdPattern = (string)r["seriesid"];
            }
            return route;
        }

        static IEnumerable<Route> Leaves(Route r) => r.IsLeaf ? new[] { r } : r.Children.SelectMany(Leaves);

        static Route FindRoute(string path)
        {
            var r = root;
            foreach (var seg in path.Split('/', StringSplitOptions.RemoveEmptyEntries))
            {
                r = r.Children.FirstOrDefault(c => c.Id.Equals(seg, StringComparison.OrdinalIgnoreCase));
                if (r == null) return null;
            }
            return r;
        }

        // Every combination of one value per facet, facets in their listed order; each value is {id, name}.
        static IEnumerable<string[][]> Combos(Route leaf)
        {
            IEnumerable<string[][]> acc = new[] { new string[0][] };
            foreach (var f in leaf.Facets)
                acc = acc.SelectMany(a => f.Values.Select(v => a.Append(v).ToArray())).ToList();
            return acc;
        }

        // Periods oldest first: v2 form (2024, 2024-Q1, 2024-01, 2024-01-05) and v1 form (2024, 2024Q1, 202401, 20240105).
        static List<(string V2, string V1)> Periods(Route leaf, Freq f)
        {
            var list = new List<(string, string)>();
            var d = new DateTime(leaf.Y0, 1, 1);
            var end = new DateTime(leaf.Y1, 12, 31);
            switch (f.Query)
            {
                case "A": for (int y = leaf.Y0; y <= leaf.Y1; y++) list.Add(($"{y}", $"{y}")); break;
                case "Q": for (int y = leaf.Y0; y <= leaf.Y1; y++) for (int q = 1; q <= 4; q++) list.Add(($"{y}-Q{q}", $"{y}Q{q}")); break;
                case "M": for (int y = leaf.Y0; y <= leaf.Y1; y++) for (int m = 1; m <= 12; m++) list.Add(($"{y}-{m:00}", $"{y}{m:00}")); break;
                default:
                    for (; d <= end; d = d.AddDays(1))
                        if (f.Query == "W" ? d.DayOfWeek == DayOfWeek.Friday : d.DayOfWeek != DayOfWeek.Saturday && d.DayOfWeek != DayOfWeek.Sunday)
                            list.Add((d.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture), d.ToString("yyyyMMdd", CultureInfo.InvariantCulture)));
                    break;
            }
            return list;
        }

        // Deterministic values: a level from the series' hash around the column's base, a slow wave and a small trend.
        static double Value(Route leaf, string[][] combo, DataCol col, Freq f, int i)
        {
            uint h = 2166136261;
            foreach (char ch in leaf.Path + "|" + string.Join(",", combo.Select(v => v[0])) + "|" + col.Id + "|" + f.Id) h = (h ^ ch) * 16777619;
            double level = col.Base * (0.7 + (h % 600) / 1000.0);
            return Math.Round(level * (1 + 0.08 * Math.Sin(i * 0.45 + h % 13) + 0.003 * i), 3);
        }

        static bool KeyOk(HttpContext c) => keys.Contains(c.Request.Query["api_key"].ToString().Trim());

        static IResult Json(JsonNode n) => Results.Text(n.ToJsonString(), "application/json", Encoding.UTF8);

        // ---------------------------------------------------------------- v1
        static IResult V1(HttpContext c, Func<HttpContext, JsonNode> answer)
        {
            if (!KeyOk(c)) return V1Error(c, "invalid or missing api_key; register for a key to use this API");
            return Json(answer(c));
        }

        static IResult V1Error(HttpContext c, string message) => Json(new JsonObject
        {
            ["request"] = RequestEcho(c),
            ["data"] = new JsonObject { ["error"] = message }
        });

        static JsonObject RequestEcho(HttpContext c)
        {
            var o = new JsonObject { ["command"] = c.Request.Path.Value.TrimEnd('/').Split('/').Last() };
            foreach (var q in c.Request.Query) if (q.Key != "api_key") o[q.Key] = q.Value.ToString();
            return o;
        }

        static JsonObject V1SeriesObject(Series s, int num, bool withData, bool forBulk)
        {
            var periods = Periods(s.Leaf, s.F);
            var o = new JsonObject
            {
                ["series_id"] = s.Id, ["name"] = s.Name, ["units"] = s.Col.Units, ["f"] = s.F.Query,
                ["start"] = periods[0].V1, ["end"] = periods[^1].V1, [forBulk ? "last_updated" : "updated"] = updated
            };
            if (withData)
            {
                var data = new JsonArray();
                for (int i = periods.Count - 1, n = 0; i >= 0 && (num < 0 || n < num); i--, n++)
                    data.Add(new JsonArray(periods[i].V1, Value(s.Leaf, s.Combo, s.Col, s.F, i)));
                o["data"] = data;
            }
            return o;
        }

        // /series/?series_id=ID[;ID...][&num=N]: newest observation first.
        static JsonNode V1Series(HttpContext c)
        {
            var ids = c.Request.Query["series_id"].ToString().Split(';', StringSplitOptions.RemoveEmptyEntries);
            int num = int.TryParse(c.Request.Query["num"], out var n) ? n : -1;
            var arr = new JsonArray();
            foreach (var id in ids)
            {
                if (!seriesById.TryGetValue(id.Trim().ToUpperInvariant(), out var s))
                    return new JsonObject { ["request"] = RequestEcho(c), ["data"] = new JsonObject { ["error"] = "invalid series_id: " + id + " is not a series of this API" } };
                arr.Add(V1SeriesObject(s, num, true, false));
            }
            if (ids.Length == 0)
                return new JsonObject { ["request"] = RequestEcho(c), ["data"] = new JsonObject { ["error"] = "invalid series_id: none given" } };
            return new JsonObject { ["request"] = RequestEcho(c), ["series"] = arr };
        }

        static IEnumerable<Series> CategorySeries(Category cat) => cat.Route == null ? Enumerable.Empty<Series>() :
            seriesById.Values.Where(s => s.Leaf.Path == cat.Route && cat.Data.Contains(s.Col.Id) && cat.F.Contains(s.F.Query))
                .OrderBy(s => s.Id, StringComparer.Ordinal);

        // /category/[?category_id=N]: the root when no id is given.
        static JsonNode V1Category(HttpContext c)
        {
            var idText = c.Request.Query["category_id"].ToString();
            var cat = idText.Length == 0 ? categories.First(x => x.Parent == null)
                : categories.FirstOrDefault(x => int.TryParse(idText, out var id) && x.Id == id);
            if (cat == null)
                return new JsonObject { ["request"] = RequestEcho(c), ["data"] = new JsonObject { ["error"] = "invalid category_id: " + idText } };
            var kids = new JsonArray();
            foreach (var k in categories.Where(x => x.Parent == cat.Id)) kids.Add(new JsonObject { ["category_id"] = k.Id, ["name"] = k.Name });
            var series = new JsonArray();
            foreach (var s in CategorySeries(cat)) series.Add(V1SeriesObject(s, 0, false, false));
            return new JsonObject
            {
                ["request"] = RequestEcho(c),
                ["category"] = new JsonObject
                {
                    ["category_id"] = cat.Id, ["parent_category_id"] = cat.Parent, ["name"] = cat.Name, ["notes"] = cat.Notes,
                    ["childcategories"] = kids, ["childseries"] = series
                }
            };
        }

        // /search/?search_term=series_id|name&search_value="V"&rows_per_page=R&page_num=P: pages counted from 0.
        static JsonNode Search(HttpContext c)
        {
            string term = c.Request.Query["search_term"].ToString();
            string value = c.Request.Query["search_value"].ToString().Trim().Trim('"').Trim();
            int rows = int.TryParse(c.Request.Query["rows_per_page"], out var r) && r > 0 ? r : 10;
            int page = int.TryParse(c.Request.Query["page_num"], out var p) && p > 0 ? p : 0;
            Func<Series, bool> match;
            if (term == "series_id")
                match = s => s.Id.Contains(value.Replace("*", ""), StringComparison.OrdinalIgnoreCase);
            else if (term == "name")
            {
                var words = value.Split(' ', StringSplitOptions.RemoveEmptyEntries);
                match = s => words.All(w => s.Name.Contains(w, StringComparison.OrdinalIgnoreCase));
            }
            else
                return new JsonObject { ["request"] = RequestEcho(c), ["data"] = new JsonObject { ["error"] = "invalid search_term: use series_id or name" } };
            var found = seriesById.Values.Where(match).OrderBy(s => s.Id, StringComparer.Ordinal).ToList();
            var docs = new JsonArray();
            foreach (var s in found.Skip(page * rows).Take(rows))
                docs.Add(new JsonObject { ["series_id"] = s.Id, ["name"] = new JsonArray(s.Name), ["frequency"] = s.F.Query, ["units"] = s.Col.Units, ["updated"] = updated });
            return new JsonObject
            {
                ["request"] = RequestEcho(c),
                ["response"] = new JsonObject { ["numFound"] = found.Count, ["start"] = page * rows, ["docs"] = docs }
            };
        }

        // /bulk/manifest.txt lists every category with a bulk name; /bulk/NAME.txt is that category's bulk file: the
        // series of its subtree, then its categories, the subtree's top with a null parent.
        static IResult Bulk(HttpContext c, string file)
        {
            if (file == "manifest.txt")
            {
                var ds = new JsonObject();
                foreach (var cat in categories.Where(x => x.Bulk != null))
                    ds[cat.Bulk] = new JsonObject
                    {
                        ["identifier"] = cat.Bulk.ToLowerInvariant(), ["title"] = cat.Name, ["category_id"] = cat.Id.ToString(CultureInfo.InvariantCulture),
                        ["accessURL"] = $"{c.Request.Scheme}://{c.Request.Host}/eia/bulk/{cat.Bulk}.txt", ["modified"] = updated
                    };
                return Json(new JsonObject { ["dataset"] = ds });
            }
            var top = categories.FirstOrDefault(x => x.Bulk != null && file == x.Bulk + ".txt");
            if (top == null) return Results.NotFound();
            var subtree = new List<Category> { top };
            for (int i = 0; i < subtree.Count; i++) subtree.AddRange(categories.Where(x => x.Parent == subtree[i].Id));
            var sb = new StringBuilder();
            foreach (var cat in subtree)
                foreach (var s in CategorySeries(cat)) sb.Append(V1SeriesObject(s, -1, true, true).ToJsonString()).Append('\n');
            foreach (var cat in subtree)
                sb.Append(new JsonObject
                {
                    ["category_id"] = cat.Id, ["parent_category_id"] = cat == top ? null : cat.Parent, ["name"] = cat.Name, ["notes"] = cat.Notes,
                    ["childseries"] = new JsonArray(CategorySeries(cat).Select(s => (JsonNode)s.Id).ToArray())
                }.ToJsonString()).Append('\n');
            return Results.Text(sb.ToString(), "text/plain", Encoding.UTF8);
        }

        // ---------------------------------------------------------------- v2
        static IResult V2Error(string message, int code) => Json(new JsonObject { ["error"] = message, ["code"] = code });

        static JsonObject V2Reply(HttpContext c, string path, JsonObject response, JsonObject pars) => new JsonObject
        {
            ["response"] = response,
            ["request"] = new JsonObject { ["command"] = "/v2/" + path, ["params"] = pars ?? new JsonObject() },
            ["apiVersion"] = "2"
        };

        static IResult V2(HttpContext c, string path)
        {
            var segs = path.Split('/', StringSplitOptions.RemoveEmptyEntries);
            if (segs.Length == 2 && segs[0] == "bulk") return Bulk(c, segs[1]);
            if (!KeyOk(c)) return V2Error("No api_key was supplied, or it is not a registered key.", 403);
            if (segs.Length == 1 && segs[0] == "search") return Json(Search(c));
            if (segs.Length == 2 && segs[0] == "seriesid")
            {
                if (!seriesById.TryGetValue(segs[1].ToUpperInvariant(), out var s))
                    return V2Error("Series id " + segs[1] + " does not exist.", 404);
                var only = s.Leaf.Facets.Select((f, i) => (f, new List<string> { s.Combo[i][0] })).ToList();
                return DataReply(c, path, s.Leaf, s.F, new List<DataCol> { s.Col }, only);
            }
            if (segs.Length > 0 && segs[^1] == "data")
            {
                var leaf = FindRoute(string.Join("/", segs[..^1]));
                if (leaf == null || !leaf.IsLeaf) return V2Error("Invalid route: " + path, 404);
                var q = c.Request.Query;
                string fq = q["frequency"].ToString();
                var f = fq.Length == 0 ? leaf.Freqs[0] : leaf.Freqs.FirstOrDefault(x => x.Id == fq);
                if (f == null) return V2Error("Invalid frequency '" + fq + "'. Valid: " + string.Join(", ", leaf.Freqs.Select(x => x.Id)), 400);
                var cols = new List<DataCol>();
                foreach (var d in q["data[]"])
                {
                    var col = leaf.Data.FirstOrDefault(x => x.Id == d);
                    if (col == null) return V2Error("Invalid data column '" + d + "'.", 400);
                    cols.Add(col);
                }
                var filters = new List<(Facet, List<string>)>();
                foreach (var k in q.Keys.Where(k => k.StartsWith("facets[") && k.EndsWith("][]")))
                {
                    var facet = leaf.Facets.FirstOrDefault(x => x.Id == k[7..^3]);
                    if (facet == null) return V2Error("Invalid facet '" + k[7..^3] + "'.", 400);
                    filters.Add((facet, q[k].Select(v => v.Trim()).ToList()));
                }
                return DataReply(c, path, leaf, f, cols, filters);
            }
            if (segs.Length >= 1 && (segs[^1] == "facet" || segs.Length >= 2 && segs[^2] == "facet"))
            {
                bool one = segs[^1] != "facet";
                var leaf = FindRoute(string.Join("/", segs[..^(one ? 2 : 1)]));
                if (leaf == null || !leaf.IsLeaf) return V2Error("Invalid route: " + path, 404);
                if (!one)
                    return Json(V2Reply(c, path, new JsonObject { ["totalFacets"] = leaf.Facets.Count,
                        ["facets"] = new JsonArray(leaf.Facets.Select(x => (JsonNode)new JsonObject { ["id"] = x.Id, ["description"] = x.Description }).ToArray()) }, null));
                var facet = leaf.Facets.FirstOrDefault(x => x.Id == segs[^1]);
                if (facet == null) return V2Error("Invalid facet '" + segs[^1] + "'.", 404);
                return Json(V2Reply(c, path, new JsonObject { ["totalFacets"] = facet.Values.Count,
                    ["facets"] = new JsonArray(facet.Values.Select(v => (JsonNode)new JsonObject { ["id"] = v[0], ["name"] = v[1], ["alias"] = "(" + v[0] + ") " + v[1] }).ToArray()) }, null));
            }
            var r = FindRoute(path);
            if (r == null) return V2Error("Invalid route: " + path, 404);
            var resp = new JsonObject { ["id"] = r.Id, ["name"] = r.Name, ["description"] = r.Description };
            if (!r.IsLeaf)
                resp["routes"] = new JsonArray(r.Children.Select(x => (JsonNode)new JsonObject { ["id"] = x.Id, ["name"] = x.Name, ["description"] = x.Description }).ToArray());
            else
            {
                resp["frequency"] = new JsonArray(r.Freqs.Select(x => (JsonNode)new JsonObject { ["id"] = x.Id, ["description"] = x.Description, ["query"] = x.Query, ["format"] = x.Format }).ToArray());
                resp["facets"] = new JsonArray(r.Facets.Select(x => (JsonNode)new JsonObject { ["id"] = x.Id, ["description"] = x.Description }).ToArray());
                var data = new JsonObject();
                foreach (var d in r.Data) data[d.Id] = new JsonObject { ["alias"] = d.Alias, ["units"] = d.Units };
                resp["data"] = data;
                resp["startPeriod"] = Periods(r, r.Freqs[0])[0].V2;
                resp["endPeriod"] = Periods(r, r.Freqs[0])[^1].V2;
                resp["defaultFrequency"] = r.Freqs[0].Id;
            }
            return Json(V2Reply(c, path, resp, null));
        }

        // One row per facet combination and period, with each requested data column and its units; filtered by the
        // facet values, sorted by sort[i][column]/[direction] in turn, then cut by offset and length (at most 5000).
        static IResult DataReply(HttpContext c, string path, Route leaf, Freq f, List<DataCol> cols, List<(Facet F, List<string> Vals)> filters)
        {
            var q = c.Request.Query;
            var periods = Periods(leaf, f);
            var rows = new List<JsonObject>();
            foreach (var combo in Combos(leaf))
            {
                if (filters.Any(fl => !fl.Vals.Contains(combo[leaf.Facets.IndexOf(fl.F)][0]))) continue;
                for (int i = 0; i < periods.Count; i++)
                {
                    var row = new JsonObject { ["period"] = periods[i].V2 };
                    for (int k = 0; k < combo.Length; k++)
                    {
                        row[leaf.Facets[k].Id] = combo[k][0];
                        row[leaf.Facets[k].NameColumn] = combo[k][1];
                    }
                    foreach (var col in cols)
                    {
                        row[col.Id] = Value(leaf, combo, col, f, i);
                        row[col.Id + "-units"] = col.Units;
                    }
                    rows.Add(row);
                }
            }
            var sorts = new List<(string Col, bool Desc)>();
            for (int i = 0; q.ContainsKey($"sort[{i}][column]"); i++)
                sorts.Add((q[$"sort[{i}][column]"].ToString(), q[$"sort[{i}][direction]"].ToString().Equals("desc", StringComparison.OrdinalIgnoreCase)));
            IEnumerable<JsonObject> ordered = rows;
            if (sorts.Count > 0)
            {
                var o = rows.OrderBy(x => 0);
                foreach (var (col, desc) in sorts)
                    o = desc ? o.ThenByDescending(x => x[col]?.ToString(), Cmp) : o.ThenBy(x => x[col]?.ToString(), Cmp);
                ordered = o;
            }
            int offset = int.TryParse(q["offset"], out var off) && off > 0 ? off : 0;
            int length = int.TryParse(q["length"], out var len) && len >= 0 ? Math.Min(len, 5000) : 5000;
            var page = new JsonArray(ordered.Skip(offset).Take(length).Select(x => (JsonNode)x).ToArray());
            var pars = new JsonObject
            {
                ["frequency"] = f.Id,
                ["data"] = new JsonArray(cols.Select(x => (JsonNode)x.Id).ToArray()),
                ["facets"] = new JsonObject(filters.Select(fl => KeyValuePair.Create(fl.F.Id, (JsonNode)new JsonArray(fl.Vals.Select(v => (JsonNode)v).ToArray())))),
                ["offset"] = offset, ["length"] = length
            };
            return Json(V2Reply(c, path, new JsonObject
            {
                ["total"] = rows.Count, ["dateFormat"] = f.Format, ["frequency"] = f.Id, ["data"] = page
            }, pars));
        }

        // Numbers compare as numbers, other text ordinally.
        static readonly Comparer<string> Cmp = Comparer<string>.Create((a, b) =>
            double.TryParse(a, NumberStyles.Float, CultureInfo.InvariantCulture, out var x) && double.TryParse(b, NumberStyles.Float, CultureInfo.InvariantCulture, out var y)
                ? x.CompareTo(y) : string.CompareOrdinal(a, b));
    }
}
