// Stand-in for NOAA's Climate Data Online web services v2 (the service can't be reached here), under
// /noaa/cdo-web/api/v2. Datasets, data types, location categories, locations and stations come from
// data/noaa/; zip code locations, each with a precipitation station, are made from the ranges in
// locations.json, and observations are computed from station, data type and date, so the same
// request always gets the same answer.
// Every request needs a "token" header listed in data/noaa/tokens.txt. Lists page with limit (25 by
// default, at most 1000) and a 1-based offset, and a list with no results is "{}".
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.Json;
using System.Text.Json.Nodes;
using Microsoft.AspNetCore.Builder;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Http.Features;

namespace WebApi
{
    public static class Noaa
    {
        const string Prefix = "/noaa/cdo-web/api/v2";
        static readonly string Dir = Path.Combine(Program.DataDir, "noaa");
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        record Item(JsonObject Json, string Id, string Name);

        static List<JsonObject> Read(string file) =>
            JsonNode.Parse(File.ReadAllText(Path.Combine(Dir, file))).AsArray().Select(n => n.AsObject()).ToList();

        static readonly Lazy<List<JsonObject>> Datasets = new(() => Read("datasets.json"));
        static readonly Lazy<List<JsonObject>> DataTypes = new(() => Read("datatypes.json"));
        static readonly Lazy<List<JsonObject>> Categories = new(() => Read("locationcategories.json"));
        static readonly Lazy<List<JsonObject>> Stations = new(() =>
        {
            var list = Read("stations.json");
            foreach (var r in ZipRanges.Value)
                for (int z = (int)r["from"]; z <= (int)r["to"]; z++)
                    list.Add(new JsonObject
                    {
                        ["id"] = $"GHCND:US1{r["st"]}ZP{z:00000}", ["name"] = $"{r["name"]} {z:00000} COCORAHS, US",
                        ["latitude"] = (double)r["latitude"], ["longitude"] = 0.0, ["elevation"] = 10.0,
                        ["mindate"] = "2012-01-01", ["maxdate"] = "2024-06-30",
                        ["datasets"] = new JsonArray("GHCND", "GSOM"), ["datatypes"] = new JsonArray("PRCP", "SNOW"),
                        ["locations"] = new JsonArray("FIPS:US", (string)r["state"], (string)r["city"], $"ZIP:{z:00000}"),
                    });
            return list;
        });
        static readonly Lazy<ILookup<string, JsonObject>> ByLocation = new(() =>
            Stations.Value.SelectMany(s => Strings(s, "locations").Select(l => (l, s))).ToLookup(p => p.l, p => p.s));
        static readonly Lazy<List<JsonObject>> ZipRanges = new(() =>
            JsonNode.Parse(File.ReadAllText(Path.Combine(Dir, "locations.json")))["zipRanges"].AsArray().Select(n => n.AsObject()).ToList());
        static readonly Lazy<HashSet<string>> Tokens = new(() =>
            File.ReadAllLines(Path.Combine(Dir, "tokens.txt")).Select(t => t.Trim()).Where(t => t != "").ToHashSet());
        static readonly Lazy<List<JsonObject>> Locations = new(() =>
        {
            var doc = JsonNode.Parse(File.ReadAllText(Path.Combine(Dir, "locations.json")));
            var list = doc["locations"].AsArray().Select(n => n.AsObject()).ToList();
            foreach (var r in ZipRanges.Value)
                for (int z = (int)r["from"]; z <= (int)r["to"]; z++)
                    list.Add(new JsonObject { ["id"] = $"ZIP:{z:00000}", ["name"] = $"{r["name"]} {z:00000}", ["categoryid"] = "ZIP" });
            return list;
        });

        public static void Map(WebApplication app)
        {
            app.MapGet(Prefix + "/{endpoint}/{id?}", (HttpContext ctx, string endpoint, string id) => Handle(ctx, endpoint, id));
        }

