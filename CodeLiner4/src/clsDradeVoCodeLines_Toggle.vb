Option Explicit On

Imports VBIDE = Microsoft.Vbe.Interop

Partial Public Class clsDradeVoCodeLines

    ''' <summary>
    ''' Runs one pass over every component of the project of app (Word when bIsWord, else XL):
    ''' DO_REMOVE_LINE_NUMBERS backs the modules up, then strips each leading number and the space
    ''' after it; DO_ADD_LINE_NUMBERS numbers the lines inside procedures, counting on from
    ''' lGetPrjStartingLineNum() through all components. Returns False, changing nothing, when there
    ''' is no project or the backup fails.
    ''' </summary>
    Public Function toggleCodeLines(ByRef app As Object, ByVal iToggle As Integer, ByVal bIsWord As Boolean, _
                                    ByVal bIsAccess As Boolean) As Boolean
        Dim vbp As VBIDE.VBProject
        Dim vbc As VBIDE.VBComponent
        Dim cm As VBIDE.CodeModule
        Dim clCodeLinesWord As New clsElviTiaCodeLines_Word
        Dim lLine As Long
        Dim lLineNum As Long
        Dim sLine As String
        Dim sStatement As String
        Dim bInProc As Boolean
        Dim bContinued As Boolean

        toggleCodeLines = False

        If bIsWord Then
            vbp = clCodeLinesWord.vbpGetVBProject_Word(app)
        Else
            vbp = vbpGetVBProject()
        End If
        If vbp Is Nothing Then Exit Function

        If iToggle = DO_REMOVE_LINE_NUMBERS Then
            If Not bBackupModules(vbp) Then Exit Function
        End If

        lLineNum = lGetPrjStartingLineNum()
        For Each vbc In vbp.VBComponents
            cm = vbc.CodeModule
            bInProc = False
            bContinued = False
            For lLine = 1 To cm.CountOfLines
                sLine = cm.Lines(lLine, 1)
                If iToggle = DO_REMOVE_LINE_NUMBERS Then
                    If bHasLineNumber(sLine) Then cm.ReplaceLine(lLine, Mid(sLine, Len(Split(sLine, " ", 2)(0)) + 2))
                Else
                    ' Leading modifiers are dropped so that only the statement's keyword is compared.
                    sStatement = Trim(sLine)
                    Do While sStatement Like "Public *" Or sStatement Like "Private *" Or _
                             sStatement Like "Friend *" Or sStatement Like "Static *"
                        sStatement = Split(sStatement, " ", 2)(1)
                    Loop

                    If sStatement Like "End Sub*" Or sStatement Like "End Function*" Or sStatement Like "End Property*" Then
                        bInProc = False
                    ElseIf bInProc And Not bContinued And sStatement <> "" And Not sStatement Like "Case *" _
                           And Not bHasLineNumber(sLine) And Not Split(sLine, " ", 2)(0) Like "[A-Za-z]*:" Then
                        cm.ReplaceLine(lLine, lLineNum & " " & sLine)
                        lLineNum = lLineNum + 1
                    ElseIf sStatement Like "Sub *" Or sStatement Like "Function *" Or sStatement Like "Property [GLS]et *" Then
                        bInProc = True
                    End If
                    bContinued = sLine Like "* _"
                End If
            Next lLine
        Next vbc

        toggleCodeLines = True
    End Function

End Class
