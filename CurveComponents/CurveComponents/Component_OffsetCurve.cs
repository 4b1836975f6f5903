/*
 * Offsets a curve by a signed distance within a plane using RhinoOffsetCurve, then joins the
 * offset pieces with ON_JoinCurves. If joining yields nothing, the unjoined pieces are output with
 * a warning. A zero distance returns a duplicate of the input without offsetting. The fitting
 * tolerance is derived from both the document and the distance.
 */
using System;
using System.Drawing;

using Grasshopper.Kernel;

using RMA.OpenNURBS;
using RMA.Rhino;

using Grasshopper.Kernel.Types;

namespace CurveComponents
{
    public class Component_OffsetCurve:EH_Component
    {
        public Component_OffsetCurve():base("Offset","Offset","Offset a curve with a specified distance.","Curve","Util") {}

        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_CurveParam("Curve", "C", "Curve to offset", false);
            pManager.Register_DoubleParam("Distance", "D", "Offset distance", 1.0, false);
            // The plane defaults to World XY. Its z-axis and origin define the offset direction
            // below.
            pManager.Register_PlaneParam("Plane", "P", "Plane for offset operation", new OnPlane(OnPlane.World_xy), false);
        }
        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            pManager.Register_CurveParam("Curve","C","Resulting offsets");
        }
        protected override void SolveInstance(EH_IndexList iData)
        {
           EH_Curve curve=null;
           EH_Number distance=null;
           EH_Plane plane=null;

           if (!iData.GetData<EH_Curve>(0, out curve))
               return;
           if (!iData.GetData<EH_Number>(1, out distance))
               return;
           if (!iData.GetData<EH_Plane>(2, out plane))
               return;

           if (!curve.IsValid)
               return;
           if (!distance.IsValid)
               return;
           if (!plane.IsValid)
               return;

           // The absolute value is used only for the tolerance. The signed value is passed to the
           // offset, so its sign selects the side.
           double dist = Math.Abs(distance.Value);
           // The tolerance is the smaller of the document tolerance and 10% of |distance|. For
           // example, a document tolerance of 0.01 with a distance of -0.05 gives min(0.01, 0.005)
           // = 0.005, so the tolerance stays small relative to short offsets.
           double tol = Math.Min(RhUtil.RhinoApp().ActiveDoc().AbsoluteTolerance(), 0.1 * dist);
           double ang_tol = RhUtil.RhinoApp().ActiveDoc().AngleToleranceRadians();
           // The angle tolerance passed on is π/10 (18°), whatever the document setting is.
           ang_tol = Math.PI / 10;
           int style = 2;
           // A zero distance would make tol 0. This branch returns a duplicate before tol is ever
           // used.
           if (distance.Value == 0.0)
           {
               iData.SetData(0, curve.DuplicateCurve());
               return;
           }

           OnCurve[] result = null;
           
           if (RhUtil.RhinoOffsetCurve(curve.Curve, plane.zaxis, plane.origin, distance.Value, out result, tol, ang_tol, style))
           {
               // If the offset succeeds but returns null, nothing is written and no message is
               // added.
               if (result != null)
               {
                   OnCurve[] join_result;
                   // The join uses the same tolerance as the offset.
                   OnUtil.ON_JoinCurves(result, out join_result, tol);
                   if (join_result != null)
                   {
                       for (int i = 0; i < join_result.Length; i++)
                           iData.SetData(0, join_result[i]);
                   }
                   else
                   {
                       AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Offset succeeded, but join failed. Output may be segmented.");
                       for (int i = 0; i < result.Length; i++)
                           iData.SetData(0, result[i]);

                   }
               }
           }
           else
           {
               AddRuntimeMessage(EH_RuntimeMessageLevel.Error,"Curve offset failed");
               return;
           }

        }

        public override Guid ComponentGuid
        {
            get { return new Guid("{8E2F63D7-0EC4-43f8-8AAC-E105EB92224B}"); }
        }

        public override Bitmap Icon_24x24
        {
            get { return Properties.Resources.Custom_24x24_CurveOffset; }
        }

    }//end Component_OffsetCurve
}//End NameSpace CurveComponents
