' Models a scaled Gaussian bell curve, f times exp(-(t-mean)²/(2·sdev²)) divided by sdev·√(2π),
' whose three parameters are edited through four grips. Grip 0 carries the mean and grip 1 carries
' the factor f. Grips 2 and 3 sit on the baseline one standard deviation either side of the mean.
' Internal_GripChanged keeps grips 2 and 3 mirrored about grip 0, then UpdateEquation reads the
' grips back into the fields. Read restores the fields and rebuilds the grips from them.
#Region "Using Statements"
Imports System
Imports System.Drawing
Imports System.Linq
Imports System.Runtime.InteropServices

Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Special
Imports Grasshopper.Kernel.Attributes
#End Region

Namespace Kernel.Graphs

    Public Class EH_GaussianGraph : Inherits EH_AbstractGraph
#Region "Constructors and data"
        ''' <summary>
        ''' Copies only the three parameters; grips are not copied here.
        ''' </summary>
        Protected Overrides Function CreateDerivedDuplicate() As EH_AbstractGraph
            Dim graph As New EH_GaussianGraph
            graph.mean = Me.mean
            graph.sdev = Me.sdev
            graph.f = Me.f
            Return graph
        End Function
        Sub New()
            MyBase.New("Gaussian", "Gaussian (normal) distribution")
        End Sub
#End Region

#Region "Overrides"
        Public Overrides Function ValueAt(ByVal t As Double) As Double
            ' NaN or zero sdev would make B infinite or undefined, and a zero factor gives a flat
            ' curve, so each returns 0.
            If Double.IsNaN(Me.sdev) Then Return 0.0
            If Me.sdev = 0 Then Return 0
            If Me.f = 0 Then Return 0
            ' √(2π) ≈ 2.5066, a Static local computed on the first call and kept afterwards.
            Static m As Double = Math.Sqrt(2 * Math.PI)
            Dim B As Double = 1.0 / (sdev * m)
            Dim E As Double = -1.0 * ((t - Me.mean) ^ 2 / (2 * sdev ^ 2))
            ' Example with the defaults at t = mean = 0.5, sdev = 0.1, f = 0.2: B ≈ 3.989, E = 0,
            ' so the result is ≈ 0.798.
            Return Me.f * (B * Math.E ^ E)
        End Function

        Protected Overrides Sub CreateGrips()
            ClearGrips()
            AddGrip(New EH_GraphGrip(Me.mean, 0.5, EH_GripConstraint.horizontal))
            ' Sits at a fixed x of 0.1 and is constrained vertically, so only its Y, the factor,
            ' changes.
            AddGrip(New EH_GraphGrip(0.1, Me.f, EH_GripConstraint.vertical))
            AddGrip(New EH_GraphGrip(Me.mean - Me.sdev, 0, EH_GripConstraint.horizontal))
            AddGrip(New EH_GraphGrip(Me.mean + Me.sdev, 0, EH_GripConstraint.horizontal))
        End Sub
        Protected Overrides Sub UpdateEquation()
            Me.mean = Grips(0).X
            Me.f = Grips(1).Y
            ' Abs makes the result independent of which grip is on the left; grips at 0.4 and 0.6
            ' give sdev 0.1.
            Me.sdev = 0.5 * Math.Abs(Grips(2).X - Grips(3).X)
        End Sub
        Public Overrides ReadOnly Property IsValid() As Boolean
            Get
                Return True
            End Get
        End Property
#End Region

#Region "Graph specific"
        Private mean As Double = 0.5
        Private sdev As Double = 0.1
        Private f As Double = 0.2
        Protected Overrides Sub Internal_GripChanged(ByVal grip As EH_GraphGrip, ByVal bIntermediate As Boolean)
            ' Clamps the moved grip into the unit domain before the other grips are derived from
            ' it.
            grip.LimitToUnitDomain(True, True)
            Select Case grip.Index
                Case 0 ' Mean
                    ' Keeps the half-spread of grips 2 and 3, so moving the mean carries both sdev
                    ' grips with it and leaves sdev unchanged.
                    Dim m As Double = 0.5 * (Grips(2).X - Grips(3).X)
                    Grips(2).X = Grips(0).X - m
                    Grips(3).X = Grips(0).X + m
                Case 2
                    ' Mirrors about the mean; with the mean at 0.5 and grip 2 at 0.35, grip 3 goes
                    ' to 0.65.
                    Grips(3).X = Grips(0).X + (Grips(0).X - grip.X)
                Case 3
                    Grips(2).X = Grips(0).X + (Grips(0).X - grip.X)
            End Select
            ' Runs for every grip, including grip 1, which has no Select case.
            UpdateEquation()
        End Sub
        Public Overrides ReadOnly Property GraphTypeID() As Guid
            Get
                Return New Guid("{FC8A272C-7C77-4916-90D8-926409E00B74}")
            End Get
        End Property
        Public Overrides ReadOnly Property Icon_16x16() As Drawing.Image
            Get
                Return My.Resources.Graph_Gaussian_16x16
            End Get
        End Property
#End Region

#Region "Input and output"
        ''' <summary>
        ''' These keys must match the ones Read looks up.
        ''' </summary>
        Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
            writer.SetDouble("mean", Me.mean)
            writer.SetDouble("sdev", Me.sdev)
            writer.SetDouble("factor", Me.f)
            Return True
        End Function
        Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
            ClearGrips()
            Me.mean = reader.GetDouble("mean")
            Me.sdev = reader.GetDouble("sdev")
            Me.f = reader.GetDouble("factor")
            ' Rebuilds the grips from the values just read, so their positions match the loaded
            ' equation.
            CreateGrips()
            Return True
        End Function
#End Region
    End Class


End Namespace