        static IResult Handle(HttpContext ctx, string endpoint, string id)
        {
            var q = ctx.Request.Query;
            string token = ctx.Request.Headers["token"];
            if (string.IsNullOrEmpty(token)) return Error(ctx, 400, "Token parameter is required.");
            // Any listed token is accepted here with no rate limit. The real service also caps
            // each token at five requests a second and 10,000 requests a day.
            if (!Tokens.Value.Contains(token)) return Error(ctx, 400, "Invalid token.");
            try
            {
                switch (endpoint)
                {
                    // The startdate and enddate filters that the real list endpoints accept are
                    // never read here, so they narrow no list.
                    case "datasets": return List(ctx, Datasets.Value.Where(d => DatasetMatches(d, q)), id, Public);
                    case "datatypes": return List(ctx, DataTypes.Value.Where(t => DataTypeMatches(t, q)), id, DataTypeJson);
                    case "locationcategories": return List(ctx, Categories.Value.Where(c => CategoryMatches(c, q)), id, Public);
                    case "locations": return List(ctx, Locations.Value.Where(l => LocationMatches(l, q)), id, LocationJson);
                    case "stations": return List(ctx, Stations.Value.Where(s => StationMatches(s, q)), id, Public);
                    case "data": if (id == null) return Data(ctx, q); break;
                }
                return Error(ctx, 404, "Not found.");
            }
            catch (ArgumentException ex)
            {
                return Error(ctx, 400, ex.Message);
            }
        }

        static IResult Error(HttpContext ctx, int status, string message)
        {
            ctx.Features.Get<IHttpResponseFeature>().ReasonPhrase = message;
            return Results.Json(new { status = status.ToString(), message }, statusCode: status);
        }

        // ---- filters: every value of a repeated parameter must match (datasetid, locationid, stationid, datatypeid)

        static string[] Values(IQueryCollection q, string name) =>
            q[name].Where(v => !string.IsNullOrEmpty(v)).ToArray();

        static string[] Strings(JsonObject o, string field) =>
            o[field]?.AsArray().Select(n => (string)n).ToArray() ?? Array.Empty<string>();

        static JsonObject Find(List<JsonObject> list, string id) => list.FirstOrDefault(o => (string)o["id"] == id);

        static bool StationInDataset(JsonObject s, string ds) => Strings(s, "datasets").Contains(ds);

        static IEnumerable<JsonObject> StationsAt(string locationId) => ByLocation.Value[locationId];

        // data types of a station in a dataset (all its datasets when none is given)
        static IEnumerable<string> TypesOf(JsonObject s, string ds) =>
            Datasets.Value.Where(d => (ds == null || (string)d["id"] == ds) && StationInDataset(s, (string)d["id"]))
                .SelectMany(d => Strings(d, "datatypes")).Intersect(Strings(s, "datatypes"));

        static bool DatasetMatches(JsonObject d, IQueryCollection q)
        {
            string ds = (string)d["id"];
            return Values(q, "stationid").All(st => Find(Stations.Value, st) is { } s && StationInDataset(s, ds))
                && Values(q, "locationid").All(l => StationsAt(l).Any(s => StationInDataset(s, ds)))
                && Values(q, "datatypeid").All(t => Strings(d, "datatypes").Contains(t));
        }

        static bool DataTypeMatches(JsonObject t, IQueryCollection q)
        {
            string ds = Values(q, "datasetid").FirstOrDefault(), tid = (string)t["id"];
            if (ds != null && Find(Datasets.Value, ds) == null) return false;
            var places = Values(q, "stationid").Select(st => Find(Stations.Value, st) is { } s ? new[] { s } : Array.Empty<JsonObject>())
                .Concat(Values(q, "locationid").Select(l => StationsAt(l).ToArray()));
            bool any = false;
            foreach (var stations in places)
            {
                any = true;
                if (!stations.Any(s => TypesOf(s, ds).Contains(tid))) return false;
            }
            return any || ds == null || Strings(Find(Datasets.Value, ds), "datatypes").Contains(tid);
        }

        static bool CategoryMatches(JsonObject c, IQueryCollection q) =>
            Values(q, "datasetid").All(ds => Locations.Value.Any(l => (string)l["categoryid"] == (string)c["id"] && InDataset(l, ds)));

        // a location is in a dataset when one of its stations has data in it
        static bool InDataset(JsonObject l, string ds) => StationsAt((string)l["id"]).Any(s => StationInDataset(s, ds));

        static bool LocationMatches(JsonObject l, IQueryCollection q) =>
            Values(q, "datasetid").All(ds => InDataset(l, ds))
            && Values(q, "locationcategoryid").All(c => (string)l["categoryid"] == c);

        static bool StationMatches(JsonObject s, IQueryCollection q) =>
            Values(q, "datasetid").All(ds => StationInDataset(s, ds))
            && Values(q, "locationid").All(l => Strings(s, "locations").Contains(l))
            && Values(q, "datatypeid").All(t => TypesOf(s, Values(q, "datasetid").FirstOrDefault()).Contains(t));

        // ---- what a reply shows of an item

        static readonly string[] Internal = { "datasets", "datatypes", "locations", "categoryid" };

