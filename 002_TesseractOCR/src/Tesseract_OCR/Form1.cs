/*
 * Reads alarm text from JPEG screen captures with Tesseract, matches it against MySQL alarm tables
 * and announces each alarm by sending a labelled message to a local private queue. The constructor
 * lists the capture folder, loads settings, runs Process on the last listed file and then exits
 * unless boolPopUp was set. Process and btOCR_Click share one path: OCR, cleanup, lookup by alarm
 * code, then by strings learned in tbl_capturing_library, otherwise the unidentified code, with
 * each outcome logged to tbl_alarm. An empty read first lets SelectRecipe start the enhancer with
 * another recipe. btnLink_Click teaches a new link and btnStart_Click batch-logs every file.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Windows.Forms;

using Tesseract;
using System.IO;
using System.Messaging;
using System.Data;
using System.Text.RegularExpressions;
using MySql.Data.MySqlClient;

namespace Tesseract_OCR
{
    public partial class Form1 : Form
    {
        /// <summary>
        /// Pipe-separated text fragments from the ts= line of system.ini. btOCR_Click deletes each
        /// one from the OCR text before matching.
        /// </summary>
        string strReplaceTroubleshootText = "";
        /// <summary>
        /// The secs_code setting from tbl_settings, kept as text. It forms the queue label and is
        /// the alarm_code recorded whenever a capture cannot be identified.
        /// </summary>
        string strSecs_Code = "";
        int intSecs_Code = 0;
        /// <summary>
        /// Folder scanned for *.jpg captures at startup. Process treats the last listed file as
        /// the newest capture.
        /// </summary>
        string strSourcePath = "C:/Infinite/Alarm2";

        /// <summary>
        /// Tessdata folder for the automatic Process run. btOCR_Click and btnStart_Click each pass
        /// a folder of their own instead.
        /// </summary>
        string strResourcesPath = "C:/ProgramData/MyInf/all/reg2/tessdata";

        /// <summary>
        /// Read by the unidentified paths. An empty value skips the fallback, "0" sets boolPopUp so
        /// the window stays open, and any other value is used as a tbl_alarm_list id whose code is
        /// queued.
        /// </summary>
        string strLibraryLinkedID = "";
        /// <summary>
        /// Folder of the enhancer executable that SelectRecipe starts. Path.GetFullPath turns the
        /// joined path into an absolute one.
        /// </summary>
        string strEnhancerPath = "C:/ProgramData/MyInf/all/en2/";
        /// <summary>
        /// Written in parentheses before the text in every tbl_alarm data value, e.g. "(2)E1234".
        /// </summary>
        string strRecognizerNumber = "2";

        /// <summary>
        /// The constructor sets this to "Code", so matching starts with an exact alarm_code
        /// comparison.
        /// </summary>
        string strCompareBy = ""; // Text or Code
        /// <summary>
        /// When false, every unidentified capture queues strSecs_Code. When true, that push is
        /// skipped, and for a non-empty capture the strLibraryLinkedID fallback runs in its place.
        /// </summary>
        bool boolDontPushUnidentified;
        bool boolPopUp;


        /// <summary>
        /// Does the whole automatic run before the window is ever shown. The order matters: Process
        /// needs lstFile filled by Files, strSecs_Code loaded and strCompareBy set before it runs.
        /// </summary>
        public Form1()
        {
            InitializeComponent();

            Files();

            strCompareBy = "Code";

            string sql = "";

            DataTable dtSettings = new DataTable();
            DBClassLocal DBClsLocal = new DBClassLocal();

            sql = "SELECT * FROM tbl_settings";
            // Rows[0] throws if tbl_settings is empty, so the table needs at least one row with a
            // secs_code column.
            dtSettings = DBClsLocal.GetRecords(sql);

            strSecs_Code = dtSettings.Rows[0]["secs_code"].ToString();

            // int.Parse throws FormatException on an empty or non-numeric secs_code, so a bad
            // setting stops the program at startup.
            intSecs_Code = int.Parse(strSecs_Code);

            strReplaceTroubleshootText = "";
            strLibraryLinkedID = "";

            // system.ini is read relative to the working directory, and ReadAllLines throws if the
            // file is missing.
            string[] readText = File.ReadAllLines("system.ini");

            foreach (string s in readText)
            {
                // This is an ordinal prefix test, so any line starting with "ts" matches. A later
                // matching line overwrites an earlier one, which means the last one wins.
                if (s.StartsWith("ts", StringComparison.Ordinal))
                {
                    // Replace removes every "ts=" in the line, not only the prefix. For example,
                    // "ts=Retry|Abort" becomes "Retry|Abort".
                    strReplaceTroubleshootText = s.Replace("ts=", "");
                    
                }
            }

            // Both are reset before Process. boolPopUp only becomes true when strLibraryLinkedID
            // is "0".
            boolDontPushUnidentified = false;
            boolPopUp = false;
            // Process can end the program itself through SelectRecipe, in which case nothing after
            // this call runs.
            Process();

            if (boolPopUp == true)
            {
            }
            else if (boolPopUp == false)
            {
                // Exit ends the process from inside the constructor, so Application.Run in Main
                // never shows the form. Only a run that set boolPopUp leaves the window up for
                // btnLink_Click.
                System.Environment.Exit(0); 
            }
        }

        /// <summary>
        /// Manual run on a chosen file. It follows Process, but also strips the troubleshoot
        /// fragments read from system.ini.
        /// </summary>
        private void btOCR_Click(object sender, EventArgs e)
        {
            txtResult.Clear();

            if (openFileDialog.ShowDialog() == DialogResult.OK)
            {
                Bitmap image = new Bitmap(openFileDialog.FileName);

                string FileName = openFileDialog.FileName;

                // The relative "./tessdata" resolves against the working directory, unlike the
                // absolute folder that Process uses.
                TesseractEngine ocr = new TesseractEngine(@"./tessdata", "eng", EngineMode.TesseractOnly);
                var result = ocr.Process(image);
                txtResult.Text = result.GetText();

                string strTemp;

                strTemp = result.GetText();
                // GetText was read twice above, once for display and once into strTemp, and both
                // reads happen before the result, engine and image are disposed.
                result.Dispose();
                ocr.Dispose();
                image.Dispose();

                String replacement = " ";
                // The cleanup flattens the OCR text to one line. For example, "E1234\r\n(Load)\n"
                // trims to "E1234\r\n(Load)", becomes "E1234 (Load)" after the newline swaps, and
                // ends as "E1234 Load" once the parentheses are removed.
                string strErase = strTemp.Trim().Replace("\r\n", replacement)
                                   .Replace("\n", replacement).Replace("\r", replacement);
                // The regex turns tabs into spaces; CR and LF were already replaced by the chain
                // above.
                strErase = Regex.Replace(strErase.Trim(), @"\t|\n|\r", " ");
                strErase = strErase.Replace('\r', '\n');
                strErase = strErase.Replace(Environment.NewLine, " ");
                // Two fixed phrases are cut out. The leading double space in the first and the
                // trailing double space in the second must match exactly, or the phrase stays in
                // place.
                strErase = strErase.Replace("  L Load/Unload Wafer", "");
                strErase = strErase.Replace("LPiC Loader  ", "");

                // Empty entries are dropped, so "Retry||Abort" yields two fragments and an empty
                // ts value yields none. Because this runs before the parentheses are removed, a
                // fragment must match the text with its parentheses still in place.
                string[] StringList = strReplaceTroubleshootText.Split(new char[] { '|' }, StringSplitOptions.RemoveEmptyEntries);

                foreach (string s in StringList)
                {
                    strErase = strErase.Replace(s, "");
                }

                strErase = strErase.Replace("(", "");
                strErase = strErase.Replace(")", "");

                // Only one trailing space is cut. On an empty string, Substring(-1) throws and the
                // catch leaves strErase empty, which the empty branch below then handles.
                try
                {
                    if (strErase.Substring(strErase.Length - 1) == " ")
                    {
                        strErase = strErase.Remove(strErase.Length - 1);
                    }
                    if (strErase.Substring(strErase.Length - 1) == "\r")
                    {
                        strErase = strErase.Remove(strErase.Length - 1);
                    }

                }
                catch
                {
                }

                txtResult.Text = strErase;

                // An empty result means nothing was read. SelectRecipe gets the first chance to
                // retry with another enhancer recipe before the capture is logged as unidentified.
                if (strErase == "")
                {
                    // A value of 1 means a recipe was applied, and SelectRecipe has normally
                    // already exited the program by then.
                    if (SelectRecipe() == 1)
                    {
                        return;
                    }

                    if (boolDontPushUnidentified == false)
                    {
                        // Sends the label "<secs_code>,1" with an empty body to the local private
                        // queue sendalarm.
                        PushMessage(strSecs_Code + ",1", "", @".\private$\sendalarm");

                    }

                    string sql;
                    DataTable dtAlarmList = new DataTable();
                    DBClassLocal DBClsLocal = new DBClassLocal();

                    // Date and time are formatted from the local clock into separate yyyy-MM-dd
                    // and HH:mm:ss text values. The alarm column gets the fixed literal, and the
                    // other values are parameters. Here data takes txtResult.Text, which equals
                    // strErase at this point.
                    sql = "insert into tbl_alarm (alarm_code, alarm, file, data, date, time) values (";
                    sql = sql + "@alarm_code, ";
                    sql = sql + "'" + "Unidentified ERROR" + "', ";
                    sql = sql + "@file, ";
                    sql = sql + "@data, ";
                    sql = sql + "'" + DateTime.Now.ToString("yyyy-MM-dd") + "', ";
                    sql = sql + "'" + DateTime.Now.ToString("HH:mm:ss") + "') ";
                    DBClsLocal.RunInsertDeleteUpdateQry(sql,
                        new MySqlParameter("@alarm_code", strSecs_Code),
                        new MySqlParameter("@file", FileName),
                        new MySqlParameter("@data", "(" + strRecognizerNumber + ")" + txtResult.Text.Trim()));

                    // In the empty branch this runs whatever boolDontPushUnidentified holds.
                    // Rows[0] throws if the linked id has no row.
                    if (strLibraryLinkedID != "")
                    {
                        if (strLibraryLinkedID != "0")
                        {
                            sql = "SELECT * FROM tbl_alarm_list where id = @id";
                            dtAlarmList = DBClsLocal.GetRecords(sql, new MySqlParameter("@id", strLibraryLinkedID));
                            PushMessage(dtAlarmList.Rows[0]["alarm_code_to_queue"].ToString() + ",1", "", @".\private$\sendalarm");
                        }
                        else if (strLibraryLinkedID == "0")
                        {
                            boolPopUp = true;
                        }
                    }
                }
                else
                {
                    DataTable dtAlarmList = new DataTable();
                    DBClassLocal DBClsLocal = new DBClassLocal();


                    string sql = "SELECT * FROM tbl_alarm_list";
                    dtAlarmList = DBClsLocal.GetRecords(sql);

                    txtResult.Text = strErase;

                    string sqlCompareBy = "";
                    string sqlCompareValue = "";

                    DBClassLocal DBClsLocal1 = new DBClassLocal();
                    // Code mode needs an exact alarm_code match. Text mode searches
                    // tbl_alarm_list_ref with LIKE and wildcards on both sides, so "E12" would
                    // match "XE123".
                    if (strCompareBy == "Code")
                    {
                        sqlCompareBy = "select * from tbl_alarm_list where alarm_code = @compare_value";
                        sqlCompareValue = strErase;
                    }
                    else if (strCompareBy == "Text")
                    {
                        sqlCompareBy = "select * from tbl_alarm_list_ref where alarm_string like @compare_value";
                        sqlCompareValue = "%" + strErase + "%";
                    }

                    dtAlarmList = DBClsLocal1.GetRecords(sqlCompareBy, new MySqlParameter("@compare_value", sqlCompareValue));
                    // Only the first returned row is used when several rows match.
                    if (dtAlarmList.Rows.Count > 0)
                    {
                        // The label is the row's alarm_code_to_queue plus ",1", e.g. "A17,1".
                        PushMessage(dtAlarmList.Rows[0]["alarm_code_to_queue"].ToString() + ",1", "", @".\private$\sendalarm");
                        sql = "insert into tbl_alarm (alarm_code, alarm, file, date, time, data) values (";
                        sql = sql + "@alarm_code, ";
                        sql = sql + "@alarm, ";
                        sql = sql + "@file, ";
                        sql = sql + "'" + DateTime.Now.ToString("yyyy-MM-dd") + "', ";
                        sql = sql + "'" + DateTime.Now.ToString("HH:mm:ss") + "', ";
                        sql = sql + "@data) ";
                        // On a direct match, the OCR text itself is stored as both alarm_code and
                        // alarm. The column list here ends in data, but the named parameters keep
                        // the values aligned.
                        DBClsLocal.RunInsertDeleteUpdateQry(sql,
                            new MySqlParameter("@alarm_code", strErase),
                            new MySqlParameter("@alarm", strErase),
                            new MySqlParameter("@file", FileName),
                            new MySqlParameter("@data", "(" + strRecognizerNumber + ")" + strErase));
                        boolPopUp = false;
                    }
                    else
                    {
                        // The second lookup uses the learned library. Exact captured_string rows,
                        // written by btnLink_Click or by the linked-id branch below, map the OCR
                        // text to tbl_alarm_list ids.
                        sqlCompareBy = "select * from tbl_alarm_list where id in ";
                        sqlCompareBy = sqlCompareBy + "(select link_to_alarm_id from tbl_capturing_library where captured_string = @captured_string)";

                        dtAlarmList = DBClsLocal1.GetRecords(sqlCompareBy, new MySqlParameter("@captured_string", strErase));

                        if (dtAlarmList.Rows.Count > 0)
                        {
                            PushMessage(dtAlarmList.Rows[0]["alarm_code_to_queue"].ToString() + ",1", "", @".\private$\sendalarm");
                            sql = "insert into tbl_alarm (alarm_code, alarm, file, data, date, time) values (";
                            sql = sql + "@alarm_code, ";
                            sql = sql + "@alarm, ";
                            sql = sql + "@file, ";
                            sql = sql + "@data, ";
                            sql = sql + "'" + DateTime.Now.ToString("yyyy-MM-dd") + "', ";
                            sql = sql + "'" + DateTime.Now.ToString("HH:mm:ss") + "') ";
                            // Unlike a direct match, this records the library alarm's own code and
                            // alarm_string rather than the OCR text.
                            DBClsLocal.RunInsertDeleteUpdateQry(sql,
                                new MySqlParameter("@alarm_code", dtAlarmList.Rows[0]["alarm_code_to_queue"].ToString()),
                                new MySqlParameter("@alarm", dtAlarmList.Rows[0]["alarm_string"].ToString()),
                                new MySqlParameter("@file", FileName),
                                new MySqlParameter("@data", "(" + strRecognizerNumber + ")" + strErase));
                            boolPopUp = false;
                        }
                        else
                        {
                            // Reached only when neither lookup matched. Either the unidentified
                            // code is queued, or, with pushing turned off, the linked-id fallback
                            // decides what happens.
                            if (boolDontPushUnidentified == false)
                            {
                                PushMessage(strSecs_Code + ",1", "", @".\private$\sendalarm");
                            }
                            else
                            {
                                if (strLibraryLinkedID != "")
                                {
                                    if (strLibraryLinkedID != "0")
                                    {
                                        sql = "SELECT * FROM tbl_alarm_list where id = @id";
                                        dtAlarmList = DBClsLocal.GetRecords(sql, new MySqlParameter("@id", strLibraryLinkedID));
                                        PushMessage(dtAlarmList.Rows[0]["alarm_code_to_queue"].ToString() + ",1", "", @".\private$\sendalarm");

                                        sqlCompareBy = "insert into tbl_capturing_library (captured_string, link_to_alarm_id) values (";
                                        sqlCompareBy = sqlCompareBy + "@captured_string, ";
                                        sqlCompareBy = sqlCompareBy + "@link_to_alarm_id) ";
                                        // Stores the new string-to-id link, so the next identical
                                        // capture matches in the library lookup without help.
                                        DBClsLocal1.RunInsertDeleteUpdateQry(sqlCompareBy,
                                            new MySqlParameter("@captured_string", txtResult.Text),
                                            new MySqlParameter("@link_to_alarm_id", strLibraryLinkedID));
                                        boolPopUp = false;
                                    }
                                    else if (strLibraryLinkedID == "0")
                                    {
                                        boolPopUp = true;
                                    }
                                }

                            }

                            // This insert runs for every unmatched capture, whether or not a code
                            // was queued above. An unidentified row is therefore logged even when
                            // the linked id was used.
                            sql = "insert into tbl_alarm (alarm_code, alarm, file, data, date, time) values (";
                            sql = sql + "@alarm_code, ";
                            sql = sql + "'" + "Unidentified ERROR" + "', ";
                            sql = sql + "@file, ";
                            sql = sql + "@data, ";
                            sql = sql + "'" + DateTime.Now.ToString("yyyy-MM-dd") + "', ";
                            sql = sql + "'" + DateTime.Now.ToString("HH:mm:ss") + "') ";
                            DBClsLocal.RunInsertDeleteUpdateQry(sql,
                                new MySqlParameter("@alarm_code", strSecs_Code),
                                new MySqlParameter("@file", FileName),
                                new MySqlParameter("@data", "(" + strRecognizerNumber + ")" + strErase));
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Throws if the folder is missing. lstFile is sorted, so Process takes the last name,
        /// the newest.
        /// </summary>
        private void Files()
        {
            // GetFiles returns full paths, so lstFile sorts by the whole path text. An empty
            // folder leaves the list empty, and Process then fails when it reads the last item.
            string[] files = System.IO.Directory.GetFiles(strSourcePath, "*.jpg");

            foreach (string file in files)
            {
                lstFile.Items.Add(file);
            }
        }

        /// <summary>
        /// Returns true only when the text has no lowercase letter and every character is a letter
        /// or digit. For example, "E12A" passes while "e12" and "E-12" fail; an empty string
        /// passes.
        /// </summary>
        public static bool IsAllLettersOrDigits(string s)
        {
            if (s.Any(char.IsLower))
            {
                return false;
            }

            foreach (char c in s)
                if (!char.IsLetterOrDigit(c))
                    return false;

            return true;
        }

        /// <summary>
        /// Works through tbl_enhancer_recipe one untried row per call. It copies that row's min and
        /// max into system.ini, marks the row tried, starts the enhancer and ends this program.
        /// With no untried rows it changes nothing and returns 0, so the caller goes on to log the
        /// capture as unidentified.
        /// </summary>
        private int SelectRecipe()
        {
            int intCancel = 0;

            string[] lines;

            List<string> arrText = new List<string>();

            // The whole file is read into memory and the stream is closed before the same file is
            // rewritten below.
            using (FileStream fs = new FileStream("system.ini", FileMode.Open, FileAccess.Read))
            {
                using (StreamReader sr = new StreamReader(fs, Encoding.UTF8))
                {
                    string line;
                    while ((line = sr.ReadLine()) != null)
                    {
                        arrText.Add(line);
                    }
                }
            }

            lines = arrText.ToArray();

            string sql;

            sql = "";

            DataTable dtEnhancerRecipe = new DataTable();

            DBClassLocal DBClsLocal = new DBClassLocal();

            sql = "select * from tbl_enhancer_recipe where tried = 0";
            dtEnhancerRecipe = DBClsLocal.GetRecords(sql);

            // Only the first untried row in the query result is applied on each call.
            if (dtEnhancerRecipe.Rows.Count > 0)
            {
                // The fifth and sixth entries are overwritten as min= and max=. The file needs at
                // least nine lines for the writes below, and any lines after the ninth are not
                // written back.
                lines[4] = "min=" + dtEnhancerRecipe.Rows[0]["min"].ToString();
                lines[5] = "max=" + dtEnhancerRecipe.Rows[0]["max"].ToString();

                using (StreamWriter outputFile = new StreamWriter(@"system.ini"))
                {
                    outputFile.WriteLine(lines[0]);
                    outputFile.WriteLine(lines[1]);
                    outputFile.WriteLine(lines[2]);
                    outputFile.WriteLine(lines[3]);
                    outputFile.WriteLine(lines[4]);
                    outputFile.WriteLine(lines[5]);
                    outputFile.WriteLine(lines[6]);
                    outputFile.WriteLine(lines[7]);
                    outputFile.WriteLine(lines[8]);
                }

                // The id is concatenated into the SQL text. Marking the row tried is what moves
                // the next empty capture on to the following recipe.
                sql = "update tbl_enhancer_recipe set tried = '1' where id = " + dtEnhancerRecipe.Rows[0]["id"].ToString();
                DBClsLocal.RunInsertDeleteUpdateQry(sql);

                // The enhancer is started as a separate process from strEnhancerPath, and Exit
                // below ends this one without waiting for it.
                System.Diagnostics.Process.Start(Path.GetFullPath(strEnhancerPath + "proImgEnhancer.exe"));

                System.Environment.Exit(0);

                intCancel = 1;

            }
            return intCancel;
        }

        /// <summary>
        /// Automatic counterpart of btOCR_Click for the last listed capture. The cleanup is the
        /// same except that no troubleshoot fragments are removed, and the path taken from lstFile
        /// is what tbl_alarm records as the file.
        /// </summary>
        private void Process()
        {
            string strTemp;

            // Items[Count - 1] throws when the folder held no jpg files.
            string strHolder = lstFile.Items[lstFile.Items.Count - 1].ToString();

            Bitmap image = new Bitmap(strHolder);
            // strResourcesPath must hold the eng language data for the engine to load.
            TesseractEngine ocr = new TesseractEngine(strResourcesPath, "eng", EngineMode.TesseractOnly);
            var result = ocr.Process(image);
            txtResult.Text = result.GetText();

            strTemp = result.GetText();
            result.Dispose();
            ocr.Dispose();
            image.Dispose();

            String replacement = " ";
            string strErase = strTemp.Trim().Replace("\r\n", replacement)
                               .Replace("\n", replacement).Replace("\r", replacement);
            strErase = Regex.Replace(strErase.Trim(), @"\t|\n|\r", " ");
            strErase = strErase.Replace('\r', '\n');
            strErase = strErase.Replace(Environment.NewLine, " ");
            strErase = strErase.Replace("  L Load/Unload Wafer", "");
            strErase = strErase.Replace("LPiC Loader  ", "");
            // The parentheses are removed here straight away, since no fragment removal comes in
            // between.
            strErase = strErase.Replace("(", "");
            strErase = strErase.Replace(")", "");


            try
            {
                if (strErase.Substring(strErase.Length - 1) == " ")
                {
                    strErase = strErase.Remove(strErase.Length - 1);
                }
                if (strErase.Substring(strErase.Length - 1) == "\r")
                {
                    strErase = strErase.Remove(strErase.Length - 1);
                }

            }
            catch
            {
            }

            txtResult.Text = strErase;

            if (strErase == "")
            {

                // The empty-result handling matches btOCR_Click, with strHolder as the recorded
                // file.
                if (SelectRecipe() == 1)
                {
                    return;
                }

                if (boolDontPushUnidentified == false)
                {
                    PushMessage(strSecs_Code + ",1", "", @".\private$\sendalarm");

                }

                DataTable dtAlarmList = new DataTable();
                DBClassLocal DBClsLocal = new DBClassLocal();

                string sql;

                sql = "insert into tbl_alarm (alarm_code, alarm, file, data, date, time) values (";
                sql = sql + "@alarm_code, ";
                sql = sql + "'" + "Unidentified ERROR" + "', ";
                sql = sql + "@file, ";
                sql = sql + "@data, ";
                sql = sql + "'" + DateTime.Now.ToString("yyyy-MM-dd") + "', ";
                sql = sql + "'" + DateTime.Now.ToString("HH:mm:ss") + "') ";
                // data takes txtResult.Text, already set to strErase, so an empty read stores
                // "(2)" alone: "(" + "2" + ")" + "".
                DBClsLocal.RunInsertDeleteUpdateQry(sql,
                    new MySqlParameter("@alarm_code", strSecs_Code),
                    new MySqlParameter("@file", strHolder),
                    new MySqlParameter("@data", "(" + strRecognizerNumber + ")" + txtResult.Text.Trim()));
                
                if (strLibraryLinkedID != "")
                {
                    if (strLibraryLinkedID != "0")
                    {
                        sql = "SELECT * FROM tbl_alarm_list where id = @id";
                        dtAlarmList = DBClsLocal.GetRecords(sql, new MySqlParameter("@id", strLibraryLinkedID));
                        PushMessage(dtAlarmList.Rows[0]["alarm_code_to_queue"].ToString() + ",1", "", @".\private$\sendalarm");
                    }
                    else if (strLibraryLinkedID == "0")
                    {
                        boolPopUp = true;
                    }
                }
            }
            else
            {
                DataTable dtAlarmList = new DataTable();
                DBClassLocal DBClsLocal = new DBClassLocal();


                string sql = "SELECT * FROM tbl_alarm_list";
                dtAlarmList = DBClsLocal.GetRecords(sql);

                txtResult.Text = strErase;

                string sqlCompareBy = "";
                string sqlCompareValue = "";

                DBClassLocal DBClsLocal1 = new DBClassLocal();
                // The same two-stage lookup as btOCR_Click: first alarm_code or alarm_string, then
                // the capturing library.
                if (strCompareBy == "Code")
                {
                    sqlCompareBy = "select * from tbl_alarm_list where alarm_code = @compare_value";
                    sqlCompareValue = strErase;
                }
                else if (strCompareBy == "Text")
                {
                    sqlCompareBy = "select * from tbl_alarm_list_ref where alarm_string like @compare_value";
                    sqlCompareValue = "%" + strErase + "%";
                }

                dtAlarmList = DBClsLocal1.GetRecords(sqlCompareBy, new MySqlParameter("@compare_value", sqlCompareValue));
                if (dtAlarmList.Rows.Count > 0)
                {
                    PushMessage(dtAlarmList.Rows[0]["alarm_code_to_queue"].ToString() + ",1", "", @".\private$\sendalarm");
                    sql = "insert into tbl_alarm (alarm_code, alarm, file, date, time, data) values (";
                    sql = sql + "@alarm_code, ";
                    sql = sql + "@alarm, ";
                    sql = sql + "@file, ";
                    sql = sql + "'" + DateTime.Now.ToString("yyyy-MM-dd") + "', ";
                    sql = sql + "'" + DateTime.Now.ToString("HH:mm:ss") + "', ";
                    sql = sql + "@data) ";
                    DBClsLocal.RunInsertDeleteUpdateQry(sql,
                        new MySqlParameter("@alarm_code", strErase),
                        new MySqlParameter("@alarm", strErase),
                        new MySqlParameter("@file", strHolder),
                        new MySqlParameter("@data", "(" + strRecognizerNumber + ")" + strErase));
                    boolPopUp = false;
                }
                else
                {
                    sqlCompareBy = "select * from tbl_alarm_list where id in ";
                    sqlCompareBy = sqlCompareBy + "(select link_to_alarm_id from tbl_capturing_library where captured_string = @captured_string)";

                    dtAlarmList = DBClsLocal1.GetRecords(sqlCompareBy, new MySqlParameter("@captured_string", strErase));

                    if (dtAlarmList.Rows.Count > 0)
                    {
                        PushMessage(dtAlarmList.Rows[0]["alarm_code_to_queue"].ToString() + ",1", "", @".\private$\sendalarm");
                        sql = "insert into tbl_alarm (alarm_code, alarm, file, data, date, time) values (";
                        sql = sql + "@alarm_code, ";
                        sql = sql + "@alarm, ";
                        sql = sql + "@file, ";
                        sql = sql + "@data, ";
                        sql = sql + "'" + DateTime.Now.ToString("yyyy-MM-dd") + "', ";
                        sql = sql + "'" + DateTime.Now.ToString("HH:mm:ss") + "') ";
                        DBClsLocal.RunInsertDeleteUpdateQry(sql,
                            new MySqlParameter("@alarm_code", dtAlarmList.Rows[0]["alarm_code_to_queue"].ToString()),
                            new MySqlParameter("@alarm", dtAlarmList.Rows[0]["alarm_string"].ToString()),
                            new MySqlParameter("@file", strHolder),
                            new MySqlParameter("@data", "(" + strRecognizerNumber + ")" + strErase));
                        boolPopUp = false;
                    }
                    else
                    {
                        // For unmatched captures, strSecs_Code is queued when pushing is on.
                        // Otherwise a non-empty strLibraryLinkedID either names the alarm to queue
                        // and learn, or, when it is "0", keeps the window open.
                        if (boolDontPushUnidentified == false)
                        {
                            PushMessage(strSecs_Code + ",1", "", @".\private$\sendalarm");
                        }
                        else
                        {
                            if (strLibraryLinkedID != "")
                            {
                                if (strLibraryLinkedID != "0")
                                {
                                    sql = "SELECT * FROM tbl_alarm_list where id = @id";
                                    dtAlarmList = DBClsLocal.GetRecords(sql, new MySqlParameter("@id", strLibraryLinkedID));
                                    PushMessage(dtAlarmList.Rows[0]["alarm_code_to_queue"].ToString() + ",1", "", @".\private$\sendalarm");

                                    sqlCompareBy = "insert into tbl_capturing_library (captured_string, link_to_alarm_id) values (";
                                    sqlCompareBy = sqlCompareBy + "@captured_string, ";
                                    sqlCompareBy = sqlCompareBy + "@link_to_alarm_id) ";
                                    DBClsLocal1.RunInsertDeleteUpdateQry(sqlCompareBy,
                                        new MySqlParameter("@captured_string", txtResult.Text),
                                        new MySqlParameter("@link_to_alarm_id", strLibraryLinkedID));
                                    boolPopUp = false;
                                }
                                else if (strLibraryLinkedID == "0")
                                {
                                    boolPopUp = true;
                                }
                            }

                        }

                        // As in btOCR_Click, the unidentified row is written on every unmatched
                        // path.
                        sql = "insert into tbl_alarm (alarm_code, alarm, file, data, date, time) values (";
                        sql = sql + "@alarm_code, ";
                        sql = sql + "'" + "Unidentified ERROR" + "', ";
                        sql = sql + "@file, ";
                        sql = sql + "@data, ";
                        sql = sql + "'" + DateTime.Now.ToString("yyyy-MM-dd") + "', ";
                        sql = sql + "'" + DateTime.Now.ToString("HH:mm:ss") + "') ";
                        DBClsLocal.RunInsertDeleteUpdateQry(sql,
                            new MySqlParameter("@alarm_code", strSecs_Code),
                            new MySqlParameter("@file", strHolder),
                            new MySqlParameter("@data", "(" + strRecognizerNumber + ")" + strErase));
                    }
                }
            }
        }

        /// <summary>
        /// Sends one message to the System.Messaging queue at strQueuePath, with the alarm carried
        /// in the label and strMessage as the body. Every caller passes an empty body and a label
        /// such as "A17,1". The queue and the message are disposed after each send.
        /// </summary>
        private void PushMessage(string strLabel, string strMessage, string strQueuePath)
        {
            using (System.Messaging.MessageQueue oQ = new System.Messaging.MessageQueue(strQueuePath))
            using (System.Messaging.Message m = new System.Messaging.Message(strMessage))
            {
                oQ.Send(m, strLabel);
            }
        }

        /// <summary>
        /// Teaches the library. The current txtResult text is linked to the alarm id typed into
        /// txtLinkToAlarmCode and then looked up again through the same subquery Process uses, so a
        /// valid id yields an immediate queue push and a tbl_alarm row. Because btnLink is the
        /// form's AcceptButton, pressing Enter runs this too.
        /// </summary>
        private void btnLink_Click(object sender, EventArgs e)
        {
            string sql = "";

            DataTable dtAlarmList = new DataTable();
            DBClassLocal DBClsLocal = new DBClassLocal();

            DataTable dtTemp = new DataTable();
            // The recorded file is the last listed capture, the same one Process read.
            string strHolder = lstFile.Items[lstFile.Items.Count - 1].ToString();

            // Inserting the same string again adds another row, but the IN lookup still returns
            // each alarm once and row 0 is used.
            sql = "insert into tbl_capturing_library (captured_string, link_to_alarm_id) values (";
            sql = sql + "@captured_string, ";
            sql = sql + "@link_to_alarm_id) ";
            DBClsLocal.RunInsertDeleteUpdateQry(sql,
                new MySqlParameter("@captured_string", txtResult.Text),
                new MySqlParameter("@link_to_alarm_id", txtLinkToAlarmCode.Text));

            sql = "select * from tbl_alarm_list where id in ";
            sql = sql + "(select link_to_alarm_id from tbl_capturing_library where captured_string = @captured_string)";

            dtTemp = DBClsLocal.GetRecords(sql, new MySqlParameter("@captured_string", txtResult.Text));
            // An id with no row in tbl_alarm_list still leaves the library row in place, but
            // nothing is queued or logged.
            if (dtTemp.Rows.Count > 0)
            {
                PushMessage(dtTemp.Rows[0]["alarm_code_to_queue"].ToString() + ",1", "", @".\private$\sendalarm");
                sql = "insert into tbl_alarm (alarm_code, alarm, file, data, date, time) values (";
                sql = sql + "@alarm_code, ";
                sql = sql + "@alarm, ";
                sql = sql + "@file, ";
                sql = sql + "@data, ";
                sql = sql + "'" + DateTime.Now.ToString("yyyy-MM-dd") + "', ";
                sql = sql + "'" + DateTime.Now.ToString("HH:mm:ss") + "') ";
                DBClsLocal.RunInsertDeleteUpdateQry(sql,
                    new MySqlParameter("@alarm_code", dtTemp.Rows[0]["alarm_code_to_queue"].ToString()),
                    new MySqlParameter("@alarm", dtTemp.Rows[0]["alarm_string"].ToString()),
                    new MySqlParameter("@file", strHolder),
                    new MySqlParameter("@data", "(" + strRecognizerNumber + ")" + txtResult.Text));

            }

            txtLinkToAlarmCode.Text = "";

            // The program ends right after linking, whether or not the id matched, so each opened
            // window handles one capture.
            System.Environment.Exit(0);
        }

        /// <summary>
        /// Processes every listed capture in turn on the UI thread, creating one OCR engine per
        /// file. Non-empty text is copied into a relative alarm folder and logged in tbl_alarm,
        /// with the text as both code and alarm. Nothing is matched or queued, and empty reads are
        /// skipped but still advance the progress bar.
        /// </summary>
        private void btnStart_Click(object sender, EventArgs e)
        {
            // Maximum equals the item count, so after the last file Value reaches Maximum exactly.
            progressBar1.Maximum = lstFile.Items.Count;
            progressBar1.Value = 0;

            string sql;

            DataTable dtAlarmList = new DataTable();
            DBClassLocal DBClsLocal = new DBClassLocal();

            foreach (string item in lstFile.Items)
            {
                string strTemp;

                string strHolder = item;

                Bitmap image = new Bitmap(strHolder);
                // This loop loads its language data from a third tessdata folder, separate from
                // strResourcesPath.
                TesseractEngine ocr = new TesseractEngine(@"C:/ProgramData/MyInf/tessdata", "eng", EngineMode.TesseractOnly);
                var result = ocr.Process(image);
                txtResult.Text = result.GetText();

                strTemp = result.GetText();
                result.Dispose();
                ocr.Dispose();
                image.Dispose();

                String replacement = " ";
                string strErase = strTemp.Trim().Replace("\r\n", replacement)
                                   .Replace("\n", replacement).Replace("\r", replacement);
                strErase = Regex.Replace(strErase.Trim(), @"\t|\n|\r", " ");
                // Here CR maps to a space rather than LF, and the extra Replace below also turns
                // any remaining LF or CR into spaces.
                strErase = strErase.Replace('\r', ' ');
                strErase = strErase.Replace(Environment.NewLine, " ");
                strErase = strErase.Replace("  L Load/Unload Wafer", "");
                strErase = strErase.Replace("LPiC Loader  ", "");
                strErase = strErase.Replace("\n", " ").Replace("\r", " ");



                try
                {
                    if (strErase.Substring(strErase.Length - 1) == " ")
                    {
                        strErase = strErase.Remove(strErase.Length - 1);
                    }
                    if (strErase.Substring(strErase.Length - 1) == "\r")
                    {
                        strErase = strErase.Remove(strErase.Length - 1);
                    }

                }
                catch
                {
                }

                txtResult.Text = strErase;

                // Tests txtResult.Text, which was just set to strErase, so an empty read skips the
                // copy and the insert.
                if (txtResult.Text == "")
                {
                }
                else
                {
                    // File.Copy overwrites any existing file of the same name and throws if no
                    // alarm folder exists under the working directory.
                    string[] words = item.Split('\\', '/');

                    // Keeps only the last path segment, e.g. C:/Infinite/Alarm2/a.jpg becomes
                    // alarm/a.jpg.
                    System.IO.File.Copy(item, "alarm/" + words[words.Length - 1], true);
                    // The file column keeps the original source path, not the copy in the alarm
                    // folder.
                    sql = "insert into tbl_alarm (alarm_code, alarm, file, date, time, data) values (";
                    sql = sql + "@alarm_code, ";
                    sql = sql + "@alarm, ";
                    sql = sql + "@file, ";
                    sql = sql + "'" + DateTime.Now.ToString("yyyy-MM-dd") + "', ";
                    sql = sql + "'" + DateTime.Now.ToString("HH:mm:ss") + "', ";
                    sql = sql + "@data) ";
                    DBClsLocal.RunInsertDeleteUpdateQry(sql,
                        new MySqlParameter("@alarm_code", strErase),
                        new MySqlParameter("@alarm", strErase),
                        new MySqlParameter("@file", strHolder),
                        new MySqlParameter("@data", "(" + strRecognizerNumber + ")" + strErase));
                }
                // Advances once per listed file, empty or not.
                progressBar1.Value = progressBar1.Value + 1;
            }

            // Shown once, after every file has been handled.
            MessageBox.Show("Done");
        }
    }
}
