' Feeds a vJoy virtual joystick from a bank of numbered slots. ConnectJoystick must run first: it
' releases any device held before, takes the chosen one (acquiring it when free), stores its
' button and continuous POV counts in module fields, and prints its capabilities and slot map into
' Form1.txt_Info. SlotsToJoy then reads the slots in that same order from FirstSlot (eight axes,
' then each continuous POV, then each button), scales them into iReport and sends it with
' UpdateVJD. Both Subs share joystick, iReport, JoyID and the counts, so a change to the slot
' order in one needs the same change in the other.
Imports vJoyInterfaceWrap
Imports vJoyInterfaceWrap.vJoy

Module Module_Vjoy

    ''' <summary>
    ''' Stays Nothing until the first ConnectJoystick call; SlotsToJoy returns at once while it is
    ''' Nothing.
    ''' </summary>
    Friend joystick As vJoy

    ''' <summary>
    ''' One report is reused; each SlotsToJoy call overwrites the axis, hat and button fields before
    ''' sending it.
    ''' </summary>
    Friend iReport As vJoy.JoystickState

    ''' <summary>
    ''' Filled by ConnectJoystick from the device. nButtons and ContPovNumber decide how many slots
    ''' SlotsToJoy reads after the eight axis slots; DiscPovNumber is only printed.
    ''' </summary>
    Friend nButtons As Int32
    Friend ContPovNumber As Int32
    Friend DiscPovNumber As Int32

    ''' <summary>
    ''' ConnectJoystick accepts device numbers 1 to 16. FirstSlot is the slot that feeds axis X, and
    ''' every later control takes the next slot.
    ''' </summary>
    Friend JoyID As UInt32 = 1
    Friend FirstSlot As Integer = 1

    Friend Sub ConnectJoystick(ByVal newid As UInt32)
        Dim X, Y, Z, Rx, Ry, Rz, Sl0, Sl1, POV, WHL As Boolean
        Dim DllVer, DrvVer As UInt32
        Dim DriverMatch As Boolean
        Dim SlotIndex As Integer
        Dim ID As Integer
        Dim res As VjdStat

        ' Runs before JoyID is overwritten below, so the device that was in use before is the one
        ' released.
        If (Not (joystick Is Nothing)) Then
            joystick.RelinquishVJD(JoyID)
        End If

        ' Create one joystick object and a position structure.
        JoyID = newid
        joystick = New vJoy()
        iReport = New JoystickState()
        Form1.txt_Info.Text = ""

        ' An ID of 0 or above 16 stops here with only a message.
        If (JoyID <= 0) OrElse (JoyID > 16) Then
            Form1.txt_Info.Text &= "Illegal device ID " + JoyID.ToString + vbCrLf
            Return
        End If

        '
        ' Get the driver attributes (Vendor ID, Product ID, Version Number)
        '
        If (Not joystick.vJoyEnabled()) Then
            Form1.txt_Info.Text &= "vJoy driver not enabled: Failed Getting vJoy attributes." + vbCrLf
            Return
        Else
            Form1.txt_Info.Text &= " Vendor: " + joystick.GetvJoyManufacturerString() + vbCrLf
            Form1.txt_Info.Text &= "Product: " + joystick.GetvJoyProductString() + vbCrLf
            Form1.txt_Info.Text &= "Version Number: " + joystick.GetvJoySerialNumberString() + vbCrLf
        End If

        '
        ' Get the driver and DLL versions
        '
        DllVer = 0
        DrvVer = 0
        ' DriverMatch fills both versions through its ByRef arguments; a mismatch is only reported
        ' and does not stop the connection.
        DriverMatch = joystick.DriverMatch(DllVer, DrvVer)

        If DriverMatch Then
            Form1.txt_Info.Text &= "Driver version: " + DrvVer.ToString + vbCrLf + "   DLL version: " + DllVer.ToString + vbCrLf
        Else
            Form1.txt_Info.Text &= "Driver version: " + DrvVer.ToString + vbCrLf + "   DLL version: " + DllVer.ToString + " (NOT matching)" + vbCrLf
        End If

        ' Get the status of our vJoy device
        res = joystick.GetVJDStatus(JoyID)
        ' OWN and FREE go on; BUSY, MISS and any other status end the Sub here.
        Select Case res
            Case VjdStat.VJD_STAT_OWN
                Form1.txt_Info.Text &= "vJoy device " + JoyID.ToString + " is already owned by this feeder" + vbCrLf
            Case VjdStat.VJD_STAT_FREE
                Form1.txt_Info.Text &= "vJoy device " + JoyID.ToString + " is free" + vbCrLf
            Case VjdStat.VJD_STAT_BUSY
                Form1.txt_Info.Text &= "vJoy device " + JoyID.ToString + " is already owned by another feeder" + vbCrLf + "Cannot continue" + vbCrLf
                Return
            Case VjdStat.VJD_STAT_MISS
                Form1.txt_Info.Text &= "vJoy device " + JoyID.ToString + " is not installed or disabled" + vbCrLf + "Cannot continue" + vbCrLf
                Return
            Case Else
                Form1.txt_Info.Text &= "vJoy device " + JoyID.ToString + " general error" + vbCrLf + "Cannot continue" + vbCrLf
                Return
        End Select

        ' Acquire VJD if needed
        If ((res = VjdStat.VJD_STAT_FREE) AndAlso (Not joystick.AcquireVJD(JoyID))) Then
            ' Reached only for a free device whose AcquireVJD failed; an already owned device
            ' skips the acquire call and goes to the Else branch.
            Form1.txt_Info.Text &= "Failed to acquire vJoy device number " + JoyID.ToString + vbCrLf
            Return
        Else
            Form1.txt_Info.Text &= "vJoy device " + JoyID.ToString + " acquired" + vbCrLf
        End If

        ' Check which axes are supported
        X = joystick.GetVJDAxisExist(JoyID, HID_USAGES.HID_USAGE_X)
        Y = joystick.GetVJDAxisExist(JoyID, HID_USAGES.HID_USAGE_Y)
        Z = joystick.GetVJDAxisExist(JoyID, HID_USAGES.HID_USAGE_Z)
        Rx = joystick.GetVJDAxisExist(JoyID, HID_USAGES.HID_USAGE_RX)
        Ry = joystick.GetVJDAxisExist(JoyID, HID_USAGES.HID_USAGE_RY)
        Rz = joystick.GetVJDAxisExist(JoyID, HID_USAGES.HID_USAGE_RZ)
        Sl0 = joystick.GetVJDAxisExist(JoyID, HID_USAGES.HID_USAGE_SL0)
        Sl1 = joystick.GetVJDAxisExist(JoyID, HID_USAGES.HID_USAGE_SL1)
        POV = joystick.GetVJDAxisExist(JoyID, HID_USAGES.HID_USAGE_POV)
        WHL = joystick.GetVJDAxisExist(JoyID, HID_USAGES.HID_USAGE_WHL)

        ' Get the number of buttons and POV Hat switches supported by this vJoy device
        nButtons = joystick.GetVJDButtonNumber(JoyID)
        ContPovNumber = joystick.GetVJDContPovNumber(JoyID)
        DiscPovNumber = joystick.GetVJDDiscPovNumber(JoyID)

        ' Print results
        Form1.txt_Info.Text &= vbCrLf + "Capabilities" + vbCrLf
        Form1.txt_Info.Text &= "--------------------------------" + vbCrLf
        Form1.txt_Info.Text &= "Number of buttons            " + nButtons.ToString + vbCrLf
        Form1.txt_Info.Text &= "Number of continuous POVs    " + ContPovNumber.ToString + vbCrLf
        Form1.txt_Info.Text &= "Number of descrete POVs      " + DiscPovNumber.ToString + vbCrLf
        Form1.txt_Info.Text &= "Axis X" + ControlChars.Tab + ControlChars.Tab + If(X, "Yes", "No") + vbCrLf
        Form1.txt_Info.Text &= "Axis Y" + ControlChars.Tab + ControlChars.Tab + If(Y, "Yes", "No") + vbCrLf
        Form1.txt_Info.Text &= "Axis Z" + ControlChars.Tab + ControlChars.Tab + If(Z, "Yes", "No") + vbCrLf
        Form1.txt_Info.Text &= "Axis Rx" + ControlChars.Tab + ControlChars.Tab + If(Rx, "Yes", "No") + vbCrLf
        Form1.txt_Info.Text &= "Axis Ry" + ControlChars.Tab + ControlChars.Tab + If(Ry, "Yes", "No") + vbCrLf
        Form1.txt_Info.Text &= "Axis Rz" + ControlChars.Tab + ControlChars.Tab + If(Rz, "Yes", "No") + vbCrLf
        Form1.txt_Info.Text &= "Slider0" + ControlChars.Tab + ControlChars.Tab + If(Sl0, "Yes", "No") + vbCrLf
        Form1.txt_Info.Text &= "Slider1" + ControlChars.Tab + ControlChars.Tab + If(Sl1, "Yes", "No") + vbCrLf
        Form1.txt_Info.Text &= "POV" + ControlChars.Tab + ControlChars.Tab + If(POV, "Yes", "No") + vbCrLf
        Form1.txt_Info.Text &= "WHL" + ControlChars.Tab + ControlChars.Tab + If(WHL, "Yes", "No") + vbCrLf

        '--------------------------------------

        SlotIndex = FirstSlot

        ' The listing follows the order SlotsToJoy reads. For example, with FirstSlot = 1, one
        ' continuous POV and 8 buttons, the axes take slots 1 to 8, the POV slot 9 and the buttons
        ' slots 10 to 17. The eighth slot, listed as Slider1, is sent as Dial. Discrete POVs get
        ' no slot.
        Form1.txt_Info.Text &= vbCrLf & "Controls   Slots" & vbCrLf
        Form1.txt_Info.Text &= "--------------------------------" & vbCrLf
        Form1.txt_Info.Text &= "AxisX       " & SlotIndex.ToString & vbCrLf
        SlotIndex += 1

        Form1.txt_Info.Text &= "AxisY       " & SlotIndex.ToString & vbCrLf
        SlotIndex += 1

        Form1.txt_Info.Text &= "AxisZ       " & SlotIndex.ToString & vbCrLf
        SlotIndex += 1

        Form1.txt_Info.Text &= "AxisRX      " & SlotIndex.ToString & vbCrLf
        SlotIndex += 1

        Form1.txt_Info.Text &= "AxisRY      " & SlotIndex.ToString & vbCrLf
        SlotIndex += 1

        Form1.txt_Info.Text &= "AxisRZ      " & SlotIndex.ToString & vbCrLf
        SlotIndex += 1

        Form1.txt_Info.Text &= "Slider0     " & SlotIndex.ToString & vbCrLf
        SlotIndex += 1

        Form1.txt_Info.Text &= "Slider1     " & SlotIndex.ToString & vbCrLf
        SlotIndex += 1

        Form1.txt_Info.Text &= vbCrLf


        ' With a count of zero these loops run no times and no slots are listed.
        For ID = 1 To ContPovNumber
            Form1.txt_Info.Text &= "POV " & ID.ToString & "       " & SlotIndex.ToString & vbCrLf
            SlotIndex += 1
        Next

        Form1.txt_Info.Text &= vbCrLf

        For ID = 1 To nButtons
            Form1.txt_Info.Text &= "Button " & ID.ToString.PadRight(5) & SlotIndex.ToString & vbCrLf
            SlotIndex += 1
        Next


    End Sub

    Friend Sub SlotsToJoy()

        If joystick Is Nothing Then
            Return
        End If

        ' Must start at FirstSlot and step in the same order as the map printed by
        ' ConnectJoystick.
        Dim SlotIndex As Integer = FirstSlot
        Dim ID As Integer

        ' Set Btn: a 32-bit word for each 32 buttons, sent as Buttons and ButtonsEx1-3
        Dim Btn(3) As UInteger

        ' Set Position data of the vJoy Device
        ' X
        Dim lMax As Int64 = 0
        ' Only the X axis maximum is read, and the same factor scales all eight axes. Fact maps a
        ' slot range of 0 to 1000 onto 0 to lMax: with lMax = 32768, Fact is about 32.768, and a
        ' slot value of 500 gives about 16384.
        joystick.GetVJDAxisMax(JoyID, HID_USAGES.HID_USAGE_X, lMax)
        Dim Fact As Single = lMax / 1000.0F
        '
        ' NOTE: It is important to make sure that the 
        '       value that is assigned to the axis does not
        '       exceed the limit

        iReport.bDevice = CByte(JoyID)
        ' CInt rounds the scaled value to the nearest integer, with halves going to the even one.
        iReport.AxisX = CInt(Slots.ReadSlot(SlotIndex) * Fact)
        SlotIndex += 1

        ' Y
        iReport.AxisY = CInt(Slots.ReadSlot(SlotIndex) * Fact)
        SlotIndex += 1

        ' Z
        iReport.AxisZ = CInt(Slots.ReadSlot(SlotIndex) * Fact)
        SlotIndex += 1

        '--------------------------------------
        ' AXIS EXTENDED X Y Z Slider(0) Dial(1)
        '--------------------------------------
        iReport.AxisXRot = CInt(Slots.ReadSlot(SlotIndex) * Fact)
        SlotIndex += 1

        iReport.AxisYRot = CInt(Slots.ReadSlot(SlotIndex) * Fact)
        SlotIndex += 1

        iReport.AxisZRot = CInt(Slots.ReadSlot(SlotIndex) * Fact)
        SlotIndex += 1

        ' The seventh slot goes to Slider and the eighth to Dial.
        iReport.Slider = CInt(Slots.ReadSlot(SlotIndex) * Fact)
        SlotIndex += 1

        iReport.Dial = CInt(Slots.ReadSlot(SlotIndex) * Fact)
        SlotIndex += 1

        '--------------------------------------

        Fact = 36

        ' Fact 36 maps slots 0 to 1000 onto 0 to 36000, so a slot value of 250 gives 9000. A
        ' result of 0 is sent as UInteger.MaxValue rather than 0. Hats past the fourth still use
        ' up a slot, but Write_bHats ignores them.
        For ID = 1 To ContPovNumber
            Dim ContValue As UInteger = CUInt(Slots.ReadSlot(SlotIndex) * Fact)
            SlotIndex += 1
            If ContValue > 0 Then Write_bHats(iReport, ID, ContValue) Else Write_bHats(iReport, ID, UInteger.MaxValue)
        Next

        ' Bit 0 of Btn(0) holds button 1, bit 0 of Btn(1) button 33. A slot value above 500 presses
        ' the button, and exactly 500 leaves it released.
        For ID = 0 To nButtons - 1
            ' The four words cover up to 128 buttons. Btn starts at zero on each call and each bit
            ' is added at most once, so += sets the bit.
            If Slots.ReadSlot(SlotIndex) > 500 Then Btn(ID \ 32) += 1UI << (ID Mod 32)
            SlotIndex += 1
        Next

        ' Send data to vJoy device
        iReport.Buttons = Btn(0)
        iReport.ButtonsEx1 = Btn(1)
        iReport.ButtonsEx2 = Btn(2)
        iReport.ButtonsEx3 = Btn(3)
        ' The whole report, axes, hats and buttons, goes to the device in this one call.
        joystick.UpdateVJD(JoyID, iReport)
    End Sub

    ' Write bHats
    Private Sub Write_bHats(ByRef iReport As JoystickState, ByVal bHatIndex As Integer, ByVal value As UInteger)
        ' Indices 1 to 4 select bHats and bHatsEx1 to bHatsEx3; any other index changes nothing.
        ' ByRef makes the write land in the report that was passed in, which here is the module's
        ' iReport.
        Select Case bHatIndex
            Case 1
                iReport.bHats = value
            Case 2
                iReport.bHatsEx1 = value
            Case 3
                iReport.bHatsEx2 = value
            Case 4
                iReport.bHatsEx3 = value
            Case Else
        End Select
    End Sub

End Module
