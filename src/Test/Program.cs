using System.Windows.Forms;

namespace Test
{
    class Program
    {
        static void Main(string[] args)
        {
            Application.Run(new Form1());
        }
    }
}
