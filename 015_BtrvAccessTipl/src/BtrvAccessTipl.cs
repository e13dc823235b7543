/*
 * Reads a Btrieve database through BtLib: OpenGaesteKartei builds a Ddf from a data directory and
 * opens a guest record and four table-plan records, which the other methods then read through
 * these shared fields. OpenGaesteKartei must run before any read, and CloseBtrieveDatabase closes
 * what it opened. GetTiplanData scans three table-plan records from the start and keeps only the
 * rows whose Raum matches the requested room. GetGaesteGL and GetGaesteGRGL position the guest
 * record by one of three keys. BtLib failures caught here are not rethrown; they are stored in
 * ErrorCode and ErrorStatusMeldung, which later calls overwrite.
 */
using System;
using System.Data;
using System.IO;

namespace BtrvAccessTipl
{
	public class BtrvAccessTipl
    {
        /// <summary>
        /// Guest record. Both branches of OpenGaesteKartei assign it, and the guest read methods
        /// use it without a null check.
        /// </summary>
        private BtLib.Record m_kagasql;
        /// <summary>
        /// The table-plan records are assigned only when variant.ddf is found; otherwise they stay
        /// null, which GetTiplanData checks before reading.
        /// </summary>
        private BtLib.Record m_tipl;
        private BtLib.Record m_tiraum;
        private BtLib.Record m_tilabel;
        private BtLib.Record m_tibitmap;
        private BtLib.Ddf m_BtrvDatenbank;
        private string m_Datapath;

		private string _errorStatusMeldung;
		/// <summary>
		/// Starts at 0. A failing open or read sets it to a nonzero status, and GetGaesteGL
		/// overwrites it with every read status, including 0.
		/// </summary>
		private int _errorCode = 0;


        /// -----------------------------------------------------------
        /// <summary>
        ///     Legt den Datenpfad der Btrieve-Datenbank fest.
        /// </summary>
        /// <param name="datapath">Verzeichnis der Datenbank</param>
        /// -----------------------------------------------------------
        public BtrvAccessTipl(string datapath)
        {
            // The path is only stored here. A null or empty value makes OpenGaesteKartei use a
            // psql subfolder of the current directory instead.
            m_Datapath = datapath;
        }

        /// -----------------------------------------------------------
        /// <summary>
        /// Gets/Sets the Error Code.
        /// </summary>
        /// <value>The Error Code.</value>
        /// -----------------------------------------------------------
        public int ErrorCode
        {
            get
            {
                return _errorCode;
            }
            set
            {
                _errorCode = value;
            }
        }
        /// -----------------------------------------------------------
        /// <summary>
        /// Gets/Sets the ErrorStatusMeldung.
        /// </summary>
        /// <value>The ErrorStatusMeldung.</value>
        /// -----------------------------------------------------------
        public string ErrorStatusMeldung
        {
            get
            {
                return _errorStatusMeldung;
            }
            set
            {
                _errorStatusMeldung = value;
            }
        }

