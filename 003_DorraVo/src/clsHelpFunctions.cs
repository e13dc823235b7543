using System;
using System.Text;

namespace DorraVo
{
    class clsHelpFunctions
    {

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

        public static string GetDate(DateTime d)
        {
            int year = d.Year - 2000;
            int month = d.Month;
            int day = d.Day;
            return string.Format("{0:d2}",year) + string.Format("{0:d2}",month) + string.Format("{0:d2}",day);
        }


        public static string ConvToString2(params byte[] data)
        {
            return Encoding.GetEncoding(1252).GetString(data);
        }



        public static string[] SplittData(string data)
        {
            return data.Split('|');
        }

        public static string FormatDouble2(double d)
        {
            //Komma 2 Stellen
            return string.Format("{0:F2}", d);
        }

        public static string FormatDecimal2(decimal d)
        {
            return string.Format("{0:F2}", d);
        }

        public static string GetFormatedDouble2(string s)
        {
            double d = Math.Round(double.Parse(s) / 100,2);
            return FormatDouble2(d);
        }

        public static string GetFormatedDouble2OrEmptyString(string s)
        {
            double d = Math.Round(double.Parse(s) / 100, 2);
            if (d == 0)
                return string.Empty;
            return FormatDouble2(d);
        }

        public static string GetFormatedDouble3(string s)
        {

            double d = Math.Round(double.Parse(s) / 1000,3);
            return FormatDouble3(d);
        }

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
