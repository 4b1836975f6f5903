' Defines a point parameter that holds 3D points, draws them in the viewport, lets the user pick
' them in Rhino, and can rewrite each collected point with a user expression. The expression
' string in m_sExpression is the shared state. The menu text box and the expression editor set it,
' OnVolatileDataCollected applies it after the base class has gathered data, and both archive
' formats save and restore it. Each time the expression changes, the solution is expired so the
' new expression runs on the next solve. Nothing stands for "no expression" throughout.
Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms

Imports RMA.OpenNURBS
Imports RMA.Rhino

Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Display
Imports Grasshopper.GUI
Imports Grasshopper.GUI.HTML
Imports Grasshopper.Kernel.Expressions

Namespace Kernel.Parameters
  ''' <summary>
  ''' Values are EH_Point instances. The prompt and preview overrides below are the hooks the
  ''' generic base class calls for picking and drawing.
  ''' </summary>
  Public Class Param_Point
    Inherits EH_PersistentGeometryParam(Of EH_Point)

#Region "Member Variables"
    ''' <summary>
    ''' Optional expression applied to each collected point; Nothing means points pass through
    ''' unchanged. The menu, the editor, the preview and the WRM reader store Nothing instead of an
    ''' empty string.
    ''' </summary>
    Protected m_sExpression As String = Nothing
#End Region

#Region "Constructor"
    Public Sub New()
      ' The default nickname "Pt" is also the variable name the expression sees, so renaming the
      ' parameter changes the name an expression must use.
      MyBase.New(New EH_InstanceDescription("Point", "Pt", "Represents a list of 3D Points", "Params", "Geometry"), False)
    End Sub
#End Region

#Region "Instantiation"
    ''' <summary>
    ''' Creates a blank value for the generic base class.
    ''' </summary>
    Protected Overrides Function InstantiateT() As EH_Point
      Return New EH_Point
    End Function
#End Region