        /// -----------------------------------------------------------
        /// <summary>
        ///     Öffnet die Gästekartei und die Tischplandateien.
        /// </summary>
        /// -----------------------------------------------------------
        public void OpenGaesteKartei()
		{
            try
            {
				string s_datapath = string.Empty;
				short operation;
				string kagasql ;
				string katpsqltipl;
				string katpsqlraum;
				string katpsqllabel;
				string katpsqlbitmap;
                // For example, a current directory of C:\app gives C:\app\psql.
                if(string.IsNullOrEmpty(m_Datapath))
                {
					s_datapath = Environment.CurrentDirectory + "\\psql";
                }
                else  s_datapath=m_Datapath;

                //  Datenbank Gästekartei    : kagasql
                kagasql = "kagasql";
                //  Datenbank Tischplan    : katpsqltipl
                katpsqltipl = "katpsqltipl";
                //  Datenbank Räume    : katpsqlraum
                katpsqlraum = "katpsqlraum";
                //  Datenbank Labels    : katpsqllabel
                katpsqllabel = "katpsqllabel";
                //  Datenbank Bitmaps    : katpsqlbitmap
                katpsqlbitmap = "katpsqlbitm";

                // If the directory is missing, only the guest record is opened, from a fixed
                // fallback directory with a different index name, and the table-plan fields stay
                // null.
                if (Directory.Exists(s_datapath))
				{
					// The table-plan records are opened only when variant.ddf exists in the
					// directory. Without it every record field stays null and ErrorCode is set
					// to -1.
					string s_variantppath = s_datapath + "\\variant.ddf";
					if (File.Exists(s_variantppath ))
					{
		                m_BtrvDatenbank = new BtLib.Ddf(s_datapath);
                        // The guest record is opened first, and its Index and IndexNumber are set
                        // only after Open.
                        m_kagasql = m_BtrvDatenbank.GetRecord(kagasql);
						// The return value of each Open() is stored in operation, and a nonzero
						// status is reported through ErrorCode and ErrorStatusMeldung.
						operation = m_kagasql.Open();
						// MeldeOpenStatus does not stop the sequence, so later tables are still
						// opened after a failure. A later failing open replaces the earlier code
						// and message.
						MeldeOpenStatus(operation, kagasql);
						m_kagasql.Index = "Key0";
	                    m_kagasql.IndexNumber = 0;
						// tipl
						m_tipl = m_BtrvDatenbank.GetRecord(katpsqltipl);
						// For the table-plan records, IndexNumber is set before Open rather than
						// after.
						m_tipl.IndexNumber = 0;
						operation = m_tipl.Open();
						MeldeOpenStatus(operation, katpsqltipl);
                            m_tiraum = m_BtrvDatenbank.GetRecord(katpsqlraum);
                            m_tiraum.IndexNumber = 0;
                            operation = m_tiraum.Open();
                            MeldeOpenStatus(operation, katpsqlraum);
                            m_tilabel = m_BtrvDatenbank.GetRecord(katpsqllabel);
                            m_tilabel.IndexNumber = 0;
                            operation = m_tilabel.Open();
                            MeldeOpenStatus(operation, katpsqllabel);
                            m_tibitmap = m_BtrvDatenbank.GetRecord(katpsqlbitmap);
                            m_tibitmap.IndexNumber = 0;
                            operation = m_tibitmap.Open();
                            MeldeOpenStatus(operation, katpsqlbitmap);

					}
					else
					{
						_errorCode = -1;
						_errorStatusMeldung = "Open Btrieve " + s_variantppath + " nicht gefunden";
					}

				}
                else
                {
                    m_BtrvDatenbank = new BtLib.Ddf("k:\\demokasse\\psql");
					//  Record Gästekartei
                    m_kagasql = m_BtrvDatenbank.GetRecord(kagasql);
					// Öffnen Datenbank Gästekartei
				 	operation = m_kagasql.Open();
					MeldeOpenStatus(operation, kagasql);

					// This index name differs from the Key0 used when variant.ddf is found.
					m_kagasql.Index = "PK_gasqlkurz";
	                m_kagasql.IndexNumber = 0;
				}
            }
            catch (BtLib.Exception ex)
            {
                // Covers any BtLib exception from building the Ddf, looking up a record or opening
                // it. Fields assigned before the throw keep their values, and the message names
                // kalocksql whichever table failed.
                _errorCode = -1;
                _errorStatusMeldung="Open Btrieve kalocksql Datenbank " + ex.Message + " " + ex.BtrieveStatus.ToString();
            }

        }

		/// <summary>
		/// The guest record and any table-plan records opened in OpenGaesteKartei are closed.
		/// This throws if OpenGaesteKartei never assigned m_kagasql.
		/// </summary>
		public void CloseBtrieveDatabase()
		{
			m_kagasql.Close();
			if (m_tipl != null) m_tipl.Close();
			if (m_tiraum != null) m_tiraum.Close();
			if (m_tilabel != null) m_tilabel.Close();
			if (m_tibitmap != null) m_tibitmap.Close();
			m_BtrvDatenbank = null;
		}