        static JsonObject Public(JsonObject o)
        {
            var copy = o.DeepClone().AsObject();
            foreach (var f in Internal) copy.Remove(f);
            if (copy["mindate"] != null) copy["datacoverage"] ??= 1;
            if (o["latitude"] != null) copy["elevationUnit"] = "METERS";
            return copy;
        }

        static JsonObject DataTypeJson(JsonObject t)
        {
            var used = Datasets.Value.Where(d => Strings(d, "datatypes").Contains((string)t["id"])).ToList();
            return new JsonObject
            {
                ["mindate"] = used.Select(d => (string)d["mindate"]).DefaultIfEmpty("").Min(),
                ["maxdate"] = used.Select(d => (string)d["maxdate"]).DefaultIfEmpty("").Max(),
                ["name"] = (string)t["name"], ["datacoverage"] = 1, ["id"] = (string)t["id"],
            };
        }

        static JsonObject LocationJson(JsonObject l)
        {
            var at = StationsAt((string)l["id"]).ToList();
            return new JsonObject
            {
                ["mindate"] = at.Select(s => (string)s["mindate"]).DefaultIfEmpty("2000-01-01").Min(),
                ["maxdate"] = at.Select(s => (string)s["maxdate"]).DefaultIfEmpty("2024-06-30").Max(),
                ["name"] = (string)l["name"], ["datacoverage"] = 1, ["id"] = (string)l["id"],
            };
        }

        // ---- lists, sorted and paged; "/{endpoint}/{id}" gives the one item, or {} when there is none

        static IResult List(HttpContext ctx, IEnumerable<JsonObject> items, string id, Func<JsonObject, JsonObject> show)
        {
            var q = ctx.Request.Query;
            if (id != null)
            {
                var one = items.FirstOrDefault(o => (string)o["id"] == id);
                return Json(one == null ? new JsonObject() : show(one));
            }
            var shown = items.Select(show).ToList();
            string field = q["sortfield"].FirstOrDefault() ?? "id";
            if (!new[] { "id", "name", "mindate", "maxdate", "datacoverage" }.Contains(field))
                throw new ArgumentException("Invalid sortfield " + field);
            shown = shown.OrderBy(o => o[field]?.ToString() ?? "", StringComparer.Ordinal).ToList();
            if ((q["sortorder"].FirstOrDefault() ?? "asc") == "desc") shown.Reverse();
            return Page(ctx, shown);
        }

        static int IntParam(IQueryCollection q, string name, int dflt)
        {
            string v = q[name].FirstOrDefault();
            if (string.IsNullOrEmpty(v)) return dflt;
            if (!int.TryParse(v, NumberStyles.Integer, Inv, out int n)) throw new ArgumentException($"Invalid {name} {v}");
            return n;
        }

        static IResult Page(HttpContext ctx, List<JsonObject> all)
        {
            int limit = IntParam(ctx.Request.Query, "limit", 25), offset = IntParam(ctx.Request.Query, "offset", 1);
            if (limit < 1 || limit > 1000) throw new ArgumentException("The limit must be between 1 and 1000.");
            if (offset < 1) offset = 1;
            var page = all.Skip(offset - 1).Take(limit).ToList();
            if (page.Count == 0) return Json(new JsonObject());
            // The metadata block is always included here. The real /data endpoint leaves it out
            // when includemetadata=false is given.
            return Json(new JsonObject
            {
                ["metadata"] = new JsonObject { ["resultset"] = new JsonObject { ["offset"] = offset, ["count"] = all.Count, ["limit"] = limit } },
                ["results"] = new JsonArray(page.ToArray<JsonNode>()),
            });
        }

        static IResult Json(JsonObject o) => Results.Text(o.ToJsonString(), "application/json", statusCode: 200);

        // ---- /data: observations of the stations (given, or at the locations) for the data types in the date range

        static DateTime DateParam(IQueryCollection q, string name)
        {
            string v = q[name].FirstOrDefault();
            if (string.IsNullOrEmpty(v)) throw new ArgumentException($"Required parameter '{name}' is missing.");
            if (!DateTime.TryParse(v, Inv, DateTimeStyles.None, out var d)) throw new ArgumentException($"Invalid {name} {v}");
            return d.Date;
        }

        static DateTime Day(JsonObject o, string f) => DateTime.ParseExact((string)o[f], "yyyy-MM-dd", Inv);

