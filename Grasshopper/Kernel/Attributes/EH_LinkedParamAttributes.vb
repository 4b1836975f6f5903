' Attributes for a parameter nested under a parent's attributes. They hold the parameter as owner,
' name themselves from the top-level owner's nickname and their own, and draw the connections from
' the parameter's sources.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Attributes

Imports Grasshopper.GUI
Imports Grasshopper.GUI.Canvas


Namespace Kernel.Attributes
Public Class EH_LinkedParamAttributes
  Inherits EH_Attributes

  ''' <summary>
  ''' Typed as a parameter so Render can read SourceCount and Sources, while Owner exposes it only
  ''' as a definition object.
  ''' </summary>
  Protected m_Owner As IEH_Param

  Public Sub New(ByVal nParam As IEH_Param, ByVal nParent As IEH_Attributes)
    Debug.Assert(Not nParam Is Nothing, "Constructor called with a Null reference")
    Debug.Assert(Not nParent Is Nothing, "Constructor called with a Null reference")

    Me.Parent = nParent
    m_Owner = nParam
  End Sub

  Public Overrides Property Owner() As IEH_DefinitionObject
    Get
      Return m_Owner
    End Get
    Set(ByVal value As IEH_DefinitionObject)
      Debug.Assert(Not value Is Nothing, "EH_LinkedParameterAttributes cannot be set to a Null reference")
      Debug.Assert(TypeOf value Is IEH_Param, "Cannot assign a non-parameter object to a LinkedParameterAttributes instance")
      m_Owner = value
    End Set
  End Property

  Public Overrides Function Duplicate() As Grasshopper.Kernel.IEH_Attributes
    Dim dup As EH_LinkedParamAttributes

    ' The copy shares the same owner parameter rather than a new one.
    dup = New EH_LinkedParamAttributes(m_Owner, runtime_parent)
    dup.CopyDefaultData(Me)

    Duplicate = dup
  End Function

  Public Overrides ReadOnly Property PathName() As String
    Get
      ' For a top-level nickname Crv and a parameter nickname A, this yields Crv.A.
      Return String.Format("{0}.{1}", GetTopLevel.Owner.NickName, Owner.NickName)
    End Get
  End Property

  ' ------------------------------------------------------------------------------
  '  RENDER
  ' ------------------------------------------------------------------------------
  Public Overrides Sub Render(ByVal iCanvas As EH_Canvas, ByVal iChannel As GUI.Canvas.EH_CanvasChannel)

    Select Case iChannel

      Case EH_CanvasChannel.Wires

        ' Only the Wires channel draws anything, and a parameter without sources draws nothing.
        If m_Owner.SourceCount > 0 Then RenderConnections(iCanvas.Painter, m_Owner.Sources)

    End Select

  End Sub


End Class
End Namespace
