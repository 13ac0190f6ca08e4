// Stand-in for the VBA editor's object model (Microsoft.Vbe.Interop): there is no Office here, so projects,
// components and their code live in memory, with only the members that CodeLiner4 calls.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Microsoft.Office.Core;

namespace Microsoft.Vbe.Interop
{
    public enum vbext_ComponentType { vbext_ct_StdModule = 1, vbext_ct_ClassModule = 2, vbext_ct_MSForm = 3, vbext_ct_Document = 100 }

    public class VBE
    {
        public CommandBars CommandBars { get; } = new CommandBars();
        public VBProject ActiveVBProject { get; internal set; }

        // The project of the document or workbook last added becomes the active one.
        internal VBProject NewProject() => ActiveVBProject = new VBProject(this);
    }

    public class VBProject
    {
        internal VBProject(VBE vbe) { VBE = vbe; }
        public VBE VBE { get; }
        public VBComponents VBComponents { get; } = new VBComponents();
    }

    public class VBComponents : IEnumerable
    {
        private readonly List<VBComponent> items = new List<VBComponent>();

        public IEnumerator GetEnumerator() => items.GetEnumerator();

        // The name comes from the file's Attribute VB_Name line, the type from its extension; the code keeps
        // every line but the Attribute lines.
        public VBComponent Import(string FileName)
        {
            var lines = File.ReadAllLines(FileName);
            var name = lines.First(l => l.StartsWith("Attribute VB_Name")).Split('"')[1];
            var type = Path.GetExtension(FileName).ToLowerInvariant() switch
            {
                ".cls" => vbext_ComponentType.vbext_ct_ClassModule,
                ".frm" => vbext_ComponentType.vbext_ct_MSForm,
                _ => vbext_ComponentType.vbext_ct_StdModule,
            };
            var component = new VBComponent(name, type, lines.Where(l => !l.StartsWith("Attribute ")));
            items.Add(component);
            return component;
        }
    }

    public class VBComponent
    {
        internal VBComponent(string name, vbext_ComponentType type, IEnumerable<string> code)
        {
            Name = name;
            Type = type;
            CodeModule = new CodeModule(code);
        }

        public string Name { get; }
        public vbext_ComponentType Type { get; }
        public CodeModule CodeModule { get; }

        public void Export(string FileName) =>
            File.WriteAllLines(FileName, new[] { $"Attribute VB_Name = \"{Name}\"" }.Concat(CodeModule.lines));
    }

    // Lines are numbered from 1, as in the editor.
    public class CodeModule
    {
        internal readonly List<string> lines;
        internal CodeModule(IEnumerable<string> code) { lines = code.ToList(); }

        public int CountOfLines => lines.Count;
        public string Lines(int StartLine, int Count) => string.Join("\r\n", lines.Skip(StartLine - 1).Take(Count));
        public void ReplaceLine(int Line, string Code) => lines[Line - 1] = Code;
    }
}
