/*
 * Builds a twisted box standing on a rectangular patch of a surface. The four corners of the 2D
 * domain are evaluated on the surface to form the bottom face. The surface normals at those same
 * corners, scaled by the height, lift them to form the top face. If any corner point or normal
 * cannot be evaluated, the solve stops with a warning and produces no box.
 */
using System;

using Grasshopper.Kernel;
using Grasshopper;
using Grasshopper.Kernel.Specialized;
using Grasshopper.Kernel.Types;

using RMA.OpenNURBS;

namespace SquishyXMorphs
{
    public class Component_CreateSurfaceBox : EH_Component
    {
        public Component_CreateSurfaceBox() : base("Surface Box", "SBox", "Create a twisted box on a surface patch.", "XForm", "Morph") { }

        protected override void RegisterInputParams(EH_InputParamManager pManager)
        {
            pManager.Register_SurfaceParam("Surface", "S", "Base surface", false);
            pManager.Register_2DIntervalParam("Domain", "D", "Surface domain", false);
            pManager.Register_DoubleParam("Height", "H", "Height of surface box", 1.0, false);
        }
        protected override void RegisterOutputParams(EH_OutputParamManager pManager)
        {
            Parameter_TwistedBox tBox = new Parameter_TwistedBox();
            pManager.RegisterParam(tBox, "Twisted Box", "B", "Resulting surface box");
        }

        protected override void SolveInstance(EH_IndexList iData)
        {
            EH_Surface surface = null;
            EH_Interval2D domain = null;
            EH_Number height = null;

            if (!iData.GetData(0, out surface)) { return; }
            if (!iData.GetData(1, out domain)) { return; }
            if (!iData.GetData(2, out height)) { return; }

            if (!surface.IsValid) { return; }
            if (!domain.IsValid) { return; }
            if (!height.IsValid) { return; }

            // The corners go around the domain in the order (U0,V0), (U1,V0), (U1,V1), (U0,V1).
            // This matches the A, B, C, D order that the corner-based twisted box uses for its
            // bottom face.
            On3dPoint pointA = surface.PointAt(domain.U0, domain.V0);
            On3dPoint pointB = surface.PointAt(domain.U1, domain.V0);
            On3dPoint pointC = surface.PointAt(domain.U1, domain.V1);
            On3dPoint pointD = surface.PointAt(domain.U0, domain.V1);

            if (pointA == null ||
                pointB == null ||
                pointC == null ||
                pointD == null)
            {
                this.AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Not all domain corners could be evaluated");
                return;
            }

            // Normals are taken at the same four parameter pairs as the points, so each top corner
            // sits above its own bottom corner along that local normal.
            On3dVector vectorA = surface.NormalAt(domain.U0, domain.V0);
            On3dVector vectorB = surface.NormalAt(domain.U1, domain.V0);
            On3dVector vectorC = surface.NormalAt(domain.U1, domain.V1);
            On3dVector vectorD = surface.NormalAt(domain.U0, domain.V1);

            if (vectorA == null ||
                vectorB == null ||
                vectorC == null ||
                vectorD == null)
            {
                this.AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Not all domain normals could be evaluated");
                return;
            }

            // The height scales the normal rather than acting as a fixed offset. With a unit
            // normal and a height of 2, the top corner lies 2 units from the surface. A negative
            // height puts the top face on the opposite side.
            vectorA *= height.Value;
            vectorB *= height.Value;
            vectorC *= height.Value;
            vectorD *= height.Value;

            EH_TwistedBox output = new EH_TwistedBox();

            // Indices 0 to 3 form the bottom face on the surface and indices 4 to 7 form the top
            // face, with index n+4 lifted from index n.
            output.Corner(0, pointA);
            output.Corner(1, pointB);
            output.Corner(2, pointC);
            output.Corner(3, pointD);
            output.Corner(4, pointA + vectorA);
            output.Corner(5, pointB + vectorB);
            output.Corner(6, pointC + vectorC);
            output.Corner(7, pointD + vectorD);

            iData.SetData(0, output);
        }

        public override System.Guid ComponentGuid
        {
            get { return new Guid("{4F65C681-9331-4818-9D54-6290CAE686C3}"); }
        }

        public override System.Drawing.Bitmap Icon_24x24
        {
            get
            {
                return XformComponents.Properties.Resources.Default_24x24_SurfaceBox;
            }
        }
    }
}
