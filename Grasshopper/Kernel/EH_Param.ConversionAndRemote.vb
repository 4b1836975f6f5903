Imports Grasshopper.Kernel.Types

Namespace Kernel

  Partial Public MustInherit Class EH_Param(Of T As Types.IEH_Goo)

#Region "data conversion"
    ''' <summary>
    ''' Converts any value to T: a T is returned as it is, goo is asked to cast itself to T, and
    ''' anything else is offered to a new T through CastFrom. Returns Nothing when no conversion works.
    ''' </summary>
    Protected Function Cast_Object(ByVal data As Object) As T
      If data Is Nothing Then Return Nothing
      If TypeOf data Is T Then Return DirectCast(data, T)

      ' A conversion that throws counts as a failed one.
      Try
        If TypeOf data Is IEH_Goo Then
          Dim target As T = Nothing
          If DirectCast(data, IEH_Goo).CastTo(Of T)(target) AndAlso target IsNot Nothing Then Return target
        End If

        Dim instance As T = DirectCast(Activator.CreateInstance(GetType(T)), T)
        If instance IsNot Nothing AndAlso instance.CastFrom(data) Then Return instance
      Catch ex As Exception
      End Try
      Return Nothing
    End Function
#End Region

#Region "remote parameter members"
    ''' <summary>
    ''' A plain parameter wraps no other parameter, so it has no target and setting one is ignored.
    ''' </summary>
    Public Property Target() As IEH_Param Implements IEH_Param.Target
      Get
        Return Nothing
      End Get
      Set(ByVal value As IEH_Param)
      End Set
    End Property
    Public ReadOnly Property IsTarget() As Boolean Implements IEH_Param.IsTarget
      Get
        Return False
      End Get
    End Property
    ''' <summary>
    ''' True for the input parameters of a component.
    ''' </summary>
    Public ReadOnly Property ActAsInputParameter() As Boolean Implements IEH_Param.ActAsInputParameter
      Get
        Return (Kind = EH_ParamKind.Input)
      End Get
    End Property
    Public Sub ReleaseGripOverrides() Implements IEH_Param.ReleaseGripOverrides
      If Attributes Is Nothing Then Return
      Attributes.ReleaseGripOverrides()
    End Sub
#End Region

  End Class

End Namespace
