' Builds a cone surface from a base plane, a radius and a length, much like the Cone component,
' but it has no tip output and no icon. ExposeInUI returns False. SolveInstance reads plain
' OnPlane and Double values, not wrapped types. It stops on a missing input or a NaN number, then
' clamps the radius and length and builds the cone from a moved, flipped plane.
Option Strict On

Imports System
Imports RMA.OpenNURBS

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace SurfaceComponents

    Public Class Component_Cone_OBSOLETE
        Inherits EH_Component

        ''' <summary>
        ''' Create a new instance of a Cone component.
        ''' </summary>
        Sub New()
            MyBase.New("Cone [OBSOLETE]", "Cone", _
                       "This component is obsolete and has been replaced by another Cone component.", _
                       "Surface", "Primitive")
        End Sub

        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_InputParamManager)
            pManager.Register_PlaneParam("Base", "B", "Base plane of cone", False)
            pManager.Register_DoubleParam("Radius", "R", "Radius at cone base", 0.5, False)
            pManager.Register_DoubleParam("Length", "L", "Length override", 1.0, False)
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_OutputParamManager)
            pManager.Register_SurfaceParam("Cone", "C", "The 3D cone")
        End Sub

        Protected Overrides Sub SolveInstance(ByVal iData As EH_IndexList)
            Dim tmpPlane As OnPlane = Nothing
            ' Starting from NaN lets the NaN check below also catch a value that GetData left
            ' unchanged.
            Dim tmpR As Double = System.Double.NaN
            Dim tmpL As Double = System.Double.NaN
            If Not iData.GetData(0, tmpPlane) Then Return
            ' radius
            If Not iData.GetData(1, tmpR) Then Return
            ' length
            If Not iData.GetData(2, tmpL) Then Return
            ' So now we have everything needed to create the cone.

            ' Check for NaN conditions
            If System.Double.IsNaN(tmpR) Or System.Double.IsNaN(tmpL) Then Return

            ' A zero or negative radius is raised to 4.94E-322.
            tmpR = Math.Max(tmpR, 4.94E-322)

            ' Only magnitudes under 4.94E-322 are replaced. For example, a length of -3 stays -3
            ' and the cone is built on the other side of the base plane.
            If Math.Abs(tmpL) < 4.94E-322 Then tmpL = 4.94E-322

            ' The offset uses the input z-axis, taken before the plane is rebuilt and flipped.
            Dim hv As On3dVector = tmpPlane.zaxis * tmpL
            tmpPlane = New OnPlane(tmpPlane)
            tmpPlane.Translate(hv)
            tmpPlane.Flip()

            ' The plane was moved by the length and then flipped, so the apex sits at the moved
            ' origin and the base circle lies back on the input plane.
            Dim tmpCone As New OnCone(tmpPlane, tmpL, tmpR)

            iData.SetData(0, tmpCone)
        End Sub

        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{22E61C07-C02F-4c53-B567-C821A164FD92}")
            End Get
        End Property

        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                ' Returns Nothing, so this component supplies no 24x24 icon bitmap.
                Return Nothing
            End Get
        End Property

        Public Overrides ReadOnly Property ExposeInUI() As Boolean
            Get
                ' Returning False keeps this component out of the UI.
                Return False
            End Get
        End Property

    End Class

End Namespace
