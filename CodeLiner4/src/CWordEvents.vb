Imports Microsoft.Office.Core
Imports Word = Microsoft.Office.Interop.Word


''' <summary>
''' Watches Word for opened and new documents and builds the editor toolbar with its four buttons.
''' </summary>
Public Class CWordEvents

    Private WithEvents WordApp As Word.Application
    Public MenuEvent As CVBETWCmdHandler_Word 'modGlobalsWord.clWordApp only has an application defined (ie, not a document)

    Public CmdBarItem As CommandBarControl
    Private Const TW_TAG As String = "DRADEVO_TAG"
    Private Const TW_BTN_CAPTION_ADD As String = "Add line numbers"
    Private Const TW_BTN_CAPTION_REMOVE As String = "Remove line numbers"
    Private Const TW_BTN_CAPTION_OPTIONS As String = "Options for line numbering"
    Private Const TW_BTN_CAPTION_ABOUT As String = "About VBA Line Numbers with CodeLiner"


    Public Sub New()
        ' modGlobalsWord.clWordApp must already be set, since the document events come from this
        ' object.
        WordApp = modGlobalsWord.clWordApp
    End Sub

    ''' <summary>
    ''' Indexing a missing bar raises an error, which L0 turns into False.
    ''' </summary>
    Private Function CommandBarExists(ByRef VbeCommandBars As CommandBars, ByVal sName As String) _
                                                                                                As Boolean

        Dim sCommandBarName As String

600:
        '******************************************************************************
        ' How do I avoid problems with exists functions and command bar names?
        '
        'To avoid problems when you look for a command bar name and an error is raised
        'because the name does not exist, include On Error GoTo (line ID) or On Error
        'Resume Next in the function.
        'To avoid over generalization, test for Type. This will help reduce multiple tests
        'when you use Like and improve your code's speed.
        '
        '******************************************************************************

602:    On Error GoTo L0
604:    sCommandBarName = VbeCommandBars(sName).Name
605:    CommandBarExists = True

606:    Exit Function

