' Holds a mesh face as four vertex indices and wraps it as IEH_Goo data. A triangle is stored with
' its third index repeated in the fourth slot, and IsTriangle, IsQuad and IsValid all rely on that
' convention. The face can be filled from raw indices, another face or an OpenNURBS mesh face. It
' can be stored through two serializers, and a nested proxy exposes the indices and topology for a
' property grid.
Imports System
Imports System.ComponentModel

Imports Grasshopper.GUI.Base
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Attributes

Imports RMA.OpenNURBS

Namespace Kernel.Types
  Public Class EH_MeshFace : Implements IEH_Goo
    ''' <summary>
    ''' Four slots, indices 0 to 3, which default to 0. A default-constructed face is therefore
    ''' 0,0,0,0 and reads as invalid.
    ''' </summary>
    Protected m_V(3) As Integer

#Region "constructors"
    Sub New()
      'Leave default initialisation
    End Sub
    Sub New(ByVal nA As Integer, ByVal nB As Integer, ByVal nC As Integer)
      [Set](nA, nB, nC)
    End Sub
    Sub New(ByVal nA As Integer, ByVal nB As Integer, ByVal nC As Integer, ByVal nD As Integer)
      [Set](nA, nB, nC, nD)
    End Sub
    Sub New(ByVal other As EH_MeshFace)
      [Set](other)
    End Sub
    Sub New(ByVal other As RMA.OpenNURBS.IOnMeshFace)
      [Set](other)
    End Sub
    ''' <summary>
    ''' Copies C into D, which is how a triangle is encoded. Set(1, 2, 3) stores 1, 2, 3, 3, and
    ''' IsTriangle then returns True.
    ''' </summary>
    Public Sub [Set](ByVal nA As Integer, ByVal nB As Integer, ByVal nC As Integer)
      m_V(0) = nA : m_V(1) = nB : m_V(2) = nC : m_V(3) = nC
    End Sub
    Public Sub [Set](ByVal nA As Integer, ByVal nB As Integer, ByVal nC As Integer, ByVal nD As Integer)
      m_V(0) = nA : m_V(1) = nB : m_V(2) = nC : m_V(3) = nD
    End Sub
    Public Sub [Set](ByVal iOther As EH_MeshFace)
      If (iOther Is Nothing) Then Exit Sub

      m_V(0) = iOther.m_V(0)
      m_V(1) = iOther.m_V(1)
      m_V(2) = iOther.m_V(2)
      m_V(3) = iOther.m_V(3)
    End Sub
    ''' <summary>
    ''' Copies the four vi entries of the OpenNURBS face. A null argument leaves the indices
    ''' unchanged.
    ''' </summary>
    Public Sub [Set](ByVal iOther As RMA.OpenNURBS.IOnMeshFace)
      If (iOther Is Nothing) Then Exit Sub

      m_V(0) = iOther.vi(0)
      m_V(1) = iOther.vi(1)
      m_V(2) = iOther.vi(2)
      m_V(3) = iOther.vi(3)
    End Sub
#End Region

#Region "duplication"
    Function Duplicate() As IEH_Goo Implements IEH_Goo.Duplicate
      Return DuplicateMeshFace()
    End Function
    Function DuplicateMeshFace() As EH_MeshFace
      Return New EH_MeshFace(Me)
    End Function
#End Region

#Region "proxy"
    Public Function EmitProxy() As IEH_GooProxy Implements IEH_Goo.EmitProxy
      Return New EH_MeshFaceProxy(Me)
    End Function
#End Region

#Region "topology"
    ''' <summary>
    ''' Only C and D are compared. IsQuad below is its exact complement.
    ''' </summary>
    Public Function IsTriangle() As Boolean
      Return (m_V(2) = m_V(3))
    End Function
    Public Function IsQuad() As Boolean
      Return (m_V(2) <> m_V(3))
    End Function
#End Region

#Region "validity check"
    ''' <summary>
    ''' Rejects negative indices, then requires A to differ from B, C and D, and B to differ from C
    ''' and D. C and D are not compared, so a triangle passes: 0,1,2,2 is valid, while 0,1,1,2 is
    ''' not.
    ''' </summary>
    Public ReadOnly Property IsValid() As Boolean Implements IEH_Goo.IsValid
      Get
        If (m_V(0) < 0) Then Return False
        If (m_V(1) < 0) Then Return False
        If (m_V(2) < 0) Then Return False
        If (m_V(3) < 0) Then Return False

        If (m_V(0) = m_V(1)) Then Return False
        If (m_V(0) = m_V(2)) Then Return False
        If (m_V(0) = m_V(3)) Then Return False

        If (m_V(1) = m_V(2)) Then Return False
        If (m_V(1) = m_V(3)) Then Return False

        Return True
      End Get
    End Property
#End Region

