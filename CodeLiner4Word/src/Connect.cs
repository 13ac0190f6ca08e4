using MSWord = Microsoft.Office.Interop.Word;

namespace CodeLiner4Word
{
    // The add-in's start: the Office host calls OnConnection with its Word application.
    public class Connect
    {
        public void OnConnection(object Application)
        {
            // CWordEvents reads modGlobalsWord.clWordApp, so it is set first.
            modGlobalsWord.clWordApp = (MSWord.Application)Application;
            modGlobalsWord.WordEvents = new CWordEvents();
        }
    }
}
