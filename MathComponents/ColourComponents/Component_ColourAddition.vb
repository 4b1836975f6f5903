' Adds two colours channel by channel, alpha included. Both colours are read and their channels
' copied into Integer locals, so each sum is computed in Integer and may exceed 255. The integer
' overload of ColourUtil.ColourFromARGB turns the sums back into a colour.
Imports System

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types


Namespace ColourComponents
    Public Class Component_ColourAddition
        Inherits EH_Component

        Public Sub New()
            MyBase.New("Add Colours", "Add", "Perform colour addition.", "Vector", "Colour")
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

            Dim A1 As Integer = cA.A
            Dim R1 As Integer = cA.R
            Dim G1 As Integer = cA.G
            Dim B1 As Integer = cA.B

            Dim A2 As Integer = cB.A
            Dim R2 As Integer = cB.R
            Dim G2 As Integer = cB.G
            Dim B2 As Integer = cB.B

            ' Alpha is summed like the colour channels, so two opaque inputs give 510 before
            ' clamping.
            Dim A As Integer = A1 + A2
            Dim R As Integer = R1 + R2
            Dim G As Integer = G1 + G2
            Dim B As Integer = B1 + B2

            ' Sums above 255 are clamped by ColourFromARGB, so red 200 plus red 100 gives 300 and
            ' comes out as 255; addition therefore saturates each channel at 255.
            iData.SetData(0, ColourUtil.ColourFromARGB(A, R, G, B))
        End Sub


        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{60327CA4-C548-40e6-A11F-3C6759582F13}")
            End Get
        End Property

        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Resources.Default_24x24_ColourAddition
            End Get
        End Property
    End Class
End Namespace
