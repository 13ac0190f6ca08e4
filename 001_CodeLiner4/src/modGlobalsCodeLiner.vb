Module modGlobalsCodeLiner

    ''' <summary>
    ''' Holds the chosen start line minus one, shared by every instance; 0 means counting starts at
    ''' 1.
    ''' </summary>
    Public lPrjStartLineNum As Long = 0


End Module
