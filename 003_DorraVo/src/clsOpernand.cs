/*
 * Numeric operand codes passed to ExecuteSqlKe. clsKaKe handles the insert, update, delete, GetGl,
 * GetGrGl, GetNext and GetPrev values.
 */
using System.Windows.Forms;
using System.Data.SqlTypes;
using BtLib;
using System.Data.SqlClient;

namespace DorraVo
{
    static class clsOpernand
    {
        #region konstanten

        /// <summary>
        /// The codes are sparse numbers, not a sequence, so compare against these names rather than
        /// ranges.
        /// </summary>
        public const int SqlInsert = 2;
        public const int SqlInsertStart = 30;
        public const int SqlInsertEnde = 31;
        public const int SqlUpdate = 3;
        public const int SqlDelete = 4;
        public const int SqlGetGl = 5;
        public const int SqlGetNext = 6;
        public const int SqlGetPrev = 7;
        public const int SqlGetAsc = 8;
        public const int SqlGetGrGl = 9;
        public const int SqlGetDesc = 10;
        public const int SqlGetKlGl = 11;
        public const int SqlGetHigh = 13;
        public const int SqlStatFile = 15;
        public const int SqlGetPos = 22;
        public const int SqlGetDir = 23;

        public const int SqlGetGrGlTest = 40;

        #endregion


    }
}
