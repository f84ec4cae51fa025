// Stand-in for the BEA data API (the agency's server can't be reached here).
// GET /bea/api/data?UserID=K&method=M&...&resultformat=json, names and method case-insensitive:
// GETDATASETLIST, GetParameterList, GetParameterValues and GetData over data/bea/datasets.json.
// GetData makes its values from the request: one series per combination of the chosen parameter
// values, with annual or quarterly periods by its frequency and values computed from a hash.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.Json;
using System.Text.Json.Nodes;
using Microsoft.AspNetCore.Builder;
using Microsoft.AspNetCore.Http;

namespace WebApi
{
    /// <summary>
    /// Builds every reply as a BEAAPI object that echoes the query parameters (names upper-cased,
    /// UserID left out) and then carries an Error or a Results node. A missing or unknown UserID,
    /// or an unknown method, puts Error next to the echo; lookup failures thrown as BeaError end up
    /// inside Results. The dataset file is read on first use and kept for later requests. GetData
    /// builds rows for each combination of the chosen non-Year parameter values, skipping values
    /// marked NoData and refusing values whose Freq list leaves out the chosen frequency.
    /// </summary>
    public static class Bea
    {
        private static JsonObject store;

        public static void Map(WebApplication app)
        {
            app.MapGet("/bea/api/data", (HttpContext ctx) => Results.Content(Answer(ctx.Request.Query).ToJsonString(), "application/json"));
        }

        private static JsonObject Store()
        {
            if (store == null)
                store = JsonNode.Parse(File.ReadAllText(Path.Combine(Program.DataDir, "bea", "datasets.json"))).AsObject();
            return store;
        }

        private static string Str(JsonNode n, string name) => n?[name]?.GetValue<string>();

        private static JsonObject Answer(IQueryCollection q)
        {
            string Get(string name) => q.TryGetValue(name, out var v) ? v.ToString() : null;

            var request = new JsonArray();
            foreach (var kv in q)
                if (!kv.Key.Equals("UserID", StringComparison.OrdinalIgnoreCase))
                    request.Add(new JsonObject { ["ParameterName"] = kv.Key.ToUpperInvariant(), ["ParameterValue"] = kv.Value.ToString() });
            var reply = new JsonObject { ["Request"] = new JsonObject { ["RequestParam"] = request } };
            var beaapi = new JsonObject { ["BEAAPI"] = reply };

            string user = Get("UserID");
            if (string.IsNullOrEmpty(user) || !Store()["UserIDs"].AsArray().Any(u => u.GetValue<string>() == user))
            {
                reply["Error"] = Error("3", "The UserID provided in the request is not valid.", null);
                return beaapi;
            }
            string method = (Get("method") ?? "").ToUpperInvariant();
            JsonObject results;
            try
            {
                switch (method)
                {
                    case "GETDATASETLIST":
                        results = new JsonObject
                        {
                            ["Dataset"] = new JsonArray(Store()["Datasets"].AsArray().Select(d => (JsonNode)new JsonObject
                            {
                                ["DatasetName"] = Str(d, "DatasetName"),
                                ["DatasetDescription"] = Str(d, "DatasetDescription")
                            }).ToArray())
                        };
                        break;
                    case "GETPARAMETERLIST":
                        results = new JsonObject
                        {
                            ["Parameter"] = new JsonArray(Dataset(Get("datasetname"))["Parameters"].AsArray().Select(p => (JsonNode)new JsonObject
                            {
                                ["ParameterName"] = Str(p, "ParameterName"),
                                ["ParameterDataType"] = "string",
                                ["ParameterDescription"] = Str(p, "ParameterDescription"),
                                ["ParameterIsRequiredFlag"] = Str(p, "ParameterIsRequiredFlag"),
                                ["ParameterDefaultValue"] = Str(p, "ParameterDefaultValue") ?? "",
                                ["MultipleAcceptedFlag"] = Str(p, "MultipleAcceptedFlag"),
                                ["AllValue"] = Str(p, "AllValue") ?? ""
                            }).ToArray())
                        };
                        break;
                    case "GETPARAMETERVALUES":
                        {
                            var ds = Dataset(Get("datasetname"));
                            var p = Parameter(ds, Get("ParameterName"));
                            results = new JsonObject
                            {
                                ["ParamValue"] = new JsonArray(Values(ds, p).Select(v => (JsonNode)new JsonObject
                                {
                                    ["Key"] = Str(v, "Key"),
                                    ["Desc"] = Str(v, "Desc")
                                }).ToArray())
                            };
                            break;
                        }
                    case "GETDATA":
                        results = GetData(Dataset(Get("datasetname")), Get);
                        break;
                    default:
                        reply["Error"] = Error("2", "The method requested is not a valid method.", "Method: " + Get("method"));
                        return beaapi;
                }
            }
            catch (BeaError e)
            {
                results = new JsonObject { ["Error"] = e.Node };
            }
            reply["Results"] = results;
            return beaapi;
        }

