// Stand-in for the CAD host application's own part (no SDK type of its own): what the host program
// (stubs/CadHost) needs to be short. It loads a plug-in assembly (creates its plug-in class, calls
// OnLoadPlugIn, registers its command classes), keeps the command table, runs typed command names
// (then tells the event watchers OnEndCommand), and passes lines typed on the console to the
// command-line getters while they wait.
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;

namespace RMA.Rhino
{
  public static class StandInHost
  {
    // The host program's main window: the plug-in's forms are owned by it (RhinoApp().MainWnd()).
    public static IWin32Window MainWnd;

    public static readonly List<MRhinoPlugIn> PlugIns = new List<MRhinoPlugIn>();
    public static readonly List<IRhinoCommand> Commands = new List<IRhinoCommand>();

    private static readonly Queue<string> s_lines = new Queue<string>();
    private static bool s_input_closed;
    private static int s_waiting;
    private static bool s_running;

    // Creates the assembly's plug-in class and calls OnLoadPlugIn; on success (not -1 or 0)
    // registers the assembly's command classes. Returns OnLoadPlugIn's answer.
    public static int LoadPlugIn(string assemblyPath)
    {
      Assembly asm = Assembly.LoadFrom(assemblyPath);
      Type[] types;
      try { types = asm.GetTypes(); }
      catch (ReflectionTypeLoadException ex) { types = Array.FindAll(ex.Types, t => t != null); }

      Type plugin_type = Array.Find(types, t => typeof(MRhinoPlugIn).IsAssignableFrom(t) && !t.IsAbstract);
      if (plugin_type == null) throw new InvalidOperationException("No plug-in class in " + assemblyPath);
      MRhinoPlugIn plugin = (MRhinoPlugIn)Activator.CreateInstance(plugin_type);
      int rc = plugin.OnLoadPlugIn();
      if (rc <= 0) return rc;
      PlugIns.Add(plugin);

      foreach (Type t in types)
      {
        if (t.IsAbstract || !typeof(MRhinoCommand).IsAssignableFrom(t)) continue;
        if (t.GetConstructor(Type.EmptyTypes) == null) continue;
        Commands.Add((IRhinoCommand)Activator.CreateInstance(t));
      }
      return rc;
    }

    public static void UnloadPlugIns()
    {
      foreach (MRhinoPlugIn plugin in PlugIns) plugin.OnUnloadPlugIn();
      PlugIns.Clear();
    }

    public static IRhinoCommand FindCommand(string name)
    {
      name = name.TrimStart('_', '-');
      return Commands.Find(c => string.Equals(c.EnglishCommandName(), name, StringComparison.OrdinalIgnoreCase));
    }

    // Runs a command by its English name; a leading "-" runs it in script style (no dialogs).
    // Prints "Unknown command" for other names. Returns False when no command ran.
    public static bool RunCommandLine(string line)
    {
      line = line.Trim();
      if (line.Length == 0) return false;
      IRhinoCommand cmd = FindCommand(line);
      if (cmd == null)
      {
        RhUtil.RhinoApp().Print("Unknown command: " + line + Environment.NewLine);
        return false;
      }
      IRhinoCommandContext context = new IRhinoCommandContext();
      context.m_doc = RhUtil.RhinoApp().ActiveDoc();
      if (line.TrimStart('_').StartsWith("-")) context.m_style = IRhinoCommandContext.COMMAND_STYLE.script_ui;
      bool was_running = s_running;
      s_running = true;
      IRhinoCommand.result rc;
      try { rc = cmd.RunCommand(context); }
      finally { s_running = was_running; }
      MRhinoEventWatcher.RaiseEndCommand(cmd, context, rc);
      return true;
    }

    // Called by the console reader (any thread) with each typed line; null = end of input.
    public static void PostLine(string line)
    {
      lock (s_lines)
      {
        if (line == null) s_input_closed = true;
        else s_lines.Enqueue(line);
      }
    }

