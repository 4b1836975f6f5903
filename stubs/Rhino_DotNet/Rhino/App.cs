// Stand-in for the CAD host SDK's application object (RMA.Rhino: RhUtil.RhinoApp(), MRhinoApp and its
// settings, the active view). Print goes to the host program's console, MainWnd is the host
// program's window, RunScript runs a command of the host's command table (StandInHost).
using System;
using System.Windows.Forms;
using RMA.OpenNURBS;

namespace RMA.Rhino
{
  public class IRhinoApp
  {
  }

  public class MRhinoApp : IRhinoApp
  {
    internal static readonly MRhinoApp s_app = new MRhinoApp();
    private MRhinoDoc m_doc;
    private readonly MRhinoAppSettings m_settings = new MRhinoAppSettings();
    private readonly MRhinoView m_view = new MRhinoView();

    public MRhinoDoc ActiveDoc()
    {
      if (m_doc == null) m_doc = new MRhinoDoc();
      return m_doc;
    }

    public void Print(string text)
    {
      Console.Out.Write(text);
      Console.Out.Flush();
    }

    public IWin32Window MainWnd() { return StandInHost.MainWnd; }

    // Nothing shows a status bar here.
    public void SetStatusBarDistancePane(double distance, bool show) { }

    // Lets the UI thread process what is pending.
    public void Wait(int milliseconds) { Application.DoEvents(); }

    public MRhinoAppSettings AppSettings() { return m_settings; }

    public MRhinoView ActiveView() { return m_view; }

    // Runs a command of the host's table by its English name ("_" and "-" prefixes allowed).
    public bool RunScript(string script, int echo_mode)
    {
      if (script == null || script.Trim().Length == 0) return false;
      return StandInHost.RunCommandLine(script.Trim());
    }
  }

  public class MRhinoAppSettings
  {
    private readonly MRhinoAppGeneralSettings m_general = new MRhinoAppGeneralSettings();
    public MRhinoAppGeneralSettings GeneralSettings() { return m_general; }
    public readonly MRhinoAppModelAidSettings ModelAidSettings = new MRhinoAppModelAidSettings();
  }

  public class MRhinoAppGeneralSettings
  {
    public bool m_show_surface_isoparms = true;
    public int m_new_object_isoparm_count = 1;
  }

  public class MRhinoAppModelAidSettings
  {
    public bool m_snap_to_locked = false;
  }

  // The host has no views: one plain view with a world-XY construction plane.
  public class MRhinoView
  {
    private readonly MRhinoViewport m_viewport = new MRhinoViewport();
    public MRhinoViewport ActiveViewport() { return m_viewport; }
  }

  public static partial class RhUtil
  {
    public static MRhinoApp RhinoApp() { return MRhinoApp.s_app; }
  }
}
