/*
 * Shows a report in a window through the crpe32.dll print engine, using settings read from the
 * workstation file "vbdru<workstation>.bew". OutPutToWindows first closes any engine left open and
 * reads the file into static fields. It then switches the current directory to the Kasse path,
 * opens the engine and the job, and applies the selection formula and the named formulas. After
 * that it opens the output window, starts the job and restores the directory. All state is static
 * and shared between calls, so a job stays open until the next call or until CloseEngine.
 */
using System;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Linq;
namespace AlmeDex
{
    class clsCrwOutPutToWindows
    {
        /// <summary>
        /// P/Invoke entry points into crpe32.dll; the int returned by PEOpenPrintJob is the job
        /// handle passed to the later calls.
        /// </summary>
        [System.Runtime.InteropServices.DllImport("crpe32.dll")]
        private static extern int PEOpenEngine();

        [System.Runtime.InteropServices.DllImport("crpe32.dll")]
        private static extern int PECloseEngine();

        [System.Runtime.InteropServices.DllImport("crpe32.dll")]
        private static extern int PEOpenPrintJob(string rptName);

        [System.Runtime.InteropServices.DllImport("crpe32.dll")]
        private static extern bool PEOutputToWindow(int job, string title, short left, short top, short width, short height, int style, Int32 hwnd);

        [System.Runtime.InteropServices.DllImport("crpe32.dll")]
        private static extern int PEStartPrintJob(int job, bool wait);

        [System.Runtime.InteropServices.DllImport("crpe32.dll")]
        private static extern int PEGetJobStatus(int job, int jobstatus);

        [System.Runtime.InteropServices.DllImport("crpe32.dll")]
        private static extern bool PEClosePrintJob(int job);

        [System.Runtime.InteropServices.DllImport("crpe32.dll")]
        private static extern short PEGetErrorCode(int job);

        [System.Runtime.InteropServices.DllImport("crpe32.dll")]
        private static extern int PESetSelectionFormula(int job, string selectionFormula);

        [System.Runtime.InteropServices.DllImport("crpe32.dll")]
        private static extern int PESetFormula(int job, string formulanname, string formulastring);

        /// <summary>
        /// Handle of the most recently opened job, kept so that CloseEngine can close it later.
        /// </summary>
        static int jobnum;

        /// <summary>
        /// Report settings that ReadVbDruFile fills and OutPutToWindows uses; being static, any
        /// value not reset keeps its value from an earlier call.
        /// </summary>
        static string reportname;
        static string title;
        static string SelectionFormula;
        static Int16 left;
        static Int16 top;
        static Int16 width;
        static Int16 height;
        static int style;

        /// <summary>
        /// OutPutToWindows sets this after opening and clears it before reopening; CloseEngine
        /// itself does not clear it.
        /// </summary>
        public static bool engineIsOpen;

        static List<string> formulalist;

        public static void OutPutToWindows(string workstation)
        {
            // Recreated on every call so formulas from an earlier file do not pile up.
            formulalist = new List<string>();

            // Saved so the previous directory can be restored on both the success path and the
            // exception path.
            string AktCurrentDir = System.IO.Directory.GetCurrentDirectory();
            try
            {
                if (engineIsOpen)
                {
                    CloseEngine();
                    engineIsOpen = false;
                }

                // A missing file returns before the directory changes; an engine closed above then
                // stays closed.
                if (!ReadVbDruFile(workstation))
                {
                    return;
                }
                System.IO.Directory.SetCurrentDirectory(clsVariablen.GetPathOfKasse(true));

                WriteLog.WriteLogFile("OutPutToWindows GetPathOfKasse: " + clsVariablen.GetPathOfKasse(true));

                Int32 hWnd;
                int retCode = PEOpenEngine();
                jobnum = PEOpenPrintJob(reportname);
                engineIsOpen = true;
                // Passes 0 as the parent window handle to PEOutputToWindow.
                hWnd = 0;

                PESetSelectionFormula(jobnum, SelectionFormula);
                foreach (string f in formulalist)
                {
                    // The name is the text before the first '=' and the value is the text after
                    // the first '='. Example: "A=x" gives name "A" and value "x", while "A=x=y"
                    // gives value "x=y". A line without '=' makes Substring throw, which the outer
                    // catch logs.
                    string formelname = f.Substring(0, f.IndexOf('='));
                    string formelsting = f.Substring(f.IndexOf('=') + 1);
                    PESetFormula(jobnum, formelname, formelsting);
                }
                bool f1 = PEOutputToWindow(jobnum, title, left, top, width, height, style, hWnd);
                // The true argument tells PEStartPrintJob to wait until the job has run.
                retCode = PEStartPrintJob(jobnum, true);
                int jobstatus = PEGetJobStatus(jobnum, 0);
                Int16 errCode = PEGetErrorCode(jobnum);

                System.IO.Directory.SetCurrentDirectory(AktCurrentDir);
            }
            catch (Exception ex)
            {
                System.IO.Directory.SetCurrentDirectory(AktCurrentDir);
                WriteLog.WriteLogFile("Ausgabe auf Bildschirm CRW : " + ex.Message);
            }
        }

