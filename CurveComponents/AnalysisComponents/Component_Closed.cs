/*
 * Tests whether a curve is closed, in two component classes. The first reads its input directly as
 * an OnCurve and returns only IsClosed; the second reads an EH_Curve, loads its geometry first,
 * and returns both IsClosed and IsPeriodic. Each class returns its own GUID, and both use the same
 * icon.
 */
using System;

using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;

using RMA.OpenNURBS;
using RMA.Rhino;
using CurveComponents.Properties;

namespace AnalysisComponents
{
  public class Component_Closed_OBSOLETE : EH_Component
  {
    public Component_Closed_OBSOLETE() : base("Closed [OBSOLETE]", "Cls", "This component is OBSOLETE. It has been replaced with a new version.", "Curve", "Analysis") { }

    /// <summary>
    /// ExposeInUI is false for this class only; Component_Closed does not override it.
    /// </summary>
    public override bool ExposeInUI { get { return false; } }

    protected override void RegisterInputParams(EH_Component.EH_InputParamManager pManager)
    {
      pManager.Register_CurveParam("Curve", "C", "The curve to test", false);
    }
    protected override void RegisterOutputParams(EH_Component.EH_OutputParamManager pManager)
    {
      pManager.Register_BooleanParam("Closed", "C", "The curve close flag");
    }
    protected override void SolveInstance(EH_Component.EH_IndexList iData)
    {
      OnCurve cur = null;
      if (!iData.GetData<OnCurve>(0, out cur)) return;
      // A null curve leaves the single output unset.
      if (cur == null) return;

      iData.SetData(0, cur.IsClosed());
    }
    public override Guid ComponentGuid
    {
      get { return new Guid("{F2030FA9-DB3F-437e-9B50-5607DB6DAF87}"); }
    }
    public override System.Drawing.Bitmap Icon_24x24
    {
      get { return Resources.Custom_24x24_CurveClosed; }
    }
  }
  /// <summary>
  /// Shares the nickname Cls and the Analysis category with the class above, but registers two
  /// outputs.
  /// </summary>
  public class Component_Closed : EH_Component
  {
    public Component_Closed() : base("Closed", "Cls", "Test if a curve is closed or periodic.", "Curve", "Analysis") { }

    protected override void RegisterInputParams(EH_Component.EH_InputParamManager pManager)
    {
      pManager.Register_CurveParam("Curve", "C", "Curve to evaluate", false);
    }
    protected override void RegisterOutputParams(EH_Component.EH_OutputParamManager pManager)
    {
      pManager.Register_BooleanParam("Closed", "C", "True if curve is closed or periodic");
      pManager.Register_BooleanParam("Periodic", "P", "True if curve is periodic");
    }
    protected override void SolveInstance(EH_Component.EH_IndexList iData)
    {
      EH_Curve eCrv = null;
      if (!iData.GetData<EH_Curve>(0, out eCrv)) return;
      if (eCrv == null) return;
      // Geometry must be loaded before eCrv.Curve is read; if loading fails, neither output is
      // set.
      if (!eCrv.LoadGeometry()) return;
      
      // Index 0 receives the closed flag and index 1 the periodic flag, in registration order.
      iData.SetData(0, eCrv.Curve.IsClosed());
      iData.SetData(1, eCrv.Curve.IsPeriodic());
    }
    public override Guid ComponentGuid
    {
      get { return new Guid("{323F3245-AF49-4489-8677-7A2C73664077}"); }
    }
    public override System.Drawing.Bitmap Icon_24x24
    {
      get { return Resources.Custom_24x24_CurveClosed; }
    }
  }
}
