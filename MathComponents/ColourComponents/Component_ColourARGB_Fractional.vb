' Builds a colour from four floating point channels given on a 0 to 1 scale. All four numbers are
' read, then each is checked for validity. Only when every check passes are the raw Double values
' passed to the Double overload of ColourUtil.ColourFromARGB.
Imports System

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types


Namespace ColourComponents
    Public Class Component_ColourARGB_Fractional
        Inherits EH_Component

        Public Sub New()
            MyBase.New("ARGB Fractional", "ARGB", "Create a colour from floating point {ARGB} channels.", "Vector", "Colour")
        End Sub


        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_InputParamManager)
            pManager.Register_DoubleParam("Alpha", "A", "Alpha channel (1.0 = opaque)", 1.0, False)
            pManager.Register_DoubleParam("Red", "R", "Red channel", 0.0, False)
            pManager.Register_DoubleParam("Green", "G", "Green channel", 0.0, False)
            pManager.Register_DoubleParam("Blue", "B", "Blue channel", 0.0, False)
        End Sub


        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_OutputParamManager)
            pManager.Register_ColourParam("Colour", "C", "Resulting colour")
        End Sub


        Protected Overrides Sub SolveInstance(ByVal iData As EH_IndexList)
            Dim dA As EH_Number = Nothing
            If Not iData.GetData(0, dA) Then Return

            Dim dR As EH_Number = Nothing
            If Not iData.GetData(1, dR) Then Return

            Dim dG As EH_Number = Nothing
            If Not iData.GetData(2, dG) Then Return

            Dim dB As EH_Number = Nothing
            If Not iData.GetData(3, dB) Then Return

            ' An invalid number in any channel stops the solve before any output is written.
            If Not dA.IsValid Then Return
            If Not dR.IsValid Then Return
            If Not dG.IsValid Then Return
            If Not dB.IsValid Then Return

            ' That overload multiplies each value by 255, rounds with Convert.ToInt32 (which
            ' rounds halves to the nearest even integer), and clamps to 0..255. For example, 0.5
            ' gives 127.5 and then 128, while 1.2 gives 306 and is clamped to 255.
            iData.SetData(0, ColourUtil.ColourFromARGB(dA.Value, dR.Value, dG.Value, dB.Value))
        End Sub


        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get

                Return New Guid("{F35132C0-C298-4b9c-B446-42E960F52677}")
            End Get
        End Property

        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Resources.Default_24x24_ARGB_Fractional
            End Get
        End Property
    End Class
End Namespace
