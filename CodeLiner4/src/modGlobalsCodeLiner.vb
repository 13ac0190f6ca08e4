Module modGlobalsCodeLiner

    ''' <summary>
    ''' Holds the chosen start line minus one, shared by every instance; 0 means counting starts at
    ''' 1.
    ''' </summary>
    Public lPrjStartLineNum As Long = 0

    ''' <summary>
    ''' The Excel application that Connect hands over; the Excel jobs and the licence act on it.
    ''' </summary>
    Public XL As Microsoft.Office.Interop.Excel.Application


End Module
