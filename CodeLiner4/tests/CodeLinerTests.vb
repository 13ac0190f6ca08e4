Imports System.IO
Imports Xunit
Imports Word = Microsoft.Office.Interop.Word
Imports Excel = Microsoft.Office.Interop.Excel
Imports VBIDE = Microsoft.Vbe.Interop

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The jobs from their starts, as the host joins them. Each test begins as a fresh install: no
''' backups or licence marker in TEMP, no licence settings and numbering from 1.
''' </summary>
Public Class CodeLinerTests

    ''' <summary>
    ''' Backups and the licence marker are looked for, and cleared, in this folder.
    ''' </summary>
    Private ReadOnly sTemp As String = Environment.GetEnvironmentVariable("TEMP")

    ''' <summary>
    ''' Only lines inside procedures are numbered; declarations, the header's continuation, blank
    ''' lines, the "1" continuation, Case lines and the Skip: label are left alone, and the count
    ''' runs on from Module1's 7 into Module2's 8.
    ''' </summary>
    Private Const NUMBERED As String = "Option Explicit
Private mCount As Long

Public Sub Hello(ByVal s As String, _
                 ByVal n As Long)
1     Dim x As Long

2     x = n + _
        1
3     Select Case x
        Case 1
4             MsgBox s
        Case Else
