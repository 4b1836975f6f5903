' Builds a colour from four integer channels (alpha, red, green and blue) on a 0 to 255 scale.
' Each channel is read in order, and the solve exits with no output if any read fails. The
' integers then go to the integer overload of ColourUtil.ColourFromARGB.
Imports System

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types


Namespace ColourComponents
    Public Class Component_ColourARGB
        Inherits EH_Component

        Public Sub New()
            MyBase.New("ARGB", "ARGB", "Create a colour from {ARGB} channels.", "Vector", "Colour")
        End Sub


        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_InputParamManager)
            ' With the default values the output is opaque black: alpha 255 and all colour
            ' channels 0.
            pManager.Register_IntegerParam("Alpha", "A", "Alpha channel (255 = opaque)", 255, False)
            pManager.Register_IntegerParam("Red", "R", "Red channel", 0, False)
            pManager.Register_IntegerParam("Green", "G", "Green channel", 0, False)
            pManager.Register_IntegerParam("Blue", "B", "Blue channel", 0, False)
        End Sub


        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_OutputParamManager)
            pManager.Register_ColourParam("Colour", "C", "Resulting colour")
        End Sub


        Protected Overrides Sub SolveInstance(ByVal iData As EH_IndexList)
            Dim iA As EH_Integer = Nothing
            If Not iData.GetData(0, iA) Then Return

            Dim iR As EH_Integer = Nothing
            If Not iData.GetData(1, iR) Then Return

            Dim iG As EH_Integer = Nothing
            If Not iData.GetData(2, iG) Then Return

            Dim iB As EH_Integer = Nothing
            If Not iData.GetData(3, iB) Then Return

            ' The integer overload clamps out-of-range values rather than rejecting them, so an
            ' input of 300 becomes 255 and an input of -5 becomes 0.
            iData.SetData(0, ColourUtil.ColourFromARGB(CInt(iA), CInt(iR), CInt(iG), CInt(iB)))
        End Sub


        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{49D2E200-B34E-4e1c-82A3-07FEB4CB9378}")
            End Get
        End Property

        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Resources.Default_24x24_ARGB
            End Get
        End Property
    End Class
End Namespace
