using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;
using System.IO;
using Microsoft.WindowsMobile.Samples.Location;
using MySql.Data.MySqlClient;

namespace Test
{
    public partial class Form1 : Form
    {
        [DllImport("CoreDll.dll")]
        private static extern bool PowerPolicyNotify(Int32 dwMessage, Int32 onOrOff);

        string ruta = @"\My Documents\Ruta\data1.csv";
        StringBuilder DataEnt = new StringBuilder();
        string path = @"\My Documents\Ruta";

        string append = "";
        private IntPtr hConnection = IntPtr.Zero;

        [DllImport("CellCore.dll")]
        private static extern int ConnMgrMapURL(string url,
          ref Guid networkGuid, int passZero);

        [DllImport("CellCore.dll")]
        private static extern int ConnMgrEstablishConnection
          (ConnMgrConnectionInfo connectionInfo,
          ref IntPtr connectionHandle);

        [DllImport("CellCore.dll")]
        private static extern int ConnMgrEstablishConnectionSync
          (ConnMgrConnectionInfo connectionInfo,
          ref IntPtr connectionHandle, uint dwTimeout,
          ref ConnMgrStatus dwStatus);

        private string _destinationUrl = "http://www.google.com";

        [DllImport("CellCore.dll")]
        private static extern int ConnMgrReleaseConnection
          (IntPtr connectionHandle, int cache);

        [DllImport("CellCore.dll")]
        private static extern int ConnMgrConnectionStatus
          (IntPtr connectionHandle, ref ConnMgrStatus status);

        [StructLayout(LayoutKind.Sequential)]
        private class ConnMgrConnectionInfo
        {
            // Required automatically.
            private int cbSize;

            public ConnMgrParam dwParams = 0;
            public ConnMgrProxy dwFlags = ConnMgrProxy.NoProxy;
            public ConnMgrPriority dwPriority = 0;
            public Int32 bExclusive = 0;
            public Int32 bDisabled = 0;
            public Guid guidDestNet = Guid.Empty;
            public IntPtr hWnd = IntPtr.Zero;
            public uint uMsg = 0;
            public int lParam = 0;
            public uint ulMaxCost = 0;
            public uint ulMinRcvBw = 0;
            public uint ulMaxConnLatency = 0;

            public ConnMgrConnectionInfo()
            {
                cbSize = Marshal.SizeOf(
                  typeof(ConnMgrConnectionInfo));
            }

            public ConnMgrConnectionInfo(Guid destination,
              ConnMgrPriority priority, ConnMgrProxy proxy)
                : this()
            {
                guidDestNet = destination;
                dwParams = ConnMgrParam.GuidDestNet;
                dwPriority = priority;
                dwFlags = proxy;
            }

            public ConnMgrConnectionInfo(Guid destination,
              ConnMgrPriority priority)
                : this(destination, priority, ConnMgrProxy.NoProxy)
            {
            }

            public ConnMgrConnectionInfo(Guid destination)
                : this(destination, ConnMgrPriority.UserInteractive)
            {
            }
        }

