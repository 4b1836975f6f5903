' Single sine-wave graph whose EH_SineEquation is driven by two grips. UpdateEquation copies the
' grip positions into the equation and lets it derive its coefficients, ValueAt evaluates it, and
' GDI_GraphPath picks a sampling value from its frequency. The equation is saved in one chunk
' named Equation, and Read rebuilds the grips after restoring it.
Imports Grasshopper.Kernel.Types
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports System


Namespace Kernel.Graphs
  Public Class EH_SineGraph
    Inherits EH_AbstractGraph

    Public Sub New()
      MyBase.New("Sine", "Sine wave distribution")
    End Sub

    ''' <summary>
    ''' Copies the coefficients and the grip coordinates field by field instead of recomputing the
    ''' coefficients from the grips.
    ''' </summary>
    Protected Overrides Function CreateDerivedDuplicate() As EH_AbstractGraph
      Dim rec As New EH_SineGraph()
      rec.m_eq.amplitude = Me.m_eq.amplitude
      rec.m_eq.frequency = Me.m_eq.frequency
      rec.m_eq.offset = Me.m_eq.offset
      rec.m_eq.shift = Me.m_eq.shift
      rec.m_eq.X0 = Me.m_eq.X0
      rec.m_eq.Y0 = Me.m_eq.Y0
      rec.m_eq.X1 = Me.m_eq.X1
      rec.m_eq.Y1 = Me.m_eq.Y1
      Return rec
    End Function

    Public Overrides Function ValueAt(ByVal t As Double) As Double
      Return (Me.m_eq.ValueAt(t))
    End Function

    Protected m_eq As EH_SineEquation

    ''' <summary>
    ''' Creates a default equation only if none exists, then places the two grips at the equation's
    ''' stored points.
    ''' </summary>
    Protected Overrides Sub CreateGrips()
      Me.ClearGrips()
      If Me.m_eq Is Nothing Then
        Me.m_eq = New EH_SineEquation()
      End If
      Me.AddGrip(New EH_GraphGrip(Me.m_eq.X0, Me.m_eq.Y0))
      Me.AddGrip(New EH_GraphGrip(Me.m_eq.X1, Me.m_eq.Y1))
    End Sub
    Protected Overrides Sub UpdateEquation()
      Me.m_eq.X0 = Me.Grips(0).X
      Me.m_eq.Y0 = Me.Grips(0).Y
      Me.m_eq.X1 = Me.Grips(1).X
      Me.m_eq.Y1 = Me.Grips(1).Y
      Me.m_eq.SetEquationFromGrips()
    End Sub
    Public Overrides ReadOnly Property IsValid() As Boolean
      Get
        Return (Not (Double.IsNaN(Me.m_eq.frequency)))
      End Get
    End Property
    ''' <summary>
    ''' No path is produced for a NaN frequency. Otherwise the sampling value is 0.05 * width /
    ''' frequency, at least 1; width 400 with frequency 4 gives 5.
    ''' </summary>
    Public Overrides Function GDI_GraphPath(ByVal reg As System.Drawing.RectangleF) As System.Drawing.PointF()
      If Double.IsNaN(Me.m_eq.frequency) Then Return (Nothing)
      Dim accuracy As Double = 0.05 * (reg.Width / Me.m_eq.frequency)
      accuracy = Math.Max(accuracy, 1.0)
      Return (Me.EhGraphToPointArray(reg, accuracy))
    End Function

#Region " Rendering Properties "
    Public Overrides ReadOnly Property GraphTypeID() As System.Guid
      Get
        Dim id As New Guid("{7D54F77A-A866-49ed-95EB-B1F9FB25A1F1}")
        Return (id)
      End Get
    End Property
    Public Overrides ReadOnly Property Icon_16x16() As System.Drawing.Image
      Get
        Return (My.Resources.Graph_Sine_16x16)
      End Get
    End Property
#End Region

#Region " IO "
    Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
      Return (Me.m_eq.Write(writer.CreateChunk("Equation")))
    End Function
    ''' <summary>
    ''' Reads into the existing equation. A missing chunk is reported as an error and returns False
    ''' without rebuilding the grips.
    ''' </summary>
    Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
      Dim chunk As GH_IO.Serialization.GH_IReader = reader.FindChunk("Equation")
      If (Not (chunk Is Nothing)) Then
        Me.m_eq.Read(chunk)
      Else
        reader.AddMessage("Equation chunk is missing from Sine graph.", GH_IO.Serialization.GH_Message_Type.error)
        Return (False)
      End If

      Me.CreateGrips()

      Return (True)
    End Function
#End Region

  End Class

End Namespace
