/*
 * Keeps the Word application and the CWordEvents instance in static fields, which
 * Connect.OnConnection fills and SetupControls reads through clWordApp.
 */
using MSWord = Microsoft.Office.Interop.Word;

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
