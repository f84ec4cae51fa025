// Stand-in for the host's JSON tokenizer in its interop library EViewsEdx: a streaming reader over
// a file or a byte array that yields one token at a time (no separator tokens).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;

namespace EViewsEdx
{
    public enum JsonTokenType
    {
        JSON_ERROR, JSON_EOF, JSON_OBJECT_BEGIN, JSON_OBJECT_END, JSON_ARRAY_BEGIN, JSON_ARRAY_END,
        JSON_FIELDNAME, JSON_STRING, JSON_NUMBER, JSON_BOOL, JSON_NULL
    }

    public interface IJsonReader
    {
        JsonTokenType ReadToken(ref object val);
        JsonTokenType PeekToken(ref object val);
        void Restart(long location);
    }

    public class JsonReader : IJsonReader
    {
        private byte[] data = new byte[0];
        private long pos;
        // One frame per open container: true for an object. starts holds each container's position.
        private readonly List<bool> frames = new List<bool>();
        private readonly List<long> starts = new List<long>();
        private bool expectKey;
        private long lastClosedStart = -1;
        private bool peeked;
        private JsonTokenType peekType;
        private object peekVal;
        private long peekPos;

        public void AttachToFile(string path, string options)
        {
            AttachToData(File.ReadAllBytes(path), options);
        }

        public void AttachToData(byte[] bytes, string options)
        {
            data = bytes ?? new byte[0];
            int bom = data.Length >= 3 && data[0] == 0xEF && data[1] == 0xBB && data[2] == 0xBF ? 3 : 0;
            Restart(bom);
        }

        public void Detach()
        {
            data = new byte[0];
            Restart(0);
        }

        public long GetPosition()
        {
            if (peeked) return peekPos;
            SkipSpace();
            return pos;
        }

        public void Restart(long location)
        {
            pos = location;
            frames.Clear();
            starts.Clear();
            expectKey = false;
            peeked = false;
            lastClosedStart = -1;
        }

        public JsonTokenType PeekToken(ref object val)
        {
            if (!peeked)
            {
                SkipSpace();
                peekPos = pos;
                peekType = Next(out peekVal);
                peeked = true;
            }
            val = peekVal;
            return peekType;
        }

        public JsonTokenType ReadToken(ref object val)
        {
            JsonTokenType t = PeekToken(ref val);
            if (t != JsonTokenType.JSON_ERROR && t != JsonTokenType.JSON_EOF) peeked = false;
            return t;
        }

        public void SkipValue()
        {
            object v = null;
            int depth = 0;
            while (true)
            {
                JsonTokenType t = ReadToken(ref v);
                if (t == JsonTokenType.JSON_OBJECT_BEGIN || t == JsonTokenType.JSON_ARRAY_BEGIN) depth++;
                else if (t == JsonTokenType.JSON_OBJECT_END || t == JsonTokenType.JSON_ARRAY_END) depth--;
                else if (t == JsonTokenType.JSON_ERROR || t == JsonTokenType.JSON_EOF) return;
                // a field name is followed by its value, which is skipped with it
                else if (t == JsonTokenType.JSON_FIELDNAME) continue;
                if (depth <= 0) return;
            }
        }

        public void RewindValue()
        {
            if (lastClosedStart < 0) return;
            pos = lastClosedStart;
            lastClosedStart = -1;
            peeked = false;
            expectKey = false;
        }

        public bool SkipToField(string name)
        {
            object v = null;
            if (ReadToken(ref v) != JsonTokenType.JSON_OBJECT_BEGIN) return false;
            while (true)
            {
                JsonTokenType t = ReadToken(ref v);
                if (t != JsonTokenType.JSON_FIELDNAME) return false;
                if ((string)v == name) return true;
                SkipValue();
            }
        }

        private void SkipSpace()
        {
            while (pos < data.Length)
            {
                byte b = data[pos];
                if (b == ' ' || b == '\t' || b == '\r' || b == '\n' || b == ',' || b == ':') pos++;
                else break;
            }
        }

