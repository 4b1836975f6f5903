Imports RMA.OpenNURBS

Public Class VectorTests
  <Fact>
  Public Sub VectorsFromNumbersAndPoints()
    Dim v = Solve("56B92EAB-D121-43f7-94D3-6CD8F0DDEAD8", 3.0, 4.0, 12.0)
    ' √(9+16+144) = 13.
    Near(Out(v, 0)(0), 3, 4, 12) : Near(13, Out(v, 1)(0).Value)
    Dim d = Solve("A50FCD4A-CF42-4c3f-8616-022761E6CC93", Vec(3, 4, 12))
    Near(3, Out(d, 0)(0).Value) : Near(4, Out(d, 1)(0).Value) : Near(12, Out(d, 2)(0).Value)
    Dim p = Solve("934EDE4A-924A-4973-BB05-0DC4B36FAE75", Pt(1, 1, 0), Pt(4, 5, 0))
    ' (4,5,0) − (1,1,0) = (3,4,0), length 5; the third input True unitises it to (0.6,0.8,0).
    Near(Out(p, 0)(0), 3, 4, 0) : Near(5, Out(p, 1)(0).Value)
    Dim u = Solve("934EDE4A-924A-4973-BB05-0DC4B36FAE75", Pt(1, 1, 0), Pt(4, 5, 0), True)
    Near(Out(u, 0)(0), 0.6, 0.8, 0) : Near(1, Out(u, 1)(0).Value)
    ' These three components scale the unit X, Y and Z vectors by the given factor.
    Near(Out(Solve("79F9FBB3-8F1D-4d9a-88A9-F7961B1012CD", -2.0), 0)(0), -2, 0, 0)
    Near(Out(Solve("D3D195EA-2D59-4ffa-90B1-8B7FF3369F69", -2.0), 0)(0), 0, -2, 0)
    Near(Out(Solve("9103C240-A6A9-4223-9B42-DBD19BF38E2B", -2.0), 0)(0), 0, 0, -2)
  End Sub

  <Fact>
  Public Sub VectorLengthAndDirection()
    ' (3,4,0) has length 5, so setting length 2 scales it by 0.4.
    Near(Out(Solve("6EC39468-DAE7-4ffa-A766-F2AB22A2C62E", Vec(3, 4, 0), 2.0), 0)(0), 1.2, 1.6, 0)
    Near(Out(Solve("D2DA1306-259A-4994-85A4-672D8A4C7805", Vec(0, 3, 4)), 0)(0), 0, 0.6, 0.8)
    ' √(1+4+4) = 3.
    Near(3, Out(Solve("675E31BF-1775-48d7-BB8D-76B77786DD53", Vec(1, 2, 2)), 0)(0).Value)
    Dim m = Solve("63FFF845-7C61-4dfb-BA12-44D481B4BF0F", Vec(1, 2, 2), -2.0)
    ' The length is |-2|·3 = 6, not negative.
    Near(Out(m, 0)(0), -2, -4, -4) : Near(6, Out(m, 1)(0).Value)
    Near(Out(Solve("D5788074-D75D-4021-B1A3-0BF992928584", Vec(1, -2, 3)), 0)(0), -1, 2, -3)
  End Sub

  <Fact>
  Public Sub VectorProducts()
    Dim a = Solve("152A264E-FC74-40e5-88CC-D1A681CD09C3", Vec(2, 0, 0), Vec(0, 3, 0))
    ' The second output is the reflex angle 2π − π/2.
    Near(Math.PI / 2, Out(a, 0)(0).Value) : Near(1.5 * Math.PI, Out(a, 1)(0).Value)
    Dim z = Solve("152A264E-FC74-40e5-88CC-D1A681CD09C3", Vec(0, 0, 0), Vec(0, 3, 0))
    ' A zero-length input gives this exact warning and no angle item.
    Assert.Equal("Vector is zero-length", Assert.Single(z.RuntimeWarnings))
    Assert.Empty(Out(z, 0))
    Dim x = Solve("2A5CFB31-028A-4b34-B4E1-9B20AE15312E", Vec(2, 0, 0), Vec(0, 3, 0))
    ' (2,0,0)×(0,3,0) = (0,0,6).
    Near(Out(x, 0)(0), 0, 0, 6) : Near(6, Out(x, 1)(0).Value)
    ' 4 + 10 + 18 = 32.
    Near(32, Out(Solve("43B9EA8F-F772-40f2-9880-011A9C3CBBB0", Vec(1, 2, 3), Vec(4, 5, 6)), 0)(0).Value)
    ' True unitises both inputs first: (0.6,0.8,0)·(1,0,0) = 0.6.
    Near(0.6, Out(Solve("43B9EA8F-F772-40f2-9880-011A9C3CBBB0", Vec(3, 4, 0), Vec(2, 0, 0), True), 0)(0).Value)
    Dim s = Solve("FB012EF9-4734-4049-84A0-B92B85BB09DA", Vec(1, 2, 3), Vec(2, 2, -3))
    ' (1,2,3) + (2,2,-3) = (3,4,0), length 5.
    Near(Out(s, 0)(0), 3, 4, 0) : Near(5, Out(s, 1)(0).Value)
  End Sub
End Class
