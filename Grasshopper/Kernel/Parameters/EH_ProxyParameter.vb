' Parameter that carries only a Guid given at construction, stored in an EH_Guid and exposed
' through ProxyGuid. Its floating attributes are created disabled, and its ComponentGuid is always
' Guid.Empty.
Imports Grasshopper.Kernel.Attributes
Imports Grasshopper.Kernel.Types

Namespace Kernel.Parameters
  Public NotInheritable Class EH_ProxyParameter
    Inherits Grasshopper.Kernel.EH_Param(Of EH_Guid)
    Implements IEH_ProxyParameter

    Public Sub New(ByVal nUUID As Guid)
      MyBase.New(New EH_InstanceDescription("Proxy", "Proxy", "Proxy parameter", "Kernel"), False)
      Me.m_Attributes = New EH_FloatingParamAttributes(Me)
      Me.m_Attributes.Enabled = False
      Me.m_UUID.Value = nUUID
    End Sub

    Private m_UUID As New EH_Guid
    #Region " IEH_ProxyParameter "
    Public ReadOnly Property ProxyGuid() As System.Guid Implements IEH_ProxyParameter.ProxyGuid
      Get
        Return (Me.m_UUID.Value)
      End Get
    End Property
  #End Region


  #Region " Properties "

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return (Guid.Empty)
      End Get
    End Property
  #End Region

  End Class
End Namespace
