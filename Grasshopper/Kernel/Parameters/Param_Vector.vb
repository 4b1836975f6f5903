' Defines a Grasshopper parameter holding 3D vectors, with interactive picking in Rhino, an
' optional expression that post-processes collected values, and storage of that expression in both
' archive formats. Picking goes through GetVector, which drives the nested MRhinoGetVector point
' getter; a vector is taken as the picked segment's end minus its start. The expression string is
' set from the parameter menu or from the editor dialog, and changing it expires the solution.
' OnVolatileDataCollected then applies it to each volatile item. Nothing and an empty string both
' mean no expression.
Imports System.Windows.Forms
Imports System.Drawing
Imports RMA.OpenNURBS
Imports System.Collections.Generic
Imports RMA.Rhino
Imports Grasshopper.GUI
Imports Grasshopper.GUI.HTML
Imports Grasshopper.Plugin
Imports GH_IO.Serialization

Namespace Kernel.Parameters
Public Class Param_Vector
  Inherits EH_PersistentParam(Of Types.EH_Vector)

#Region " Private Members "
  ''' <summary>
  ''' Nothing means no expression is set; the menu, the editor and Read_WRM turn an empty string
  ''' into Nothing.
  ''' </summary>
  Protected m_sExpression As String = Nothing
#End Region

#Region " Abstract members "
  Public Sub New()
    MyBase.New(New EH_InstanceDescription("Vector", "Vec", "Represents a list of 3D Vectors", "Params", "Geometry"))
  End Sub

  Protected Overrides Function InstantiateT() As Types.EH_Vector
    Return New Types.EH_Vector
  End Function

  Protected Overrides Function Prompt_Singular(ByRef value As Types.EH_Vector) As RMA.Rhino.IRhinoCommand.result
    Dim line As New OnLine

    Select Case GetVector("Pick a vector", , , line)
      Case IRhinoCommand.result.success
        ' Tangent is the unit direction, so scaling it by the length gives end minus start. For
        ' example, a pick from (1,0,0) to (1,3,4) has length 5 and tangent (0,0.6,0.8), and yields
        ' (0,3,4).
        value = New Types.EH_Vector(line.Tangent * line.Length)
        Return IRhinoCommand.result.success

      Case IRhinoCommand.result.[nothing]
        Return IRhinoCommand.result.[nothing]

      Case Else
        Return IRhinoCommand.result.cancel
    End Select
  End Function
  Protected Overrides Function Prompt_Plural(ByVal value As List(Of Types.EH_Vector)) As RMA.Rhino.IRhinoCommand.result
    Dim vec_data As New List(Of Types.EH_Vector)
    Dim pt_data As On3dPoint = Nothing, strMessage As String

    ASSERT(EH_InstanceServer.ActiveConduit IsNot Nothing, "Pipeline is not instantiated")

    Do
      Dim pt_line As New OnLine
      ' The first prompt is different; later prompts show the next index, so after two picks the
      ' prompt reads "Pick vector #3".
      If vec_data.Count = 0 Then
        strMessage = "Pick first vector"
      Else
        strMessage = "Pick vector #" & (vec_data.Count + 1) & " or press Enter to complete"
      End If

      Select Case GetVector(strMessage, , pt_data, pt_line)
        Case IRhinoCommand.result.success
          vec_data.Add(New Types.EH_Vector(pt_line.Tangent * pt_line.Length))
          ' The next pick starts from this vector's start point, so the whole list shares one base
          ' unless the user moves it with the StartPoint option. Each vector is also drawn as a
          ' temporary arrow.
          pt_data = New On3dPoint(pt_line.from)
          EH_InstanceServer.ActiveConduit.AddTempVector(pt_line)
          RhUtil.RhinoApp.ActiveDoc.Regen()
        ' Enter ends the loop and keeps the picks made so far, while cancel discards all of them.
        Case IRhinoCommand.result.[nothing]
          Exit Do
        Case IRhinoCommand.result.cancel
          Return IRhinoCommand.result.cancel
      End Select
    Loop

    ' With no picks the result is cancel; otherwise the vectors are appended to the caller's list.
    If vec_data.Count = 0 Then Return IRhinoCommand.result.cancel

    value.AddRange(vec_data)
    Return IRhinoCommand.result.success
  End Function

  Public Shared Function GetVector(Optional ByVal iPrompt As String = "Pick a vector", Optional ByVal iPlane As RMA.OpenNURBS.IOnPlane = Nothing, Optional ByVal iBase As RMA.OpenNURBS.IOn3dPoint = Nothing, Optional ByVal iPickSegment As RMA.OpenNURBS.OnLine = Nothing) As RMA.Rhino.IRhinoCommand.result
    Dim gVector As MRhinoGetVector, sOption As String, eReturn As RMA.Rhino.IRhinoGet.result, baseBuffer As On3dPoint = Nothing
    ' The base defaults to the world origin and is copied, so moving it with StartPoint never
    ' alters the caller's point.
    If iBase Is Nothing Then
      baseBuffer = New On3dPoint(0, 0, 0)
    Else
      baseBuffer = New On3dPoint(iBase)
    End If

    ' A new getter is built on each pass, so a base point changed through StartPoint takes effect
    ' on the next prompt.
    Do
      gVector = New MRhinoGetVector(iPrompt, iPlane, baseBuffer)

      Select Case gVector.GetPoint
        Case IRhinoGet.result.point
          ' The segment runs from the getter's base point to the picked point. If the caller
          ' passes no segment, the result is success with no geometry returned.
          If iPickSegment IsNot Nothing Then iPickSegment.from = New On3dPoint(gVector.BasePoint)
          If iPickSegment IsNot Nothing Then iPickSegment.to = gVector.Point
          Return IRhinoCommand.result.success
        Case IRhinoGet.result.option
          ' Options are matched by their English names, which are the names MRhinoGetVector
          ' registers.
          sOption = gVector.Option.m_english_option_name
          Select Case sOption
            Case "StartPoint"
              Dim getter As New MRhinoGetPoint
              getter.SetCommandPrompt("Specify vector start point")
              ' Enter here keeps the previous base; either way, the vector prompt is shown again.
              getter.AcceptNothing(True)
              If iPlane IsNot Nothing Then getter.Constrain(iPlane)
              eReturn = getter.GetPoint
              If eReturn = IRhinoGet.result.point Then
                baseBuffer = New On3dPoint(getter.Point)
              End If
              Continue Do
            ' Each unit option returns a segment of length one from the current base along a world
            ' axis, so the caller's vector becomes (1,0,0), (0,1,0) or (0,0,1) without a second
            ' click.
            Case "Unit_X"
              If iPickSegment IsNot Nothing Then
                iPickSegment.from = New On3dPoint(baseBuffer)
                iPickSegment.to = baseBuffer + New On3dVector(1, 0, 0)
              End If
              Return IRhinoCommand.result.success
            Case "Unit_Y"
              If iPickSegment IsNot Nothing Then
                iPickSegment.from = New On3dPoint(baseBuffer)
                iPickSegment.to = baseBuffer + New On3dVector(0, 1, 0)
              End If
              Return IRhinoCommand.result.success
            Case "Unit_Z"
              If iPickSegment IsNot Nothing Then
                iPickSegment.from = New On3dPoint(baseBuffer)
                iPickSegment.to = baseBuffer + New On3dVector(0, 0, 1)
              End If
              Return IRhinoCommand.result.success
          End Select
        Case IRhinoGet.result.[nothing]
          Return IRhinoCommand.result.[nothing]
        Case Else
          Return IRhinoCommand.result.cancel
      End Select
    Loop
  End Function