        [Flags]
        private enum ConnMgrParam
        {
            GuidDestNet = 0x1,
            MaxCost = 0x2,
            MinRcvBw = 0x4,
            MaxConnLatency = 0x8
        }
        private enum ConnMgrPriority
        {
            UserInteractive = 0x00008000,
            HighPriorityBackground = 0x00000200,
            LowPriorityBackground = 0x00000008
        }
        [Flags]
        private enum ConnMgrProxy
        {
            NoProxy = 0x0,
            Http = 0x00000001,
            Wap = 0x00000002,
            Socks4 = 0x00000004,
            Socks5 = 0x00000008
        }
        private enum ConnMgrStatus
        {
            Unknown = 0x00000000,  // CONNMGR_STATUS_UNKNOWN
            Connected = 0x00000010,  // CONNMGR_STATUS_CONNECTED
            Suspended = 0x00000011,  // CONNMGR_STATUS_SUSPENDED
            Disconnected = 0x00000020,  // CONNMGR_STATUS_DISCONNECTED
            ConnectionFailed = 0x00000021,  // CONNMGR_STATUS_CONNECTIONFAILED
            ConnectionCanceled = 0x00000022,  // CONNMGR_STATUS_CONNECTIONCANCELED
            ConnectionDisabled = 0x00000023,  // CONNMGR_STATUS_CONNECTIONDISABLED
            NoPathToDestination = 0x00000024,  // CONNMGR_STATUS_NOPATHTODESTINATION
            WaitingForPath = 0x00000025,  // CONNMGR_STATUS_WAITINGFORPATH
            WaitingForPhone = 0x00000026,  // CONNMGR_STATUS_WAITINGFORPHONE
            PhoneOff = 0x00000027,  // CONNMGR_STATUS_PHONEOFF
            ExclusiveConflict = 0x00000028,  // CONNMGR_STATUS_EXCLUSIVECONFLICT
            NoResources = 0x00000029,  // CONNMGR_STATUS_NORESOURCES
            ConnectionLinkFailed = 0x0000002A,  // CONNMGR_STATUS_CONNECTIONLINKFAILED
            AuthenticationFailed = 0x0000002B,  // CONNMGR_STATUS_AUTHENTICATIONFAILED
            NoPathWithProperty = 0x0000002C,  // CONNMGR_STATUS_NOPATHWITHPROPERTY
            WaitingConnection = 0x00000040,  // CONNMGR_STATUS_WAITINGCONNECTION
            WaitingForResource = 0x00000041,  // CONNMGR_STATUS_WAITINGFORRESOURCE
            WaitingForNetwork = 0x00000042,  // CONNMGR_STATUS_WAITINGFORNETWORK
            WaitingDisconnection = 0x00000080,  // CONNMGR_STATUS_WAITINGDISCONNECTION
            WaitingConnectionAbort = 0x00000081  // CONNMGR_STATUS_WAITINGCONNECTIONABORT
        }

        Color colour = System.Drawing.Color.WhiteSmoke;

        string coordenada = "0";
        
        private delegate void MessageHandler(Control control,string message);

        private Gps gps = new Gps();

        public Form1()
        {
            InitializeComponent();
        }

        private void Form1_Load(object sender, System.EventArgs e)
        {
            cmbcomments.SelectedIndex = 0;
            cmbpay.SelectedIndex = 0;

            txtsales.Text = "";
            txtcodigo.MaxLength = 9;
            txtsales.Enabled = false;
            cmbpay.Enabled = false;
            checkpath();
            txtcodigo.Focus();
            abrirgps();
        }

        #region MenuItems
        private void menuItem1_Click(object sender, System.EventArgs e)
        {
            if (txtcodigo.TextLength == 0)
            {
                MessageBox.Show("Scan Customer Code");
                txtcodigo.Focus();
            }
            else if (cmbcomments.SelectedIndex == 0 && txtsales.TextLength <= 0)
            {
                MessageBox.Show("Enter Sale Amount");
                txtsales.Focus();
            }
            else if (cmbpay.SelectedIndex == 0 && cmbcomments.SelectedIndex==0)
            {
                MessageBox.Show("Select Payment Method");
                txtsales.Focus();
            }
            else
            {
                // saving values to csv file
                using (StreamWriter w = File.AppendText(ruta))
                {
                    string sales = txtsales.Text;
                     String datosguardados = txtcodigo.Text + "," + cmbcomments.SelectedIndex + "," + cmbcomments.Text
                                                     + "," + sales + "," + cmbpay.Text + "," + DateTime.Now.ToString("yyyy/MM/dd") + "," + DateTime.Now.TimeOfDay + "," + coordenada;

                    Log(datosguardados, w);
                    w.Flush();
                    w.Close();
                }
                MessageBox.Show("Record Saved");
                txtcodigo.Text = "";
                lblcode.Text = "";
                cmbcomments.SelectedIndex = 0;
                cmbpay.SelectedIndex = 0;
                txtsales.Text = "";

                txtsales.Enabled = false;
                cmbpay.Enabled = false;
                txtcodigo.Focus();
            }
        }