		/// <summary>
		/// Only a nonzero status is recorded; zero leaves the previous error state as it is, so a
		/// successful open never clears an earlier failure. For example, status 12 for katpsqlraum
		/// gives ErrorCode 12 and the message "Open Btrieve katpsqlraum Datenbank 12".
		/// </summary>
		private void MeldeOpenStatus(short status, string dateiname)
		{
			if (status != 0)
			{
				_errorCode = status;
				_errorStatusMeldung = "Open Btrieve " + dateiname + " Datenbank " + status.ToString();
			}
		}
        /// <summary>
        /// Ermittelt die Tischplandaten
        /// </summary>
        /// <param name="Raumnummer">Nummer des Raums</param>
        private DataTable GetTischplanDaten(int Raumnummer)
        {
            // Scans the whole file on index 0 and copies each matching record's fields into a new
            // row. The match compares Raum and Raumnummer as strings, so a Raum stored as 3
            // matches room 3 only when both format to "3".
            DataTable dtReturn = null;
            try
            {
                m_tipl.IndexNumber = 0;
                m_tipl["ID"] = 0;
                short oRet = m_tipl.Read(BtLib.Operation.GetFirst);
                bool bRepeatLoop = false;
                int istatus = 1;
                // A nonzero GetFirst status, as on an empty file, skips the loop, and the table is
                // returned without added rows.
                if (oRet == 0)
                    bRepeatLoop = true;
                // GetDataTable is called after the first read, and matching rows are added to the
                // table it returns.
                dtReturn = m_tipl.GetDataTable();
                while (bRepeatLoop)
                {
                    if (m_tipl["Raum"].ToString() == Raumnummer.ToString())
                    {
                        string tischid = m_tipl["ID"].ToString();
						DataRow drNew = dtReturn.NewRow();
						drNew["ID"] = m_tipl["ID"];
						drNew["Bezeichnung"] = m_tipl["Bezeichnung"];
						drNew["ButtonX"] = m_tipl["ButtonX"];
						drNew["ButtonY"] = m_tipl["ButtonY"];
						drNew["SizeW"] = m_tipl["SizeW"];
						drNew["SizeH"] = m_tipl["SizeH"];
						drNew["ButtonTag"] = m_tipl["ButtonTag"];
						drNew["Tischfarbe"] = m_tipl["Tischfarbe"];
						drNew["Tischrund"] = m_tipl["Tischrund"];
						drNew["TischFarbe2"] = m_tipl["TischFarbe2"];
						drNew["TischButton"] = m_tipl["TischButton"];
						drNew["Raum"] = m_tipl["Raum"];
						drNew["Schriftgroesse"] = m_tipl["Schriftgroesse"];
						drNew["Schriftart"] = m_tipl["Schriftart"];
						drNew["Tischkomma"] = m_tipl["Tischkomma"];
						drNew["Winkel"] = m_tipl["Winkel"];
						drNew["Tischnummer"] = m_tipl["Tischnummer"];
						drNew["Personen"] = m_tipl["Personen"];

						dtReturn.Rows.Add(drNew);
                    }

                    // The loop ends at the first nonzero GetNext status, whether that is end of
                    // file or any other failure. istatus counts successful reads but is not
                    // returned.
                    if (m_tipl.Read(BtLib.Operation.GetNext) == 0)
                    {
                        istatus++;
                    }
                    else
                    {
                        bRepeatLoop = false;
                    }
                }

                return dtReturn;
            }
            catch (BtLib.Exception ex)
            {
                // The status goes into ErrorCode. dtReturn is null if the exception came before
                // GetDataTable; otherwise it holds the rows copied so far.
                string sError = ex.Message;
                Int32 iError = ex.BtrieveStatus;
                _errorCode = iError;
                _errorStatusMeldung = sError + " " + iError.ToString();


                return dtReturn;
            }
        }

