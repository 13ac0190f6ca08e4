Imports Microsoft.Office.Interop
Imports Microsoft.VisualBasic.ApplicationServices

Public Class clsTemp

#Region "#declares"

''' <summary>
''' Text of the final message shown by bHasValidLicense when no valid license is found.
''' </summary>
Public Const TW_LICENSE_MSG As String = "'VBA Line Numbers with CodeLiner' is not licensed."
''' <summary>
''' The length of this trial setting, 16 characters, sets the key length everywhere else: 16 stored
''' values, 16 positions in TW_LICENSE_SETTING_PAID and the loop bound in sFormattedLicense.
''' </summary>
Public Const TW_LICENSE_SETTING_TRIAL As String = "8ik8eaxi6encsnz6"
Public Const TW_LICENSE_APPNAME As String = "XLS6 System Array"
Public Const TW_LICENSE_SECTION As String = "Elements"
Public Const TW_LICENSE_KEY_FIRSTUSAGE As String = "Default Element"
''' <summary>
''' Trial length in days; bIsInTrialMode accepts 0 to 3 days since the first recorded use,
''' inclusive.
''' </summary>
Public Const TW_LICENSE_TRIALLENGTH As Integer = 3
Public Const TW_LICENSE_NUMOFATTEMPTS As Integer = 3
''' <summary>
''' Used as seconds by waitXseconds and as days by dUnformatDate, which backdates a missing or bad
''' date by 6 days so it falls outside the 3-day trial.
''' </summary>
Public Const TW_LICENSE_WAITSECONDS As Integer = 6
''' <summary>
''' Number of entries in arrLicenseValueMap: 26 lowercase letters plus 10 digits.
''' </summary>
Public Const TW_LICENSE_MAXCHAR As Integer = 36
''' <summary>
''' Indexes into each two-element pair of arrLicenseValueMap: 0 is the plain character and 1 is its
''' stored token.
''' </summary>
Public Const TW_LICENSE_DECRYPTED_ITEM As Integer = 0
Public Const TW_LICENSE_ENCRYPTED_ITEM As Integer = 1
Public Const TW_LICENSE_DELIMITER As String = "-"
Public Const TW_LICENSE_GROUPS_PER_LICENSE As Integer = 4
''' <summary>
''' sFormatDate and dUnformatDate write the same offset of 31 as a literal rather than reading this
''' constant.
''' </summary>
Public Const TW_LICENSE_DATE_OFFSET As Integer = 31
Public Const TW_LICENSE_TFILE As String = "twswT006.tmp"
Public Const TW_ERROR_INVALID_DATE As Integer = 6000
Public Const TW_ERROR_INVALID_TFILE As Integer = 6001

#End Region

#Region "#license"

''' <summary>
''' Returns one settings value name per license character, 16 in all, so character l is stored under
''' name l.
''' </summary>
Private Function TW_LICENSE_KEY_NUMBER() As Object
  TW_LICENSE_KEY_NUMBER = New String() {"Element Mask", _
     "MRU (0)", "MRU (1)", "MRU (2)", "MRU (3)", "MRU (4)", _
       "MRU (5)", "MRU (6)", "MRU (7)", "MRU (8)", _
         "MRU (9)", "MRU (10)", "MRU (11)", "MRU (12)", _
           "MRU (13)", "MRU (14)"}

End Function

