using System;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

namespace WindowsApplication1.Tests
{
    /// <summary>
    /// Plays the serial peer in the tests: socat makes a virtual serial port pair, the program opens
    /// Port (listed by SerialPort.GetPortNames) and the test reads and writes the other end.
    /// </summary>
    internal sealed class Device : IDisposable
    {
        public readonly string Port;
        private readonly Process socat;
        private readonly FileStream peer;

        public Device(int number = 71)
        {
            Port = "/dev/ttyUSB" + number;
            var peerName = Path.Combine(Path.GetTempPath(), "terminal" + number);
            // Links left by an earlier run would be found before socat makes its own.
            File.Delete(Port);
            File.Delete(peerName);
            socat = Process.Start("socat", $"PTY,link={Port},raw,echo=0 PTY,link={peerName},raw,echo=0");
            Assert.True(WaitFor(() => File.Exists(Port) && File.Exists(peerName)));
            peer = new FileStream(peerName, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite);
        }

        public void Send(string text)
        {
            var bytes = System.Text.Encoding.ASCII.GetBytes(text);
            peer.Write(bytes, 0, bytes.Length);
            peer.Flush();
        }

        /// <summary>
        /// The text that the program sent, count bytes or what came in five seconds.
        /// </summary>
        public string Receive(int count)
        {
            var bytes = new byte[count];
            var read = 0;
            var timeout = DateTime.Now.AddSeconds(5);
            while (read < count && DateTime.Now < timeout)
            {
                var reading = peer.ReadAsync(bytes, read, count - read);
                if (reading.Wait(timeout - DateTime.Now)) read += reading.Result;
                else break;
            }
            return System.Text.Encoding.ASCII.GetString(bytes, 0, read);
        }

        /// <summary>
        /// Runs the form's messages until the condition holds, for five seconds at most.
        /// </summary>
        public static bool WaitFor(Func<bool> condition)
        {
            var timeout = DateTime.Now.AddSeconds(5);
            var met = condition();
            using var messages = new ApplicationContext();
            using var checker = new Timer { Interval = 20, Enabled = !met };
            checker.Tick += (sender, e) =>
            {
                met = condition();
                if (met || DateTime.Now > timeout) messages.ExitThread();
            };
            if (!met) Application.Run(messages);
            return met;
        }

        /// <summary>
        /// Does the action, closes the message box that it shows and returns the box's text.
        /// </summary>
        public static string MessageBoxText(Action action)
        {
            string text = null;
            using var watcher = new Timer { Interval = 50 };
            watcher.Tick += (sender, e) =>
            {
                foreach (Form shown in Application.OpenForms)
                {
                    if (shown.Text != "Exception") continue;
                    text = (string)shown.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(shown);
                    shown.Close();
                    break;
                }
            };
            watcher.Start();
            action();
            return text;
        }

        public void Dispose()
        {
            peer.Dispose();
            // TERM lets socat remove its links.
            Process.Start("kill", socat.Id.ToString()).WaitForExit();
            socat.WaitForExit();
        }
    }
}