        private void Log(string logMessage, TextWriter w)
        {
                w.Write(logMessage);
                w.Write("\r\n");
            w.Flush();
        }

        private void menuItem2_Click(object sender, System.EventArgs e)
        {
            closegps(); // close gps
            txtcodigo.Text = "";
            lblcode.Text = "";
            cmbcomments.SelectedIndex = 0;
            txtsales.Text = "";
            cmbpay.SelectedIndex = 0;
            txtsales.Enabled = false;
            cmbpay.Enabled = false;
            txtcodigo.Focus();
            abrirgps();// open gps
        }
        #endregion

        #region txtnum Func
        private void txtsales_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            try
            {
                Decimal.Parse(txtsales.Text);
            }
            catch
            {
                MessageBox.Show("Invalid Entry, Must be Numeric", "Error");
                txtsales.Select(0, txtsales.TextLength);
                txtsales.Text = txtsales.Text.Remove(0, txtsales.TextLength);
            }
        }

        private void txtsales_TextChanged(object sender, System.EventArgs e)
        {
            if (txtsales.Text != "")
            {
                try
                {
                    Decimal.Parse(txtsales.Text);
                }
                catch
                {
                    MessageBox.Show("Invalid Entry, Must be Numeric", "Error");
                    txtsales.Select(0, txtsales.TextLength);
                    txtsales.Text = txtsales.Text.Remove(0, txtsales.TextLength);
                }
            }
        }
        #endregion
        #region Timer and Txt Func
        private void timer1_Tick(object sender, System.EventArgs e)
        {
            if (txtcodigo.TextLength <= 8)
            {
                txtcodigo.Select(0, txtcodigo.TextLength);
                MessageBox.Show("Invalid Entry, Must Scan a Code");
                txtcodigo.Text = "";
                txtcodigo.Focus();
            }
        }

        private void txtcodigo_LostFocus(object sender, System.EventArgs e)
        {
           timer1.Enabled = false;
        }

        private void cmbcomments_SelectedValueChanged(object sender, System.EventArgs e)
        {
             if (cmbcomments.SelectedIndex == 0)
                {
                    txtsales.Enabled = true;
                    cmbpay.Enabled = true;
                }
            if (cmbcomments.SelectedIndex != 0)
            {
                txtsales.Text = "";
                txtsales.Enabled = false;
                cmbpay.Enabled = false;
            }
        }

