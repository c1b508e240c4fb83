// Stand-in for a browser engine of Mono's WinForms WebBrowser: the assembly "mono-webkit" whose
// Mono.WebKit.WebBrowser Mono.WebBrowser.Manager creates when MONO_BROWSER_ENGINE=webkit. It renders nothing:
// it keeps one document whose body holds what is set on it (InnerText, InnerHTML) and shows that body in a plain
// read-only text box in the control's window, text as it is, HTML as its text without tags (a table row or block
// element a line, cells tab-separated). Navigating to a file reads the file's text into the body, about:blank
// empties it; then the load events follow, on which WinForms makes WebBrowser.Document ready.
// Members no call reaches throw NotSupportedException or do nothing.
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Mono.WebBrowser;
using Mono.WebBrowser.DOM;

namespace Mono.WebKit
{
    public class WebBrowser : IWebBrowser, INavigation
    {
        /// <summary>
        /// The page is shown as plain text in a read-only text box instead of being rendered, as a
        /// browser engine would render it.
        /// </summary>
        readonly TextBox box = new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Vertical };
        readonly Document document;

        public WebBrowser() { document = new Document(new Element(box)); }

        public bool Load(IntPtr handle, int width, int height)
        {
            Control.FromHandle(handle).Controls.Add(box);
            Resize(width, height);
            return true;
        }

        public void Resize(int width, int height) => box.Size = new System.Drawing.Size(width, height);
        public IDocument Document => document;
        public INavigation Navigation => this;

        public void Go(string url)
        {
            var uri = new Uri(url);
            // All three load events fire synchronously before Go returns, whereas a browser engine
            // loads in the background and raises them later. A URL that is not a file leaves the
            // body empty instead of being fetched. A file's text is set as InnerText, so any HTML
            // markup in it is shown literally, not rendered.
            LoadStarted?.Invoke(this, new LoadStartedEventArgs(uri.AbsoluteUri, ""));
            document.Body.InnerText = uri.IsFile ? File.ReadAllText(uri.LocalPath) : "";
            LoadCommited?.Invoke(this, new LoadCommitedEventArgs(uri.AbsoluteUri));
            LoadFinished?.Invoke(this, new LoadFinishedEventArgs(uri.AbsoluteUri));
        }

        public event LoadStartedEventHandler LoadStarted;
        public event LoadCommitedEventHandler LoadCommited;
        public event LoadFinishedEventHandler LoadFinished;

        public void Shutdown() { }
        public void Activate() { }
        public void Deactivate() { }
        public void FocusIn(FocusOption focus) => throw Node.No;
        public void FocusOut() { }
        public void Render(byte[] data) => throw Node.No;
        public void Render(string html) => throw Node.No;
        public void Render(string html, string uri, string contentType) => throw Node.No;
        public void ExecuteScript(string script) => throw Node.No;
        public bool Initialized => throw Node.No;
        public IWindow Window => throw Node.No;
        public bool Offline { get => throw Node.No; set => throw Node.No; }
        /// <summary>
        /// Handlers added to these events are discarded, so key, mouse, alert, progress, status and
        /// navigation events never fire here, unlike a browser engine, which raises them as the
        /// page is used.
        /// </summary>
        public event NodeEventHandler KeyDown { add { } remove { } }
        public event NodeEventHandler KeyPress { add { } remove { } }
        public event NodeEventHandler KeyUp { add { } remove { } }
        public event NodeEventHandler MouseClick { add { } remove { } }
        public event NodeEventHandler MouseDoubleClick { add { } remove { } }
        public event NodeEventHandler MouseDown { add { } remove { } }
        public event NodeEventHandler MouseEnter { add { } remove { } }
        public event NodeEventHandler MouseLeave { add { } remove { } }
        public event NodeEventHandler MouseMove { add { } remove { } }
        public event NodeEventHandler MouseUp { add { } remove { } }
        public event EventHandler Focus { add { } remove { } }
        public event CreateNewWindowEventHandler CreateNewWindow { add { } remove { } }
        public event AlertEventHandler Alert { add { } remove { } }
        public event ProgressChangedEventHandler ProgressChanged { add { } remove { } }
        public event StatusChangedEventHandler StatusChanged { add { } remove { } }
        public event SecurityChangedEventHandler SecurityChanged { add { } remove { } }
        public event ContextMenuEventHandler ContextMenuShown { add { } remove { } }
        public event NavigationRequestedEventHandler NavigationRequested { add { } remove { } }

