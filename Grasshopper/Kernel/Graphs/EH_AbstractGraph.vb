' Provides the shared base for graph functions defined over the unit domain, where a derived class
' supplies ValueAt and the draggable grips that shape it. Grips are built through the overridable
' CreateGrips, each one is wired by AddGrip to this graph's GripChanged handler, and every grip
' change is clamped and then turned into new equation parameters by UpdateEquation. PrepareForUse
' and Duplicate both rebuild the grips rather than reuse them. The rendering helpers sample a
' function over [0,1] into PointF arrays, and IntersectionEvaluate reads a curve's height at a
' given x.
Option Explicit On
Option Strict On

Imports System
Imports System.IO

Imports System.Collections
Imports System.Collections.Generic

Imports System.Drawing
Imports System.Drawing.Color

Imports RMA.OpenNURBS

Namespace Kernel.Graphs
  Public MustInherit Class EH_AbstractGraph
    Implements Graphs.IEH_Graph
    ''' <summary>
    ''' Name and description start empty, are set by the constructor and are copied onto every
    ''' duplicate.
    ''' </summary>
    Private m_name As String = String.Empty
    Private m_desc As String = String.Empty


    Protected Sub New(ByVal nName As String, ByVal nDescription As String)
      m_name = nName
      m_desc = nDescription

      ' CreateGrips is overridable, so a derived override runs here before the derived constructor
      ' body has executed. It can only rely on state that already exists at that point.
      CreateGrips()
    End Sub

#Region "Duplication management"
    Public Overridable Function Duplicate() As IEH_Graph Implements IEH_Graph.Duplicate
      ' The derived class allocates the copy, and a Nothing result is turned into an exception
      ' rather than returned.
      Dim rs As EH_AbstractGraph = Me.CreateDerivedDuplicate()
      If rs Is Nothing Then Throw New Exception("Graph duplication failed")

      ' The grips are rebuilt on the copy by its own CreateGrips, and the name and description are
      ' copied afterwards. CreateDerivedDuplicate therefore does not need to carry any of these.
      rs.CreateGrips()
      rs.m_name = m_name
      rs.m_desc = m_desc
      Return rs
    End Function

    ''' <summary>
    ''' Allocates a duplicate of the current instance. The duplicate must be a proper subclass of EH_Graphfunction.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>You do not need to duplicate Grips. 'Duplicate' will take care of that for you.</remarks>
    Protected MustOverride Function CreateDerivedDuplicate() As EH_AbstractGraph
#End Region

#Region "eventing"
    ''' <summary>
    ''' The grips are cleared first, so old grips lose their handlers and are not kept alongside the
    ''' new ones. UpdateEquation runs last, so the equation parameters come from the freshly built
    ''' grips.
    ''' </summary>
    Public Overridable Sub PrepareForUse() Implements IEH_Graph.PrepareForUse
      ClearGrips()
      CreateGrips()
      UpdateEquation()
    End Sub


    Public Overridable Function EmitProxyObject() As IEH_GraphProxyObject Implements IEH_Graph.EmitProxyObject
      Return New EH_GraphProxyObject(Me)
    End Function


    Public Event GraphChanged As IEH_Graph.GraphChangedEventHandler Implements IEH_Graph.GraphChanged
    ''' <summary>
    ''' Raises GraphChanged with this graph as sender and passes bIntermediate through unchanged.
    ''' </summary>
    Public Sub OnGraphChanged(ByVal bIntermediate As Boolean)
      RaiseEvent GraphChanged(Me, bIntermediate)
    End Sub
#End Region

#Region "Properties"
    Public ReadOnly Property Name() As String Implements IEH_Graph.Name
      Get
        Return m_name
      End Get
    End Property

    Public ReadOnly Property Description() As String Implements IEH_Graph.Description
      Get
        Return m_desc
      End Get
    End Property

    Public MustOverride ReadOnly Property GraphTypeID() As Guid Implements IEH_Graph.GraphTypeID
    Public MustOverride ReadOnly Property Icon_16x16() As Image Implements IEH_Graph.Icon_16x16
    Public MustOverride ReadOnly Property IsValid() As Boolean Implements IEH_Graph.IsValid
