/*
 * Connects the add-in to a stub Word, adds a document, then checks the toolbar, a button's effect
 * and the load-error message.
 */
using System.IO;
using System.Linq;
using Xunit;
using MSWord = Microsoft.Office.Interop.Word;

namespace CodeLiner4Word.Tests
{
    public class ConnectTests
    {
        // The C# add-in builds the toolbar on a new document, and its Remove button runs the VB part's handler.
        [Fact]
        public void NewDocument_BuildsToolbarWhoseRemoveStripsNumbers()
        {
            // The 1 is a line number label before the statement, which Remove is expected to
            // strip.
            string sFile = Path.Combine(Path.GetTempPath(), "Numbered.bas");
            File.WriteAllLines(sFile, new[] { "Attribute VB_Name = \"Numbered\"", "Sub A()", "1     x = 1", "End Sub" });
            var app = new MSWord.Application();
            new Connect().OnConnection(app);
            // Adding a document matters because SetupControls returns while none is open.
            var module = app.Documents.Add().VBProject.VBComponents.Import(sFile).CodeModule;

            var controls = app.VBE.CommandBars["ElviTia Tools"].Controls;
            Assert.Equal(new[] { "Add line numbers", "Remove line numbers", "Options for line numbering", "About VBA Line Numbers with CodeLiner" },
                         Enumerable.Range(1, controls.Count).Select(i => controls[i].Caption));
            // Index 2 is Remove; Execute fires the shared handler with it as Ctrl.
            controls[2].Execute();

            Assert.Equal("Sub A()\r\n    x = 1\r\nEnd Sub", module.Lines(1, module.CountOfLines));
        }

        [Fact]
        public void NewDocument_TrustAccessOffShowsTrustGuidance()
        {
            // With trust access off, reading VBE throws error 6068 at step 26, which selects the
            // trust message.
            var app = new MSWord.Application { AccessVBOM = false };
            new Connect().OnConnection(app);

            using (var dlg = new CodeLiner4.Tests.Dialogs())
            {
                app.Documents.Add();
                Assert.StartsWith("Your Excel security may be too restrictive", Assert.Single(dlg.Seen));
            }
        }
    }
}
