using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Xunit;

namespace Test.Tests
{
    // The real Form1 shown and worked as its user does (keys into the box that has the focus, menu and
    // button clicks); each message box is read and closed as it opens.
    sealed class Screen : IDisposable
    {
        const BindingFlags Private = BindingFlags.NonPublic | BindingFlags.Instance;
        public readonly Form1 Form = new Form1();
        public readonly List<string> Messages = new List<string>();
        readonly System.Windows.Forms.Timer reader = new System.Windows.Forms.Timer { Interval = 50 };

        public Screen()
        {
            reader.Tick += delegate
            {
                foreach (Form box in Application.OpenForms.Cast<Form>().Where(f => f.GetType().Name == "MessageBoxForm").ToList())
                {
                    Messages.Add((string)box.GetType().GetField("msgbox_text", Private).GetValue(box));
                    box.Close();
                }
            };
            reader.Start();
            Form.Show();
            Pump(200);
        }

        public T Get<T>(string field) { return (T)typeof(Form1).GetField(field, Private).GetValue(Form); }

        // keys as a keyboard (or the scanner) sends them to the focused box: KeyPress, then the character
        public void Type(string box, string keys)
        {
            TextBox target = Get<TextBox>(box);
            Assert.True(target.CanFocus, box + " can't take the keys");
            target.Focus();
            foreach (char c in keys)
            {
                KeyPressEventArgs e = new KeyPressEventArgs(c);
                typeof(Control).GetMethod("OnKeyPress", Private).Invoke(target, new object[] { e });
                if (!e.Handled && c != '\r' && target.TextLength < target.MaxLength)
                    target.AppendText(c.ToString());
            }
            Pump(50);
        }

        public void Pick(string combo, int index)
        {
            ComboBox box = Get<ComboBox>(combo);
            box.Focus();
            box.SelectedIndex = index;
            Pump(50);
        }

        public void Click(string menuOrButton)
        {
            object item = typeof(Form1).GetField(menuOrButton, Private).GetValue(Form);
            if (item is MenuItem) ((MenuItem)item).PerformClick(); else ((Button)item).PerformClick();
            Pump(200);
        }

        public void Pump(int ms)
        {
            DateTime end = DateTime.Now.AddMilliseconds(ms);
            while (DateTime.Now < end) { Application.DoEvents(); Thread.Sleep(10); }
        }

        public void Dispose()
        {
            Form.Close();
            Form.Dispose();
            reader.Dispose();
        }
    }
}
