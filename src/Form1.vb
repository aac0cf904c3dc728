Public Class Form1

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The fields' initial values are set while the window is created; only changes from now
        ' on connect.
        AddHandler num_JoyID.ValueChanged, AddressOf num_JoyID_ValueChanged
        AddHandler num_FirstSlot.ValueChanged, AddressOf num_FirstSlot_ValueChanged
        ConnectJoystick(JoyID)
    End Sub

    Private Sub num_JoyID_ValueChanged(sender As Object, e As EventArgs)
        ConnectJoystick(CUInt(num_JoyID.Value))
    End Sub

    Private Sub num_FirstSlot_ValueChanged(sender As Object, e As EventArgs)
        FirstSlot = CInt(num_FirstSlot.Value)
        ConnectJoystick(JoyID)
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        SlotsToJoy()
    End Sub

End Class