        private void cmbcomments_GotFocus(object sender, System.EventArgs e)
        {
            if (cmbcomments.SelectedIndex == 0)
            {
                txtsales.Enabled = true;
                cmbpay.Enabled = true;
            }
            if (cmbcomments.SelectedIndex != 0)
            {
                txtsales.Text = "";
                txtsales.Enabled = false;
                cmbpay.Enabled = false;
            }
        }
        #endregion
        #region Csv Files
        private void checkfile() // to create the file
        {
            try
            {
                if (!File.Exists(ruta))
                {
                    using (StreamWriter w = new StreamWriter(ruta))
                    {
                        w.Flush();
                        w.Close();
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.ToString());
            }

        }

        private void checkpath() // to create the folder
        {
            try
            {
                if (!System.IO.Directory.Exists(path))
                {
                    System.IO.Directory.CreateDirectory(path);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.ToString());
            }

        }
        private void overwritefile() // to empty the file
        {
            try
            {
                using (StreamWriter w = new StreamWriter(ruta))
                {
                    w.Close();
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.ToString());
            }

        }
        #endregion

        private static string EscapeSql(string value)
        {
            if (value == null) return null;
            return value.Replace("\\", "\\\\").Replace("'", "''");
        }

        // Me convierte el csv a lista y la ingresa a su vez en mysql en caso de algun problema lo guarda en viserror 
        public void parseCSV()
        {
            //2D list
            var parsedData = new List<string[]>();

            try
            {
                //instance new readr to read CSV 
                using (System.IO.StreamReader reader = new System.IO.StreamReader(ruta))
                {
                    string line;

                    //read until end 
                    while ((line = reader.ReadLine()) != null)
                    {
                        string[] row = line.Split(',');
                        parsedData.Add(row);
                    }
                }

                // block for insert data to mysql
                while (parsedData.Count >= 1)
                {
                    // to empty file when everything in memory 
                    int count;
                    overwritefile();

                    // loop that repeats until job-ending condition is satisfied
                    for (count = 0; count < parsedData.Count; count++)
                    {
                        // insert line by line in file
                        using (StreamWriter w = File.AppendText(ruta))
                        {

                            string datosguardados = parsedData[count][0] + "," + parsedData[count][1] + "," + parsedData[count][2] + "," + parsedData[count][3] + ","
                                                            + parsedData[count][4] + "," + parsedData[count][5] + "," + parsedData[count][6] + "," + parsedData[count][7];
                            Log(datosguardados, w);
                            w.Close();
                        }
                    }
                       
                    //verification code to convert data and send data to mysql
                    String fullCode = parsedData[0][0];
                    char[] chararray = fullCode.ToCharArray();
                    String AcctId = "";
                    String Codigo = "";

                    AcctId = "" + chararray[5] + chararray[6] + chararray[7] + chararray[8];
                    Codigo = "" + chararray[0] + chararray[1] + chararray[2] + chararray[3] + chararray[4];
                    string ConsultVist = "SELECT Codigo, Fecha, Hora FROM visitas WHERE Codigo='" + EscapeSql(parsedData[0][0]) + "' AND Fecha='" + EscapeSql(parsedData[0][5]) + "' AND Hora='" + EscapeSql(parsedData[0][6]) + "'";
                    string ConsultRuta = "SELECT Codigo, Ruta FROM clientes WHERE Codigo='" + EscapeSql(parsedData[0][0]) + "'";

                    string ConsultViserr = "SELECT Codigo, Fecha, Hora FROM viserror WHERE Codigo='" + EscapeSql(parsedData[0][0]) + "' AND Fecha='" + EscapeSql(parsedData[0][5]) + "' AND Hora='" + EscapeSql(parsedData[0][6]) + "'";

                    if (con.OpenConnection() == true)
                    {
                        String Ruta = con.GetRuta(ConsultRuta);

                        if (Ruta != "false")
                        {

                            if (con.OpenConnection() == true)
                            {
                                if (con.Select(ConsultVist)) // verificating that the code exist in the db if is true the box is blank and this registry is deleted 
                                {

                                    parsedData.RemoveAt(0); // to remove register 0 after insert

                                }
                                else
                                {
                                    // to send the data to mysql

                                    String Insert = "INSERT INTO visitas VALUES('','" + EscapeSql(parsedData[0][0]) + "','" + EscapeSql(parsedData[0][1]) + "','" + EscapeSql(parsedData[0][2]) + "','"
                                        + EscapeSql(parsedData[0][3]) + "','" + EscapeSql(parsedData[0][5]) + "','" + EscapeSql(parsedData[0][6]) + "','" + EscapeSql(Ruta) + "','" + DateTime.Now.ToString("yyyy/MM/dd") + "','" + EscapeSql(AcctId) + "','" + EscapeSql(parsedData[0][4]) + "','"
                                        + EscapeSql(parsedData[0][7]) + "')";

                                    con.Insert(Insert);

                                }
                            }


                        }
                        else
                        {
                            if (con.OpenConnection() == true)
                            {
                                if (con.Select(ConsultViserr)) // verificating that the code exist in the db if is true the box is blank and this registry is deleted 
                                {

                                    parsedData.RemoveAt(0); // to remove register 0 after insert

                                }


                                else
                                {
                                    string ConsultCodigo = "SELECT Codigo FROM clientes WHERE AcctId='" + EscapeSql(AcctId) + "'";
                                    string Rutaa = "SELECT Ruta FROM clientes WHERE AcctId='" + EscapeSql(AcctId) + "'";

                                    if (con.OpenConnection() == true)
                                    {
                                        string CodigoAcct = con.GetCodigo(ConsultCodigo);

                                        if (CodigoAcct == "false")
                                        {
                                            Rutaa = "WRG";
                                        }
                                        else
                                        {
                                            if (con.OpenConnection() == true)
                                            {
                                                String Ruta2 = con.GetRuta(Rutaa);

                                                if (Ruta2 != "false")
                                                {
                                                    Rutaa = Ruta2;
                                                }
                                            }
                                        }
                                    }
                                    String InsertError = "INSERT INTO viserror VALUES('','" + EscapeSql(parsedData[0][0]) + "','" + EscapeSql(parsedData[0][1]) + "','" + EscapeSql(parsedData[0][2]) + "','"
                                        + EscapeSql(parsedData[0][3]) + "','" + EscapeSql(parsedData[0][5]) + "','" + EscapeSql(parsedData[0][6]) + "','" + EscapeSql(Rutaa) + "','" + DateTime.Now.ToString("yyyy/MM/dd") + "','" + EscapeSql(AcctId) + "','" + EscapeSql(parsedData[0][4]) + "','"
                                        + EscapeSql(Codigo) + "')";
                                    con.Insert(InsertError);
                                }
                            }
                        }
                    }

                }

            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.ToString());
            }



        }