#End Region

#Region " Volatile Expression Solving "
  ''' <summary>
  ''' Runs after the volatile data is collected and replaces each item with the expression's result;
  ''' without an expression, the data is left as collected.
  ''' </summary>
  Protected Overrides Sub OnVolatileDataCollected()
    If m_sExpression Is Nothing Then Exit Sub
    If m_sExpression.Length = 0 Then Exit Sub

    ' The parameter's nickname is the variable the expression reads, so a nickname the parser
    ' rejects stops evaluation with an error before any item changes.
    If Not Expressions.EH_ExpressionParser.IsValidVariableName(NickName) Then
      AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Parameter name does not conform to expression syntax variable naming rules. If you want to use Expressions in this parameter you'll have to change the name.")
      Exit Sub
    End If

    ' The expression is rewritten and its symbols are cached once. The same parser is then reused
    ' for each item, with variables cleared first so that one item's value never carries into the
    ' next.
    Dim expression As String = Expressions.EH_ExpressionSyntaxWriter.RewriteForEvaluator(m_sExpression)
    Try
      Dim parser As New Expressions.EH_ExpressionParser
      parser.CacheSymbols(expression)

      For i As Integer = 0 To m_VolatileData.Count - 1
        parser.ClearVariables()

        Dim val As On3dVector = m_VolatileData.Item(i)
        ' A Nothing entry is reported as an error and left in place.
        If val Is Nothing Then
          AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "A vector entry failed to serialize")
          Continue For
        End If

        parser.AddVariable(NickName, val)
        Dim output As Expressions.IEH_ParserVariant = parser.Evaluate

        ' Only a point-typed result is stored, as a vector. Any other result type, such as a
        ' number, becomes a NaN vector with a warning, so the list keeps its length and order.
        If output.VariantType = Expressions.EH_VariantType.Point Then
          Dim point As Expressions.VAR_Point = output
          m_VolatileData.Item(i) = New Types.EH_Vector(point.X, point.Y, point.Z)
        Else
          m_VolatileData.Item(i) = New Types.EH_Vector(Double.NaN, Double.NaN, Double.NaN)
          AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Expression did not return a vector construct")
        End If
      Next
    Catch ex As Exception
      ' An exception ends the whole pass: items already processed keep their new values, and the
      ' rest keep their collected values.
      AddRuntimeMessage(EH_RuntimeMessageLevel.Error, String.Format("Expression generated an error: {0}", ex.Message))
    End Try
  End Sub
