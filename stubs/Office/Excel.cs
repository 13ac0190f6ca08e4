// Stand-in for Excel (Microsoft.Office.Interop.Excel): there is no Office here, so the application and its
// workbooks live in memory, with only the members that CodeLiner4 calls.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using Microsoft.Vbe.Interop;

namespace Microsoft.Office.Interop.Excel
{
    public enum XlMousePointer { xlDefault = -4143, xlNorthwestArrow = 1, xlWait = 2, xlIBeam = 3 }

    // As in Office, Application is the interface and ApplicationClass the one that is created.
    public interface Application
    {
        Workbooks Workbooks { get; }
        Application Application { get; }
        XlMousePointer Cursor { get; set; }
        bool DisplayAlerts { get; set; }
        bool Wait(object Time);
    }

    public class ApplicationClass : Application
    {
        public Workbooks Workbooks { get; } = new Workbooks(new VBE());
        public Application Application => this;
        public XlMousePointer Cursor { get; set; } = XlMousePointer.xlDefault;
        public bool DisplayAlerts { get; set; } = true;

        // Waits until the given time has passed.
        public bool Wait(object Time)
        {
            var left = Convert.ToDateTime(Time) - DateTime.Now;
            if (left > TimeSpan.Zero) Thread.Sleep(left);
            return true;
        }
    }

    public class Workbooks
    {
        private readonly VBE vbe;
        private readonly List<Workbook> items = new List<Workbook>();
        internal Workbooks(VBE vbe) { this.vbe = vbe; }

        public int Count => items.Count;
        public Workbook this[object Index] => items[Convert.ToInt32(Index) - 1];

        public Workbook Add()
        {
            var book = new Workbook(vbe.NewProject());
            items.Add(book);
            return book;
        }
    }

    public class Workbook
    {
        internal Workbook(VBProject project) { VBProject = project; }
        public VBProject VBProject { get; }

        // The copy holds the code of every module, one after the other.
        public void SaveCopyAs(object Filename) =>
            File.WriteAllLines((string)Filename,
                VBProject.VBComponents.Cast<VBComponent>().SelectMany(c => c.CodeModule.lines));
    }
}
