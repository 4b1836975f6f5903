Imports Grasshopper.GUI
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Types

Namespace EquationComponents
  ''' <summary>
  ''' The expression input of the expression components: a string parameter whose persistent
  ''' value can be edited in the expression editor. Only made by the components, not on the ribbon.
  ''' </summary>
  Public Class Parameter_ExpressionString
    Inherits Param_String

    ''' <summary>
    ''' Opens the editor on the first persistent expression. OK replaces the persistent data with
    ''' the edited text (none when it is empty) and expires the solution.
    ''' </summary>
    Public Sub DisplayExpressionEditor()
      Dim editor As New EH_ExpressionEditor
      If PersistentDataCount > 0 AndAlso PersistentData(0) IsNot Nothing Then editor.Expression = PersistentData(0).Value
      EH_FormPlacementUtil.CenterFormOnCursor(editor, True)
      If editor.ShowDialog() <> DialogResult.OK Then Return
      ClearPersistentData()
      If Not String.IsNullOrEmpty(editor.Expression) Then PersistentData.Add(New EH_String(editor.Expression))
      OnSolutionExpired(True)
    End Sub

    Public Overrides ReadOnly Property ExposeInUI() As Boolean
      Get
        Return False
      End Get
    End Property
    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_ExpressionParameter
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New System.Guid("{FE77FFC8-FE89-46B4-9104-7FCB486303B6}")
      End Get
    End Property
  End Class
End Namespace
