/*
 * Provides string blankness checks and flattens key/value attribute collections into a two-column
 * object array.
 */
using System.Collections.Generic;

namespace GARRALIN.DataInsight.Database.Edx.Contracts
{
    // ReSharper disable once InconsistentNaming
    public static class Extensions 
    {
        /// <summary>
        /// Row i gets the i-th pair in enumeration order, with the key in column 0 and the value in
        /// column 1; an empty collection gives a 0x2 array.
        /// </summary>
        public static object[,] ToBiArray(this ICollection<KeyValuePair<string, object>> attributes)
        {
            var biArray = new object[attributes.Count, 2];
            int cnt = 0;
            foreach (var attribute in attributes)
            { 
                biArray[cnt, 0] = attribute.Key;
                biArray[cnt, 1] = attribute.Value;
                cnt++;
            }
            return biArray;
        }

        public static bool IsBlank(this string s)
        {
            return string.IsNullOrWhiteSpace(s);
        }

        public static bool IsNotBlank(this string s)
        {
            return !s.IsBlank();
        }
    }
}
