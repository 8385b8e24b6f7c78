/*
 * Builds a 52-card deck and shuffles it in place. The constructor fills playingCard through
 * createCards, which calls createCard once per index; ShuffleCards then swaps each position with a
 * random one through exchangeCards.
 */
using System;

namespace CardGame
{
    class cards
    {
        public card[] playingCard;

        public card tc;

        //   ~~~~~~~コンストラクタ~~~~~~~~
        public cards() // Constructor
        {
            this.playingCard = new card[52];
            this.createCards();
        }

        // ************ createCard ************
        //   トランプの作成(それぞれjqkとA2~10に紐づく)
        public card createCard(int index) // Create a card
        {
            card card0 = new card();
            // Num runs 1 to 13 and Suit 0 to 3. Because 13 and 4 share no factor, all 52 indices
            // give distinct pairs; for example, index 14 gives Num 2, Suit 2.
            card0.Num = 1 + index % 13;
            card0.Suit = index % 4;
            return card0;
        }

        //   ~~~~ createCard ~~~~
        //   52枚のトランプの作成(配列で)
        public void createCards() // Create a total of 52 cards
        {
            for (int i = 0; i < 52; i++)
            {   // 変数配列に格納
                this.playingCard[i] = createCard(i);
            }
        }

        public void exchangeCards(int x, int y) // Swap two cards with each other
        {
            card tmp = this.playingCard[x];
            this.playingCard[x] = this.playingCard[y];
            this.playingCard[y] = tmp;
        }

        // ~~~~~52枚のトランプのシャッフル~~~~~
        public void ShuffleCards() // Shuffle of 52 cards
        {
            System.Random rnd = new Random();
            for (int i = 0; i < 52; i++) {
                // Next(52) returns 0 to 51, so it can equal i, and that swap leaves the card in
                // place.
                int randomIndex = rnd.Next(52);
                this.exchangeCards(i, randomIndex);
            }

        }

    }
}
