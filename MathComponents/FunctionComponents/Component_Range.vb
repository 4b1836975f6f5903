' Produces N+1 evenly spaced numbers across a numeric domain, both endpoints included, by sampling
' the interval at the normalised parameters 0, 1/N, ..., 1. The inputs default to the domain 0 to
' 1 and 10 steps.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Data

Imports Grasshopper.Kernel.Types

Imports RMA.OpenNURBS

Namespace FunctionComponents
    Public Class Component_Range
        Inherits Grasshopper.Kernel.EH_Component
#Region " Component Info "
        Public Sub New()
            MyBase.New("Range", "Range", _
                       "Create a range of numbers.", _
                       "Logic", "Sets")
        End Sub
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_Range
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                Return New System.Guid("{9445CA40-CC73-4861-A455-146308676855}")
            End Get
        End Property
#End Region

#Region " Input and Output "
        Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_InputParamManager)
            pManager.Register_IntervalParam("Domain", "D", "Domain of numeric range", New OnInterval(0.0, 1.0), False)
            ' With both defaults the output is 0, 0.1, ..., 1.0, eleven values in all.
            pManager.Register_IntegerParam("Steps", "N", "Number of steps", 10, False)
        End Sub
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_OutputParamManager)
            pManager.Register_DoubleParam("Range", "R", "Range of numbers")
        End Sub

#End Region

#Region " Solution "
        Protected Overrides Sub SolveInstance(ByVal iData As EH_IndexList)
            '--> Aquire Input
            Dim eh_D As EH_Interval = Nothing
            Dim eh_N As EH_Integer = Nothing

            If Not iData.GetData(Of EH_Interval)(0, eh_D) Then Return
            If Not iData.GetData(Of EH_Integer)(1, eh_N) Then Return

            '--> Validate Input
            If Not eh_D.IsValid Then Return
            ' A zero or negative step count produces no output, which also keeps the division in
            ' the loop below away from zero.
            If eh_N.Value <= 0 Then Return

            '--> Solve Instance
            Dim D As OnInterval = eh_D.Value
            ' The inclusive upper bound gives N+1 values: domain 2 to 10 with N = 4 gives 2, 4, 6,
            ' 8, 10.
            For i As Integer = 0 To eh_N.Value
                ' t runs from 0 to 1 in steps of 1/N; with N = 4 it takes 0, 0.25, 0.5, 0.75 and
                ' 1.
                Dim t As Double = CDbl(i) / CDbl(eh_N.Value)
                ' ParameterAt maps t linearly onto the domain, so a domain running from 10 down to
                ' 2 yields descending values.
                iData.SetData(0, D.ParameterAt(t))
            Next i

        End Sub
#End Region

#Region " Help "
        ''' <summary>
        ''' Extends the base description with usage guidance shown in the component's help.
        ''' </summary>
        Protected Overrides ReadOnly Property HelpDescription() As String
            Get
                Return Me.Description & " The numbers are spaced equally inside a numeric domain. Use this component if you need to create numbers between extremes. If you need control over the interval between successive numbers, you should be using the [Series] component."
            End Get
        End Property
#End Region
    End Class
End Namespace
