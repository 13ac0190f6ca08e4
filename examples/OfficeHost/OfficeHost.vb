Imports Word = Microsoft.Office.Interop.Word
Imports Excel = Microsoft.Office.Interop.Excel
Imports VBIDE = Microsoft.Vbe.Interop

''' <summary>
''' Does the Office host's part for an add-in, with the stand-in for Office:
''' OfficeHost Word|Excel ProgId module-files...
''' Each line of standard input is, in Word, the caption of a toolbar button to click and, in Excel,
''' addCodeLines or removeCodeLines. Word's toolbar buttons are listed first, and after each line the
''' code of every module is printed.
''' </summary>
Module OfficeHost

    Sub Main(ByVal args() As String)
        Dim bIsWord As Boolean = args(0) = "Word"
        Dim app As Object
        Dim vbp As VBIDE.VBProject
        Dim sLine As String
        Dim cbControls As Object = Nothing

        If bIsWord Then app = New Word.Application Else app = New Excel.ApplicationClass
        CreateObject(args(1)).OnConnection(app)
        If bIsWord Then vbp = app.Documents.Add().VBProject Else vbp = app.Workbooks.Add().VBProject
        For Each sFile As String In args.Skip(2)
            vbp.VBComponents.Import(sFile)
        Next

        If bIsWord Then
            cbControls = app.VBE.CommandBars("ElviTia Tools").Controls
            For i As Integer = 1 To cbControls.Count
                Console.WriteLine("[" & cbControls(i).Caption & "]")
            Next
        End If

        sLine = Console.ReadLine()
        Do Until sLine Is Nothing
            If bIsWord Then
                For i As Integer = 1 To cbControls.Count
                    If cbControls(i).Caption = sLine Then cbControls(i).Execute()
                Next
            Else
                CallByName(New CodeLiner4.clsDradeVoCodeLines, sLine, CallType.Method)
            End If

            For Each vbc As VBIDE.VBComponent In vbp.VBComponents
                Console.WriteLine("' " & vbc.Name)
                Console.WriteLine(vbc.CodeModule.Lines(1, vbc.CodeModule.CountOfLines))
            Next
            sLine = Console.ReadLine()
        Loop
    End Sub

End Module
