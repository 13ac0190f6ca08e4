' Passes Word add and remove requests to clsDradeVoCodeLines.toggleCodeLines along with the Word
' application. It reaches the VBA editor through the first open document.
Imports Word = Microsoft.Office.Interop.Word

Public Class clsElviTiaCodeLines_Word

    Public Function vbpGetVBProject_Word(ByRef clWordAppTmp As Word.Application) As Object

        Dim vDocs As Object
        Dim vDocObj As Object
        Dim vVBE As Object
        Dim vVBP As Object
        Dim vReturnVBProject As Object

        vDocs = clWordAppTmp.Documents
        If vDocs.Count > 0 Then
            ' Documents(1) only serves as a way into the VBE; the result is VBE.ActiveVBProject,
            ' which need not be that document's own project.
            vDocObj = vDocs(1)
            vVBP = vDocObj.VBProject
            vVBE = vVBP.VBE
            vReturnVBProject = vVBE.ActiveVBProject
        End If

        ' With no documents open, vReturnVBProject is never assigned and Nothing is returned.
        If vDocs.Count <= 0 Then
            vbpGetVBProject_Word = Nothing
        Else
            If (vReturnVBProject Is Nothing) Then
                vbpGetVBProject_Word = Nothing
            Else
                vbpGetVBProject_Word = vReturnVBProject
            End If
        End If
    End Function

    Public Sub addCodeLines_Word(ByRef clWordAppTmp As Word.Application)
        Dim clCodeLines As New clsDradeVoCodeLines

        ' Existing numbers are stripped before new ones are added; the add runs only if the
        ' removal returned True, and the reminder only if both did.
        If clCodeLines.toggleCodeLines(clWordAppTmp, clCodeLines.DO_REMOVE_LINE_NUMBERS, True, False) _
                            Then If clCodeLines.toggleCodeLines(clWordAppTmp, clCodeLines.DO_ADD_LINE_NUMBERS, True, False) _
                            Then bHasValidLicenseReminder_wrapper_Word(clWordAppTmp)

    End Sub

    Public Sub removeCodeLines_Word(ByRef clWordAppTmp As Word.Application)
        Dim clCodeLines As New clsDradeVoCodeLines

        clCodeLines.toggleCodeLines(clWordAppTmp, clCodeLines.DO_REMOVE_LINE_NUMBERS, True, False)

    End Sub
End Class
