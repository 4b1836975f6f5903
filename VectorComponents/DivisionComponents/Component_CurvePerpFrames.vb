Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS
Imports RMA.Rhino

Namespace DivisionComponents
Public Class Component_CurvePerpFrames
    Inherits EH_Component

    Public Sub New()
        MyBase.New("Perp Frames", "Frames", _
          "Generate a number of equally spaced, perpendicular frames along a curve.", _
          "Curve", "Division")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_InputParamManager)
        pManager.Register_CurveParam("Curve", "C", "Curve to divide", False)
        pManager.Register_IntegerParam("Number", "N", "Number of segments", 10, False)
        pManager.Register_BooleanParam("Align", "A", "Align the frames", True, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_OutputParamManager)
        pManager.Register_PlaneParam("Frames", "F", "Curve frames")
        pManager.Register_DoubleParam("Parameters", "t", "Parameter values at frame points")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_IndexList)
        Dim ghCurve As EH_Curve = Nothing
        Dim ghInteger As EH_Integer = Nothing
        Dim ghBoolean As EH_Boolean = Nothing

        If Not iData.GetData(Of EH_Curve)(0, ghCurve) Then : Exit Sub : End If
        If Not iData.GetData(Of EH_Integer)(1, ghInteger) Then : Exit Sub : End If
        If Not iData.GetData(Of EH_Boolean)(2, ghBoolean) Then : Exit Sub : End If
        If Not ghCurve.IsValid Then : Exit Sub : End If
        If Not ghInteger.IsValid Then : Exit Sub : End If
        If Not ghBoolean.IsValid Then : Exit Sub : End If

        Dim inCurve As IOnCurve = ghCurve.Curve

        Dim Points As New ArrayOn3dPoint
        Dim ParKnots As New Arraydouble

        ' A failed division reports an error, and neither output gets data.
        If Not RMA.Rhino.RhUtil.RhinoDivideCurve(inCurve, CInt(ghInteger), 0, False, True, Points, ParKnots) Then
            Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Curve division failed")
            Exit Sub
        End If

        'set parameters output
        For Each kn As Double In ParKnots
            ' Parameters are written before either frame algorithm runs, so they are present even
            ' when alignment falls back.
            iData.SetData(1, New EH_Number(kn))
        Next

        ' ***** algorithm depends on frame alignment ****
        If ghBoolean.Value Then
            '****************************************
            '        aligned frames algorithm         *
            '****************************************
            Dim startframe As New OnPlane
            ' The y-axis of the curve frame at the domain start seeds the rail solver, which fixes
            ' the first frame's orientation.
            inCurve.FrameAt(inCurve.Domain().Min(), startframe)

            ' The solver takes a plain Double array, so the division parameters are copied out of
            ' the Arraydouble. One more slot holds the domain end, where a closed curve's seam lies.
            Dim ArrayT As Double() = New Double(ParKnots.Count()) {}
            For i As Integer = 0 To ParKnots.Count() - 1
                ArrayT(i) = ParKnots(i)
            Next
            ArrayT(ParKnots.Count()) = inCurve.Domain().Max()

            Dim frames As OnPlane() = Nothing

            If RMA.Rhino.RhUtil.RhinoGet1RailFrames(inCurve, ArrayT, startframe.yaxis(), frames) Then
                ' The frame at the domain end only measures the twist and is not output.
                Dim endFrame As OnPlane = frames(frames.Length - 1)
                ReDim Preserve frames(frames.Length - 2)
                ' aligning frame for closed cases
                If inCurve.IsClosed() Then
                    ' On a closed curve the frame at the seam should match the first, but
                    ' propagated frames pick up twist. The seam x-axis is projected onto the start
                    ' plane and compared with the start x-axis.
                    Dim begFrame As OnPlane = frames(0)
                    Dim endPoint As On3dPoint = begFrame.origin() + endFrame.xaxis()
                    Dim newPoint As On3dPoint = begFrame.ClosestPointTo(endPoint)
                    Dim vec As On3dVector = newPoint - begFrame.origin()
                    ' A seam x-axis along the start tangent has no projection: its twist can't be measured.
                    If Not vec.Unitize() Then vec = New On3dVector(begFrame.xaxis())
                    Dim d1 As Double = begFrame.xaxis.x() - vec.x()
                    Dim d2 As Double = begFrame.xaxis.y() - vec.y()
                    Dim d3 As Double = begFrame.xaxis.z() - vec.z()
                    Dim dist As Double = d1 * d1 + d2 * d2 + d3 * d3
                    dist = System.Math.Sqrt(dist)
                    ' The chord between two unit vectors gives their angle as 2·asin(chord/2).
                    ' Vectors 90° apart have chord √2, and 2·asin(0.7071) = π/2.
                    Dim angle As Double = 2.0 * System.Math.Asin(dist * 0.5)
                    ' The sign turns the seam x-axis towards the start x-axis about the start tangent.
                    If OnUtil.ON_CrossProduct(vec, begFrame.xaxis()) * begFrame.zaxis() < 0 Then angle = -angle

                    ' The correction is spread linearly. Frame 0 is untouched, and frame i turns
                    ' by i/Length of the angle. With 11 frames, frame 5 turns 5/11 and the last
                    ' turns 10/11.
                    For i As Integer = 1 To frames.Length - 1
                        Dim t As Double = i / frames.Length

                        frames(i).Rotate(t * angle, frames(i).zaxis(), frames(i).origin())
                    Next
                End If

                For Each pln As OnPlane In frames
                    iData.SetData(0, New EH_Plane(pln))
                Next
                ' Exit here so the non-aligned loop below does not add a second set of frames.
                Exit Sub
            Else
                ' Control falls through to the non-aligned loop, so frames are still produced.
                Me.AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Frame alignment failed, output frames are not aligned.")
                ' in the worst, case still use this algorithm
            End If
        End If

        '****************************************
        '   Other frames, non aligned algorithm   *
        '****************************************

        For Each kn As Double In ParKnots
            ' Each frame is built from point and tangent alone, so neighbouring frames can twist
            ' relative to one another.
            Dim pl As New EH_Plane(inCurve.PointAt(kn), inCurve.TangentAt(kn))
            iData.SetData(0, pl)
        Next

    End Sub

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_CurveFramesPerpendicular
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{983C7600-980C-44da-BC53-C804067F667F}")
        End Get
    End Property
End Class
End Namespace