L0:
609:    CommandBarExists = False

    End Function

    ''' <summary>
    ''' Builds the toolbar once. It exits when no document is open or the toolbar already exists.
    ''' Otherwise it first deletes any controls left with TW_TAG, so a rebuild does not duplicate
    ''' buttons.
    ''' </summary>
    Public Sub SetupControls()
        Dim CmdBarControlsTW As CommandBarControls
        Dim CommandBarControl As CommandBarControl

28:
51:
        Dim cbsTmp As CommandBars
        Dim cobTmp As CommandBar

26:     On Error GoTo L2 'crash if Option Explicit is commented out

        'tried using Resume to next line but anything after Exit Sub is ignored
        If WordApp.Documents.Count <= 0 Then
            ' The editor is reached only through an open document, so nothing can be built yet.
            Exit Sub
        Else
            'there is at least 1 document in WordApp which we need so we can use the VBE
        End If

        cbsTmp = clWordApp.VBE.CommandBars
        ' An existing toolbar means the buttons are already there, so repeated document events add
        ' nothing.
        If CommandBarExists(cbsTmp, "ElviTia Tools") Then
            Exit Sub
        Else

            'this section is needed to delete an extra command bar we created when
            ' "ElviTia Tools" toolbar did not exist.

34:         CommandBarControl = cbsTmp.FindControl(, , TW_TAG)
            'this will result in errors when running FIXERRORS and it is
            ' doing something
35:         Do Until CommandBarControl Is Nothing
36:             CommandBarControl.Delete()
37:             CommandBarControl = cbsTmp.FindControl(, , TW_TAG)
38:         Loop


        End If

900:    If CommandBarExists(cbsTmp, "ElviTia Tools") Then
52:         cobTmp = cbsTmp("ElviTia Tools")
901:    Else
            ' The fourth argument True makes the toolbar temporary, so it is rebuilt on later
            ' sessions.
902:        cobTmp = cbsTmp.Add("ElviTia Tools", MsoBarPosition.msoBarTop, , True)
903:    End If

53:     cobTmp.Visible = True

50:     MenuEvent = New CVBETWCmdHandler_Word

54:     CmdBarControlsTW = cobTmp.Controls

58:     CmdBarItem = CmdBarControlsTW.Add(MsoControlType.msoControlButton)
60:     With CmdBarItem
            ' If setting FaceId fails, L0 switches the button to caption style and Resume Next
            ' continues with the caption, tooltip and tag.
            .Style = MsoButtonStyle.msoButtonIcon
            On Error GoTo L0
            .FaceId = 213
            On Error GoTo 0
            .Caption = TW_BTN_CAPTION_ADD
            .TooltipText = TW_BTN_CAPTION_ADD
            .Tag = TW_TAG
        End With

81:     CmdBarItem = CmdBarControlsTW.Add(MsoControlType.msoControlButton)
82:     With CmdBarItem
            .Style = MsoButtonStyle.msoButtonIcon
            On Error GoTo L0
            .FaceId = 214
            On Error GoTo 0
            .Caption = TW_BTN_CAPTION_REMOVE
            .TooltipText = TW_BTN_CAPTION_REMOVE
            .Tag = TW_TAG
        End With


601:    CmdBarItem = CmdBarControlsTW.Add(MsoControlType.msoControlButton)
603:    With CmdBarItem
            .Style = MsoButtonStyle.msoButtonIcon
            On Error GoTo L0
            .FaceId = 611
            On Error GoTo 0
            .Caption = TW_BTN_CAPTION_OPTIONS
            .TooltipText = TW_BTN_CAPTION_OPTIONS
            .Tag = TW_TAG
        End With


56:     CmdBarItem = CmdBarControlsTW.Add(MsoControlType.msoControlButton)
57:     With CmdBarItem
            .Style = MsoButtonStyle.msoButtonIcon
            On Error GoTo L0
            .FaceId = 49
            On Error GoTo 0
            .Caption = TW_BTN_CAPTION_ABOUT
            .TooltipText = TW_BTN_CAPTION_ABOUT
            .Tag = TW_TAG
        End With



        ' Office raises Click for every button sharing the same Tag, so hooking only the last
        ' button lets one handler serve all four; Ctrl tells them apart.
        MenuEvent.clWordAppTmp = WordApp
67:     MenuEvent.EvtHandler = CmdBarItem

        Exit Sub

' Reached only from a failed FaceId assignment.
L0:

103:    CmdBarItem.Style = MsoButtonStyle.msoButtonCaption
104:    Resume Next

106:    Exit Sub

L2:
        ' Label 26 covers the first read of VBE; error 6068 there is reported as trust access to VBA
        ' projects being off, so renumbering that label breaks this check. Other errors show a
        ' code built from Err.Number and Erl.
        If Err.Number = 6068 And Erl = 26 Then
            'Erl ID must be in both source and compiled source.
            MsgBox("Your Excel security may be too restrictive for VBA Line Numbers with CodeLiner." & vbCrLf & _
                   "You must enable Trust Access to Visual Basic Projects before using VBA Line Numbers with CodeLiner." & vbCrLf & vbCrLf & _
                   "Contact http://software-vendor.example" & vbCrLf & _
                   "  or e-mail: support@software-vendor.example for further support.", vbCritical, _
                   "VBA Line Numbers with CodeLiner by ElviTia Software")
        Else
            'I have no idea how to deal with exceptions that may be raised due to Message Disabled
            ' settings. Does it raise an exception?
108:        MsgBox("An error occurred while loading 'VBA Line Numbers with CodeLiner'." & vbCrLf & _
            "Please contact http://software-vendor.example" & vbCrLf & _
            "  or e-mail: support@software-vendor.example." & vbCrLf & vbCrLf & _
            "Error Code: V6.0-E" & Trim(Err.Number) & _
            "-L" & Trim(Erl), vbCritical, "VBA Line Numbers with CodeLiner")
        End If
112:    On Error GoTo 0
    End Sub

    ''' <summary>
    ''' Each open or new document calls SetupControls; the existence check makes repeat calls do
    ''' nothing.
    ''' </summary>
    Private Sub WordApp_DocumentOpen(Doc As Microsoft.Office.Interop.Word.Document) Handles WordApp.DocumentOpen
        SetupControls()
    End Sub

    Private Sub WordApp_NewDocument(Doc As Microsoft.Office.Interop.Word.Document) Handles WordApp.NewDocument
        SetupControls()
    End Sub
End Class