''' <summary>
''' Substitution table of pairs. Encoding and decoding both scan it in order and stop at the first
''' match, so a character or token not in the table maps to an empty string.
''' </summary>
Private Function arrLicenseValueMap() As Object
  Dim arr(TW_LICENSE_MAXCHAR - 1) As Object
  arr(0) = New String() {"a", "9"}
  arr(1) = New String() {"b", "-17"}
  arr(2) = New String() {"c", "-18"}
  arr(3) = New String() {"d", "-9"}
  arr(4) = New String() {"e", "-26"}
  arr(5) = New String() {"f", "-25"}
  arr(6) = New String() {"g", "-8"}
  arr(7) = New String() {"h", "4"}
  arr(8) = New String() {"i", "6"}
  arr(9) = New String() {"j", "-22"}
  arr(10) = New String() {"k", "-15"}
  arr(11) = New String() {"l", "-3"}
  arr(12) = New String() {"m", "-20"}
  arr(13) = New String() {"n", "-16"}
  arr(14) = New String() {"o", "2"}
  arr(15) = New String() {"p", "-5"}
  arr(16) = New String() {"q", "-24"}
  arr(17) = New String() {"r", "-19"}
  arr(18) = New String() {"s", "-2"}
  arr(19) = New String() {"t", "-12"}
  arr(20) = New String() {"u", "-13"}
  arr(21) = New String() {"v", "3"}
  arr(22) = New String() {"w", "-1"}
  arr(23) = New String() {"x", "10"}
  arr(24) = New String() {"y", "0"}
  arr(25) = New String() {"z", "-21"}
  arr(26) = New String() {"0", "-6"}
  arr(27) = New String() {"1", "1"}
  arr(28) = New String() {"2", "-4"}
  arr(29) = New String() {"3", "-10"}
  arr(30) = New String() {"4", "99"}
  arr(31) = New String() {"5", "5"}
  arr(32) = New String() {"6", "8"}
  arr(33) = New String() {"7", "-7"}
  arr(34) = New String() {"8", "-14"}
  arr(35) = New String() {"9", "-11"}

  arrLicenseValueMap = arr
End Function

''' <summary>
''' Paid-key rule: one array per key position, each listing the three characters accepted at that
''' position; the array count follows the trial setting's length.
''' </summary>
Private Function TW_LICENSE_SETTING_PAID() As Object
  Dim arr(Len(TW_LICENSE_SETTING_TRIAL) - 1) As Object

  arr(0) = New String() {"8", "j", "1"}
  arr(1) = New String() {"4", "u", "s"}
  arr(2) = New String() {"5", "j", "k"}
  arr(3) = New String() {"g", "e", "m"}
  arr(4) = New String() {"1", "e", "g"}
  arr(5) = New String() {"p", "a", "w"}
  arr(6) = New String() {"t", "x", "h"}
  arr(7) = New String() {"i", "q", "v"}
  arr(8) = New String() {"q", "n", "e"}
  arr(9) = New String() {"v", "b", "6"}
  arr(10) = New String() {"n", "s", "a"}
  arr(11) = New String() {"d", "c", "h"}
  arr(12) = New String() {"s", "f", "y"}
  arr(13) = New String() {"3", "n", "8"}
  arr(14) = New String() {"z", "o", "i"}
  arr(15) = New String() {"u", "5", "i"}
  TW_LICENSE_SETTING_PAID = arr
End Function

''' <summary>
''' Builds an eight-digit string from today: day plus 31 (always 32 to 62, so two digits), then the
''' two-digit month, then the year plus 31. For example, day 5 gives "36" followed by the month and
''' the shifted year.
''' </summary>
Public Function sFormatDate() As String
Dim strF As String
Dim iYear As String, iM As String, iD As String

iYear = CStr(Year(Now))
iM = Right("0" & Trim(CStr(Month(Now))), 2)
iD = Right("0" & Trim(CStr(Day(Now))), 2)

iD = Right("0" & Trim(CStr(CLng(iD) + 31)), 2)
iYear = CStr(CLng(iYear) + 31)

strF = Replace(iD & iM & iYear, " ", "", , -1)

If IsNumeric(strF) And Len(strF) = 8 Then
  sFormatDate = strF
Else
  Err.Raise(TW_ERROR_INVALID_DATE)
  sFormatDate = "xxxxxxxx"
End If
End Function

''' <summary>
''' Reverses sFormatDate: "36" in the day slot becomes 36 - 31 = 5, padded to "05". The year loses
''' 31, and the parts are reordered to yyyymmdd so DateSerial can read them.
''' </summary>
Public Function dUnformatDate(sFormattedDate As String) As Date

'Make sure the installation date exists!
If Trim(sFormattedDate) = "" Then
  dUnformatDate = DateAdd("d", -TW_LICENSE_WAITSECONDS, Now)
  Exit Function
End If

Dim iYear As String, iM As String, iD As String

'License date: dd mm yyyy, minus 31
iD = Right("00" & Trim(CStr(CLng(Left(sFormattedDate, 2)) - 31)), 2)
iM = Mid(sFormattedDate, 3, 2)
iYear = Right("0000" & Trim(CStr(CLng(Right(sFormattedDate, 4)) - 31)), 4)

' Reassigns the parameter, so a caller passing a variable by reference gets the reordered yyyymmdd
' text back.
sFormattedDate = iYear & iM & iD

If IsNumeric(sFormattedDate) And Len(sFormattedDate) = 8 Then
  dUnformatDate = DateSerial(CInt(Left(sFormattedDate, 4)), CInt(Mid(sFormattedDate, 5, 2)), CInt(Right(sFormattedDate, 2)))
Else
  Err.Raise(TW_ERROR_INVALID_DATE)
  dUnformatDate = DateAdd("d", -TW_LICENSE_WAITSECONDS, Now)
End If
End Function

''' <summary>
''' Reads all 16 stored token values; GetSetting returns "" for any value not yet written, so a
''' fresh machine yields 16 empty strings.
''' </summary>
Public Function arrGetSettingLicenseKeyNumber() As String()
Dim l As Long
Dim aret() As String

ReDim aret(UBound(TW_LICENSE_KEY_NUMBER()))

For l = 0 To UBound(TW_LICENSE_KEY_NUMBER())
  aret(l) = GetSetting(TW_LICENSE_APPNAME, TW_LICENSE_SECTION, CStr(TW_LICENSE_KEY_NUMBER()(l)), "")
Next l

arrGetSettingLicenseKeyNumber = aret
End Function

''' <summary>
''' Linear lookup from stored token to plain character; an unknown or empty token gives "".
''' </summary>
Private Function sFindDecryptedItem(ByVal e As String) As String
Dim s As String, item As Object
s = ""

