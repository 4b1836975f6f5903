/*
 * Splits a curve wherever it crosses any of several region curves and sorts the pieces into Inside
 * and Outside outputs. Intersections and containment tests are done in a plane, which is either
 * supplied or fitted to points sampled along the curve. The geometry work uses the static list
 * overloads on Component_TrimCurveRegion. Splitting is done by
 * Component_ShatterCurve.ShatterCurve. Each piece is classified by testing its parameter midpoint
 * against the closed regions.
 */
using System;
using System.Collections.Generic;

using Grasshopper;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;

using RMA.OpenNURBS;
using RMA.Rhino;

namespace CurveComponents
{
    public class Component_TrimCurveMultipleRegions : EH_Component
    {
        public Component_TrimCurveMultipleRegions()
          : base("Trim with Regions", "Trim",
              "Trim a curve with multiple regions.",
              "Curve", "Util")
        {

        }

        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_CurveParam("Curve", "C", "Curve to trim", false);
            pManager.Register_CurveParam("Regions", "R", "Regions to trim against", true);
            pManager.Register_PlaneParam("Plane", "P", "Optional solution plane. If omitted the curve best-fit plane is used.", false);
            // Marks the plane input optional so the component can solve without a plane connected.
            pManager[2].OptionalParameter = true;
        }
        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_CurveParam("Inside", "Ci", "Split curves inside the regions");
            pManager.Register_CurveParam("Outside", "Co", "Split curves outside the regions");
        }
        protected override void SolveInstance(EH_IndexList iData)
        {
            EH_Curve cv = null;
            List<EH_Curve> reg = new List<EH_Curve>();
            OnPlane pln = null;

            if (!iData.GetData(0, out cv)) return;
            if (!iData.GetDataList(1, reg)) return;
            // The return value is ignored because the plane is optional. pln stays null when none
            // is given and is fitted below.
            iData.GetData(2, out pln);

            if (!cv.IsValid) return;
            // An empty region list produces no output at all.
            if (reg.Count == 0) return;

            //Initialize region list
            List<IOnCurve> regs = new List<IOnCurve>();
            foreach (EH_Curve r in reg)
            {
                // Invalid regions are reported and left out of regs. The remaining valid regions
                // are still used.
                if (r.IsValid)
                {
                    regs.Add(r.Curve);
                    // Open regions stay in regs and still contribute split points. The containment
                    // test skips them, so they never mark a piece as Inside.
                    if (!r.Curve.IsClosed())
                        AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Curves should only be trimmed with closed Regions.");
                }
                else
                    AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Brep is invalid and cannot be used in a trimming operation.");
            }

            // The fitted plane comes from the curve alone, not from the regions.
            if (pln == null)
                pln = Component_TrimCurveRegion.FitPlane(cv.Curve);

            List<double> t = Component_TrimCurveRegion.IntersectCurveRegion(cv.Curve, regs, pln);
            // With no crossings, the whole curve lies on one side, so its midpoint decides whether
            // it goes to Inside or Outside unchanged.
            if (t == null || t.Count == 0)
            {
                if (Component_TrimCurveRegion.IsCurveInRegion(cv.Curve, regs, pln))
                    iData.SetData(0, cv);
                else
                    iData.SetData(1, cv);
                return;
            }

            // The split parameters arrive in region order as collected, and may include duplicates
            // from several regions.
            List<OnNurbsCurve> segs = Component_ShatterCurve.ShatterCurve(cv.Curve, t);
            if (segs == null) return;
            if (segs.Count == 0) return;

            foreach (OnNurbsCurve seg in segs)
            {
                // A piece counts as Inside if its midpoint lies in any closed region.
                if (Component_TrimCurveRegion.IsCurveInRegion(seg, regs, pln))
                    iData.SetData(0, seg);
                else
                    iData.SetData(1, seg);
            }

        }

        public override Guid ComponentGuid
        {
            // Grasshopper identifies this component type by this GUID, so a new value would make
            // it a different component.
            get { return new Guid("{26949C81-9B50-43b7-AC49-3203DEB6EEC7}"); }
        }

        /// <summary>
        /// Provides an Icon for the component.
        /// </summary>
        public override System.Drawing.Bitmap Icon_24x24
        {
            get { return Properties.Resources.Custom_24x24_TrimCurveMultipleRegions; }
        }
    }
}