#End Region

#Region " GUI "
  Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
    Get
      Return My.Resources.Default_24x24_VectorParameter
    End Get
  End Property

#Region " Expression Editor "

  Public Overrides Sub Menu_AppendDerivedItems(ByVal iMenu As System.Windows.Forms.ToolStripDropDown)
    MyBase.Menu_AppendDerivedItems(iMenu)
    ' Output parameters get no expression items.
    If Kind = EH_ParamKind.Output Then Exit Sub

    EH_DefinitionObject.Menu_AppendSeparator(iMenu)
    Dim expr_menu As ToolStripMenuItem = EH_DefinitionObject.Menu_AppendGenericMenuItem(iMenu, "Expression", Nothing, Nothing, Nothing, True, False)

    ' The text box needs a string, so a missing expression is shown as empty.
    Dim sExpression As String = m_sExpression
    If sExpression Is Nothing Then sExpression = ""

    EH_DefinitionObject.Menu_AppendGenericMenuItem(expr_menu.DropDown, "Expression Editor", AddressOf Menu_ExpressionEditorClick, My.Resources.Function_v, Nothing, True, False)
    EH_DefinitionObject.Menu_AppendGenericTextItem(expr_menu.DropDown, sExpression, AddressOf Menu_ExpressionItemKeyDown, Nothing, True, 200, True)
    EH_DefinitionObject.Menu_AppendSeparator(iMenu)
  End Sub
  Protected Sub Menu_ExpressionItemKeyDown(ByVal sender As EH_MenuTextBoxCollection, ByVal e As KeyEventArgs)
    Select Case e.KeyCode
      ' Enter commits the typed text as the expression, with empty text meaning none, then expires
      ' the solution so it recomputes.
      Case Keys.Enter
        e.Handled = True

        Dim sText As String = sender.Text
        If sText.Length = 0 Then
          m_sExpression = Nothing
        Else
          m_sExpression = sText
        End If
        OnSolutionExpired(True)
      Case Keys.Escape
        ' Escape closes the whole menu without changing the expression.
        sender.CloseEntireMenuStructure()

    End Select
  End Sub
  Protected Sub Menu_ExpressionEditorClick(ByVal sender As Object, ByVal e As EventArgs)
    Dim editor As New EH_ExpressionEditor
    editor.PreviewDelegate = AddressOf Me.ExpressionEditorPreviewButtonClicked
    editor.Expression = m_sExpression
    Dim value As On3dVector = Nothing
    ' The editor's variable is seeded with the first volatile item, or with the zero vector when
    ' there is no item or it is Nothing, so the editor has a sample value under the nickname.
    If m_VolatileData.Count > 0 Then value = m_VolatileData.Item(0)
    If value Is Nothing Then value = New On3dVector(0, 0, 0)
    editor.Variables.Add(NickName, New Expressions.VAR_Point(value.x, value.y, value.z))

    EH_FormPlacementUtil.CenterFormOnCursor(editor, True)
    Dim result As DialogResult = editor.ShowDialog()
    If result = Windows.Forms.DialogResult.OK Then
      m_sExpression = editor.txtExpression.Text
      If m_sExpression.Length = 0 Then m_sExpression = Nothing
    End If
    ' The solution is expired whether or not the dialog was accepted.
    Me.OnSolutionExpired(True)
  End Sub
  ''' <summary>
  ''' The preview temporarily installs the editor's text, runs a forced new solution with it, and
  ''' then restores the previous expression, so previewing never commits the edit.
  ''' </summary>
  Protected Sub ExpressionEditorPreviewButtonClicked(ByVal sExpression As String)
    Dim sBuffer As String = m_sExpression
    m_sExpression = sExpression
    If m_sExpression.Length = 0 Then m_sExpression = Nothing

    Me.OnSolutionExpired(False)
    Definition.NewSolution(False, EH_SolutionCause.ForceUpdate)
    m_sExpression = sBuffer
  End Sub