For Each item In arrLicenseValueMap()
  If item(TW_LICENSE_ENCRYPTED_ITEM) = e Then
    s = CStr(item(TW_LICENSE_DECRYPTED_ITEM))
    Exit For
  End If
Next item

sFindDecryptedItem = s
End Function

''' <summary>
''' Decodes each token and concatenates the results, then groups them as XXXX-XXXX-XXXX-XXXX. An
''' all-empty array decodes to "", and sFormattedLicense returns "" for that.
''' </summary>
Public Function sDecryptedLicense(ByRef arrE() As String) As String
Dim l As Long, s As String

s = ""
For l = 0 To UBound(arrE)
  s = s & sFindDecryptedItem(arrE(l))
Next l

s = sFormattedLicense(s)

sDecryptedLicense = s
End Function

''' <summary>
''' Linear lookup from plain character to token; characters outside a-z and 0-9 give "".
''' </summary>
Private Function sFindEncryptedItem(ByVal d As String) As String
Dim s As String, item As Object
s = ""

For Each item In arrLicenseValueMap()
  If item(TW_LICENSE_DECRYPTED_ITEM) = d Then
    s = CStr(item(TW_LICENSE_ENCRYPTED_ITEM))
    Exit For
  End If
Next item

sFindEncryptedItem = s
End Function

Private Function arrEncryptedLicense(ByVal s As String) As String()
' Normalises the key the same way sFormattedLicense does: trimmed, lowercased, with dashes and
' spaces removed, so a formatted key yields one token per key character.
s = Replace(Replace(LCase(Trim(s)), "-", "", , -1), " ", "", , -1)
Dim l As Long, c As String

Dim aret() As String
ReDim aret(0 To Len(s) - 1)

Dim arrVM() As Object
arrVM = arrLicenseValueMap()

For l = 1 To Len(s)
  c = Mid(s, CInt(l), 1)
  aret(l - 1) = sFindEncryptedItem(c)
Next l

arrEncryptedLicense = aret
End Function

''' <summary>
''' Writes token l under value name l. The encoded length comes from the input, so the input should
''' have at most 16 key characters or the name lookup runs past its array.
''' </summary>
Public Sub SaveSettingLicenseKeyNumber(d As String)
Dim arrLN() As String
ReDim arrLN(UBound(TW_LICENSE_KEY_NUMBER()))

' The ReDim above is replaced here; the array's length is that of the normalised input.
arrLN = arrEncryptedLicense(d)

Dim l As Long
For l = 0 To UBound(arrLN)
  SaveSetting(TW_LICENSE_APPNAME, TW_LICENSE_SECTION, CStr(TW_LICENSE_KEY_NUMBER()(l)), arrLN(l))
Next l

End Sub

''' <summary>
''' Walks the environment block by index; each Environ(n) entry has the form NAME=value, and the
''' walk stops at the first empty entry. The name match ignores case, and only the first "NAME="
''' occurrence is stripped from the result.
''' </summary>
Public Function sBackupFolderTemp(sEnvVar As String) As Object
Dim sOutput As String, sFolder As String, lCnt As Integer

