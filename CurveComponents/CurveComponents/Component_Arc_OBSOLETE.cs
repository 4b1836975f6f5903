/*
 * Hidden Grasshopper component that makes an arc from a base plane, a radius and an angle
 * interval, and outputs the arc and its length. SolveInstance builds a circle on the plane with
 * the given radius and trims it to the interval. The defaults are the world XY plane, radius 1 and
 * an interval of 0 to π.
 */
using System;
using Grasshopper.Kernel;
using RMA.OpenNURBS;

using Grasshopper.Plugin;
using Grasshopper.Kernel.Types;
using Grasshopper.Kernel.Expressions;

namespace CurveComponents
{
  public class Component_Arc_OBSOLETE : EH_Component
  {
    public Component_Arc_OBSOLETE()
      : base("Arc [OBSOLETE]", "Arc", "Create an arc defined by base plane, radius and angle interval.", "Curve", "Primitive")
    {
    }

    protected override void RegisterInputParams(EH_InputParamManager pManager)
    {
      pManager.Register_PlaneParam("Plane", "P", "Base plane of arc", new OnPlane(OnPlane.World_xy), false);
      pManager.Register_DoubleParam("Radius", "R", "Radius of arc", 1, false);
      pManager.Register_IntervalParam("Angle", "A", "Angle interval in radians", new OnInterval(0, Math.PI), false);
    }

    protected override void RegisterOutputParams(EH_OutputParamManager pManager)
    {
      pManager.Register_CurveParam("Arc", "A", "Resulting arc");
      pManager.Register_DoubleParam("Length", "L", "Arc length");
    }

    public override bool ExposeInUI
    {
      get
      {
        return false;
      }
    }

    protected override void SolveInstance(EH_IndexList iData)
    {
      OnPlane plane = null;
      // NaN marks a radius that was never read, and it is checked below along with the null plane
      // and the null interval.
      double  rad = double.NaN;

      OnInterval angle = null;

      if (!iData.GetData<OnPlane>(0, out plane)) { return; }
      if (!iData.GetData<double> (1, out rad)) { return; }
      if (!iData.GetData<OnInterval>(2, out angle)) { return; }

      if (plane == null) { return; }
      if (angle == null) { return; }
      if (double.IsNaN(rad)) { return; }

      // Unlike the circle components, this passes the radius as read, without Math.Abs. For
      // example, radius 2 over the interval 0 to π gives a half circle of length 2π, about 6.28.
      OnArc arc = new OnArc(new OnCircle(plane, rad), angle);

      iData.SetData(0, arc);
      iData.SetData(1, arc.Length ());
    }

    public override Guid ComponentGuid
    {
      get { return new Guid("{FD9FE288-A188-4e9b-A464-1148876D18ED}"); }
    }

    public override System.Drawing.Bitmap Icon_24x24
    {
      get { return CurveComponents.Properties.Resources.Custom_24x24_Arc; }
    }
  }
}
