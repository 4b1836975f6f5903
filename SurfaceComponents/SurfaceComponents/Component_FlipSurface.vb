' Flips a surface's normals, either unconditionally or so that they match a guide surface. Without
' a guide, SolveInstance flips a duplicate of the target. With a guide, DetermineFlipTarget finds
' the sampled target point closest to the guide and compares both normals there. It flips only
' when they point away from each other. The outputs are the surface, either the flipped duplicate
' or the input unchanged, and a flag saying whether a flip happened.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports RMA.OpenNURBS

Namespace SurfaceComponents
Public Class Component_FlipSurface
    Inherits Grasshopper.Kernel.EH_Component

    Public Sub New()
        MyBase.New("Flip", "Flip", "Flip the normals of a surface based on local or remote geometry", "Surface", "Util")
    End Sub

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{C3D1F2B8-8596-4e8d-8861-C28BA8FFB4F4}")
        End Get
    End Property

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_FlipNormals
        End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_InputParamManager)
        pManager.Register_SurfaceParam("Surface", "S", "Surface to flip", False)
        pManager.Register_SurfaceParam("Guide", "G", "Optional guide surface to match", False)
        ' The guide is made optional after registration, so the solve still runs without it and
        ' ehGuide simply stays Nothing.
        Me.InputParams(1).OptionalParameter = True
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.EH_Component.EH_OutputParamManager)
        pManager.Register_SurfaceParam("Surface", "S", "Flipped surface")
        pManager.Register_BooleanParam("Result", "R", "Result: True if surface was flipped")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As Grasshopper.Kernel.EH_Component.EH_IndexList)

        Dim ehTarget As EH_Surface = Nothing
        Dim ehGuide As EH_Surface = Nothing

        If Not iData.GetData(0, ehTarget) Then Exit Sub
        ' The result of this read is ignored. A Nothing guide afterwards is what selects the
        ' unconditional flip branch.
        iData.GetData(1, ehGuide)

        'No guide: always flip
        If ehGuide Is Nothing Then
            'duplicate geometry
            ehTarget = ehTarget.DuplicateSurfaceGeometry

            'flip
            ehTarget.BRep.Flip()

            'set output
            iData.SetData(0, ehTarget)
            ' Without a guide, the flag is always True, because the flip is not conditional.
            iData.SetData(1, True)
            Exit Sub
        End If

        'Perform operation
        If DetermineFlipTarget(ehTarget.Face, ehGuide.Face) Then
            'duplicate geometry
            ehTarget = ehTarget.DuplicateSurfaceGeometry

            'flip
            ehTarget.BRep.Flip()

            'set output
            iData.SetData(0, ehTarget)
            iData.SetData(1, True)
        Else
            'set input as output
            iData.SetData(0, ehTarget)
            ' When no flip is needed, the input is passed through without duplication and the flag
            ' is False.
            iData.SetData(1, False)
        End If

    End Sub

    ''' <summary>
    ''' Returns True when the two faces' normals point apart (roughly more than 90 degrees) at the
    ''' nearest sampled pair of points. The target is sampled on a grid over its domain. The guide's
    ''' closest point to each sample is found, and the pair with the smallest distance supplies the
    ''' normals. If the guide never yields a closest point, the function returns False.
    ''' </summary>
    Protected Function DetermineFlipTarget(ByVal target As IOnBrepFace, ByVal guide As IOnBrepFace) As Boolean
        'Sample the target surface domain
        Dim tDomU As OnInterval = target.Domain(0)
        Dim tDomV As OnInterval = target.Domain(1)
        Dim tSpanU As Integer = target.SpanCount(0)
        Dim tSpanV As Integer = target.SpanCount(1)
        ' Each span is sampled three times per direction. For a U domain of 0..2 with 2 spans, the
        ' step is 2/6 = 1/3, so u runs 0, 1/3, ..., 2, giving seven samples.
        Dim tStepU As Double = tDomU.Length() / (3 * tSpanU)
        Dim tStepV As Double = tDomV.Length() / (3 * tSpanV)

        'Close point testing
        Dim minDist As Double = Double.MaxValue
        Dim tmpDist As Double
        Dim minUSrc, minVSrc, minUTgt, minVTgt As Double
        ' NaN marks that no closest point has been found yet. It is tested after the loops to
        ' detect that the guide gave no result at all.
        minUSrc = Double.NaN
        minVSrc = Double.NaN
        minUTgt = Double.NaN
        minVTgt = Double.NaN

        Dim gPtU, gPtV As Double

        'find closest point
        For i As Double = tDomU.Min() To tDomU.Max() Step tStepU
            For ii As Double = tDomV.Min() To tDomV.Max() Step tStepV
                Dim tPt As On3dPoint = target.PointAt(i, ii)
                ' Samples for which the guide's closest-point search fails are skipped and never
                ' become the minimum.
                If guide.GetClosestPoint(tPt, gPtU, gPtV) Then
                    tmpDist = tPt.DistanceTo(guide.PointAt(gPtU, gPtV))
                    If tmpDist < minDist Then
                        minDist = tmpDist
                        'set parameters
                        minUSrc = i
                        minVSrc = ii
                        ' The guide's parameters are kept together with the target sample so that
                        ' both normals are taken at the matching nearest pair.
                        minUTgt = gPtU
                        minVTgt = gPtV
                    End If
                End If
            Next
        Next

        'Exit function
        If Double.IsNaN(minUTgt) Then Return False

        'Normals at the closest points
        Dim tNrm As On3dVector = target.NormalAt(minUSrc, minVSrc)
        Dim gNrm As On3dVector = guide.NormalAt(minUTgt, minVTgt)

        'Account for reversed faces
        If target.m_bRev Then tNrm.Reverse()
        ' m_bRev marks a face reversed against its underlying surface, so each normal is flipped
        ' to match the face as oriented in the brep. The result is then read from IsParallelTo
        ' with a tolerance of π/2, where -1 means the normals point apart.
        If guide.m_bRev Then gNrm.Reverse()

        'Return flag
        Return (tNrm.IsParallelTo(gNrm, Math.PI / 2) = -1)

    End Function

End Class
End Namespace
