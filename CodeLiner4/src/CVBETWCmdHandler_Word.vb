Imports Microsoft.Office.Core
Imports Word = Microsoft.Office.Interop.Word

''' <summary>
''' Handles clicks from the editor toolbar buttons; clWordAppTmp must be set before a click, since
''' the Word actions act on it.
''' </summary>
Public Class CVBETWCmdHandler_Word

    Public WithEvents EvtHandler As CommandBarButton
    'This WORD service is only passed a word.application object, not a document object
    'modGlobalsWord.clWordApp has this defined
    Public clWordAppTmp As Word.Application

    'This EvtHandler need only exist if events happen for these commandbar items placed on
    ' the VBE Window. Otherwise it can be ignored.
    Private Sub EvtHandler_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles EvtHandler.Click

        Dim clCodeLines As clsDradeVoCodeLines
        Dim clCodeLinesWord As clsElviTiaCodeLines_Word


        clCodeLines = New clsDradeVoCodeLines
        clCodeLinesWord = New clsElviTiaCodeLines_Word

502:    On Error GoTo L0
520:
        'maybe by changing Caption we can just change the item name in VBE w/o recreating a new one
514:    Select Case True
            ' Dispatch goes by caption prefix, so the captions in CWordEvents must keep starting
            ' with "Add ", "Remove ", "Option" and "About ". A caption that matches none does
            ' nothing.
            Case Ctrl.Caption Like "Add *"
515:            clCodeLinesWord.addCodeLines_Word(clWordAppTmp)

516:        Case Ctrl.Caption Like "Remove *"
517:            clCodeLinesWord.removeCodeLines_Word(clWordAppTmp)

509:        Case Ctrl.Caption Like "Option*"
511:            clCodeLines.twCodeLinerOptions()

518:        Case Ctrl.Caption Like "About *"
519:            clCodeLines.twContact()
        End Select

505:    CancelDefault = True
512:    On Error GoTo 0
506:    Exit Sub

L0:
        ' Errors from any action end here with a code built from Err.Number and Erl; CancelDefault
        ' is True on both paths.
        CancelDefault = True

510:    MsgBox("An error occurred in 'VBA Line Numbers with CodeLiner'." & vbCrLf & _
        "Please contact http://software-vendor.example" & vbCrLf & _
        "  or e-mail: support@software-vendor.example." & vbCrLf & vbCrLf & _
        "Error Code: V6.0-E" & Trim(Err.Number) & _
        "-L" & Trim(Erl), vbCritical, "VBA Line Numbers with CodeLiner")
        On Error GoTo 0


    End Sub

End Class
