// Stand-in for the uno / unoidl types of LibreOffice's .NET bridge (cli_basetypes, cli_uretypes,
// cli_oootypes, cli_cppuhelper), which can't be had here: only the types and members that LibreHelper
// (LibreHelper/src/Program.cs) uses. Bootstrap.bootstrap() connects to the modelled office in Office.cs.
namespace uno
{
    public struct Any
    {
        private readonly object _value;
        public Any(object value) => _value = value;
        public object Value => _value;
        public bool hasValue() => _value != null;
    }
}

namespace uno.util
{
    public static class Bootstrap
    {
        /// <summary>
        /// Real UNO bootstrapping starts or finds an office process and connects to it; this stub
        /// returns a new in-process context backed by the JSON document model instead.
        /// </summary>
        public static unoidl.com.sun.star.uno.XComponentContext bootstrap() => new StandIn.ComponentContext();
    }
}

namespace unoidl.com.sun.star.uno
{
    public interface XComponentContext { lang.XMultiComponentFactory getServiceManager(); }
}

namespace unoidl.com.sun.star.lang
{
    public interface XMultiComponentFactory { object createInstanceWithContext(string aServiceSpecifier, uno.XComponentContext Context); }
    public interface XComponent { }
    public static class SystemDependent { public const short SYSTEM_WIN32 = 1; }
}

namespace unoidl.com.sun.star.frame
{
    public interface XDesktop
    {
        lang.XComponent getCurrentComponent();
        XFrame getCurrentFrame();
    }
    public interface XFrame { awt.XWindow getContainerWindow(); }
}

namespace unoidl.com.sun.star.awt
{
    public interface XWindow { }
    public interface XWindowPeer { }
    public interface XSystemDependentWindowPeer { global::uno.Any getWindowHandle(byte[] ProcessId, short SystemType); }
}

namespace unoidl.com.sun.star.container
{
    public interface XNameAccess
    {
        global::uno.Any getByName(string aName);
        bool hasByName(string aName);
    }
}

namespace unoidl.com.sun.star.text
{
    public interface XBookmarksSupplier { container.XNameAccess getBookmarks(); }
    public interface XTextContent { XTextRange getAnchor(); }
    public interface XTextRange { void setString(string aString); }
}
