' Two components repeat the items of an input list a given number of times into a single output.
' The obsolete variant always appends whole copies of the list. Component_DuplicateData reads an
' extra Boolean that chooses between repeating the list as a block and repeating each item in
' place. Both read the count before the list and stop without output when an input is missing, the
' count is negative or the list is empty.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.GUI.HTML

Namespace ArrayComponents
  Public Class Component_DuplicateData_OBSOLETE
    Inherits EH_Component

    Public Sub New()
      MyBase.New("Duplicate data [OBSOLETE]", "Dup", "Duplicates some data a number of times", "Logic", "Sets")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
      pManager.Register_GenericParam("Data", "D", "The data to duplicate", True)
      pManager.Register_IntegerParam("Number", "N", "Number of times to duplicate the data", False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
      pManager.Register_GenericParam("Data", "D", "The duplicated data")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)

      ' The MinValue start is overwritten when GetData succeeds, and the method returns when it
      ' fails, so the starting value is never used as a count.
      Dim N As Integer = Integer.MinValue
      If Not iData.GetData(Of Integer)(1, N) Then Return
      ' A negative count is reported as an error. Zero passes this check and produces no output,
      ' because the outer loop then does not run.
      If N < 0 Then AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Cannot make a negative number of copies.") : Return

      Dim Data As New List(Of Object)
      If Not iData.GetDataList(Of Object)(0, Data) Then Return
      If Data.Count = 0 Then Return

      Dim D, I As Integer
      ' The outer loop counts copies and the inner loop walks the list, so Data {A, B} with N = 2
      ' emits A, B, A, B.
      For I = 1 To N
        For D = 0 To Data.Count - 1
          iData.SetData(0, Data(D))
        Next
      Next

    End Sub

    Public Overrides ReadOnly Property Icon_24x24 As System.Drawing.Bitmap
      Get
        Return Nothing
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{E6E344AA-F45B-43d5-A2D9-9CF8E8E608DC}")
      End Get
    End Property

    Public Overrides ReadOnly Property ExposeInUI As Boolean
      Get
        Return False
      End Get
    End Property

  End Class

  Public Class Component_DuplicateData
    Inherits EH_Component

    Public Sub New()
      MyBase.New("Duplicate Data", "Dup", "Duplicate data a predefined number of times.", "Logic", "Sets")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
      pManager.Register_GenericParam("Data", "D", "Data to duplicate", True)
      pManager.Register_IntegerParam("Number", "N", "Number of duplicates", False)
      pManager.Register_BooleanParam("Order", "O", "Retain list order", True, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)
      pManager.Register_GenericParam("Data", "D", "Duplicated data")
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)

      Dim n As EH_Integer = Nothing
      If Not iData.GetData(Of EH_Integer)(1, n) Then Return
      ' A negative count ends this solve with no runtime message, unlike the obsolete class above.
      If n.Value < 0 Then Return

      Dim b As EH_Boolean = Nothing
      If Not iData.GetData(Of EH_Boolean)(2, b) Then Return

      Dim U As New List(Of EH_Object)
      If Not iData.GetDataList(Of EH_Object)(0, U) Then Return
      If U.Count = 0 Then Return

      ' When Order is True, whole copies of the list are appended. Otherwise each item is emitted
      ' n times before the next one, so {A, B} with n = 2 gives A, B, A, B in the first case and
      ' A, A, B, B in the second.
      If b Then
        For I As Integer = 1 To n.Value
          For Each u0 As EH_Object In U
            iData.SetData(0, u0)
          Next
        Next
      Else
        For Each u0 As EH_Object In U
          For I As Integer = 1 To n.Value
            iData.SetData(0, u0)
          Next
        Next
      End If

    End Sub

    Public Overrides ReadOnly Property Icon_24x24 As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_DuplicateNTimes
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{DD8134C0-109B-4012-92BE-51D843EDFFF7}")
      End Get
    End Property

    Protected Overrides ReadOnly Property HelpDescription As String
      Get
        Return Me.Description & " Data can be duplicated in two ways, either copies of the list are appended at the end until the number of copies has been " & _
          "reached, or each item is duplicated a number of times before moving on to the next item.<BR><BR>" & vbCrLf & _
          "An example of a Duplicate operation which retains list order. Input: <BR><BR>" & vbCrLf & _
          "List = {<i>A, B, C</i>} <BR><BR>" & vbCrLf & _
          "Output:<BR><BR>" & vbCrLf & _
          "List = {<i>A, B, C, A, B, C, A, B, C</i>}<BR><BR>" & vbCrLf & _
          "An example of a Duplicate operation which does not retain list order. Input: <BR><BR>" & vbCrLf & _
          "List = {<i>A, B, C</i>} <BR><BR>" & vbCrLf & _
          "Output:<BR><BR>" & vbCrLf & _
          "List = {<i>A, A, A, B, B, B, C, C, C</i>}<BR><BR>"
      End Get
    End Property

  End Class

End Namespace