#Region "Conduit stuff"

    Public Overrides ReadOnly Property PreviewCapable() As Boolean
      Get
        Return True
      End Get
    End Property
    ''' <summary>
    ''' Collects the coordinates of the current volatile data into one bucket for drawing. Entries
    ''' whose Point is Nothing are skipped, so the preview can show fewer crosses than there are
    ''' data entries.
    ''' </summary>
    Protected Overrides Function CreatePreviewBucket() As Grasshopper.Display.IEH_ConduitBucket
      Dim lrpoints As List(Of RMA.OpenNURBS.On3dPoint) = New List(Of RMA.OpenNURBS.On3dPoint)
      Dim pt As RMA.OpenNURBS.On3dPoint
      For Each pgg As EH_Point In Me.m_VolatileData
        pt = pgg.Point
        If (Not (pt Is Nothing)) Then lrpoints.Add(pt)
      Next
      Return New EH_PointBucket(Me, lrpoints)
    End Function
#End Region

#Region "Prompt"
    ''' <summary>
    ''' Prompts for exactly one point, with no multiple or preselected picks. The picker is seeded
    ''' from the first existing value: its reference type becomes the default picking mode, and for
    ''' a surface-parameter reference the same face is preset. A first value without reference data
    ''' defaults to plain coordinates. A cancelled pick returns cancel, and any count other than one
    ''' returns failure, leaving value untouched.
    ''' </summary>
    Protected Overrides Function Prompt_Singular(ByRef value As EH_Point) As RMA.Rhino.IRhinoCommand.result
      Dim args As EH_Point.EH_GetPointArgs = New EH_Point.EH_GetPointArgs
      args.SetDefaultSingular()
      args.m_bAllowMultiple = False
      args.m_bAllowPreselect = False
      If (Me.VolatileDataCount > 0) Then
        Dim refdata As EH_PointRefData = Me.m_VolatileData.Item(0).ReferenceData
        If (Not (refdata Is Nothing)) Then
          args.m_MostRecentAlgorithm = refdata.m_RefType
          If (refdata.m_RefType = EH_PointRefType.srf_param) Then args.SetDefaultFace(refdata.m_RefID, refdata.m_RefIndex)
        Else
          args.m_MostRecentAlgorithm = EH_PointRefType.coordinate
        End If
      End If
      Dim points As List(Of EH_Point) = EH_Point.GetPoint(args)
      If (points Is Nothing) Then Return IRhinoCommand.result.cancel
      If (points.Count = 1) Then
        value = points.Item(0)
        Return IRhinoCommand.result.success
      Else
        Return IRhinoCommand.result.failure
      End If
    End Function
    ''' <summary>
    ''' Plural variant that allows multiple and preselected points, seeded the same way as
    ''' Prompt_Singular. A cancelled pick and an empty result both return cancel. Otherwise the
    ''' picked points are appended to values, after anything the caller already put there.
    ''' </summary>
    Protected Overrides Function Prompt_Plural(ByVal values As List(Of EH_Point)) As RMA.Rhino.IRhinoCommand.result
      Dim args As EH_Point.EH_GetPointArgs = New EH_Point.EH_GetPointArgs
      args.SetDefaultPlural()
      args.m_bAllowMultiple = True
      args.m_bAllowPreselect = True
      If (Me.VolatileDataCount > 0) Then
        Dim refdata As EH_PointRefData = Me.m_VolatileData.Item(0).ReferenceData
        If (Not (refdata Is Nothing)) Then
          args.m_MostRecentAlgorithm = refdata.m_RefType
          If (refdata.m_RefType = EH_PointRefType.srf_param) Then args.SetDefaultFace(refdata.m_RefID, refdata.m_RefIndex)
        Else
          args.m_MostRecentAlgorithm = EH_PointRefType.coordinate
        End If
      End If
      Dim points As List(Of EH_Point) = EH_Point.GetPoint(args)
      If (points Is Nothing) Then Return IRhinoCommand.result.cancel
      If (points.Count = 0) Then Return IRhinoCommand.result.cancel
      values.AddRange(points)
      Return IRhinoCommand.result.success
    End Function

#End Region

#Region "Layout & Menu"
    ''' <summary>
    ''' Output parameters get only the base menu items. Inputs also get an Expression submenu
    ''' holding the editor item and a text box showing the current expression, or an empty box when
    ''' there is none.
    ''' </summary>
    Public Overrides Sub Menu_AppendDerivedItems(ByVal iMenu As System.Windows.Forms.ToolStripDropDown)
      MyBase.Menu_AppendDerivedItems(iMenu)
      If (Me.Kind = EH_ParamKind.Output) Then Exit Sub
      EH_DefinitionObject.Menu_AppendSeparator(iMenu)
      Dim sExpr As String = Me.m_sExpression
      If (sExpr Is Nothing) Then sExpr = ""
      Dim iMenuEx As ToolStripMenuItem = EH_DefinitionObject.Menu_AppendGenericMenuItem(iMenu, "Expression", Nothing, Nothing, Nothing, True, False)
      EH_DefinitionObject.Menu_AppendGenericMenuItem(iMenuEx.DropDown, "Expression Editor", AddressOf Menu_ExpressionEditorClick, My.Resources.Function_P, Nothing, True, False)
      EH_DefinitionObject.Menu_AppendGenericTextItem(iMenuEx.DropDown, sExpr, AddressOf Menu_ExpressionItemKeyDown, Nothing, True, 200, True)
      EH_DefinitionObject.Menu_AppendSeparator(iMenu)
    End Sub
    ''' <summary>
    ''' Enter commits the box text, and an empty box clears the expression. The solution is then
    ''' expired so the change takes effect. Escape closes the whole menu without touching the
    ''' expression, and other keys are ignored.
    ''' </summary>
    Protected Sub Menu_ExpressionItemKeyDown(ByVal sender As EH_MenuTextBoxCollection, ByVal e As KeyEventArgs)
      Select Case e.KeyCode
        Case Keys.Enter
          e.Handled = True
          Dim sExpression As String = sender.Text
          If (sExpression.Length = 0) Then
            Me.m_sExpression = Nothing
          Else
            Me.m_sExpression = sExpression
          End If
          MyBase.OnSolutionExpired(True)

        Case Keys.Escape
          sender.CloseEntireMenuStructure()
      End Select
    End Sub
    ''' <summary>
    ''' Opens the editor on the current expression with a single variable named after the nickname.
    ''' That variable holds a sample point so the editor can evaluate against real data. OK stores
    ''' the edited text and Cancel keeps the old one. The solution is expired either way, which also
    ''' recomputes after any preview has run with a trial expression.
    ''' </summary>
    Protected Sub Menu_ExpressionEditorClick(ByVal sender As Object, ByVal e As EventArgs)
      Dim form As EH_ExpressionEditor = New EH_ExpressionEditor
      form.PreviewDelegate = AddressOf ExpressionEditorPreviewButtonClicked
      form.Expression = Me.m_sExpression
      Dim pt As RMA.OpenNURBS.On3dPoint = Nothing
      If (Me.m_VolatileData.Count > 0) Then pt = Me.m_VolatileData.Item(0).Point
      ' The origin covers both empty data and a first entry without a point.
      If (pt Is Nothing) Then pt = New On3dPoint(0, 0, 0)
      form.Variables.Add(Me.NickName, New VAR_Point(pt.x, pt.y, pt.z))
      EH_FormPlacementUtil.CenterFormOnCursor(form, True)
      Dim result As DialogResult = form.ShowDialog
      If (result = Windows.Forms.DialogResult.OK) Then
        Me.m_sExpression = form.txtExpression.Text
        If (Me.m_sExpression.Length = 0) Then Me.m_sExpression = Nothing
      End If
      MyBase.OnSolutionExpired(True)
    End Sub
    ''' <summary>
    ''' Installs the trial expression, runs one solution with it, then restores the stored
    ''' expression so a preview never commits. The restore must come after NewSolution, since
    ''' OnVolatileDataCollected reads m_sExpression during that solution.
    ''' </summary>
    Protected Sub ExpressionEditorPreviewButtonClicked(ByVal sExpression As String)
      Dim sVisExpr As String = Me.m_sExpression
      Me.m_sExpression = sExpression
      If (Me.m_sExpression.Length = 0) Then Me.m_sExpression = Nothing
      MyBase.OnSolutionExpired(False)
      Call Definition.NewSolution(False, EH_SolutionCause.ForceUpdate)
      Me.m_sExpression = sVisExpr
    End Sub

