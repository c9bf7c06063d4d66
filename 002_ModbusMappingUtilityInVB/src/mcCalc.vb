''' <summary>
''' The read in frmModbusSub makes one of these and calls nothing on it.
''' </summary>
Public Class mcCalc

End Class