        /// <summary>
        /// History navigation, reload and stop throw NotSupportedException here, while a browser
        /// engine supports them.
        /// </summary>
        public bool Back() => throw Node.No;
        public bool Forward() => throw Node.No;
        public void Home() => throw Node.No;
        public void Reload() => throw Node.No;
        public void Reload(ReloadOption option) => throw Node.No;
        public void Stop() => throw Node.No;
        public void Go(int offset) => throw Node.No;
        public void Go(int offset, bool relative) => throw Node.No;
        public void Go(string url, LoadFlags flags) => throw Node.No;
        public bool CanGoBack => throw Node.No;
        public bool CanGoForward => throw Node.No;
        public int HistoryCount => throw Node.No;
    }

    /// <summary>The body: what is set on it is kept and shown in the text box.</summary>
    sealed class Element : Node, IElement
    {
        readonly TextBox box;
        string text = "", html = "";

        public Element(TextBox box) { this.box = box; }

        public string InnerText { get => text; set { text = value ?? ""; html = WebUtility.HtmlEncode(text); box.Text = text; } }
        public string InnerHTML { get => html; set { html = value ?? ""; text = Plain(html); box.Text = text; } }

        /// <summary>HTML as a browser shows its text: white space one space, a table row or block element a line,
        /// table cells tab-separated, other tags dropped (a line break a space), entities decoded.</summary>
        static string Plain(string html)
        {
            // Stands in for rendering by reducing the HTML to lines of text. For example,
            // "<tr><td>a</td><td>b</td></tr>" becomes "\n<td>a</td><td>b</td>\n" after the block
            // step, then "\n<td>a\t<td>b\t\n" after the cell step, then "\na\tb\t\n" once the
            // remaining tags are removed. Trimming and dropping empty lines leaves the single line
            // "a", tab, "b".
            var text = Regex.Replace(html, @"\s+", " ");
            text = Regex.Replace(text, @"</?(p|h[1-6]|div|tr|table|ul|ol|li|pre|body|html)\b[^>]*>", "\n", RegexOptions.IgnoreCase);
            text = Regex.Replace(text, @"</t[dh]>", "\t", RegexOptions.IgnoreCase);
            text = Regex.Replace(text, @"<br\b[^>]*>", " ", RegexOptions.IgnoreCase);
            text = WebUtility.HtmlDecode(Regex.Replace(text, "<[^>]*>", ""));
            return string.Join(Environment.NewLine, text.Split('\n').Select(l => l.Trim(' ', '\t')).Where(l => l.Length > 0));
        }

        public IElement AppendChild(IElement child) => throw No;
        public void Blur() => throw No;
        public void Focus() => throw No;
        public bool HasAttribute(string name) => throw No;
        public string GetAttribute(string name) => throw No;
        public IElementCollection GetElementsByTagName(string name) => throw No;
        public void ScrollIntoView(bool alignWithTop) => throw No;
        public void SetAttribute(string name, string value) => throw No;
        public IElementCollection All => throw No;
        public IElementCollection Children => throw No;
        public int ClientWidth => throw No;
        public int ClientHeight => throw No;
        public int ScrollHeight => throw No;
        public int ScrollWidth => throw No;
        public int ScrollLeft { get => throw No; set => throw No; }
        public int ScrollTop { get => throw No; set => throw No; }
        public int OffsetHeight => throw No;
        public int OffsetWidth => throw No;
        public int OffsetLeft => throw No;
        public int OffsetTop => throw No;
        public IElement OffsetParent => throw No;
        public string OuterText { get => throw No; set => throw No; }
        public string OuterHTML { get => throw No; set => throw No; }
        public string Style { get => throw No; set => throw No; }
        public int TabIndex { get => throw No; set => throw No; }
        public string TagName => throw No;
        public bool Disabled { get => throw No; set => throw No; }
        public Stream ContentStream => throw No;
    }

    /// <summary>The one document; only its body is kept.</summary>
    sealed class Document : Node, IDocument
    {
        public Document(Element body) { Body = body; }

        public IElement Body { get; }
        public IAttribute CreateAttribute(string name) => throw No;
        public IElement CreateElement(string tagName) => throw No;
        public IElement GetElementById(string id) => throw No;
        public IElement GetElement(int x, int y) => throw No;
        public IElementCollection GetElementsByTagName(string id) => throw No;
        public void Write(string text) => throw No;
        public string InvokeScript(string script) => throw No;
        public IElement Active => throw No;
        public string ActiveLinkColor { get => throw No; set => throw No; }
        public IElementCollection Anchors => throw No;
        public IElementCollection Applets => throw No;
        public string Background { get => throw No; set => throw No; }
        public string BackColor { get => throw No; set => throw No; }
        public string Charset { get => throw No; set => throw No; }
        public string Cookie { get => throw No; set => throw No; }
        public IElement DocumentElement => throw No;
        public IDocumentType DocType => throw No;
        public string Domain => throw No;
        public string ForeColor { get => throw No; set => throw No; }
        public IElementCollection Forms => throw No;
        public IElementCollection Images => throw No;
        public IDOMImplementation Implementation => throw No;
        public string LinkColor { get => throw No; set => throw No; }
        public IElementCollection Links => throw No;
        public IStylesheetList Stylesheets => throw No;
        public string Title { get => throw No; set => throw No; }
        public string Url => throw No;
        public string VisitedLinkColor { get => throw No; set => throw No; }
        public IWindow Window => throw No;
        public event EventHandler LoadStopped { add { } remove { } }
    }

    /// <summary>What a document and an element share as DOM nodes: nothing reaches it.</summary>
    abstract class Node : INode
    {
        internal static System.Exception No => new NotSupportedException("not in the browser-engine stand-in");

        public INode InsertBefore(INode child, INode refChild) => throw No;
        public INode ReplaceChild(INode child, INode oldChild) => throw No;
        public INode RemoveChild(INode child) => throw No;
        public INode AppendChild(INode child) => throw No;
        public void FireEvent(string eventName) => throw No;
        public void AttachEventHandler(string eventName, EventHandler handler) => throw No;
        public void DetachEventHandler(string eventName, EventHandler handler) => throw No;
        public void AttachEventHandler(string eventName, Delegate handler) => throw No;
        public void DetachEventHandler(string eventName, Delegate handler) => throw No;
        public IAttributeCollection Attributes => throw No;
        public INodeList ChildNodes => throw No;
        public INode FirstChild => throw No;
        public INode LastChild => throw No;
        public string LocalName => throw No;
        public INode Next => throw No;
        public IDocument Owner => throw No;
        public INode Parent => throw No;
        public INode Previous => throw No;
        public NodeType Type => throw No;
        public string Value { get => throw No; set => throw No; }
        public IntPtr AccessibleObject => throw No;
        public event NodeEventHandler Click { add { } remove { } }
        public event NodeEventHandler DoubleClick { add { } remove { } }
        public event NodeEventHandler KeyDown { add { } remove { } }
        public event NodeEventHandler KeyPress { add { } remove { } }
        public event NodeEventHandler KeyUp { add { } remove { } }
        public event NodeEventHandler MouseDown { add { } remove { } }
        public event NodeEventHandler MouseEnter { add { } remove { } }
        public event NodeEventHandler MouseLeave { add { } remove { } }
        public event NodeEventHandler MouseMove { add { } remove { } }
        public event NodeEventHandler MouseOver { add { } remove { } }
        public event NodeEventHandler MouseUp { add { } remove { } }
        public event NodeEventHandler OnFocus { add { } remove { } }
        public event NodeEventHandler OnBlur { add { } remove { } }
    }
}