        private sealed class BeaError : Exception
        {
            public readonly JsonObject Node;
            public BeaError(string code, string description, string detail) { Node = Error(code, description, detail); }
        }

        private static JsonObject Error(string code, string description, string detail)
        {
            var e = new JsonObject { ["APIErrorCode"] = code, ["APIErrorDescription"] = description };
            if (detail != null) e["ErrorDetail"] = new JsonObject { ["Description"] = detail };
            return e;
        }

        private static JsonNode Dataset(string name)
        {
            if (string.IsNullOrEmpty(name))
                throw new BeaError("1", "The request requires the parameter DatasetName.", null);
            return Store()["Datasets"].AsArray().FirstOrDefault(d => Str(d, "DatasetName").Equals(name, StringComparison.OrdinalIgnoreCase))
                ?? throw new BeaError("1", "The dataset requested is not valid.", "DatasetName: " + name);
        }

        private static JsonNode Parameter(JsonNode ds, string name)
        {
            if (string.IsNullOrEmpty(name))
                throw new BeaError("5", "The request requires the parameter ParameterName.", null);
            return ds["Parameters"].AsArray().FirstOrDefault(p => Str(p, "ParameterName").Equals(name, StringComparison.OrdinalIgnoreCase))
                ?? throw new BeaError("5", "The parameter requested is not valid for this dataset.", "ParameterName: " + name);
        }

        private static bool IsYear(JsonNode p) => Str(p, "ParameterName").Equals("Year", StringComparison.OrdinalIgnoreCase);

        // The Year parameter's values are the dataset's years; the others are listed in the file.
        private static List<JsonNode> Values(JsonNode ds, JsonNode p)
        {
            if (!IsYear(p))
                return (p["Values"]?.AsArray() ?? new JsonArray()).ToList();
            int first = ds["Years"][0].GetValue<int>(), last = ds["Years"][1].GetValue<int>();
            return Enumerable.Range(first, last - first + 1)
                .Select(y => (JsonNode)new JsonObject { ["Key"] = y.ToString(), ["Desc"] = y.ToString() }).ToList();
        }

        // The values a request selects for one parameter: its given value, or else its default;
        // ALL (or the parameter's AllValue) selects every value, a comma list selects those named.
        private static List<JsonNode> Chosen(JsonNode ds, JsonNode p, string given)
        {
            string name = Str(p, "ParameterName");
            string v = string.IsNullOrEmpty(given) ? Str(p, "ParameterDefaultValue") : given;
            if (string.IsNullOrEmpty(v))
            {
                if (Str(p, "ParameterIsRequiredFlag") == "1")
                    throw new BeaError("40", "The dataset requested requires parameter " + name + ".", null);
                v = "ALL";
            }
            var all = Values(ds, p);
            string allValue = Str(p, "AllValue");
            if (v.Equals("ALL", StringComparison.OrdinalIgnoreCase) || (!string.IsNullOrEmpty(allValue) && v.Equals(allValue, StringComparison.OrdinalIgnoreCase)))
                return all;
            var keys = v.Split(',').Select(s => s.Trim()).ToArray();
            if (keys.Length > 1 && Str(p, "MultipleAcceptedFlag") != "1")
                throw new BeaError("41", "The parameter " + name + " accepts one value only.", name + ": " + v);
            var chosen = new List<JsonNode>();
            foreach (var k in keys)
                chosen.Add(all.FirstOrDefault(x => Str(x, "Key").Equals(k, StringComparison.OrdinalIgnoreCase))
                    ?? throw new BeaError("45", "Invalid value for parameter " + name + ".", "Value '" + k + "' is not valid for " + name + "."));
            return chosen;
        }

