using System;
using System.Drawing;
using System.Windows.Forms;

namespace CardGame
{
    // A playing card that plays itself: a click turns it face up, and the second card turned is
    // compared with the first. A pair leaves the table; a miss is shown for a moment, then both
    // cards turn face down again. Scores and turns go through Form1.display.
    public class card : Button
    {
        static readonly string[] ranks = { "", "A", "2", "3", "4", "5", "6", "7", "8", "9", "10", "J", "Q", "K" };
        static readonly string[] suits = { "♠", "♥", "♦", "♣" };
        static card first; // the first card turned this turn, waiting for its match
        static bool waiting; // a miss is still on show

        public int Num; // 1..13
        public int Suit; // 0..3
        bool up;

        public card()
        {
            Size = new Size(28, 46);
            Font = new Font(FontFamily.GenericSansSerif, 7F);
            Turn(false);
        }

        void Turn(bool faceUp)
        {
            up = faceUp;
            Text = faceUp ? ranks[Num] + "\n" + suits[Suit] : "";
            BackColor = faceUp ? Color.White : Color.RoyalBlue;
            ForeColor = Suit == 1 || Suit == 2 ? Color.Red : Color.Black;
        }

        protected override void OnClick(EventArgs e)
        {
            base.OnClick(e);
            if (up || waiting) return;
            Turn(true);
            if (first == null) { first = this; return; }
            card other = first;
            first = null;
            if (other.Num == Num)
            {
                other.Hide();
                Hide();
                Form1.display(0, 1);
                return;
            }
            waiting = true;
            Timer timer = new Timer { Interval = 800 };
            timer.Tick += delegate
            {
                timer.Dispose();
                other.Turn(false);
                Turn(false);
                waiting = false;
                Form1.display(1, 0);
            };
            timer.Start();
        }
    }
}
