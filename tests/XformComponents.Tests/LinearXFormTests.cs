using System;
using Grasshopper.Kernel.Types;
using RMA.OpenNURBS;
using Xunit;
using static Harness;

public class LinearXFormTests
{
	const double Q = Math.PI / 2;

	[Fact]
	public void Move()
	{
		Points(Solve("B40F28A2-BA30-4AC2-AFE5-A6ECE7F985FC", Pt(1, 2, 3), new EH_Vector(10, 0, -1)), 11, 2, 2);
	}

	[Fact]
	public void Rotate_AboutPlaneNormal_AndAxis()
	{
		// Rotate: 90 degrees about world Z (the default plane).
		Points(Solve("B661519D-43FD-4E5A-B244-D54D9FAE2BDE", Pt(1, 0, 0), Q), 0, 1, 0);
		// Rotate Axis: 90 degrees about the vertical line through (1,0,0).
		Points(Solve("55959599-0B44-4333-8427-A73564EA7FFB", Pt(2, 0, 0), Q, new EH_Line(Harness.P(1, 0, 0), Harness.P(1, 0, 5))), 1, 1, 0);
		// The obsolete Rotate Axis takes start and end points and refuses a zero-length axis.
		Points(Solve("BEF50D22-E6B3-45FD-B7BE-1C501502186B", Pt(2, 0, 0), Q, Pt(1, 0, 0), Pt(1, 0, 5)), 1, 1, 0);
		Fails(Solve("BEF50D22-E6B3-45FD-B7BE-1C501502186B", Pt(2, 0, 0), Q, Pt(1, 0, 0), Pt(1, 0, 0)), "Cannot rotate around zero-length axis");
	}

	[Fact]
	public void Scale_UniformAndNonUniform()
	{
		Points(Solve("4F0DFAC8-6C61-40EF-AD41-AAD84533F382", Pt(2, 1, 0), Pt(1, 0, 0), 2.0), 3, 2, 0);
		Fails(Solve("4F0DFAC8-6C61-40EF-AD41-AAD84533F382", Pt(2, 1, 0), Pt(1, 0, 0), 0.0), "Cannot scale with factor zero");
		// Scale NU about the plane through (0,0,1) parallel to world XY.
		Points(Solve("7753FB03-C1F1-4DBE-8557-F01E23AA3B20", Pt(1, 1, 2), Plane(0, 0, 1), 2.0, 3.0, 4.0), 2, 3, 5);
	}

	[Fact]
	public void Mirror_Project_CameraObscura()
	{
		// Mirror in the plane x = 1.
		Points(Solve("A70BDAC1-1ED2-40D3-B687-3437BC150AF0", Pt(3, 2, 1), new EH_Plane(Harness.P(1, 0, 0), new On3dVector(1, 0, 0))), -1, 2, 1);
		// Project onto the plane z = 5.
		Points(Solve("24E913C9-7530-436D-B81D-BC3AA27296A4", Pt(1, 2, 3), Plane(0, 0, 5)), 1, 2, 5);
		// Point mirror through (1,0,0) with factor 2.
		Points(Solve("7EE33EDE-4CE1-482C-AB1A-EB7F9151FBC5", Pt(2, 0, 0), Pt(1, 0, 0), 2.0), -1, 0, 0);
	}

	[Fact]
	public void Orient_PlaneToPlane_AndDirection()
	{
		// World XY to the plane at (10,0,0) whose x axis is world Y: (1,2,3) -> (10,0,0) + 1*Y - 2*X + 3*Z.
		EH_Plane target = new EH_Plane(Harness.P(10, 0, 0), new On3dVector(0, 1, 0), new On3dVector(-1, 0, 0));
		Points(Solve("A35811BC-1034-4491-ACB8-608A8CFA27B1", Pt(1, 2, 3), null, target), 8, 1, 3);
		// Orient Direction: scale by |dB|/|dA| = 1.5 about pA, turn Z onto X, move pA to (5,0,0).
		string orientDir = "4041BE93-6746-4CDB-AA95-929BFF544FB0";
		Points(Solve(orientDir, new[] { Pt(0, 0, 2), Pt(1, 0, 0) }, Pt(0, 0, 0), new EH_Vector(0, 0, 2), Pt(5, 0, 0), new EH_Vector(3, 0, 0)), 8, 0, 0, 5, 0, -1.5);
		Fails(Solve(orientDir, Pt(1, 0, 0), Pt(0, 0, 0), new EH_Vector(0, 0, 0)), "Direction vector is zero-length. No orientation possible.");
	}

	[Fact]
	public void Shear_ByAngleAndByVector()
	{
		// Shear Angle: Z tilted 45 degrees about Y, so (0,0,2) goes to (sqrt 2, 0, sqrt 2).
		Points(Solve("77BFB6A1-0305-4645-B309-CD6DBF1205D7", Pt(0, 0, 2), null, 0.0, Math.PI / 4), Math.Sqrt(2), 0, Math.Sqrt(2));
		// Shear: grip (0,0,1) to target (1,0,1) maps Z to (1,0,1); points in the base plane stay.
		string shear = "3AE3A462-38FB-4D49-9F86-7558DFED7C3E";
		Points(Solve(shear, new[] { Pt(0, 0, 2), Pt(1, 1, 0) }, null, Pt(0, 0, 1), Pt(1, 0, 1)), 2, 0, 2, 1, 1, 0);
		Fails(Solve(shear, Pt(0, 0, 2), null, Pt(0, 0, 0), Pt(1, 0, 1)), "Shear vector is zero-length. Transform is infinite.");
	}

	static EH_Plane Plane(double x, double y, double z) { return new EH_Plane(Harness.P(x, y, z), new On3dVector(0, 0, 1)); }
}
