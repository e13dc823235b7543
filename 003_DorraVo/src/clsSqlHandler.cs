/*
 * Opens the Pervasive PSQL databases named in PARAM.INI (a main one and, if configured, a separate
 * supplier one) and an SQL Server database, creating missing databases and tables on the way. It
 * then routes each record operation of the till to a per-table handler object together with the
 * matching connection. The parameterless constructor reads the settings, opens the connections,
 * creates a missing database through the server and registers its ODBC DSN, and adds missing
 * tables through GetAndCreateDatabaseSchema. The four-argument constructor runs it first, then
 * builds the handlers and the SQL Server connection; ExecuteSqlCommand chooses a handler by record
 * type and passes it _con, _pCon or _pConLi. Most failures are reported only through _errorNumber
 * and the log file CreatePsql.log, and a later failure overwrites the code of an earlier one.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;
using Microsoft.Win32;
using Pervasive.Data.SqlClient;
using DorraVo;
using BtLib;


namespace DorraVo
{
    public class clsSqlHandler
    {
        /// <summary>
        /// Reads and writes _errorNumber, the same value GetErrorCode returns. A successful step
        /// does not reset it to 0; only ExecuteSqlCommand replaces it on success, with the
        /// handler's own code.
        /// </summary>
        public int ErrorNumber
        {
            get
            {
                return _errorNumber;
            }
            set
            {
                _errorNumber = value;
            }
        }
        int databasemode = 1;
        /// <summary>
        /// True when the supplier database name equals the main one, which includes the case where
        /// PARAM.INI names no supplier database. In that case _pConLi is the same object as _pCon,
        /// and no second database is opened or created.
        /// </summary>
        bool _notOpenLi = false;
        bool openAr = false;
        string sDatabase;
        string sDatabaseLi;
        string sDataPath;
        string sDataPathLi;
        string sUser;
        string sServer;
        /// <summary>
        /// Set only when PARAM.INI names a separate supplier database, and then to the same server
        /// as sServer; otherwise it stays null.
        /// </summary>
        string sServerLi;
        string sPwd;
        /// <summary>
        /// Handler chosen by the latest ExecuteSqlCommand. It stays set between calls, so a record
        /// type outside the switch reuses the handler of the previous call.
        /// </summary>
        ifSqlHandler _handler = null;

        /// <summary>
        /// Connection to the main Pervasive database; _pConLi is the supplier database, or this
        /// same object when _notOpenLi is set.
        /// </summary>
        PsqlConnection _pCon;
        PsqlConnection _pConLi;
        /// <summary>
        /// SQL Server connection used only by _kake; it stays null unless the four-argument
        /// constructor is used.
        /// </summary>
        SqlConnection _con;

        /// <summary>
        /// _kake works over _con; the six Pervasive handlers below work over _pCon or _pConLi. All
        /// of them are built only by the four-argument constructor, so after the parameterless one
        /// every handler is null.
        /// </summary>
        clsKaKe _kake = null;
        clsKaKePVSW _kakePVSW = null;
        clsKaGaPVSW _kaga = null;
        clsKaLockPVSW _kalock = null;
        clsKaKeTiPVSW _kaketi = null;
        clsKaLiPVSW _kali = null;
        clsKaLockLIPVSW _kalockLi = null;

        string _errorMessage = string.Empty;
        bool   _showError    = false;
        /// <summary>
        /// 0 means no failure; -1 general error, -2 opening a Pervasive database failed, -11 to -15
        /// creating a table failed, -99 creating the main database failed, 1 and 2 SQL Server
        /// errors; any other value is copied from a handler by ExecuteSqlCommand.
        /// </summary>
        int    _errorNumber  = 0;
        int _mode = 0;

        /// <summary>
        /// Konstructor for clsSqlHandler
        /// </summary> 
        public clsSqlHandler()
        {
            // Never throws for database errors: every failure ends in a log entry and a code in
            // _errorNumber, so callers must check ErrorNumber after construction.
            _showError = false;
            _errorMessage = string.Empty;
            string datenbank = @"PARAM.INI";
            // PARAM.INI is a relative path, so it is resolved against the process's current
            // directory.
            clsReadIni objRead = new clsReadIni(datenbank);
            sDatabase = objRead.SqlDatenbank;
            sDataPath = objRead.SqlDataPath;
            sServer = objRead.SqlServer;

            // Only a non-empty supplier database name gives the supplier database its own data
            // path and server; otherwise it falls back to the main database.
            if (!string.IsNullOrEmpty(objRead.SqlDatenbankLi))
            {
                sDatabaseLi = objRead.SqlDatenbankLi;
                sDataPathLi = objRead.SqlDataPathLi;
                sServerLi = objRead.SqlServer;
            }
            else
            {
                sDatabaseLi = sDatabase;
                sDataPathLi = sDataPath;
            }
            // Also true when PARAM.INI gives the supplier database the same name as the main one,
            // so both are treated as one database.
            if (sDatabase == sDatabaseLi)
            {
                _notOpenLi = true;
            }

            // Connection of the Database with PVSW   

            try
            {
                // The connection string names an ODBC DSN (registered by CreateDatabase) and the
                // server, not a file path.
                _pCon = new PsqlConnection(setConnectionStringPVSW());
                if (_pCon.State == ConnectionState.Closed) _pCon.Open();

                #region Bei neu erstellter Datenbank 
                // false asks for the full set of tables, supplier tables included, in the main
                // database.
                GetAndCreateDatabaseSchema(_pCon, false);
                #endregion

                if (_notOpenLi)
                {
                    // Sharing one object means closing either field closes both.
                    _pConLi = _pCon;
                }
                else
                {
                    try
                    {
                        _pConLi = new PsqlConnection(setConnectionStringPVSWLi());
                        if (_pConLi.State == ConnectionState.Closed) _pConLi.Open();

                        #region Bei neu erstellter Datenbank             
                        // true limits the check to the three supplier tables.
                        GetAndCreateDatabaseSchema(_pConLi, true);
                        #endregion
                    }
                    catch (PsqlException psqlSubError)
                    {
                        // Runs only when the main database opened, so a failure of the supplier
                        // database sets -2 without touching _pCon.
                        _errorMessage = ("clsSqlPervasiveHandler Konstruktor Fehler SqlException: "
                      + psqlSubError.Message + " Nummer: " + psqlSubError.Number.ToString());
                       
                        _showError = true;
                        // For these two error numbers the supplier database is created; its tables
                        // are not added in this run, because the schema check is not repeated
                        // after creation.
                        if (psqlSubError.Number == -3398 || psqlSubError.Number == -1206)
                        {                            
                            // CreateDatabaseLi has no handler of its own, so anything it throws
                            // leaves this catch block and is handled by the outer catches below. A
                            // PsqlException with one of the same two numbers would then also start
                            // CreateDatabase.
                            CreateDatabaseLi();
                        }                            
                        _errorMessage = ("clsSqlPervasiveHandler Konstruktor Fehler SqlException: "
                       + psqlSubError.Message + " Nummer: " + psqlSubError.Number.ToString());
                        WriteLogFilePsql(_errorMessage);
                        _showError = true;
                        _errorNumber = -2;
                    }
                }
            }
            catch (PsqlException sqlError)
            {
                _errorMessage = ("clsSqlPervasiveHandler Konstruktor Fehler SqlException: "
                  + sqlError.Message + " Nummer: " + sqlError.Number.ToString());
                  
                _showError = true;
                // Same two error numbers as above, here for the main database. The supplier
                // database is not attempted at all in this case.
                if (sqlError.Number == -3398 || sqlError.Number == -1206)
                {
                    // _pCon is not opened again after creation, and no tables are added in this
                    // run; they follow only when a later construction opens the database.
                    CreateDatabase();
                }    
                _errorMessage = ("clsSqlPervasiveHandler Konstruktor Fehler SqlException: "
               + sqlError.Message + " Nummer: " + sqlError.Number.ToString());
                 WriteLogFilePsql(_errorMessage);
                 _showError = true;
                 // -2 is set even when CreateDatabase succeeded, since this catch still records
                 // the original open failure.
                 _errorNumber = -2;
            }
            catch (Exception error)
            {
                // Catches failures other than PsqlException, for example a missing or unreadable
                // setting; these set -1 instead of -2.
                _errorMessage = ("clsSqlPervasiveHandler Konstruktor Fehler Exception: "
               + error.Message);
                WriteLogFilePsql(_errorMessage);
                _showError = true;
                _errorNumber = -1;
            }
        }
        /// <summary>
        /// Konstructor for the till's front (InterfaceIfSqlImplementation.OpenDatabase): the
        /// Pervasive databases of PARAM.INI as above with their table handlers, and the SQL Server
        /// database named by the till for the KE bookings. ErrorNumber is 1 after a SqlException
        /// and 2 after any other error of SQL Server.
        /// </summary>
        public clsSqlHandler(string database, string server, string user, string pw) : this()
        {
            sUser = user;
            sPwd = pw;
            // The handlers are built even when this() failed, so ExecuteSqlCommand still finds
            // them; their calls then fail on a closed connection. The two supplier handlers get
            // the supplier data path.
            _kakePVSW = new clsKaKePVSW(sDataPath);
            _kaga = new clsKaGaPVSW(sDataPath);
            _kalock = new clsKaLockPVSW(sDataPath);
            _kaketi = new clsKaKeTiPVSW(sDataPath);
            _kali = new clsKaLiPVSW(sDataPathLi);
            _kalockLi = new clsKaLockLIPVSW(sDataPathLi);
            try
            {
                // The database and server come from the caller, not from PARAM.INI.
                _con = new SqlConnection(setConnectionString(database, server));
                if (_con.State == ConnectionState.Closed) _con.Open();
                // Created only after the open succeeds, so _kake stays null when SQL Server cannot
                // be reached.
                _kake = new clsKaKe();
            }
            catch (SqlException)
            {
                // Overwrites any Pervasive error code left by this(), so a code of 1 or 2 can hide
                // an earlier -2.
                _errorNumber = 1;
            }
            catch (Exception)
            {
                _errorNumber = 2;
            }
        }

        /// <summary>
        /// The SQL Server connection; with Integrated Security=SSPI the Windows login signs on and
        /// user id and password are not used.
        /// </summary>
        private string setConnectionString(string database, string server)
        {
            // Example: database "db1" and server "srv1" give "...Initial Catalog=db1;Packet
            // Size=4096;Data Source=srv1; user id=...; password=...". Connect Timeout is in
            // seconds, so opening can block for up to 600 seconds.
            return "Connect Timeout=600;Integrated Security=SSPI;Persist Security Info=False;"
                + "Initial Catalog=" + database
                + ";Packet Size=4096;Data Source=" + server
                + "; user id=" + sUser
                + "; password=" + sPwd;
        }

        /// <summary>
        /// Runs one operation of the till on the table of the record type (art): KE the KE bookings
        /// on SQL Server, KEPVSW the KE bookings, GA the guests, LOCK the locks and KETI the
        /// chain-till tables on Pervasive, LI the suppliers and LOCKLI the locks in the supplier
        /// database. Any other art keeps the handler of the previous call. Afterwards ErrorNumber
        /// (GetErrorCode) holds the handler's error code.
        /// </summary>
        public string ExecuteSqlCommand(int operand, int key, string art, string daten, string bedingung)
        {
            // An empty string is returned when the operation throws.
            string ret_val = string.Empty;
            try
            {
                // Example: "LOCKLI" selects _kalockLi, which gets _pConLi; "KE" selects _kake,
                // which gets _con; "GA" selects _kaga, which gets _pCon.
                switch (art)
                {
                    case "KE": _handler = _kake; break;
                    case "KEPVSW": _handler = _kakePVSW; break;
                    case "GA": _handler = _kaga; break;
                    case "LOCK": _handler = _kalock; break;
                    case "KETI": _handler = _kaketi; break;
                    case "LI": _handler = _kali; break;
                    case "LOCKLI": _handler = _kalockLi; break;
                }
                // When _kake is null and the selected handler is also null, the two compare equal
                // and the call throws. The catch below then sets -1, as it does for any null
                // handler.
                if (_handler == _kake)
                    ret_val = _handler.ExecuteSqlKe(_con, operand, key, daten, bedingung);
                else
                    ret_val = _handler.ExecuteSqlKe(_handler == _kali || _handler == _kalockLi ? _pConLi : _pCon, operand, key, daten, bedingung);
                // A successful call replaces whatever code construction or earlier calls left
                // behind.
                _errorNumber = _handler.GetErrorCode();
            }
            catch (Exception ex)
            {
                _errorNumber = -1;
                WriteLogFilePsql("ExecuteSqlCommand " + art + ": " + ex.Message);
            }
            return ret_val;
        }

        /// <summary>
        /// Setting of the ConnectionString
        /// </summary>
        /// <returns></returns>
        private string setConnectionStringPVSW()
        {
            // Example: sDatabase "DB1" and sServer "SRV1" give "ServerDSN=DB1;ServerName=SRV1".
            return @"ServerDSN=" + sDatabase 
                + ";ServerName=" + sServer;
        }
        /// <summary>
        /// Setting of the ConnectionString
        /// </summary>
        /// <returns></returns>
        private string setConnectionStringPVSWLi()
        {
            // sServerLi is null when no separate supplier database is configured, but the
            // constructor only calls this when one is.
            return @"ServerDSN=" + sDatabaseLi
                + ";ServerName=" + sServerLi;
        }

        /// <summary>
        /// Schemaview of the Database
        /// </summary>
        /// <param name="pCon"></param>
        public void GetAndCreateDatabaseSchema(PsqlConnection pCon, bool nurLieferanten)
        {
            // Each flag becomes true when a table of that name is found; any table still false
            // afterwards is created.
            bool openAr = false;
            bool openFilter = false;
            bool openOptionen = false;
            bool openLock = false;
            bool openGa = false;
            bool openGaMotive = false;
            bool openGaTitel = false;
            bool openGaAnreden = false;
            bool openGaStaaten = false;
            bool openKeTi = false;

            DataTable schemaTable = null;

            try
            {
                if (pCon.State == ConnectionState.Closed) pCon.Open();
                    // GetSchema("Tables") returns one row per table of the connected database,
                    // with its name in the Table_Name column.
                    schemaTable = pCon.GetSchema("Tables");

                    foreach (DataRow row in schemaTable.Rows)
                    {
                        string tableName = row["Table_Name"].ToString();

                        // The comparison is done in lower case, so a table listed as "KaLiSql"
                        // still counts as present. Only exact names match, so a prefix such as
                        // kagasql does not mark kagasqlmotive.
                        if (tableName.ToLower() == "kalisql")
                        {
                            openAr = true;
                        }
                        if (tableName.ToLower() == "kalisqlfilter")
                        {
                            openFilter = true;
                        }
                        if (tableName.ToLower() == "kalisqloptionen")
                        {
                            openOptionen = true;
                        }
                        if (tableName.ToLower() == "kalocksql")
                        {
                            openLock = true;
                        }
                        if (tableName.ToLower() == "kagasql")
                        {
                            openGa = true;
                        }
                        if (tableName.ToLower() == "kaketisql")
                        {
                            openKeTi = true;
                        }
                        if (tableName.ToLower() == "kagasqlmotive")
                        {
                            openGaMotive = true;
                        }
                        if (tableName.ToLower() == "kagasqltitel")
                        {
                            openGaTitel = true;
                        }
                        if (tableName.ToLower() == "kagasqlanreden")
                        {
                            openGaAnreden = true;
                        }
                        if (tableName.ToLower() == "kagasqlstaaten")
                        {
                            openGaStaaten = true;
                        }
                    }
                    // The supplier tables are checked on every connection passed in, so the main
                    // database also receives its own supplier tables.
                    if (!openAr)
                    {
                        CreateDataTableLi(pCon);
                    }
                    if (!openFilter)
                    {
                        CreateDataTableLiFilter(pCon);
                    }
                    if (!openOptionen)
                    {
                        CreateDataTableLiOptionen(pCon);
                    }

                    // For the supplier database the check stops here, so lock, chain-till and
                    // guest tables are never created there.
                    if (nurLieferanten) return;
                  
                        // Example: when the schema lists only kalisql and kalocksql, the filter,
                        // options, chain-till and all guest tables are created.
                        if (!openLock)
                        {
                            CreateDataTableLock(pCon);
                        }

                        if (!openKeTi)
                        {
                            CreateDataTableKeTi(pCon);
                        }
                        if (!openGa)
                        {
                            CreateDataTableGa(pCon);
                        }
                        if (!openGaMotive)
                        {
                            CreateDataTableGaMotive(pCon);
                        }
                        if (!openGaTitel)
                        {
                            CreateDataTableGaTitel(pCon);
                        }
                        if (!openGaAnreden)
                        {
                            CreateDataTableGaAnreden(pCon);
                        }
                        if (!openGaStaaten)
                        {
                            CreateDataTableGaStaaten(pCon);
                        }
                    }
                catch (Exception ex)
                {
                    // Only errors from opening or reading the schema reach here. Each create
                    // method catches its own errors, so one failing table does not stop the
                    // others.
                    _errorNumber = -1;
                    WriteLogFilePsql(ex.Message);
                }
            
        }

        /// <summary>
        /// used Fields in table 'kali'
        /// </summary>
        /// <param name="pCon"></param>
        private void GetTableSchemaKali(PsqlConnection pCon)
        {
            // Reads the column metadata of kali through a schema-only reader; every error is
            // ignored.
            DataTable schemaColumnTable = null;
            try
            {
                PsqlDataReader sqlDataReader = null;
                PsqlCommand quelleCmd = null;
                if (pCon.State == ConnectionState.Closed) pCon.Open();
                sqlDataReader = null;
                quelleCmd = new PsqlCommand("Select * from kali", pCon);
                // SchemaOnly returns the column description without reading any rows.
                sqlDataReader = quelleCmd.ExecuteReader(CommandBehavior.SchemaOnly);
                schemaColumnTable = sqlDataReader.GetSchemaTable();
                foreach (DataRow row in schemaColumnTable.Rows)
                {
                    string columnName = row["ColumnName"].ToString();
                    string dataType = row["DataType"].ToString();
                }
                // The reader is closed only on the success path.
                sqlDataReader.Close();
            }
            catch (Exception)
            {
                
            }
        }


        /// <summary>
        /// Table Lieferanten
        /// </summary>
        /// <param name="pNew"></param>
        private void CreateDataTableLi(PsqlConnection pNew)
        {
            try
            {
                // The file test checks the supplier data path as this process sees it, also when
                // pNew is the main database.
                string path = sDataPathLi + @"\" + @"kalisql.mkd";
                string sSql = string.Empty;
                // With an existing .mkd file, IN DICTIONARY USING only adds the table definition
                // to the dictionary over that file and keeps its data; without it, CREATE TABLE
                // creates a new empty file.
                if (File.Exists(path))
                {
                    sSql =
    @"CREATE TABLE kalisql IN DICTIONARY USING 'kalisql.mkd' (lisqlnr DECIMAL(3,0) NOT NULL, lisqlname char(25), lisqlname2 char(25), lisqlstr char(25), lisqlort char(25), lisqltel char(25), lisqlbem char(240), lisqlziel DECIMAL(3,0), lisqlkunr char(15), lisqlfax char(25), lisqlemail char(30), lisqlminbest DECIMAL(9,2), lisqldrnetto DECIMAL(1,0), lisqlimportpfeiffer DECIMAL(1,0), lisqlfiller char(38))";
                }
                else
                {
                    sSql = 
    @"CREATE TABLE kalisql (lisqlnr DECIMAL(3,0) NOT NULL, lisqlname char(25), lisqlname2 char(25), lisqlstr char(25), lisqlort char(25), lisqltel char(25), lisqlbem char(240), lisqlziel DECIMAL(3,0), lisqlkunr char(15), lisqlfax char(25), lisqlemail char(30), lisqlminbest DECIMAL(9,2), lisqldrnetto DECIMAL(1,0), lisqlimportpfeiffer DECIMAL(1,0), lisqlfiller char(38))";
                }
                PsqlCommand cmd = new PsqlCommand(sSql, pNew);
                cmd.ExecuteNonQuery();
                // NOT MODIFIABLE forbids changing lisqlnr once a row exists, and UNIQUE rejects a
                // second supplier with the same number. The index step is skipped when the table
                // creation threw.
                sSql = "CREATE UNIQUE NOT MODIFIABLE INDEX key0 ON kalisql (lisqlnr)";
                cmd = new PsqlCommand(sSql, pNew);
                cmd.ExecuteNonQuery();
            }
            catch (PsqlException ex)
            {
                // -11 marks the supplier table; the log entry holds the server's message.
                _errorNumber = -11;
                WriteLogFilePsql(ex.Message);            
            }
            catch (Exception ex)
            {
                _errorNumber = -11;
                WriteLogFilePsql(ex.Message);
            }
        }


        /// <summary>
        /// Table Lieferanten-Filter
        /// </summary>
        /// <param name="pNew"></param>
        private void CreateDataTableLiFilter(PsqlConnection pNew)
        {
            try
            {
                string path = sDataPathLi + @"\" + @"kalisql.mkd";
                string sSql = string.Empty;
                PsqlCommand cmd = new PsqlCommand(sSql, pNew);

                #region kalisqlfilter
                //create Filter table for LI
                path = sDataPathLi + @"\" + @"kalisqlfilter.mkd";
                // Checked in the supplier data path, also when called for the main database.
                if (System.IO.File.Exists(path))
                {
                    // Both branches define the same columns and key; they differ only in
                    // registering an existing file or creating a new one.
                    sSql =
        @"CREATE TABLE kalisqlfilter IN DICTIONARY USING 'kalisqlfilter.mkd' ("
      + @" FilterID INTEGER NOT NULL , FilterName VARCHAR(25) NOT NULL  CASE "
      + @",coloperator0 VARCHAR(500) CASE ,colhidden2 BIT NOT NULL "
      + @",coloperator3 VARCHAR(500) CASE ,colvalue3 VARCHAR(500) CASE ,colhidden3 BIT NOT NULL "
      + @",coloperator4 VARCHAR(500) CASE ,colvalue4 VARCHAR(500) CASE ,colhidden4 BIT NOT NULL "
      + @",coloperator5 VARCHAR(500) CASE ,colvalue5 VARCHAR(500) CASE ,colhidden5 BIT NOT NULL "
      + @",coloperator6 VARCHAR(500) CASE ,colvalue6 VARCHAR(500) CASE ,colhidden6 BIT NOT NULL "
      + @",coloperator7 VARCHAR(500) CASE ,colvalue7 VARCHAR(500) CASE ,colhidden7 BIT NOT NULL "
      + @",coloperator8 VARCHAR(500) CASE ,colvalue8 VARCHAR(500) CASE ,colhidden8 BIT NOT NULL "
      + @",coloperator9 VARCHAR(500) CASE ,colvalue9 VARCHAR(500) CASE ,colhidden9 BIT NOT NULL "
      + @",coloperator10 VARCHAR(500) CASE ,colvalue10 VARCHAR(500) CASE ,colhidden10 BIT NOT NULL "
      + @",coloperator11 VARCHAR(500) CASE ,colvalue11 VARCHAR(500) CASE ,colhidden11 BIT NOT NULL "
      + @",coloperator12 VARCHAR(500) CASE ,colvalue12 VARCHAR(500) CASE ,colhidden12 BIT NOT NULL "
                     + @",PRIMARY KEY (FilterID))";
                    cmd = new PsqlCommand(sSql, pNew);
                    cmd.ExecuteNonQuery();
                    // Adds a unique index key0 on FilterID in addition to the primary key.
                    sSql = @"CREATE UNIQUE INDEX key0 ON kalisqlfilter(FilterID)";
                    cmd = new PsqlCommand(sSql, pNew);
                    cmd.ExecuteNonQuery();
                }
                else
                {
                    sSql =
 @"CREATE TABLE kalisqlfilter("
+ @" FilterID INTEGER NOT NULL , FilterName VARCHAR(25) NOT NULL  CASE "
+ @",coloperator0 VARCHAR(500) CASE ,colhidden2 BIT NOT NULL "
+ @",coloperator3 VARCHAR(500) CASE ,colvalue3 VARCHAR(500) CASE ,colhidden3 BIT NOT NULL "
+ @",coloperator4 VARCHAR(500) CASE ,colvalue4 VARCHAR(500) CASE ,colhidden4 BIT NOT NULL "
+ @",coloperator5 VARCHAR(500) CASE ,colvalue5 VARCHAR(500) CASE ,colhidden5 BIT NOT NULL "
+ @",coloperator6 VARCHAR(500) CASE ,colvalue6 VARCHAR(500) CASE ,colhidden6 BIT NOT NULL "
+ @",coloperator7 VARCHAR(500) CASE ,colvalue7 VARCHAR(500) CASE ,colhidden7 BIT NOT NULL "
+ @",coloperator8 VARCHAR(500) CASE ,colvalue8 VARCHAR(500) CASE ,colhidden8 BIT NOT NULL "
+ @",coloperator9 VARCHAR(500) CASE ,colvalue9 VARCHAR(500) CASE ,colhidden9 BIT NOT NULL "
+ @",coloperator10 VARCHAR(500) CASE ,colvalue10 VARCHAR(500) CASE ,colhidden10 BIT NOT NULL "
+ @",coloperator11 VARCHAR(500) CASE ,colvalue11 VARCHAR(500) CASE ,colhidden11 BIT NOT NULL "
+ @",coloperator12 VARCHAR(500) CASE ,colvalue12 VARCHAR(500) CASE ,colhidden12 BIT NOT NULL "
+ @",PRIMARY KEY (FilterID))";
                    cmd = new PsqlCommand(sSql, pNew);
                    cmd.ExecuteNonQuery();
                    sSql = @"CREATE UNIQUE INDEX key0 ON kalisqlfilter(FilterID)";
                    cmd = new PsqlCommand(sSql, pNew);
                    cmd.ExecuteNonQuery();
                }

            }
            catch (PsqlException ex)
            {
                // -12 marks the filter table.
                _errorNumber = -12;
                WriteLogFilePsql(ex.Message);
            }
            catch (Exception ex)
            {
                _errorNumber = -12;
                WriteLogFilePsql(ex.Message);
            }
            #endregion kalisqlfilter
        }


        /// <summary>
        /// Table Lieferanten-Optionen
        /// </summary>
        /// <param name="pNew"></param>
        private void CreateDataTableLiOptionen(PsqlConnection pNew)
        {
            try
            {
                string path = sDataPathLi + @"\" + @"kalisql.mkd";
                string sSql = string.Empty;
                PsqlCommand cmd = new PsqlCommand(sSql, pNew);

                #region kalisqloptionen
                //create Optionen table for LI
                path = sDataPathLi + @"\" + @"kalisqloptionen.mkd";

                // Same two-branch pattern as the filter table, again with the file looked up in
                // the supplier data path.
                if (System.IO.File.Exists(path))
                {
                    sSql = 
         @"CREATE TABLE kalisqloptionen IN DICTIONARY USING 'kalisqloptionen.mkd' ("
       + @"ID INTEGER NOT NULL "
       + @",AngezeigteSpalten VARCHAR(150) CASE "
       + @",PRIMARY KEY (ID))";
                    cmd = new PsqlCommand(sSql, pNew);
                    cmd.ExecuteNonQuery();
                    sSql =
                        @"CREATE UNIQUE INDEX key0 ON kalisqloptionen (ID, ID)";
                    cmd = new PsqlCommand(sSql, pNew);
                    cmd.ExecuteNonQuery();
                }
                else
                {
                    sSql =
         @"CREATE TABLE kalisqloptionen("
       + @"ID INTEGER NOT NULL "
       + @",AngezeigteSpalten VARCHAR(150) CASE "
       + @",PRIMARY KEY (ID))";
                    cmd = new PsqlCommand(sSql, pNew);
                    cmd.ExecuteNonQuery();
                    sSql =
                        @"CREATE UNIQUE INDEX key0 ON kalisqloptionen (ID, ID)";
                    cmd = new PsqlCommand(sSql, pNew);
                    cmd.ExecuteNonQuery();
                }

            }
            catch (PsqlException ex)
            {
                // -13 marks the options table.
                _errorNumber = -13;
                WriteLogFilePsql(ex.Message);
            }
            catch (Exception ex)
            {
                _errorNumber = -13;
                WriteLogFilePsql(ex.Message);
            }
            #endregion kalisqloptionen
        }


        /// <summary>
        /// Table Lock
        /// </summary>
        /// <param name="pNew"></param>
        private void CreateDataTableLock(PsqlConnection pNew)
        {
            try
            {
                // Unlike the supplier tables, the lock table's file is looked up in the main data
                // path.
                string path = sDataPath + @"\" + @"kalocksql.mkd";
                string sSql = string.Empty;
                if (File.Exists(path))
                {
                    sSql = 
@"CREATE TABLE kalocksql IN DICTIONARY USING 'kalocksql.mkd' (locksqlkey char(32) not null, locksqlwsnr DECIMAL(3,0), locksqlwsname char(20), locksqlhostname char(128), locksqlFiller char(312))";
                }
                else
                {
                    sSql = 
@"CREATE TABLE kalocksql (locksqlkey char(32) not null, locksqlwsnr DECIMAL(3,0), locksqlwsname char(20), locksqlhostname char(128), locksqlFiller char(312))"; 
                }
                PsqlCommand cmd = new PsqlCommand(sSql, pNew);
                cmd.ExecuteNonQuery();
                // key0 allows each lock key only once, so a second lock on the same key is
                // rejected by the database.
                sSql = "CREATE UNIQUE NOT MODIFIABLE INDEX key0 ON kalocksql (locksqlkey)";
                cmd = new PsqlCommand(sSql, pNew);
                cmd.ExecuteNonQuery();
                // key1 is not unique, so one workstation number may hold several locks.
                sSql = "CREATE INDEX key1 ON kalocksql (locksqlwsnr)";
                cmd = new PsqlCommand(sSql, pNew);
                cmd.ExecuteNonQuery();
            }
            catch (PsqlException ex)
            {
                // -14 is shared with the guest-related tables, so the code alone does not tell
                // which table failed; the log file does.
                _errorNumber = -14;
                WriteLogFilePsql(ex.Message);            
            }
            catch (Exception ex)
            {
                _errorNumber = -14;
                WriteLogFilePsql(ex.Message);
            }
        }


        /// <summary>
        /// Table Kettenkasse-Umsatz
        /// </summary>
        /// <param name="pNew"></param>
        private void CreateDataTableKeTi(PsqlConnection pNew)
        {
            try
            {
                string path = sDataPath + @"\" + @"kaketisql.mkd";
                string sSql = string.Empty;
                // Looked up in the main data path, as are all guest-related tables below.
                if (File.Exists(path))
                {
                    sSql = 
@"CREATE TABLE kaketisql IN DICTIONARY USING 'kaketisql.mkd' (ketisqlke CHAR(2) NOT NULL ,ketisqltinr DECIMAL(16,2) NOT NULL ,ketisqlsutisch DECIMAL(9,2),ketisqlzei DECIMAL(1,0),ketisqlname CHAR(8),ketisqlwsnr DECIMAL(3,0),ketisqldatum DECIMAL(6,0),ketisqluhrz DECIMAL(4,0),ketisqlsperrereko DECIMAL(1,0),ketisqleroeffvonke CHAR(2),ketisqlreart CHAR(6),ketisqldboxretr DECIMAL(1,0),ketifiller CHAR(200))";
                }
                else
                {
                    sSql =
@"CREATE TABLE kaketisql (ketisqlke CHAR(2) NOT NULL ,ketisqltinr DECIMAL(16,2) NOT NULL ,ketisqlsutisch DECIMAL(9,2),ketisqlzei DECIMAL(1,0),ketisqlname CHAR(8),ketisqlwsnr DECIMAL(3,0),ketisqldatum DECIMAL(6,0),ketisqluhrz DECIMAL(4,0),ketisqlsperrereko DECIMAL(1,0),ketisqleroeffvonke CHAR(2),ketisqlreart CHAR(6),ketisqldboxretr DECIMAL(1,0),ketifiller CHAR(200))"; 
                }
                PsqlCommand cmd = new PsqlCommand(sSql, pNew);
                cmd.ExecuteNonQuery();
                // The unique key covers the pair: the same ketisqltinr may appear under two
                // ketisqlke values, but a repeated pair is rejected.
                sSql = "CREATE UNIQUE NOT MODIFIABLE INDEX Key1 ON kaketisql (ketisqlke, ketisqltinr)";
                cmd = new PsqlCommand(sSql, pNew);
                cmd.ExecuteNonQuery();
            }
            catch (PsqlException ex)
            {
                // -15 marks the chain-till table.
                _errorNumber = -15;
                WriteLogFilePsql(ex.Message);
            }
            catch (Exception ex)
            {
                _errorNumber = -15;
                WriteLogFilePsql(ex.Message);
            }
        }



        /// <summary>
        /// Table Kunden
        /// </summary>
        /// <param name="pNew"></param>
        private void CreateDataTableGa(PsqlConnection pNew)
        {
        }



        /// <summary>
        /// Table Motive 
        /// </summary>
        /// <param name="pNew"></param>
        private void CreateDataTableGaMotive(PsqlConnection pNew)
        {
            try
            {
                string path = sDataPath + @"\" + @"kagasqlmotive.mkd";
                string sSql = string.Empty;
                // An existing kagasqlmotive.mkd is registered in the dictionary; otherwise a new
                // file is created.
                if (File.Exists(path))
                {
                    sSql = 
@"CREATE TABLE kagasqlmotive IN DICTIONARY USING 'kagasqlmotive.mkd'(motID CHAR(2) NOT NULL ,motiv CHAR(60),filler CHAR(191))"; 
                }
                else
                {
                    sSql =
@"CREATE TABLE kagasqlmotive (motID CHAR(2) NOT NULL ,motiv CHAR(60),filler CHAR(191))";
                }
                PsqlCommand cmd = new PsqlCommand(sSql, pNew);
                cmd.ExecuteNonQuery();
                // motID is unique and cannot be changed after insert.
                sSql = "CREATE UNIQUE NOT MODIFIABLE INDEX key1 ON kagasqlmotive (motID)";
                cmd = new PsqlCommand(sSql, pNew);
                cmd.ExecuteNonQuery();
            }
            catch (PsqlException ex)
            {
                // Same code -14 as the lock table.
                _errorNumber = -14;
                WriteLogFilePsql(ex.Message);            
            }
            catch (Exception ex)
            {
                _errorNumber = -14;
                WriteLogFilePsql(ex.Message);
            }
        }



        /// <summary>
        /// Table Titel
        /// </summary>
        /// <param name="pNew"></param>
        private void CreateDataTableGaTitel(PsqlConnection pNew)
        {
            try
            {
                string path = sDataPath + @"\" + @"kagasqltitel.mkd";
                string sSql = string.Empty;
                if (File.Exists(path))
                {
                    sSql = 
@"CREATE TABLE kagasqltitel IN DICTIONARY USING 'kagasqltitel.mkd' (titelID CHAR(2) NOT NULL ,briefkopf CHAR(60),briefanrede CHAR(60),Filler CHAR(130))"; 
                }
                else
                {
                    sSql =
@"CREATE TABLE kagasqltitel (titelID CHAR(2) NOT NULL ,briefkopf CHAR(60),briefanrede CHAR(60),Filler CHAR(130))";
                }
                PsqlCommand cmd = new PsqlCommand(sSql, pNew);
                cmd.ExecuteNonQuery();
                // titelID is unique and cannot be changed after insert; this table has the same
                // column layout as kagasqlanreden.
                sSql = "CREATE UNIQUE NOT MODIFIABLE INDEX key0 ON kagasqltitel (titelID)";
                cmd = new PsqlCommand(sSql, pNew);
                cmd.ExecuteNonQuery();
            }
            catch (PsqlException ex)
            {
                _errorNumber = -14;
                WriteLogFilePsql(ex.Message);            
            }
            catch (Exception ex)
            {
                _errorNumber = -14;
                WriteLogFilePsql(ex.Message);
            }
        }


        /// <summary>
        /// Table Anreden
        /// </summary>
        /// <param name="pNew"></param>
        private void CreateDataTableGaAnreden(PsqlConnection pNew)
        {
            try
            {
                string path = sDataPath + @"\" + @"kagasqlanreden.mkd";
                string sSql = string.Empty;
                if (File.Exists(path))
                {
                    sSql = 
@"CREATE TABLE kagasqlanreden IN DICTIONARY USING 'kagasqlanreden.mkd' (anredeID CHAR(2) NOT NULL ,briefkopf CHAR(60),briefanrede CHAR(60),Filler CHAR(130))";
                }
                else
                {
                    sSql =
@"CREATE TABLE kagasqlanreden (anredeID CHAR(2) NOT NULL ,briefkopf CHAR(60),briefanrede CHAR(60),Filler CHAR(130))";
                }
                PsqlCommand cmd = new PsqlCommand(sSql, pNew);
                cmd.ExecuteNonQuery();
                // anredeID is unique and cannot be changed after insert.
                sSql = "CREATE UNIQUE NOT MODIFIABLE INDEX key0 ON kagasqlanreden (anredeID)";
                cmd = new PsqlCommand(sSql, pNew);
                cmd.ExecuteNonQuery();
            }
            catch (PsqlException ex)
            {   
                _errorNumber = -14;
                WriteLogFilePsql(ex.Message);            
            }
            catch (Exception ex)
            {
                _errorNumber = -14;
                WriteLogFilePsql(ex.Message);
            }
        }


        /// <summary>
        /// Table Staaten
        /// </summary>
        /// <param name="pNew"></param>
        private void CreateDataTableGaStaaten(PsqlConnection pNew)
        {
            try
            {
                string path = sDataPath + @"\" + @"kagasqlstaaten.mkd";
                string sSql = string.Empty;
                if (File.Exists(path))
                {
                    sSql = 
@"CREATE TABLE kagasqlstaaten IN DICTIONARY USING 'kagasqlstaaten.mkd' (staatID CHAR(4) NOT NULL, staat CHAR(60),filler CHAR (189))"; 
                }
                else
                {
                    sSql =
@"CREATE TABLE kagasqlstaaten (staatID CHAR(4) NOT NULL, staat CHAR(60),filler CHAR (189))";
                }
                PsqlCommand cmd = new PsqlCommand(sSql, pNew);
                cmd.ExecuteNonQuery();
                // staatID is unique and cannot be changed after insert; unlike the other guest
                // keys it is four characters wide.
                sSql = "CREATE UNIQUE NOT MODIFIABLE INDEX key0 ON kagasqlstaaten (staatID)";
                cmd = new PsqlCommand(sSql, pNew);
                cmd.ExecuteNonQuery();
            }
            catch (PsqlException ex)
            {
                _errorNumber = -14;
                WriteLogFilePsql(ex.Message);            
            }
            catch (Exception ex)
            {
                _errorNumber = -14;
                WriteLogFilePsql(ex.Message);
            }
        }


        /// <summary>
        /// Erstellung DatenbankKali
        /// </summary>
        private void CreateDatabase()
        {
            try
            {
                // Runs only after opening the DSN failed with one of the two handled error
                // numbers.
                PsqlConnection pNew = new PsqlConnection();

                // Only the server is named, because the database and its DSN may not exist yet.
                pNew.ConnectionString = @"ServerName=" + sServer;
                pNew.Open();
                if (pNew.State == ConnectionState.Open)
                {
                    // Dictionary and data files share one folder. Example: sDataPath C:\Kasse's
                    // gives DICTIONARY_PATH 'C:\Kasse''s'. IF NOT EXISTS makes a repeat run
                    // harmless.
                    string sSql = @"CREATE DATABASE IF NOT EXISTS " 
                        + sDatabase + " DICTIONARY_PATH '" + EscapeSqlLiteral(sDataPath) + "' DATA_PATH '" + EscapeSqlLiteral(sDataPath) + @"'";
                    PsqlCommand cmd = new PsqlCommand(sSql, pNew);
                    cmd.ExecuteNonQuery();
                    pNew.ChangeDatabase(sDatabase);
                    // Writes a system DSN under HKEY_LOCAL_MACHINE with the database's own name,
                    // which is the ServerDSN that setConnectionStringPVSW uses. Writing there
                    // needs administrator rights, and a refusal ends in the catch with -99.
                    RegistryKey subkey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(
                        @"SOFTWARE\ODBC\ODBC.INI\" + sDatabase, RegistryKeyPermissionCheck.Default);
                    subkey.SetValue("Description", sDatabase, RegistryValueKind.String);
                    subkey.SetValue("DBQ", sDatabase, RegistryValueKind.String);
                    subkey.SetValue("Driver", @"C:\Program Files\Pervasive Software\PSQL\bin\w3odbcci.dll", RegistryValueKind.String);
                    subkey.SetValue("OpenMode", "0", RegistryValueKind.String);
                    subkey.SetValue("Original Driver", @"C:\Program Files\Pervasive Software\PSQL\bin\w3odbcci.dll", RegistryValueKind.String);
                    subkey.Close();
               }
                pNew.Close();
            }
            catch (Exception ex)
            {
                // -99 is overwritten by -2 in the constructor's catch that called this method.
                _errorNumber = -99;
                WriteLogFilePsql(ex.Message);            
            }
        }
        /// <summary>
        /// Erstellung DatenbankLi
        /// </summary>
        private void CreateDatabaseLi()
        {
                // Same steps as CreateDatabase for the supplier database, but without a try block:
                // errors go to the caller, which here is the constructor's outer catch.
                PsqlConnection pNew = new PsqlConnection();

                pNew.ConnectionString = @"ServerName=" + sServerLi;
                pNew.Open();
                if (pNew.State == ConnectionState.Open)
                {
                    string sSql = @"CREATE DATABASE IF NOT EXISTS " 
                        + sDatabaseLi + " DICTIONARY_PATH '" + EscapeSqlLiteral(sDataPathLi) + "' DATA_PATH '" + EscapeSqlLiteral(sDataPathLi) + @"'";
                    PsqlCommand cmd = new PsqlCommand(sSql, pNew);
                    cmd.ExecuteNonQuery();
                    pNew.ChangeDatabase(sDatabaseLi);
                    RegistryKey subkey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(
                        @"SOFTWARE\ODBC\ODBC.INI\" + sDatabaseLi, RegistryKeyPermissionCheck.Default);
                    subkey.SetValue("Description", sDatabaseLi, RegistryValueKind.String);
                    subkey.SetValue("DBQ", sDatabaseLi, RegistryValueKind.String);
                    subkey.SetValue("Driver", @"C:\Program Files\Pervasive Software\PSQL\bin\w3odbcci.dll", RegistryValueKind.String);
                    subkey.SetValue("OpenMode", "0", RegistryValueKind.String);
                    subkey.SetValue("Original Driver", @"C:\Program Files\Pervasive Software\PSQL\bin\w3odbcci.dll", RegistryValueKind.String);
                    subkey.Close();
                }
                pNew.Close();
         }

        /// <summary>
        /// Doubles single quotes for use inside a SQL string literal
        /// </summary>
        private static string EscapeSqlLiteral(string value)
        {
            // Doubles every single quote so the value cannot end the quoted literal early.
            // Example: "a'b" becomes "a''b"; null stays null, and concatenation turns it into an
            // empty literal.
            return value == null ? null : value.Replace("'", "''");
        }

        /// <summary>
        /// Closing of the Database connections
        /// </summary>
        /// <param name="hmode">0: read, 1: write</param>
        /// <returns></returns>
        public int CloseDatabase(int hmode)
        {
            // _con is null unless the four-argument constructor was used.
            if (_con != null) _con.Close();
            // The state check means a connection that never opened is not closed again.
            if (_pCon.State == ConnectionState.Open)
            {
                _pCon.Close();   
            }
            // When _pConLi is the same object as _pCon it is already closed by the step above, so
            // the state check skips it.
            if (_pConLi != null && _pConLi.State == ConnectionState.Open) _pConLi.Close();
            // Always returns 0, whatever state the connections were in.
            return 0;
        }

        public int GetErrorCode()
        {
            // Same value as the ErrorNumber property.
            return _errorNumber;
        }

        private void WriteLogFilePsql(string message)
        {
            try
            {
                // Appends to CreatePsql.log in the process's current directory, creating the file
                // on first use.
                StreamWriter LogDatei = new StreamWriter("CreatePsql.log", true);
                // The timestamp uses local time in the format of the current culture.
                LogDatei.WriteLine(DateTime.Now.ToString() + ": PsqlCreateDatabase " + message);
                LogDatei.Close();
            }
            catch (Exception)
            {
                
                
            }
        }
    }
}
