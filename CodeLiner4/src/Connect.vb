Imports Word = Microsoft.Office.Interop.Word

''' <summary>
''' The add-in's start: the Office host calls OnConnection with its application.
''' </summary>
Public Class Connect

    Public Sub OnConnection(ByVal Application As Object)
        If TypeOf Application Is Word.Application Then
            ' CWordEvents reads modGlobalsWord.clWordApp, so it is set first.
            modGlobalsWord.clWordApp = Application
            modGlobalsWord.WordEvents = New CWordEvents
        Else
            XL = Application
        End If
    End Sub

End Class
