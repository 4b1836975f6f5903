using System.Linq;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using RMA.OpenNURBS;
using Xunit;
using static Harness;

public class MorphTests
{
	const string TwistedBox = "124DE0F5-65F8-4AE0-8F61-8FB066E2BA02", BoxMorph = "D8940FF0-DD4A-4E74-9361-54DF537B50DB";
	// Inputs A..H of Create Twisted Box.
	static readonly object[] Corners = { Pt(0, 0, 0), Pt(4, 0, 0), Pt(4, 2, 0), Pt(0, 2, 0), Pt(0, 0, 1), Pt(4, 0, 2), Pt(5, 3, 3), Pt(0, 2, 1) };
	static readonly EH_Point[] UnitCorners = { Pt(0, 0, 0), Pt(1, 0, 0), Pt(1, 1, 0), Pt(0, 1, 0), Pt(0, 0, 1), Pt(1, 0, 1), Pt(1, 1, 1), Pt(0, 1, 1) };

	static EH_Box Box(double x0, double y0, double z0, double x1, double y1, double z1) { return new EH_Box(new OnBoundingBox(P(x0, y0, z0), P(x1, y1, z1))); }

	static EH_Surface PlaneSurface(double z, double sizeX, double sizeY)
	{
		OnPlaneSurface s = new OnPlaneSurface(new OnPlane(P(0, 0, z), new On3dVector(0, 0, 1)));
		s.SetExtents(0, new OnInterval(0, sizeX));
		s.SetExtents(1, new OnInterval(0, sizeY));
		return new EH_Surface(s);
	}

	/// <summary>Box Morph of the points from the reference box into the twisted box made by the
	/// given component (its inputs as in Make), solved together in one definition.</summary>
	static IEH_Component MorphInto(EH_Box reference, EH_Point[] points, string boxMaker, params object[] inputs)
	{
		EH_Definition def = EH_Definition.EmitNewDefinition();
		IEH_Component maker = Make(def, boxMaker, inputs);
		IEH_Component morph = Make(def, BoxMorph, points, reference);
		morph.InputParams[2].AddSource(maker.OutputParams[0]);
		def.NewSolution(true, EH_SolutionCause.ForceUpdate);
		return morph;
	}

	[Fact]
	public void CreateTwistedBox_TakesCornersAToH()
	{
		// The unit cube's corners land on A..H in input order, its centre on the corners' mean.
		Points(MorphInto(Box(0, 0, 0, 1, 1, 1), UnitCorners.Concat(new[] { Pt(0.5, 0.5, 0.5) }).ToArray(), TwistedBox, Corners),
			0, 0, 0, 4, 0, 0, 4, 2, 0, 0, 2, 0, 0, 0, 1, 4, 0, 2, 5, 3, 3, 0, 2, 1, 2.125, 1.125, 0.875);
	}

	[Fact]
	public void TwistedBox_BecomesABrepInABrepParameter()
	{
		EH_Definition def = EH_Definition.EmitNewDefinition();
		IEH_Component box = Make(def, TwistedBox, Corners);
		Grasshopper.Kernel.Parameters.Param_BRep brep = new Grasshopper.Kernel.Parameters.Param_BRep();
		def.AddObject(brep, false, false);
		brep.AddSource(box.OutputParams[0]);
		def.NewSolution(true, EH_SolutionCause.ForceUpdate);
		EH_Brep b = Assert.IsType<EH_Brep>(Assert.Single(brep.VolatileData));
		Assert.Equal(6, b.BRep.m_F.Count());
		Assert.Equal(5.0, b.Boundingbox.m_max.x);
	}

	[Fact]
	public void BoxMorph_FromReferenceBoxIntoTwistedBox()
	{
		// (2,4,1) sits at (0.5, 1, 0.5) in the reference box: halfway between the midpoints of C-D and G-H.
		Points(MorphInto(Box(1, 0, 0, 3, 4, 2), new[] { Pt(2, 4, 1) }, TwistedBox, Corners),
			2.25, 2.25, 1);
		// A plain box given as target becomes a twisted box with the same corners.
		Points(Solve(BoxMorph, Pt(0.5, 0.5, 1), Box(0, 0, 0, 1, 1, 1), Box(0, 0, 0, 2, 4, 6)), 1, 2, 6);
		Fails(Solve(BoxMorph, Pt(0.5, 0.5, 0), Box(0, 0, 0, 1, 1, 0), Box(0, 0, 0, 2, 4, 6)), "Cannot morph from a degenerate box");
	}

