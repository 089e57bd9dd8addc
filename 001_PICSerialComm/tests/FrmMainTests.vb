''' <summary>
''' Drives frmMain through its controls and checks the results against a Device on a virtual port
''' pair. Private fields of the form, such as its port and value arrays, are read by reflection
''' through Member. Receive connects on first use, sends frames and waits until txtValues matches
''' the text that Shown builds, so later assertions see decoded values. Each test makes its own
''' Device and form and disposes both, so that socat removes its links between tests.
''' </summary>
Public Class FrmMainTests

    Private Shared Function Member(Of T)(ByVal form As frmMain, ByVal name As String) As T
        ' GetField finds only fields declared on frmMain itself. A wrong name gives Nothing, so
        ' GetValue then throws a NullReferenceException rather than a cast error.
        Return CType(GetType(frmMain).GetField(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(form), T)
    End Function

    Private Shared Function Port(ByVal form As frmMain) As SerialPort
        Return Member(Of SerialPort)(form, "_Serial")
    End Function

    Private Shared Function Scaled(ByVal form As frmMain) As Integer(,)
        Return Member(Of Integer(,))(form, "ScaledValues")
    End Function

    ''' <summary>
    ''' txtValues as UpdateText writes it: 8 rows of columns padded to six characters.
    ''' </summary>
    Private Shared Function Shown(ByVal value As Func(Of Integer, Integer, Integer)) As String
        Dim text As String = ""
        For sensor As Integer = 0 To 7
            For emitter As Integer = 0 To 7
                ' Each value is followed by a space and padded to six characters. So 1000 becomes
                ' "1000  ", and 65535 stays "65535 " as it is already six characters long.
                text &= (value(sensor, emitter) & " ").PadRight(6)
            Next
            text &= vbCrLf
        Next
        Return text
    End Function

    Private Shared Sub Connect(ByVal form As frmMain, ByVal device As Device)
        form.lbSerialPort.SelectedItem = device.Port
        form.btnConnect.PerformClick()
    End Sub

    ''' <summary>
    ''' Connects the shown form and sends frames until the values are decoded and shown.
    ''' </summary>
    Private Shared Sub Receive(ByVal form As frmMain, ByVal device As Device, ByVal value As Func(Of Integer, Integer, Integer))
        ' On a port that is already open, connecting is skipped and only one frame is sent.
        If Not Port(form).IsOpen Then
            Connect(form, device)
            ' The first frame after connecting lines the buffer up.
            device.Send(Device.Frame(value))
        End If
        device.Send(Device.Frame(value))
        ' Waiting for the exact text, not for a fixed delay, makes sure the frame was decoded
        ' before the caller reads ScaledValues or other fields.
        Assert.True(Device.WaitFor(Function() form.txtValues.Text = Shown(value)))
    End Sub

    <Fact>
    Public Sub LoadListsThePortsAndSetsUpThePort()
        Using device As New Device(), form As New frmMain
            form.Show()
            ' The list must match GetPortNames in order, and the Device's link must be among the
            ' names. This holds because the Device is built before the form in the Using
            ' statement.
            Assert.Equal(SerialPort.GetPortNames(), form.lbSerialPort.Items.Cast(Of String)())
            Assert.Contains(device.Port, form.lbSerialPort.Items.Cast(Of String)())
            Assert.Equal(0, form.lbSerialPort.SelectedIndex)
            Assert.Equal("300", form.cbSerialSpeed.SelectedItem)
            Assert.Equal("0", form.txtDroppedPackets.Text)
            Dim serial As SerialPort = Port(form)
            Assert.Equal(form.lbSerialPort.Items(0), serial.PortName)
            Assert.Equal(300, serial.BaudRate)
            Assert.Equal(8, serial.DataBits)
            Assert.Equal(Parity.None, serial.Parity)
            Assert.Equal(StopBits.One, serial.StopBits)
            Assert.Equal(Handshake.None, serial.Handshake)
            Assert.Equal(500, serial.ReadTimeout)
            Assert.Equal(500, serial.WriteTimeout)
            ' Before any zeroing or scaling, every pair has a zero of 0 and a peak of 4095.
            Assert.All(Member(Of UShort(,))(form, "ZeroValues").Cast(Of UShort)(), Sub(value) Assert.Equal(0US, value))
            Assert.All(Member(Of UShort(,))(form, "PeakValues").Cast(Of UShort)(), Sub(value) Assert.Equal(4095US, value))
        End Using
    End Sub

    <Fact>
    Public Sub ChosenPortAndSpeedReachThePort()
        Using device As New Device(), form As New frmMain
            form.Show()
            ' Changing the selections, without connecting, is expected to set the port's name and
            ' speed at once.
            form.lbSerialPort.SelectedItem = device.Port
            form.cbSerialSpeed.SelectedItem = "9600"
            Assert.Equal(device.Port, Port(form).PortName)
            Assert.Equal(9600, Port(form).BaudRate)
        End Using
    End Sub

    <Fact>
    Public Sub ConnectOpensThePortAndDisconnectClosesIt()
        ' The form outlives the device, so the last click tries to open a port whose link socat
        ' has already removed.
        Using form As New frmMain
            Using device As New Device()
                form.Show()
                Connect(form, device)
                Assert.True(Port(form).IsOpen)
                Assert.True(form.Timer1.Enabled)
                Assert.Equal("disconnect", form.btnConnect.Text)
                form.btnConnect.PerformClick()
                Assert.False(Port(form).IsOpen)
                Assert.False(form.Timer1.Enabled)
                Assert.Equal("connect", form.btnConnect.Text)
            End Using
            ' The device has gone, so the port can't be opened.
            Assert.StartsWith("frmMain.Connect() ", Device.MessageBoxText(Sub() form.btnConnect.PerformClick()))
            ' After the failed open, the port, the timer and the button text stay as they are when
            ' disconnected.
            Assert.False(Port(form).IsOpen)
            Assert.False(form.Timer1.Enabled)
            Assert.Equal("connect", form.btnConnect.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ReceivedFramesAreDecodedAndShown()
        Using device As New Device(), form As New frmMain
            form.Show()
            ' Here sensor 3 and emitter 5 give 3005. The second function gives values up to 65535,
            ' near the top of the unsigned 16-bit range that Frame sends.
            Receive(form, device, Function(sensor, emitter) sensor * 1000 + emitter)
            Receive(form, device, Function(sensor, emitter) 65535 - sensor * 300 - emitter * 7)
            ' The start byte &H73 is 115 in decimal, and txtBuffer is expected to show it twice,
            ' each followed by a space.
            Assert.Equal("115 115 ", form.txtBuffer.Text)
            Assert.Equal("0", form.txtDroppedPackets.Text)
        End Using
    End Sub

    <Fact>
    Public Sub BytesWithNoFrameCountADroppedPacket()
        Using device As New Device(), form As New frmMain
            form.Show()
            Connect(form, device)
            ' The 260 zero bytes are as long as two 130-byte frames but have no &H73 start or &H66
            ' end byte, and the count must reach exactly 1.
            device.Send(New Byte(259) {})
            Assert.True(Device.WaitFor(Function() form.txtDroppedPackets.Text = "1"))
        End Using
    End Sub

    <Fact>
    Public Sub GraphColoursEachLineByItsScaledValue()
        Using device As New Device(), form As New frmMain
            form.Show()
            ' The test expects the line at its peak to be drawn red, as HSV gives for hue 0. It
            ' expects the zero line of sensor 4 and emitter 4 to be cyan, as HSV gives for hue
            ' 180.
            Receive(form, device, Function(sensor, emitter) If(sensor = 0 AndAlso emitter = 0, 4095, 0))
            ' Only the line of sensor 0 and emitter 0 passes (120, 210), and only that of sensor 4
            ' and emitter 4 passes (30, 120).
            Dim screen As Func(Of Integer, Integer, Integer) =
                Function(x, y)
                    Using pixel As New Bitmap(1, 1), drawing As Graphics = Graphics.FromImage(pixel)
                        ' CopyFromScreen reads what is on screen, so the panel must be visible.
                        ' WaitFor retries the read until the paint matches or five seconds pass.
                        drawing.CopyFromScreen(form.pnlGraph.PointToScreen(New Point(x, y)), Point.Empty, New Size(1, 1))
                        Return pixel.GetPixel(0, 0).ToArgb()
                    End Using
                End Function
            Assert.True(Device.WaitFor(Function() screen(120, 210) = Color.FromArgb(255, 0, 0).ToArgb()))
            Assert.True(Device.WaitFor(Function() screen(30, 120) = Color.FromArgb(0, 255, 255).ToArgb()))
        End Using
    End Sub

    <Fact>
    Public Sub ZeroTakesTheCurrentValues()
        Using device As New Device(), form As New frmMain
            form.Show()
            ' With the first zero of 0 and peak of 4095, a reading of 1000 scales to 1000.
            Receive(form, device, Function(sensor, emitter) 1000)
            Assert.Equal(1000, Scaled(form)(3, 5))
            form.btnZero.PerformClick()
            ' Readings below the zero clamp to 0.
            Receive(form, device, Function(sensor, emitter) If(sensor < 4, 1000, 500))
            Assert.All(Scaled(form).Cast(Of Integer)(), Sub(value) Assert.Equal(0, value))
        End Using
    End Sub

    <Fact>
    Public Sub ScaleTakesThePeaksOfItsOwnBlock()
        Using device As New Device(), form As New frmMain
            form.Show()
            Receive(form, device, Function(sensor, emitter) 100)
            form.btnZero.PerformClick()
            Receive(form, device, Function(sensor, emitter) 2100)
            ' The last frame read 2100, so the pairs whose sensor and emitter are both 0 to 3 take
            ' 2100 as their peak.
            form.btnScaleY.PerformClick()
            Receive(form, device, Function(sensor, emitter) 3100)
            ' Above its peak a reading clamps to 4095.
            Assert.Equal(4095, Scaled(form)(0, 0))
            ' This click comes after the 3100 frame, so the pairs whose sensor and emitter are
            ' both 4 to 7 take 3100. The pairs in 0 to 3 keep 2100.
            form.btnScaleX.PerformClick()
            Receive(form, device, Function(sensor, emitter) 1100)
            ' The expected peaks, less the zero of 100, are 2000 for the 0–3 block, 3000 for the
            ' 4–7 block and 3995 for mixed pairs. The reading 1100 is 1000 above the zero, and
            ' 2047.5 is expected to round to 2048.
            Dim values As Integer(,) = Scaled(form)
            ' 1000 * 4095 / 2000 = 2047.5, 1000 * 4095 / 3000 = 1365, 1000 * 4095 / 3995 = 1025.03.
            Assert.Equal(2048, values(0, 3))
            Assert.Equal(2048, values(3, 0))
            Assert.Equal(1365, values(4, 7))
            Assert.Equal(1365, values(7, 4))
            Assert.Equal(1025, values(0, 4))
            Assert.Equal(1025, values(4, 0))
        End Using
    End Sub

    <Fact>
    Public Sub ClosingTheWindowClosesThePort()
        Using device As New Device()
            Dim form As New frmMain
            form.Show()
            Connect(form, device)
            form.Close()
            Assert.False(Port(form).IsOpen)
        End Using
    End Sub

End Class
