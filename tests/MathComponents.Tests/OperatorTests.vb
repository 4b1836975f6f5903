Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS

''' <summary>
''' Scalar operator, statistics, series and random components, with each result compared to 9
''' decimals by Near.
''' </summary>
Public Class ScalarTests

  <Fact> Public Sub AdditionMatchesLongestList()
    Dim c = Make("Addition")
    ' Input 1 has one item, so 10 is reused for all three: 11, 12, 13.
    c.DataComparison = EH_DataComparison.LongestList
    Feed(c, 0, 1.0, 2.0, 3.0)
    Feed(c, 1, 10.0)
    Solve(c)
    Near({11, 12, 13}, Nums(c, 0))
  End Sub

  <Fact> Public Sub Operators()
    ' Each tuple is a name, input 0, input 1 and the expected value. For example, 7 mod 3 gives 1
    ' and log base 3 of 81 gives 4.
    Dim cases = {("Subtraction", 7.0, 2.0, 5.0), ("Multiplication", 7.0, 2.0, 14.0), ("Division", 7.0, 2.0, 3.5),
                 ("Division", -1.0, 0.0, Double.MinValue), ("Maximum", 7.0, 2.0, 7.0), ("Minimum", 7.0, 2.0, 2.0),
                 ("Power", 2.0, 10.0, 1024.0), ("Modulus", 7.0, 3.0, 1.0), ("Log N", 81.0, 3.0, 4.0)}
    For Each t In cases
      Near({t.Item4}, Nums(Run(t.Item1, t.Item2, t.Item3), 0))
    Next
  End Sub

  <Fact> Public Sub ListStatistics()
    Dim l = {4.0, 1.0, 2.0, 8.0}
    Near({15}, Nums(Run("Mass Addition", New Object() {l}), 0))
    Dim m = Run("Mean", New Object() {l})
    ' 15/4 = 3.75; the fourth root of 4*1*2*8 = 64 is 2.828...; 4 over (1/4 + 1 + 1/2 + 1/8) is
    ' 32/15 = 64/30.
    Near({3.75, 2.8284271247461903, 64 / 30}, {Nums(m, 0).Single(), Nums(m, 1).Single(), Nums(m, 2).Single()})
    ' With a zero among the items, output 1 is empty and two warnings are raised.
    Dim z = Run("Mean", New Object() {New Double() {0.0, 2.0}})
    Assert.Empty(Nums(z, 1))
    Assert.Equal(2, DirectCast(z, IEH_ActiveObject).RuntimeWarnings.Count)
    ' Of 4 items, the smallest and largest (1 and 8) are dropped, and 2 and 4 come out ascending.
    Near({2, 4}, Nums(Run("Truncate", l, 0.5), 0))
  End Sub

  <Fact> Public Sub RangeAndSeries()
    ' [2, 10] in 4 steps gives 5 values spaced 2 apart.
    Near({2, 4, 6, 8, 10}, Nums(Run("Range", New EH_Interval(2, 10), 4), 0))
    Near({3, 2.5, 2, 1.5}, Nums(Run("Series", 3.0, -0.5, 4), 0))
    ' A negative count gives no values and a single warning.
    Dim s = Run("Series", 3.0, 1.0, -1)
    Assert.Empty(Nums(s, 0))
    Assert.Single(DirectCast(s, IEH_ActiveObject).RuntimeWarnings)
  End Sub

  <Fact> Public Sub FibonacciAndFactorial()
    Near({0, 1, 1, 2}, Nums(Run("Fibonacci", 0.0, 1.0, 4), 0))
    Near({120}, Nums(Run("Factorial", 5), 0))
    Near({1}, Nums(Run("Factorial", 0), 0))
    Near({-6}, Nums(Run("Factorial", -3), 0))
    ' 21 is the input the test expects to raise an overflow error with no output.
    Dim f = Run("Factorial", 21)
    Assert.Empty(Nums(f, 0))
    Assert.Contains("overflow", DirectCast(f, IEH_ActiveObject).RuntimeErrors.Single())
  End Sub

  <Fact> Public Sub RandomRepeatsPerSeed()
    ' The inputs are domain, count, seed, and a whole-number flag. The same seed repeats its
    ' values, seed 8 differs, and True rounds every value.
    Dim a = Nums(Run("Random", New EH_Interval(2, 6), 5, 7, False), 0)
    Assert.Equal(5, a.Length)
    Assert.All(a, Sub(v) Assert.InRange(v, 2, 6))
    Assert.Equal(a, Nums(Run("Random", New EH_Interval(2, 6), 5, 7, False), 0))
    Assert.NotEqual(a, Nums(Run("Random", New EH_Interval(2, 6), 5, 8, False), 0))
    Assert.All(Nums(Run("Random", New EH_Interval(2, 6), 5, 7, True), 0), Sub(v) Assert.Equal(Math.Round(v), v))
  End Sub

  <Fact> Public Sub Trigonometry()
    Dim cases = {("Sine", Math.PI / 6, 0.5), ("Cosine", Math.PI / 3, 0.5), ("Tangent", Math.PI / 4, 1.0),
                 ("ArcSine", 0.5, Math.PI / 6), ("ArcCosine", 0.5, Math.PI / 3), ("ArcTangent", 1.0, Math.PI / 4)}
    For Each t In cases
      Near({t.Item3}, Nums(Run(t.Item1, t.Item2), 0))
    Next
    ' 2 lies outside the ArcSine domain [-1, 1], so no value is output.
    Assert.Empty(Nums(Run("ArcSine", 2.0), 0))
  End Sub

  <Fact> Public Sub LogarithmsPowersAndConstants()
    ' Constant components multiply their input, so Golden Ratio with 2 gives 2*(1+√5)/2 = 1+√5.
    Dim cases = {("Logarithm", 1000.0, 3.0), ("{8B62751F-6FB4-4d03-A238-11AD6DB7483E}", Math.E * Math.E, 2.0),
                 ("Power of E", 2.0, Math.E * Math.E), ("Power of 2", 10.0, 1024.0), ("Power of 10", -2.0, 0.01),
                 ("Pi", 2.0, 2 * Math.PI), ("Golden Ratio", 2.0, 1 + Math.Sqrt(5)),
                 ("{B6CAC37C-21B9-46c6-BD0D-17FF67796578}", 2.0, 2 * Math.E)}
    For Each t In cases
      Near({t.Item3}, Nums(Run(t.Item1, t.Item2), 0))
    Next
    Assert.Empty(Nums(Run("Logarithm", -1.0), 0))
  End Sub

  <Fact> Public Sub JitterShufflesWithIndexMap()
    Dim l = {10.0, 11.0, 12.0, 13.0, 14.0, 15.0}
    ' Amount 0 keeps the order. With amount 1, output 1 is a permutation of 0 to 5 that maps
    ' output 0 back to the list, and seed 3 repeats it.
    Dim still = Run("Jitter", l, 0.0, 3)
    Near(l, Nums(still, 0))
    Dim j = Run("Jitter", l, 1.0, 3)
    Dim idx = Out(j, 1).Cast(Of Integer)().ToArray()
    Assert.Equal(Enumerable.Range(0, 6), idx.OrderBy(Function(i) i))
    Assert.NotEqual(Enumerable.Range(0, 6), idx)
    Near(idx.Select(Function(i) l(i)).ToArray(), Nums(j, 0))
    Assert.Equal(idx, Out(Run("Jitter", l, 1.0, 3), 1).Cast(Of Integer)().ToArray())
  End Sub

End Class
