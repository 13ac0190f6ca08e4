Imports Word = Microsoft.Office.Interop.Word

Module modGlobalsWord

    ''' <summary>
    ''' The Word application that Connect hands over, and the events class that watches it.
    ''' </summary>
    Public clWordApp As Word.Application
    Public WordEvents As CWordEvents

End Module
