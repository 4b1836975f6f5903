Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System
Imports Microsoft.VisualBasic

Imports RMA.Rhino
Imports RMA.OpenNURBS
Imports RMA.OpenGL
Imports Grasshopper.GUI.Canvas
Imports Grasshopper.Kernel.Types

Namespace Kernel.Graphs
  ''' <summary>This represents a basic "grip". A 2d point centric element</summary>
  Public Class EH_GraphGrip

    Protected m_x, m_y As Double
    Protected m_i As Integer
    Protected m_c As EH_GripConstraint = EH_GripConstraint.none

    ''' <summary>Fires whenever the Grip becomes "dirty"</summary>
    Public Event GripChanged(ByVal sender As EH_GraphGrip, ByVal bIntermediate As Boolean)
    ''' <summary>This method is called whenever GripChanged Event must fire</summary>
    Public Sub OnGripChanged(ByVal bIntermediate As Boolean)
      RaiseEvent GripChanged(Me, bIntermediate)
    End Sub

    ''' <summary>Sets the index of the Grip</summary>
    Public Sub SetIndex(ByVal nIndex As Integer)
      m_i = nIndex
    End Sub
    ''' <summary>Index of Grip</summary>
    Public ReadOnly Property Index() As Integer
      Get
        Return m_i
      End Get
    End Property


    Public Sub New()
    End Sub
    Public Sub New(ByVal nX As Double, ByVal nY As Double)
      m_x = nX
      m_y = nY
    End Sub
    Public Sub New(ByVal nX As Double, ByVal nY As Double, ByVal nConstraint As EH_GripConstraint)
      m_x = nX : m_y = nY
      m_c = nConstraint
    End Sub
    ''' <summary>
    ''' Copies the index and constraint as well, so the copy compares equal to nOther until either
    ''' one changes.
    ''' </summary>
    Public Sub New(ByVal nOther As EH_GraphGrip)
      m_x = nOther.m_x
      m_y = nOther.m_y
      m_i = nOther.m_i
      m_c = nOther.m_c
    End Sub

    ''' <summary>X Coordinate of GraphGrip</summary>
    Public Property X() As Double
      Get
        Return m_x
      End Get
      Set(ByVal Value As Double)
        m_x = Value
      End Set
    End Property
    ''' <summary>Y Coordinate of GraphGrip</summary>
    Public Property Y() As Double
      Get
        Return m_y
      End Get
      Set(ByVal Value As Double)
        m_y = Value
      End Set
    End Property
    ''' <summary>Maps GraphGrip point back to a single Point structure</summary>
    Public ReadOnly Property Point() As PointF
      Get
        ' Narrowing to Single drops precision, so Point may differ slightly from X and Y.
        Return New PointF(Convert.ToSingle(m_x), Convert.ToSingle(m_y))
      End Get
    End Property

    ''' <summary>Limits GraphGrip Values between [0, 1]</summary>
    Public Sub LimitToUnitDomain(ByVal bLimitX As Boolean, ByVal bLimitY As Boolean)
      ' Max then Min clamps each value, e.g. -0.3 becomes 0 and 1.7 becomes 1. An axis is clamped
      ' only when its flag is set.
      If bLimitX Then
        m_x = Math.Max(m_x, 0.0)
        m_x = Math.Min(m_x, 1.0)
      End If
      If bLimitY Then
        m_y = Math.Max(m_y, 0.0)
        m_y = Math.Min(m_y, 1.0)
      End If
    End Sub

    ''' <summary>Constraint associated with GraphGrip.</summary>
    Public Property Constraint() As EH_GripConstraint
      Get
        Return m_c
      End Get
      Set(ByVal Value As EH_GripConstraint)
        m_c = Value
      End Set
    End Property

    ''' <summary>Compares 2 instances of EH_GraphGrip</summary>
    Public Shared Operator =(ByVal A As EH_GraphGrip, ByVal B As EH_GraphGrip) As Boolean
      ' Two null references are equal; a null and a non-null grip never are.
      If A Is Nothing Then Return If(B Is Nothing, True, False)
      If B Is Nothing Then Return False
      ' Coordinates are compared exactly, with no tolerance. The index and constraint must also
      ' match, so two grips at the same spot with different indices are unequal.
      If A.m_x <> B.m_x Then Return False
      If A.m_y <> B.m_y Then Return False
      If A.m_i <> B.m_i Then Return False
      If A.m_c <> B.m_c Then Return False
      Return True
    End Operator

    ''' <summary>Compares 2 instances of EH_GraphGrip</summary>
    Public Shared Operator <>(ByVal A As EH_GraphGrip, ByVal B As EH_GraphGrip) As Boolean
      ' Parsed as (A = B) = False, so this is the negation of the overloaded equality above, null
      ' handling included.
      Return (A = B = False)
    End Operator

  End Class

End Namespace
