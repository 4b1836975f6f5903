' Computes the exclusive OR of two booleans and gives an HTML help text with the matching truth
' table. Both inputs are read before any result is produced. If either read fails, the solve
' returns and nothing is written to the output for that call.
Imports System

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.GUI.HTML

Namespace BooleanOperators
    Public Class Component_XorGate
        Inherits EH_Component

        Public Sub New()
            MyBase.New("Gate Xor", "Xor", "Perform boolean exclusive disjunction (XOR gate).", "Logic", "Boolean")
        End Sub


        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_InputParamManager)
            pManager.Register_BooleanParam("A", "A", "Left hand boolean", False)
            pManager.Register_BooleanParam("B", "B", "Right hand boolean", False)
        End Sub


        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_OutputParamManager)
            pManager.Register_BooleanParam("Result", "R", "Resulting value")
        End Sub


        Protected Overrides Sub SolveInstance(ByVal iData As EH_IndexList)
            Dim bLeft As EH_Boolean = Nothing
            If Not iData.GetData(0, bLeft) Then Return

            Dim bRight As EH_Boolean = Nothing
            If Not iData.GetData(1, bRight) Then Return

            ' Xor on Boolean operands is the logical exclusive or, so True, False and False, True
            ' give True, while equal inputs give False.
            iData.SetData(0, bLeft.Value Xor bRight.Value)
        End Sub


        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Resources.Default_24x24_XOR
            End Get
        End Property


        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{DE4A0D86-2709-4564-935A-88BF4D40AF89}")
            End Get
        End Property


        Protected Overrides ReadOnly Property HelpDescription() As String
            Get
                ' The table has a heading row plus four truth-table rows. Only rows 2 and 3, where
                ' exactly one input is True, carry True in the Result column, and this must match
                ' the Xor in SolveInstance.
                Dim HTM As New EH_HtmlTable(5, 3, True)
                HTM.Content(0, 0) = "Left"
                HTM.Content(0, 1) = "Right"
                HTM.Content(0, 2) = "Result"
                HTM.Content(1, 0) = "True"
                HTM.Content(1, 1) = "True"
                HTM.Content(1, 2) = "False"
                HTM.Content(2, 0) = "True"
                HTM.Content(2, 1) = "False"
                HTM.Content(2, 2) = "True"
                HTM.Content(3, 0) = "False"
                HTM.Content(3, 1) = "True"
                HTM.Content(3, 2) = "True"
                HTM.Content(4, 0) = "False"
                HTM.Content(4, 1) = "False"
                HTM.Content(4, 2) = "False"

                ' Description comes first, then the explanatory sentence and two HTML line breaks,
                ' a line feed, and the table produced by FormatHtml.
                Return Description + " One and only one input must be True for the result to be True.<BR><BR> " + vbLf + HTM.FormatHtml
            End Get
        End Property
    End Class
End Namespace
