Attribute VB_Name = "Module1"
Option Explicit
Private mCount As Long

Public Sub Hello(ByVal s As String, _
                 ByVal n As Long)
    Dim x As Long

    x = n + _
        1
    Select Case x
        Case 1
            MsgBox s
        Case Else
            x = 0
    End Select
Skip:
    mCount = x
End Sub