        private JsonTokenType Next(out object val)
        {
            val = null;
            if (pos >= data.Length) return frames.Count > 0 ? JsonTokenType.JSON_ERROR : JsonTokenType.JSON_EOF;
            bool inObject = frames.Count > 0 && frames[frames.Count - 1];
            byte b = data[pos];
            if (b == '{' || b == '[')
            {
                if (inObject && expectKey) return JsonTokenType.JSON_ERROR;
                frames.Add(b == '{');
                starts.Add(pos);
                pos++;
                expectKey = b == '{';
                return b == '{' ? JsonTokenType.JSON_OBJECT_BEGIN : JsonTokenType.JSON_ARRAY_BEGIN;
            }
            if (b == '}' || b == ']')
            {
                if (frames.Count == 0 || frames[frames.Count - 1] != (b == '}') || (b == '}' && !expectKey))
                    return JsonTokenType.JSON_ERROR;
                frames.RemoveAt(frames.Count - 1);
                lastClosedStart = starts[starts.Count - 1];
                starts.RemoveAt(starts.Count - 1);
                pos++;
                expectKey = frames.Count > 0 && frames[frames.Count - 1];
                return b == '}' ? JsonTokenType.JSON_OBJECT_END : JsonTokenType.JSON_ARRAY_END;
            }
            JsonTokenType type = Scalar(b, out val);
            if (type == JsonTokenType.JSON_ERROR) return type;
            if (inObject)
            {
                if (expectKey)
                {
                    if (type != JsonTokenType.JSON_STRING) return JsonTokenType.JSON_ERROR;
                    type = JsonTokenType.JSON_FIELDNAME;
                }
                expectKey = !expectKey;
            }
            return type;
        }

        private JsonTokenType Scalar(byte b, out object val)
        {
            val = null;
            if (b == '"') return ReadString(out val);
            if (Literal("true")) { val = true; return JsonTokenType.JSON_BOOL; }
            if (Literal("false")) { val = false; return JsonTokenType.JSON_BOOL; }
            if (Literal("null")) return JsonTokenType.JSON_NULL;
            long start = pos;
            while (pos < data.Length && "+-.eE0123456789".IndexOf((char)data[pos]) >= 0) pos++;
            string text = Encoding.ASCII.GetString(data, (int)start, (int)(pos - start));
            long whole;
            double number;
            if (long.TryParse(text, NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, out whole)) val = whole;
            else if (double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, out number)) val = number;
            else { pos = start; return JsonTokenType.JSON_ERROR; }
            return JsonTokenType.JSON_NUMBER;
        }

        private bool Literal(string word)
        {
            if (pos + word.Length > data.Length) return false;
            for (int i = 0; i < word.Length; i++)
                if (data[pos + i] != word[i]) return false;
            pos += word.Length;
            return true;
        }

        private JsonTokenType ReadString(out object val)
        {
            val = null;
            long end = pos + 1;
            while (end < data.Length && data[end] != '"') end += data[end] == '\\' ? 2 : 1;
            if (end >= data.Length) return JsonTokenType.JSON_ERROR;
            string raw = Encoding.UTF8.GetString(data, (int)pos + 1, (int)(end - pos - 1));
            pos = end + 1;
            if (raw.IndexOf('\\') < 0) { val = raw; return JsonTokenType.JSON_STRING; }
            var sb = new StringBuilder(raw.Length);
            for (int i = 0; i < raw.Length; i++)
            {
                char c = raw[i];
                if (c != '\\' || i + 1 >= raw.Length) { sb.Append(c); continue; }
                c = raw[++i];
                switch (c)
                {
                    case 'b': sb.Append('\b'); break;
                    case 'f': sb.Append('\f'); break;
                    case 'n': sb.Append('\n'); break;
                    case 'r': sb.Append('\r'); break;
                    case 't': sb.Append('\t'); break;
                    case 'u':
                        if (i + 4 >= raw.Length) return JsonTokenType.JSON_ERROR;
                        sb.Append((char)int.Parse(raw.Substring(i + 1, 4), NumberStyles.HexNumber));
                        i += 4;
                        break;
                    default: sb.Append(c); break;
                }
            }
            val = sb.ToString();
            return JsonTokenType.JSON_STRING;
        }
    }
}
