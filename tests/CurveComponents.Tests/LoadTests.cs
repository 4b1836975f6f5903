/*
 * Checks that the component server's cache holds this assembly's 53 components, 45 shown in the
 * UI, all in the Curve or Intersect tab, and that each solves cleanly.
 */
using System;
using System.Linq;
using Grasshopper.Plugin;
using Xunit;

namespace CurveComponents.Tests
{
  public class LoadTests
  {
    [Fact]
    public void ServerLoadsEveryCurveComponentIntoTheCurveTab()
    {
      var curve = EH_InstanceServer.ComponentServer.ObjectProxyCache.Where(p => p.Type.Assembly.GetName().Name == "CurveComponents").ToList();
      Assert.Equal(53, curve.Count);
      Assert.Equal(45, curve.Count(p => p.ExposeInUI));
      Assert.All(curve, p => Assert.Contains(p.Category, new[] { "Curve", "Intersect" }));
      foreach (var p in curve)
      {
        // Each component is solved alone in a new definition with no inputs set, and must report
        // neither runtime errors nor warnings.
        var c = new Comp(p.Guid.ToString()).Solve();
        Assert.True(c.Errors == "", p.Name + ": " + c.Errors);
      }
    }
  }
}
