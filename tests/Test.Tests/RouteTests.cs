using System;
using System.Configuration;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using MySql.Data.MySqlClient;
using Xunit;

namespace Test.Tests
{
    public class RouteTests : IDisposable
    {
        const string DataFile = @"\My Documents\Ruta\data1.csv"; // the program's own path (MONO_IOMAP=all)
        readonly string saved;

        public RouteTests()
        {
            Directory.CreateDirectory(Path.GetDirectoryName(DataFile));
            saved = File.Exists(DataFile) ? File.ReadAllText(DataFile) : null;
            File.WriteAllText(DataFile, "");
            Environment.SetEnvironmentVariable("GPS_POSITION", "19.5 -99.25");
            DeleteTestRows();
        }

        public void Dispose()
        {
            if (saved == null) File.Delete(DataFile); else File.WriteAllText(DataFile, saved);
            DeleteTestRows();
        }

        static void DeleteTestRows()
        {
            Db("DELETE FROM clientes WHERE Codigo LIKE 'TK0%'");
            Db("DELETE FROM visitas WHERE Codigo LIKE 'TK0%' OR Codigo LIKE 'TU0%'");
            Db("DELETE FROM viserror WHERE Codigo LIKE 'TK0%' OR Codigo LIKE 'TU0%'");
        }

        static long Db(string sql, params object[] values)
        {
            using (MySqlConnection c = new MySqlConnection(ConfigurationManager.ConnectionStrings["Ruta"].ConnectionString))
            using (MySqlCommand cmd = new MySqlCommand(sql, c))
            {
                for (int i = 0; i < values.Length; i++) cmd.Parameters.AddWithValue("@p" + i, values[i]);
                c.Open();
                return sql.StartsWith("SELECT") ? Convert.ToInt64(cmd.ExecuteScalar()) : cmd.ExecuteNonQuery();
            }
        }

        static string[] Lines() { return File.ReadAllLines(DataFile).Where(l => l != "").ToArray(); }

        [Fact]
        public void CaptureSavesTheScannedVisitWithTheGpsCoordinate()
        {
            using (Screen s = new Screen())
            {
                s.Pump(1500);
                Assert.Equal(System.Drawing.Color.LimeGreen, s.Get<Button>("statuscolor").BackColor);
                s.Type("txtcodigo", "TK001QA01\r");
                Assert.Equal("1QA01", s.Get<Label>("lblcode").Text);
                s.Type("txtsales", "125.50");
                s.Pick("cmbpay", 1);
                s.Click("menuItem1");

                Assert.Equal(new[] { "Record Saved" }, s.Messages);
                string[] line = Lines().Single().Split(',');
                Assert.Equal(new[] { "TK001QA01", "0", "Sale", "125.50", "Cash", DateTime.Now.ToString("yyyy/MM/dd") }, line.Take(6));
                Assert.Equal("19.5 -99.25", line[7]);
                Assert.Equal("", s.Get<TextBox>("txtcodigo").Text);
                Assert.Equal("", s.Get<Label>("lblcode").Text);
                Assert.False(s.Get<TextBox>("txtsales").Enabled);
            }
        }

        [Fact]
        public void GpsWithoutFixShowsAqua()
        {
            Environment.SetEnvironmentVariable("GPS_POSITION", null);
            using (Screen s = new Screen())
            {
                s.Pump(1500);
                Assert.Equal(System.Drawing.Color.Aqua, s.Get<Button>("statuscolor").BackColor);
            }
        }

        [Theory]
        [InlineData("", "", 0, "Scan Customer Code")]
        [InlineData("TK001QA01\r", "", 1, "Enter Sale Amount")]
        [InlineData("TK001QA01\r", "12", 0, "Select Payment Method")]
        public void SaveRefusesAnIncompleteVisit(string code, string amount, int pay, string message)
        {
            using (Screen s = new Screen())
            {
                if (code != "") s.Type("txtcodigo", code);
                if (amount != "") s.Type("txtsales", amount);
                s.Pick("cmbpay", pay);
                s.Click("menuItem1");

                Assert.Equal(new[] { message }, s.Messages);
                Assert.Empty(Lines());
            }
        }

        [Fact]
        public void AmountRefusesCommaAndNonNumbers()
        {
            using (Screen s = new Screen())
            {
                s.Type("txtcodigo", "TK001QA01\r");
                s.Type("txtsales", "12,5");
                Assert.Equal("125", s.Get<TextBox>("txtsales").Text);
                s.Type("txtsales", "x");
                Assert.Equal(new[] { "Invalid Entry, Must be Numeric" }, s.Messages);
                Assert.Equal("", s.Get<TextBox>("txtsales").Text);
            }
        }

        [Fact]
        public void CodeTypedTooSlowlyIsRefused()
        {
            using (Screen s = new Screen())
            {
                s.Type("txtcodigo", "TK0");
                s.Pump(2000);
                Assert.Equal("Invalid Entry, Must Scan a Code", s.Messages.First());
                Assert.Equal("", s.Get<TextBox>("txtcodigo").Text);
            }
        }

