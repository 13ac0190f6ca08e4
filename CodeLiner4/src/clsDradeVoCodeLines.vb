Option Explicit On

Imports VBIDE = Microsoft.Vbe.Interop

Partial Public Class clsDradeVoCodeLines

    '********************************
    'references: Microsoft Visual Basic for Applications Extensibility 5.3
    'Tools/Security to Trust VBA Project Object Model
    '********************************

    Public DO_ADD_LINE_NUMBERS As Integer = 1
    ''' <summary>
    ''' DO_ADD_LINE_NUMBERS = 1 and this 0 pick the pass run by toggleCodeLines.
    ''' </summary>
    Public DO_REMOVE_LINE_NUMBERS As Integer = 0


    ''' <summary>
    ''' Scans the environment by index for the entry named sEnvVar, ignoring case, and returns its
    ''' value, or "" when no entry matches.
    ''' </summary>
    Private Function sBackupFolder(ByVal sEnvVar As String) As Object
        Dim sChkEnvVar As String
        Dim sReturnFolder As String
        Dim I As Integer


        sReturnFolder = ""

        I = 1
        Do
            sChkEnvVar = Environ(I)  'get each environ from first to last

            If UCase(Trim(sChkEnvVar)) Like UCase(Trim(sEnvVar & "=*")) Then 'case-sensitive in compiled executable
                ' Strips the name and "=" case-insensitively, e.g. "TEMP=C:\Tmp" gives "C:\Tmp".
                sReturnFolder = Replace(sChkEnvVar, sEnvVar & "=", "", 1, -1, vbTextCompare)
                Exit Do
            End If
            I = I + 1
            'Last one isn't blank sometimes so can't trust Do until InStr(fTemp.Environ(I), "=") = 0
        Loop Until sChkEnvVar = ""

        sBackupFolder = sReturnFolder

    End Function

    ''' <summary>
    ''' Indented lines start with a space, so the first token is "" and they report False.
    ''' </summary>
    Private Function bHasLineNumber(ByVal sCodeLine As String) As Boolean
        Dim bReturnIsLineNum As Boolean
        Dim sArr() As String

        'assumption: There is no way to tell the difference between a line number and
        ' a label if that label is a pure numeric label with nothing else on the line.

        bReturnIsLineNum = False

        'ignore all lines that are pure white space, otherwise
        'remove line numbers so lines with numbers can align, etc,
        If Trim(sCodeLine) = "" Then
            'do nothing because no line number. Also can't check 0 element of empty array
        Else

            'line is not blank so there can be one element due to lack of vbCrLf elements later in line
            'Split the line with the space delimiter
            sArr = Split(sCodeLine, " ", 2)
            'If first element is a number then it is the line number.
            If IsNumeric(sArr(0)) Then bReturnIsLineNum = True


        End If

        bHasLineNumber = bReturnIsLineNum

    End Function

    ''' <summary>
    ''' Returns the leading numeric token as a Long, or -1 for a blank line or one with no leading
    ''' number.
    ''' </summary>
    Private Function lCodeLineNumber(ByVal sCodeLine As String) As Long
        Dim lReturnCodeLineNum As Long
        Dim sArr() As String

        'Must call bHasLineNumber() before calling this routine

        lReturnCodeLineNum = -1 'only a pure line number is by default a valid start line number


        'ignore all lines that are pure white space, otherwise
        'remove line numbers so lines with numbers can align, etc,
        If Trim(sCodeLine) = "" Then
            'do nothing because no line number. Also can't check 0 element of empty array
        Else

            'line is not blank so there can be one element due to lack of vbCrLf elements later in line
            'Split the line with the space delimiter
            sArr = Split(sCodeLine, " ", 2)
            'If first element is a number then it is the line number.
            If IsNumeric(sArr(0)) Then lReturnCodeLineNum = sArr(0)

        End If

        lCodeLineNumber = lReturnCodeLineNum
    End Function

    Private Function lGetPrjStartingLineNum() As Long
        Dim lReturnPrjStartLineNum As Long

        ' The stored value is one less than the chosen start, so a stored 0 gives 1.
        lReturnPrjStartLineNum = lPrjStartLineNum + 1

        lGetPrjStartingLineNum = lReturnPrjStartLineNum
    End Function

    ''' <summary>
    ''' Same remove-then-add order as addCodeLines_Word, but acting on XL and passing False as the
    ''' third argument.
    ''' </summary>
    Public Sub addCodeLines()
        Dim clTW As New clsTemp

        If toggleCodeLines(XL, DO_REMOVE_LINE_NUMBERS, False, False) Then
            If toggleCodeLines(XL, DO_ADD_LINE_NUMBERS, False, False) Then
                clTW.bHasValidLicenseReminder_wrapper()
            End If
        End If

    End Sub

    Public Sub removeCodeLines()

        toggleCodeLines(XL, DO_REMOVE_LINE_NUMBERS, False, False)

    End Sub

    ''' <summary>
    ''' Accepts only whole numbers above 0: "12" passes, while "3.5" fails because CLng rounds it to
    ''' 4 and that differs from CDbl's 3.5. The message is shown here, so callers need not report
    ''' the failure.
    ''' </summary>
    Private Function IsValidLineNumber(ByVal sLineNum As String) As Boolean
        Dim bIsReturnValidLineNumber As Boolean

        bIsReturnValidLineNumber = False

        If Trim(sLineNum) <> "" And IsNumeric(sLineNum) Then
            If (CLng(sLineNum) = CDbl(sLineNum)) And CLng(sLineNum) > 0 Then bIsReturnValidLineNumber = True
        End If

        If bIsReturnValidLineNumber = False Then
            MsgBox("Line number must be an integer and greater than 0.", vbCritical, "Invalid Line Number")
        End If

        IsValidLineNumber = bIsReturnValidLineNumber
    End Function

    ''' <summary>
    ''' Repeats the prompt until the answer is valid or empty; Cancel and an empty entry both keep
    ''' the current setting. A valid answer is stored minus one in lPrjStartLineNum.
    ''' </summary>
    Public Sub twCodeLinerOptions()

        Dim sResponse As String

        Do
            sResponse = InputBox("Count line numbers starting from:", "Options for CodeLiner", lPrjStartLineNum + 1)
            If Trim(sResponse) = "" Then
                'user hit cancel
                Exit Do
            Else
                'user specified a response
                If IsValidLineNumber(sResponse) = False Then
                    'remain in InputBox loop

                Else
                    'we have a valid line number so exit loop
                    lPrjStartLineNum = CLng(sResponse) - 1
                    Exit Do
                End If
            End If
        Loop
    End Sub

    Public Sub twContact()

        MsgBox("VBA Line Numbers with CodeLiner 6.0" & vbCrLf & _
        " by ElviTia Software:" & vbCrLf & _
        "http://software-vendor.example" & vbCrLf & _
        "support@software-vendor.example", vbInformation, "VBA Line Numbers with CodeLiner")
    End Sub

    ''' <summary>
    ''' Exports every component except mDradeVoCodeLines to the TEMP folder, or to TMP when TEMP
    ''' is unset. Component types other than module, class and form get no extension. Returns True
    ''' only when a folder was found and no export raised an error.
    ''' </summary>
    Private Function bBackupModules(ByRef vbp As VBIDE.VBProject) As Boolean
        'Assume we are dealing with only 1 VBProject at a time

        'RETURNS: False if not successful in backing up. Otherwise True.

        Dim vbc As VBIDE.VBComponent
        Dim bReturnWasSuccess As Boolean
        Dim sBackupFldr As String
        Dim sExtn As String

