// Stand-in for AutoCAD's Autodesk.AutoCAD.ApplicationServices (+ .Core): the application, its documents and
// the document collection; plus HostServices, the stand-in-only hooks the host program and the tests use.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;

namespace Autodesk.AutoCAD.ApplicationServices
{
    public static class HostServices
    {
        public static System.IO.TextReader Input = Console.In;
        public static System.IO.TextWriter Output = Console.Out;
        public static Queue<string> PendingCommands = new Queue<string>();
        public static int ProductLcid = 1033;

        public static Document OpenDocument(Database db, string fileName)
        {
            var doc = new Document(db, fileName);
            var dm = Core.Application.DocumentManager;
            dm.Add(doc);
            dm.MdiActiveDocument = doc;
            return doc;
        }

        public static void CloseAll()
        {
            var dm = Core.Application.DocumentManager;
            foreach (var d in dm.Cast<Document>().ToList()) dm.Remove(d);
        }
    }

    public delegate void DocumentCollectionEventHandler(object sender, DocumentCollectionEventArgs e);

    public class DocumentCollectionEventArgs : EventArgs
    {
    }

    public class DocumentCollection : IEnumerable
    {
        private readonly List<Document> docs = new List<Document>();
        private Document active;
        internal DocumentCollection() { }

        public event DocumentCollectionEventHandler DocumentCreated;
        public event DocumentCollectionEventHandler DocumentActivated;

        public int Count => docs.Count;
        public Document MdiActiveDocument
        {
            get => active;
            set
            {
                if (value == active) return;
                active = value;
                if (value == null) return;
                HostApplicationServices.WorkingDatabase = value.Database;
                DocumentActivated?.Invoke(this, new DocumentCollectionEventArgs());
            }
        }
        public IEnumerator GetEnumerator() => docs.ToList().GetEnumerator();

        internal void Add(Document doc)
        {
            docs.Add(doc);
            active = doc; // a drawing the program opens is the active one when DocumentCreated fires
            HostApplicationServices.WorkingDatabase = doc.Database;
            DocumentCreated?.Invoke(this, new DocumentCollectionEventArgs());
            DocumentActivated?.Invoke(this, new DocumentCollectionEventArgs());
        }
        internal void Remove(Document doc)
        {
            docs.Remove(doc);
            if (active == doc)
            {
                active = null;
                MdiActiveDocument = docs.LastOrDefault();
                if (active == null) HostApplicationServices.WorkingDatabase = null;
            }
        }
    }

    public class Document
    {
        internal Document(Database db, string name)
        {
            Database = db;
            Name = name;
            Editor = new Editor(this);
        }
        private static int lastHwnd = 0x10000;
        internal int Hwnd { get; } = System.Threading.Interlocked.Increment(ref lastHwnd);
        public Database Database { get; }
        public Editor Editor { get; }
        public string Name { get; }
        public TransactionManager TransactionManager => Database.TransactionManager;
        /// <summary>
        /// Locking does nothing in this stub, since the returned lock holds nothing and its Dispose
        /// is empty, whereas AutoCAD's LockDocument locks the document until the lock is disposed.
        /// </summary>
        public DocumentLock LockDocument() => new DocumentLock();

        // Typed input for the command line: each whitespace-separated word is one line of input (a space acts as Enter).
        public void SendStringToExecute(string command, bool activate, bool wrapUpInactiveDoc, bool echoCommand)
        {
            // The activate, wrapUpInactiveDoc and echoCommand arguments are ignored and nothing is
            // run here: the words only wait in HostServices.PendingCommands, while AutoCAD sends
            // the string to the document's command line to be executed.
            foreach (var word in command.Split(new[] { ' ', '\n', '\r', '\t' }, StringSplitOptions.RemoveEmptyEntries))
                HostServices.PendingCommands.Enqueue(word);
        }
    }

    public sealed class DocumentLock : IDisposable
    {
        internal DocumentLock() { }
        public void Dispose() { }
    }

    public sealed class Application : Core.Application
    {
        private Application() { }
    }
}

namespace Autodesk.AutoCAD.ApplicationServices.Core
{
    public class Application
    {
        protected Application() { }
        private static Autodesk.AutoCAD.Interop.AcadApplication acad;
        public static DocumentCollection DocumentManager { get; } = new DocumentCollection();
        /// <summary>
        /// A fixed version in this stub, whereas AutoCAD reports the version of the running
        /// product.
        /// </summary>
        public static Version Version { get; } = new Version(21, 0);
        public static Autodesk.AutoCAD.Interop.AcadApplication AcadApplication =>
            acad ?? (acad = new Autodesk.AutoCAD.Interop.AcadApplication());
        public static DialogResult ShowModalDialog(Form form) => form.ShowDialog();
        public static void ShowModelessDialog(Form form) => form.Show();
    }
}
