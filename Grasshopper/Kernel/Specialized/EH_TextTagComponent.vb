' Turns point or plane inputs plus text into viewport text previews and into text objects that can
' be baked into the Rhino document. Each component collects one tag per solve iteration into a
' list that is cleared in place when the solution is blanked. The flat text tag bucket holds that
' same list, projects each point to the screen and draws the string there. The 3D bucket fixes a
' bounding box when it is constructed and draws each tag through one reused annotation object.
' Baking adds a text dot or an annotation text object per tag.
Imports System.Drawing.Imaging
Imports RMA.OpenNURBS
Imports RMA.Rhino
Imports GH_IO
Imports Grasshopper.GUI.HTML
Imports Grasshopper.Display
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Types
Imports Grasshopper.GUI

Namespace Kernel.Specialized
Public Class EH_TextTagComponent
    Inherits EH_Component

    ''' <summary>
    ''' After the base bake, default attributes are used when none are given. Tags with no point or
    ''' empty text are skipped, and every other tag becomes one text dot at its point.
    ''' </summary>
    Public Overrides Sub BakeGeometry(ByVal iDoc As MRhinoDoc, Optional ByVal obj_att As IRhinoObjectAttributes = Nothing)
        MyBase.BakeGeometry(iDoc, obj_att)
        If obj_att Is Nothing Then obj_att = EH_ActiveObject.BakeGeometryDefaultAttributes
        For Each tag As EH_TextTag In m_Tags
            If tag.m_P Is Nothing Then Continue For
            If tag.m_T Is Nothing Then Continue For
            If tag.m_T.Length = 0 Then Continue For
            Dim dot As New MRhinoTextDot
            dot.SetPoint(tag.m_P)
            dot.SetTextString(tag.m_T)
            dot.ModifyAttributes(obj_att)
            iDoc.AddObject(dot)
        Next
    End Sub

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_TextTag
        End Get
    End Property


    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{4B3D38D3-0620-42e5-9AE8-0D4D9AD914CD}")
        End Get
    End Property

    ''' <summary>
    ''' The point is copied into a new On3dPoint, so the tag keeps its own point.
    ''' </summary>
    Public Class EH_TextTag
        Public m_P As On3dPoint
        Public m_T As String
        Public Sub New(ByVal nPoint As IOn3dPoint, ByVal nText As String)
            ASSERT_Util.ASSERT(nPoint Is Nothing = False, "EH_TextTag cannot be constructed with a null Point parameter")
            ASSERT_Util.ASSERT(String.IsNullOrEmpty(nText) = False, "EH_TextTag cannot be constructed with a null or zero-length String parameter")

            m_P = New On3dPoint(nPoint)
            m_T = nText
        End Sub
    End Class
    ''' <summary>
    ''' Holds the owner's m_Tags list itself, not a copy, so tags added or cleared later are what
    ''' the bucket draws.
    ''' </summary>
    Public Class EH_TagBucket
        Inherits EH_BasicBucket
        Private m_Tags As List(Of EH_TextTag)
        Public Sub New(ByVal Owner As EH_TextTagComponent, ByVal Tags As List(Of EH_TextTag))
            MyBase.New(Owner)
            m_Tags = Tags
        End Sub

        Public Overrides Sub Draw(ByVal Conduit As EH_Conduit, ByVal Channel As EH_ConduitChannel)
            If Channel = EH_ConduitChannel.wires Then
                If m_Tags Is Nothing Then Exit Sub
                If m_Tags.Count = 0 Then Exit Sub

                Draw_SetupDefaultWireColour(Conduit)
                Dim w2s As New OnXform
                ' Builds the world-to-screen transform once per draw, which is then applied to
                ' each tag point.
                Conduit.Pipeline.VP.GetXform(IOn.coordinate_system.world_cs, IOn.coordinate_system.screen_cs, w2s)
                For Each tag As EH_TextTag In m_Tags
                    Dim s As New On3dPoint(tag.m_P)
                    s.Transform(w2s)
                    ' Only points whose transformed z is below 1.0 are drawn, at their screen x
                    ' and y.
                    If s.z < 1.0 Then
                        Conduit.Pipeline.DrawString(tag.m_T, Conduit.CurrentWireColour, New On2dPoint(s.x, s.y), True)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Tags do not enlarge the clipping box.
        ''' </summary>
        Public Overrides Sub Grow(ByVal Conduit As IEH_ConduitClippingBox)

        End Sub
    End Class
    Public Sub New()
        MyBase.New("Text Tag", "Tag", "Represents a list of text tags in a Rhino viewport", "Vector", "Point")
    End Sub
    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
        pManager.Register_PointParam("Location", "L", "Location of text tag", False)
        pManager.Register_StringParam("Text", "T", "The text to display", False)
        pManager(0).PreviewGeometry = False
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)

    End Sub
    Protected Friend Overrides Sub Solution_Blank()
        MyBase.Solution_Blank()
        ' The list is cleared rather than replaced, so the bucket's shared reference stays valid.
        m_Tags.Clear()
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
        Dim P As EH_Point = Nothing
        Dim T As EH_String = Nothing

        If iData.GetData(Of EH_Point)(0, P) = False Then Return
        If iData.GetData(Of EH_String)(1, T) = False Then Return
        If P.IsValid = False Then Return
        If T.IsValid = False Then Return
        ' Rejecting invalid or empty text here keeps the EH_TextTag constructor assertions from
        ' firing.
        If T.Length = 0 Then Return

        Dim Tag As New EH_TextTag(P.Point, T.Value)
        m_Tags.Add(Tag)
    End Sub

    ''' <summary>
    ''' Runs the base preview first. The bucket is dropped when there are no tags and otherwise
    ''' reused, which works because it reads the live list.
    ''' </summary>
    Public Overrides Sub BakePreview(ByVal iConduit As Grasshopper.Display.EH_Conduit)
        If iConduit Is Nothing Then Return
        If PreviewGeometry = False Then Return

        MyBase.BakePreview(iConduit)
        If m_Tags.Count = 0 Then
            If Not m_TagBucket Is Nothing Then
                m_TagBucket = Nothing
            End If
            Exit Sub
        End If

        If m_TagBucket Is Nothing Then
            m_TagBucket = New EH_TagBucket(Me, m_Tags)
        End If

        iConduit.AddBucket(m_TagBucket)
    End Sub
    ''' <summary>
    ''' Removes the bucket from the conduit and expires it. Setting it to Nothing makes the next
    ''' BakePreview build a new one.
    ''' </summary>
    Public Overrides Sub ClearPreviewGeometry(ByVal iConduit As EH_Conduit)
        If m_TagBucket Is Nothing = False Then
            If Not iConduit Is Nothing Then iConduit.RemoveBucket(m_TagBucket)
            m_TagBucket.Expired = True
            m_TagBucket = Nothing
        End If
    End Sub
    Protected Friend Overrides Function HtmlHelp_Source() As String
        Dim html As New EH_HtmlFormatter(Me)
        html.Title = "Text tags"
        html.Description = "A text tag component allows you to draw little Strings in the viewport as feedback items. Text and location are specified as input parameters."
        html.ContactURI = "support@plugin-vendor.example"

        html.AddRemark("There is a bug in the TextTag component that sometimes results in incorrect text on the screen.", EH_HtmlFormatterPalette.Red, EH_HtmlFormatterPalette.White)

        Return html.HtmlFormat
    End Function
    Private m_Tags As New List(Of EH_TextTag)
    Private m_TagBucket As EH_TagBucket
