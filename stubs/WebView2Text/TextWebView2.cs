// Stand-in for the WebView2 browser (Microsoft.Web.WebView2.WinForms.WebView2) where WebView2 cannot
// create its browser, as under Mono, which has no WebView2 runtime. It asks for the page at its
// source over HTTP and shows the page's text in a read-only text box: headings and paragraphs one a
// line, table cells separated by tabs. It runs no script and follows no links; a page that refreshes
// itself (meta http-equiv="refresh") is asked for again at once.
using System;
using System.IO;
using System.Net;
using System.Text;
using System.Windows.Forms;
using HtmlAgilityPack;
using Microsoft.Web.WebView2.Core;

namespace WebView2Text
{
    public class TextWebView2 : TextBox
    {
        private Uri m_Source;
        private HttpWebRequest m_Request;

        public TextWebView2()
        {
            Multiline = true;
            ReadOnly = true;
            ScrollBars = ScrollBars.Both;
            WordWrap = false;
        }

        /// <summary>Raised on the window's thread once the page is shown or could not be had.</summary>
        public event EventHandler<TextNavigationCompletedEventArgs> NavigationCompleted;

        /// <summary>The user agent the page is asked for with.</summary>
        public string UserAgent { get; set; }

        /// <summary>The page's title, empty when it has none.</summary>
        public string DocumentTitle { get; private set; } = "";

        /// <summary>Setting it asks for the page; the text shows when it comes.</summary>
        public Uri Source
        {
            get { return m_Source; }
            set
            {
                Stop();
                m_Source = value;
                var request = (HttpWebRequest)WebRequest.Create(value);
                request.UserAgent = UserAgent;
                m_Request = request;
                request.BeginGetResponse(result => Received(request, result), null);
            }
        }

        /// <summary>Drops the page asked for; nothing is raised for it.</summary>
        public void Stop()
        {
            var request = m_Request;
            m_Request = null;
            request?.Abort();
        }

        private void Received(HttpWebRequest request, IAsyncResult result)
        {
            string page = null;
            int httpCode = 0;
            var status = CoreWebView2WebErrorStatus.Unknown;
            try
            {
                using (var response = (HttpWebResponse)request.EndGetResponse(result))
                using (var reader = new StreamReader(response.GetResponseStream()))
                {
                    httpCode = (int)response.StatusCode;
                    page = reader.ReadToEnd();
                }
            }
            catch (WebException ex)
            {
                var response = ex.Response as HttpWebResponse;
                if (response != null) httpCode = (int)response.StatusCode;
                if (ex.Status == WebExceptionStatus.Timeout) status = CoreWebView2WebErrorStatus.Timeout;
                else if (ex.Status == WebExceptionStatus.ConnectFailure) status = CoreWebView2WebErrorStatus.CannotConnect;
            }
            if (IsDisposed || !IsHandleCreated) return;
            BeginInvoke((MethodInvoker)delegate
            {
                if (m_Request != request) return;
                m_Request = null;
                var refresh = page != null && Show(page);
                NavigationCompleted?.Invoke(this, new TextNavigationCompletedEventArgs(page != null, status, httpCode));
                if (refresh && m_Request == null) Source = m_Source;
            });
        }

        /// <summary>Shows the page; whether it refreshes itself.</summary>
        private bool Show(string html)
        {
            var document = new HtmlAgilityPack.HtmlDocument();
            document.LoadHtml(html);
            var title = document.DocumentNode.SelectSingleNode("//title");
            DocumentTitle = title == null ? "" : HtmlEntity.DeEntitize(title.InnerText).Trim();
            var text = new StringBuilder();
            AppendText(document.DocumentNode.SelectSingleNode("//body") ?? document.DocumentNode, text);
            Text = text.ToString().Trim();
            return document.DocumentNode.SelectSingleNode("//meta[@http-equiv='refresh']") != null;
        }

        private static void AppendText(HtmlNode node, StringBuilder text)
        {
            switch (node.Name)
            {
                case "head": case "script": case "style": return;
                case "#text": if (string.IsNullOrWhiteSpace(node.InnerText)) return; text.Append(HtmlEntity.DeEntitize(node.InnerText).Replace('\n', ' ').Replace('\r', ' ')); return;
                case "br": text.Append("\r\n"); return;
                case "td": case "th": if (text.Length > 0 && text[text.Length - 1] != '\n') text.Append('\t'); break;
            }
            foreach (var child in node.ChildNodes) AppendText(child, text);
            switch (node.Name)
            {
                case "p": case "div": case "tr": case "table": case "li":
                case "h1": case "h2": case "h3": case "h4": case "h5": case "h6":
                    text.Append("\r\n"); break;
            }
        }
    }

    /// <summary>How a page asked for came back: shown, or the error and the HTTP status code.</summary>
    public class TextNavigationCompletedEventArgs : EventArgs
    {
        public TextNavigationCompletedEventArgs(bool isSuccess, CoreWebView2WebErrorStatus webErrorStatus, int httpStatusCode)
        {
            IsSuccess = isSuccess;
            WebErrorStatus = webErrorStatus;
            HttpStatusCode = httpStatusCode;
        }

        public bool IsSuccess { get; }

        public CoreWebView2WebErrorStatus WebErrorStatus { get; }

        public int HttpStatusCode { get; }
    }
}