#End Region

#Region "IO"
    Public MustOverride Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean Implements IEH_Graph.Write
    Public MustOverride Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean Implements IEH_Graph.Read
#End Region

#Region "value"
    Public MustOverride Function ValueAt(ByVal t As Double) As Double Implements IEH_Graph.ValueAt

    ''' <summary>
    ''' A vertical line is placed at x = offset, running from y = -100 to 100, and intersected with
    ''' C. The y of the first event's point A is returned, or NaN when there is no intersection.
    ''' Offsets at or beyond 0 and 1 skip the intersection and return the y of the matching curve
    ''' end. For example, offset 0.25 builds the line (0.25,-100)-(0.25,100).
    ''' </summary>
    Protected Shared Function IntersectionEvaluate(ByVal C As IOnCurve, ByVal offset As Double) As Double
      If offset <= 0.0 Then Return C.PointAtStart.y
      If offset >= 1.0 Then Return C.PointAtEnd.y

      ' These Static locals are created once and reused by every call to this shared function.
      Static L As New OnLine()
      Static arr As New ArrayOnX_EVENT()

      L.from.Set(offset, -100.0, 0.0)
      L.to.Set(offset, 100.0, 0.0)

      ' The event array is emptied before the intersection so that events left from an earlier
      ' call cannot be read as results.
      arr.Destroy()
      C.IntersectCurve(New OnLineCurve(L), arr)

      Dim rs As Double
      If arr.Count = 0 Then
        Return Double.NaN
      Else
        rs = arr.First.m_pointA(0).y
      End If

      arr.Destroy()
      Return rs
    End Function

    Public Overridable Function ApproximateLength() As Double Implements IEH_Graph.ApproximateLength
      Return 1.0
    End Function
#End Region

#Region "Grips"
    ''' <summary>
    ''' Evaluation_Start should contain code that converts the generic Grips into Function specific parameter values.
    ''' </summary>
    ''' <remarks>This function is called immediately before the grips are converted.</remarks>
    Protected Overridable Sub UpdateEquation()
    End Sub

    ''' <summary>
    ''' Grips returns this live list itself. Grips added to it directly get neither the index
    ''' assignment nor the change handler that AddGrip provides.
    ''' </summary>
    Private m_grips As New List(Of EH_GraphGrip)
    Public ReadOnly Property Grips() As System.Collections.Generic.List(Of EH_GraphGrip) Implements IEH_Graph.Grips
      Get
        Return m_grips
      End Get
    End Property

    Protected Sub AddGrip(ByVal Grip As EH_GraphGrip)
      ' The index is taken before the add, so it equals the grip's position in the list: the first
      ' grip gets 0, the second 1.
      Grip.SetIndex(m_grips.Count)
      m_grips.Add(Grip)

      AddHandler Grip.GripChanged, AddressOf GripChanged
    End Sub
    Protected Sub ClearGrips()
      ' Handlers are detached before the list is cleared, so discarded grips no longer call back
      ' into this graph.
      For Each grip As EH_GraphGrip In m_grips
        RemoveHandler grip.GripChanged, AddressOf GripChanged
      Next

      m_grips.Clear()
    End Sub
    Protected Overridable Sub CreateGrips()
    End Sub

    ''' <summary>
    ''' Forwards grip events to the overridable Internal_GripChanged, because the handler that
    ''' AddGrip and ClearGrips attach and detach must stay one fixed private method.
    ''' </summary>
    Private Sub GripChanged(ByVal sender As EH_GraphGrip, ByVal bIntermediate As Boolean)
      Internal_GripChanged(sender, bIntermediate)
    End Sub
    Protected Overridable Sub Internal_GripChanged(ByVal grip As EH_GraphGrip, ByVal bIntermediate As Boolean)
      ' The grip is limited before UpdateEquation runs, so the parameters are computed from the
      ' limited position.
      grip.LimitToUnitDomain(True, True)
      UpdateEquation()
    End Sub
