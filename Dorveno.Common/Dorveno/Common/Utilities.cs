/*
 * Reads and writes key/value settings in Dorveno.config, an XML file under BasePath\Data. Each
 * call loads the file fresh into a DataSet whose first table holds the key in column 0 and the
 * value in column 1. When a key is missing, the string and Boolean getters write the default back
 * through UpdateDorvenoConfig, so the file gains each newly requested key. UpdateDorvenoConfig
 * rewrites the whole file through a temporary file. The class also reports the assembly version
 * and logs exception chains through Log.
 */
using System;
using System.Data;
using System.Diagnostics.CodeAnalysis;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Configuration;

namespace Dorveno.Common
{
    public class Utilities : Dorveno.Common.RSBase
    {
        public Utilities()
        {

        }

        /// <summary>
        /// Only UpdateDorvenoConfig takes this lock, so writes within one process run one at a
        /// time; the getters read without it.
        /// </summary>
        private static readonly object DorvenoConfigLock = new object();

        /// <summary>
        /// Returns the trimmed value, or the default when the key is absent. Any error, such as a
        /// missing file or a file with no table, is logged and returns "".
        /// </summary>
        public static string GetDorvenoConfigStringValue(string key, string defaultValue)
        {
            string tempValue = "";
            bool foundKey = false;

            DataSet oConfig = new DataSet("RSConfigDataSet");
            string fileName = System.Configuration.ConfigurationManager.AppSettings["BasePath"] + @"\Data\Dorveno.config";

            try
            {
                oConfig.ReadXml(fileName);
                foreach (DataRow dr in oConfig.Tables[0].Rows)
                {
                    // Keys are compared case-sensitively, and the first matching row wins.
                    if (dr[0].ToString() == key)
                    {
                        tempValue = dr[1].ToString();
                        foundKey = true;
                        break;
                    }
                }

                if (!foundKey)
                {
                    // If this write fails, it logs and returns false, but the default is still
                    // returned to the caller.
                    UpdateDorvenoConfig(key, defaultValue);

                    tempValue = defaultValue;
                }

                return tempValue.Trim();
            }
            catch (Exception MyErr)
            {
                Log oLog = new Log();
                oLog.WriteEntry("Utilities.GetDorvenoConfigStringValue", "Exception", MyErr.Message);
                oLog.WriteEntry("Utilities.GetDorvenoConfigStringValue", "StackTrace", MyErr.StackTrace);
                oLog.Close();
                return "";
            }
        }

        /// <summary>
        /// Unlike the string getter, this has no try block, so a missing or empty config file
        /// throws to the caller. Only the exact value "1" counts as true; "true", "yes" or an empty
        /// value all give false.
        /// </summary>
        public static bool GetDorvenoConfigBooleanValue(string key, string defaultValue)
        {
            string returnValue;
            string tempValue = "";
            bool foundKey = false;

            DataSet oConfig = new DataSet("RSConfigDataSet");
            string fileName = System.Configuration.ConfigurationManager.AppSettings["BasePath"] + @"\Data\Dorveno.config";

            oConfig.ReadXml(fileName);
            foreach (DataRow dr in oConfig.Tables[0].Rows)
            {
                if (dr[0].ToString() == key)
                {
                    tempValue = dr[1].ToString();
                    foundKey = true;
                    break;
                }
            }

            if (!foundKey)
            {
                UpdateDorvenoConfig(key, defaultValue);

                tempValue = defaultValue;
            }

            if (tempValue.Length > 0)
            {
                if (tempValue == "1")
                {
                    returnValue = "True";
                }
                else
                {
                    returnValue = "False";
                }
            }
            else
            {
                returnValue = "False";
            }

            // returnValue is always "True" or "False" here, so the conversion cannot fail.
            return Convert.ToBoolean(returnValue);
        }

