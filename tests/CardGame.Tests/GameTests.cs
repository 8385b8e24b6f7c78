using System;
using System.Linq;
using System.Windows.Forms;
using CardGame;
using Xunit;

namespace CardGame.Tests
{
    public class GameTests : IDisposable
    {
        readonly Form1 form = new Form1();
        card[] table;

        public GameTests()
        {
            Form1.score = new int[2];
            Form1.turn = 0;
            form.Show();
            form.Controls["textBox1"].Text = "Alice";
            form.Controls["textBox2"].Text = "Bob";
            ((Button)form.Controls["button1"]).PerformClick();
            table = form.Controls.OfType<card>().ToArray();
        }

        public void Dispose() { form.Dispose(); }

        static void WaitForTurnBack(card c)
        {
            DateTime end = DateTime.Now.AddSeconds(5);
            while (c.Text != "" && DateTime.Now < end) Application.DoEvents();
        }

        card[] Pair() { return table.Where(c => c.Visible).GroupBy(c => c.Num).First(g => g.Count() >= 2).Take(2).ToArray(); }

        card[] Miss()
        {
            card a = table.First(c => c.Visible);
            return new[] { a, table.First(c => c.Visible && c.Num != a.Num) };
        }

        [Fact]
        public void StartLaysOut52FaceDownCardsAndLabels()
        {
            Assert.Equal(52, table.Length);
            Assert.All(table, c => Assert.Equal("", c.Text));
            Assert.Equal(52, table.Select(c => c.Num * 4 + c.Suit).Distinct().Count());
            Assert.Equal("***  Next Turn is Alice  ***", Form1.turnLabel.Text);
            Assert.Equal("Alice: 0 pt, Bob: 0 pt", Form1.scoreLabel.Text);
        }

        [Fact]
        public void PairScoresAndKeepsTurnMissTurnsBackAndPasses()
        {
            card[] pair = Pair();
            pair[0].PerformClick();
            Assert.NotEqual("", pair[0].Text);
            pair[1].PerformClick();
            Assert.False(pair[0].Visible || pair[1].Visible);
            Assert.Equal("***  Next Turn is Alice  ***", Form1.turnLabel.Text);
            Assert.Equal("Alice: 2 pt, Bob: 0 pt", Form1.scoreLabel.Text);

            card[] miss = Miss();
            miss[0].PerformClick();
            miss[1].PerformClick();
            Assert.NotEqual("", miss[1].Text);
            WaitForTurnBack(miss[1]);
            Assert.Equal("", miss[0].Text);
            Assert.Equal("", miss[1].Text);
            Assert.True(miss[0].Visible && miss[1].Visible);
            Assert.Equal("***  Next Turn is Bob  ***", Form1.turnLabel.Text);
            Assert.Equal("Alice: 2 pt, Bob: 0 pt", Form1.scoreLabel.Text);
        }

        [Fact]
        public void FaceUpCardAndCardsDuringAMissIgnoreClicks()
        {
            card[] miss = Miss();
            miss[0].PerformClick();
            miss[0].PerformClick();
            Assert.NotEqual("", miss[0].Text);
            Assert.Equal("Alice: 0 pt, Bob: 0 pt", Form1.scoreLabel.Text);
            miss[1].PerformClick();
            card other = table.First(c => c.Text == "");
            other.PerformClick();
            Assert.Equal("", other.Text);
            WaitForTurnBack(miss[1]);
        }

        [Theory]
        [InlineData(26, "Alice WON !!!")]
        [InlineData(13, "DRAW !!!")]
        public void LastPairShowsWinnerOrDrawAndExits(int pairsBeforeMiss, string message)
        {
            string shown = null;
            Timer closer = new Timer { Interval = 100 };
            closer.Tick += delegate
            {
                Form box = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f != form);
                if (box == null) return;
                shown = string.Join("|", box.GetType().GetFields(System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic)
                    .Where(f => f.FieldType == typeof(string)).Select(f => f.GetValue(box)));
                box.Close();
            };
            closer.Start();
            for (int i = 0; i < 26; i++)
            {
                if (i == pairsBeforeMiss)
                {
                    card[] miss = Miss();
                    miss[0].PerformClick();
                    miss[1].PerformClick();
                    WaitForTurnBack(miss[1]);
                }
                foreach (card c in Pair()) c.PerformClick();
            }
            closer.Dispose();
            Assert.Equal(2 * pairsBeforeMiss, Form1.score[0]);
            Assert.Contains(message, shown);
            Assert.True(form.IsDisposed || !form.Visible);
        }
    }
}
