// Stand-in for Word (Microsoft.Office.Interop.Word): there is no Office here, so the application and its
// documents live in memory, with only the members that CodeLiner4 calls.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using Microsoft.Vbe.Interop;

namespace Microsoft.Office.Interop.Word
{
    public delegate void ApplicationEvents4_DocumentOpenEventHandler(Document Doc);
    public delegate void ApplicationEvents4_NewDocumentEventHandler(Document Doc);

    public interface ApplicationEvents4_Event
    {
        event ApplicationEvents4_DocumentOpenEventHandler DocumentOpen;
        event ApplicationEvents4_NewDocumentEventHandler NewDocument;
    }

    public enum WdCursorType { wdCursorWait = 0, wdCursorIBeam = 1, wdCursorNormal = 2, wdCursorNorthwestArrow = 3 }

    public class Application : ApplicationEvents4_Event
    {
        public Application() { Documents = new Documents(this); }

        public event ApplicationEvents4_DocumentOpenEventHandler DocumentOpen;
        public event ApplicationEvents4_NewDocumentEventHandler NewDocument;

        public Documents Documents { get; }
        // Word's Trust Center option "Trust access to the VBA project object model", which lies outside its
        // object model; a test may turn it off. Off, reading VBE fails as Word does, with error 6068.
        public bool AccessVBOM { get; set; } = true;
        internal readonly VBE vbe = new VBE();
        public VBE VBE => AccessVBOM ? vbe
            : throw new COMException("Programmatic access to Visual Basic Project is not trusted", unchecked((int)0x800A17B4));
        public System System { get; } = new System();

        internal void OnDocumentOpen(Document doc) => DocumentOpen?.Invoke(doc);
        internal void OnNewDocument(Document doc) => NewDocument?.Invoke(doc);
    }

    public class System
    {
        public WdCursorType Cursor { get; set; } = WdCursorType.wdCursorNormal;
    }

    public class Documents
    {
        private readonly Application app;
        private readonly List<Document> items = new List<Document>();
        internal Documents(Application app) { this.app = app; }

        public int Count => items.Count;
        public Document this[object Index] => items[Convert.ToInt32(Index) - 1];

        // Each event is raised once the document is counted.
        public Document Add()
        {
            var doc = NewDocument();
            app.OnNewDocument(doc);
            return doc;
        }

        public Document Open(object FileName)
        {
            var doc = NewDocument();
            app.OnDocumentOpen(doc);
            return doc;
        }

        private Document NewDocument()
        {
            var doc = new Document(app.vbe.NewProject());
            items.Add(doc);
            return doc;
        }
    }

    public class Document
    {
        internal Document(VBProject project) { VBProject = project; }
        public VBProject VBProject { get; }
    }
}
