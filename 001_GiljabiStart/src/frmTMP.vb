''' <summary>
''' Declares frmtmp, which adds no members or behavior here.
''' </summary>
Public Class frmtmp

End Class