        [Fact]
        public void CommentOtherThanSaleDisablesAmountAndPayment()
        {
            using (Screen s = new Screen())
            {
                s.Type("txtcodigo", "TK001QA01\r");
                s.Type("txtsales", "40");
                s.Pick("cmbcomments", 2);
                Assert.False(s.Get<TextBox>("txtsales").Enabled);
                Assert.Equal("", s.Get<TextBox>("txtsales").Text);
                Assert.False(s.Get<ComboBox>("cmbpay").Enabled);
                s.Pick("cmbcomments", 0);
                Assert.True(s.Get<TextBox>("txtsales").Enabled);
                Assert.True(s.Get<ComboBox>("cmbpay").Enabled);
            }
        }

        [Fact]
        public void ClearAllResetsTheFormAndReopensTheGps()
        {
            using (Screen s = new Screen())
            {
                s.Type("txtcodigo", "TK001QA01\r");
                s.Pick("cmbcomments", 1);
                s.Get<MenuItem>("menuItem2").PerformClick();
                Assert.Equal(System.Drawing.Color.Goldenrod, s.Get<Button>("statuscolor").BackColor);
                s.Pump(1500);
                Assert.Equal("", s.Get<TextBox>("txtcodigo").Text);
                Assert.Equal("", s.Get<Label>("lblcode").Text);
                Assert.Equal(0, s.Get<ComboBox>("cmbcomments").SelectedIndex);
                Assert.Equal(System.Drawing.Color.LimeGreen, s.Get<Button>("statuscolor").BackColor);
            }
        }

        const string Visits =
            "TK001QA01,0,Sale,80,Cash,2024/05/06,10:11:12.1234567,19.5 -99.25\r\n" +
            "TU003QA02,1,No money,,None,2024/05/06,10:20:00.5000000,19.5 -99.25\r\n" +
            "TU004QZ99,2,Dont want,,None,2024/05/06,10:30:00.2500000,invalid invalid\r\n";

        [Fact]
        public void SynchronizeSendsKnownClientsToVisitasAndOthersToViserrorOnce()
        {
            Db("INSERT INTO clientes (Codigo, Ruta, AcctId) VALUES (@p0, @p1, @p2), (@p3, @p4, @p5)", "TK001QA01", "RT1", "QA01", "TK002QA02", "RT2", "QA02");
            File.WriteAllText(DataFile, Visits);
            using (Screen s = new Screen())
            {
                s.Get<TabControl>("tabControl2").SelectedIndex = 1;
                s.Click("button2");
                Assert.Equal(new[] { "Synchronization Complete" }, s.Messages);
                Assert.StartsWith(DateTime.Now.ToString("MM/dd/yyyy"), s.Get<Label>("lblLastSyncDate").Text);
                Assert.Equal(1, Db("SELECT COUNT(*) FROM visitas WHERE Codigo=@p0 AND Ruta=@p1 AND Venta=@p2 AND Pago=@p3 AND AcctId=@p4", "TK001QA01", "RT1", "80", "Cash", "QA01"));
                Assert.Equal(1, Db("SELECT COUNT(*) FROM viserror WHERE Codigo=@p0 AND Ruta=@p1 AND Prefijo=@p2", "TU003QA02", "RT2", "TU003"));
                Assert.Equal(1, Db("SELECT COUNT(*) FROM viserror WHERE Codigo=@p0 AND Ruta=@p1", "TU004QZ99", "WRG"));
                Assert.Equal(0, Db("SELECT COUNT(*) FROM visitas WHERE Codigo LIKE 'TU0%'") + Db("SELECT COUNT(*) FROM viserror WHERE Codigo LIKE 'TK0%'"));

                File.WriteAllText(DataFile, Visits);
                s.Form.parseCSV();
                Assert.Equal(3, Db("SELECT COUNT(*) FROM visitas WHERE Codigo LIKE 'T_0%'") + Db("SELECT COUNT(*) FROM viserror WHERE Codigo LIKE 'T_0%'"));
            }
        }

        [Fact]
        public void SynchronizeWithTheDatabaseDownEndsInAMessage()
        {
            ConnectionStringSettings setting = ConfigurationManager.ConnectionStrings["Ruta"];
            FieldInfo readOnly = typeof(ConfigurationElement).GetField("readOnly", BindingFlags.NonPublic | BindingFlags.Instance);
            string real = setting.ConnectionString;
            readOnly.SetValue(setting, false);
            setting.ConnectionString = real.Replace("port=3306", "port=1");
            File.WriteAllText(DataFile, Visits);
            try
            {
                using (Screen s = new Screen())
                {
                    s.Get<TabControl>("tabControl2").SelectedIndex = 1;
                    s.Click("button2");
                    Assert.Contains("Unable to connect", s.Messages.First());
                    Assert.Equal("Synchronization Complete", s.Messages.Last());
                    Assert.Equal(3, Lines().Length);
                }
            }
            finally
            {
                setting.ConnectionString = real;
            }
        }
    }
}
