' Blends two colours by linear interpolation of each channel, alpha included, using a numeric
' factor. The solve reads both colours and the factor, and stops if any read fails or the factor
' is invalid. It interpolates the four channels as A + f·(B − A) and builds the result with the
' integer overload of ColourUtil.ColourFromARGB.
Imports System

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types


Namespace ColourComponents
    Public Class Component_InterpolateColours
        Inherits EH_Component

        Public Sub New()
            MyBase.New("Blend Colours", "Blend", "Blend (interpolate) between two colours.", "Vector", "Colour")
        End Sub


        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_InputParamManager)
            pManager.Register_ColourParam("Colour A", "A", "First colour", False)
            pManager.Register_ColourParam("Colour B", "B", "Second colour", False)
            pManager.Register_DoubleParam("Factor", "F", "Interpolation factor", 0.5, False)
        End Sub


        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_OutputParamManager)
            pManager.Register_ColourParam("Colour", "C", "Interpolated colour")
        End Sub


        Protected Overrides Sub SolveInstance(ByVal iData As EH_IndexList)
            Dim colA As EH_Colour = Nothing
            If Not iData.GetData(0, colA) Then Return

            Dim colB As EH_Colour = Nothing
            If Not iData.GetData(1, colB) Then Return

            Dim ratio As EH_Number = Nothing
            If Not iData.GetData(2, ratio) Then Return
            If Not ratio.IsValid Then Return

            Dim A1 As Integer = colA.A
            Dim R1 As Integer = colA.R
            Dim G1 As Integer = colA.G
            Dim B1 As Integer = colA.B

            Dim A2 As Integer = colB.A
            Dim R2 As Integer = colB.R
            Dim G2 As Integer = colB.G
            Dim B2 As Integer = colB.B

            ' Factor 0 returns colour A and factor 1 returns colour B. Convert.ToInt32 rounds
            ' halves to even, so blending red 0 to 255 at 0.5 gives 127.5 and then 128.
            Dim A As Integer = Convert.ToInt32(A1 + (ratio.Value * (A2 - A1)))
            Dim R As Integer = Convert.ToInt32(R1 + (ratio.Value * (R2 - R1)))
            Dim G As Integer = Convert.ToInt32(G1 + (ratio.Value * (G2 - G1)))
            Dim B As Integer = Convert.ToInt32(B1 + (ratio.Value * (B2 - B1)))

            ' The factor is not limited to 0..1, so values outside that range extrapolate, and the
            ' clamp in ColourFromARGB bounds the result. With red 100 to 200 at factor 2, the
            ' result is 300, which is clamped to 255.
            iData.SetData(0, ColourUtil.ColourFromARGB(A, R, G, B))
        End Sub


        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{8B4DA37D-1124-436a-9DE2-952E4224A220}")
            End Get
        End Property

        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Resources.Default_24x24_ColourInterpolation
            End Get
        End Property
    End Class
End Namespace
