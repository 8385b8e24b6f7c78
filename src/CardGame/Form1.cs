using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace CardGame
{
    public class Form1 : Form
    {
        /// <summary>
        /// turn is 0 or 1 and indexes both score and playerName.
        /// </summary>
        public static int turn = 0;
        public static int[] score = new int[2]; // [0]:name1 / [1]:name2
        public static string[] playerName = new string[2]; // [0]:name1 / [1]:name2
        public static System.Windows.Forms.Label turnLabel;
        public static System.Windows.Forms.Label scoreLabel;

        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Button button1;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.TextBox textBox1;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.TextBox textBox2;

        //   ここでFormの初期化を行っている
        public Form1() { InitializeComponent(); }

        /// <summary>
        /// turnStep is added to turn mod 2: 1 passes the turn, 0 keeps it. pairs counts pairs taken,
        /// worth 2 points each.
        /// </summary>
        public static void display(int turnStep, int pairs)
        {
            // The points go to the current player before turn can change.
            score[turn] += 2 * pairs;
            // A total of 52 means all 26 pairs are gone.
            if (score[0] + score[1] == 52)
            { // when all 52 cards have been taken
                MessageBox.Show(score[0] == score[1] ? "DRAW !!!" : score[0] > score[1] ? playerName[0] + " WON !!!" : playerName[1] + " WON !!!"
                );
                Application.Exit(); // if all disabled then End (全部無効化されたらApp終了)
                // Return so the labels are not touched after Exit.
                return;
            }
            turn = (turn + turnStep) % 2;
            turnLabel.Text = "***  Next Turn is " + playerName[turn] + "  ***";
            scoreLabel.Text = playerName[0] + ": " + score[0] + " pt, " + playerName[1] + ": " + score[1] + " pt";
        }

        private void button1_Click(object sender, EventArgs e)
        {
            playerName[0] = textBox1.Text; // 名前の準備
            playerName[1] = textBox2.Text; //ゲーム開始時のみ必要な処理なため、ここで一回実行する
            // display needs these static aliases to reach the labels, so it must not run before
            // START is clicked.
            turnLabel = label1;
            scoreLabel = label2;
            button1.Hide();
            textBox1.Hide();
            textBox2.Hide();
            label1.Hide();
            label2.Hide();
            label1.Location = new System.Drawing.Point(20, 30); // label1に表示
            label2.Location = new System.Drawing.Point(100, 30); // label2に表示


            cards c = new cards(); // 実行（コンストラクタ）
            c.ShuffleCards(); // 52枚分のシャッフル
            int i;
            for (i = 0; i < 52; i++)
            {
                this.Controls.Add(c.playingCard[i]); // 用意されたcards class(c)のPlayingCard(i)を順に追加
                // 13 cards per row, 30 px apart, rows 50 px apart. For example, i=14 gives Left 50
                // and Top 130.
                c.playingCard[i].Left = 30 * (i % 13) + 20; // groupの処理 x axis direction
                c.playingCard[i].Top = 50 * (i / 13) + 80; // groupの処理 y axis direction
            }
            turnLabel.Location = new System.Drawing.Point(30, 20);
            scoreLabel.Location = new System.Drawing.Point(30, 50);
            turnLabel.Text = "***  Next Turn is " + playerName[0] + "  ***";
            scoreLabel.Text = playerName[0] + ": " + score[0] + " pt, " + playerName[1] + ": " + score[1] + " pt";
            turnLabel.Show(); // Display on User's Screen console 
            scoreLabel.Show(); // Display on User's Screen console
        }

        //   Release the used resources.
        protected override void Dispose(bool disposing) {
            if (disposing && (components != null)) { components.Dispose(); }
            base.Dispose(disposing);
        }

        // Window Facility Placement: 
        // 設備の配置(ウィンドウ)
        //   1. Start button (スタートのボタン)
        //   2. name1 Form (名前を入力するform)
        //   3. name2 Form (名前を入力するform)
        private void InitializeComponent()
        {
            button1 = new System.Windows.Forms.Button();
            label1 = new System.Windows.Forms.Label();
            textBox1 = new System.Windows.Forms.TextBox();
            label2 = new System.Windows.Forms.Label();
            textBox2 = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            button1.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right; // 位置は下、右に寄せる
            button1.Location = new System.Drawing.Point(331, 253); // Settings button Position
            button1.Name = "button1"; // button name
            button1.Size = new System.Drawing.Size(100, 28); // Size of button 
            button1.TabIndex = 0;
            button1.Text = "START"; // Display text of button
            button1.UseVisualStyleBackColor = true;
            button1.Click += new System.EventHandler(this.button1_Click); // Click of button handler
            label1.AutoSize = true; 
            label1.Location = new System.Drawing.Point(37, 50); // Player1 NAME Form Position
            label1.Name = "label1";
            label1.Size = new System.Drawing.Size(100, 12); // Size
            label1.TabIndex = 1;
            label1.Text = "Name of Player 1: ";
            textBox1.Location = new System.Drawing.Point(164, 50); // Player1 Form Position
            textBox1.Name = "textBox1";
            textBox1.Size = new System.Drawing.Size(155, 19); // Size
            textBox1.TabIndex = 2;
            textBox1.Text = "Player 1";
            label2.AutoSize = true;
            label2.Location = new System.Drawing.Point(37, 113); // Player2 NAME Form Position
            label2.Name = "label2";
            label2.Size = new System.Drawing.Size(100, 12); // Size
            label2.TabIndex = 3;
            label2.Text = "Name of Player 2: ";
            textBox2.Location = new System.Drawing.Point(164, 106); // Player2 Form Position
            textBox2.Name = "textBox2";
            textBox2.Size = new System.Drawing.Size(155, 19); // Size
            textBox2.TabIndex = 4;
            textBox2.Text = "Player 2";
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(443, 293);
            this.Controls.Add(this.textBox2);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.textBox1);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.button1);
            this.Name = "Form1";
            this.Text = "CARD GAME ~Concentration~";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
