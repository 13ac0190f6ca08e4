''' <summary>
''' Created by CWordEvents.SetupControls, which uses none of its members.
''' </summary>
Public Class clsGlobalsWord
End Class
