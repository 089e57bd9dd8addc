''' <summary>
''' Plays the PIC board in the tests: socat makes a virtual serial port pair, the program opens Port
''' (listed by SerialPort.GetPortNames) and the test writes the board's bytes to the other end.
''' </summary>
Friend Class Device
    Implements IDisposable

    Public ReadOnly Port As String = "/dev/ttyUSB70"
    Private ReadOnly socat As Process
    Private ReadOnly board As IO.FileStream

    Public Sub New()
        Dim boardName As String = IO.Path.Combine(IO.Path.GetTempPath(), "picboard70")
        ' Links left by an earlier run would be found before socat makes its own.
        IO.File.Delete(Port)
        IO.File.Delete(boardName)
        socat = Process.Start("socat", "PTY,link=" & Port & ",raw,echo=0 PTY,link=" & boardName & ",raw,echo=0")
        Assert.True(WaitFor(Function() IO.File.Exists(Port) AndAlso IO.File.Exists(boardName)))
        board = New IO.FileStream(boardName, IO.FileMode.Open, IO.FileAccess.Write, IO.FileShare.ReadWrite)
    End Sub

    Public Sub Send(ByVal bytes As Byte())
        board.Write(bytes, 0, bytes.Length)
        board.Flush()
    End Sub

    ''' <summary>
    ''' A frame as the board sends it, value(sensor, emitter) for each pair.
    ''' </summary>
    Public Shared Function Frame(ByVal value As Func(Of Integer, Integer, Integer)) As Byte()
        Dim bytes As New List(Of Byte) From {&H73}
        For sensor As Integer = 0 To 7
            For emitter As Integer = 0 To 7
                bytes.AddRange(BitConverter.GetBytes(CUShort(value(sensor, emitter))))
            Next
        Next
        bytes.Add(&H66)
        Return bytes.ToArray()
    End Function

    ''' <summary>
    ''' Runs the form's messages until the condition holds, for five seconds at most.
    ''' </summary>
    Public Shared Function WaitFor(ByVal condition As Func(Of Boolean)) As Boolean
        Dim timeout As DateTime = DateTime.Now.AddSeconds(5)
        Dim met As Boolean = condition()
        ' A message loop, as DoEvents does not return while the form's timer is always due.
        Using messages As New ApplicationContext, checker As New Timer With {.Interval = 20}
            AddHandler checker.Tick, Sub()
                                         met = condition()
                                         If met OrElse DateTime.Now > timeout Then messages.ExitThread()
                                     End Sub
            checker.Enabled = Not met
            If Not met Then Application.Run(messages)
        End Using
        Return met
    End Function

    ''' <summary>
    ''' Does the action, closes the message box that it shows and returns the box's text.
    ''' </summary>
    Public Shared Function MessageBoxText(ByVal action As Action) As String
        Dim text As String = Nothing
        Using watcher As New Timer With {.Interval = 50}
            AddHandler watcher.Tick, Sub()
                                         For Each shown As Form In Application.OpenForms
                                             If shown.Text = "Exception" Then
                                                 text = CStr(shown.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(shown))
                                                 shown.Close()
                                                 Exit For
                                             End If
                                         Next
                                     End Sub
            watcher.Start()
            action()
        End Using
        Return text
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        board.Dispose()
        ' TERM lets socat remove its links.
        Process.Start("kill", socat.Id.ToString()).WaitForExit()
        socat.WaitForExit()
    End Sub

End Class
