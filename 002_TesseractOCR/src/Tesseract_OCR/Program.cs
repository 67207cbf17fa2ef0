using System;
using System.Windows.Forms;

namespace Tesseract_OCR
{
    static class Program
    {
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            // The form constructor processes a capture and may exit the process before the window
            // appears.
            Application.Run(new Form1());
        }
    }
}
