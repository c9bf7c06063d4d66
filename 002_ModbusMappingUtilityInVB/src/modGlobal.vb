''' <summary>
''' The connection that the connection dialog opens and the main window reads through, shared by
''' both forms, and the program's start.
''' </summary>
Module modGlobal

    ''' <summary>
    ''' The connection dialog's choice, "Serial" or "TCP".
    ''' </summary>
    Public gstrConnectionType As String = ""
    Public objSerialPort As New SerialPort
    Public _LobjTCPPort As New TcpClient
    Public _LObjNetworkStream As NetworkStream

    ''' <summary>
    ''' Runs the main window's default instance, the one that the connection dialog reaches as
    ''' frmModbusSub.
    ''' </summary>
    Sub Main()
        Application.Run(frmModbusSub)
    End Sub

End Module