	[Fact]
	public void BoxMorph_OfAPlane_MapsOriginAndAxisTips()
	{
		// Stretched by (2,4,6): the origin goes to (1,2,3), the x-axis (1,1,0) to (1,2,0) unitized.
		IEH_Component c = Solve(BoxMorph, new EH_Plane(P(0.5, 0.5, 0.5), new On3dVector(1, 1, 0), new On3dVector(-1, 1, 0)), Box(0, 0, 0, 1, 1, 1), Box(0, 0, 0, 2, 4, 6));
		EH_Plane p = Assert.IsType<EH_Plane>(Assert.Single(Out(c)));
		double r = 1 / System.Math.Sqrt(5);
		double[] expected = { 1, 2, 3, r, 2 * r, 0, 0, 0, 1 }, actual = { p.origin.x, p.origin.y, p.origin.z, p.xaxis.x, p.xaxis.y, p.xaxis.z, p.zaxis.x, p.zaxis.y, p.zaxis.z };
		for (int i = 0; i < expected.Length; i++) Assert.Equal(expected[i], actual[i], 9);
	}

	[Fact]
	public void SurfaceBox_AndBlendBox_OnPlaneSurfaces()
	{
		// Surface Box: the patch u 0..0.5, v 0..1 of a 4 x 2 plane surface, raised 3 along the normal.
		Points(MorphInto(Box(0, 0, 0, 1, 1, 1), UnitCorners, "4F65C681-9331-4818-9D54-6290CAE686C3", PlaneSurface(0, 4, 2), new EH_Interval2D(0, 0.5, 0, 1), 3.0),
			0, 0, 0, 2, 0, 0, 2, 2, 0, 0, 2, 0, 0, 0, 3, 2, 0, 3, 2, 2, 3, 0, 2, 3);
		// Blend Box: the whole surface at z=0 below the quarter u 0..0.5, v 0..0.5 of the one at z=5.
		Points(MorphInto(Box(0, 0, 0, 1, 1, 1), UnitCorners, "6283FB37-E273-4EB2-8D2A-E347881E3928", PlaneSurface(0, 4, 2), new EH_Interval2D(0, 1, 0, 1), PlaneSurface(5, 4, 2), new EH_Interval2D(0, 0.5, 0, 0.5)),
			0, 0, 0, 4, 0, 0, 4, 2, 0, 0, 2, 0, 0, 0, 5, 2, 0, 5, 2, 1, 5, 0, 1, 5);
		// A domain reaching past the surface's 0..1 leaves corners unevaluated.
		EH_Interval2D unit = new EH_Interval2D(0, 1, 0, 1), outside = new EH_Interval2D(0, 2, 0, 1);
		Fails(Solve("4F65C681-9331-4818-9D54-6290CAE686C3", PlaneSurface(0, 4, 2), outside, 3.0), "Not all domain corners could be evaluated");
		Fails(Solve("6283FB37-E273-4EB2-8D2A-E347881E3928", PlaneSurface(0, 4, 2), outside, PlaneSurface(5, 4, 2), unit), "Not all domain corners could be evaluated");
		Fails(Solve("6283FB37-E273-4EB2-8D2A-E347881E3928", PlaneSurface(0, 4, 2), unit, PlaneSurface(5, 4, 2), outside), "Not all domain corners could be evaluated");
	}

	[Fact]
	public void SurfaceMorph_MapsBoxSpaceOntoSurface()
	{
		string srfMorph = "5889B68F-FD88-4032-860F-869FB69654DD";
		EH_Box unit = Box(0, 0, 0, 1, 1, 1);
		EH_Interval one = new EH_Interval(0, 1), zero = new EH_Interval(1, 1);
		// Box centre: surface point at (0.5, 0.5) = (2,1,0), lifted W = 1 along the normal.
		Points(Solve(srfMorph, Pt(0.5, 0.5, 0.5), unit, PlaneSurface(0, 4, 2), one, one, new EH_Interval(0, 2)), 2, 1, 1);
		Fails(Solve(srfMorph, Pt(0.5, 0.5, 0.5), unit, PlaneSurface(0, 4, 2), zero, one, one), "Surface space U extents cannot be zero");
		Fails(Solve(srfMorph, Pt(0.5, 0.5, 0.5), unit, PlaneSurface(0, 4, 2), one, zero, one), "Surface space V extents cannot be zero");
		Fails(Solve(srfMorph, Pt(0.5, 0.5, 0.5), unit, PlaneSurface(0, 4, 2), one, one, zero), "Surface space W extents cannot be zero");
		Fails(Solve(srfMorph, Pt(0.5, 0.5, 0.5), Box(0, 0, 0, 1, 1, 0), PlaneSurface(0, 4, 2), one, one, one), "Reference space volume cannot be zero");
	}

