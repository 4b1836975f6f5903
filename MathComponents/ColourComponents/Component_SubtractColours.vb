' Subtracts the second colour from the first channel by channel, alpha included. Both colours are
' read and their channels copied into Integer locals, so differences can go negative. The integer
' overload of ColourUtil.ColourFromARGB then builds the result.
Imports System

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types


Namespace ColourComponents
    Public Class Component_SubtractColours
        Inherits EH_Component

        Public Sub New()
            MyBase.New("Subtract Colours", "Sub", "Perform colour subtraction.", "Vector", "Colour")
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

            ' Because alpha is subtracted too, two opaque colours give alpha 255 − 255 = 0. The
            ' input order matters: it is always A minus B, and swapping the inputs changes every
            ' channel.
            Dim A As Integer = A1 - A2
            Dim R As Integer = R1 - R2
            Dim G As Integer = G1 - G2
            Dim B As Integer = B1 - B2

            ' Negative differences are clamped to 0 by ColourFromARGB, so red 100 minus red 180
            ' gives −80 and comes out as 0.
            iData.SetData(0, ColourUtil.ColourFromARGB(A, R, G, B))
        End Sub


        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{0C80D9C0-D8B3-4817-B8E1-6214D443704B}")
            End Get
        End Property

        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Resources.Default_24x24_ColourSubtraction
            End Get
        End Property
    End Class
End Namespace
