// Stands in for GstarCAD's .NET API (Gssoft.Gscad.ApplicationServices): the application object with its
// documents, system variables, partial menus and plug-in dialogs. Standard input feeds the Editor and the
// host's command line; modeless forms are kept alive by pumping window messages while input is awaited.
using System;
using System.Collections;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using Gssoft.Gscad.DatabaseServices;
using Gssoft.Gscad.EditorInput;

namespace Gssoft.Gscad.ApplicationServices.Core
{
    public class Application
    {
        protected Application() { }
        public static ApplicationServices.DocumentCollection DocumentManager { get; } = new ApplicationServices.DocumentCollection();

        private static readonly Dictionary<string, object> vars = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        private static string Home => Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Gscad");

        /// <summary>The few variables callers read: version, support and roaming folders (created on first use), drawing name.</summary>
        public static object GetSystemVariable(string name)
        {
            var doc = DocumentManager.MdiActiveDocument;
            switch ((name ?? "").ToUpperInvariant())
            {
                case "ACADVER": return vars.TryGetValue(name, out var v) ? v : "24.0s (Gscad stand-in)";
                case "ACADPREFIX": return vars.TryGetValue(name, out v) ? v : Directory.CreateDirectory(Path.Combine(Home, "Support")).FullName + Path.DirectorySeparatorChar + ";";
                case "ROAMABLEROOTPREFIX": case "LOCALROOTPREFIX": return vars.TryGetValue(name, out v) ? v : Directory.CreateDirectory(Home).FullName + Path.DirectorySeparatorChar;
                case "MENUNAME": return vars.TryGetValue(name, out v) ? v : Path.Combine(Home, "Support", "gcad");
                case "DWGNAME": return Path.GetFileName(doc.Name);
                case "DWGPREFIX": return (Path.GetDirectoryName(Path.GetFullPath(doc.Name)) ?? "") + Path.DirectorySeparatorChar;
                case "CLAYER": return doc.Database.Clayer;
                case "EXTMIN": return doc.Database.Extmin;
                case "EXTMAX": return doc.Database.Extmax;
            }
            if (vars.TryGetValue(name, out var value)) return value;
            throw new GscadException("eInvalidInput");
        }

        public static void SetSystemVariable(string name, object value)
        {
            // Any other name is stored as given, with no check that the variable exists or is
            // writable, unlike the host, which rejects unknown or read-only variables.
            if (string.Equals(name, "CLAYER", StringComparison.OrdinalIgnoreCase)) DocumentManager.MdiActiveDocument.Database.Clayer = Convert.ToString(value);
            else vars[name] = value;
        }

        /// <summary>
        /// Does nothing here, where the host redraws the screen.
        /// </summary>
        public static void UpdateScreen() { }
        /// <summary>
        /// Writes the message to standard output instead of showing a dialog.
        /// </summary>
        public static void ShowAlertDialog(string message) => Console.WriteLine(message);
    }
}

namespace Gssoft.Gscad.ApplicationServices
{
    public class Application : Core.Application
    {
        protected Application() { }
        internal static readonly List<string> PartialMenus = new List<string>();

        /// <summary>
        /// Only records the path and prints a line; no menu is actually loaded or shown.
        /// </summary>
        public static void LoadPartialMenu(string menuFile)
        {
            if (!File.Exists(menuFile)) throw new GscadException("eFileNotFound: " + menuFile);
            if (!PartialMenus.Contains(menuFile)) PartialMenus.Add(menuFile);
            Console.WriteLine("\nMenu loaded: " + menuFile);
        }

        public static bool UnloadPartialMenu(string menuFile) => PartialMenus.Remove(menuFile);

        public static void ShowModelessDialog(Form formToShow) => ShowModelessDialog(null, formToShow);
        public static void ShowModelessDialog(IWin32Window owner, Form formToShow)
        {
            HostInput.PumpForms = true;
            if (owner == null) formToShow.Show(); else formToShow.Show(owner);
        }

