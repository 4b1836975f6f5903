// Stand-in for the CAD host application: loads the plug-in (Grasshopper.dll next to this program,
// or the path given as first argument), calls its OnLoadPlugIn, registers its commands, shows a
// small main window that owns the plug-in's forms, and runs the command names typed on the
// console (stdin); while a getter waits, the typed line answers it. RhinoApp().Print writes to
// stdout. "Exit" or the end of input closes the host, which then calls OnUnloadPlugIn.
// The work is done by RMA.Rhino.StandInHost in the SDK stand-in.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using RMA.Rhino;

static class Program
{
  [STAThread]
  static int Main(string[] args)
  {
    Application.EnableVisualStyles();
    string dir = Path.GetDirectoryName(typeof(Program).Assembly.Location);
    string plugin = args.Length > 0 ? args[0] : Path.Combine(dir, "Grasshopper.dll");

    Form main = new Form();
    main.Text = "CAD host (stand-in)";
    main.ClientSize = new Size(420, 80);
    // Centred on the screen, so dialogs centred on it are on screen too.
    main.StartPosition = FormStartPosition.CenterScreen;
    Label hint = new Label();
    hint.Dock = DockStyle.Fill;
    hint.TextAlign = ContentAlignment.MiddleCenter;
    hint.Text = "Type commands in the console (Exit to quit).";
    main.Controls.Add(hint);
    StandInHost.MainWnd = main;

    int rc = StandInHost.LoadPlugIn(plugin);
    if (rc <= 0)
    {
      Console.WriteLine("The plug-in did not load (OnLoadPlugIn returned " + rc + "). The host ends.");
      return 1;
    }
    string[] names = StandInHost.Commands.ConvertAll(c => c.EnglishCommandName()).ToArray();
    Console.WriteLine("Commands: " + string.Join(", ", names) + ", Exit");

    StandInHost.StartConsole(main);
    Application.Run(main);
    StandInHost.UnloadPlugIns();
    // Dispose the plug-in's forms while everything they use is still alive, not in the finalizers at exit.
    foreach (Form f in new List<Form>(Application.OpenForms.Cast<Form>())) f.Dispose();
    return 0;
  }
}
