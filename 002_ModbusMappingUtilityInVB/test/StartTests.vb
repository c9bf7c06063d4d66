Imports System.Windows.Forms
Imports ModbusMappingUtilityInVB
Imports ModbusMappingUtilityInVB.My
Imports Xunit

' The forms share the connection of modGlobal, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class StartTests

    <Fact>
    Public Sub MainOpensTheMainWindowWithItsDefaultsAndExitEndsIt()
        ' Stays Nothing if the tick never runs, so the assertion below then fails.
        Dim defaults As String() = Nothing
        ' The tick fires on this thread only once Main's message loop runs, so the main window has
        ' already been shown.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                ' Disposing first keeps a second tick from reading the window again.
                timer.Dispose()
                Dim main = MyProject.Forms.frmModbusSub
                defaults = {main.Text, main.txtDeviceAddress.Text, main.txtLength.Text, main.txtDeviceID.Text,
                            main.cmbModbusPointType.Text, main.btnRead1.Enabled.ToString()}
                ' Exit must end the message loop; otherwise Main below never returns.
                main.ExitToolStripMenuItem.PerformClick()
            End Sub
        timer.Start()

        modGlobal.Main()

        Assert.Equal({"Modbus Mapping Style", "3901", "10", "1", "03 : HOLDING REGISTER", "False"}, defaults)
    End Sub

End Class