        /// <summary>
        /// Returns true after the file is rewritten. Returns false after logging any failure,
        /// including a missing file.
        /// </summary>
        public static bool UpdateDorvenoConfig(string ElementToUpdate, string NewValue)
        {
            DataSet oConfig = new DataSet("RSConfigDataSet");
            string fileName = System.Configuration.ConfigurationManager.AppSettings["BasePath"] + @"\Data\Dorveno.config";
            bool foundKey = false;

            try
            {
                lock (DorvenoConfigLock)
                {
                oConfig.ReadXml(fileName);

                foreach (DataRow dr in oConfig.Tables[0].Rows)
                {
                    if (dr[0].ToString() == ElementToUpdate)
                    {
                        dr[1] = NewValue;
                        foundKey = true;
                        break;
                    }
                }

                if (!foundKey)
                {
                    Log oLog = new Log();
                    oLog.WriteComment("Utilities.UpdateDorvenoConfig - Adding element: " + ElementToUpdate);
                    oLog.Close();

                    // A new key is added as a row at the end of the first table.
                    DataRow dr = oConfig.Tables[0].NewRow();
                    dr[0] = ElementToUpdate;
                    dr[1] = NewValue;
                    oConfig.Tables[0].Rows.Add(dr);
                }

                // The file is written to a temporary file that then replaces the original.
                string tempFileName = fileName + ".tmp";
                // The whole DataSet is written, so every existing row is kept alongside the
                // change.
                oConfig.WriteXml(tempFileName);
                // The null backup name means the replaced file is not kept as a copy.
                System.IO.File.Replace(tempFileName, fileName, null);
                }

                return true;
            }
            catch (Exception MyErr)
            {
                Log oLog = new Log();
                oLog.WriteEntry("Utilities.UpdateDorvenoConfig", "Exception", MyErr.Message);
                oLog.WriteEntry("Utilities.UpdateDorvenoConfig", "StackTrace", MyErr.StackTrace);
                oLog.Close();
                return false;
            }
        }

        /// <summary>
        /// Reads the TraceLog key using the same "1"-only rule as GetDorvenoConfigBooleanValue.
        /// Unlike that method, a missing key is not added and simply gives false.
        /// </summary>
        public static bool IsTraceLogOn()
        {
            string returnValue;
            string tempValue = "";

            DataSet oConfig = new DataSet("RSConfigDataSet");
            string fileName = System.Configuration.ConfigurationManager.AppSettings["BasePath"] + @"\Data\Dorveno.config";

            oConfig.ReadXml(fileName);

            foreach (DataRow dr in oConfig.Tables[0].Rows)
            {
                if (dr[0].ToString() == "TraceLog")
                {
                    tempValue = dr[1].ToString();
                    break;
                }
            }

            if (tempValue.Length > 0)
            {
                if (tempValue == "1")
                {
                    returnValue = "True";
                }
                else
                {
                    returnValue = "False";
                }
            }
            else
            {
                returnValue = "False";
            }

            return Convert.ToBoolean(returnValue);
        }

        [SuppressMessage("Microsoft.Reliability", "CA2000:DisposeObjectsBeforeLosingScope", Justification = "This is a utility function")]
        public static string GetDLLVersion()
        {
            int major = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Major;
            int minor = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Minor;
            int build = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Build;
            return Conversions.ToString(major) + "." + Conversions.ToString(minor) + "." + Conversions.ToString(build);
        }

        public static void LogExceptions(Exception MyException, string Comment, string pageName, string userLogin, string productName = "", string databaseType = "")
        {
            try
            {
                var innerError = "";
                var errInner = MyException.InnerException;
                // Passing the user, product and database selects that user's log file and fills in
                // the header if the file is new.
                Log log = new Log(userLogin, productName, databaseType);
                log.WriteComment(Comment);
                log.WriteEntry(pageName, "Exception Message", MyException.Message);
                log.WriteEntry(pageName, "Exception Source", MyException.Source);
                // This walks down to the innermost exception. Each level adds two line breaks, its
                // message, two more line breaks and its source. With no inner exception, the
                // "Inner Exception" entry is written with an empty value.
                while (errInner != null)
                {
                    innerError = innerError + string.Format("{0}{0}Inner Exception: {1}{0}{0}Source: {2}", "\r\n", errInner.Message, errInner.Source);
                    errInner = errInner.InnerException;
                }
                log.WriteEntry(pageName, "Inner Exception", innerError);
                log.WriteEntry(pageName, "StackTrace", MyException.StackTrace);
                log.Close();
            }
            catch (Exception MyErr)
            {

            }
        }
    }
}
