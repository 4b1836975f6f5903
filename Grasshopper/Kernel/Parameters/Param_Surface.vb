' Defines a geometry parameter for surfaces. It can reference surface objects from the Rhino
' model, draw a preview of its volatile data, and optionally force every collected surface into a
' unit parameter domain. The m_UnitDomain flag ties these together. The context menu toggles it
' and expires the solution. OnVolatileDataCollected reads it after each collection and replaces
' non-unit surfaces with reparameterized copies. Both the WRM archive methods and the GH_IO
' Read/Write methods store it alongside the base class data.
Imports System.Drawing
Imports System.Windows.Forms
Imports Grasshopper.Kernel
Imports Grasshopper.GUI
Imports Grasshopper.GUI.HTML
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Extensions
Imports Grasshopper.Archive
Imports Grasshopper.Display
Imports Grasshopper.Plugin
Imports RMA
Imports RMA.Rhino
Imports RMA.OpenNURBS
Namespace Kernel.Parameters
    Public Class Param_Surface
        Inherits EH_PersistentGeometryParam(Of EH_Surface)

        ''' <summary>When True, collected surfaces are reparameterized to the unit domain.</summary>
        Protected m_UnitDomain As Boolean

#Region "constructors"
        Public Sub New()
            MyBase.New(New EH_InstanceDescription("Surface", _
                                                  "Srf", _
                                                  "Represents a list of 3D Surfaces", _
                                                  "Params", _
                                                  "Geometry"), False)
            ' Starts switched off, so a new parameter keeps each surface's intrinsic domain.
            m_UnitDomain = False
        End Sub
#End Region

#Region "Methods"
        Protected Overrides Function InstantiateT() As EH_Surface
            Return New EH_Surface
        End Function
        ''' <summary>
        ''' Asks for a single referenced surface. A Nothing list means the pick was aborted and
        ''' returns cancel. Exactly one surface returns success. Any other count, including zero,
        ''' returns failure and leaves value as it was.
        ''' </summary>
        Protected Overrides Function Prompt_Singular(ByRef value As EH_Surface) As Rhino.IRhinoCommand.Result
            Dim list As List(Of EH_Surface) = EH_Surface.GetSurface("Surface object to reference", False, False)
            If list Is Nothing Then Return Rhino.IRhinoCommand.Result.cancel

            Select Case list.Count
                Case 1
                    value = list(0)
                    Return Rhino.IRhinoCommand.Result.success
                Case Else
                    Return Rhino.IRhinoCommand.Result.failure
            End Select
        End Function
        Protected Overrides Function Prompt_Plural(ByVal value As System.Collections.Generic.List(Of EH_Surface)) As Rhino.IRhinoCommand.Result
            Try
                ' Differs from the singular call only in its prompt text and its last argument.
                Dim list As List(Of EH_Surface) = EH_Surface.GetSurface("Surface objects to reference", False, True)
                If list Is Nothing Then Return Rhino.IRhinoCommand.Result.cancel
                ' An empty selection is treated like an abort, so the caller sees cancel rather
                ' than a success that added nothing.
                If list.Count = 0 Then Return Rhino.IRhinoCommand.Result.cancel

                ' The null check on value runs after picking. A Nothing list is reported through
                ' ASSERT_Util and returns cancel without adding anything.
                If value Is Nothing Then
                    ASSERT_Util.ASSERT(False, "Prompt_Plural cannot be called with a null reference.")
                    Return Rhino.IRhinoCommand.Result.cancel
                End If

                value.AddRange(list)
                Return Rhino.IRhinoCommand.Result.success

            Catch ex As Exception
                ' Any exception raised while picking or adding is reported through ASSERT_Util and
                ' turned into cancel, instead of propagating to the caller.
                ASSERT_Util.ASSERT(False, "Surface picker threw an exception: " & ex.Message)
                Return Rhino.IRhinoCommand.Result.cancel
            End Try
        End Function
    
        ''' <summary>
        ''' Builds the preview from the current volatile data. Only surfaces whose LoadGeometry
        ''' returns True are included, each wrapped in a new OnBrep built from its BRep. The list is
        ''' handed to an EH_BRepBucket tied to this parameter.
        ''' </summary>
        Protected Overrides Function CreatePreviewBucket() As Grasshopper.Display.IEH_ConduitBucket
            Dim breps As New List(Of OnBrep)
            For Each item As EH_Surface In m_VolatileData
                If item.LoadGeometry Then breps.Add(New OnBrep(item.BRep))
            Next
            Return New Grasshopper.Display.EH_BRepBucket(Me, breps)
        End Function
        Public Overrides ReadOnly Property PreviewCapable() As Boolean
            Get
                Return True
            End Get
        End Property
#End Region

#Region "UI.Components"

        Public Overrides Sub Menu_AppendDerivedItems(ByVal iMenu As System.Windows.Forms.ToolStripDropDown)
            MyBase.Menu_AppendDerivedItems(iMenu)
            ' Output parameters receive only the base menu items and no Reparameterize option.
            If Me.Kind = EH_ParamKind.Output Then Exit Sub

            EH_DefinitionObject.Menu_AppendSeparator(iMenu)
            ' m_UnitDomain is passed in so the item reflects the current setting. Clicking it
            ' calls Menu_ReparameterizeClicked.
            EH_DefinitionObject.Menu_AppendGenericMenuItem(iMenu, "Reparameterize", AddressOf Me.Menu_ReparameterizeClicked, Nothing, Nothing, True, Me.m_UnitDomain)
        End Sub

        Private Sub Menu_ReparameterizeClicked(ByVal sender As Object, ByVal e As System.EventArgs)
            ' After the toggle, expiring the solution makes the next collection either apply or
            ' drop the unit domain in OnVolatileDataCollected.
            m_UnitDomain = Not m_UnitDomain
            MyBase.OnSolutionExpired(True)
        End Sub

        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_SurfaceParameter
            End Get
        End Property
#End Region

#Region "Implementation of IEH_Attributes"
        Public Overrides ReadOnly Property TypeName() As String
            Get
                Return "Surface"
            End Get
        End Property
#End Region

#Region "Implementation of IEH_InstanceHelpProvider"
        Protected Friend Overrides Function HtmlHelp_Source() As String
            Dim html As New GUI.HTML.EH_HtmlFormatter(Me)
            html.Title = "Surface parameter"
            html.Description = "Represents a list of Surface geometry. Surface geometry is the common denominator of all surface types in Grasshopper."
            html.ContactURI = "contact@plugin-vendor.example"

            html.AddRemark("Surface data can either be inherited from other components inside the Grasshopper Network, or they can be referenced " & _
                "objects in the Rhino model. If you reference an existing surface object, this Grasshopper Network becomes dependent to your current Rhino model.", _
                EH_HtmlFormatterPalette.Black, EH_HtmlFormatterPalette.White)

            html.AddRemark("Surface geometry in Grasshopper supports trim curves, which differentiates it from OpenNurbs surfaces. " & _
                "Components that deal with surfaces, are often smart enough to take trims into account as well. If you want to operate on the " & _
                "underlying base surface, you must first untrim it using the Untrim Component.", EH_HtmlFormatterPalette.Black, EH_HtmlFormatterPalette.White)

            html.AddRemark("Surface geometry can have any intrinsic parameter domain, depending on what subtype of surface is represented " & _
                                "and the method of creation that was used. However, by enabling the 'Reparameterize' option in Parameter menu, " & _
                                "all local surfaces will be forced unit domains in both u and v directions (0.0 ~ 1.0).", _
                                EH_HtmlFormatterPalette.Black, EH_HtmlFormatterPalette.White)

            html.AddRemark("Surface geometry can instantiate itself from all other surface types such as Spheres, Cylinders " & _
                "Single-Face BReps and Cones (incomplete list).", EH_HtmlFormatterPalette.Black, EH_HtmlFormatterPalette.White)

            html.AddRemark("If confronted with uncastable data, the parameter will contain an error message for each failed conversion", _
                EH_HtmlFormatterPalette.Black, EH_HtmlFormatterPalette.White)
            Return html.HtmlFormat
        End Function
#End Region

#Region "Data"
        ''' <summary>
        ''' Runs after the base collection. When m_UnitDomain is off, the collected data passes
        ''' through unchanged.
        ''' </summary>
        Protected Overrides Sub OnVolatileDataCollected()
            MyBase.OnVolatileDataCollected()
            If Not m_UnitDomain Then Exit Sub

            For i As Integer = 0 To m_VolatileData.Count - 1
                Dim srf As EH_Surface = m_VolatileData(i)
                ' Nothing and invalid entries are skipped and stay in place, so the list length
                ' and indices are preserved.
                If srf Is Nothing Then Continue For
                If Not srf.IsValid Then Continue For
                ' Surfaces whose u and v domains are already exactly 0 to 1 are left alone. The
                ' comparison is exact, so a domain ending at 0.9999999 is still reparameterized.
                If srf.Surface.Domain(0).m_t(0) = 0.0 AndAlso srf.Surface.Domain(0).m_t(1) = 1.0 AndAlso _
                   srf.Surface.Domain(1).m_t(0) = 0.0 AndAlso srf.Surface.Domain(1).m_t(1) = 1.0 Then Continue For

                ' Works on a duplicate and writes it back into slot i, so the surface object that
                ' was collected is not modified. Example: a surface with u domain 0 to 10 and v
                ' domain 2 to 5 is replaced by a copy whose face domain is 0 to 1 in both
                ' directions.
                Dim dup As EH_Surface = srf.DuplicateSurfaceGeometry()
                dup.Face.SetDomain(New OnInterval(0.0, 1.0), New OnInterval(0.0, 1.0))
                m_VolatileData(i) = dup
            Next
        End Sub
#End Region
    
#Region "GUID"
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                ' Parses the same literal on every call, so every Param_Surface reports the same
                ' identity.
                Return New System.Guid("{DEAF8653-5528-4286-807C-3DE8B8DAD781}")
            End Get
        End Property
#End Region

#Region "Serialization"
        Public Overrides Function Write_WRM(ByVal iWriter As IEH_ArchiveWriter) As Boolean
            Dim rc As Boolean = MyBase.Write_WRM(iWriter)
            ' The flag is written after the base data, so Read_WRM must read it at the same
            ' position.
            iWriter.WriteBoolean(m_UnitDomain)
            Return rc
        End Function
        Public Overrides Function Read_WRM(ByVal iReader As IEH_ArchiveReader) As Boolean
            Dim rc As Boolean = MyBase.Read_WRM(iReader)
            ' Archives that are not newer than the version compared here carry no flag, so nothing
            ' is read and the flag falls back to False. Reading it anyway would consume bytes
            ' belonging to whatever follows.
            If iReader.Archive.Version.CompareTo(0, 1, 571) = EH_VersionComparison.IAmNewer Then
                m_UnitDomain = iReader.ReadBoolean()
            Else
                m_UnitDomain = False
            End If
            Return rc
        End Function
        Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
            Dim rc As Boolean = MyBase.Write(writer)
            ' The key "UnitizeStream" must stay identical to the one read back in Read.
            writer.SetBoolean("UnitizeStream", m_UnitDomain)
            Return rc
        End Function
        Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
            Dim rc As Boolean = MyBase.Read(reader)
            ' Reads the flag under the same key used by Write, after the base data has been read.
            m_UnitDomain = reader.GetBoolean("UnitizeStream")
            Return rc
        End Function
#End Region

    End Class


End Namespace
