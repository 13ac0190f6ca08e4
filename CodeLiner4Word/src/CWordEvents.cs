/*
 * Keeps the Word application's document-open and new-document events wired to this object, and
 * runs SetupControls each time either one fires. The WordApp property setter owns the
 * subscriptions, so the application reference is always swapped through it. CommandBarExists tests
 * whether a command bar name resolves in a CommandBars collection.
 */
using System;
using System.Runtime.CompilerServices;
using Microsoft.Office.Core;
using MSWord = Microsoft.Office.Interop.Word;
using VBA = Microsoft.VisualBasic;
using CodeLiner4;

namespace CodeLiner4Word
{
    public partial class CWordEvents
    {
        private MSWord.Application WordApp
        {
            get => _WordApp;
            // Handlers come off the old instance before the new one is stored, so swapping
            // applications never leaves duplicate subscriptions; assigning null only detaches.
            set
            {
                if (_WordApp != null)
                {
                    ((MSWord.ApplicationEvents4_Event)_WordApp).DocumentOpen -= WordApp_DocumentOpen;
                    ((MSWord.ApplicationEvents4_Event)_WordApp).NewDocument -= WordApp_NewDocument;
                }
                _WordApp = value;
                if (_WordApp != null)
                {
                    ((MSWord.ApplicationEvents4_Event)_WordApp).DocumentOpen += WordApp_DocumentOpen;
                    ((MSWord.ApplicationEvents4_Event)_WordApp).NewDocument += WordApp_NewDocument;
                }
            }
        }

        /// <summary>
        /// Assign through WordApp rather than this field, or the event wiring falls out of step.
        /// </summary>
        [AccessedThroughProperty("WordApp")]
        private MSWord.Application _WordApp;
        public CVBETWCmdHandler_Word MenuEvent;
        public CommandBarControl CmdBarItem;

        public CWordEvents()
        {
            // Going through the property attaches both handlers at construction.
            WordApp = modGlobalsWord.clWordApp;
        }

        private const string TW_TAG = "DRADEVO_TAG";
        private const string TW_BTN_CAPTION_ADD = "Add line numbers";
        private const string TW_BTN_CAPTION_REMOVE = "Remove line numbers";
        private const string TW_BTN_CAPTION_OPTIONS = "Options for line numbering";
        private const string TW_BTN_CAPTION_ABOUT = "About VBA Line Numbers with CodeLiner";

        // ********************** public members, private methods ***********************
        private bool CommandBarExists(ref CommandBars VbeCommandBars, string sName)
        {
            bool functionReturnValue;
            // check if command bar exists
            functionReturnValue = false;
            VBA.Information.Err().Clear();
            try
            {
                // Indexing by a name with no matching bar throws, and that exception is what
                // yields false; Err is cleared on both paths so no VB error state is left behind.
                _ = VbeCommandBars[sName].Name;
                functionReturnValue = true;
            }
            catch (Exception)
            {
                VBA.Information.Err().Clear();
                functionReturnValue = false;
            }

            return functionReturnValue;
        }

        private void WordApp_DocumentOpen(Microsoft.Office.Interop.Word.Document Doc)
        {
            // Opened and newly created documents take the same setup path.
            SetupControls();
        }

        private void WordApp_NewDocument(Microsoft.Office.Interop.Word.Document Doc)
        {
            SetupControls();
        }
    }
}
