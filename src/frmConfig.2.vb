''' <summary>
''' Run through Application.Run when the -config option is given.
''' </summary>
Public Class frmConfig

End Class