End Class

Public Class EH_TextTag3DComponent
    Inherits EH_Component

    ''' <summary>
    ''' Each tag with a point and non-empty text becomes one MRhinoAnnotationText, set up with the
    ''' tag's plane, string and height.
    ''' </summary>
    Public Overrides Sub BakeGeometry(ByVal iDoc As MRhinoDoc, Optional ByVal obj_att As IRhinoObjectAttributes = Nothing)
        MyBase.BakeGeometry(iDoc, obj_att)
        If obj_att Is Nothing Then obj_att = EH_ActiveObject.BakeGeometryDefaultAttributes
        For Each tag As EH_3DTextTag In m_Tags
            If tag.m_P Is Nothing Then Continue For
            If tag.m_T Is Nothing Then Continue For
            If tag.m_T.Length = 0 Then Continue For
            Dim a As New MRhinoAnnotationText
            tag.PopulateRhinoAnnotationText(a)
            a.ModifyAttributes(obj_att)
            iDoc.AddObject(a)
        Next
    End Sub

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_3DTextTag
        End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{EBF4D987-09B9-4825-A735-CAC3D4770C19}")
        End Get
    End Property
    ''' <summary>
    ''' Keeps a copy of the plane along with the text and a positive height.
    ''' </summary>
    Public Class EH_3DTextTag
        Public m_P As OnPlane
        Public m_T As String
        Public m_S As Double
        Public Sub New(ByVal nPlane As OnPlane, ByVal nText As String, ByVal nSize As Double)
            ASSERT_Util.ASSERT(nPlane Is Nothing = False, "EH_3DTextTag cannot be constructed with a null Plane parameter")
            ASSERT_Util.ASSERT(nText Is Nothing = False, "EH_3DTextTag cannot be constructed with a null String parameter")
            ASSERT_Util.ASSERT(nText.Length > 0, "EH_3DTextTag cannot be constructed with a zero-length String parameter")
            ASSERT_Util.ASSERT(nSize > 0, "EH_3DTextTag cannot be constructed with a size smaller than zero")

            m_P = New OnPlane(nPlane)
            m_T = nText
            m_S = nSize
        End Sub
        ''' <summary>
        ''' Baking, the bucket's bounding box and drawing all use this method, so they share the
        ''' same plane, text and height.
        ''' </summary>
        Public Sub PopulateRhinoAnnotationText(ByVal nObject As RMA.Rhino.MRhinoAnnotationText)
            nObject.SetPlane(m_P)
            nObject.SetString(m_T)
            nObject.SetTextHeight(m_S)
        End Sub
    End Class

    Public Class EH_3DTagBucket
        Inherits EH_BasicBucket
        Private m_Tags As List(Of EH_3DTextTag)
        Private m_Box As OnBoundingBox
        Public Sub New(ByVal Owner As EH_TextTag3DComponent, ByVal Tags As List(Of EH_3DTextTag))
            MyBase.New(Owner)
            m_Tags = Tags
            ' The bounding box is computed once here from annotation objects. Tags added after
            ' construction are not in it, and an empty list leaves m_Box as Nothing.
            For Each tag As EH_3DTextTag In m_Tags
                Dim text As New MRhinoAnnotationText
                tag.PopulateRhinoAnnotationText(text)
                If m_Box Is Nothing Then
                    m_Box = New OnBoundingBox(CType(text, MRhinoObject).BoundingBox)
                Else
                    m_Box.Union(CType(text, MRhinoObject).BoundingBox)
                End If
            Next
        End Sub

        Public Overrides Sub Draw(ByVal Conduit As EH_Conduit, ByVal Channel As EH_ConduitChannel)
            If Channel = EH_ConduitChannel.wires Then
                If m_Tags Is Nothing Then Exit Sub
                If m_Tags.Count = 0 Then Exit Sub

                Draw_SetupDefaultWireColour(Conduit)
                Dim att As New On3dmObjectAttributes
                ' One annotation object is repopulated and drawn for each tag instead of creating
                ' one per tag.
                Dim text As New MRhinoAnnotationText(att)
                For Each tag As EH_3DTextTag In m_Tags
                    tag.PopulateRhinoAnnotationText(text)
                    CType(text, MRhinoObject).Draw(Conduit.Pipeline)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Grows by the box fixed at construction, if there is one.
        ''' </summary>
        Public Overrides Sub Grow(ByVal Conduit As IEH_ConduitClippingBox)
            If Not m_Box Is Nothing Then
                Conduit.GrowClippingBox(m_Box)
            End If
        End Sub
    End Class
    Public Sub New()
        MyBase.New("Text Tag 3D", "Tag", "Represents a list of 3D text tags in a Rhino viewport", "Vector", "Point")
        m_Tags = New List(Of EH_3DTextTag)
    End Sub
    Protected Overrides Sub RegisterInputParams(ByVal pManager As EH_Component.EH_InputParamManager)
        pManager.Register_PlaneParam("Location", "L", "Location and orientation of text tag", False)
        pManager.Register_StringParam("Text", "T", "The text to display", False)
        pManager.Register_DoubleParam("Size", "S", "Size of text", 1.0, False)
        InputParams(0).PreviewGeometry = False
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As EH_Component.EH_OutputParamManager)

    End Sub
    Protected Friend Overrides Sub Solution_Blank()
        MyBase.Solution_Blank()
        m_Tags.Clear()
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As EH_Component.EH_IndexList)
        Dim P As OnPlane = Nothing
        Dim T As String = Nothing
        ' NaN compares false with every number. A NaN size passes the S <= 0 check and is only
        ' caught by IsNaN.
        Dim S As Double = Double.NaN

        If iData.GetData(Of OnPlane)(0, P) = False Then Return
        If iData.GetData(Of String)(1, T) = False Then Return
        If iData.GetData(Of Double)(2, S) = False Then Return
        If P Is Nothing Or T Is Nothing Then Return
        If T.Length = 0 Then Return
        If S <= 0 Then Return
        If Double.IsNaN(S) Then Return
        If m_Tags Is Nothing Then m_Tags = New List(Of EH_3DTextTag)

        Dim Tag As New EH_3DTextTag(P, T, S)
        m_Tags.Add(Tag)
    End Sub
    Public Overrides Sub BakePreview(ByVal iConduit As Grasshopper.Display.EH_Conduit)
        If PreviewGeometry = False Then Return
        ' The bucket is rebuilt on every preview, so its bounding box matches the current tags. An
        ' empty list leaves no bucket registered.
        m_TagBucket = Nothing
        If m_Tags.Count = 0 Then Exit Sub

        m_TagBucket = New EH_3DTagBucket(Me, m_Tags)
        iConduit.AddBucket(m_TagBucket)
    End Sub
    Public Overrides Sub ClearPreviewGeometry(ByVal iConduit As EH_Conduit)
        If m_TagBucket Is Nothing = False Then
            If Not iConduit Is Nothing Then iConduit.RemoveBucket(m_TagBucket)
            m_TagBucket.Expired = True
            m_TagBucket = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Created in the constructor and only ever cleared in place.
    ''' </summary>
    Private m_Tags As List(Of EH_3DTextTag)
    Private m_TagBucket As EH_3DTagBucket
End Class
End Namespace