        private void btnsync_Click_1(System.Object sender, System.EventArgs e)
        {
            closegps();
            PowerPolicyNotify(PPN_UNATTENDEDMODE, 1);      //Habilita el modo sin asistencia   
            Cursor.Current = Cursors.WaitCursor;                   //Se muestra el cursor de espera

            lblbusy.Text = "Connecting to Server, Please Wait";
            
            Refresh();

          try
          {
                
                
            // Release any connections if still held.
            if (hConnection != IntPtr.Zero)
            {
                ConnMgrReleaseConnection(hConnection, 0);
                hConnection = IntPtr.Zero;
            }
            // Convert URL to network GUID.
            Guid networkGuid = Guid.Empty;
            ConnMgrStatus status = ConnMgrStatus.Unknown;
            ConnMgrMapURL(_destinationUrl, ref networkGuid, 0);
            ConnMgrConnectionInfo conInfo =
              new ConnMgrConnectionInfo(networkGuid);

            // Attempt synchronous connection.
            ConnMgrEstablishConnectionSync(conInfo,
              ref hConnection, 0, ref status);

                System.Threading.Thread.Sleep(15000);

                lblbusy.Text = "Server " + status.ToString();
                Refresh();
                lblbusy.Text = "Synchronizing Data...";
                Refresh();

                con = new DBConnect();

                parseCSV();

                lblLastSyncDate.Text = DateTime.Now.ToString("MM/dd/yyyy") + "  " + DateTime.Now.TimeOfDay;

                MessageBox.Show("Synchronization Complete");   

               // Cleanup.
            if (hConnection != IntPtr.Zero)
            {
                ConnMgrReleaseConnection(hConnection, 0);
                hConnection = IntPtr.Zero;
            }
                Cursor.Current = Cursors.Default;                  //restablecemos el cursor             
                lblbusy.Text = "";

                PowerPolicyNotify(PPN_UNATTENDEDMODE, 0);          //Se deshabilita el modo sin asistencia
                abrirgps();
          }
          catch(Exception ex)
          {
            if (hConnection != IntPtr.Zero)
            {
                ConnMgrReleaseConnection(hConnection, 0);
                hConnection = IntPtr.Zero;
            }
            Cursor.Current = Cursors.Default;                  //restablecemos el cursor
            lblbusy.Text = "";
            MessageBox.Show("Connection Error");
            PowerPolicyNotify(PPN_UNATTENDEDMODE, 0);          //Se deshabilita el modo sin asistencia

          }
        }

