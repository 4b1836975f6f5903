' Outputs True when at least two of three boolean inputs are True, and False otherwise. The three
' inputs are read in order, and the solve returns early, writing nothing, if any of them cannot be
' read. The result is computed from the pairwise conjunctions of the inputs.
Imports System

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.GUI.HTML

Namespace BooleanOperators
    Public Class Component_BooleanMajorityVote
        Inherits EH_Component


        Public Sub New()
            MyBase.New("Gate Majority", "Vote", "Calculates the majority vote among three booleans.", "Logic", "Boolean")
        End Sub


        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_InputParamManager)
            pManager.Register_BooleanParam("A", "A", "First boolean", False)
            pManager.Register_BooleanParam("B", "B", "Second boolean", False)
            pManager.Register_BooleanParam("C", "C", "Third boolean", False)
        End Sub


        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_OutputParamManager)
            pManager.Register_BooleanParam("Result", "R", "Average value")
        End Sub


        Protected Overrides Sub SolveInstance(ByVal iData As EH_IndexList)
            Dim bA As EH_Boolean = Nothing
            If Not iData.GetData(0, bA) Then Return

            Dim bB As EH_Boolean = Nothing
            If Not iData.GetData(1, bB) Then Return

            Dim bC As EH_Boolean = Nothing
            If Not iData.GetData(2, bC) Then Return


            ' Any pair that is both True is enough, so the three pairwise And terms cover every
            ' majority case. For A=True, B=False, C=True only A And C holds, so the output is
            ' True. A single True input leaves every pair False, so the output is False.
            If (bA.Value And bB.Value) Or (bA.Value And bC.Value) Or (bB.Value And bC.Value) Then
                iData.SetData(0, True)
            Else
                iData.SetData(0, False)
            End If

        End Sub


        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Resources.Default_24x24_TernaryMajorityVote
            End Get
        End Property


        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{78669F9C-4FEA-44fd-AB12-2A69EEEC58DE}")
            End Get
        End Property
    End Class
End Namespace
