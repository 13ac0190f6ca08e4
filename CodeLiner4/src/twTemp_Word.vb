Imports Microsoft.VisualBasic.ApplicationServices
Imports Word = Microsoft.Office.Interop.Word

''' <summary>
''' The Word twins of clsTemp's Excel-only licence steps.
''' </summary>
Module twTemp_Word

Public Function bHasValidLicenseReminder_wrapper_Word(ByRef cOfficeApp As Object) As Boolean
 Dim clTW As New clsTemp
 bHasValidLicenseReminder_wrapper_Word = clTW.bHasValidLicenseReminder_Office(cOfficeApp, True, False)
End Function

'Word's documents have no SaveCopyAs, so the marker file is written directly.
Private Function bBackupTemp_Word() As Boolean
' Any failure, including a folder that cannot be written, jumps to PROC_ERR, which returns False
' through PROC_EXIT instead of raising to the caller.
On Error GoTo PROC_ERR
Dim bRet As Boolean, sFolder As String, clTW As New clsTemp
bRet = False

' TEMP is tried first, and TMP only when TEMP yields no folder.
sFolder = CStr(clTW.sBackupFolderTemp("TEMP"))
If sFolder = "" Then
  sFolder = CStr(clTW.sBackupFolderTemp("TMP"))
End If

If sFolder <> "" Then
  sFolder = Trim(sFolder)
  ' One trailing backslash is cut so that the join below adds exactly one; for example "C:\T\"
  ' becomes "C:\T" and the file is written as "C:\T\" followed by the marker's name.
  sFolder = CStr(IIf(Right(sFolder, 1) = "\", Left(sFolder, Len(sFolder) - 1), sFolder))
  ' The file is written empty; the tests treat its presence alone as the sign that a trial has
  ' already started on this machine.
  System.IO.File.WriteAllText(sFolder & "\" & clsTemp.TW_LICENSE_TFILE, "")
  bRet = True
End If

PROC_EXIT:
On Error GoTo 0
bBackupTemp_Word = bRet

Exit Function

PROC_ERR:
bRet = False
Resume PROC_EXIT
End Function

Public Function bIsInTrialMode_Word(ByRef cOfficeApp As Object) As Boolean
Dim bRet As Boolean, sDecrypted As String, sLicenseKeyDate As String, clTW As New clsTemp
bRet = False
Dim lDateDiff As Long
lDateDiff = 29999

Dim arrE() As String
arrE = clTW.arrGetSettingLicenseKeyNumber()
sDecrypted = clTW.sDecryptedLicense(arrE)
sLicenseKeyDate = GetSetting(clsTemp.TW_LICENSE_APPNAME, clsTemp.TW_LICENSE_SECTION, clsTemp.TW_LICENSE_KEY_FIRSTUSAGE, "")

' A fresh install is recognised by a decrypted key made only of dashes, or none, together with no
' stored first-use date; only then, and only when the marker file is absent, is a trial started.
If Replace(sDecrypted, "-", "", , -1) = "" _
   And sLicenseKeyDate = "" Then
  If Not clTW.bDoesTempExist() Then
    clTW.SaveSettingLicenseKeyNumber(clsTemp.TW_LICENSE_SETTING_TRIAL)
    sLicenseKeyDate = clTW.sFormatDate()
    SaveSetting(clsTemp.TW_LICENSE_APPNAME, clsTemp.TW_LICENSE_SECTION, clsTemp.TW_LICENSE_KEY_FIRSTUSAGE, sLicenseKeyDate)
    If Not bBackupTemp_Word() Then
      ' This function has no handler, so failing to write the marker raises the error to the
      ' caller after the trial settings are already saved.
      Err.Raise(vbObjectError + clsTemp.TW_ERROR_INVALID_TFILE)
    End If
  End If
End If

' The settings are read again so that a trial started just above is seen by the check below.
arrE = clTW.arrGetSettingLicenseKeyNumber()
sDecrypted = clTW.sDecryptedLicense(arrE)
sLicenseKeyDate = GetSetting(clsTemp.TW_LICENSE_APPNAME, clsTemp.TW_LICENSE_SECTION, clsTemp.TW_LICENSE_KEY_FIRSTUSAGE, "")
' The difference counts whole days from first use to now; for example, a first use three days ago
' gives 3.
lDateDiff = DateDiff("d", clTW.dUnformatDate(sLicenseKeyDate), Now)

' The result is True only for the trial key within TW_LICENSE_TRIALLENGTH days, inclusive; a
' first-use date in the future gives a negative difference and fails.
If sDecrypted = clTW.sFormattedLicense(clsTemp.TW_LICENSE_SETTING_TRIAL) And _
   lDateDiff >= 0 And lDateDiff <= clsTemp.TW_LICENSE_TRIALLENGTH Then
  bRet = True
End If

bIsInTrialMode_Word = bRet
End Function

'Word has no Wait, so the loop handles events until the time has passed.
Public Sub waitXseconds_Word(ByRef cOfficeApp As Object, Optional dblSeconds As Double = clsTemp.TW_LICENSE_WAITSECONDS)
On Error GoTo PROC_ERR

Dim dtNow As Date, oApp As WindowsFormsApplicationBase
oApp = New WindowsFormsApplicationBase

dtNow = DateAdd("s", dblSeconds, Now)
cOfficeApp.System.Cursor = Word.WdCursorType.wdCursorWait

Do While dtNow > Now
  oApp.DoEvents()
  ' Each 50 ms pause keeps the loop from spinning while events are still handled about twenty
  ' times a second.
  System.Threading.Thread.Sleep(50)
Loop

cOfficeApp.System.Cursor = Word.WdCursorType.wdCursorNormal
On Error GoTo 0
Exit Sub

' On an error the cursor is reset, so Word is not left showing the wait cursor.
PROC_ERR:
cOfficeApp.System.Cursor = Word.WdCursorType.wdCursorNormal
On Error GoTo 0
End Sub

End Module
