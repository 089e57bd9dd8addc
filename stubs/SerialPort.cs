// Stand-in for the members of System.IO.Ports.SerialPort that fail under Mono: DiscardNull throws,
// Open fails on a virtual port, and DataReceived is never raised. Open opens PortName, such as the
// virtual port of a device stand-in, as a file, and a reader thread raises DataReceived as bytes
// arrive. The port must be raw, as the device stand-ins make it. WindowsApplication1 compiles it
// only off Windows.
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Ports;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Threading;

namespace WindowsApplication1
{
    public class SerialPort : System.IO.Ports.SerialPort
    {
        private struct PollDescriptor
        {
            public int Handle;
            public short Events;
            public short ReturnedEvents;
        }

        private const short POLLIN = 1;
        private static readonly SerialDataReceivedEventArgs CharsReceived = (SerialDataReceivedEventArgs)Activator.CreateInstance(
            typeof(SerialDataReceivedEventArgs), BindingFlags.Instance | BindingFlags.NonPublic, null, new object[] { SerialData.Chars }, null);
        private FileStream stream;
        private readonly Queue<byte> received = new Queue<byte>();

        public new event SerialDataReceivedEventHandler DataReceived;
        public new bool DiscardNull { get; set; }

        [DllImport("libc")]
        private static extern int poll(ref PollDescriptor descriptor, uint count, int timeout);

        public new string PortName
        {
            get => base.PortName;
            set
            {
                if (IsOpen) throw new InvalidOperationException("The port name cannot be set while the port is open.");
                base.PortName = value;
            }
        }

        public new bool IsOpen => stream is not null;

        public new void Open()
        {
            if (IsOpen) throw new InvalidOperationException("The port is already open.");
            stream = new FileStream(PortName, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite);
            new Thread(Receive) { IsBackground = true }.Start(stream);
        }

        /// <summary>
        /// The reader thread closes the file once it sees that the port is closed.
        /// </summary>
        public new void Close()
        {
            stream = null;
            lock (received)
                received.Clear();
        }

        public new string ReadExisting()
        {
            byte[] bytes;
            lock (received)
            {
                bytes = received.ToArray();
                received.Clear();
            }
            return Encoding.GetString(bytes);
        }

        public new void Write(string text)
        {
            var output = stream ?? throw new InvalidOperationException("The port is closed.");
            var bytes = Encoding.GetBytes(text);
            // The file has one buffer for reading and writing, so the reader thread and a writer take turns.
            lock (output)
            {
                output.Write(bytes, 0, bytes.Length);
                output.Flush();
            }
        }

        /// <summary>
        /// Runs on the reader thread until the port is closed or the device goes away. It waits at
        /// most 100 ms at a time, so that it sees a close soon.
        /// </summary>
        private void Receive(object port)
        {
            var input = (FileStream)port;
            var waiting = new PollDescriptor { Handle = input.SafeFileHandle.DangerousGetHandle().ToInt32(), Events = POLLIN };
            var data = new byte[4096];
            int count;
            try
            {
                while (input == stream)
                {
                    if (poll(ref waiting, 1, 100) <= 0) continue;
                    if ((waiting.ReturnedEvents & POLLIN) == 0) break;
                    lock (input)
                        count = input.Read(data, 0, data.Length);
                    if (input != stream) break;
                    lock (received)
                        for (int index = 0; index < count; index++)
                            if (!(DiscardNull && data[index] == 0)) received.Enqueue(data[index]);
                    DataReceived?.Invoke(this, CharsReceived);
                }
            }
            catch (IOException)
            {
                // The device went away.
            }
            finally
            {
                input.Dispose();
            }
        }
    }
}
