// Stand-in for DevExpress document controls (ASPxSpreadsheet, ASPxRichEdit: show the opened file's name and text or size), ASPxHtmlEditor (a <textarea> posting its HTML) and ASPxGaugeControl (shows its value).
using System;
using System.Collections.Specialized;
using System.Globalization;
using System.IO;
using System.Text;
using System.Web.UI;

namespace DevExpress.Web.Internal
{
    // Shows a loaded document: its name and, for text content, the text; otherwise its size.
    // Kept in view state, so the document stays shown across postbacks.
    public abstract class DocumentControlBase : ASPxWebControl
    {
        /// <summary>
        /// Unlike DevExpress, where Open loads the file into an editable workbook or rich-text
        /// document, this stub reads the whole file and keeps only its name, its byte count and,
        /// when the first 8192 bytes contain no zero byte, its text decoded as UTF-8 (a byte-order
        /// mark picks another encoding).
        /// </summary>
        public void Open(string path)
        {
            byte[] bytes = File.ReadAllBytes(path);
            ViewState["DocName"] = Path.GetFileName(path);
            ViewState["DocSize"] = bytes.LongLength;
            ViewState["DocText"] = IsText(bytes) ? Decode(bytes) : null;
        }

        internal static bool IsText(byte[] bytes)
        {
            int n = Math.Min(bytes.Length, 8192);
            for (int i = 0; i < n; i++) if (bytes[i] == 0) return false;
            return true;
        }

        internal static string Decode(byte[] bytes)
        {
            using (StreamReader reader = new StreamReader(new MemoryStream(bytes), Encoding.UTF8, true))
                return reader.ReadToEnd();
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            string name = (string)ViewState["DocName"];
            if (name == null) return;
            RenderDocument(writer, name, (string)ViewState["DocText"], (long)ViewState["DocSize"]);
        }

        internal static void RenderDocument(HtmlTextWriter writer, string name, string text, long size)
        {
            writer.AddAttribute(HtmlTextWriterAttribute.Class, "dxDocumentName");
            writer.RenderBeginTag(HtmlTextWriterTag.Div);
            writer.WriteEncodedText(name);
            writer.RenderEndTag();
            if (text != null)
            {
                // Written without the writer's indentation, which would change the text.
                writer.WriteBeginTag("pre");
                writer.Write(HtmlTextWriter.TagRightChar);
                writer.WriteEncodedText(text);
                writer.WriteEndTag("pre");
            }
            else
            {
                writer.RenderBeginTag(HtmlTextWriterTag.Div);
                writer.WriteEncodedText(size.ToString(CultureInfo.InvariantCulture) + " bytes");
                writer.RenderEndTag();
            }
        }
    }
}

namespace DevExpress.Web.ASPxSpreadsheet
{
    public class ASPxSpreadsheet : DevExpress.Web.Internal.DocumentControlBase { }
}

namespace DevExpress.Web.ASPxRichEdit
{
    public class ASPxRichEdit : DevExpress.Web.Internal.DocumentControlBase { }
}

namespace DevExpress.Web.ASPxHtmlEditor
{
    // A <textarea> holding the HTML source. Posting markup needs ValidateRequest="false" on the
    // page (ASP.NET request validation rejects form values that look like HTML).
    public class ASPxHtmlEditor : ASPxWebControl, IPostBackDataHandler
    {
        public string Html
        {
            get { return (string)ViewState["Html"] ?? ""; }
            set { ViewState["Html"] = value; }
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID);
            writer.AddAttribute(HtmlTextWriterAttribute.Rows, "12");
            writer.AddStyleAttribute(HtmlTextWriterStyle.Width, "100%");
            if (!ASPxEdit.IsEnabledInTree(this)) writer.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled");
            writer.RenderBeginTag(HtmlTextWriterTag.Textarea);
            writer.WriteEncodedText(Html);
            writer.RenderEndTag();
        }

        bool IPostBackDataHandler.LoadPostData(string postDataKey, NameValueCollection postCollection)
        {
            string posted = postCollection[postDataKey];
            if (posted == null || posted == Html) return false;
            Html = posted;
            return true;
        }

        void IPostBackDataHandler.RaisePostDataChangedEvent() { }
    }
}

namespace DevExpress.Web.ASPxGauges
{
    public class ASPxGaugeControl : ASPxWebControl
    {
        public string Value
        {
            get { return (string)ViewState["Value"] ?? ""; }
            set { ViewState["Value"] = value; }
        }

        /// <summary>
        /// DevExpress draws the gauge as an image; this stub writes Value as encoded text in a
        /// span.
        /// </summary>
        protected override void RenderContents(HtmlTextWriter writer)
        {
            writer.AddAttribute(HtmlTextWriterAttribute.Class, "dxGaugeValue");
            writer.RenderBeginTag(HtmlTextWriterTag.Span);
            writer.WriteEncodedText(Value);
            writer.RenderEndTag();
        }
    }
}
