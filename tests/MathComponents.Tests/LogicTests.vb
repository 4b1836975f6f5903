Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS

''' <summary>
''' Interval, colour, boolean and list components, each driven through the Harness module.
''' </summary>
Public Class IntervalColourLogicTests

  <Fact> Public Sub MakeDecomposeDivideIntervals()
    ' Out unwraps the goo, so the single item is the OnInterval built from 2 and 5.
    Dim i As OnInterval = Out(Run("{D1A28E95-CF96-4936-BF34-8BF142D731BF}", 2.0, 5.0), 0).Single()
    Assert.Equal({2.0, 5.0}, {i.m_t(0), i.m_t(1)})
    Dim d = Run("Interval Components", New EH_Interval(2, 5))
    Near({2, 5}, {Nums(d, 0).Single(), Nums(d, 1).Single()})
    ' [0, 6] in 3 parts gives width 2 each: [0,2], [2,4], [4,6].
    Dim segs = Out(Run("Divide Interval", New EH_Interval(0, 6), 3), 0).Cast(Of OnInterval)()
    Near({0, 2, 2, 4, 4, 6}, segs.SelectMany(Function(s) {s.m_t(0), s.m_t(1)}).ToArray())
    ' An interval with equal ends gives zero-length segments, with a time limit.
    Dim flat As IEH_Component = Nothing
    ' Run goes on a task, so a solve that never ends fails with "no end" after one minute instead
    ' of hanging the test run.
    Assert.True(Threading.Tasks.Task.Run(Sub() flat = Run("Divide Interval", New EH_Interval(2, 2), 3)).Wait(TimeSpan.FromMinutes(1)), "no end")
    Near({2, 2, 2, 2, 2, 2}, Out(flat, 0).Cast(Of OnInterval)().SelectMany(Function(s) {s.m_t(0), s.m_t(1)}).ToArray())
    ' 2D: from two intervals and from four numbers, split back, divided into 2 x 1 cells.
    Dim a As EH_Interval2D = Goos(Run("{8555A743-36C1-42b8-ABCC-06D9CB94519F}", New EH_Interval(0, 4), New EH_Interval(1, 3)), 0).Single()
    Near({0, 4, 1, 3}, {a.U0, a.U1, a.V0, a.V1})
    ' The four numbers are taken as U0, U1, V0, V1 in that order.
    Dim b As EH_Interval2D = Goos(Run("{9083B87F-A98C-4e41-9591-077AE4220B19}", 0.0, 4.0, 1.0, 3.0), 0).Single()
    Near({0, 4, 1, 3}, {b.U0, b.U1, b.V0, b.V1})
    Dim uv = Run("{F0ADFC96-B175-46a6-80C7-2B0EE17395C4}", a)
    Near({0, 4, 1, 3}, {Goos(uv, 0).Single().Value.m_t(0), Goos(uv, 0).Single().Value.m_t(1), Goos(uv, 1).Single().Value.m_t(0), Goos(uv, 1).Single().Value.m_t(1)})
    Dim n = Run("{47C30F9D-B685-4d4d-9B20-5B60E48D5AF8}", a)
    Near({0, 4, 1, 3}, Enumerable.Range(0, 4).Select(Function(k) Nums(n, k).Single()).ToArray())
    ' U [0,4] splits into [0,2] and [2,4], while V [1,3] stays whole because its count is 1.
    Dim cells = Goos(Run("Divide Interval²", a, 2, 1), 0).Cast(Of EH_Interval2D)()
    Near({0, 2, 1, 3, 2, 4, 1, 3}, cells.SelectMany(Function(s) {s.U0, s.U1, s.V0, s.V1}).ToArray())
    ' A direction with equal ends gives zero-width cells, with a time limit.
    Dim thin As IEH_Component = Nothing
    ' V is [1,1], so each cell has V0 = V1 = 1 while U still splits at 2.
    Assert.True(Threading.Tasks.Task.Run(Sub() thin = Run("Divide Interval²", New EH_Interval2D(New OnInterval(0, 4), New OnInterval(1, 1)), 2, 1)).Wait(TimeSpan.FromMinutes(1)), "no end")
    Near({0, 2, 1, 1, 2, 4, 1, 1}, Goos(thin, 0).Cast(Of EH_Interval2D)().SelectMany(Function(s) {s.U0, s.U1, s.V0, s.V1}).ToArray())
  End Sub

  ''' <summary>
  ''' Returns the single colour of output 0 as alpha, red, green, blue.
  ''' </summary>
  Private Shared Function Argb(ByVal c As IEH_Component) As Integer()
    Dim col As Color = Out(c, 0).Single()
    Return {col.A, col.R, col.G, col.B}
  End Function

  <Fact> Public Sub Colours()
    ' Green -5 comes out as 0, and 300 - 45 is 255.
    Assert.Equal({255, 300 - 45, 0, 128}, Argb(Run("ARGB", 255, 255, -5, 128)))
    ' Fractions map to 0 to 255, and 0.5 gives 128.
    Assert.Equal({255, 128, 0, 255}, Argb(Run("ARGB Fractional", 1.0, 0.5, 0.0, 1.0)))
    ' Alpha 0.5 gives 128, and hue 1/3 at full saturation and value is pure green.
    Assert.Equal({128, 0, 255, 0}, Argb(Run("AHSV", 0.5, 1 / 3, 1.0, 1.0)))
    Dim c As Color = Color.FromArgb(255, 51, 102, 255)
    Dim s = Run("Split ARGB", c)
    ' Channels divided by 255: 51 gives 0.2, 102 gives 0.4, 255 gives 1.
    Near({1, 0.2, 0.4, 1}, Enumerable.Range(0, 4).Select(Function(k) Nums(s, k).Single()).ToArray())
    ' Split AHSV undoes AHSV: saturation and value are those of HSV.
    Dim h = Run("Split AHSV", Out(Run("AHSV", 1.0, 0.25, 0.5, 0.8), 0).Single())
    Near({1, 0.25, 0.5, 0.8}, Enumerable.Range(0, 4).Select(Function(k) Nums(h, k).Single()).ToArray())
    Dim x = Color.FromArgb(100, 200, 50, 0), y = Color.FromArgb(100, 100, 100, 255)
    ' Per channel with a cap of 255. Alpha 100+100 = 200, red 200+100 gives 255, green 50+100 =
    ' 150, blue 0+255 = 255.
    Assert.Equal({200, 255, 150, 255}, Argb(Run("Add Colours", x, y)))
    ' Per channel x minus y with a floor of 0. Alpha 0 and red 100, while green -50 and blue -255
    ' both give 0.
    Assert.Equal({0, 100, 0, 0}, Argb(Run("Subtract Colours", x, y)))
    ' Product divided by 255, rounded. Alpha 100*100/255 ≈ 39.2 gives 39, red 78.4 gives 78, green
    ' 19.6 gives 20.
    Assert.Equal({39, 78, 20, 0}, Argb(Run("Multiply Colours", x, y)))
    ' x + 0.25*(y - x) per channel. Red 175; green 62.5 gives 62; blue 63.75 gives 64; alpha is
    ' unchanged at 100.
    Assert.Equal({100, 175, 62, 64}, Argb(Run("Blend Colours", x, y, 0.25)))
  End Sub

  <Fact> Public Sub ShaderClampsTransparencyAndShine()
    ' Transparency 2.0 comes out clamped to 1, and shine 50 comes out as 127.5.
    Dim m = Goos(Run("Create Shader", Color.Red, Color.White, Color.Black, 2.0, 50), 0).Single()
    Assert.Equal({255, 0, 0}, {m.m_diffuse.Red, m.m_diffuse.Green, m.m_diffuse.Blue})
    Near({1, 127.5}, {m.m_transparency, m.m_shine})
  End Sub

  <Fact> Public Sub BooleanGates()
    ' Inputs 0 and 1 pair up as (F,F), (F,T), (T,F), (T,T), so each array is that gate's truth
    ' table in this order.
    Dim gates = {("Gate And", {False, False, False, True}), ("Gate Or", {False, True, True, True}),
                 ("Gate Xor", {False, True, True, False}), ("Gate Nor", {True, False, False, False}),
                 ("Gate Xnor", {True, False, False, True}), ("Gate Nand", {True, True, True, False})}
    For Each g In gates
      Dim c = Make(g.Item1)
      Feed(c, 0, False, False, True, True)
      Feed(c, 1, False, True, False, True)
      Solve(c)
      Assert.Equal(g.Item2, Out(c, 0).Cast(Of Boolean)().ToArray())
    Next
    Assert.Equal({True}, Out(Run("Gate Not", False), 0).Cast(Of Boolean)().ToArray())
    Dim v = Make("Gate Majority")
    Feed(v, 0, True, True, False, False)
    Feed(v, 1, False, True, True, False)
    Feed(v, 2, True, False, False, True)
    Solve(v)
    ' Each of the four columns is true when at least two of its three inputs are: (T,F,T),
    ' (T,T,F), (F,T,F), (F,F,T).
    Assert.Equal({True, True, False, False}, Out(v, 0).Cast(Of Boolean)().ToArray())
    Assert.Equal({False}, Out(Run("Gate And Ternary", True, True, False), 0).Cast(Of Boolean)().ToArray())
    Assert.Equal({True}, Out(Run("Gate Or Ternary", False, False, True), 0).Cast(Of Boolean)().ToArray())
  End Sub

  <Fact> Public Sub Lists()
    Dim l = {"a", "b", "c"}
    Assert.Equal({"c"}, Out(Run("List Item", l, 2, False), 0).Select(Function(o) o.ToString()))
    ' With wrapping, index -2 on 3 items lands on index 1, "b".
    Assert.Equal({"b"}, Out(Run("List Item", l, -2, True), 0).Select(Function(o) o.ToString()))
    Dim hi = Run("List Item", l, 3, False)
    Assert.Empty(Out(hi, 0))
    Assert.Contains("too high", DirectCast(hi, IEH_ActiveObject).RuntimeErrors.Single())
    Assert.Contains("too low", DirectCast(Run("List Item", l, -1, False), IEH_ActiveObject).RuntimeErrors.Single())
    ' The String array is wrapped so that it fills input 0 as one list. Passed alone, it would be
    ' taken as the ParamArray and spread over the inputs.
    Assert.Equal({3}, Out(Run("List Length", New Object() {l}), 0).Cast(Of Integer)())
    ' True repeats the whole list, while False repeats each item in place.
    Assert.Equal({"a", "b", "a", "b"}, Out(Run("Duplicate Data", {"a", "b"}, 2, True), 0).Select(Function(o) o.ToString()))
    Assert.Equal({"a", "a", "b", "b"}, Out(Run("Duplicate Data", {"a", "b"}, 2, False), 0).Select(Function(o) o.ToString()))
    ' The pattern True, False repeats over five items: a, c, e go to output 0 and b, d go to
    ' output 1.
    Dim d = Run("Dispatch", {"a", "b", "c", "d", "e"}, {True, False})
    Assert.Equal({"a", "c", "e"}, Out(d, 0).Select(Function(o) o.ToString()))
    Assert.Equal({"b", "d"}, Out(d, 1).Select(Function(o) o.ToString()))
  End Sub

  <Fact> Public Sub Merges()
    For Each n In {2, 3, 4, 5, 6, 8, 10}
      ' The format pads to two digits: "Merge 02" up to "Merge 10".
      Dim c = Make(String.Format("Merge {0:00}", n))
      Assert.Equal(n, c.InputParams.Count)
      For k As Integer = 0 To n - 1
        Feed(c, k, CDbl(k), CDbl(k) + 0.5)
      Next
      Solve(c)
      ' The output joins the inputs in order: 0, 0.5, 1, 1.5 and so on.
      Near(Enumerable.Range(0, n).SelectMany(Function(k) {CDbl(k), k + 0.5}).ToArray(), Nums(c, 0))
    Next
  End Sub

End Class