5             x = 0
6     End Select
Skip:
7     mCount = x
End Sub
Private Function Twice(ByVal v As Long) As Long
8     Twice = v * 2
End Function"

    ''' <summary>
    ''' xUnit makes a new instance for every test, so this reset runs before each one.
    ''' </summary>
    Public Sub New()
        For Each sFile In {"Module1.bas", "Module2.bas", clsTemp.TW_LICENSE_TFILE}
            File.Delete(Path.Combine(sTemp, sFile))
        Next
        Try
            ' DeleteSetting raises ArgumentException when no settings exist for the name, which is
            ' the normal case on a clean run.
            DeleteSetting(clsTemp.TW_LICENSE_APPNAME)
        Catch ex As ArgumentException
        End Try
        ' Clearing the shared start value leaves numbering at its default, which the expected text
        ' shows as 1.
        lPrjStartLineNum = 0
    End Sub

    ''' <summary>The example's module files, copied beside the tests.</summary>
    Private Shared Function Data(sName As String) As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, sName)
    End Function

    Private Shared Function Original() As String
        ' Each file's first line is dropped because importing does not put it into the module's
        ' code, and the lines are joined with vbLf to match Code.
        Return String.Join(vbLf, {"Module1.bas", "Module2.bas"}.SelectMany(Function(f) File.ReadAllLines(Data(f)).Skip(1)))
    End Function

    Private Shared Function Code(vbp As VBIDE.VBProject) As String
        ' CRLF is turned into LF so that both sides of a comparison use the same line ends;
        ' components are joined in project order.
        Return String.Join(vbLf, vbp.VBComponents.Cast(Of VBIDE.VBComponent).Select(
            Function(c) c.CodeModule.Lines(1, c.CodeModule.CountOfLines).Replace(vbCrLf, vbLf)))
    End Function

    Private Shared Function StartWord() As Word.Application
        Dim app As New Word.Application
        Call New Connect().OnConnection(app)
        Dim vbcs = app.Documents.Add().VBProject.VBComponents
        vbcs.Import(Data("Module1.bas"))
        vbcs.Import(Data("Module2.bas"))
        Return app
    End Function

    Private Shared Function StartExcel() As Excel.Application
        Dim app As New Excel.ApplicationClass
        Call New Connect().OnConnection(app)
        app.Workbooks.Add().VBProject.VBComponents.Import(Data("Module1.bas"))
        Return app
    End Function

    ''' <summary>Clicks the toolbar button with this caption and returns the dialogs' texts.</summary>
    Private Shared Function Click(app As Word.Application, sCaption As String, ParamArray answers() As String) As List(Of String)
        ' Dialogs is created before Execute, so its timer answers any box that the click shows
        ' while Execute blocks, and Seen is read before the timer is disposed.
        Dim controls = app.VBE.CommandBars("ElviTia Tools").Controls
        Using dlg As New Dialogs(answers)
            For i = 1 To controls.Count
                If controls(i).Caption = sCaption Then controls(i).Execute()
            Next
            Return dlg.Seen
        End Using
    End Function

    <Fact>
    Public Sub Toolbar_NewDocumentBuildsFourButtonsOnce()
        Dim app = StartWord()
        ' A second document must not add the buttons again, so the count stays at four.
        app.Documents.Open("Other.doc")

        Dim controls = app.VBE.CommandBars("ElviTia Tools").Controls
        Assert.Equal(4, controls.Count)
        Dim expected = {("Add line numbers", 213), ("Remove line numbers", 214),
                        ("Options for line numbering", 611), ("About VBA Line Numbers with CodeLiner", 49)}
        For i = 1 To 4
            Assert.Equal(expected(i - 1).Item1, controls(i).Caption)
            Assert.Equal(expected(i - 1).Item1, controls(i).TooltipText)
            Assert.Equal(expected(i - 1).Item2, controls(i).FaceId)
            Assert.Equal("DRADEVO_TAG", controls(i).Tag)
        Next
    End Sub

    <Fact>
    Public Sub Toolbar_TrustAccessOffShowsTrustGuidance()
        ' With trust access to the VBA project off, adding a document shows exactly one message,
        ' the trust guidance.
        Dim app As New Word.Application With {.AccessVBOM = False}
        Call New Connect().OnConnection(app)

        Using dlg As New Dialogs()
            app.Documents.Add()
            Assert.StartsWith("Your Excel security may be too restrictive", Assert.Single(dlg.Seen))
        End Using
    End Sub

    <Fact>
    Public Sub Add_NumbersProcedureLinesAcrossModulesOnce()
        Dim app = StartWord()

        Click(app, "Add line numbers")
        Assert.Equal(NUMBERED, Code(app.VBE.ActiveVBProject))

        ' On the second click every procedure line already has a number or is skipped, so the text
        ' does not change.
        Click(app, "Add line numbers")
        Assert.Equal(NUMBERED, Code(app.VBE.ActiveVBProject))
    End Sub

    <Fact>
    Public Sub Remove_RestoresCodeAfterBackingUpToTemp()
        Dim app = StartWord()
        Click(app, "Add line numbers")

        ' Removal first backs both modules up to TEMP, so the backups still hold the numbered text
        ' checked below.
        Click(app, "Remove line numbers")

        Assert.Equal(Original(), Code(app.VBE.ActiveVBProject))
        Assert.Contains("8     Twice = v * 2", File.ReadAllText(Path.Combine(sTemp, "Module2.bas")))
        Assert.Contains("1     Dim x As Long", File.ReadAllText(Path.Combine(sTemp, "Module1.bas")))
    End Sub

    <Fact>
    Public Sub Options_SetsStartRefusesNonIntegersKeepsOnEmpty()
        Dim app = StartWord()

        ' "3.5" is refused with a message and the box is asked again; "100" is then accepted.
        Dim seen = Click(app, "Options for line numbering", "3.5", "100")
        Assert.Equal({"Count line numbers starting from:", "Line number must be an integer and greater than 0.",
                      "Count line numbers starting from:"}, seen)
        ' An empty answer keeps 100 rather than resetting it, as the first added number shows.
        Click(app, "Options for line numbering", "")
        Click(app, "Add line numbers")

        Assert.Contains(vbLf & "100     Dim x As Long", Code(app.VBE.ActiveVBProject))
    End Sub

    <Fact>
    Public Sub About_ShowsItsMessage()
        Dim seen = Click(StartWord(), "About VBA Line Numbers with CodeLiner")

        Assert.StartsWith("VBA Line Numbers with CodeLiner 6.0", Assert.Single(seen))
    End Sub

    <Fact>
    Public Sub Excel_AddAndRemoveCodeLines()
        Dim app = StartExcel()
        Dim clTW As New clsDradeVoCodeLines

        Using New Dialogs()
            ' The Excel project holds only Module1, so the expected text is NUMBERED cut before
            ' Twice.
            clTW.addCodeLines()
        End Using
        Assert.Equal(NUMBERED.Substring(0, NUMBERED.IndexOf(vbLf & "Private Function")), Code(app.Workbooks(1).VBProject))

        clTW.removeCodeLines()
        Assert.Equal(Original().Substring(0, Original().IndexOf(vbLf & "Private Function")), Code(app.Workbooks(1).VBProject))
    End Sub

    <Fact>
    Public Sub Licence_FreshTrialRemindsAfterAddAndRefusesInvalidKey()
        Dim app = StartWord()

        ' After the success message, the answer goes to the licence reminder's key box; the
        ' invalid key is refused, while the trial's first-use date and marker file are written.
        Dim seen = Click(app, "Add line numbers", "XXXX-XXXX-XXXX-XXXX")

        Assert.Equal(2, seen.Count)
        Assert.StartsWith("Code line numbers added successfully!", seen(0))
        Assert.StartsWith("You typed an invalid license key.", seen(1))
        Assert.NotEqual("", GetSetting(clsTemp.TW_LICENSE_APPNAME, clsTemp.TW_LICENSE_SECTION, clsTemp.TW_LICENSE_KEY_FIRSTUSAGE, ""))
        Assert.True(File.Exists(Path.Combine(sTemp, clsTemp.TW_LICENSE_TFILE)))
        Assert.Equal(NUMBERED, Code(app.VBE.ActiveVBProject))
    End Sub

    <Fact>
    Public Sub Licence_UsedTrialWithoutSettingsEndsNotLicensed()
        StartExcel()
        ' A marker with no settings looks like a trial used before, so the check ends False with
        ' the expiry message followed by TW_LICENSE_MSG.
        File.WriteAllText(Path.Combine(sTemp, clsTemp.TW_LICENSE_TFILE), "")

        Using dlg As New Dialogs()
            Assert.False(New clsTemp().bHasValidLicense_wrapper())
            Assert.Equal(2, dlg.Seen.Count)
            Assert.StartsWith("Your trial for the add-in has expired.", dlg.Seen(0))
            Assert.Equal(clsTemp.TW_LICENSE_MSG, dlg.Seen(1))
        End Using
    End Sub

End Class