#Region "members"
    Public Property A() As Integer
      Get
        Return m_V(0)
      End Get
      Set(ByVal value As Integer)
        m_V(0) = value
      End Set
    End Property
    Public Property B() As Integer
      Get
        Return m_V(1)
      End Get
      Set(ByVal value As Integer)
        m_V(1) = value
      End Set
    End Property
    Public Property C() As Integer
      Get
        Return m_V(2)
      End Get
      Set(ByVal value As Integer)
        m_V(2) = value
      End Set
    End Property
    Public Property D() As Integer
      Get
        Return m_V(3)
      End Get
      Set(ByVal value As Integer)
        m_V(3) = value
      End Set
    End Property
#End Region

#Region "description"
    Public ReadOnly Property TypeDescription() As String Implements IEH_Goo.TypeDescription
      Get
        Return "Polygonal mesh face (triangle or quadrangle)"
      End Get
    End Property
    Public ReadOnly Property TypeName() As String Implements IEH_Goo.TypeName
      Get
        Return "Meshface"
      End Get
    End Property
#End Region

#Region "formatting"
    Public Overrides Function ToString() As String
      Return EH_DataConverter.FormatMeshFace(Me)
    End Function
#End Region

#Region "casting"
    Public Function CastFrom(ByVal source As Object) As Boolean Implements IEH_Goo.CastFrom
      Return EH_DataConverter.ToMeshFace(source, Me)
    End Function
    Public Function CastTo(Of T)(ByRef target As T) As Boolean Implements IEH_Goo.CastTo
      Return False
    End Function
#End Region

#Region "i/o"
    ''' <summary>
    ''' Writes the indices in the order A, B, C, D. Read_WRM reads them positionally in the same
    ''' order.
    ''' </summary>
    Public Function Write_WRM(ByVal iWriter As Grasshopper.Archive.IEH_ArchiveWriter) As Boolean Implements IEH_Goo.Write_WRM
      iWriter.WriteInt32(A)
      iWriter.WriteInt32(B)
      iWriter.WriteInt32(C)
      iWriter.WriteInt32(D)

      Return True
    End Function
    Function Read_WRM(ByVal iReader As Grasshopper.Archive.IEH_ArchiveReader) As Boolean Implements IEH_Goo.Read_WRM
      A = iReader.ReadInt32()
      B = iReader.ReadInt32()
      C = iReader.ReadInt32()
      D = iReader.ReadInt32()

      Return True
    End Function

    ''' <summary>
    ''' Stores each index under its own key, so Read matches entries by name, not by position.
    ''' </summary>
    Public Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean Implements IEH_Goo.Write
      writer.SetInt32("A", Me.A)
      writer.SetInt32("B", Me.B)
      writer.SetInt32("C", Me.C)
      writer.SetInt32("D", Me.D)
      Return True
    End Function
    Public Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean Implements IEH_Goo.Read
      Me.A = reader.GetInt32("A")
      Me.B = reader.GetInt32("B")
      Me.C = reader.GetInt32("C")
      Me.D = reader.GetInt32("D")
      Return True
    End Function
#End Region

#Region "proxy"
    ''' <summary>
    ''' Property-grid wrapper that edits the owner's indices directly through its A to D properties.
    ''' </summary>
    Public Class EH_MeshFaceProxy : Inherits EH_GooProxy(Of EH_MeshFace)

      Sub New(ByVal nValue As EH_MeshFace)
        MyBase.New(nValue)
      End Sub

      <RefreshProperties(RefreshProperties.All), _
       Category("Indices"), _
       Description("Index of first corner")> _
      Public Property A() As Integer
        Get
          Return m_owner.A
        End Get
        Set(ByVal value As Integer)
          ' Negative input is clamped to 0, so an index edited through the grid is never negative.
          ' Duplicates can still result and make the face invalid.
          value = Math.Max(value, 0)
          m_owner.A = value
        End Set
      End Property
      <RefreshProperties(RefreshProperties.All), _
       Category("Indices"), _
       Description("Index of second corner")> _
      Public Property B() As Integer
        Get
          Return m_owner.B
        End Get
        Set(ByVal value As Integer)
          value = Math.Max(value, 0)
          m_owner.B = value
        End Set
      End Property
      <RefreshProperties(RefreshProperties.All), _
       Category("Indices"), _
       Description("Index of third corner")> _
      Public Property C() As Integer
        Get
          Return m_owner.C
        End Get
        Set(ByVal value As Integer)
          value = Math.Max(value, 0)
          m_owner.C = value
        End Set
      End Property
      <RefreshProperties(RefreshProperties.All), _
       Category("Indices"), _
       Description("Index of fourth corner")> _
      Public Property D() As Integer
        Get
          Return m_owner.D
        End Get
        Set(ByVal value As Integer)
          value = Math.Max(value, 0)
          m_owner.D = value
        End Set
      End Property

      <RefreshProperties(RefreshProperties.All), _
       Category("Topology"), _
       Description("Index of fourth corner")> _
      Public ReadOnly Property Kind() As String
        Get
          ' Validity is checked first, so any face that fails IsValid is reported as Degenerate
          ' before triangle or quad is considered.
          If m_owner.IsValid Then
            If m_owner.IsTriangle Then
              Return "Triangle"
            Else
              Return "Quad"
            End If
          Else
            Return "Degenerate"
          End If
        End Get
      End Property
    End Class
#End Region

  End Class
End Namespace
