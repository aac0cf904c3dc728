' Stand-in for the vJoy driver and its wrapper DLL, which only run on Windows. It plays an enabled
' driver with devices 1 and 2 installed; every other ID is not installed. UpdateVJD keeps the last
' report of each owned device in LastReport and prints it when it changes.

Public Enum VjdStat
    VJD_STAT_OWN
    VJD_STAT_FREE
    VJD_STAT_BUSY
    VJD_STAT_MISS
    VJD_STAT_UNKN
End Enum

Public Enum HID_USAGES
    HID_USAGE_X = &H30
    HID_USAGE_Y = &H31
    HID_USAGE_Z = &H32
    HID_USAGE_RX = &H33
    HID_USAGE_RY = &H34
    HID_USAGE_RZ = &H35
    HID_USAGE_SL0 = &H36
    HID_USAGE_SL1 = &H37
    HID_USAGE_WHL = &H38
    HID_USAGE_POV = &H39
End Enum

Public Class vJoy

    Public Structure JoystickState
        Public bDevice As Byte
        Public AxisX, AxisY, AxisZ, AxisXRot, AxisYRot, AxisZRot, Slider, Dial As Integer
        Public Buttons, bHats, bHatsEx1, bHatsEx2, bHatsEx3, ButtonsEx1, ButtonsEx2, ButtonsEx3 As UInteger

        Public Overrides Function ToString() As String
            Return String.Format("vJoy {0}: X {1} Y {2} Z {3} Rx {4} Ry {5} Rz {6} Slider {7} Dial {8} POVs {9} {10} {11} {12} Buttons {16:X8}{15:X8}{14:X8}{13:X8}",
                                 bDevice, AxisX, AxisY, AxisZ, AxisXRot, AxisYRot, AxisZRot, Slider, Dial, bHats, bHatsEx1, bHatsEx2, bHatsEx3, Buttons, ButtonsEx1, ButtonsEx2, ButtonsEx3)
        End Function
    End Structure

    Private Class Device
        Public Axes As HID_USAGES()
        Public Buttons, ContPovs As Integer
    End Class

    Private Shared ReadOnly Installed As New Dictionary(Of UInteger, Device) From {
        {1UI, New Device With {.Axes = {HID_USAGES.HID_USAGE_X, HID_USAGES.HID_USAGE_Y, HID_USAGES.HID_USAGE_Z, HID_USAGES.HID_USAGE_RX,
                                        HID_USAGES.HID_USAGE_RY, HID_USAGES.HID_USAGE_RZ, HID_USAGES.HID_USAGE_SL0, HID_USAGES.HID_USAGE_SL1,
                                        HID_USAGES.HID_USAGE_POV},
                               .Buttons = 8, .ContPovs = 1}},
        {2UI, New Device With {.Axes = {HID_USAGES.HID_USAGE_X, HID_USAGES.HID_USAGE_Y, HID_USAGES.HID_USAGE_Z}, .Buttons = 40}}}

    ' Ownership is the driver's, not one object's: a new vJoy object sees what another acquired.
    Private Shared ReadOnly Owned As New HashSet(Of UInteger)

    Public Shared ReadOnly LastReport As New Dictionary(Of UInteger, JoystickState)

    Private Shared Function Find(ByVal rID As UInteger) As Device
        Dim found As Device = Nothing
        Installed.TryGetValue(rID, found)
        Return found
    End Function

    Public Function vJoyEnabled() As Boolean
        ' Always reports an enabled driver, whereas the real wrapper asks the installed driver.
        Return True
    End Function

    Public Function GetvJoyManufacturerString() As String
        Return "stand-in"
    End Function

    Public Function GetvJoyProductString() As String
        Return "vJoy stand-in"
    End Function

    Public Function GetvJoySerialNumberString() As String
        Return "2.1.9"
    End Function

    Public Function DriverMatch(ByRef DllVer As UInteger, ByRef DrvVer As UInteger) As Boolean
        ' Fixed versions that always match, where the real wrapper reads the DLL's and the
        ' driver's versions.
        DllVer = &H219UI
        DrvVer = &H219UI
        Return True
    End Function

    Public Function GetVJDStatus(ByVal rID As UInteger) As VjdStat
        ' Only IDs 1 and 2 exist here, from a fixed table instead of the driver's configuration.
        If Find(rID) Is Nothing Then Return VjdStat.VJD_STAT_MISS
        Return If(Owned.Contains(rID), VjdStat.VJD_STAT_OWN, VjdStat.VJD_STAT_FREE)
    End Function

    Public Function AcquireVJD(ByVal rID As UInteger) As Boolean
        Return GetVJDStatus(rID) = VjdStat.VJD_STAT_FREE AndAlso Owned.Add(rID)
    End Function

    Public Sub RelinquishVJD(ByVal rID As UInteger)
        Owned.Remove(rID)
    End Sub

    Public Function GetVJDAxisExist(ByVal rID As UInteger, ByVal Axis As HID_USAGES) As Boolean
        Dim dev As Device = Find(rID)
        Return dev IsNot Nothing AndAlso Array.IndexOf(dev.Axes, Axis) >= 0
    End Function

    Public Function GetVJDButtonNumber(ByVal rID As UInteger) As Integer
        Dim dev As Device = Find(rID)
        Return If(dev Is Nothing, 0, dev.Buttons)
    End Function

    Public Function GetVJDContPovNumber(ByVal rID As UInteger) As Integer
        Dim dev As Device = Find(rID)
        Return If(dev Is Nothing, 0, dev.ContPovs)
    End Function

    ' Neither device has discrete POVs.
    Public Function GetVJDDiscPovNumber(ByVal rID As UInteger) As Integer
        Return 0
    End Function

    Public Function GetVJDAxisMax(ByVal rID As UInteger, ByVal Axis As HID_USAGES, ByRef Max As Long) As Boolean
        If Not GetVJDAxisExist(rID, Axis) Then Return False
        Max = 32767
        Return True
    End Function

    Public Function UpdateVJD(ByVal rID As UInteger, ByRef pData As JoystickState) As Boolean
        If Not Owned.Contains(rID) Then Return False
        Dim last As JoystickState
        ' The real wrapper sends the report to the driver and prints nothing.
        If Not LastReport.TryGetValue(rID, last) OrElse Not last.Equals(pData) Then Console.WriteLine(pData)
        LastReport(rID) = pData
        Return True
    End Function

End Class
