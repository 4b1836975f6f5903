' Multiplies two colours channel by channel, alpha included, after normalising each channel to 0
' to 1. The products stay in 0..1 and are passed as Doubles to ColourUtil.ColourFromARGB, which
' rescales them to 0..255.
Imports System

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types


Namespace ColourComponents
    Public Class Component_MultiplyColours
        Inherits EH_Component

        Public Sub New()
            MyBase.New("Multiply Colours", "Mul", "Perform colour multiplication.", "Vector", "Colour")
        End Sub


        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_InputParamManager)
            pManager.Register_ColourParam("Colour A", "A", "First colour", False)
            pManager.Register_ColourParam("Colour B", "B", "Second colour", False)
        End Sub


        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_OutputParamManager)
            pManager.Register_ColourParam("Colour", "C", "Resulting colour")
        End Sub


        Protected Overrides Sub SolveInstance(ByVal iData As EH_IndexList)
            Dim cA As EH_Colour = Nothing
            If Not iData.GetData(0, cA) Then Return

            Dim cB As EH_Colour = Nothing
            If Not iData.GetData(1, cB) Then Return

            ' Each channel is scaled by 1/255 before multiplying, so the product stays between 0
            ' and 1; multiplying the raw channel values would give results up to 65025.
            Dim sclr As Double = (1.0 / 255.0)
            Dim A As Double = sclr * cA.A * (sclr * cB.A)
            Dim R As Double = sclr * cA.R * (sclr * cB.R)
            Dim G As Double = sclr * cA.G * (sclr * cB.G)
            Dim B As Double = sclr * cA.B * (sclr * cB.B)

            ' The Double arguments select the fractional overload, which multiplies by 255 and
            ' rounds. For example, two red channels of 128 give (128/255)² ≈ 0.252, which times
            ' 255 is about 64.25, so the result is 64.
            iData.SetData(0, ColourUtil.ColourFromARGB(A, R, G, B))
        End Sub


        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{035BF8A7-B9E0-4e37-B031-4567BC60D047}")
            End Get
        End Property

        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Resources.Default_24x24_ColourMultiplication
            End Get
        End Property
    End Class
End Namespace
