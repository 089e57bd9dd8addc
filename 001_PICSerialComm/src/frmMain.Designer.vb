<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.btnConnect = New System.Windows.Forms.Button
        Me.lbSerialPort = New System.Windows.Forms.ListBox
        Me.txtValues = New System.Windows.Forms.TextBox
        Me.txtBuffer = New System.Windows.Forms.TextBox
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.cbSerialSpeed = New System.Windows.Forms.ComboBox
        Me.pnlGraph = New System.Windows.Forms.Panel
        Me.btnZero = New System.Windows.Forms.Button
        Me.btnScaleX = New System.Windows.Forms.Button
        Me.btnScaleY = New System.Windows.Forms.Button
        Me.txtDroppedPackets = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'btnConnect
        '
        Me.btnConnect.Location = New System.Drawing.Point(12, 101)
        Me.btnConnect.Name = "btnConnect"
        Me.btnConnect.Size = New System.Drawing.Size(75, 23)
        Me.btnConnect.TabIndex = 1
        Me.btnConnect.Text = "Connect"
        Me.btnConnect.UseVisualStyleBackColor = True
        '
        'lbSerialPort
        '
        Me.lbSerialPort.FormattingEnabled = True
        Me.lbSerialPort.Location = New System.Drawing.Point(12, 12)
        Me.lbSerialPort.Name = "lbSerialPort"
        Me.lbSerialPort.Size = New System.Drawing.Size(75, 56)
        Me.lbSerialPort.TabIndex = 2
        '
        'txtValues
        '
        Me.txtValues.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtValues.Location = New System.Drawing.Point(12, 156)
        Me.txtValues.Multiline = True
        Me.txtValues.Name = "txtValues"
        Me.txtValues.Size = New System.Drawing.Size(358, 126)
        Me.txtValues.TabIndex = 1
        '
        'txtBuffer
        '
        Me.txtBuffer.Location = New System.Drawing.Point(93, 12)
        Me.txtBuffer.Multiline = True
        Me.txtBuffer.Name = "txtBuffer"
        Me.txtBuffer.Size = New System.Drawing.Size(277, 138)
        Me.txtBuffer.TabIndex = 0
        '
        'Timer1
        '
        Me.Timer1.Interval = 10
        '
        'cbSerialSpeed
        '
        Me.cbSerialSpeed.FormattingEnabled = True
        Me.cbSerialSpeed.Items.AddRange(New Object() {"300", "600", "1200", "1800", "2400", "4800", "7200", "9600", "14400", "19200", "38400", "57600", "115200", "128000"})
        Me.cbSerialSpeed.Location = New System.Drawing.Point(12, 74)
        Me.cbSerialSpeed.Name = "cbSerialSpeed"
        Me.cbSerialSpeed.Size = New System.Drawing.Size(75, 21)
        Me.cbSerialSpeed.TabIndex = 10
        '
        'pnlGraph
        '
        Me.pnlGraph.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.pnlGraph.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlGraph.Location = New System.Drawing.Point(376, 13)
        Me.pnlGraph.Name = "pnlGraph"
        Me.pnlGraph.Size = New System.Drawing.Size(240, 240)
        Me.pnlGraph.TabIndex = 11
        '
        'btnZero
        '
        Me.btnZero.Location = New System.Drawing.Point(376, 259)
        Me.btnZero.Name = "btnZero"
        Me.btnZero.Size = New System.Drawing.Size(75, 23)
        Me.btnZero.TabIndex = 12
        Me.btnZero.Text = "Zero"
        Me.btnZero.UseVisualStyleBackColor = True
        '
        'btnScaleX
        '
        Me.btnScaleX.Location = New System.Drawing.Point(459, 259)
        Me.btnScaleX.Name = "btnScaleX"
        Me.btnScaleX.Size = New System.Drawing.Size(75, 23)
        Me.btnScaleX.TabIndex = 13
        Me.btnScaleX.Text = "Scale X"
        Me.btnScaleX.UseVisualStyleBackColor = True
        '
        'btnScaleY
        '
        Me.btnScaleY.Location = New System.Drawing.Point(541, 259)
        Me.btnScaleY.Name = "btnScaleY"
        Me.btnScaleY.Size = New System.Drawing.Size(75, 23)
        Me.btnScaleY.TabIndex = 14
        Me.btnScaleY.Text = "Scale Y"
        Me.btnScaleY.UseVisualStyleBackColor = True
        '
        'txtDroppedPackets
        '
        Me.txtDroppedPackets.Location = New System.Drawing.Point(12, 130)
        Me.txtDroppedPackets.Name = "txtDroppedPackets"
        Me.txtDroppedPackets.Size = New System.Drawing.Size(75, 20)
        Me.txtDroppedPackets.TabIndex = 15
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(628, 291)
        Me.Controls.Add(Me.txtDroppedPackets)
        Me.Controls.Add(Me.btnScaleY)
        Me.Controls.Add(Me.btnScaleX)
        Me.Controls.Add(Me.btnZero)
        Me.Controls.Add(Me.pnlGraph)
        Me.Controls.Add(Me.txtBuffer)
        Me.Controls.Add(Me.txtValues)
        Me.Controls.Add(Me.cbSerialSpeed)
        Me.Controls.Add(Me.lbSerialPort)
        Me.Controls.Add(Me.btnConnect)
        Me.Name = "frmMain"
        Me.Text = "Serial Window"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnConnect As System.Windows.Forms.Button
    Friend WithEvents lbSerialPort As System.Windows.Forms.ListBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents cbSerialSpeed As System.Windows.Forms.ComboBox
    Friend WithEvents txtBuffer As System.Windows.Forms.TextBox
    Friend WithEvents txtValues As System.Windows.Forms.TextBox
    Friend WithEvents pnlGraph As System.Windows.Forms.Panel
    Friend WithEvents btnZero As System.Windows.Forms.Button
    Friend WithEvents btnScaleX As System.Windows.Forms.Button
    Friend WithEvents btnScaleY As System.Windows.Forms.Button
    Friend WithEvents txtDroppedPackets As System.Windows.Forms.TextBox

End Class
