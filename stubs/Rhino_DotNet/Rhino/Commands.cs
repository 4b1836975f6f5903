// Stand-in for the CAD host SDK's plug-in and command classes (RMA.Rhino): the plug-in base classes,
// the command base classes and their context, as the plug-in derives from them. The host's command
// table is in StandInHost.cs.
using System;
using System.Windows.Forms;

namespace RMA.Rhino
{
  public class IRhinoPlugIn
  {
    public enum plugin_load_time { load_plugin_when_needed = 0, load_plugin_at_startup = 1 }
  }

  public class MRhinoPlugIn : IRhinoPlugIn
  {
    public virtual string PlugInName() { return GetType().Name; }
    public virtual string PlugInVersion() { return ""; }
    public virtual Guid PlugInID() { return Guid.Empty; }
    public virtual bool AddToPlugInHelpMenu() { return false; }
    public virtual bool OnDisplayPlugInHelp(IWin32Window hWnd) { return false; }
    public virtual plugin_load_time PlugInLoadTime() { return plugin_load_time.load_plugin_when_needed; }
    public virtual int OnLoadPlugIn() { return 1; }
    public virtual void OnUnloadPlugIn() { }
  }

  public class MRhinoUtilityPlugIn : MRhinoPlugIn
  {
  }

  public class MRhinoPlugInAttributes
  {
    public virtual string Address() { return ""; }
    public virtual string Country() { return ""; }
    public virtual string Email() { return ""; }
    public virtual string Fax() { return ""; }
    public virtual string Organization() { return ""; }
    public virtual string Phone() { return ""; }
    public virtual string UpdateURL() { return ""; }
    public virtual string Website() { return ""; }
  }

  public class IRhinoCommand
  {
    // Numbers as the callers rely on: 0 success, 3 cancel.
    public enum result { success = 0, nothing = 1, nothing_done = 1, failure = 2, cancel = 3 }

    public virtual Guid CommandUUID() { return Guid.Empty; }
    public virtual string EnglishCommandName() { return GetType().Name; }
    public virtual result RunCommand(IRhinoCommandContext context) { return result.nothing; }
  }

  public class MRhinoCommand : IRhinoCommand
  {
  }

  public class MRhinoTestCommand : MRhinoCommand
  {
  }

  public class IRhinoCommandContext
  {
    public enum COMMAND_STYLE { interactive_ui = 0, script_ui = 1, batch_ui = 2 }

    public COMMAND_STYLE m_style = COMMAND_STYLE.interactive_ui;
    public MRhinoDoc m_doc;
  }
}
