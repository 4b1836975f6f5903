' Measures the angle between two vectors and its complement to a full turn, both in radians.
' SolveInstance reads inputs A and B and returns silently on missing or invalid data. When either
' vector cannot be unitized, it attaches a warning instead of setting outputs. Otherwise output 0
' receives the angle in [0, π] and output 1 the reflex angle in [π, 2π].
Imports System

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Imports RMA.OpenNURBS

Namespace VectorComponents
Public Class Component_VectorAngle
    Inherits EH_Component

    Public Sub New()
        MyBase.New("Angle", "Angle", _
                   "Compute the angle between two vectors.", _
                   "Vector", "Vector")
    End Sub

#Region " Params "

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
        pManager.Register_VectorParam("Vector A", "A", "First vector", False)
        pManager.Register_VectorParam("Vector B", "B", "Second vector", False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
        pManager.Register_DoubleParam("Angle", "A", "Angle (in radians) between vectors")
        pManager.Register_DoubleParam("Reflex", "R", "Reflex angle (in radians) between vectors")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)

        Dim a As EH_Vector = Nothing
        Dim b As EH_Vector = Nothing

        ' Collect data from Grasshopper.
        If Not iData.GetData(0, a) Then Return
        If Not iData.GetData(1, b) Then Return

        ' Sanity check.
        If Not a.IsValid Then Return
        If Not b.IsValid Then Return

        ' Perform actual algorithm.
        Dim aUnit As New On3dVector(a)
        Dim bUnit As New On3dVector(b)
        ' VB's Or evaluates both sides, so both copies are unitized before the test. A False from
        ' either counts as a zero-length vector, and both outputs stay unset.
        If (Not aUnit.Unitize()) Or (Not bUnit.Unitize()) Then
            AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Vector is zero-length")
            Return
        End If
        ' The product of two unit vectors is the cosine of their angle. Clamping to [-1, 1] stops
        ' rounding, such as 1.0000000000000002 for parallel vectors, from making Math.Acos return
        ' NaN.
        Dim r As Double = aUnit * bUnit : r = Math.Min(r, 1.0) : r = Math.Max(r, -1.0)
        Dim angle As Double = Math.Acos(r)
        ' Example: A=(1,0,0) and B=(0,1,0) give r=0, an angle of π/2 and a reflex of 3π/2.
        ' Parallel vectors give 0 and 2π.
        Dim reflex As Double = (Math.PI * 2.0) - angle

        ' Push data to Grasshopper
        iData.SetData(0, New EH_Number(angle))
        iData.SetData(1, New EH_Number(reflex))

    End Sub


#End Region

#Region " Menu Icons "

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_VectorAngle
        End Get
    End Property

#End Region

#Region " Unique ID "

    Public Overrides ReadOnly Property ComponentGuid() As Guid
        Get
            Return New Guid("{152A264E-FC74-40e5-88CC-D1A681CD09C3}")
        End Get
    End Property

#End Region

End Class

End Namespace
