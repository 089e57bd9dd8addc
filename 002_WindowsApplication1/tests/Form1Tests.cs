/*
 * Drives Form1 through its controls against a Device, the test's end of a virtual serial port
 * pair. The tests check the port settings after Load, that a port chosen in ListBox1 reaches the
 * serial port only while it is closed, that Button1 toggles between open and closed, that received
 * text is appended on the window's thread, that typed keys are sent, and that closing the window
 * closes the port. Errors the form reports are caught with Device.MessageBoxText.
 */
using System.Diagnostics;
using System.IO.Ports;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using WindowsApplication1.My;
using Xunit;

namespace WindowsApplication1.Tests
{
    public class Form1Tests
    {
        /// <summary>
        /// Reads the form's private _serial field by reflection, so renaming that field breaks
        /// every test that inspects the port.
        /// </summary>
        private static SerialPort Port(Form1 form) =>
            (SerialPort)typeof(Form1).GetField("_serial", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(form);

        /// <summary>
        /// Form1 as My.Forms hands it to the application, shown, with the device's port chosen.
        /// </summary>
        private static Form1 Shown(Device device)
        {
            // The default instance is the one the application uses, and Show runs its Load
            // handler.
            var form = MyProject.Forms.Form1;
            form.Show();
            // Choosing the item is what moves its name onto the serial port, as
            // ChosenPortReachesThePortUnlessItIsOpen checks.
            form.ListBox1.SelectedItem = device.Port;
            return form;
        }

        [Fact]
        public void LoadListsThePortsAndSetsUpThePort()
        {
            using var device = new Device();
            using var form = MyProject.Forms.Form1;
            form.Show();
            // The list follows GetPortNames in order, and the device's port appears only because
            // socat made its link before the form loaded.
            Assert.Equal(SerialPort.GetPortNames(), form.ListBox1.Items.Cast<string>());
            Assert.Contains(device.Port, form.ListBox1.Items.Cast<string>());
            Assert.Equal(0, form.ListBox1.SelectedIndex);
            var serial = Port(form);
            // Load selects the first name, which need not be the device's port.
            Assert.Equal(form.ListBox1.Items[0], serial.PortName);
            Assert.Equal(9600, serial.BaudRate);
            Assert.Equal(8, serial.DataBits);
            Assert.Equal(Parity.None, serial.Parity);
            Assert.Equal(StopBits.One, serial.StopBits);
            Assert.Equal(Handshake.None, serial.Handshake);
            Assert.Equal(500, serial.ReadTimeout);
            Assert.Equal(500, serial.WriteTimeout);
            Assert.Equal("connect", form.Button1.Text);
        }

        [Fact]
        public void ChosenPortReachesThePortUnlessItIsOpen()
        {
            using var device = new Device();
            using var other = new Device(72);
            using var form = Shown(device);
            Assert.Equal(device.Port, Port(form).PortName);
            form.Button1.PerformClick();
            // With the port open, choosing another port shows an error starting with
            // "Form1.indexchanged", and the name is kept.
            Assert.StartsWith("Form1.indexchanged", Device.MessageBoxText(() => form.ListBox1.SelectedItem = other.Port));
            Assert.Equal(device.Port, Port(form).PortName);
            Assert.True(Port(form).IsOpen);
        }

        [Fact]
        public void ConnectOpensThePortAndDisconnectClosesIt()
        {
            Form1 form;
            using (var device = new Device())
            {
                form = Shown(device);
                form.Button1.PerformClick();
                Assert.True(Port(form).IsOpen);
                Assert.Equal("disconnect", form.Button1.Text);
                form.Button1.PerformClick();
                Assert.False(Port(form).IsOpen);
                Assert.Equal("connect", form.Button1.Text);
            }
            // Disposing the device made socat remove its link, so the next connect has no port to
            // open.
            using (form)
            {
                // The device has gone, so the port can't be opened and the label stays.
                Assert.StartsWith("Form1.connect", Device.MessageBoxText(() => form.Button1.PerformClick()));
                Assert.False(Port(form).IsOpen);
                Assert.Equal("connect", form.Button1.Text);
            }
        }

        [Fact]
        public void ReceivedTextIsAppended()
        {
            using var device = new Device();
            using var form = Shown(device);
            Thread changedOn = null;
            // Records the thread that raises TextChanged, for the check at the end.
            form.TextBox1.TextChanged += (sender, e) => changedOn = Thread.CurrentThread;
            form.Button1.PerformClick();
            device.Send("hello ");
            // WaitFor runs the form's messages, so updates posted to the window can be applied
            // while the test waits.
            Assert.True(Device.WaitFor(() => form.TextBox1.Text == "hello "));
            device.Send("board");
            Assert.True(Device.WaitFor(() => form.TextBox1.Text == "hello board"));
            // The text area is changed on the window's own thread, not on the port's.
            Assert.Same(Thread.CurrentThread, changedOn);
        }

        /// <summary>
        /// Types the keys into TextBox1 through the X server, as a user does.
        /// </summary>
        private static void Type(Form1 form, string keys)
        {
            form.TextBox1.Focus();
            // Key events come through the X server to the window with this handle, then WaitFor
            // lets TextBox1 handle them.
            Process.Start("xdotool", $"type --window {form.Handle} {keys}").WaitForExit();
            Device.WaitFor(() => form.TextBox1.Text.EndsWith(keys));
        }

        [Fact]
        public void TypedCharactersAreSent()
        {
            using var device = new Device();
            using var form = Shown(device);
            // Typing before connect shows an error starting with "Form1.sendtext", because the
            // port is still closed.
            Assert.StartsWith("Form1.sendtext", Device.MessageBoxText(() => Type(form, "x")));
            form.Button1.PerformClick();
            Type(form, "ok");
            Assert.Equal("ok", device.Receive(2));
        }

        [Fact]
        public void ClosingTheWindowClosesThePort()
        {
            using var device = new Device();
            // Close on a shown form also disposes it, so the form needs no using here.
            var form = Shown(device);
            form.Button1.PerformClick();
            form.Close();
            Assert.False(Port(form).IsOpen);
        }
    }
}
