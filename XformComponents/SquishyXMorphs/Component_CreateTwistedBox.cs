/*
 * Assembles a twisted box directly from eight points supplied by the user. All eight inputs must
 * be present and valid, or the solve returns with no output. The points are stored as corners 0 to
 * 7 in the order given by the input descriptions, which treat the box as a unit cube. A to D form
 * the bottom face at z 0, going around from the origin. E to H form the top face, each one above
 * its counterpart.
 */
using System;
using System.Linq;

using Grasshopper.Kernel;
using Grasshopper;
using Grasshopper.Kernel.Specialized;
using Grasshopper.Kernel.Types;

using RMA.OpenNURBS;

namespace SquishyXMorphs
{
    /// <summary>
    /// No geometric check is made on the eight points here, so they need not lie on planar or
    /// parallel faces.
    /// </summary>
    public class Component_CreateTwistedBox : EH_Component
    {
        public Component_CreateTwistedBox () : base("Twisted Box", "TBox", "Create a twisted box from corner points.", "XForm", "Morph") { }

        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            // The registration order fixes the input indices 0 to 7 that SolveInstance reads, and
            // each description gives that corner's unit-cube position.
            pManager.Register_PointParam("Corner A", "A", "First corner (0,0,0)", false);
            pManager.Register_PointParam("Corner B", "B", "Second corner (1,0,0)", false);
            pManager.Register_PointParam("Corner C", "C", "Third corner (1,1,0)", false);
            pManager.Register_PointParam("Corner D", "D", "Fourth corner (0,1,0)", false);
            pManager.Register_PointParam("Corner E", "E", "Fifth corner (0,0,1)", false);
            pManager.Register_PointParam("Corner F", "F", "Sixth corner (1,0,1)", false);
            pManager.Register_PointParam("Corner G", "G", "Seventh corner (1,1,1)", false);
            pManager.Register_PointParam("Corner H", "H", "Last corner (0,1,1)", false);
        }
        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            Parameter_TwistedBox tBox = new Parameter_TwistedBox();
            pManager.RegisterParam(tBox, "Twisted Box", "B", "Twisted box connecting all corners");
        }

        protected override void SolveInstance(EH_IndexList iData)
        {
            EH_Point pointA = null;
            EH_Point pointB = null;
            EH_Point pointC = null;
            EH_Point pointD = null;
            EH_Point pointE = null;
            EH_Point pointF = null;
            EH_Point pointG = null;
            EH_Point pointH = null;

            // Reading stops at the first missing input, so the later points are never fetched once
            // an earlier one fails.
            if (!iData.GetData(0, out pointA)) { return; }
            if (!iData.GetData(1, out pointB)) { return; }
            if (!iData.GetData(2, out pointC)) { return; }
            if (!iData.GetData(3, out pointD)) { return; }
            if (!iData.GetData(4, out pointE)) { return; }
            if (!iData.GetData(5, out pointF)) { return; }
            if (!iData.GetData(6, out pointG)) { return; }
            if (!iData.GetData(7, out pointH)) { return; }

            // Validity is checked only after all eight points have been read, and one invalid
            // point is enough to suppress the output.
            if (!pointA.IsValid) { return; }
            if (!pointB.IsValid) { return; }
            if (!pointC.IsValid) { return; }
            if (!pointD.IsValid) { return; }
            if (!pointE.IsValid) { return; }
            if (!pointF.IsValid) { return; }
            if (!pointG.IsValid) { return; }
            if (!pointH.IsValid) { return; }

            // Corner n receives input n, from pointA at 0 through pointH at 7. Reordering these
            // calls would change which corners form the bottom face, the top face and the edges
            // between them.
            EH_TwistedBox output = new EH_TwistedBox();
            output.Corner(0, new On3dPoint(pointA.Point));
            output.Corner(1, new On3dPoint(pointB.Point));
            output.Corner(2, new On3dPoint(pointC.Point));
            output.Corner(3, new On3dPoint(pointD.Point));
            output.Corner(4, new On3dPoint(pointE.Point));
            output.Corner(5, new On3dPoint(pointF.Point));
            output.Corner(6, new On3dPoint(pointG.Point));
            output.Corner(7, new On3dPoint(pointH.Point));

            // The box goes to output 0 only when every corner has been assigned.
            iData.SetData(0, output);
        }

        public override System.Guid ComponentGuid
        {
            get { return new Guid("{124DE0F5-65F8-4ae0-8F61-8FB066E2BA02}"); }
        }

        public override System.Drawing.Bitmap Icon_24x24
        {
            get
            {
                return XformComponents.Properties.Resources.Default_24x24_TwistedBoxFromCorners;
            }
        }
    }
}