sFolder = ""
lCnt = 1
Do
  sOutput = Environ(lCnt)
  If UCase(Trim(sOutput)) Like UCase(Trim(sEnvVar & "=*")) Then
    sFolder = Replace(sOutput, sEnvVar & "=", "", , , vbTextCompare)
    Exit Do
  End If
  lCnt = lCnt + 1
Loop While sOutput <> ""

sBackupFolderTemp = sFolder
End Function

''' <summary>
''' Writes the marker file TW_LICENSE_TFILE into the TEMP folder, or TMP if TEMP is unset, by saving
''' a copy of Workbooks(1) through XL. Any error makes it return False.
''' </summary>
Private Function bBackupTemp() As Boolean
On Error GoTo PROC_ERR
Dim bRet As Boolean
bRet = False

Dim sFolder As String
sFolder = CStr(sBackupFolderTemp("TEMP"))
If sFolder = "" Then
  sFolder = CStr(sBackupFolderTemp("TMP"))
End If

If sFolder <> "" Then
  sFolder = Trim(sFolder)
  ' Strips one trailing backslash so the path join below does not produce a doubled separator.
  sFolder = CStr(IIf(Right(sFolder, 1) = "\", Left(sFolder, Len(sFolder) - 1), sFolder))

  Dim bEnableAlerts As Boolean
  bEnableAlerts = XL.Application.DisplayAlerts
  ' Alerts are switched off so SaveCopyAs does not prompt, for instance when the marker file
  ' already exists.
  XL.Application.DisplayAlerts = False
  XL.Workbooks(1).SaveCopyAs(sFolder & "\" & TW_LICENSE_TFILE)
  XL.Application.DisplayAlerts = bEnableAlerts

  bRet = True
End If

PROC_EXIT:
On Error GoTo 0
bBackupTemp = bRet

Exit Function

PROC_ERR:
bRet = False
Resume PROC_EXIT
End Function

''' <summary>
''' Raises TW_ERROR_INVALID_TFILE when neither TEMP nor TMP is set. Otherwise it looks for the
''' marker file first in TEMP, then in TMP, and is True if either holds it.
''' </summary>
Public Function bDoesTempExist() As Boolean
Dim bRet As Boolean, sFolder As String
bRet = False

sFolder = CStr(sBackupFolderTemp("TEMP"))
If sFolder = "" Then
  sFolder = CStr(sBackupFolderTemp("TMP"))
End If

If Trim(sFolder) = "" Then
  Err.Raise(TW_ERROR_INVALID_TFILE)
Else
  sFolder = CStr(sBackupFolderTemp("TEMP"))
  If sFolder <> "" Then
    sFolder = Trim(sFolder)
    sFolder = CStr(IIf(Right(sFolder, 1) = "\", Left(sFolder, Len(sFolder) - 1), sFolder))

    bRet = Dir(sFolder & "\" & TW_LICENSE_TFILE) <> ""
  End If

  If bRet = False Then
    sFolder = CStr(sBackupFolderTemp("TMP"))
    If sFolder <> "" Then
      sFolder = Trim(sFolder)
      sFolder = CStr(IIf(Right(sFolder, 1) = "\", Left(sFolder, Len(sFolder) - 1), sFolder))

      bRet = Dir(sFolder & "\" & TW_LICENSE_TFILE) <> ""
    End If
  End If
End If

bDoesTempExist = bRet
End Function

''' <summary>
''' First-use check: only when no key tokens and no first-usage date are stored, and no marker file
''' exists, does it store the trial key, store today's encoded date and write the marker. It then
''' re-reads everything and reports trial mode when the stored key equals the trial key and 0 to 3
''' days have passed.
''' </summary>
Private Function bIsInTrialMode() As Boolean
Dim bRet As Boolean, sDecrypted As String, sLicenseKeyDate As String
bRet = False
Dim lDateDiff As Long
lDateDiff = 29999

Dim arrE() As String
arrE = arrGetSettingLicenseKeyNumber()
sDecrypted = sDecryptedLicense(arrE)
sLicenseKeyDate = GetSetting(TW_LICENSE_APPNAME, TW_LICENSE_SECTION, TW_LICENSE_KEY_FIRSTUSAGE, "")

If Replace(sDecrypted, "-", "", , -1) = "" _
   And sLicenseKeyDate = "" Then
  ' If the marker file exists while the stored values are empty, nothing is written. The date then
  ' stays blank, dUnformatDate returns 6 days ago and the result is False.
  If Not bDoesTempExist() Then
    SaveSettingLicenseKeyNumber(TW_LICENSE_SETTING_TRIAL)
    sLicenseKeyDate = sFormatDate()
    SaveSetting(TW_LICENSE_APPNAME, TW_LICENSE_SECTION, TW_LICENSE_KEY_FIRSTUSAGE, sLicenseKeyDate)
    If Not bBackupTemp() Then
      Err.Raise(vbObjectError + TW_ERROR_INVALID_TFILE)
    End If
  End If
End If

' Read again because the block above may have just written the values.
arrE = arrGetSettingLicenseKeyNumber()
sDecrypted = sDecryptedLicense(arrE)
sLicenseKeyDate = GetSetting(TW_LICENSE_APPNAME, TW_LICENSE_SECTION, TW_LICENSE_KEY_FIRSTUSAGE, "")
lDateDiff = DateDiff("d", dUnformatDate(sLicenseKeyDate), Now)

If sDecrypted = sFormattedLicense(TW_LICENSE_SETTING_TRIAL) And _
   lDateDiff >= 0 And lDateDiff <= TW_LICENSE_TRIALLENGTH Then
  bRet = True
End If

bIsInTrialMode = bRet
End Function

''' <summary>
''' Valid only if the stored tokens decode to a key that passes the per-position paid check; a
''' stored trial key counts only if it happens to satisfy that check.
''' </summary>
Public Function bHasAlreadyPaidLicense() As Boolean
Dim bRet As Boolean

bRet = False
Dim arrE() As String, sDecrypted As String
arrE = arrGetSettingLicenseKeyNumber()
sDecrypted = sDecryptedLicense(arrE)

If bIsGivenLicenseSettingValid(sDecrypted) Then
  bRet = True
End If

bHasAlreadyPaidLicense = bRet
End Function

''' <summary>
''' Checks the first 16 normalised characters one position at a time against that position's three
''' accepted characters. Extra characters are ignored; a shorter key leaves Mid returning "" at the
''' missing positions, so those fail.
''' </summary>
Public Function bIsGivenLicenseSettingValid(ByVal sGivenLicenseSetting As String) As Boolean
Dim bRet As Boolean
Dim iGroupCnt As Long, iCnt As Long, ch As String
Dim bFound As Boolean, lFound As Long
bRet = False

lFound = 0
bFound = False

If Len(sGivenLicenseSetting) > 0 Then
  sGivenLicenseSetting = Replace(Replace(LCase(Trim(sGivenLicenseSetting)), " ", "", , -1), "-", "", , -1)

  For iGroupCnt = 0 To UBound(TW_LICENSE_SETTING_PAID())
    ch = Mid(sGivenLicenseSetting, CInt(iGroupCnt + 1), 1)
    For iCnt = 0 To UBound(TW_LICENSE_SETTING_PAID()(iGroupCnt))
      If TW_LICENSE_SETTING_PAID()(iGroupCnt)(iCnt) = ch Then
        bFound = True
      End If
    Next iCnt

    If bFound Then
      lFound = lFound + 1
    End If

    bFound = False
  Next iGroupCnt
End If

' All 16 positions must match.
If lFound = UBound(TW_LICENSE_SETTING_PAID()) + 1 Then
  bRet = True
End If

bIsGivenLicenseSettingValid = bRet
End Function

''' <summary>
''' Takes the first 16 normalised characters and puts the delimiter before positions 4, 8 and 12.
''' Input "abc" gives "abc---", because positions past the end add nothing but the dashes are still
''' inserted; empty input gives "".
''' </summary>
Public Function sFormattedLicense(ByVal d As String) As String
Dim c As String, iSeparators As Long
' 16 / 4 - 1 = 3 separators, so arrLS has 19 slots.
iSeparators = CLng(Len(TW_LICENSE_SETTING_TRIAL) / TW_LICENSE_GROUPS_PER_LICENSE - 1)
Dim arrLS(CInt(Len(TW_LICENSE_SETTING_TRIAL) + iSeparators - 1)) As String

d = Replace(Replace(LCase(Trim(d)), "-", "", , -1), " ", "", , -1)

Dim S As String, lTW As Long
S = ""

If d = "" Then
  sFormattedLicense = S
  Exit Function
End If

For lTW = 0 To Len(TW_LICENSE_SETTING_TRIAL) - 1
  c = Mid(d, CInt(lTW + 1), 1)
  If lTW Mod TW_LICENSE_GROUPS_PER_LICENSE = 0 And lTW > 0 Then
    S = S & TW_LICENSE_DELIMITER
  End If
  S = S & c
Next lTW

sFormattedLicense = S
End Function

''' <summary>
''' Sets the wait cursor through XL, processes pending events, then waits until the deadline through
''' XL.Wait. The default cursor is restored on both the normal and the error path.
''' </summary>
Private Sub waitXseconds(Optional dblSeconds As Double = TW_LICENSE_WAITSECONDS)
On Error GoTo PROC_ERR

Dim dtNow As Date, oApp As WindowsFormsApplicationBase
oApp = New WindowsFormsApplicationBase

dtNow = DateAdd("s", dblSeconds, Now)
XL.Cursor = Excel.XlMousePointer.xlWait

' A zero or negative wait gives a deadline that is not in the future, so the wait is skipped.
If dtNow > Now Then
  XL.Cursor = Excel.XlMousePointer.xlWait
  oApp.DoEvents()
  XL.Wait(dtNow)
End If

XL.Cursor = Excel.XlMousePointer.xlDefault
On Error GoTo 0
Exit Sub

PROC_ERR:
XL.Cursor = Excel.XlMousePointer.xlDefault
On Error GoTo 0
End Sub

Public Sub savePaidLicense(ByVal sPaidLicense As String)
  SaveSettingLicenseKeyNumber(sPaidLicense)
End Sub

Public Sub informOfValidKey()
  MsgBox("License key successfully registered.", vbOKOnly + vbApplicationModal + vbDefaultButton1, "VBA Line Numbers with CodeLiner")
End Sub

''' <summary>
''' Passes at once in trial mode or with a stored paid key. Otherwise it prompts until a valid key,
''' a blank or cancelled reply, or the fourth attempt (lLoops reaches 4, which exceeds 3). On
''' failure it waits 6 seconds before the message.
''' </summary>
Private Function bHasValidLicense() As Boolean
Dim bRet As Boolean, sResponse As String, lLoops As Long
Dim sMessage As String = "Your trial for the add-in has expired."

bRet = False
lLoops = 0

If bIsInTrialMode() Or bHasAlreadyPaidLicense() Then
  bRet = True
Else
  Do
    lLoops = lLoops + 1

    sResponse = InputBox(sMessage & vbNewLine & vbNewLine & _
                          "- VBA Line Numbers with CodeLiner" & vbNewLine & _
                          "  can be purchased on the web:" & vbNewLine & vbNewLine & _
                          "  http://www.vendor.example" & vbNewLine & vbNewLine & _
                          "- If you already purchased a license key, " & vbNewLine & _
                          "type your license key below then click OK:" & vbNewLine & vbNewLine & _
                          "e.g. XXXX-XXXX-XXXX-XXXX", _
                          "VBA Line Numbers with CodeLiner")

    ' A blank reply formats to "", which ends the loop. Typed junk like "abc" becomes "abc---",
    ' which is not blank, so the prompt repeats.
    sResponse = sFormattedLicense(sResponse)
    If bIsGivenLicenseSettingValid(sResponse) Then
      bRet = True
      savePaidLicense(sResponse)
      sMessage = ""
      informOfValidKey()
    Else
      sMessage = "You typed an invalid license key."
    End If
  Loop While Not (bRet Or sResponse = "" Or lLoops > TW_LICENSE_NUMOFATTEMPTS)
End If

If Not bRet Then
  waitXseconds()
  MsgBox(TW_LICENSE_MSG, vbOKOnly + vbApplicationModal + vbCritical + vbDefaultButton1, "VBA Line Numbers with CodeLiner")
End If

bHasValidLicense = bRet
End Function

  ''' <summary>
  ''' Prompts only while the trial is active and no paid key is stored; any other state returns True
  ''' without prompting. Prompts after the first are preceded by a 3-second wait, and the loop ends
  ''' on a valid key, a blank reply or the fourth attempt.
  ''' </summary>
  Public Function bHasValidLicenseReminder_Office(ByRef cOfficeApp As Object, bIsWord As Boolean, bIsAccess As Boolean) As Boolean
    Dim bRet As Boolean, sResponse As String, lLoops As Long, sMessage As String, bIsInTrialModeActually As Boolean

    bRet = False
    sMessage = "Code line numbers added successfully!"
    lLoops = 0

    If bIsAccess Then
      MsgBox("UNCOMMENT ACCESS SUB HERE")
    ElseIf bIsWord Then
      bIsInTrialModeActually = twTemp_Word.bIsInTrialMode_Word(cOfficeApp) And Not bHasAlreadyPaidLicense()
    Else
      bIsInTrialModeActually = bIsInTrialMode() And Not bHasAlreadyPaidLicense()
    End If

    If bIsInTrialModeActually Then
      Do
        lLoops = lLoops + 1

        If lLoops > 1 Then
          If bIsAccess Then
            MsgBox("UNCOMMNET ACCESS SUB HERE")
          ElseIf bIsWord Then
            twTemp_Word.waitXseconds_Word(cOfficeApp, 3)
          Else
            waitXseconds(3)
          End If
        End If
        sResponse = InputBox(sMessage & vbNewLine & vbNewLine & _
                             "- VBA Line Numbers with CodeLiner" & vbNewLine & _
                             "  can be purchased on the web:" & vbNewLine & _
                             "  http://www.vendor.example" & vbNewLine & vbNewLine & _
                             "- If you already purchased a license key, " & vbNewLine & _
                             "type your license key below then click OK:" & vbNewLine & vbNewLine & _
                             "e.g. XXXX-XXXX-XXXX-XXXX", _
                             "VBA Line Numbers with CodeLiner")
        ' Cleared so the opening success text appears only on the first prompt; a later prompt
        ' shows either nothing or the invalid-key text.
        sMessage = ""

        sResponse = sFormattedLicense(sResponse)
        If bIsGivenLicenseSettingValid(sResponse) Then
          bRet = True
          savePaidLicense(sResponse)
          informOfValidKey()
        Else
          sMessage = "You typed an invalid license key."
        End If
      Loop While Not (bRet Or sResponse = "" Or lLoops > TW_LICENSE_NUMOFATTEMPTS)
    Else
      bRet = True
    End If

    ' The closing message appears only when no valid key was accepted and the last reply was not
    ' blank, so cancelling the prompt ends silently.
    If Not bRet _
       And Trim(sResponse) <> "" Then
      MsgBox(sMessage & _
              vbNewLine & vbNewLine & _
              "- VBA Line Numbers with CodeLiner " & _
              " can be purchased on the web:" & vbNewLine & _
              "  http://www.vendor.example" & vbNewLine & vbNewLine & _
              "- If you already purchased a license key, go to:" & vbNewLine & _
              "  http://www.vendor.example" & vbNewLine & _
              "  or e-mail: sales@vendor.example", _
             vbOKOnly + vbApplicationModal + vbCritical + vbDefaultButton1, "VBA Line Numbers with CodeLiner")
    End If

    bHasValidLicenseReminder_Office = bRet
  End Function

Public Function bHasValidLicense_wrapper() As Boolean
 bHasValidLicense_wrapper = bHasValidLicense()
End Function

Public Function bHasValidLicenseReminder_wrapper() As Boolean
 ' Nothing, False, False select the branch that uses bIsInTrialMode and waitXseconds.
 bHasValidLicenseReminder_wrapper = bHasValidLicenseReminder_Office(Nothing, False, False)
End Function

#End Region
End Class