        private static JsonObject GetData(JsonNode ds, Func<string, string> get)
        {
            string dsName = Str(ds, "DatasetName");
            var pars = ds["Parameters"].AsArray().Where(p => !IsYear(p)).ToList();
            var yearPar = ds["Parameters"].AsArray().FirstOrDefault(IsYear);
            if (yearPar == null)
                throw new BeaError("100", "Data is not available through GetData for dataset " + dsName + ".", null);
            var years = Chosen(ds, yearPar, get(Str(yearPar, "ParameterName"))).Select(y => int.Parse(Str(y, "Key"))).ToList();
            var chosen = pars.Select(p => Chosen(ds, p, get(Str(p, "ParameterName")))).ToList();

            var rows = new JsonArray();
            string refused = null;
            foreach (var combo in Product(chosen))
            {
                if (combo.Any(v => v["NoData"] != null)) continue;
                int fi = pars.FindIndex(p => Str(p, "ParameterName").Equals("Frequency", StringComparison.OrdinalIgnoreCase));
                string freq = fi >= 0 ? Str(combo[fi], "Key") : "A";
                var limited = combo.FirstOrDefault(v => Str(v, "Freq") != null && !Str(v, "Freq").Split(',').Contains(freq));
                if (limited != null)
                {
                    refused = "Frequency " + freq + " is not available for " + Str(limited, "Key") + " (" + Str(limited, "Desc") + ").";
                    continue;
                }
                string seriesKey = dsName + "|" + string.Join("|", combo.Select(v => Str(v, "Key")));
                uint h = 2166136261;
                foreach (char c in seriesKey) h = (h ^ c) * 16777619;
                double level = 10 + h % 990;
                int per = freq.StartsWith("Q", StringComparison.OrdinalIgnoreCase) ? 4 : freq.StartsWith("M", StringComparison.OrdinalIgnoreCase) ? 12 : 1;
                foreach (int y in years)
                    for (int s = 1; s <= per; s++)
                    {
                        var row = new JsonObject();
                        for (int i = 0; i < pars.Count; i++) row[Str(pars[i], "ParameterName")] = Str(combo[i], "Key");
                        row["TimePeriod"] = per == 1 ? y.ToString() : per == 4 ? y + "Q" + s : y + "M" + s.ToString("00");
                        row["CL_UNIT"] = Str(ds, "Units");
                        // UNIT_MULT is fixed at 6 on every row in this stub, unlike the BEA
                        // service, which sets it by series.
                        row["UNIT_MULT"] = "6";
                        double value = level * (1 + 0.025 * (y - ds["Years"][0].GetValue<int>())) * (1 + 0.004 * (s - 1)) + (h >> 8) % 10 / 10.0;
                        row["DataValue"] = value.ToString("#,##0.0", CultureInfo.InvariantCulture);
                        row["NoteRef"] = "";
                        rows.Add(row);
                    }
            }
            if (rows.Count == 0 && refused != null)
                throw new BeaError("101", "Error retrieving " + dsName + " data.", refused);
            return new JsonObject { ["Statistic"] = dsName, ["Data"] = rows };
        }

        private static IEnumerable<List<JsonNode>> Product(List<List<JsonNode>> lists)
        {
            IEnumerable<List<JsonNode>> acc = new[] { new List<JsonNode>() };
            foreach (var list in lists)
                acc = acc.SelectMany(prefix => list.Select(v => new List<JsonNode>(prefix) { v }));
            return acc;
        }
    }
}