#End Region

#Region "Behaviour"
    ''' <summary>
    ''' After the base class has gathered values, each point is replaced by the result of the
    ''' expression. Each point is bound to the parameter's nickname, so the nickname must be a valid
    ''' expression variable name.
    ''' </summary>
    Protected Overrides Sub OnVolatileDataCollected()
      MyBase.OnVolatileDataCollected()

      'Null or empty expressions will result in default behaviour
      If (Me.m_sExpression Is Nothing) Then Exit Sub
      If (Me.m_sExpression.Length = 0) Then Exit Sub

      'Validate name
      If (EH_ExpressionParser.IsValidVariableName(Me.NickName) = False) Then
        MyBase.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "Parameter name does not conform to expression syntax variable naming rules. If you want to use Expressions in this parameter you'll have to change the name.")
        Exit Sub
      End If

      'Rewrite expression
      Dim sExpr As String = EH_ExpressionSyntaxWriter.RewriteForEvaluator(Me.m_sExpression)

      ' A single Try covers the whole loop. An exception at item i leaves items before i rewritten
      ' and items from i on as collected, and it adds one error carrying the exception text.
      Try
        Dim parser As EH_ExpressionParser = New EH_ExpressionParser
        parser.CacheSymbols(sExpr)

        ' Variables are cleared for each item, so only that item's point is bound. Indices stay
        ' aligned: a non-point result replaces the entry with a new blank EH_Point instead of
        ' removing it, so a list of 5 points stays 5 entries long.
        For i As Integer = 0 To Me.m_VolatileData.Count - 1
          parser.ClearVariables()
          Dim pt As RMA.OpenNURBS.On3dPoint = Me.m_VolatileData.Item(i).Point
          ' A missing point adds an error but leaves that entry as it was.
          If (pt Is Nothing) Then
            MyBase.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, "A point entry failed to serialize")
          Else
            parser.AddVariable(Me.NickName, pt)
            Dim var As IEH_ParserVariant = parser.Evaluate
            If (var.VariantType = EH_VariantType.Point) Then
              Dim vpt As VAR_Point = CType(var, VAR_Point)
              Me.m_VolatileData.Item(i) = New EH_Point
              Me.m_VolatileData.Item(i).SetPoint(vpt.X, vpt.Y, vpt.Z)
            Else
              Me.m_VolatileData.Item(i) = New EH_Point
              MyBase.AddRuntimeMessage(EH_RuntimeMessageLevel.Warning, "Expression did not return a vector construct")
            End If
          End If
        Next

      Catch ex As Exception
        MyBase.AddRuntimeMessage(EH_RuntimeMessageLevel.Error, String.Format("Expression generated an error: {0}", ex.Message))
      End Try

    End Sub
#End Region

#Region "Icon & HTML Help"
    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_PointParameter
      End Get
    End Property
    ''' <summary>
    ''' Builds the help page for this parameter from a title, a description and a series of remarks.
    ''' </summary>
    Protected Friend Overrides Function HtmlHelp_Source() As String
      Dim html As EH_HtmlFormatter = New EH_HtmlFormatter(Me)
      html.Title = "Point parameter"
      html.Description = "Represents a list of 3D Point coordinates. <BR>" & vbCrLf & _
                         "Point parameters are capable of storing persistent data. You can set the persistent records through the parameter menu."

      html.ContactURI = "author@mail.example"

      html.AddRemark("Point data is a bit special in that it can be both a Rhino object reference <I>and</I> an actual 3D coordinate. When you specify persistent point data, there's a command option that allows you to switch between different modes. Note that if you window select point objects for persistent storage, there is no saying in what order the points will be stored. If you need a specific order, then you must pick them one by one.", EH_HtmlFormatterPalette.Black, EH_HtmlFormatterPalette.White)
      html.AddRemark("If you reference points as being <I>on</I> a curve or edge, then you can specify how the relationship is constructed. The point can be defined both as a certain percentage along the curve span, or as a certain distance from the start or end.", EH_HtmlFormatterPalette.Black, EH_HtmlFormatterPalette.White)
      html.AddRemark("Point values that pass through this parameter can be post-processed by an expression by setting a custom expression string in the parameter menu. Note that expressions can result in invalid points (an expression can return numeric data for example). <BR> " & vbCrLf & _
                     "If the result of an expression is not a valid point, the corresponding data entry will be set to Null, but it will not be removed from the data set in order to avoid list mismaching down the line.", EH_HtmlFormatterPalette.Black, EH_HtmlFormatterPalette.White)

      html.AddRemark("Points are previewed as crosses in the viewport. Typically, these crosses are drawn as OpenGL sprites which results in a rather nippy display performance. However, all is not well in viewport-central and some video cards do not support Sprites. Grasshopper will detect these cards and draw point-crosses the old fashioned way instead, which results in slower display performance. <BR> " & vbCrLf & _
                     "It gets worse. Some graphics cards lie about what they can and cannot do, which results in massive communication mix-up which in turn results in a spectacular crash. <BR>" & vbCrLf & _
                     "If you are experiencing instant crashes, you should disable the 'Use OpenGL Sprites' option in the View menu.", EH_HtmlFormatterPalette.Black, EH_HtmlFormatterPalette.White)

      html.AddRemark("Points can instantiate themselves from a number of different data types. Points, Vectors, Colours and Planes are all interchangeable.", EH_HtmlFormatterPalette.Black, EH_HtmlFormatterPalette.White)
      html.AddRemark("If confronted with uncastable data, the parameter will contain an error message for each failed conversion", EH_HtmlFormatterPalette.Black, EH_HtmlFormatterPalette.White)

      Return html.HtmlFormat
    End Function
