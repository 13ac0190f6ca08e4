using System.Windows.Forms;
using Microsoft.Office.Core;
using MSWord = Microsoft.Office.Interop.Word;
using VB = Microsoft.Vbe.Interop;

namespace CodeLiner4Word
{
    [global::Microsoft.VisualBasic.CompilerServices.StandardModule]
    sealed class modGlobalsWord
    {
        // ********************************************
        // globals
        // ********************************************
        public static MSWord.Application clWordApp;
        public static CWordEvents WordEvents;
    }
}
