''' <summary>
''' Shows the server's error log; frmmain fills txtLog before showing it.
''' </summary>
Public Class frmLog

End Class
