// Stand-in for the CAD host SDK's dock bars (RMA.UI): a dock bar shows the plug-in's control in a
// tool window owned by the host's main window; ShowDockBar shows or hides it.
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace RMA.UI
{
  public class MRhinoUiDockBar
  {
    internal readonly Guid m_id;
    internal readonly string m_name;
    internal readonly Control m_control;
    internal Form m_window;

    public MRhinoUiDockBar(Guid id, string name, Control control)
    {
      m_id = id;
      m_name = name;
      m_control = control;
    }

    internal Form Window()
    {
      if (m_window == null || m_window.IsDisposed)
      {
        m_window = new Form();
        m_window.Text = m_name;
        m_window.FormBorderStyle = FormBorderStyle.SizableToolWindow;
        m_window.ShowInTaskbar = false;
        m_window.ClientSize = m_control.Size;
        m_control.Dock = DockStyle.Fill;
        m_window.Controls.Add(m_control);
        // Closing the tool window only hides it, so the control lives on.
        m_window.FormClosing += (s, e) =>
        {
          if (e.CloseReason == CloseReason.UserClosing) { e.Cancel = true; m_window.Hide(); }
        };
      }
      return m_window;
    }
  }

  public static class MRhinoDockBarManager
  {
    private static readonly List<MRhinoUiDockBar> s_bars = new List<MRhinoUiDockBar>();

    public static void CreateRhinoDockBar(RMA.Rhino.MRhinoPlugIn plugin, MRhinoUiDockBar dockbar, bool bShow)
    {
      s_bars.Add(dockbar);
      if (bShow) ShowDockBar(dockbar.m_id, true, false);
    }

    public static bool IsDockBarVisible(Guid id)
    {
      MRhinoUiDockBar bar = s_bars.Find(b => b.m_id == id);
      return bar != null && bar.m_window != null && !bar.m_window.IsDisposed && bar.m_window.Visible;
    }

    public static void ShowDockBar(Guid id, bool bShow, bool bDelay)
    {
      MRhinoUiDockBar bar = s_bars.Find(b => b.m_id == id);
      if (bar == null) return;
      if (!bShow)
      {
        if (bar.m_window != null && !bar.m_window.IsDisposed) bar.m_window.Hide();
        return;
      }
      Form window = bar.Window();
      if (window.Visible) return;
      if (RMA.Rhino.StandInHost.MainWnd is Form) window.Show((Form)RMA.Rhino.StandInHost.MainWnd);
      else window.Show();
    }
  }
}