        public static DialogResult ShowModalDialog(Form formToShow) => formToShow.ShowDialog();
        public static DialogResult ShowModalDialog(IWin32Window owner, Form formToShow) => formToShow.ShowDialog(owner);
        /// <summary>
        /// persist is ignored; the host uses it to keep the dialog's size and position.
        /// </summary>
        public static DialogResult ShowModalDialog(IWin32Window owner, Form formToShow, bool persist) => formToShow.ShowDialog(owner);
    }

    public sealed class DocumentCollection : IEnumerable<Document>
    {
        private readonly List<Document> docs = new List<Document>();
        private Document active;

        /// <summary>The active drawing; an empty one is made when none was opened.</summary>
        public Document MdiActiveDocument
        {
            // Unlike the host, which gives null when no drawing is open, this makes and activates
            // an empty drawing.
            get => active ?? (active = Add(""));
            set { active = value; if (value != null && !docs.Contains(value)) docs.Add(value); }
        }
        public int Count => docs.Count;

        /// <summary>A new empty drawing, made active.</summary>
        public Document Add(string templateFileName)
        {
            // templateFileName is ignored: every new drawing starts from the default database.
            var d = new Document(new Database(true, false), "Drawing" + (docs.Count + 1) + ".dwg");
            docs.Add(d); active = d; return d;
        }

        /// <summary>Opens a DXF drawing (read with Database.DxfIn) and makes it active.</summary>
        public Document Open(string fileName) => Open(fileName, false);
        /// <summary>
        /// Only DXF is read, and forReadOnly is ignored.
        /// </summary>
        public Document Open(string fileName, bool forReadOnly)
        {
            var db = new Database(false, true);
            db.DxfIn(fileName, null);
            var d = new Document(db, fileName);
            docs.Add(d); active = d; return d;
        }

        public IEnumerator<Document> GetEnumerator() => docs.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public sealed class Document
    {
        internal Document(Database db, string name) { Database = db; Name = name; Editor = new Editor(this); }
        public Database Database { get; }
        public Editor Editor { get; }
        public string Name { get; internal set; }
        public bool IsActive => Core.Application.DocumentManager.MdiActiveDocument == this;
        /// <summary>
        /// Locks do nothing here: the arguments are ignored and disposing releases nothing.
        /// </summary>
        public DocumentLock LockDocument() => new DocumentLock();
        public DocumentLock LockDocument(DocumentLockMode mode, string globalCommandName, string localCommandName, bool promptIfFails) => new DocumentLock();
    }

    public enum DocumentLockMode { NotLocked = 0, Read = 1, ProtectedAutoWrite = 2, AutoWrite = 4, Write = 8, ExclusiveWrite = 16 }

    /// <summary>Locks nest freely: the stand-in has one user and one thread.</summary>
    public sealed class DocumentLock : IDisposable
    {
        public void Dispose() { }
    }

    /// <summary>Lines of standard input, read on a background thread so forms can be pumped while waiting.</summary>
    internal static class HostInput
    {
        private static BlockingCollection<string> lines;
        private static System.IO.TextReader source;
        internal static volatile bool PumpForms;
        internal static bool Echo = Console.IsInputRedirected;

        internal static string ReadLine()
        {
            if (lines == null || source != Console.In)
            {
                // (again when Console.SetIn gave another reader, e.g. in a test)
                var queue = lines = new BlockingCollection<string>();
                var reader = source = Console.In;
                var t = new Thread(() => { string l; while ((l = reader.ReadLine()) != null) queue.Add(l); queue.CompleteAdding(); }) { IsBackground = true };
                t.Start();
            }
            Console.Out.Flush();
            while (true)
            {
                if (lines.TryTake(out var l, PumpForms ? 15 : 200))
                {
                    if (Echo) Console.WriteLine(l);
                    return l;
                }
                if (lines.IsCompleted) return null;
                if (PumpForms) System.Windows.Forms.Application.DoEvents();
            }
        }
    }
}
