' Splits a colour into alpha, hue, saturation and value, each scaled to 0 to 1, for the four
' outputs in that order. After one read of the colour, it writes alpha from the alpha channel and
' hue from GetHue. Saturation and value are computed from the largest and smallest of the red,
' green and blue channels.
Imports System

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace ColourComponents
    Public Class Component_ColourSplitAHSV
        Inherits EH_Component

        Public Sub New()
            MyBase.New("Split AHSV", "AHSV", "Split a colour into floating point {AHSV} channels", "Vector", "Colour")
        End Sub


        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_InputParamManager)
            pManager.Register_ColourParam("Colour", "C", "Input colour", False)
        End Sub


        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_OutputParamManager)
            pManager.Register_DoubleParam("Alpha", "A", "Alpha channel")
            pManager.Register_DoubleParam("Hue", "H", "Hue")
            pManager.Register_DoubleParam("Saturation", "S", "Saturation")
            pManager.Register_DoubleParam("Value", "V", "Value (Brightness)")
        End Sub


        Protected Overrides Sub SolveInstance(ByVal iData As EH_IndexList)
            Dim cInCol As EH_Colour = Nothing
            If Not iData.GetData(0, cInCol) Then Return

            iData.SetData(0, cInCol.A / 255.0)
            iData.SetData(1, cInCol.GetHue() / 360.0)
            ' Saturation and value are those of HSV, as the AHSV component builds the colour: the
            ' value is the largest channel, the saturation the channel spread over it.
            Dim iMax As Integer = Math.Max(cInCol.R, Math.Max(cInCol.G, cInCol.B))
            Dim iMin As Integer = Math.Min(cInCol.R, Math.Min(cInCol.G, cInCol.B))
            ' A black colour has iMax = 0, so saturation is set to 0 rather than dividing by zero.
            ' The VB / operator yields a Double, so for R=200, G=100, B=50 the saturation is
            ' 150/200 = 0.75.
            iData.SetData(2, If(iMax = 0, 0.0, (iMax - iMin) / iMax))
            ' Value for the same colour is 200/255, about 0.784.
            iData.SetData(3, iMax / 255.0)
        End Sub


        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{D84D2C2A-2813-4667-AFB4-46642581E5F9}")
            End Get
        End Property

        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Resources.Default_24x24_SplitAHSV
            End Get
        End Property
    End Class
End Namespace