        /// <summary>
        /// Ermittelt die Labels für den Raum
        /// </summary>
        /// <param name="Raumnummer">Nummer des Raums</param>
        private DataTable GetTischplanLabel(int Raumnummer)
        {
            // Same scan as GetTischplanDaten, over the label record and its label-specific
            // columns.
            DataTable dtReturn = null;
            try
            {
                m_tilabel.IndexNumber = 0;
                m_tilabel["ID"] = 0;
                short oRet = m_tilabel.Read(BtLib.Operation.GetFirst);
                bool bRepeatLoop = false;
                int istatus = 1;
                if (oRet == 0)
                    bRepeatLoop = true;
                dtReturn = m_tilabel.GetDataTable();
                while (bRepeatLoop)
                {
                    if (m_tilabel["Raum"].ToString() == Raumnummer.ToString())
                    {
                        string tischid = m_tilabel["ID"].ToString();
						DataRow drNew = dtReturn.NewRow();
						drNew["ID"] = m_tilabel["ID"];
						drNew["Bezeichnung"] = m_tilabel["Bezeichnung"];
						drNew["ButtonX"] = m_tilabel["ButtonX"];
						drNew["ButtonY"] = m_tilabel["ButtonY"];
						drNew["SizeW"] = m_tilabel["SizeW"];
						drNew["SizeH"] = m_tilabel["SizeH"];
						drNew["Labelfarbe"] = m_tilabel["Labelfarbe"];
						drNew["Labelkursiv"] = m_tilabel["Labelkursiv"];
						drNew["Labelfett"] = m_tilabel["Labelfett"];
						drNew["Raum"] = m_tilabel["Raum"];
						drNew["Gedreht"] = m_tilabel["Gedreht"];

						dtReturn.Rows.Add(drNew);
                    }

                    if (m_tilabel.Read(BtLib.Operation.GetNext) == 0)
                    {
                        istatus++;
                    }
                    else
                    {
                        bRepeatLoop = false;
                    }
                }

                return dtReturn;
            }
            catch (BtLib.Exception ex)
            {
                string sError = ex.Message;
                Int32 iError = ex.BtrieveStatus;
                _errorCode = iError;
                _errorStatusMeldung = sError + " " + iError.ToString();

                return dtReturn;
            }
        }

        /// <summary>
        /// Ermittelt die Bitmaps für den Tischplan pro Raum
        /// </summary>
        /// <param name="Raumnummer">Nummer des Raums</param>
        private DataTable GetTischplanBitmap(int Raumnummer)
        {
            // Same scan as GetTischplanDaten, over the bitmap record with its smaller column set.
            DataTable dtReturn = null;
            try
            {
                m_tibitmap.IndexNumber = 0;
                m_tibitmap["ID"] = 0;
                short oRet = m_tibitmap.Read(BtLib.Operation.GetFirst);
                bool bRepeatLoop = false;
                int istatus = 1;
                if (oRet == 0)
                    bRepeatLoop = true;
                dtReturn = m_tibitmap.GetDataTable();
                while (bRepeatLoop)
                {
                    if (m_tibitmap["Raum"].ToString() == Raumnummer.ToString())
                    {
                        string tischid = m_tibitmap["ID"].ToString();
						DataRow drNew = dtReturn.NewRow();
						drNew["ID"] = m_tibitmap["ID"];
						drNew["Bezeichnung"] = m_tibitmap["Bezeichnung"];
						drNew["ButtonX"] = m_tibitmap["ButtonX"];
						drNew["ButtonY"] = m_tibitmap["ButtonY"];
						drNew["SizeW"] = m_tibitmap["SizeW"];
						drNew["SizeH"] = m_tibitmap["SizeH"];
						drNew["ButtonTag"] = m_tibitmap["ButtonTag"];
						drNew["Raum"] = m_tibitmap["Raum"];

						dtReturn.Rows.Add(drNew);
                    }

                    if (m_tibitmap.Read(BtLib.Operation.GetNext) == 0)
                    {
                        istatus++;
                    }
                    else
                    {
                        bRepeatLoop = false;
                    }
                }

                return dtReturn;
            }
            catch (BtLib.Exception ex)
            {
                string sError = ex.Message;
                Int32 iError = ex.BtrieveStatus;
                _errorCode = iError;
                _errorStatusMeldung = sError + " " + iError.ToString();

                return dtReturn;
            }
        }

        /// <summary>
        /// Ermittelt Tischplandaten, Labels und Bitmaps pro Raum
        /// </summary>
        /// <param name="Raumnummer">Nummer des Raums</param>
        public DataTable[] GetTiplanData(int Raumnummer)
        {
            // Covers the case where OpenGaesteKartei did not find variant.ddf, or was never
            // called, and so left these fields null.
            if (m_tipl == null || m_tilabel == null || m_tibitmap == null)
            {
                _errorCode = -1;
                _errorStatusMeldung = "Tischplandateien nicht geöffnet";
                return null;
            }
            try
            {
                // The three scans run in order, each on its own record. A scan that catches an
                // error puts null or a partial table in its slot, so the array still has three
                // entries.
                DataTable dtTipl    = this.GetTischplanDaten(Raumnummer);
                DataTable dtTilabel = this.GetTischplanLabel(Raumnummer);
                DataTable dtTibitmap = this.GetTischplanBitmap(Raumnummer);
                return new DataTable[] { dtTipl, dtTilabel, dtTibitmap };
            }
            catch (BtLib.Exception ex)
            {
                // On this path ErrorCode and ErrorStatusMeldung are not updated, and the method
                // returns null below.
                string sError = ex.Message;
                Int32 iError = ex.BtrieveStatus;
            }
            return null;
        }

