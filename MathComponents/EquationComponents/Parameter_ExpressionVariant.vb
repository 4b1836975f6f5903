Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace EquationComponents
  ''' <summary>
  ''' A variable input of the expression components. Incoming data is cast to EH_ParserVariantType,
  ''' so the component reads it as an IEH_ParserVariant. Only made by the components, not on the
  ''' ribbon.
  ''' </summary>
  Public Class Parameter_ExpressionVariant
    Inherits EH_Param(Of EH_ParserVariantType)

    Public Sub New()
      MyBase.New(New EH_InstanceDescription("Variant", "Var", "Represents a list of expression variables", "Scalar", "Expressions"), False)
    End Sub

    Protected Overrides Function InstantiateT() As EH_ParserVariantType
      Return New EH_ParserVariantType()
    End Function

    Public Overrides ReadOnly Property ExposeInUI() As Boolean
      Get
        Return False
      End Get
    End Property
    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_VariantParameter
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New System.Guid("{3B84D367-0823-40D6-A73F-D55EAE239AD7}")
      End Get
    End Property
  End Class
End Namespace
