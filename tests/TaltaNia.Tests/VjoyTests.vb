''' <summary>
''' The program's jobs through its own code. They share the module's state, the Form1 default
''' instance and the stand-in driver, so each test connects the device that it needs first.
''' </summary>
Public Class VjoyTests

    ''' <summary>
    ''' One form instance lives across all tests, so each test reads txt_Info as the latest connect
    ''' left it.
    ''' </summary>
    Private Shared ReadOnly Form As Form1 = Global.TaltaNia.My.MyProject.Forms.Form1

    Private Shared Function Owned(ByVal id As UInteger) As Boolean
        ' A fresh vJoy object is enough because ownership is held in shared state, so this sees
        ' what the program acquired.
        Return New vJoy().GetVJDStatus(id) = VjdStat.VJD_STAT_OWN
    End Function

    <Fact>
    Public Sub Form1_ListsDevice1OnLoad_AndFollowsItsFields()
        ' Set before Show, because Form1_Load connects JoyID and only hooks the field handlers
        ' afterwards.
        JoyID = 1
        FirstSlot = 1
        Form.Show()
        Assert.Contains("vJoy device 1 acquired", Form.txt_Info.Text)
        Assert.Contains("Number of buttons            8", Form.txt_Info.Text)
        ' With FirstSlot 1 the listing expects AxisX at slot 1, POV 1 at slot 9 after eight axis
        ' slots, and Button 1 at slot 10.
        Assert.Contains("AxisX       1" & vbCrLf, Form.txt_Info.Text)
        Assert.Contains("POV 1       9" & vbCrLf, Form.txt_Info.Text)
        Assert.Contains("Button 1    10" & vbCrLf, Form.txt_Info.Text)

        ' Setting the field raises ValueChanged, whose handler reconnects, so device 1 is expected
        ' to be released.
        Form.num_JoyID.Value = 2
        Assert.False(Owned(1))
        Assert.Contains("vJoy device 2 acquired", Form.txt_Info.Text)
        Assert.Contains("Number of buttons            40", Form.txt_Info.Text)
        Assert.DoesNotContain("POV 1", Form.txt_Info.Text)

        ' The handler stores FirstSlot and reconnects; device 2 must still be owned afterwards.
        Form.num_FirstSlot.Value = 11
        Assert.Equal(11, FirstSlot)
        Assert.True(Owned(2))
        ' Device 2 has no POV, so Button 1 follows the eight axis slots directly: 11 + 8 = 19.
        Assert.Contains("AxisX       11" & vbCrLf, Form.txt_Info.Text)
        Assert.Contains("Button 1    19" & vbCrLf, Form.txt_Info.Text)
    End Sub

    <Fact>
    Public Sub SlotsToJoy_SendsTheSlotFileToTheDevice()
        ' Same file name and size as ReadSlot uses, so these writes reach the program's view of
        ' the slots.
        Using map = MemoryMappedFile.CreateFromFile(Path.Combine(Path.GetTempPath(), "TaltaNia.slots"), FileMode.OpenOrCreate, Nothing, 4000),
              slots = map.CreateViewAccessor()
            ' Writes all slots of the device (device 1: 8 axes, 1 POV, 8 buttons) from FirstSlot on.
            Dim feed = Sub(values As Single())
                           For i = 0 To values.Length - 1
                               ' Slot N lives at byte offset 4 × N, matching ReadSlot.
                               slots.Write(4 * (FirstSlot + i), values(i))
                           Next
                           SlotsToJoy()
                       End Sub
            FirstSlot = 1
            ConnectJoystick(1)
            feed({1000, 0, 200, 0, 0, 0, 0, 1000, 2, 501, 500, 0, 0, 0, 0, 0, 0})
            Dim report = vJoy.LastReport(1)
            ' Slot value 1000 is expected to give the full 32767, and 200 gives 200 / 1000 × 32767
            ' = 6553.4, truncated to 6553.
            Assert.Equal(32767, report.AxisX)
            Assert.Equal(6553, report.AxisZ)
            Assert.Equal(32767, report.Dial)
            Assert.Equal(72UI, report.bHats)
            ' Button slots hold 501 and then 500, so only button 1 (bit 0) is pressed: 500 does
            ' not count as pressed.
            Assert.Equal(1UI, report.Buttons)

            ' All of it moves with FirstSlot; a POV slot of 0 is sent as centered.
            FirstSlot = 100
            feed({200, 0, 0, 0, 0, 0, 0, 0, 0, 0, 600, 0, 0, 0, 0, 0, 0})
            report = vJoy.LastReport(1)
            Assert.Equal(6553, report.AxisX)
            Assert.Equal(UInteger.MaxValue, report.bHats)
            ' The 600 in the second button slot presses button 2, which is bit 1, value 2.
            Assert.Equal(2UI, report.Buttons)

            ' Device 2 (8 axis slots, 40 buttons): button 33 is bit 0 of ButtonsEx1.
            ConnectJoystick(2)
            ' 48 values are the 8 axis slots followed by 40 button slots, so index 8 is button 1
            ' and index 40 is button 33.
            Dim device2(47) As Single
            device2(8) = 1000
            device2(40) = 1000
            feed(device2)
            report = vJoy.LastReport(2)
            Assert.Equal(1UI, report.Buttons)
            Assert.Equal(1UI, report.ButtonsEx1)
        End Using
    End Sub

    <Theory>
    <InlineData(0UI, "Illegal device ID 0")>
    <InlineData(17UI, "Illegal device ID 17")>
    <InlineData(3UI, "vJoy device 3 is not installed or disabled")>
    Public Sub ConnectJoystick_ReportsABadDevice_AndReleasesTheOldOne(ByVal id As UInteger, ByVal message As String)
        ' Device 1 is connected first so that its release by the failed connect can be checked.
        ConnectJoystick(1)
        ConnectJoystick(id)
        Assert.Contains(message, Form.txt_Info.Text)
        Assert.DoesNotContain("acquired", Form.txt_Info.Text)
        Assert.False(Owned(1))
        Assert.False(Owned(id))
    End Sub

End Class
