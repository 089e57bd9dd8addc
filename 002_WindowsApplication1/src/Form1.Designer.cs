    namespace WindowsApplication1
    {
        [global::Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
        public partial class Form1 : System.Windows.Forms.Form
        {
        #region "Windows Form Designer generated code"

        [System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && components is not null)
                {
                    components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        private System.ComponentModel.IContainer components;

        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            TextBox1 = new System.Windows.Forms.TextBox();
            Button1 = new System.Windows.Forms.Button();
            ListBox1 = new System.Windows.Forms.ListBox();
            TextBox2 = new System.Windows.Forms.TextBox();
            SuspendLayout();
            // 
            // TextBox1
            // 
            TextBox1.Location = new System.Drawing.Point(147, 12);
            TextBox1.Multiline = true;
            TextBox1.Name = "TextBox1";
            TextBox1.Size = new System.Drawing.Size(412, 335);
            TextBox1.TabIndex = 0;
            // 
            // Button1
            // 
            Button1.Location = new System.Drawing.Point(12, 324);
            Button1.Name = "Button1";
            Button1.Size = new System.Drawing.Size(75, 23);
            Button1.TabIndex = 1;
            Button1.Text = "Button1";
            Button1.UseVisualStyleBackColor = true;
            // 
            // ListBox1
            // 
            ListBox1.FormattingEnabled = true;
            ListBox1.Location = new System.Drawing.Point(12, 12);
            ListBox1.Name = "ListBox1";
            ListBox1.Size = new System.Drawing.Size(120, 95);
            ListBox1.TabIndex = 2;
            // 
            // TextBox2
            // 
            TextBox2.Location = new System.Drawing.Point(12, 113);
            TextBox2.Multiline = true;
            TextBox2.Name = "TextBox2";
            TextBox2.Size = new System.Drawing.Size(100, 205);
            TextBox2.TabIndex = 3;
            // 
            // Form1
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(571, 359);
            Controls.Add(TextBox2);
            Controls.Add(ListBox1);
            Controls.Add(Button1);
            Controls.Add(TextBox1);
            Name = "Form1";
            Text = "Form1";
            ResumeLayout(false);
            PerformLayout();
        }
        #endregion "Windows Form Designer generated code"
    }
    }
