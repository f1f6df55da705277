/*
 * Appends timestamped diagnostic entries to a text log under the Data folder of the BasePath app
 * setting. The constructor calls GetFileName, which picks the path and records whether an
 * HttpContext exists. It then opens the file for appending and writes a header only when the file
 * is new. Each Write method adds the request page line when running in a web context, then a
 * timestamped comment line, then its data, and flushes at the end. Exceptions in the constructor
 * and in the Write methods are caught and discarded. Callers must call Close to release the file.
 */
using System;
using System.IO;
using System.Web;
using System.Web.Caching;
using System.Text;
using System.Diagnostics;
using System.Configuration;

namespace Dorveno.Common
{
    public class Log : Dorveno.Common.RSBase
    {
        /// <summary>
        /// This stays null if the constructor fails to open the path. After that, every Write call
        /// throws inside its own try and writes nothing.
        /// </summary>
        private StreamWriter _Writer;
        private string _FilePath;
        /// <summary>
        /// GetFileName sets this to true only when HttpContext.Current existed at construction. It
        /// controls the WebPage line and the request details in the header.
        /// </summary>
        private bool _IsWeb = false;
        /// <summary>
        /// This is captured once at construction. WriteWebPageLine and WriteSummaryEntry later read
        /// request data from it.
        /// </summary>
        private HttpContext _HttpContext;
        private string _userLogin = "";
        private string _productName = "";
        private string _databaseType = "";

        public Log(string userLogin = "", string productName = "", string databaseType = "")
        {
            try
            {
                _userLogin = userLogin;
                _productName = productName;
                _databaseType = databaseType;
                // The three fields above must be assigned first, because GetFileName builds the
                // name from _productName and _userLogin.
                _FilePath = GetFileName();
                if (File.Exists(_FilePath))
                {
                    _Writer = File.AppendText(_FilePath);
                }
                else
                {
                    _Writer = File.AppendText(_FilePath);
                    // The header is written only when this call created the file, so a reused file
                    // gets no new header.
                    WriteSummaryEntry();
                }
            }
            catch (Exception MyErr)
            {

            }
        }

        public void WriteEntry(string Comment, string DataLabel, string Data)
        {
            try
            {
                if (_IsWeb) WriteWebPageLine();
                WriteCommentLine(Comment);
                // An entry is the timestamp line, then "DataLabel=Data", then a blank line that
                // separates it from the next entry.
                _Writer.WriteLine(DataLabel + "=" + Data);
                _Writer.WriteLine();
                // Flushing after every entry puts it on disk even when Close is never called.
                _Writer.Flush();
            }
            catch (Exception MyErr)
            {

            }
        }

        public void WriteComment(string Comment)
        {
            try
            {
                if (_IsWeb) WriteWebPageLine();
                WriteCommentLine(Comment);
                _Writer.WriteLine();
                _Writer.Flush();
            }
            catch (Exception MyErr)
            {

            }
        }

        public void WriteStackTrace(string Comment, StackTrace StackTrace)
        {
            try
            {
                if (_IsWeb) WriteWebPageLine();
                WriteCommentLine(Comment);
                _Writer.WriteLine("StackTrace=");
                _Writer.WriteLine();
                // Each frame is written as a block of file, line and method. Without debug
                // symbols, GetFileName returns null and the line number is 0, so those fields are
                // written blank or as 0.
                for (int i = 0; (i <= StackTrace.FrameCount - 1); i = (i + 1))
                {
                    System.Diagnostics.StackFrame Frame = StackTrace.GetFrame(i);
                    _Writer.WriteLine("File: " + Frame.GetFileName());
                    _Writer.WriteLine("Line: " + Frame.GetFileLineNumber());
                    _Writer.WriteLine("Method: " + Frame.GetMethod().ToString());
                    _Writer.WriteLine();
                }
                _Writer.Flush();
            }
            catch (Exception MyErr)
            {

            }
        }

        public void WriteSummaryEntry()
        {
            try
            {
                string product = "";

                // With no product name, the first header line reads just "Trace Log for ".
                if (_productName.Length > 0)
                {
                    product = _productName;
                }

                _Writer.WriteLine("Trace Log for " + product);
                _Writer.WriteLine("Created on: " + System.DateTime.Now);
                
                if (_IsWeb)
                {
                    if (_userLogin.Length > 0)
                    {
                        _Writer.WriteLine("User=" + _userLogin);
                    }

                    // GetDLLVersion reports the version of the assembly that holds Utilities.
                    _Writer.WriteLine(product + " Version=" + Utilities.GetDLLVersion());
                    
                    if(_databaseType.Length > 0)
                    {
                        _Writer.WriteLine(product + " Database=" + _databaseType);
                    }

                    _Writer.WriteLine("");
                    _Writer.WriteLine("Server=" + _HttpContext.Request.ServerVariables["SERVER_NAME"]);
                    _Writer.WriteLine("IISVersion=" + _HttpContext.Request.ServerVariables["SERVER_SOFTWARE"]);
                    _Writer.WriteLine("Browser=" + _HttpContext.Request.ServerVariables["HTTP_USER_AGENT"]);
                }

                _Writer.WriteLine();
                _Writer.Flush();
            }
            catch (Exception MyErr)
            {

            }
        }

        public void Close()
        {
            // The null check covers a constructor that failed to open the file.
            if (_Writer != null)
            {
                _Writer.Close();
            }
        }

        /// <summary>
        /// For example, BasePath "C:\App", product "Shop" and user "user1" give
        /// "C:\App\Data\ShopLog_user1.txt". Outside a web request the name is Log_unknown.txt,
        /// whatever the product and user. A missing BasePath appends nothing, which leaves a path
        /// starting at "\Data\".
        /// </summary>
        private string GetFileName()
        {
            StringBuilder FilePath = new StringBuilder();

            FilePath.Append(System.Configuration.ConfigurationManager.AppSettings["BasePath"]);
            FilePath.Append("\\Data\\");

            _HttpContext = HttpContext.Current;

            if (_HttpContext == null)  // Non-Web App
            {
                FilePath.Append(@"Log_unknown.txt");
                _IsWeb = false;
            }
            else
            {
                if(_productName.Length > 0)
                {
                    FilePath.Append(_productName);
                }

                if (_userLogin.Length > 0)
                {
                    FilePath.Append(@"Log_");
                    FilePath.Append(_userLogin);
                    FilePath.Append(@".txt");
                }
                else
                {
                    FilePath.Append(@"Log_unknown.txt");
                }

                _IsWeb = true;
            }

            return FilePath.ToString();
        }

        private void WriteWebPageLine()
        {
            StringBuilder CurrentPage = new StringBuilder();
            CurrentPage.Append("WebPage=");
            // An example of the result is "WebPage=/orders.aspx?id=5". The "?" is added only when
            // the query string is not empty.
            CurrentPage.Append(_HttpContext.Request.ServerVariables["PATH_INFO"]);
            string QueryString = _HttpContext.Request.QueryString.ToString();
            if (QueryString.Length > 0)
            {
                CurrentPage.Append("?");
                CurrentPage.Append(QueryString);
            }
            _Writer.WriteLine(CurrentPage.ToString());
        }

        private void WriteCommentLine(string Comment)
        {
            // The timestamp uses DateTime's default string form for the current culture.
            _Writer.WriteLine(System.DateTime.Now + " - " + Comment);
        }
    }
}