304:
305:
306:
307:
308:
309:    On Error GoTo L1
310:
311:    bReturnWasSuccess = False
312:    'For now, let's backup to the TEMP folder:
313:    sBackupFldr = sBackupFolder("TEMP")
314:    If sBackupFldr = "" Then
315:        sBackupFldr = sBackupFolder("TMP")
316:    End If
317:
318:    If sBackupFldr <> "" Then
319:        'remove any ending "\"
320:        sBackupFldr = Trim(sBackupFldr)
321:        sBackupFldr = IIf(Right(sBackupFldr, 1) = "\", Left(sBackupFldr, Len(sBackupFldr) - 1), sBackupFldr)

322:        For Each vbc In vbp.VBComponents
323:            If vbc.Name <> "mDradeVoCodeLines" Then
324:                'if not exporting this module, it won't work anyway so skip it
                    'if exporting this module causes problem then calling the add-in from VBE Window should
                    ' be in a wrapper module that does not export
325:                If vbc.Type = VBIDE.vbext_ComponentType.vbext_ct_StdModule Then
326:                    sExtn = ".bas"
327:                ElseIf vbc.Type = VBIDE.vbext_ComponentType.vbext_ct_ClassModule Then
328:                    sExtn = ".cls"
329:                ElseIf vbc.Type = VBIDE.vbext_ComponentType.vbext_ct_MSForm Then
330:                    sExtn = ".frm"
331:                Else
332:                    sExtn = ""
333:                End If
334:                vbc.Export(sBackupFldr & "\" & vbc.Name & sExtn)
335:            End If
336:        Next vbc

337:        bReturnWasSuccess = True
338:    End If
339:

' Single exit, reached both normally and through Resume from L1.
L0:
341:    On Error GoTo 0
342:    bBackupModules = bReturnWasSuccess
343:
344:    Exit Function
' Any export error lands here, and the result becomes False.
L1:
347:    bReturnWasSuccess = False
348:    Resume L0
    End Function

    ''' <summary>
    ''' Counterpart for Excel: uses the editor of the first workbook, and returns Nothing when no
    ''' workbook is open.
    ''' </summary>
    Private Function vbpGetVBProject() As Object

        If XL.Workbooks.Count <= 0 Then
            vbpGetVBProject = Nothing
        Else
            If (XL.Workbooks(1).VBProject.VBE.ActiveVBProject Is Nothing) Then
                vbpGetVBProject = Nothing
            Else
                vbpGetVBProject = XL.Workbooks(1).VBProject.VBE.ActiveVBProject
            End If
        End If
    End Function


End Class
