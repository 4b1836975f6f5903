' Defines Boolean logic gate components: two-input AND, OR and NAND, three-input AND and OR, and a
' one-input NOT. Each SolveInstance fetches its inputs in index order, returns with no output as
' soon as one fetch fails, and writes the combined Value to its single output. The two-input AND,
' OR and NAND gates also build an HTML truth table for their help text, with a header row followed
' by the four input combinations.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.GUI.HTML

Namespace BooleanOperators
  Public Class Component_AndGate
    Inherits EH_Component

    Public Sub New()
      MyBase.New("Gate And", "And", "Perform boolean conjunction (AND gate).", "Logic", "Boolean")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
      pManager.Register_BooleanParam("A", "A", "Left hand boolean", False)
      pManager.Register_BooleanParam("B", "B", "Right hand boolean", False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
      pManager.Register_BooleanParam("Result", "R", "Resulting value")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)

      ' Both operands must be read before anything is combined, so a result appears only when A
      ' and B both have data.
      Dim left As EH_Boolean = Nothing : If Not iData.GetData(Of EH_Boolean)(0, left) Then Return
      Dim right As EH_Boolean = Nothing : If Not iData.GetData(Of EH_Boolean)(1, right) Then Return

      ' Value unwraps each EH_Boolean, so True And False gives False, matching row 2 of the help
      ' table.
      iData.SetData(0, left.Value And right.Value)

    End Sub

    Public Overrides ReadOnly Property Icon_24x24 As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_AND
      End Get
    End Property

    ''' <summary>
    ''' Each gate class returns its own constant GUID, which serves as the component's identity, so
    ''' no two classes here share one.
    ''' </summary>
    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{28F35E12-CD50-4bce-B036-695C2A3D04DA}")
      End Get
    End Property

    Protected Overrides ReadOnly Property HelpDescription As String
      Get
        ' The table has 5 rows and 3 columns. Row 0 holds the column titles, and rows 1 to 4 list
        ' every combination of Left and Right with the result the gate computes.
        Dim HTML As New EH_HtmlTable(5, 3, True)
        HTML.Content(0, 0) = "Left" : HTML.Content(0, 1) = "Right" : HTML.Content(0, 2) = "Result"
        HTML.Content(1, 0) = "True" : HTML.Content(1, 1) = "True" : HTML.Content(1, 2) = "True"
        HTML.Content(2, 0) = "True" : HTML.Content(2, 1) = "False" : HTML.Content(2, 2) = "False"
        HTML.Content(3, 0) = "False" : HTML.Content(3, 1) = "True" : HTML.Content(3, 2) = "False"
        HTML.Content(4, 0) = "False" : HTML.Content(4, 1) = "False" : HTML.Content(4, 2) = "False"
        ' FormatHtml produces the table markup, which is appended after the description and a line
        ' break; the table is rebuilt each time the property is read.
        Return Me.Description & " Both inputs need to be True for the result to be True.<BR><BR> " & vbCrLf & HTML.FormatHtml()
      End Get
    End Property

  End Class

  Public Class Component_TernaryAndGate
    Inherits EH_Component

    Public Sub New()
      MyBase.New("Gate And Ternary", "And", "Perform ternary boolean conjunction (AND gate).", "Logic", "Boolean")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
      pManager.Register_BooleanParam("A", "A", "First boolean", False)
      pManager.Register_BooleanParam("B", "B", "Second boolean", False)
      pManager.Register_BooleanParam("C", "C", "Third boolean", False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
      pManager.Register_BooleanParam("Result", "R", "Resulting value")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
      ' The inputs are read in the order A, B, C, and a missing A ends the solve before B and C
      ' are read.
      Dim A As EH_Boolean = Nothing : If Not iData.GetData(Of EH_Boolean)(0, A) Then Return
      Dim B As EH_Boolean = Nothing : If Not iData.GetData(Of EH_Boolean)(1, B) Then Return
      Dim C As EH_Boolean = Nothing : If Not iData.GetData(Of EH_Boolean)(2, C) Then Return

      ' With A = True, B = True and C = False the chained And gives False; only three True inputs
      ' give True.
      iData.SetData(0, A.Value And B.Value And C.Value)
    End Sub

    Public Overrides ReadOnly Property Icon_24x24 As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_TernaryAND
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{C1364962-87DD-4a6d-901A-E5B170E5EF9E}")
      End Get
    End Property

  End Class

  Public Class Component_OrGate
    Inherits EH_Component

    Public Sub New()
      MyBase.New("Gate Or", "Or", "Perform boolean disjunction (OR gate).", "Logic", "Boolean")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
      pManager.Register_BooleanParam("A", "A", "Left hand boolean", False)
      pManager.Register_BooleanParam("B", "B", "Right hand boolean", False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
      pManager.Register_BooleanParam("Result", "R", "Resulting value")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)

      Dim left As EH_Boolean = Nothing : If Not iData.GetData(Of EH_Boolean)(0, left) Then Return
      Dim right As EH_Boolean = Nothing : If Not iData.GetData(Of EH_Boolean)(1, right) Then Return

      ' Or gives True when either value is True, so the only False case is both inputs False, the
      ' last row of the table below.
      iData.SetData(0, left.Value Or right.Value)

    End Sub

    Public Overrides ReadOnly Property Icon_24x24 As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_OR
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{EB3C8610-85B9-4593-A366-52550E8305B7}")
      End Get
    End Property

    Protected Overrides ReadOnly Property HelpDescription As String
      Get
        ' The layout matches the AND table, but rows 2 and 3 are True here because a single True
        ' input is enough.
        Dim HTML As New EH_HtmlTable(5, 3, True)
        HTML.Content(0, 0) = "Left" : HTML.Content(0, 1) = "Right" : HTML.Content(0, 2) = "Result"
        HTML.Content(1, 0) = "True" : HTML.Content(1, 1) = "True" : HTML.Content(1, 2) = "True"
        HTML.Content(2, 0) = "True" : HTML.Content(2, 1) = "False" : HTML.Content(2, 2) = "True"
        HTML.Content(3, 0) = "False" : HTML.Content(3, 1) = "True" : HTML.Content(3, 2) = "True"
        HTML.Content(4, 0) = "False" : HTML.Content(4, 1) = "False" : HTML.Content(4, 2) = "False"
        Return Me.Description & " Only a single input has to be True for the result to be True.<BR><BR> " & vbCrLf & HTML.FormatHtml()
      End Get
    End Property

  End Class

  Public Class Component_TernaryOrGate
    Inherits EH_Component

    Public Sub New()
      MyBase.New("Gate Or Ternary", "Or", "Perform ternary boolean disjunction (Or gate).", "Logic", "Boolean")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
      pManager.Register_BooleanParam("A", "A", "First boolean", False)
      pManager.Register_BooleanParam("B", "B", "Second boolean", False)
      pManager.Register_BooleanParam("C", "C", "Third boolean", False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
      pManager.Register_BooleanParam("Result", "R", "Resulting value")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
      Dim A As EH_Boolean = Nothing : If Not iData.GetData(Of EH_Boolean)(0, A) Then Return
      Dim B As EH_Boolean = Nothing : If Not iData.GetData(Of EH_Boolean)(1, B) Then Return
      Dim C As EH_Boolean = Nothing : If Not iData.GetData(Of EH_Boolean)(2, C) Then Return

      ' For the chained Or, A = False, B = False and C = True give True; three False inputs give
      ' the only False result.
      iData.SetData(0, A.Value Or B.Value Or C.Value)
    End Sub

    Public Overrides ReadOnly Property Icon_24x24 As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_TernaryOr
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{55104772-8096-4ffc-A78A-30E36191ACE2}")
      End Get
    End Property
  End Class

  Public Class Component_NotGate
    Inherits EH_Component

    Public Sub New()
      MyBase.New("Gate Not", "Not", "Perform boolean negation (NOT gate).", "Logic", "Boolean")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
      pManager.Register_BooleanParam("A", "A", "Boolean value", False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
      pManager.Register_BooleanParam("Result", "R", "Inverse of {A}")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)

      ' With a single input, this gate produces no output only when A is missing.
      Dim oValue As EH_Boolean = Nothing : If Not iData.GetData(Of EH_Boolean)(0, oValue) Then Return

      ' Not flips the unwrapped value: True gives False and False gives True.
      iData.SetData(0, Not oValue.Value)

    End Sub

    Public Overrides ReadOnly Property Icon_24x24 As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_NOT
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{CB2C7D3C-41B4-4c6d-A6BD-9235BD2851BB}")
      End Get
    End Property

  End Class

  Public Class Component_NandGate
    Inherits EH_Component

    Public Sub New()
      MyBase.New("Gate Nand", "Nand", "Perform boolean alternative denial (NAND gate).", "Logic", "Boolean")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
      pManager.Register_BooleanParam("A", "A", "Left hand boolean", False)
      pManager.Register_BooleanParam("B", "B", "Right hand boolean", False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
      pManager.Register_BooleanParam("Result", "R", "Resulting value")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)

      Dim left As EH_Boolean = Nothing : If Not iData.GetData(Of EH_Boolean)(0, left) Then Return
      Dim right As EH_Boolean = Nothing : If Not iData.GetData(Of EH_Boolean)(1, right) Then Return

      ' The AND is computed first and then inverted, so the output is False only when both inputs
      ' are True, as row 1 of the table shows.
      iData.SetData(0, Not (left.Value And right.Value))

    End Sub

    Public Overrides ReadOnly Property Icon_24x24 As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_NAND
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{5CA5DE6B-BC71-46c4-A8F7-7F30D7040ACB}")
      End Get
    End Property

    Protected Overrides ReadOnly Property HelpDescription As String
      Get
        ' Each Result cell is the inverse of the matching cell in the AND table.
        Dim HTML As New EH_HtmlTable(5, 3, True)
        HTML.Content(0, 0) = "Left" : HTML.Content(0, 1) = "Right" : HTML.Content(0, 2) = "Result"
        HTML.Content(1, 0) = "True" : HTML.Content(1, 1) = "True" : HTML.Content(1, 2) = "False"
        HTML.Content(2, 0) = "True" : HTML.Content(2, 1) = "False" : HTML.Content(2, 2) = "True"
        HTML.Content(3, 0) = "False" : HTML.Content(3, 1) = "True" : HTML.Content(3, 2) = "True"
        HTML.Content(4, 0) = "False" : HTML.Content(4, 1) = "False" : HTML.Content(4, 2) = "True"
        Return Me.Description & " This is an inverse AND gate.<BR><BR> " & vbCrLf & HTML.FormatHtml()
      End Get
    End Property

  End Class

End Namespace
