// Stand-in for a running LibreOffice reached through UNO: one open Writer document with its bookmarks,
// loaded from and saved to the JSON file named by the environment variable ADRESSEN_UNO_STANDIN
// (else UnoStandIn.json in the temp folder), e.g. {"Title":"Brief.odt","WindowHandle":0,"Bookmarks":{"Ort":""}}.
// No file means that the office runs without a document.
using System;
using System.Collections.Generic;
using System.IO;
using Newtonsoft.Json;
using unoidl.com.sun.star.awt;
using unoidl.com.sun.star.container;
using unoidl.com.sun.star.frame;
using unoidl.com.sun.star.lang;
using unoidl.com.sun.star.text;
using unoidl.com.sun.star.uno;

namespace uno.util.StandIn
{
    internal sealed class DocumentState
    {
        public string Title { get; set; } = string.Empty;
        public long WindowHandle { get; set; }
        public Dictionary<string, string> Bookmarks { get; set; } = new Dictionary<string, string>();

        internal static string FilePath => Environment.GetEnvironmentVariable("ADRESSEN_UNO_STANDIN") is string path && path.Length > 0
            ? path : Path.Combine(Path.GetTempPath(), "UnoStandIn.json");

        internal void Save() => File.WriteAllText(FilePath, JsonConvert.SerializeObject(this, Formatting.Indented));
    }

    internal sealed class ComponentContext : XComponentContext, XMultiComponentFactory
    {
        public XMultiComponentFactory getServiceManager() => this;

        public object createInstanceWithContext(string aServiceSpecifier, XComponentContext Context) => aServiceSpecifier == "com.sun.star.frame.Desktop"
            ? new Desktop() : throw new InvalidOperationException("Unbekannter Dienst: " + aServiceSpecifier);
    }

    internal sealed class Desktop : XDesktop, XFrame
    {
        private readonly TextDocument _document = File.Exists(DocumentState.FilePath)
            ? new TextDocument(JsonConvert.DeserializeObject<DocumentState>(File.ReadAllText(DocumentState.FilePath))) : null;

        public XComponent getCurrentComponent() => _document;
        public XFrame getCurrentFrame() => _document == null ? null : this;
        public XWindow getContainerWindow() => _document;
    }

    internal sealed class TextDocument : XComponent, XBookmarksSupplier, XNameAccess, XWindow, XWindowPeer, XSystemDependentWindowPeer
    {
        private readonly DocumentState _state;
        public TextDocument(DocumentState state) => _state = state;

        public XNameAccess getBookmarks() => this;
        public bool hasByName(string aName) => _state.Bookmarks.ContainsKey(aName);
        public Any getByName(string aName) => hasByName(aName)
            ? new Any(new Bookmark(_state, aName)) : throw new ArgumentException("Kein Lesezeichen " + aName);

        /// <summary>Only the Windows system type yields the window handle, as on Windows.</summary>
        public Any getWindowHandle(byte[] ProcessId, short SystemType) => SystemType == SystemDependent.SYSTEM_WIN32 ? new Any(_state.WindowHandle) : new Any();
    }

    internal sealed class Bookmark : XTextContent, XTextRange
    {
        private readonly DocumentState _state;
        private readonly string _name;
        public Bookmark(DocumentState state, string name) { _state = state; _name = name; }

        public XTextRange getAnchor() => this;

        /// <summary>As in Writer, the bookmark keeps spanning the text that replaces its content.</summary>
        public void setString(string aString)
        {
            _state.Bookmarks[_name] = aString;
            _state.Save();
        }
    }
}
