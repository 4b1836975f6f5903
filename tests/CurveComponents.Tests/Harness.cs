using System;
using System.Collections;
using System.Linq;
using Grasshopper.Kernel;
using Grasshopper.Plugin;

// The editor's servers and GDI+ are not thread-safe: the tests run one at a time.
[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

namespace CurveComponents.Tests
{
  /// <summary>Creates a component as the ribbon does, feeds its inputs, solves it in a definition and reads its outputs.</summary>
  internal sealed class Comp
  {
    public readonly IEH_Component C;
    private readonly EH_Definition m_def;

    /// <summary>A new component in a new definition, or in the definition of upstream.</summary>
    public Comp(string guid, Comp upstream = null)
    {
      C = (IEH_Component)EH_InstanceServer.ComponentServer.EmitObject(new Guid(guid));
      m_def = upstream == null ? EH_Definition.EmitNewDefinition() : upstream.m_def;
      m_def.AddObject(C, false, false);
    }

    /// <summary>Wires output o of src to input i.</summary>
    public Comp Wire(int i, Comp src, int o)
    {
      C.InputParams[i].AddSource(src.C.OutputParams[o]);
      return this;
    }

    /// <summary>Sets the persistent data of input i (raw values are cast by the parameter) and solves.</summary>
    public Comp In(int i, params object[] values)
    {
      dynamic p = C.InputParams[i];
      p.ClearPersistentData();
      foreach (object v in values) Assert(p.AddPersistentData(v), "input " + i + " refused " + v);
      return this;
    }

    public Comp Solve()
    {
      m_def.NewSolution(true, EH_SolutionCause.ForceUpdate);
      return this;
    }

    /// <summary>The output's volatile items, unwrapped to their values where the goo has one.</summary>
    public object[] Out(int i)
    {
      return C.OutputParams[i].VolatileData.Cast<object>().Select(Value).ToArray();
    }

    public dynamic Out1(int i)
    {
      object[] o = Out(i);
      Assert(o.Length == 1, "output " + i + " holds " + o.Length + " items");
      return o[0];
    }

    public string Errors { get { return string.Join("|", C.RuntimeErrors.Concat(C.RuntimeWarnings)); } }

    private static object Value(object goo)
    {
      // Numbers and such hold a Value, points a Point, curves a Curve; vectors, circles, arcs, lines and planes are their own value.
      foreach (string n in new[] { "Value", "Point", "Curve" })
      {
        var p = goo.GetType().GetProperty(n);
        if (p != null && p.GetIndexParameters().Length == 0) return p.GetValue(goo, null);
      }
      return goo;
    }

    private static void Assert(bool b, string m) { if (!b) throw new InvalidOperationException(m); }
  }
}
