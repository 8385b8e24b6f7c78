namespace Test
{
    partial class Form1
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Form1));
            this.mainMenu1 = new System.Windows.Forms.MainMenu();
            this.menuItem1 = new System.Windows.Forms.MenuItem();
            this.menuItem2 = new System.Windows.Forms.MenuItem();
            this.timer1 = new System.Windows.Forms.Timer();
            this.TabSync = new System.Windows.Forms.TabPage();
            this.lblver = new System.Windows.Forms.Label();
            this.lblbusy = new System.Windows.Forms.Label();
            this.lblLastSyncDate = new System.Windows.Forms.Label();
            this.lblsyndate = new System.Windows.Forms.Label();
            this.button2 = new System.Windows.Forms.Button();
            this.TabCapture = new System.Windows.Forms.TabPage();
            this.statuscolor = new System.Windows.Forms.Button();
            this.lblcode = new System.Windows.Forms.Label();
            this.txtcodigo = new System.Windows.Forms.TextBox();
            this.cmbpay = new System.Windows.Forms.ComboBox();
            this.textBox1 = new System.Windows.Forms.TextBox();
            this.txtsales = new System.Windows.Forms.TextBox();
            this.cmbcomments = new System.Windows.Forms.ComboBox();
            this.lblcodigo = new System.Windows.Forms.Label();
            this.lblpay = new System.Windows.Forms.Label();
            this.lblcomments = new System.Windows.Forms.Label();
            this.lblsales = new System.Windows.Forms.Label();
            this.tabControl2 = new System.Windows.Forms.TabControl();
            this.TabSync.SuspendLayout();
            this.TabCapture.SuspendLayout();
            this.tabControl2.SuspendLayout();
            this.SuspendLayout();
            // 
            // mainMenu1
            // 
            this.mainMenu1.MenuItems.Add(this.menuItem1);
            this.mainMenu1.MenuItems.Add(this.menuItem2);
            // 
            // menuItem1
            // 
            this.menuItem1.Text = "Save";
            this.menuItem1.Click += new System.EventHandler(this.menuItem1_Click);
            // 
            // menuItem2
            // 
            this.menuItem2.Text = "Clear all";
            this.menuItem2.Click += new System.EventHandler(this.menuItem2_Click);
            // 
            // timer1
            // 
            this.timer1.Interval = 1500;
            this.timer1.Tick += new System.EventHandler(this.timer1_Tick);
            // 
            // TabSync
            // 
            this.TabSync.Controls.Add(this.lblver);
            this.TabSync.Controls.Add(this.lblbusy);
            this.TabSync.Controls.Add(this.lblLastSyncDate);
            this.TabSync.Controls.Add(this.lblsyndate);
            this.TabSync.Controls.Add(this.button2);
            this.TabSync.Location = new System.Drawing.Point(0, 0);
            this.TabSync.Name = "TabSync";
            this.TabSync.Size = new System.Drawing.Size(240, 239);
            this.TabSync.Text = "Synchronize";
            // 
            // lblver
            // 
            this.lblver.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Regular);
            this.lblver.ForeColor = System.Drawing.SystemColors.GrayText;
            this.lblver.Location = new System.Drawing.Point(58, 213);
            this.lblver.Name = "lblver";
            this.lblver.Size = new System.Drawing.Size(122, 16);
            this.lblver.Tag = "";
            this.lblver.Text = "Ver. 3.1";
            this.lblver.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // lblbusy
            // 
            this.lblbusy.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblbusy.Location = new System.Drawing.Point(11, 199);
            this.lblbusy.Name = "lblbusy";
            this.lblbusy.Size = new System.Drawing.Size(222, 19);
            this.lblbusy.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // lblLastSyncDate
            // 
            this.lblLastSyncDate.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold);
            this.lblLastSyncDate.Location = new System.Drawing.Point(31, 22);
            this.lblLastSyncDate.Name = "lblLastSyncDate";
            this.lblLastSyncDate.Size = new System.Drawing.Size(177, 18);
            this.lblLastSyncDate.Text = "NONE";
            this.lblLastSyncDate.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // lblsyndate
            // 
            this.lblsyndate.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblsyndate.Location = new System.Drawing.Point(44, -1);
            this.lblsyndate.Name = "lblsyndate";
            this.lblsyndate.Size = new System.Drawing.Size(155, 20);
            this.lblsyndate.Text = "Last Synchronization Date:";
            // 
            // button2
            // 
            this.button2.BackColor = System.Drawing.SystemColors.GrayText;
            this.button2.Location = new System.Drawing.Point(58, 110);
            this.button2.Name = "button2";
            this.button2.Size = new System.Drawing.Size(122, 34);
            this.button2.TabIndex = 24;
            this.button2.Text = "Synchronize";
            this.button2.Click += new System.EventHandler(this.btnsync_Click_1);
            // 
            // TabCapture
            // 
            this.TabCapture.Controls.Add(this.statuscolor);
            this.TabCapture.Controls.Add(this.lblcode);
            this.TabCapture.Controls.Add(this.txtcodigo);
            this.TabCapture.Controls.Add(this.cmbpay);
            this.TabCapture.Controls.Add(this.textBox1);
            this.TabCapture.Controls.Add(this.txtsales);
            this.TabCapture.Controls.Add(this.cmbcomments);
            this.TabCapture.Controls.Add(this.lblcodigo);
            this.TabCapture.Controls.Add(this.lblpay);
            this.TabCapture.Controls.Add(this.lblcomments);
            this.TabCapture.Controls.Add(this.lblsales);
            this.TabCapture.Location = new System.Drawing.Point(0, 0);
            this.TabCapture.Name = "TabCapture";
            this.TabCapture.Size = new System.Drawing.Size(240, 239);
            this.TabCapture.Text = "Capture";
            // 
            // statuscolor
            // 
            this.statuscolor.BackColor = System.Drawing.Color.WhiteSmoke;
            this.statuscolor.Enabled = false;
            this.statuscolor.ForeColor = System.Drawing.Color.WhiteSmoke;
            this.statuscolor.Location = new System.Drawing.Point(23, 19);
            this.statuscolor.Name = "statuscolor";
            this.statuscolor.Size = new System.Drawing.Size(12, 10);
            this.statuscolor.TabIndex = 16;
            // 
            // lblcode
            // 
            this.lblcode.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(224)))), ((int)(((byte)(255)))));
            this.lblcode.Location = new System.Drawing.Point(86, 14);
            this.lblcode.Name = "lblcode";
            this.lblcode.Size = new System.Drawing.Size(143, 23);
            // 
            // txtcodigo
            // 
            this.txtcodigo.Location = new System.Drawing.Point(87, 14);
            this.txtcodigo.MaxLength = 9;
            this.txtcodigo.Name = "txtcodigo";
            this.txtcodigo.Size = new System.Drawing.Size(10, 21);
            this.txtcodigo.TabIndex = 0;
            this.txtcodigo.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtcodigo_KeyPress);
            this.txtcodigo.LostFocus += new System.EventHandler(this.txtcodigo_LostFocus);
            // 
            // cmbpay
            // 
            this.cmbpay.Enabled = false;
            this.cmbpay.Items.Add("None");
            this.cmbpay.Items.Add("Cash");
            this.cmbpay.Items.Add("Credit");
            this.cmbpay.Location = new System.Drawing.Point(86, 197);
            this.cmbpay.Name = "cmbpay";
            this.cmbpay.Size = new System.Drawing.Size(143, 22);
            this.cmbpay.TabIndex = 11;
            // 
            // textBox1
            // 
            this.textBox1.Location = new System.Drawing.Point(87, 14);
            this.textBox1.MaxLength = 9;
            this.textBox1.Name = "textBox1";
            this.textBox1.Size = new System.Drawing.Size(10, 21);
            this.textBox1.TabIndex = 0;
            this.textBox1.LostFocus += new System.EventHandler(this.txtcodigo_LostFocus);
            // 
            // txtsales
            // 
            this.txtsales.Enabled = false;
            this.txtsales.Location = new System.Drawing.Point(87, 146);
            this.txtsales.Name = "txtsales";
            this.txtsales.Size = new System.Drawing.Size(142, 21);
            this.txtsales.TabIndex = 7;
            this.txtsales.Text = "0.00";
            this.txtsales.TextChanged += new System.EventHandler(this.txtsales_TextChanged);
            this.txtsales.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtsales_KeyPress);
            this.txtsales.Validating += new System.ComponentModel.CancelEventHandler(this.txtsales_Validating);
            // 
            // cmbcomments
            // 
            this.cmbcomments.Items.Add("Sale");
            this.cmbcomments.Items.Add("No money");
            this.cmbcomments.Items.Add("Dont want");
            this.cmbcomments.Items.Add("Too Much Inventory");
            this.cmbcomments.Location = new System.Drawing.Point(87, 89);
            this.cmbcomments.Name = "cmbcomments";
            this.cmbcomments.Size = new System.Drawing.Size(142, 22);
            this.cmbcomments.TabIndex = 4;
            this.cmbcomments.GotFocus += new System.EventHandler(this.cmbcomments_GotFocus);
            this.cmbcomments.SelectedValueChanged += new System.EventHandler(this.cmbcomments_SelectedValueChanged);
            // 
            // lblcodigo
            // 
            this.lblcodigo.Location = new System.Drawing.Point(24, 17);
            this.lblcodigo.Name = "lblcodigo";
            this.lblcodigo.Size = new System.Drawing.Size(60, 20);
            this.lblcodigo.Text = "Code:";
            this.lblcodigo.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lblpay
            // 
            this.lblpay.Location = new System.Drawing.Point(24, 197);
            this.lblpay.Name = "lblpay";
            this.lblpay.Size = new System.Drawing.Size(57, 20);
            this.lblpay.Text = "Payment:";
            // 
            // lblcomments
            // 
            this.lblcomments.Location = new System.Drawing.Point(11, 92);
            this.lblcomments.Name = "lblcomments";
            this.lblcomments.Size = new System.Drawing.Size(73, 20);
            this.lblcomments.Text = "Comments:";
            this.lblcomments.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lblsales
            // 
            this.lblsales.Location = new System.Drawing.Point(11, 146);
            this.lblsales.Name = "lblsales";
            this.lblsales.Size = new System.Drawing.Size(73, 20);
            this.lblsales.Text = "$ Sales:";
            this.lblsales.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // tabControl2
            // 
            this.tabControl2.Controls.Add(this.TabCapture);
            this.tabControl2.Controls.Add(this.TabSync);
            this.tabControl2.Dock = System.Windows.Forms.DockStyle.None;
            this.tabControl2.Location = new System.Drawing.Point(0, 3);
            this.tabControl2.Name = "tabControl2";
            this.tabControl2.SelectedIndex = 0;
            this.tabControl2.Size = new System.Drawing.Size(240, 262);
            this.tabControl2.TabIndex = 29;
            this.tabControl2.KeyDown += new System.Windows.Forms.KeyEventHandler(this.tabControl2_KeyDown);
            // 
            // Form1
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoScroll = true;
            this.ClientSize = new System.Drawing.Size(240, 268);
            this.Controls.Add(this.tabControl2);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.KeyPreview = true;
            this.Menu = this.mainMenu1;
            this.Name = "Form1";
            this.Text = "Route Management";
            this.Deactivate += new System.EventHandler(this.Form1_Deactivate);
            this.Load += new System.EventHandler(this.Form1_Load);
            this.Activated += new System.EventHandler(this.Form1_Activated);
            this.Closing += new System.ComponentModel.CancelEventHandler(this.Form1_Closing);
            this.TabSync.ResumeLayout(false);
            this.TabCapture.ResumeLayout(false);
            this.tabControl2.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private const System.Int32 PPN_UNATTENDEDMODE = 3;
        DBConnect con;
 
        private System.Windows.Forms.Label lblver;
        private System.Windows.Forms.MainMenu mainMenu1;
        private System.Windows.Forms.MenuItem menuItem1;
        private System.Windows.Forms.MenuItem menuItem2;
        private System.Windows.Forms.Timer timer1;
        private System.Windows.Forms.TabPage TabSync;
        private System.Windows.Forms.Label lblbusy;
        private System.Windows.Forms.Label lblLastSyncDate;
        private System.Windows.Forms.Label lblsyndate;
        private System.Windows.Forms.Button button2;
        private System.Windows.Forms.TabPage TabCapture;
        private System.Windows.Forms.Button statuscolor;
        private System.Windows.Forms.Label lblcode;
        private System.Windows.Forms.TextBox txtcodigo;
        private System.Windows.Forms.ComboBox cmbpay;
        private System.Windows.Forms.TextBox textBox1;
        private System.Windows.Forms.TextBox txtsales;
        private System.Windows.Forms.ComboBox cmbcomments;
        private System.Windows.Forms.Label lblcodigo;
        private System.Windows.Forms.Label lblpay;
        private System.Windows.Forms.Label lblcomments;
        private System.Windows.Forms.Label lblsales;
        private System.Windows.Forms.TabControl tabControl2;

    }
}