#End Region

#Region "WRM Writing and Reading"
    ''' <summary>
    ''' Writes the base data first, then the expression, with Nothing saved as an empty string.
    ''' Read_WRM must read in this same order.
    ''' </summary>
    Public Overrides Function Write_WRM(ByVal iWriter As Grasshopper.Archive.IEH_ArchiveWriter) As Boolean
      If (MyBase.Write_WRM(iWriter) = False) Then Return False
      Dim sExpr As String = Me.m_sExpression
      If sExpr Is Nothing Then sExpr = ""
      iWriter.WriteString(sExpr)
      Return True
    End Function
    ''' <summary>
    ''' A failed base read returns False before the expression is read. An empty stored string
    ''' becomes Nothing again.
    ''' </summary>
    Public Overrides Function Read_WRM(ByVal iReader As Grasshopper.Archive.IEH_ArchiveReader) As Boolean
      If (MyBase.Read_WRM(iReader) = False) Then Return False
      Dim sExpr As String = iReader.ReadString()
      If String.IsNullOrEmpty(sExpr) Then
        Me.m_sExpression = Nothing
      Else
        Me.m_sExpression = sExpr
      End If
      Return True
    End Function
#End Region

#Region "Ambiguous Identification"
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        ' Constant identifier for this parameter type; it must not change between sessions.
        Return New Guid("{FBAC3E32-F100-4292-8692-77240A42FD1A}")
      End Get
    End Property
#End Region

#Region "GH_IO readers & writers"
    ''' <summary>
    ''' Stores the expression under "ParamExpression" only when there is one. The base result is
    ''' returned whether or not the expression was written.
    ''' </summary>
    Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
      Dim result As Boolean = MyBase.Write(writer)
      If String.IsNullOrEmpty(m_sExpression) = False Then
        writer.SetString("ParamExpression", m_sExpression)
      End If
      Return result
    End Function
    ''' <summary>
    ''' A missing "ParamExpression" item clears the expression, so reading into an existing instance
    ''' cannot keep a stale one.
    ''' </summary>
    Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
      Dim result As Boolean = MyBase.Read(reader)
      If reader.ItemExists("ParamExpression") Then
        m_sExpression = reader.GetString("ParamExpression")
      Else
        m_sExpression = Nothing
      End If
      Return result
    End Function
#End Region

  End Class
End Namespace
