''' <summary>
''' Run through Application.Run when the -debug option is given.
''' </summary>
Public Class frmDebug

End Class
