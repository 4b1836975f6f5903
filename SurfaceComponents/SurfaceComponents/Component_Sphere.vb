' Builds a sphere surface from a base plane and a radius. SolveInstance reads the plane and radius
' at input indices 0 and 1, stops early if either is missing or invalid, clamps the radius to a
' positive value, and sets the result as the only output.
Option Strict On

Imports System
Imports RMA.OpenNURBS

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace SurfaceComponents

    Public Class Component_Sphere
        Inherits EH_Component

        ''' <summary>
        ''' Create a new instance of a Sphere component.
        ''' </summary>
        Sub New()
            MyBase.New("Sphere", "Sph", _
                       "Create a spherical surface.", _
                       "Surface", "Primitive")
        End Sub

        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_InputParamManager)
            pManager.Register_PlaneParam("Base", "B", "Base plane", False)
            pManager.Register_DoubleParam("Radius", "R", "Sphere radius", 1.0, False)
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_OutputParamManager)
            pManager.Register_SurfaceParam("Sphere", "S", "Resulting sphere")
        End Sub

        Protected Overrides Sub SolveInstance(ByVal iData As EH_IndexList)
            Dim tmpPlane As EH_Plane = Nothing
            Dim tmpRad As EH_Number = Nothing
            If Not iData.GetData(0, tmpPlane) Then Return
            If Not iData.GetData(1, tmpRad) Then Return
            If Not tmpPlane.IsValid Then Return
            ' Each check returns early, so no output is set for a missing or invalid plane or
            ' radius.
            If Not tmpRad.IsValid Then Return
            ' Get my values 
            Dim radius As Double = Math.Max(tmpRad.Value, 4.94E-322)
            ' The sphere's plane gets the input plane, and a radius input of 0 or -1 becomes
            ' 4.94E-322, so the sphere is never given a zero or negative radius.
            Dim theSphere As New OnSphere
            theSphere.plane = tmpPlane
            theSphere.radius = radius
            iData.SetData(0, theSphere)
        End Sub

        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                ' The Guid is rebuilt from the same literal on each read, so every call returns an
                ' equal value.
                Return New Guid("{DABC854D-F50E-408a-B001-D043C7DE151D}")
            End Get
        End Property

        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                ' Returns the Default_24x24_SphereCR bitmap from the project resources as the
                ' 24x24 icon.
                Return My.Resources.Default_24x24_SphereCR
            End Get
        End Property
    End Class

End Namespace