#End Region

#End Region

#Region " Metadata "
  Public Overrides ReadOnly Property TypeName() As String
    Get
      Return "Vector"
    End Get
  End Property
#End Region

#Region " Local Help "
  Protected Friend Overrides Function HtmlHelp_Source() As String
    Dim html As New EH_HtmlFormatter(Me)

    html.Title = "Vector parameter"
    html.Description = "Represents a list of 3D Vectors. Vectors are interchangeable with Points, but for purposes of clarity they have their own parameter type. <BR> <BR> " & Chr(13) & Chr(10) & _
                       "Vector parameters are capable of storing persistent data. You can set the persistent records through the parameter menu."
    html.ContactURI = "support@parametric-tools.example"
    html.AddRemark("Vector values that pass through this parameter can be post-processed by an expression by setting a custom expression string in the parameter menu. Note that expressions can result in invalid vectors (an expression can return numeric data for example). <BR> " & Chr(13) & Chr(10) & _
                   "If the result of an expression is not a valid vector, the corresponding data entry will be set to Null, but it will not be removed from the data set in order to avoid list mismaching down the line.", EH_HtmlFormatterPalette.Black, EH_HtmlFormatterPalette.White)
    html.AddRemark("Since vectors represent relative coordinates (unlike Points, which are absolute), they cannot be previewed in the viewports.", EH_HtmlFormatterPalette.Black, EH_HtmlFormatterPalette.White)
    html.AddRemark("Vectors can instantiate themselves from a number of different data types. Points, Vectors, Colours and Planes are all interchangeable.", EH_HtmlFormatterPalette.Black, EH_HtmlFormatterPalette.White)
    html.AddRemark("If confronted with uncastable data, the parameter will contain an error message for each failed conversion", EH_HtmlFormatterPalette.Black, EH_HtmlFormatterPalette.White)

    Return html.HtmlFormat
  End Function
#End Region

#Region " IO "
  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
    Get
      Return New Guid("{16EF3E75-E315-4899-B531-D3166B42DAC9}")
    End Get
  End Property
  ''' <summary>
  ''' An expression string is always written, empty when none is set, because Read_WRM reads one
  ''' string unconditionally right after the base data; the two methods must keep this order.
  ''' </summary>
  Public Overrides Function Write_WRM(ByVal iWriter As Archive.IEH_ArchiveWriter) As Boolean
    If Not MyBase.Write_WRM(iWriter) Then Return False

    Dim sExpression As String = m_sExpression
    If sExpression Is Nothing Then sExpression = ""
    iWriter.WriteString(sExpression)
    Return True
  End Function
  Public Overrides Function Read_WRM(ByVal iReader As Archive.IEH_ArchiveReader) As Boolean
    If Not MyBase.Read_WRM(iReader) Then Return False

    Dim sExpression As String = iReader.ReadString
    ' An empty string read back means no expression.
    If String.IsNullOrEmpty(sExpression) Then
      m_sExpression = Nothing
    Else
      m_sExpression = sExpression
    End If
    Return True
  End Function

  Public Overrides Function Write(ByVal writer As GH_IWriter) As Boolean
    Dim result As Boolean = MyBase.Write(writer)
    ' The ParamExpression entry is written only when an expression exists.
    If Not String.IsNullOrEmpty(m_sExpression) Then writer.SetString("ParamExpression", m_sExpression)
    Return result
  End Function

  Public Overrides Function Read(ByVal reader As GH_IReader) As Boolean
    Dim result As Boolean = MyBase.Read(reader)
    ' A missing entry means no expression, so files saved without one load with the expression
    ' cleared.
    If reader.ItemExists("ParamExpression") Then
      m_sExpression = reader.GetString("ParamExpression")
    Else
      m_sExpression = Nothing
    End If
    Return result
  End Function
#End Region

