using System;
using System.Windows;
using ECU3dViewControl;

namespace ECU3dViewExample
{
    /// <summary>
    /// A window holding the 3D view control, showing the .obj model named on the command line.
    /// </summary>
    public static class Program
    {
        [STAThread]
        public static void Main(string[] args)
        {
            UserControl1 view = new UserControl1();
            if (args.Length > 0)
            {
                view.LoadModel(args[0]);
            }
            new Application().Run(new Window { Title = "ECU 3D view", Width = 800, Height = 600, Content = view });
        }
    }
}
