/*
 * Static helpers for the rest of the program: they read dates and implied-decimal numbers out of
 * fixed-width digit strings, format numbers, split '|' separated records, and turn a textual WHERE
 * clause into one with "?" markers plus a value list. SqlWhereParameters and AddSqlWhereParameters
 * work as a pair through the shared list: the first fills it in marker order, and the second adds
 * those values to a command and empties it.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;
using Pervasive.Data.SqlClient;

namespace DorraVo
{
    class clsHelpFunctions
    {

        /// <summary>
        /// Reads the day from characters 0-1, the month from 2-3 and the year as 2000 plus
        /// characters 4-5. Any failure (short or null string, non-digits, impossible day or month)
        /// returns DateTime.Now instead of throwing, so a caller cannot tell a bad input from
        /// today.
        /// </summary>
        public static DateTime GetDateFromStringTTMMYY(string data)
        {
            try
            {
                int day = int.Parse(data.Substring(0, 2));
                int month = int.Parse(data.Substring(2, 2));
                int year = int.Parse(data.Substring(4, 2)) + 2000;
                return new DateTime(year, month, day);
            }
            catch
            {
                return DateTime.Now;
            }
        }

        /// <summary>
        /// Same as GetDateFromStringTTMMYY but in year-month-day order, with the same DateTime.Now
        /// fallback.
        /// </summary>
        public static DateTime GetDateFromString(string data)
        {
            try
            {
                int year = int.Parse(data.Substring(0, 2)) + 2000;
                int month = int.Parse(data.Substring(2, 2));
                int day = int.Parse(data.Substring(4, 2));
                return new DateTime(year, month, day);
            }
            catch
            {
                return DateTime.Now;
            }
        }

        /// <summary>
        /// Treats the whole string as an integer with three implied decimals, e.g. "12345" gives
        /// 12.345. Empty, non-integer or out-of-int-range text gives 0.
        /// </summary>
        public static decimal GetDoubleFromString3Komma(string wert)
        {
            int result = 0;
            if (int.TryParse(wert, out result) == false)
            {
                result = 0;
                return result;
            }

            return Math.Round((decimal)result / 1000, 3);
        }

        /// <summary>
        /// Two implied decimals: "1999" gives 19.99, and unparsable text gives 0.
        /// </summary>
        public static decimal GetDoubleFromString2Komma(string wert)
        {
            int result = 0;
            if (int.TryParse(wert, out result) == false)
            {
                result = 0;
                return result;
            }
            return Math.Round((decimal)result / 100, 2);
        }
    
        /// <summary>
        /// Parses like GetDateFromString but returns the short date text of the current culture, or
        /// an empty string on any failure.
        /// </summary>
        public static string GetDateFromStringConvertToString(string data)
        {
            try
            {
                int year = int.Parse(data.Substring(0, 2)) + 2000;
                int month = int.Parse(data.Substring(2, 2));
                int day = int.Parse(data.Substring(4, 2));
                DateTime d = new DateTime(year, month, day);
                return d.ToShortDateString();
            }
            catch
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// Produces the same year-month-day digit layout that GetDateFromString reads. A year
        /// before 2000 makes the year part negative, e.g. 1999 gives "-01".
        /// </summary>
        public static string GetDate(DateTime d)
        {
            int year = d.Year - 2000;
            int month = d.Month;
            int day = d.Day;
            return string.Format("{0:d2}",year) + string.Format("{0:d2}",month) + string.Format("{0:d2}",day);
        }


        /// <summary>
        /// Decodes the bytes with Windows code page 1252.
        /// </summary>
        public static string ConvToString2(params byte[] data)
        {
            return Encoding.GetEncoding(1252).GetString(data);
        }



        /// <summary>
        /// No trimming is done, and an empty string yields one empty element.
        /// </summary>
        public static string[] SplittData(string data)
        {
            return data.Split('|');
        }

        // A WHERE of terms "column op literal" joined by AND: the column a plain name, op one of
        // =, <>, <, <=, >, >=, LIKE, the literal a quoted string or a number.
        static readonly Regex SqlWhere = new Regex(@"^\s*WHERE(?:\s+(?<c>[A-Za-z_][A-Za-z0-9_]*)\s*(?<o><>|<=|>=|=|<|>|LIKE\b)\s*"
            + @"(?<v>'.*?'|[-+]?[0-9]+(?:\.[0-9]+)?)(?:\s+AND(?=\s)|\s*$))+$", RegexOptions.IgnoreCase | RegexOptions.Singleline);

        /// <summary>The same WHERE with "column op ?" for each term; the literals go into werte in their
        /// order (a string without its quotes, '' read as one quote; a number as long or decimal) for
        /// AddSqlWhereParameters. A WHERE of another form throws, so that none of it runs.</summary>
        public static string SqlWhereParameters(string where, List<object> werte)
        {
            // Cleared before matching, so a rejected WHERE leaves the list empty.
            werte.Clear();
            Match m = SqlWhere.Match(where);
            if (!m.Success) throw new ArgumentException("Bedingung ungültig: " + where);
            List<object> neu = new List<object>();
            StringBuilder sb = new StringBuilder(" WHERE ");
            // Each repetition of the term group adds one capture to c, o and v together, so index
            // i pairs them; "WHERE a = 'x''y' AND b >= -5" yields " WHERE a = ? AND b >= ?" with
            // values "x'y" and -5 (long).
            for (int i = 0; i < m.Groups["c"].Captures.Count; i++)
            {
                string v = m.Groups["v"].Captures[i].Value;
                long l;
                // A digit string without a point becomes a long. A number with a point, or one too
                // large for long, is parsed as decimal.
                if (v.StartsWith("'")) neu.Add(v.Substring(1, v.Length - 2).Replace("''", "'"));
                else if (long.TryParse(v, NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, out l)) neu.Add(l);
                else neu.Add(decimal.Parse(v, NumberStyles.AllowLeadingSign | NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture));
                sb.Append((i > 0 ? " AND " : "") + m.Groups["c"].Captures[i].Value + " " + m.Groups["o"].Captures[i].Value + " ?");
            }
            // Values are added only after every term was converted, so the list is never left half
            // filled.
            werte.AddRange(neu);
            return sb.ToString();
        }

        /// <summary>Adds the literals of SqlWhereParameters to the command, untyped as the literals were, and empties werte.</summary>
        public static void AddSqlWhereParameters(PsqlCommand cmd, List<object> werte)
        {
            // Every value gets the same parameter name; they are added in list order, which
            // matches the order of the "?" markers.
            foreach (object w in werte)
                cmd.Parameters.Add(new PsqlParameter(":bedingung", w));
            // Emptied so the same values are not attached again to a later command.
            werte.Clear();
        }

        /// <summary>
        /// Uses the current culture, so the decimal separator can be a comma or a point.
        /// </summary>
        public static string FormatDouble2(double d)
        {
            //Komma 2 Stellen
            return string.Format("{0:F2}", d);
        }

        public static string FormatDecimal2(decimal d)
        {
            return string.Format("{0:F2}", d);
        }

        /// <summary>
        /// double.Parse uses the current culture and throws on empty or non-numeric text; "1999"
        /// gives "19.99".
        /// </summary>
        public static string GetFormatedDouble2(string s)
        {
            double d = Math.Round(double.Parse(s) / 100,2);
            return FormatDouble2(d);
        }

        /// <summary>
        /// Anything that rounds to zero, such as "0" or "0.4", gives an empty string.
        /// </summary>
        public static string GetFormatedDouble2OrEmptyString(string s)
        {
            double d = Math.Round(double.Parse(s) / 100, 2);
            if (d == 0)
                return string.Empty;
            return FormatDouble2(d);
        }

        public static string GetFormatedDouble3(string s)
        {

            // Three implied decimals: "12345" gives "12.345".
            double d = Math.Round(double.Parse(s) / 1000,3);
            return FormatDouble3(d);
        }

        /// <summary>
        /// Zero counts as positive and gives "+".
        /// </summary>
        public static string GetVorzFromDouble(string s)
        {
            double d = double.Parse(s);
            if (d >= 0)
                return "+";
            return "-";
        }


        public static string FormatDouble3(double d)
        {
            return string.Format("{0:F3}", d);
        }
    }
}