	[Fact]
	public void MirrorCurve_WithAndWithoutTangent()
	{
		// (12,3,0) lies past the end of the line (0,0,0)-(10,0,0): the tangent mirrors it in the
		// extended line, without the tangent it is mirrored through the end point.
		EH_Curve line = new EH_Curve(new OnLineCurve(P(0, 0, 0), P(10, 0, 0)));
		Points(Solve("9C9F8219-AE88-4D29-BA1B-3433ED713639", Pt(12, 3, 0), line), 12, -3, 0);
		Points(Solve("9C9F8219-AE88-4D29-BA1B-3433ED713639", Pt(12, 3, 0), line, new EH_Boolean(false)), 8, -3, 0);
		// The obsolete Mirror Curve also gives the distance between the point and its mirror image.
		IEH_Component old = Solve("F8452DC8-AEA6-4654-A72F-C0FD62626D36", Pt(12, 3, 0), line, new EH_Boolean(false));
		Points(old, 8, -3, 0);
		Assert.Equal(2 * System.Math.Sqrt(13), ((EH_Number)Out(old, 1)[0]).Value, 9);
	}

	[Fact]
	public void MirrorSurface_WithAndWithoutFrame()
	{
		// (6,1,2) lies past the edge x=4 of the surface: the frame mirrors it in the tangent plane,
		// without the frame it is mirrored through the closest point (4,1,0).
		string mirror = "6CE1AA3C-626B-4DB7-8B5B-BF74C78F8C5E";
		Points(Solve(mirror, Pt(6, 1, 2), PlaneSurface(0, 4, 2)), 6, 1, -2);
		Points(Solve(mirror, Pt(6, 1, 2), PlaneSurface(0, 4, 2), new EH_Boolean(false)), 2, 1, -2);
		// The obsolete Mirror Surface also gives the distance between the point and its mirror image.
		IEH_Component old = Solve("3431F5C6-7578-4D26-A2B6-DFC064A9C65E", Pt(6, 1, 2), PlaneSurface(0, 4, 2), new EH_Boolean(false));
		Points(old, 2, 1, -2);
		Assert.Equal(System.Math.Sqrt(32), ((EH_Number)Out(old, 1)[0]).Value, 9);
	}

	[Fact]
	public void TwistedBoxParameter_SavesAndLoadsItsBoxes()
	{
		// A definition holding a twisted box parameter (set from a plain box) goes through an archive.
		EH_Definition saved = EH_Definition.EmitNewDefinition(), loaded = EH_Definition.EmitNewDefinition();
		IEH_Param param = (IEH_Param)Grasshopper.Plugin.EH_InstanceServer.ComponentServer.EmitObject(new System.Guid("6DB039C4-CAD1-4549-BD45-E31CB0F71692"));
		Set(param, Box(1, 2, 3, 4, 6, 8));
		saved.AddObject(param, false, false);
		GH_IO.Serialization.GH_Archive archive = new GH_IO.Serialization.GH_Archive(), read = new GH_IO.Serialization.GH_Archive();
		Assert.True(archive.AppendObject(saved, "Definition"));
		Assert.True(read.Deserialize_Xml(archive.Serialize_Xml()));
		Assert.True(read.ExtractObject(loaded, "Definition"));
		loaded.NewSolution(true, EH_SolutionCause.ForceUpdate);
		OnBoundingBox bbox = ((IEH_GeometricGoo)Assert.Single(((IEH_Param)Assert.Single(loaded.Objects)).VolatileData)).Boundingbox;
		Assert.Equal(new[] { 1.0, 2, 3, 4, 6, 8 }, new[] { bbox.m_min.x, bbox.m_min.y, bbox.m_min.z, bbox.m_max.x, bbox.m_max.y, bbox.m_max.z });
	}
}
