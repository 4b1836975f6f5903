' Builds a colour from four floating point channels (alpha, hue, saturation and value), each on a
' 0 to 1 scale. The solve reads all four numbers and drops out if any read fails or any number is
' not valid. It then hands the values to ColourUtil.ColourFromAHSV for the conversion.
Imports System

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types


Namespace ColourComponents
    Public Class Component_ColourAHSV
        Inherits EH_Component

        Public Sub New()
            MyBase.New("AHSV", "AHSV", "Create a colour from floating point {AHSV} channels.", "Vector", "Colour")
        End Sub


        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_InputParamManager)
            pManager.Register_DoubleParam("Alpha", "A", "Alpha channel (1.0 = opaque)", 1.0, False)
            pManager.Register_DoubleParam("Hue", "H", "Hue", 0.0, False)
            pManager.Register_DoubleParam("Saturation", "S", "Saturation", 1.0, False)
            pManager.Register_DoubleParam("Value", "V", "Value (Brightness)", 0.5, False)
        End Sub


        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_OutputParamManager)
            pManager.Register_ColourParam("Colour", "C", "Resulting colour")
        End Sub


        Protected Overrides Sub SolveInstance(ByVal iData As EH_IndexList)
            Dim dA As EH_Number = Nothing
            If Not iData.GetData(0, dA) Then Return

            Dim dH As EH_Number = Nothing
            If Not iData.GetData(1, dH) Then Return

            Dim dS As EH_Number = Nothing
            If Not iData.GetData(2, dS) Then Return

            Dim dV As EH_Number = Nothing
            If Not iData.GetData(3, dV) Then Return

            ' Validity is checked only after all four reads succeed, so an invalid number in any
            ' channel yields no output for this call.
            If Not dA.IsValid Then Return
            If Not dH.IsValid Then Return
            If Not dS.IsValid Then Return
            If Not dV.IsValid Then Return

            ' ColourFromAHSV clamps every channel to 0..1 and scales hue by 2π before
            ' OnColor.SetHSV. It maps alpha to 0..255 by multiplying by 255 and rounding, so the
            ' default A=1 becomes alpha 255.
            iData.SetData(0, ColourUtil.ColourFromAHSV(CDbl(dA), CDbl(dH), CDbl(dS), CDbl(dV)))
        End Sub


        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{A45D68B3-C299-4b17-BDAE-7975F216CEC6}")
            End Get
        End Property

        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Resources.Default_24x24_AHSV
            End Get
        End Property
    End Class
End Namespace
