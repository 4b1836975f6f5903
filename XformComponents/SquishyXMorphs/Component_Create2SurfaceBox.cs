/*
 * Reads two surfaces with a 2D domain each, evaluates the four domain corners of each patch, and
 * packs all eight points into a twisted box with surface A's corners at indices 0 to 3 and surface
 * B's at 4 to 7. Each patch is walked in the same order, (U0,V0), (U1,V0), (U1,V1) and (U0,V1). A
 * missing or invalid input ends the solve silently with no output. A failed corner evaluation adds
 * a warning and also ends it.
 */
using System;

using Grasshopper.Kernel;
using Grasshopper;
using Grasshopper.Kernel.Specialized;
using Grasshopper.Kernel.Types;

using RMA.OpenNURBS;

namespace SquishyXMorphs
{
    /// <summary>
    /// Builds a twisted box between two surface patches: the patch on surface A is the bottom face
    /// and the patch on surface B the top.
    /// </summary>
    public class Component_Create2SurfaceBox : EH_Component
    {
        public Component_Create2SurfaceBox() : base("Blend Box", "BlendBox", "Create a twisted box between two surfaces.", "XForm", "Morph") { }

        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            // Registration order fixes input indices 0 to 3, which SolveInstance reads by number,
            // so reordering these lines would mismatch the GetData calls.
            pManager.Register_SurfaceParam("Surface A", "Sa", "First surface", false);
            pManager.Register_2DIntervalParam("Domain A", "Da", "Domain on first surface", false);
            pManager.Register_SurfaceParam("Surface B", "Sb", "Second surface", false);
            pManager.Register_2DIntervalParam("Domain B", "Db", "Domain on second surface", false);

        }
        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            // The output uses the twisted-box parameter type, which is also the Target input type
            // of the box morph, so this result can feed it directly.
            Parameter_TwistedBox tBox = new Parameter_TwistedBox();
            pManager.RegisterParam(tBox, "Twisted Box", "B", "Resulting blend box");
        }

        protected override void SolveInstance(EH_IndexList iData)
        {
            EH_Surface surfaceA = null;
            EH_Interval2D interval2D_A = null;
            EH_Surface surfaceB = null;
            EH_Interval2D interval2D_B = null;

            if (!iData.GetData(0, out surfaceA)) { return; }
            if (!iData.GetData(1, out interval2D_A)) { return; }
            if (!iData.GetData(2, out surfaceB)) { return; }
            if (!iData.GetData(3, out interval2D_B)) { return; }
            
            // These validity checks return without a runtime message, unlike the corner evaluation
            // failures below.
            if (!surfaceA.IsValid) { return; }
            if (!interval2D_A.IsValid) { return; }
            if (!surfaceB.IsValid) { return; }
            if (!interval2D_B.IsValid) { return; }

            // Both patches are evaluated in the same corner order, so corner i of A pairs with
            // corner i+4 of B; mismatched domain directions produce a twisted box.
            On3dPoint corner_aA = surfaceA.PointAt(interval2D_A.U0, interval2D_A.V0);
            On3dPoint corner_bA = surfaceA.PointAt(interval2D_A.U1, interval2D_A.V0);
            On3dPoint corner_cA = surfaceA.PointAt(interval2D_A.U1, interval2D_A.V1);
            On3dPoint corner_dA = surfaceA.PointAt(interval2D_A.U0, interval2D_A.V1);

            // PointAt returning null for any corner, for example a domain reaching outside the
            // surface, aborts before surface B is touched.
            if (corner_aA == null ||
                corner_bA == null ||
                corner_cA == null ||
                corner_dA == null)
            {
                this.AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Not all domain corners could be evaluated");
                return;
            }

            // Surface B is evaluated only after all of A's corners succeed, and either failure
            // leaves the output empty.
            On3dPoint corner_aB = surfaceB.PointAt(interval2D_B.U0, interval2D_B.V0);
            On3dPoint corner_bB = surfaceB.PointAt(interval2D_B.U1, interval2D_B.V0);
            On3dPoint corner_cB = surfaceB.PointAt(interval2D_B.U1, interval2D_B.V1);
            On3dPoint corner_dB = surfaceB.PointAt(interval2D_B.U0, interval2D_B.V1);

            if (corner_aB == null ||
                corner_bB == null ||
                corner_cB == null ||
                corner_dB == null)
            {
                this.AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Not all domain corners could be evaluated");
                return;
            }
            
            EH_TwistedBox output = new EH_TwistedBox();

            // Index layout matches the unit-cube order of the corner-points box: 0 to 1 is the
            // first box parameter along U of each patch, 0 to 3 is the second along V, and 0 to 4
            // is the third, running from surface A to surface B.
            output.Corner(0, corner_aA);
            output.Corner(1, corner_bA);
            output.Corner(2, corner_cA);
            output.Corner(3, corner_dA);
            output.Corner(4, corner_aB);
            output.Corner(5, corner_bB);
            output.Corner(6, corner_cB);
            output.Corner(7, corner_dB);

            // Only one twisted box is set per solve, built from the four corners of each patch.
            iData.SetData(0, output);
        }
        
        public override System.Guid ComponentGuid
        {
            get { return new Guid("{6283FB37-E273-4eb2-8D2A-E347881E3928}"); }
        }

        public override System.Drawing.Bitmap Icon_24x24
        {
            get
            {
                return XformComponents.Properties.Resources.Default_24x24_BlendBox;
            }
        }
    }
}