    private static bool TryTake(out string line)
    {
      lock (s_lines)
      {
        line = s_lines.Count > 0 ? s_lines.Dequeue() : null;
        return line != null;
      }
    }

    // Used by the getters: prints the prompt and waits for the next typed line while the UI
    // thread keeps processing its events. Null when input has ended.
    internal static string ReadAnswer(string prompt)
    {
      RhUtil.RhinoApp().Print(prompt + ": ");
      s_waiting++;
      try
      {
        while (true)
        {
          string line;
          if (TryTake(out line))
          {
            // Piped input isn't shown by a terminal: echo it after the prompt.
            if (Console.IsInputRedirected) RhUtil.RhinoApp().Print(line + Environment.NewLine);
            return line;
          }
          lock (s_lines) { if (s_input_closed) return null; }
          Application.DoEvents();
          Thread.Sleep(10);
        }
      }
      finally { s_waiting--; }
    }

    // Built-in host commands, beyond the plug-in's.
    private static bool RunBuiltIn(string line)
    {
      MRhinoDoc doc = RhUtil.RhinoApp().ActiveDoc();
      switch (line.TrimStart('_', '-').ToLowerInvariant())
      {
        case "list":
          foreach (MRhinoObject obj in doc.m_objects)
            if (!obj.m_deleted) RhUtil.RhinoApp().Print(obj.m_attributes.m_uuid + "  " + obj.GetType().Name + Environment.NewLine);
          return true;
        case "delete":
          MRhinoGetObject go = new MRhinoGetObject();
          go.SetCommandPrompt("Select objects to delete (ids)");
          if (go.GetObjects(1, 0) != IRhinoGet.result.@object) return true;
          doc.BeginUndoRecord("Delete");
          for (int i = 0; i < go.ObjectCount(); i++) doc.DeleteObject(go.Object(i), true, true);
          doc.EndUndoRecord();
          MRhinoEventWatcher.RaiseEndCommand(null, new IRhinoCommandContext(), IRhinoCommand.result.success);
          return true;
        case "undo":
          MRhinoEventWatcher.RaiseUndoEvent(IRhinoEventWatcher.undo_event.begin_undo, 0, null);
          foreach (MRhinoObject obj in doc.m_last_deleted.ToArray()) doc.UndeleteObject(obj);
          MRhinoEventWatcher.RaiseUndoEvent(IRhinoEventWatcher.undo_event.end_undo, 0, null);
          MRhinoEventWatcher.RaiseEndCommand(null, new IRhinoCommandContext(), IRhinoCommand.result.success);
          return true;
      }
      return false;
    }

    // Starts the console: a thread reads stdin and a timer on the UI thread runs each typed line
    // as a command (unless a getter is waiting for it). "Exit" or the end of input closes the
    // main window.
    public static void StartConsole(Form mainWindow)
    {
      Thread reader = new Thread(() =>
      {
        string line;
        while ((line = Console.In.ReadLine()) != null) PostLine(line);
        PostLine(null);
      });
      reader.IsBackground = true;
      reader.Start();

      System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer();
      timer.Interval = 50;
      timer.Tick += (sender, e) =>
      {
        if (s_waiting > 0 || s_running) return;
        string line;
        if (!TryTake(out line))
        {
          bool closed;
          lock (s_lines) closed = s_input_closed;
          if (closed) { timer.Stop(); mainWindow.Close(); }
          return;
        }
        line = line.Trim();
        if (line.Length == 0) return;
        if (string.Equals(line, "Exit", StringComparison.OrdinalIgnoreCase)) { timer.Stop(); mainWindow.Close(); return; }
        s_running = true;
        try
        {
          if (!RunBuiltIn(line)) RunCommandLine(line);
        }
        catch (Exception ex)
        {
          RhUtil.RhinoApp().Print("Command failed: " + ex.Message + Environment.NewLine);
        }
        finally { s_running = false; }
      };
      timer.Start();
    }
  }
}