        /// <summary>
        /// Keys are matched with Contains, not equality, so a line is handled by every key it
        /// contains; geometry and style keys are looked for only before the first '='. Only title
        /// and SelectionFormula are reset here. The report name, geometry and
        /// style keep earlier values when a key is absent. A non-numeric geometry value makes Parse
        /// throw.
        /// </summary>
        static bool ReadVbDruFile(string workstation)
        {
            string fileName = string.Empty;
            // Example: workstation "3" gives the Kasse path followed by "vbdru3.bew".
            fileName = clsVariablen.GetPathOfKasse(false) + "vbdru" + workstation + ".bew";

            title = string.Empty;
            SelectionFormula = string.Empty;

            if (System.IO.File.Exists(fileName))
            {

                System.IO.StreamReader sr = new System.IO.StreamReader(fileName, System.Text.Encoding.GetEncoding(1252));
                string inputline = string.Empty;

                while ((inputline = sr.ReadLine()) != null)
                {
                    if (inputline.Contains("ReportFileName"))
                    {
                        // ReportFileName and Title take the text after the last '=', and the
                        // report name is resolved against the Kasse path.
                        reportname = clsVariablen.GetPathOfKasse(false) + inputline.Substring(inputline.LastIndexOf('=') + 1);
                    }

                    if (inputline.Contains("Title"))
                    {
                        title = inputline.Substring(inputline.LastIndexOf('=') + 1);
                    }

                    if (inputline.Contains("SelectionFormula"))
                    {
                        // SelectionFormula and Formulas take the text after the first '=', so an
                        // '=' inside the value survives. Example: "SelectionFormula={a}=1" gives
                        // "{a}=1".
                        SelectionFormula = inputline.Substring(inputline.IndexOf('=') + 1);
                    }

                    // Example: "Title=Top" sets only title, because "Top" appears after the '='
                    // and KeyContains ignores it.
                    if (KeyContains(inputline, "Left"))
                    {
                        left = Int16.Parse(inputline.Substring(inputline.LastIndexOf('=') + 1));
                    }

                    if (KeyContains(inputline, "Top"))
                    {
                        top = Int16.Parse(inputline.Substring(inputline.LastIndexOf('=') + 1));
                    }

                    if (KeyContains(inputline, "Width"))
                    {
                        width = Int16.Parse(inputline.Substring(inputline.LastIndexOf('=') + 1));
                    }

                    if (KeyContains(inputline, "Height"))
                    {
                        height = Int16.Parse(inputline.Substring(inputline.LastIndexOf('=') + 1));
                    }

                    if (KeyContains(inputline, "Style"))
                    {
                        style = Int32.Parse(inputline.Substring(inputline.LastIndexOf('=') + 1));
                    }

                    if (inputline.Contains("Formulas"))
                    {
                        formulalist.Add(inputline.Substring(inputline.IndexOf('=') + 1));
                    }
                }
                sr.Close();
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Returns false for a line without '='; "Left=10" matches "Left", but "Formulas=Left" does
        /// not, because its key part is "Formulas".
        /// </summary>
        private static bool KeyContains(string inputline, string key)
        {
            int pos = inputline.IndexOf('=');
            return pos >= 0 && inputline.Substring(0, pos).Contains(key);
        }

        /// <summary>
        /// Closes the job, then the engine; any exception, such as a failed DLL call, is swallowed.
        /// </summary>
        public static void CloseEngine()
        {
            try
            {
                bool f1 = PEClosePrintJob(jobnum);
                PECloseEngine();
            }
            catch
            {

            }
        }
    }
}
