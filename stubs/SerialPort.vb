' Stand-in for the members of System.IO.Ports.SerialPort that fail under Mono: DiscardNull and
' ReceivedBytesThreshold throw, Open fails on a virtual port, and DataReceived is never raised.
' Open opens PortName, such as the virtual port of a device stand-in, as a file, and a reader
' thread raises DataReceived as bytes arrive. The port must be raw, as the device stand-ins make it.
' PICSerialComm compiles it only off Windows.
Public Class SerialPort
    Inherits IO.Ports.SerialPort

    Private Structure PollDescriptor
        Public Handle As Integer
        Public Events As Short
        Public ReturnedEvents As Short
    End Structure

    Private Const POLLIN As Short = 1
    Private Shared ReadOnly CharsReceived As IO.Ports.SerialDataReceivedEventArgs = CType(Activator.CreateInstance( _
        GetType(IO.Ports.SerialDataReceivedEventArgs), Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic, _
        Nothing, New Object() {IO.Ports.SerialData.Chars}, Nothing), IO.Ports.SerialDataReceivedEventArgs)
    Private stream As IO.FileStream
    Private ReadOnly received As New Queue(Of Byte)

    Public Shadows Event DataReceived As IO.Ports.SerialDataReceivedEventHandler
    Public Shadows Property DiscardNull As Boolean
    Public Shadows Property ReceivedBytesThreshold As Integer = 1

    <Runtime.InteropServices.DllImport("libc")> _
    Private Shared Function poll(ByRef descriptor As PollDescriptor, ByVal count As UInteger, ByVal timeout As Integer) As Integer
    End Function

    Public Shadows Property PortName As String
        Get
            Return MyBase.PortName
        End Get
        Set(ByVal value As String)
            If IsOpen Then Throw New InvalidOperationException("The port name cannot be set while the port is open.")
            MyBase.PortName = value
        End Set
    End Property

    Public Shadows ReadOnly Property IsOpen As Boolean
        Get
            Return stream IsNot Nothing
        End Get
    End Property

    Public Shadows ReadOnly Property BytesToRead As Integer
        Get
            SyncLock received
                Return received.Count
            End SyncLock
        End Get
    End Property

    Public Shadows Sub Open()
        If IsOpen Then Throw New InvalidOperationException("The port is already open.")
        stream = New IO.FileStream(PortName, IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.ReadWrite)
        Dim reader As New Threading.Thread(AddressOf Receive)
        reader.IsBackground = True
        reader.Start(stream)
    End Sub

    ''' <summary>
    ''' The reader thread closes the file once it sees that the port is closed.
    ''' </summary>
    Public Shadows Sub Close()
        stream = Nothing
        SyncLock received
            received.Clear()
        End SyncLock
    End Sub

    Public Shadows Function ReadByte() As Integer
        SyncLock received
            Return received.Dequeue()
        End SyncLock
    End Function

    Public Shadows Function ReadExisting() As String
        Dim bytes As Byte()
        SyncLock received
            bytes = received.ToArray()
            received.Clear()
        End SyncLock
        Return Encoding.GetString(bytes)
    End Function

    Public Shadows Sub Write(ByVal text As String)
        Dim output As IO.FileStream = stream
        If output Is Nothing Then Throw New InvalidOperationException("The port is closed.")
        Dim bytes As Byte() = Encoding.GetBytes(text)
        ' The file has one buffer for reading and writing, so the reader thread and a writer take turns.
        SyncLock output
            output.Write(bytes, 0, bytes.Length)
            output.Flush()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Runs on the reader thread until the port is closed or the device goes away. It waits at
    ''' most 100 ms at a time, so that it sees a close soon.
    ''' </summary>
    Private Sub Receive(ByVal port As Object)
        Dim input As IO.FileStream = CType(port, IO.FileStream)
        Dim waiting As New PollDescriptor With {.Handle = input.SafeFileHandle.DangerousGetHandle().ToInt32(), .Events = POLLIN}
        Dim data(4095) As Byte
        Dim count As Integer
        Try
            Do While input Is stream
                If poll(waiting, 1, 100) > 0 Then
                    If (waiting.ReturnedEvents And POLLIN) = 0 Then Exit Do
                    SyncLock input
                        count = input.Read(data, 0, data.Length)
                    End SyncLock
                    If input IsNot stream Then Exit Do
                    SyncLock received
                        For index As Integer = 0 To count - 1
                            If Not (DiscardNull AndAlso data(index) = 0) Then received.Enqueue(data(index))
                        Next
                    End SyncLock
                    If BytesToRead >= ReceivedBytesThreshold Then RaiseEvent DataReceived(Me, CharsReceived)
                End If
            Loop
        Catch ex As IO.IOException
            ' The device went away.
        Finally
            input.Dispose()
        End Try
    End Sub

End Class