        private void tabControl2_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
                    txtcodigo.Text = "";
                    lblcode.Text = "";
                    cmbcomments.SelectedIndex = 0;
            txtsales.Text = "";
                    cmbpay.SelectedIndex = 0;
                    txtsales.Enabled = false;
                    cmbpay.Enabled = false;
                    txtcodigo.Focus();
        }

        private void txtcodigo_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            timer1.Enabled = true;

            DataEnt = new StringBuilder();
            DataEnt.Append(txtcodigo.Text);
            append = "";
            {
                if (txtcodigo.TextLength >= 9)
                {
                    for (int i = 5; i <= txtcodigo.TextLength; i++)
                    {
                        append = append + DataEnt[i - 1].ToString();
                    }
                    lblcode.Text = append;
                    if (txtcodigo.TextLength > 8)
                    {
                        cmbcomments.Focus();
                    }
                }
            }
        }

        private void txtsales_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            if (e.KeyChar == ',')
            {
                e.Handled = true;
            }
            else
            {
                e.Handled = false;
            }
        }

        private void UpdateControl(Control control, String message)
        {
            
            statuscolor.BackColor = colour;

        }

        private void gps_DeviceStateChanged(object sender, DeviceStateChangedEventArgs args)
        {
        }

        private void gps_LocationChanged(object sender, LocationChangedEventArgs args)
        {
            MessageHandler handler = new MessageHandler(UpdateControl);
            GpsPosition position = args.Position;
            string latitude = "";
            string longitude = "";

            if (true == position.LatitudeValid)
            {
                latitude = position.Latitude.ToString();

                if (position.Latitude != 0.00000000)
                {

                    colour = System.Drawing.Color.LimeGreen;
                    this.Invoke(handler, statuscolor, "color");

                }

            }
            if (true == position.LongitudeValid)
            {
                longitude = position.Longitude.ToString();
                if (position.Latitude != 0.00000000)
                {
                    colour = System.Drawing.Color.LimeGreen;
                    this.Invoke(handler, statuscolor, "color");
                }
            }

            if (false == position.LongitudeValid)
            {
                longitude = "invalid";
                colour = System.Drawing.Color.Aqua;
                this.Invoke(handler, statuscolor, "color");
            }

            if (false == position.LatitudeValid)
            {
                latitude = "invalid";
                colour = System.Drawing.Color.Aqua;
                this.Invoke(handler, statuscolor, "color");
            }

          

            coordenada = latitude + " " + longitude;
        }

        private void Form1_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            closegps();
        }
        private void abrirgps()
        {
            if (!gps.Opened)
            {
                gps.DeviceStateChanged += new DeviceStateChangedEventHandler(gps_DeviceStateChanged);
                gps.LocationChanged += new LocationChangedEventHandler(gps_LocationChanged);

                this.gps.Open();
                statuscolor.BackColor = System.Drawing.Color.Goldenrod;
            }

        }

        private void closegps()
        {
            if (gps.Opened)
            {
                gps.DeviceStateChanged -= new DeviceStateChangedEventHandler(gps_DeviceStateChanged);
                gps.LocationChanged -= new LocationChangedEventHandler(gps_LocationChanged);
                this.gps.Close();
                statuscolor.BackColor = System.Drawing.Color.WhiteSmoke;
            }
        }

        private void Form1_Deactivate(object sender, EventArgs e)
        {
        }

        private void Form1_Activated(object sender, EventArgs e)
        {
        }
    }
}
