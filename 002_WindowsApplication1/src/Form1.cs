/*
 * Runs a small serial terminal window. On load, the list box is filled with the machine's port
 * names and the port gets fixed line settings. The button opens or closes the port and updates its
 * caption, each key typed in the large text box is written to the port, and incoming data is
 * appended to that same box. Controls and the port sit in backing fields behind properties whose
 * setters attach the event handlers, so assigning one is what wires it up. Every handler catches
 * its own exceptions and shows them in a message box.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO.Ports;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;

namespace WindowsApplication1
{
    public partial class Form1
    {
        /// <summary>
        /// Static, so it is shared by all forms; it holds only weak references, so listed forms can
        /// still be collected, and additions happen under a lock on the list.
        /// </summary>
        private static List<WeakReference> __ENCList = new List<WeakReference>();

        public Form1()
        {
            Disposed += Form1_Disposed;
            Load += Form1_Load;
            lock (__ENCList)
                __ENCList.Add(new WeakReference(this));
            // Assigning through the serial property rather than the field is what attaches
            // serialin to DataReceived; Form1_Load later configures this same instance.
            serial = new SerialPort();
            // InitializeComponent assigns the controls through the properties below, so their
            // KeyPress, Click and SelectedIndexChanged handlers are attached here.
            InitializeComponent();
        }

        [AccessedThroughProperty("TextBox1")]
        private TextBox _TextBox1;
        [AccessedThroughProperty("Button1")]
        private Button _Button1;
        [AccessedThroughProperty("ListBox1")]
        private ListBox _ListBox1;
        [AccessedThroughProperty("TextBox2")]
        private TextBox _TextBox2;
        [AccessedThroughProperty("serial")]
        private SerialPort _serial;

        /// <summary>
        /// Handles DataReceived. The port raises it on a worker thread, so it is passed on to the
        /// window's thread. ReadExisting returns whatever is currently buffered, possibly a
        /// partial line, decoded with the port's encoding and appended to the text area.
        /// </summary>
        private void serialin(object sender, EventArgs e)
        {
            try
            {
                if (InvokeRequired)
                {
                    // BeginInvoke queues the call on the UI thread and returns at once, leaving
                    // the port's thread free; the queued call re-enters this method with
                    // InvokeRequired false.
                    BeginInvoke(new EventHandler(serialin), sender, e);
                    return;
                }

                TextBox1.Text = TextBox1.Text + serial.ReadExisting();
            }
            catch (Exception ex)
            {
                // SetProjectError records the exception for the Visual Basic Err object, and
                // ClearProjectError resets it after the message; every handler here follows this
                // pattern.
                ProjectData.SetProjectError(ex);
                MessageBox.Show(Name + ".serialin" + ex.Message, "Exception", MessageBoxButtons.OK);
                ProjectData.ClearProjectError();
            }
        }

        private void ListBox1_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                // Setting PortName while the port is open throws, so changing the selection
                // mid-session ends in the message box and the open port keeps its name.
                serial.PortName = Conversions.ToString(ListBox1.SelectedItem);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                MessageBox.Show(Name + ".indexchanged" + ex.Message, "Exception", MessageBoxButtons.OK);
                ProjectData.ClearProjectError();
            }
        }

        private void updatebuttons()
        {
            try
            {
                // The caption follows the port's real IsOpen state, so it stays correct even after
                // a failed Open.
                if (serial.IsOpen)
                    Button1.Text = "disconnect";
                else
                    Button1.Text = "connect";
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                MessageBox.Show(Name + ".updatebuttons" + ex.Message, "Exception", MessageBoxButtons.OK);
                ProjectData.ClearProjectError();
            }
        }

        private void Button1_Click(object sender, EventArgs e)
        {
            try
            {
                // If Open throws, for example because the port is held elsewhere, updatebuttons is
                // skipped, which leaves a caption that still matches the unchanged state.
                if (serial.IsOpen)
                    serial.Close();
                else
                    serial.Open();

                updatebuttons();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                MessageBox.Show(Name + ".connect" + ex.Message, "Exception", MessageBoxButtons.OK);
                ProjectData.ClearProjectError();
            }
        }

        private void sendtext(object sender, KeyPressEventArgs e)
        {
            try
            {
                // Sends one character per key press; e.Handled stays false, so the character also
                // appears in the box. With the port closed, Write throws on every key.
                serial.Write(Conversions.ToString(e.KeyChar));
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                MessageBox.Show(Name + ".sendtext" + ex.Message, "Exception", MessageBoxButtons.OK);
                ProjectData.ClearProjectError();
            }
        }

        internal virtual TextBox TextBox1
        {
            [DebuggerNonUserCode()]
            get  => _TextBox1;
            [DebuggerNonUserCode()]
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                // Detaching from the old control before storing the new one moves the handler
                // along when a control is replaced; a fresh delegate still removes correctly
                // because delegates compare by target and method.
                KeyPressEventHandler eventHandler = sendtext;
                if (_TextBox1 is not null)
                {
                    _TextBox1.KeyPress -= eventHandler;
                }

                _TextBox1 = value;
                if (_TextBox1 is not null)
                {
                    _TextBox1.KeyPress += eventHandler;
                }
            }
        }

        internal virtual Button Button1
        {
            [DebuggerNonUserCode()]
            get  => _Button1;
            [DebuggerNonUserCode()]
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler eventHandler = Button1_Click;
                if (_Button1 is not null)
                {
                    _Button1.Click -= eventHandler;
                }

                _Button1 = value;
                if (_Button1 is not null)
                {
                    _Button1.Click += eventHandler;
                }
            }
        }

        internal virtual ListBox ListBox1
        {
            [DebuggerNonUserCode()]
            get  => _ListBox1;
            [DebuggerNonUserCode()]
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler eventHandler = ListBox1_SelectedIndexChanged;
                if (_ListBox1 is not null)
                {
                    _ListBox1.SelectedIndexChanged -= eventHandler;
                }

                _ListBox1 = value;
                if (_ListBox1 is not null)
                {
                    _ListBox1.SelectedIndexChanged += eventHandler;
                }
            }
        }

        internal virtual TextBox TextBox2
        {
            [DebuggerNonUserCode()]
            get  => _TextBox2;
            [DebuggerNonUserCode()]
            [MethodImpl(MethodImplOptions.Synchronized)]
            set => _TextBox2 = value;
        }

        private SerialPort serial
        {
            [DebuggerNonUserCode()]
            get  => _serial;
            [DebuggerNonUserCode()]
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                // DataReceived follows whichever SerialPort is stored, so a replaced port stops
                // feeding serialin.
                SerialDataReceivedEventHandler eventHandler = serialin;
                if (_serial is not null)
                {
                    _serial.DataReceived -= eventHandler;
                }

                _serial = value;
                if (_serial is not null)
                {
                    _serial.DataReceived += eventHandler;
                }
            }
        }

        private void Form1_Disposed(object sender, EventArgs e)
        {
            try
            {
                if (serial.IsOpen) serial.Close();
                serial.Dispose();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                MessageBox.Show(Name + ".disposed" + ex.Message, "Exception", MessageBoxButtons.OK);
                ProjectData.ClearProjectError();
            }
        }

        private void Form1_Load(object sender, EventArgs e)
        {
            try
            {
                ListBox1.Items.AddRange(SerialPort.GetPortNames());
                // Selecting index 0 raises SelectedIndexChanged, which copies the first name into
                // PortName; with no ports the list stays empty and the port keeps its default
                // name.
                if (ListBox1.Items.Count > 0)
                    ListBox1.SelectedIndex = 0;
                // Fixed line settings: 9600 baud, 8 data bits, no parity, one stop bit, no flow
                // control, and null bytes kept; blocking reads and writes time out after 500 ms.
                serial.BaudRate = 9600;
                serial.DataBits = 8;
                serial.DiscardNull = false;
                serial.Handshake = Handshake.None;
                serial.Parity = Parity.None;
                serial.StopBits = StopBits.One;
                serial.ReadTimeout = 500;
                serial.WriteTimeout = 500;
                // The port is not open yet, so this sets the caption to connect.
                updatebuttons();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                MessageBox.Show(Name + ".disposed" + ex.Message, "Exception", MessageBoxButtons.OK);
                ProjectData.ClearProjectError();
            }
        }
    }
}