		/// <summary>
		/// keynumber 0, 1 or 2 chooses the index and the key fields to fill. Any other value reuses
		/// the index and key values already in the record. The GetEqual status always goes into
		/// ErrorCode, so a hit sets 0 and clears an earlier error. The found record stays current
		/// in m_kagasql, and BtLib exceptions are not caught here.
		/// </summary>
		public void GetGaesteGL(int keynumber, string sKey, decimal decKey)
		{
			short operation;

			if (keynumber == 0)
			{
				// These lower-case index names differ from the "Key0" set in OpenGaesteKartei.
				m_kagasql.Index = "key0";
				m_kagasql.IndexNumber = 0;
				m_kagasql["gasqlkurz"] = sKey;
			}
			else if (keynumber == 1)
			{
				m_kagasql.Index = "key1";
				m_kagasql.IndexNumber = 1;
				m_kagasql["gasqlke"] = sKey;
				// For key 1 the decimal is assigned as a string here, while GetGaesteGRGL assigns
				// it as a decimal.
				m_kagasql["gasqltinrka"] = decKey.ToString();
			}
			else if (keynumber == 2)
			{
				m_kagasql.Index = "key2";
				m_kagasql.IndexNumber = 2;
				m_kagasql["gasqlkartennr"] = sKey;
			}

			operation = m_kagasql.Read(BtLib.Operation.GetEqual);
			_errorCode = operation;
		}

		/// <summary>
		/// Positions at the first record whose key is greater than or equal to the given one, then
		/// reads forward with GetNext until a nonzero status, counting the records. Timings and the
		/// count go to info.log; the read status is not stored in ErrorCode.
		/// </summary>
		public void GetGaesteGRGL(int keynumber, string sKey, decimal decKey)
		{
			short oRet;
			
				if (keynumber == 0)
				{
					m_kagasql.Index = "key0";
					m_kagasql.IndexNumber = 0;
					m_kagasql["gasqlkurz"] = sKey;
				}
				else if (keynumber == 1)
				{
					m_kagasql.Index = "key1";
					m_kagasql.IndexNumber = 1;
					m_kagasql["gasqlke"] = sKey;
					m_kagasql["gasqltinrka"] = decKey;
				}
				else if (keynumber == 2)
				{
					m_kagasql.Index = "key2";
					m_kagasql.IndexNumber = 2;
					m_kagasql["gasqlkartennr"] = sKey;
				}
			// The relative path means info.log is created in the current directory, and this
			// constructor replaces an existing file.
			StreamWriter sw = new StreamWriter("info.log");
			sw.WriteLine(DateTime.Now.ToLongTimeString() + " " + DateTime.Now.Millisecond.ToString());

			oRet = m_kagasql.Read(BtLib.Operation.GetGreaterOrEqual);
			bool bRepeatLoop = false;
			int istatus = 1;
			// If no record is found, the writer is closed holding only the start time.
			if (oRet == 0)
				bRepeatLoop = true;
			else
				sw.Close();
			while (bRepeatLoop)
			{
				if (m_kagasql.Read(BtLib.Operation.GetNext) == 0)
				{
					// Worked example: if five records lie at or after the key, the first comes
					// from GetGreaterOrEqual with istatus 1, and four GetNext calls raise it to 5.
					// The fifth GetNext fails, so 5 is logged.
					istatus++;
				}
				else
				{
					// ende der Tabelle
					sw.WriteLine(DateTime.Now.ToLongTimeString() + " " + DateTime.Now.Millisecond.ToString() + " " + istatus.ToString());
					sw.Close();
					bRepeatLoop = false;
				}
			}
		}
    }
}
