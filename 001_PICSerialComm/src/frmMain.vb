' Reads framed packets of 64 sixteen-bit readings from a serial port, scales each reading against
' per-channel zero and peak values, and shows the results as text and as colored lines on a panel.
' Incoming bytes go from the DataReceived handler, one at a time, to AddAndCheckByte. When a
' complete framed packet sits in ReceiveBuffer, UpdateArray decodes it into AnalogValues and
' ScaledValues. A form timer, enabled only while the port is open, refreshes the text boxes and
' invalidates the panel so Paint recolors the lines. The receive path runs on the thread that
' raises DataReceived, while the timer, buttons and paint run on the UI thread, and both sides
' share these arrays and bufferindex with no locking.
Imports System.IO.Ports
Imports System.Text

Public Class frmMain

    Private Const NUMSENSORS As UInt32 = 8
    Private Const NUMEMITTERS As UInt32 = 8
    ''' <summary>
    ''' Each packet is one start marker, then 64 readings of two bytes each, then one end marker:
    ''' 8*8*2+2 = 130 bytes.
    ''' </summary>
    Private Const PACKETSIZE As UInt32 = (NUMSENSORS * NUMEMITTERS * 2) + 2
    Private Const BUFFERSIZE As UInt32 = PACKETSIZE * 2

    Private bufferindex As Integer = 0
    Private WithEvents Serial As New SerialPort
    ''' <summary>
    ''' The upper bound is BUFFERSIZE, so the array holds 261 bytes, but bufferindex wraps before
    ''' reaching 260, so slot 260 is never written.
    ''' </summary>
    Private ReceiveBuffer(BUFFERSIZE) As Byte
    Private ReceiveValuesStartIndex, ReceiveValuesEndIndex As Integer
    ''' <summary>
    ''' All four arrays are indexed (sensor, emitter). ZeroValues shares the As UShort clause with
    ''' PeakValues, so both are UShort.
    ''' </summary>
    Private AnalogValues(NUMSENSORS - 1, NUMEMITTERS - 1) As UShort, _
            ScaledValues(NUMSENSORS - 1, NUMEMITTERS - 1) As Integer, _
            ZeroValues(NUMSENSORS - 1, NUMEMITTERS - 1), _
            PeakValues(NUMSENSORS - 1, NUMEMITTERS - 1) As UShort
    ''' <summary>
    ''' Counts buffer wraps, one for each 260 bytes that pass without a recognized packet.
    ''' </summary>
    Private DroppedPackets As Integer = 0

#Region " Form Methods "

    Private Sub FormLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            lbSerialPort.Items.AddRange(SerialPort.GetPortNames)
            ' Setting these indexes raises the SelectedIndexChanged handlers that set PortName and
            ' BaudRate. With no ports listed, this line throws, and the rest of the block,
            ' SerialInit included, is skipped.
            lbSerialPort.SelectedIndex = 0
            cbSerialSpeed.SelectedIndex = 0
            SerialInit()
            txtDroppedPackets.Text = "0"

            For x As Integer = 0 To NUMSENSORS - 1
                For y As Integer = 0 To NUMEMITTERS - 1
                    ZeroValues(x, y) = 0
                    ' A peak of 4095 over a zero of 0 makes each scaled value equal its raw
                    ' reading until the buttons recalibrate it.
                    PeakValues(x, y) = 4095
                    ScaledValues(x, y) = 0
                Next
            Next

        Catch ex As Exception
            MessageBox.Show(Me.Name & ".FormLoad() " & ex.Message, "Exception", MessageBoxButtons.OK)
        End Try
    End Sub 'FormLoad

    Private Sub FormDispose(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        Try
            If (Serial.IsOpen) Then
                Serial.ReadExisting()
                Serial.Close()
            End If
            Serial.Dispose()

        Catch ex As Exception
            MessageBox.Show(Me.Name & ".FormDispose() " & ex.Message, "Exception", MessageBoxButtons.OK)
        End Try
    End Sub

#End Region

#Region " Serial Methods "

    Private Sub SerialInit()
        Try
            Serial.DataBits = 8
            Serial.DiscardNull = False
            Serial.Encoding = Encoding.ASCII
            Serial.Handshake = Handshake.None
            Serial.Parity = Parity.None
            Serial.StopBits = StopBits.One
            Serial.ReadTimeout = 500
            Serial.WriteTimeout = 500
            ' Raises DataReceived as soon as a single byte is waiting.
            Serial.ReceivedBytesThreshold = 1

        Catch ex As Exception
            MessageBox.Show(Me.Name & ".SerialInit() " & ex.Message, "Exception", MessageBoxButtons.OK)
        End Try
    End Sub 'SerialInit

    Private Sub SerialIn(ByVal sender As Object, ByVal e As EventArgs) Handles Serial.DataReceived
        Dim fail As Boolean
        Try
            ' Drains every waiting byte in arrival order. The loop ends when the input is empty or
            ' the port has been closed.
            Do
                If (Serial.IsOpen) Then
                    If (Serial.BytesToRead > 0) Then
                        AddAndCheckByte(Serial.ReadByte)
                    Else
                        fail = True
                    End If
                Else
                    fail = True
                End If
            Loop While Not fail

        Catch ex As Exception
            MessageBox.Show(Me.Name & ".SerialIn() " & ex.Message, "Exception", MessageBoxButtons.OK)
        End Try
    End Sub

#End Region

#Region " Receive Buffer Methods "

    ''' <summary>
    ''' Appends one byte. When that byte is the end marker, checks whether the byte 129 positions
    ''' earlier is the start marker, and if so decodes the 128 bytes between them.
    ''' </summary>
    Private Sub AddAndCheckByte(ByVal byte1 As Byte)
        Dim newindex As Integer
        Try
            ' The Static locals keep the two marker values across calls.
            Static flagbyte As Byte = &H73
            Static endbyte As Byte = &H66

            ReceiveBuffer(bufferindex) = byte1
            If (byte1 = endbyte) Then
                ' An end marker counts only at index 130 or above. Trace: after a match the index
                ' becomes 0 and then 1. The next start marker therefore lands at 1, its data at
                ' 2..129 and its end marker at 130, giving newindex = 130 - 129 = 1.
                If (bufferindex > PACKETSIZE - 1) Then
                    newindex = bufferindex - PACKETSIZE + 1
                    If (ReceiveBuffer(newindex) = flagbyte) Then
                        ReceiveValuesStartIndex = newindex + 1
                        ReceiveValuesEndIndex = bufferindex - 1
                        UpdateArray()
                        ' The increment below moves the index to 1, so slot 0 keeps the previous
                        ' end marker.
                        bufferindex = 0
                    End If
                End If
            End If
            bufferindex += 1
            ' After 260 bytes with no framed packet, writing restarts at slot 0 and the wrap
            ' counts as one dropped packet.
            If (bufferindex >= BUFFERSIZE) Then
                bufferindex = 0
                DroppedPackets += 1
            End If

        Catch ex As Exception
            MessageBox.Show(Me.Name & ".AddAndCheckByte() " & ex.Message, "Exception", MessageBoxButtons.OK)
        End Try
    End Sub

#End Region

#Region " Update Methods "

    Private Sub TimerTick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Try
            If (Serial.IsOpen) Then
                UpdateText()
                pnlGraph.Invalidate()
            End If

        Catch ex As Exception
            MessageBox.Show(Me.Name & ".TimerTick() " & ex.Message, "Exception", MessageBoxButtons.OK)
        End Try
    End Sub 'TimerTick

    Private Sub UpdateText()
        Dim newstring As String
        Try
            txtBuffer.Text = ""
            ' Dumps slots 0 through bufferindex in decimal, including the slot the next byte will
            ' be written to.
            For count As Integer = 0 To bufferindex
                txtBuffer.Text &= ReceiveBuffer(count).ToString & " "
            Next 'count

            txtValues.Text = ""
            For x As Integer = 0 To NUMSENSORS - 1
                For y As Integer = 0 To NUMEMITTERS - 1
                    newstring = AnalogValues(x, y).ToString + " "
                    txtValues.Text &= newstring
                    ' Pads each entry to six characters. For example, "7 " has length 2, so the
                    ' loop runs 0 to 3 and adds 4 spaces. "4095 " gets 1 space.
                    For spaces As Integer = 0 To 5 - newstring.Length
                        txtValues.Text &= " "
                    Next
                Next
                txtValues.Text &= vbCrLf
            Next 'x

            txtDroppedPackets.Text = DroppedPackets.ToString

        Catch ex As Exception
            MessageBox.Show(Me.Name & ".UpdateText() " & ex.Message, "Exception", MessageBoxButtons.OK)
        End Try
    End Sub 'UpdateText

    ''' <summary>
    ''' Decodes the 64 readings from the packet located by AddAndCheckByte and rescales them against
    ''' the current ZeroValues and PeakValues.
    ''' </summary>
    Private Sub UpdateArray()
        Dim denomenator As Integer
        Try
            For x As Integer = 0 To NUMSENSORS - 1
                For y As Integer = 0 To NUMEMITTERS - 1
                    ' Readings are low byte first. Reading (x, y) starts x*16 + y*2 bytes after
                    ' the first data byte, so for x=1, y=2 the offset is 20.
                    AnalogValues(x, y) = ReceiveBuffer(x * 16 + y * 2 + ReceiveValuesStartIndex) + ReceiveBuffer(x * 16 + y * 2 + 1 + ReceiveValuesStartIndex) * 256

                    denomenator = (CInt(PeakValues(x, y)) - ZeroValues(x, y))
                    ' Prevents division by zero when a channel's peak equals its zero.
                    If (denomenator = 0) Then denomenator = 1
                    ' Maps the range zero..peak onto 0..4095, rounding the Double result with
                    ' CType. Example: zero 100, peak 2100 and raw 1100 give 1000*4095/2000 =
                    ' 2047.5, which rounds to the even 2048.
                    ScaledValues(x, y) = CType((CInt(AnalogValues(x, y)) - ZeroValues(x, y)) * 4095 / denomenator, Integer)
                    ' Readings below zero or above peak are clamped into 0..4095.
                    If (ScaledValues(x, y) < 0) Then ScaledValues(x, y) = 0
                    If (ScaledValues(x, y) > 4095) Then ScaledValues(x, y) = 4095
                Next
            Next

        Catch ex As Exception
            MessageBox.Show(Me.Name & ".UpdateArray() " & ex.Message, "Exception", MessageBoxButtons.OK)
        End Try
    End Sub 'UpdateArray

    Private Sub UpdateButtons()
        Try
            If Serial.IsOpen Then
                btnConnect.Text = "disconnect"
            Else
                btnConnect.Text = "connect"
            End If

        Catch ex As Exception
            MessageBox.Show(Me.Name & ".UpdateButtons() " & ex.Message, "Exception", MessageBoxButtons.OK)
        End Try
    End Sub 'UpdateButtons

#End Region

#Region " Click methods "

    Private Sub Connect(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnConnect.Click
        Try
            If Serial.IsOpen Then                 ' close
                ' Stops the timer first so no refresh runs against a closing port. ReadExisting
                ' then discards any pending input.
                Timer1.Enabled = False
                Serial.ReadExisting()
                Serial.Close()
            Else                                  ' open
                Serial.Open()
                Timer1.Enabled = True
            End If
            UpdateButtons()

        Catch ex As Exception
            MessageBox.Show(Me.Name & ".Connect() " & ex.Message, "Exception", MessageBoxButtons.OK)
        End Try
    End Sub 'Connect

    Private Sub PortSelect(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbSerialPort.SelectedIndexChanged
        Try
            Serial.PortName = lbSerialPort.SelectedItem.ToString

        Catch ex As Exception
            MessageBox.Show(Me.Name & ".PortSelect() " & ex.Message, "Exception", MessageBoxButtons.OK)
        End Try
    End Sub 'PortSelect

    Private Sub SpeedSelect(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbSerialSpeed.SelectedIndexChanged
        Try
            ' Converts the selected list item to an Integer baud rate.
            Serial.BaudRate = CType(cbSerialSpeed.SelectedItem, Integer)

        Catch ex As Exception
            MessageBox.Show(Me.Name & ".SpeedSelect() " & ex.Message, "Exception", MessageBoxButtons.OK)
        End Try
    End Sub 'SpeedSelect

#End Region

#Region " Paint methods "

    ''' <summary>
    ''' Draws one line per sensor-emitter pair in two groups. It scales the 0..80 layout by 3 into a
    ''' 240-pixel square and flips y, so a larger layout y appears higher on the panel.
    ''' </summary>
    Public Sub Paint() Handles pnlGraph.Paint
        Static ax, ay, bx, by As Integer
        Try
            ' Sensors 0-3 sit on the edge x=0 and sensors 4-7 on y=80. Emitters 0-3 sit on x=80
            ' and emitters 4-7 on y=0.
            Static sensorarray(,) As Integer = New Integer(,) {{0, 10}, {0, 30}, {0, 50}, {0, 70}, _
                                                               {10, 80}, {30, 80}, {50, 80}, {70, 80}}
            Static emitterarray(,) As Integer = New Integer(,) {{80, 10}, {80, 30}, {80, 50}, {80, 70}, _
                                                                {10, 0}, {30, 0}, {50, 0}, {70, 0}}
            ' The Graphics object is created on the first call and reused on later ones.
            Static graph As Drawing.Graphics = pnlGraph.CreateGraphics
            Static pencolor As Drawing.Pen = New Pen(Brushes.Black)
            Static hsvcolor As HSV = New HSV(0, 255, 255)

            pencolor.Color = Color.FromArgb(255, 255, 0, 0)
            pencolor.Width = 2

            ' The first group pairs sensors 0-3 with emitters 0-3. The second loop pairs sensors
            ' 4-7 with emitters 4-7, and cross pairs between the groups are not drawn.
            For x As Integer = 0 To 3
                For y As Integer = 0 To 3
                    ax = sensorarray(x, 0)
                    ay = sensorarray(x, 1)
                    bx = emitterarray(y, 0)
                    by = emitterarray(y, 1)
                    ' Maps scaled 0 to hue 180 and scaled 4095 to hue 0, because 4095*180/4096 is
                    ' about 179.96 and rounds to 180.
                    hsvcolor.H = 180 - CType(ScaledValues(x, y) * 180 / 4096, Integer)
                    pencolor.Color = hsvcolor
                    graph.DrawLine(pencolor, ax * 3, 240 - ay * 3, bx * 3, 240 - by * 3)
                Next
            Next
            For x As Integer = NUMSENSORS \ 2 To NUMSENSORS - 1
                For y As Integer = NUMEMITTERS \ 2 To NUMEMITTERS - 1
                    ax = sensorarray(x, 0)
                    ay = sensorarray(x, 1)
                    bx = emitterarray(y, 0)
                    by = emitterarray(y, 1)
                    hsvcolor.H = 180 - CType(ScaledValues(x, y) * 180 / 4096, Integer)
                    pencolor.Color = hsvcolor
                    graph.DrawLine(pencolor, ax * 3, 240 - ay * 3, bx * 3, 240 - by * 3)
                Next
            Next

        Catch ex As Exception
            MessageBox.Show(Me.Name & ".Paint() " & ex.Message, "Exception", MessageBoxButtons.OK)
        End Try
    End Sub 'Paint

    Private Sub Zero(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnZero.Click
        Try
            ' Copies all 64 raw readings as zeros. ScaledValues reflects them only after the next
            ' packet is decoded.
            Array.Copy(AnalogValues, ZeroValues, AnalogValues.Length)

        Catch ex As Exception
            MessageBox.Show(Me.Name & ".Zero() " & ex.Message, "Exception", MessageBoxButtons.OK)
        End Try
    End Sub 'Zero

    Private Sub ScaleX(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnScaleX.Click
        Try
            ' Sets peaks only for the 4..7 block, which Paint's second loop draws.
            For x As Integer = NUMSENSORS \ 2 To NUMSENSORS - 1
                For y As Integer = NUMEMITTERS \ 2 To NUMEMITTERS - 1
                    PeakValues(x, y) = AnalogValues(x, y)
                Next
            Next

        Catch ex As Exception
            MessageBox.Show(Me.Name & ".ScaleX() " & ex.Message, "Exception", MessageBoxButtons.OK)
        End Try
    End Sub 'ScaleX

    Private Sub ScaleY(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnScaleY.Click
        Try
            ' Sets peaks only for the 0..3 block, which Paint's first loop draws.
            For x As Integer = 0 To NUMSENSORS \ 2 - 1
                For y As Integer = 0 To NUMEMITTERS \ 2 - 1
                    PeakValues(x, y) = AnalogValues(x, y)
                Next
            Next

        Catch ex As Exception
            MessageBox.Show(Me.Name & ".ScaleY() " & ex.Message, "Exception", MessageBoxButtons.OK)
        End Try
    End Sub 'ScaleY

#End Region

End Class
