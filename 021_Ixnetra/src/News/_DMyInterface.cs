/*
 * Declares a dual COM interface under a fixed GUID, so it can be called through late-bound
 * IDispatch as well as through the vtable. Through it a caller reads a window handle, sets a
 * report, server, codebase and string flags, supplies a script, and reads back its errors, results
 * and load state.
 */
using System;
using System.Web;
using System.Web.Services;
using System.Runtime.InteropServices;
using System.Security.Cryptography.X509Certificates;
using System.Windows.Forms;

using System.Xml.XPath;
using System.Xml.Xsl;

using System.Xml.Serialization;


using System.Runtime.Remoting;


namespace News {
    [Guid("6D5435E3-2AA6-40d1-B282-DB257BD739C4")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface _DMyInterface
    {
        int hWnd { get; }

        string Report { get; set; }
        string Toolbar { get; set; }
        string Panels { get; set; }
        string TitleBar { get; set; }
        /// <summary>
        /// These Allow settings are typed as strings rather than booleans, so callers pass text
        /// across COM.
        /// </summary>
        string AllowSave { get; set; }
        string AllowSaveAs { get; set; }
        string AllowNew { get; set; }
        string AllowOpen { get; set; }
        string Server { get; set; }
        string Codebase { get; set; }

        void CheckDownloadAndInstall();
        string BrowseReport(string currentReport);

        string Script { get; set; }
        string ScriptErrors { get; }
        string ScriptResults { get; }
        string Loaded { get; }

        void Run();
    }
}
