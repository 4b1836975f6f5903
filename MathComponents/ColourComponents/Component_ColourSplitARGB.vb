' Splits a colour into its alpha, red, green and blue channels as floating point numbers between 0
' and 1. The colour is read and checked for validity, then each channel is divided by 255 and
' written to its own output.
Imports System

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types


Namespace ColourComponents
    Public Class Component_ColourSplitARGB
        Inherits EH_Component

        Public Sub New()
            MyBase.New("Split ARGB", "ARGB", "Split a colour into floating point {ARGB} channels.", "Vector", "Colour")
        End Sub


        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_InputParamManager)
            pManager.Register_ColourParam("Colour", "C", "Input colour", False)
        End Sub


        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_OutputParamManager)
            pManager.Register_DoubleParam("Alpha", "A", "Alpha channel")
            pManager.Register_DoubleParam("Red", "R", "Red channel")
            pManager.Register_DoubleParam("Green", "G", "Green channel")
            pManager.Register_DoubleParam("Blue", "B", "Blue channel")
        End Sub


        Protected Overrides Sub SolveInstance(ByVal iData As EH_IndexList)
            Dim cInCol As EH_Colour = Nothing
            If Not iData.GetData(0, cInCol) Then Return

            If Not cInCol.IsValid Then Return

            ' Each division yields a Double, and the scaling is the inverse of the ARGB Fractional
            ' builder. A channel of 128 gives about 0.50196, which multiplied by 255 and rounded
            ' gives 128 again.
            iData.SetData(0, cInCol.A / 255.0)
            iData.SetData(1, cInCol.R / 255.0)
            iData.SetData(2, cInCol.G / 255.0)
            iData.SetData(3, cInCol.B / 255.0)
        End Sub


        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{350F7D03-A48F-4121-BCEE-328CFE1ED9EF}")
            End Get
        End Property

        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Resources.Default_24x24_SplitARGB
            End Get
        End Property
    End Class
End Namespace
