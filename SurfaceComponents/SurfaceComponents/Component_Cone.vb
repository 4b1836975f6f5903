' Builds a cone surface and its tip point from a base plane, a radius and a length. SolveInstance
' reads the three inputs and returns early if any is missing or invalid. It then clamps the radius
' and length away from zero. Next it moves a plane along the base z-axis by the length and flips
' it, and builds the cone from that plane so that the cone's base sits on the input plane. The
' registration methods fix the input order 0 to 2 and the output order 0 to 1 that SolveInstance
' relies on.
Option Strict On

Imports System
Imports RMA.OpenNURBS

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace SurfaceComponents

    Public Class Component_Cone
        Inherits EH_Component

        ''' <summary>
        ''' Create a new conical surface component.
        ''' </summary>
        Sub New()
            MyBase.New("Cone", "Cone", _
                       "Create a conical surface", _
                       "Surface", "Primitive")
        End Sub

        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_InputParamManager)
            pManager.Register_PlaneParam("Base", "B", "Base plane", False)
            pManager.Register_DoubleParam("Radius", "R", "Radius at cone base", 0.5, False)
            pManager.Register_DoubleParam("Length", "L", "Cone height", 1.0, False)
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_OutputParamManager)
            pManager.Register_SurfaceParam("Cone", "C", "Resulting cone")
            pManager.Register_PointParam("Tip", "T", "Tip of cone")
            ' Output index 1 is the Tip point registered just above, so only the cone surface is
            ' previewed.
            MyBase.OutputParams(1).PreviewGeometry = False
        End Sub

        Protected Overrides Sub SolveInstance(ByVal iData As EH_IndexList)
            Dim tmpPlane As EH_Plane = Nothing
            Dim tmpRad As EH_Number = Nothing
            Dim tmpLen As EH_Number = Nothing
            If Not iData.GetData(0, tmpPlane) Then Return
            If Not iData.GetData(1, tmpRad) Then Return
            If Not iData.GetData(2, tmpLen) Then Return
            If Not tmpPlane.IsValid Then Return
            If Not tmpRad.IsValid Then Return
            If Not tmpLen.IsValid Then Return

            ' Math.Max gives a radius of at least 4.94E-322, so a zero or negative input radius
            ' still yields a positive radius.
            Dim radius As Double = Math.Max(tmpRad.Value, 4.94E-322)

            Dim length As Double = tmpLen.Value
            ' A length whose magnitude is under 4.94E-322 becomes that positive value, so even a
            ' tiny negative length turns positive. Larger negative lengths keep their sign and
            ' build the cone on the other side of the base plane.
            If Math.Abs(length) < 4.94E-322 Then length = 4.94E-322

            ' The offset is taken from the input plane's z-axis before the plane is replaced,
            ' moved and flipped.
            Dim hv As On3dVector = tmpPlane.zaxis * length
            tmpPlane = tmpPlane.DuplicatePlaneGeometry()
            tmpPlane.Translate(hv)
            tmpPlane.Flip()
            ' For example, with a base at the origin, z up and a length of 2, the plane moves to
            ' (0,0,2) and is flipped. OnCone puts its apex at that plane's origin and its base
            ' circle a distance of length along the flipped axis, which is back at the origin.
            Dim tmpCone As New OnCone(tmpPlane, length, radius)

            iData.SetData(0, tmpCone)
            iData.SetData(1, tmpCone.ApexPoint())
        End Sub

        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                ' A new Guid is built from the same literal on each read, so every call returns
                ' the same value.
                Return New Guid("{03E331ED-C4D1-4a23-AFA2-F57B87D2043C}")
            End Get
        End Property

        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_ConeAR
            End Get
        End Property
    End Class

End Namespace