#Region " Get Vector "
  ''' <summary>
  ''' Point getter used by GetVector. It offers the StartPoint and unit-axis options and accepts
  ''' Enter, and while the mouse moves it tracks the line from the base point to the cursor so
  ''' DynamicDraw can show that line as an arrow.
  ''' </summary>
  Public Class MRhinoGetVector
    Inherits MRhinoGetPoint

#Region " Private Members "
    Protected m_Vector As On3dVector
    Protected m_Line As OnLine
#End Region

#Region " Public Properties "
    Public ReadOnly Property PickVector() As On3dVector
      Get
        Return m_Vector
      End Get
    End Property
    Public ReadOnly Property Line() As OnLine
      Get
        Return m_Line
      End Get
    End Property
#End Region

#Region " Constructor "
    Public Sub New(ByVal iPrompt As String, Optional ByVal iBasePlane As IOnPlane = Nothing, Optional ByVal iBasePoint As IOn3dPoint = Nothing)
      MyBase.SetCommandPrompt(iPrompt)
      If iBasePlane IsNot Nothing Then MyBase.Constrain(iBasePlane)
      ' Without a base point the origin is used, so vectors are measured from the world origin.
      If iBasePoint Is Nothing Then
        MyBase.SetBasePoint(New On3dPoint(0, 0, 0))
      Else
        MyBase.SetBasePoint(iBasePoint)
      End If

      MyBase.AcceptNothing(True)
      MyBase.AddCommandOption(New MRhinoCommandOptionName("StartPoint"))
      MyBase.AddCommandOption(New MRhinoCommandOptionName("Unit_X"))
      MyBase.AddCommandOption(New MRhinoCommandOptionName("Unit_Y"))
      MyBase.AddCommandOption(New MRhinoCommandOptionName("Unit_Z"))
    End Sub
#End Region

#Region " Overrides "
    Public Overrides Sub OnMouseMove(ByVal vp As RMA.Rhino.MRhinoViewport, ByVal nFlags As UInteger, ByVal point As RMA.OpenNURBS.IOn3dPoint, ByVal view_wnd_point As System.Drawing.Point)
      MyBase.OnMouseMove(vp, nFlags, point, view_wnd_point)
      ' The vector and line are refreshed on every mouse move. They stay Nothing until the first
      ' move, which is why DynamicDraw checks the line before drawing.
      m_Vector = New On3dPoint(point) - BasePoint
      m_Line = New OnLine(MyBase.BasePoint, point)
    End Sub
    Public Overrides Sub DynamicDraw(ByVal hdc As IntPtr, ByVal viewport As RMA.Rhino.MRhinoViewport, ByVal pt As RMA.OpenNURBS.IOn3dPoint)
      viewport.DrawPoint(MyBase.BasePoint)
      viewport.DrawActivePoint(pt)

      If m_Line IsNot Nothing Then
        viewport.DisplayPipeline.DrawLine(m_Line.from, m_Line.to, Display.EH_Conduit.UnselectedWireColour, 2)
        ' The arrowhead needs a unit direction, so a copy of the vector is unitized rather than
        ' the stored one.
        Dim vecNormal As New On3dVector(m_Vector)
        vecNormal.Unitize()
        DrawArrowHead(viewport, m_Line.to, vecNormal)
      End If
    End Sub
#End Region

#Region " Methods "
    Protected Sub DrawArrowHead(ByVal vp As RMA.Rhino.MRhinoViewport, ByVal pt As RMA.OpenNURBS.On3dPoint, ByVal dir As RMA.OpenNURBS.On3dVector)
      ' Head length and half-width are in screen pixels; dividing by the world-to-screen scale
      ' converts them to world units at the tip. For example, at 2 pixels per unit the ratio is
      ' 0.5, so the head is 7.5 units long and reaches 2.5 units to each side.
      Dim headSize As Double = 15
      Dim headWidth As Double = 5
      Dim wToS As Double
      ' If the scale cannot be obtained at the tip, no arrowhead is drawn.
      If vp.VP.GetWorldToScreenScale(pt, wToS) Then
        Dim ratio As Double = 1 / wToS
        Dim ptr As On3dVector = dir * ratio
        ' Crossing the direction with the camera axis gives a sideways vector perpendicular to the
        ' view direction, so the head spreads across the screen rather than into it.
        Dim tangent As On3dVector = OnUtil.ON_CrossProduct(dir, vp.VP.CameraZ)
        tangent.Unitize()
        tangent *= (ratio * headWidth)

        ' The base of the head sits headSize pixels behind the tip along the direction, and its
        ' two corners are offset to either side by the tangent.
        Dim ptEnd As On3dPoint = pt - (ptr * headSize)
        Dim arrowPoints As On3dPointArray = New On3dPointArray
        arrowPoints.Append(pt)
        arrowPoints.Append(ptEnd + tangent)
        arrowPoints.Append(ptEnd - tangent)

        vp.DisplayPipeline.DrawPolygon(arrowPoints, Display.EH_Conduit.UnselectedWireColour, True)
      End If
    End Sub
#End Region

  End Class
#End Region

End Class
End Namespace
