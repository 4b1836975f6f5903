using System;
using System.Collections;
using System.Linq;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Grasshopper.Plugin;
using RMA.OpenNURBS;
using Xunit;

// The component server and the forms it shows are shared and single-threaded.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

// Creates components as the ribbon does (through the component server), feeds their inputs
// persistent data, solves them in a definition and reads their outputs.
static class Harness
{
	public static IEH_Component Make(EH_Definition def, string guid, params object[] inputs)
	{
		IEH_Component c = (IEH_Component)EH_InstanceServer.ComponentServer.EmitObject(new Guid(guid));
		Assert.NotNull(c);
		def.AddObject(c, false, false);
		for (int i = 0; i < inputs.Length; i++)
			if (inputs[i] != null) Set(c.InputParams[i], inputs[i]);
		return c;
	}

	/// <summary>Solves one component on its own; inputs left null keep their defaults.</summary>
	public static IEH_Component Solve(string guid, params object[] inputs)
	{
		EH_Definition def = EH_Definition.EmitNewDefinition();
		IEH_Component c = Make(def, guid, inputs);
		def.NewSolution(true, EH_SolutionCause.ForceUpdate);
		return c;
	}

	/// <summary>Replaces the persistent data of an input with the value (or the values of an array).</summary>
	public static void Set(IEH_Param p, object value)
	{
		Type t = p.GetType();
		t.GetMethod("ClearPersistentData").Invoke(p, null);
		object[] values = value is Array ? ((Array)value).Cast<object>().ToArray() : new[] { value };
		foreach (object v in values)
			Assert.True((bool)t.GetMethod("AddPersistentData", new[] { typeof(object) }).Invoke(p, new[] { v }));
	}

	public static On3dPoint P(double x, double y, double z) { return new On3dPoint(x, y, z); }

	public static EH_Point Pt(double x, double y, double z) { return new EH_Point(x, y, z); }

	public static IList Out(IEH_Component c, int index = 0) { return c.OutputParams[index].VolatileData; }

	/// <summary>Output 0 holds exactly the given points, in order.</summary>
	public static void Points(IEH_Component c, params double[] xyz)
	{
		IList data = Out(c);
		Assert.Equal(xyz.Length / 3, data.Count);
		for (int i = 0; i < data.Count; i++)
		{
			On3dPoint p = ((EH_Point)data[i]).Point;
			Assert.Equal(xyz[3 * i], p.x, 9);
			Assert.Equal(xyz[3 * i + 1], p.y, 9);
			Assert.Equal(xyz[3 * i + 2], p.z, 9);
		}
	}

	/// <summary>The component gave no output and reported the given error or warning.</summary>
	public static void Fails(IEH_Component c, string message)
	{
		Assert.Empty(Out(c));
		Assert.Contains(message, c.RuntimeErrors.Concat(c.RuntimeWarnings));
	}
}
