' Computes the NOR of two booleans and provides an HTML help text with its truth table. Each solve
' reads both inputs, stops without output if either cannot be read, and writes the negated OR to
' the single output.
Imports System

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.GUI.HTML

Namespace BooleanOperators
    Public Class Component_NorGate
        Inherits EH_Component

        Public Sub New()
            MyBase.New("Gate Nor", "Nor", "Perform boolean joint denial (NOR gate).", "Logic", "Boolean")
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

            ' The OR is taken first and then negated, so the output is True only for False, False;
            ' any True input gives False.
            iData.SetData(0, Not (bLeft.Value Or bRight.Value))
        End Sub


        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Resources.Default_24x24_NOR
            End Get
        End Property


        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{548177C2-D1DB-4172-B667-BEC979E2D38B}")
            End Get
        End Property


        Protected Overrides ReadOnly Property HelpDescription() As String
            Get
                ' Row 0 holds the column headings and rows 1 to 4 list the four input
                ' combinations, which gives the 5 by 3 size. The Result column must be kept in
                ' step with SolveInstance if that logic changes.
                Dim HTM As New EH_HtmlTable(5, 3, True)
                HTM.Content(0, 0) = "Left"
                HTM.Content(0, 1) = "Right"
                HTM.Content(0, 2) = "Result"
                HTM.Content(1, 0) = "True"
                HTM.Content(1, 1) = "True"
                HTM.Content(1, 2) = "False"
                HTM.Content(2, 0) = "True"
                HTM.Content(2, 1) = "False"
                HTM.Content(2, 2) = "False"
                HTM.Content(3, 0) = "False"
                HTM.Content(3, 1) = "True"
                HTM.Content(3, 2) = "False"
                HTM.Content(4, 0) = "False"
                HTM.Content(4, 1) = "False"
                HTM.Content(4, 2) = "True"

                ' The help text is the component's Description followed by an extra sentence, two
                ' HTML line breaks, a line feed and the formatted table.
                Return Description + " This is an inverse OR gate.<BR><BR> " + vbLf + HTM.FormatHtml
            End Get
        End Property
    End Class
End Namespace