#End Region

#Region "Graph"
    ''' <summary>
    ''' This function is called when the graph changes its appearance.
    ''' </summary>
    Public Overridable Sub ClearCaches() Implements IEH_Graph.ClearCaches
    End Sub

    ''' <summary>
    ''' Compute an approximated graph path for the current parameters.
    ''' </summary>
    ''' <param name="reg">Destination area.</param>
    ''' <returns>A valid graph path assuming 2 pixels/unit.</returns>
    Public Overridable Function GDI_GraphPath(ByVal reg As RectangleF) As PointF() Implements IEH_Graph.GDI_GraphPath
      ' Samples the function at one point for every 2 pixels of the region's width.
      Return Me.EhGraphToPointArray(reg, 2.0)
    End Function

    Protected Delegate Function EH_Evaluator(ByVal t As Double) As Double
    ''' <summary>
    ''' The number of samples per unit is reg.Width / pix_accuracy, and t steps from 0 to just past
    ''' 1 so rounding cannot drop the last sample. With a width of 200 and an accuracy of 2, the
    ''' step is 0.01 and t runs 0, 0.01, and so on up to about 1.0, giving about 101 points.
    ''' </summary>
    Protected Function EhGraphToPointArray(ByVal reg As RectangleF, ByVal pix_accuracy As Double) As PointF()
      Dim pts As New List(Of PointF)

      Dim ptCount As Double = reg.Width / pix_accuracy
      Dim t_step As Double = 1 / ptCount
      Dim p As Double
      For t As Double = 0 To 1 + 0.5 * t_step Step t_step
        p = Me.ValueAt(t)
        ' A NaN value is replaced with -1, so every sampled t still yields a point.
        If Double.IsNaN(p) Then p = -1
        pts.Add(New PointF(CType(t, Single), CType(p, Single)))
      Next

      ' The loop always runs at least once, for t = 0, so the list has a last point. If
      ' accumulated rounding left that point more than 0.001 away from t = 1, an exact sample at 1
      ' is appended.
      Dim pt As PointF = pts(pts.Count - 1)
      If Math.Abs(pt.X - 1.0) > 0.001 Then
        p = Me.ValueAt(1.0)
        If Double.IsNaN(p) Then p = -1
        pts.Add(New PointF(1, CType(p, Single)))
      End If

      Return pts.ToArray
    End Function

    ''' <summary>
    ''' Performs the same sampling, NaN handling and end-point check as the instance overload, but
    ''' evaluates the supplied delegate instead of ValueAt.
    ''' </summary>
    Protected Shared Function EhGraphToPointArray( _
      ByVal reg As RectangleF, _
      ByVal pix_accuracy As Double, _
      ByVal eval As EH_Evaluator _
      ) As PointF()
      Dim pts As New List(Of PointF)

      Dim ptCount As Double = reg.Width / pix_accuracy
      Dim t_step As Double = 1.0 / ptCount
      Dim p As Double
      For t As Double = 0 To 1.0 + 0.5 * t_step Step t_step
        p = eval(t)
        If Double.IsNaN(p) Then p = -1
        pts.Add(New PointF(CType(t, Single), CType(p, Single)))
      Next

      Dim pt As PointF = pts(pts.Count - 1)
      If Math.Abs(pt.X - 1.0) > 0.001 Then
        p = eval(1.0)
        If Double.IsNaN(p) Then p = -1
        pts.Add(New PointF(1, CType(p, Single)))
      End If

      Return pts.ToArray
    End Function


    ''' <summary>
    ''' Computes a valid point list from the supplied IOnCurve, for rendering purposes.
    ''' </summary>
    ''' <param name="Crv">A valid IOnCurve return value.</param>
    ''' <returns>A valid PointF[] on success or a null reference on failure.</returns>
    Protected Shared Function OnCurveToPointFArray(ByVal Crv As IOnCurve, _
                                            ByVal dest As RectangleF) As PointF()
      If Crv Is Nothing Then Return Nothing

      Dim pt As On3dPoint
      Dim pt2d As PointF
      Dim pts As New List(Of PointF)
      Dim t_dash As Double
      ' The step is the smaller of 0.01 per span and one pixel of the destination width. For a
      ' curve with 4 spans and a width of 300, min(0.0025, 0.00333) gives 0.0025, or about 401
      ' points.
      Dim t_step As Double = Math.Min(0.01 / Crv.SpanCount, 1.0 / dest.Width)

      For t As Double = 0 To 1.0 + 0.5 * t_step Step t_step
        ' The normalized t is mapped into the curve's own domain before evaluation, and only x and
        ' y of each point are kept.
        t_dash = Crv.Domain.ParameterAt(t)
        pt = Crv.PointAt(t_dash)
        pt2d = New PointF(CType(pt.x, Single), CType(pt.y, Single))
        pts.Add(pt2d)
      Next

      Return pts.ToArray
    End Function


    ''' <summary>
    ''' Draws post render objects. This is usually called immediately after the grips have been painted.
    ''' </summary>
    ''' <param name="g">Valid hardware graphics context. You may modify the graphics state.</param>
    ''' <param name="cnt">Source container.</param>
    Public Overridable Sub Draw_PostRenderGraph(ByVal g As Graphics, ByVal cnt As EH_GraphContainer) Implements IEH_Graph.Draw_PostRenderGraph
    End Sub
    ''' <summary>
    ''' The post-render hooks do nothing by default. Derived graphs override the ones they need.
    ''' </summary>
    Public Overridable Sub Draw_PostRenderGrid(ByVal g As Graphics, ByVal cnt As EH_GraphContainer) Implements IEH_Graph.Draw_PostRenderGrid
    End Sub
    Public Overridable Sub Draw_PostRenderGrip(ByVal g As Graphics, ByVal cnt As EH_GraphContainer, ByVal index As Integer) Implements IEH_Graph.Draw_PostRenderGrip
    End Sub
    Public Overridable Sub Draw_PostRenderTags(ByVal g As Graphics, ByVal cnt As EH_GraphContainer) Implements IEH_Graph.Draw_PostRenderTags
    End Sub

    ''' <summary>
    ''' Draws Pre Render objects. This is usually called before the grips and graph path have been painted
    ''' but after the graph background has been painted.
    ''' </summary>
    ''' <param name="g"></param>
    ''' <param name="cnt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function Draw_PreRenderGraph( _
      ByVal g As System.Drawing.Graphics, _
      ByVal cnt As EH_GraphContainer _
      ) As EH_GraphDrawInstruction Implements IEH_Graph.Draw_PreRenderGraph

      ' Returning none by default leaves the caller's normal drawing of the graph unchanged.
      Return EH_GraphDrawInstruction.none
    End Function


    Public Overridable Function Draw_PreRenderGrid( _
      ByVal g As System.Drawing.Graphics, _
      ByVal cnt As EH_GraphContainer _
      ) As EH_GraphDrawInstruction Implements IEH_Graph.Draw_PreRenderGrid

      Return EH_GraphDrawInstruction.none
    End Function


    Public Overridable Function Draw_PreRenderGrip( _
      ByVal g As System.Drawing.Graphics, _
      ByVal cnt As EH_GraphContainer, _
      ByVal index As Integer _
      ) As EH_GraphDrawInstruction Implements IEH_Graph.Draw_PreRenderGrip

      Return EH_GraphDrawInstruction.none
    End Function

    Public Overridable Function Draw_PreRenderTags( _
      ByVal g As System.Drawing.Graphics, _
      ByVal cnt As EH_GraphContainer _
      ) As EH_GraphDrawInstruction Implements IEH_Graph.Draw_PreRenderTags

      Return EH_GraphDrawInstruction.none
    End Function
#End Region

  End Class
End Namespace
