' Computes XNOR, the equality of two booleans, and supplies an HTML help text containing its truth
' table. The solve reads the left and right inputs in order, returns without output if either is
' missing, and writes one boolean result.
Imports System

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.GUI.HTML

Namespace BooleanOperators
    Public Class Component_XnorGate
        Inherits EH_Component

        Public Sub New()
            MyBase.New("Gate Xnor", "Xnor", "Perform boolean biconditional (XNOR gate).", "Logic", "Boolean")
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

            ' Comparing the two Boolean values with = yields True when both are True or both are
            ' False. Convert.ToBoolean receives a Boolean here and returns it unchanged, so it
            ' does not alter the result.
            iData.SetData(0, Convert.ToBoolean(bLeft.Value = bRight.Value))
        End Sub


        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Resources.Default_24x24_XNOR
            End Get
        End Property


        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New Guid("{B6AEDCAC-BF43-42d4-899E-D763612F834D}")
            End Get
        End Property


        Protected Overrides ReadOnly Property HelpDescription() As String
            Get
                ' The table is five rows by three columns: a heading row plus one row per input
                ' combination. Result is True in rows 1 and 4, where the inputs agree.
                Dim HTM As New EH_HtmlTable(5, 3, True)
                HTM.Content(0, 0) = "Left"
                HTM.Content(0, 1) = "Right"
                HTM.Content(0, 2) = "Result"
                HTM.Content(1, 0) = "True"
                HTM.Content(1, 1) = "True"
                HTM.Content(1, 2) = "True"
                HTM.Content(2, 0) = "True"
                HTM.Content(2, 1) = "False"
                HTM.Content(2, 2) = "False"
                HTM.Content(3, 0) = "False"
                HTM.Content(3, 1) = "True"
                HTM.Content(3, 2) = "False"
                HTM.Content(4, 0) = "False"
                HTM.Content(4, 1) = "False"
                HTM.Content(4, 2) = "True"

                ' The returned string appends a sentence, HTML breaks and a line feed to
                ' Description before the table markup.
                Return Description + " Both inputs must be identical for the result to be True. Xnor is an inverse XOR gate.<BR><BR> " + vbLf + HTM.FormatHtml
            End Get
        End Property
    End Class
End Namespace