        static IResult Data(HttpContext ctx, IQueryCollection q)
        {
            string dsId = Values(q, "datasetid").FirstOrDefault() ?? throw new ArgumentException("Required parameter 'datasetid' is missing.");
            var ds = Find(Datasets.Value, dsId) ?? throw new ArgumentException("Invalid datasetid " + dsId);
            DateTime start = DateParam(q, "startdate"), end = DateParam(q, "enddate");
            string freq = Freq((string)ds["name"]);
            int years = freq == "D" ? 1 : 10;
            if (end < start) throw new ArgumentException("The enddate must not be before the startdate.");
            if (end >= start.AddYears(years))
                throw new ArgumentException(years == 1 ? "The date range must be less than 1 year." : "The date range must be less than 10 years.");

            var stations = Values(q, "stationid").Select(id => Find(Stations.Value, id)).Where(s => s != null)
                .Concat(Values(q, "locationid").SelectMany(StationsAt)).Distinct()
                .Where(s => StationInDataset(s, dsId)).OrderBy(s => (string)s["id"], StringComparer.Ordinal).ToList();
            var wanted = Values(q, "datatypeid");
            if (Values(q, "stationid").Length + Values(q, "locationid").Length == 0)
                throw new ArgumentException("A stationid or locationid is required.");

            var rows = new List<JsonObject>();
            for (var d = FirstPeriod(start, freq); d <= end; d = freq == "D" ? d.AddDays(1) : freq == "M" ? d.AddMonths(1) : d.AddYears(1))
            {
                if (d < start || d < Day(ds, "mindate") || d > Day(ds, "maxdate")) continue;
                foreach (var s in stations)
                {
                    if (d < Day(s, "mindate") || d > Day(s, "maxdate")) continue;
                    foreach (var t in TypesOf(s, dsId).Where(t => wanted.Length == 0 || wanted.Contains(t)).OrderBy(t => t, StringComparer.Ordinal))
                        rows.Add(new JsonObject
                        {
                            ["date"] = d.ToString("yyyy-MM-dd'T'HH:mm:ss", Inv), ["datatype"] = t, ["station"] = (string)s["id"],
                            ["attributes"] = ",,W,", ["value"] = Value(s, t, d, freq),
                        });
                }
            }
            if ((q["sortorder"].FirstOrDefault() ?? "asc") == "desc") rows.Reverse();
            return Page(ctx, rows);
        }

        public static string Freq(string datasetName) =>
            datasetName.Contains("Month", StringComparison.OrdinalIgnoreCase) ? "M"
            : datasetName.Contains("Year", StringComparison.OrdinalIgnoreCase) || datasetName.Contains("Annual", StringComparison.OrdinalIgnoreCase) ? "A" : "D";

        static DateTime FirstPeriod(DateTime start, string freq) =>
            freq == "D" ? start : freq == "M" ? new DateTime(start.Year, start.Month, 1) : new DateTime(start.Year, 1, 1);

        // a number in [0, 1) fixed by its key (FNV-1a)
        static double Unit(string key)
        {
            uint h = 2166136261;
            foreach (char c in key) { h ^= c; h *= 16777619; }
            return (h % 100000) / 100000.0;
        }

        // metric values with a seasonal course: warmer the lower the latitude, with noise fixed by station, type and date
        static double Value(JsonObject s, string type, DateTime d, string freq)
        {
            // The units parameter is never read, so values always come back as these scaled metric
            // figures. The real service returns raw, unscaled values when units is not given and
            // converts only for units=standard or units=metric.
            double u = Unit($"{s["id"]}|{type}|{d:yyyyMMdd}|{freq}"), v = Unit($"{d:yyyyMMdd}|{s["id"]}");
            double baseTemp = 30 - 0.5 * (double)s["latitude"];
            double season = freq == "A" ? 0 : 12 * Math.Sin(2 * Math.PI * ((freq == "M" ? d.DayOfYear + 14 : d.DayOfYear) - 110) / 365.25);
            double tavg = baseTemp + season + (freq == "D" ? (v - 0.5) * 6 : (v - 0.5) * 2);
            double val = type switch
            {
                "TAVG" => tavg,
                "TMAX" => tavg + 5 + u * 2,
                "TMIN" => tavg - 5 - u * 2,
                "EMXT" => tavg + 8 + u * 5,
                "AWND" => 2 + u * 6,
                "PRCP" => freq == "D" ? (u < 0.65 ? 0 : (u - 0.65) * 60) : (freq == "M" ? 30 : 365) * u * 5,
                "SNOW" => freq == "D" && tavg < 2 && u >= 0.65 ? (u - 0.65) * 300 : 0,
                "DX90" => Math.Floor(Math.Max(0, baseTemp - 5) * 3 * u),
                _ => u * 100,
            };
            return Math.Round(val, 1);
        }
    }
}
