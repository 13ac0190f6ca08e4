Attribute VB_Name = "Module2"
Private Function Twice(ByVal v As Long) As Long
    Twice = v * 2
End Function
