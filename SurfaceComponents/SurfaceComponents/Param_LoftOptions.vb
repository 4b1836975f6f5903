' Holds the option set for a surface loft as a Grasshopper data type, together with a persistent
' parameter that stores and edits these option sets. EH_LoftOptions keeps seven fields and
' serializes them two ways, as an ordered binary stream and as named keys. It can copy itself into
' loft arguments through ApplyArguments. Its nested proxy exposes the same fields to a property
' grid and writes edits straight into the owning instance. Param_LoftOptions offers a menu editor
' that snapshots the stored values first, so Enter commits the edited set and Escape restores the
' snapshot.
Imports System.ComponentModel

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.GUI

Imports RMA.OpenNURBS
Imports RMA.Rhino

Imports Grasshopper.Kernel.Parameters


Namespace SurfaceComponents

''' <summary>
''' Value type whose fields are all reachable by the nested proxy and the copy routine, so any new
''' field must be added to Set, both write/read pairs and the proxy.
''' </summary>
Public Class EH_LoftOptions
    Inherits EH_Goo

    Protected m_closed As Boolean
    Protected m_adjust As Boolean
    Protected m_rebuild As Integer
    Protected m_refit As Double
    Protected m_type As IArgsRhinoLoft.eLoftType
    Protected m_ends As IArgsRhinoLoft.eLoftEnds
    Protected m_simp As IArgsRhinoLoft.eLoftSimplify

#Region "Constructors"

    Public Sub New()
        m_closed = False
        m_adjust = False
        ' Defaults are no closing, no seam adjustment, 10 rebuild points, a refit tolerance of
        ' 0.01 and no simplification.
        m_rebuild = 10
        m_refit = 0.01
        m_type = CType(0, IArgsRhinoLoft.eLoftType)
        m_ends = CType(3, IArgsRhinoLoft.eLoftEnds)
        m_simp = CType(0, IArgsRhinoLoft.eLoftSimplify)
    End Sub

    Public Sub New(ByVal iargs As EH_LoftOptions)

        ' Copies from another instance; a Nothing argument leaves every field at its language
        ' default (False, 0, 0.0), not the defaults of the parameterless constructor.
        [Set](iargs)

    End Sub


    ''' <summary>
    ''' Copies all seven fields from another instance; the enums and primitives are value types, so
    ''' the two instances share no state afterwards.
    ''' </summary>
    Public Sub [Set](ByVal [in] As EH_LoftOptions)

        If [in] Is Nothing Then Return

        m_closed = [in].m_closed
        m_adjust = [in].m_adjust
        m_rebuild = [in].m_rebuild
        m_refit = [in].m_refit
        m_type = [in].m_type
        m_ends = [in].m_ends
        m_simp = [in].m_simp


    End Sub

#End Region

#Region "Duplicate, ToString"


    Public Overrides Function Duplicate() As IEH_Goo

        ' Returns an independent copy through the copy constructor.
        Return DuplicateLoftOptions()

    End Function

    Public Function DuplicateLoftOptions() As EH_LoftOptions

        Return New EH_LoftOptions(Me)

    End Function

    ''' <summary>
    ''' Builds a label from the loft type, the closed flag and the active fitting setting, e.g. type
    ''' 2, closed and simplify 1 with 10 points gives " Tight Closed Loft {Rebuild: 10}". A type of
    ''' 0 adds no word, so the default options give " Loft" with a leading space.
    ''' </summary>
    Public Overrides Function ToString() As String

        Dim sim_add As String = String.Empty

        Select Case m_simp
            Case 1
                ' Doubled braces are escaped literal braces in String.Format, so only {0} is
                ' replaced.
                sim_add = String.Format(" {{Rebuild: {0}}}", m_rebuild)
            Case 2
                sim_add = String.Format(" {{Refit: {0}{1}}}", m_refit, EH_DataConverter.RhinoUnitSymbol())
        End Select

        Dim p_add As String = String.Empty

        ' These are the stored numbers, which differ from the proxy's ProxyType numbering for
        ' Uniform, Straight and Developable.
        Select Case m_type
            Case 1
                p_add = " Loose"
            Case 2
                p_add = " Tight"
            Case 5
                p_add = " Uniform"
            Case 4
                p_add = " Developable"
            Case 3
                p_add = " Straight"
        End Select

        Dim c_add As String = String.Empty

        If m_closed Then c_add = " Closed"

        Return String.Format("{0}{1} Loft{2}", p_add, c_add, sim_add)

    End Function


#End Region

#Region "Properties and types"


    ''' <summary>
    ''' Only the parameter of the active fitting method is checked: rebuild counts of 1 or less fail
    ''' under method 1, and negative tolerances fail under method 2. The other fields are not
    ''' examined.
    ''' </summary>
    Public Overrides ReadOnly Property IsValid() As Boolean
        Get
            Select Case m_simp
                Case 1
                    If m_rebuild <= 1 Then Return False
                Case 2
                    If m_refit < 0 Then Return False
            End Select

            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property TypeDescription() As String
        Get
            Return "Rhino Surface Loft Options"
        End Get
    End Property

    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return "Loft Options"
        End Get
    End Property

    ''' <summary>
    ''' Copies the closed flag, refit tolerance, rebuild count, fitting method and loft type onto
    ''' the given arguments.
    ''' </summary>
    Public Sub ApplyArguments(ByVal args As MArgsRhinoLoft)

        args.SetClosed(m_closed)
        args.SetRefitTolerance(m_refit)
        args.SetRebuildPointCount(m_rebuild)
        args.SetSimplifyMethod(CInt(m_simp))
        args.SetLoftType(CInt(m_type))

        ' Runs after the method has been set so it can override it: Refit with a tolerance of zero
        ' or less falls back to method 0. For example, a tolerance of 0 under Refit sends method
        ' 0.
        If m_simp = 2 And m_refit <= 0.0 Then
            args.SetSimplifyMethod(0)
        End If

    End Sub

#End Region

#Region "Data Properties"

    Public Property AdjustSeams() As Boolean
        Get
            Return m_adjust
        End Get
        Set(ByVal value As Boolean)
            m_adjust = value
        End Set
    End Property

    Public Property ClosedLoft() As Boolean
        Get
            Return m_closed
        End Get
        Set(ByVal value As Boolean)
            m_closed = value
        End Set
    End Property


    Public Property RebuildCount() As Integer
        Get
            Return m_rebuild
        End Get
        Set(ByVal value As Integer)
            ' Clamps to 2..1000, e.g. 1 becomes 2 and 5000 becomes 1000.
            value = Math.Max(value, 2)
            value = Math.Min(value, 1000)
            m_rebuild = value
        End Set
    End Property


    Public Property RefitTolerance() As Double
        Get
            Return m_refit
        End Get
        Set(ByVal value As Double)
            ' Only a lower bound of 1e-8 applies, so 0 or a negative value becomes 1e-8.
            value = Math.Max(value, 0.00000001)
            m_refit = value
        End Set
    End Property

    Public Property LoftType() As IArgsRhinoLoft.eLoftType
        Get
            Return m_type
        End Get
        Set(ByVal value As IArgsRhinoLoft.eLoftType)
            ' Stored without range checks, unlike RebuildCount and RefitTolerance.
            m_type = value
        End Set
    End Property


    Public Property LoftFit() As IArgsRhinoLoft.eLoftSimplify
        Get
            Return m_simp
        End Get
        Set(ByVal value As IArgsRhinoLoft.eLoftSimplify)
            m_simp = value
        End Set
    End Property

#End Region


#Region "Proxy class"

    ''' <summary>
    ''' The proxy wraps this very instance, so property grid edits change it directly rather than a
    ''' copy.
    ''' </summary>
    Public Overrides Function EmitProxy() As IEH_GooProxy
        Return New EH_LoftOptionsProxy(Me)
    End Function

    Public Class EH_LoftOptionsProxy
        Inherits EH_GooProxy(Of EH_LoftOptions)

        Public Sub New(ByVal nOwner As EH_LoftOptions)
            MyBase.New(nOwner)
        End Sub


#Region "Property Grid"

#Region "General"

        <CategoryAttribute("Properties"), DescriptionAttribute("If True, the loft will be closed")> _
        Public Property [Closed]() As Boolean
            Get
                Return Me.m_owner.m_closed
            End Get
            Set(ByVal value As Boolean)
                Me.m_owner.m_closed = value
            End Set
        End Property

        <CategoryAttribute("Properties"), DescriptionAttribute("If True, closed input curves will be adjusted so their seams match up")> _
        Public Property [Adjust]() As Boolean
            Get
                Return Me.m_owner.m_adjust
            End Get
            Set(ByVal value As Boolean)
                Me.m_owner.m_adjust = value
            End Set
        End Property

        ''' <summary>
        ''' Grid-facing numbering that the Type property translates to and from the stored values:
        ''' Uniform 3 maps to stored 5, Straight 4 to 3 and Developable 5 to 4. The others keep
        ''' their numbers.
        ''' </summary>
        Public Enum ProxyType

            [Normal] = 0
            [Loose] = 1
            [Tight] = 2
            [Uniform] = 3
            [Straight] = 4
            [Developable] = 5

        End Enum

        <CategoryAttribute("Properties"), DescriptionAttribute("Specifies the type of loft")> _
        Public Property [Type]() As ProxyType
            Get
                Select Case Me.m_owner.m_type

                    Case 0
                        Return ProxyType.Normal
                    Case 1
                        Return ProxyType.Loose
                    Case 2
                        Return ProxyType.Tight
                    Case 5
                        Return ProxyType.Uniform
                    Case 3
                        Return ProxyType.Straight
                    Case 4
                        Return ProxyType.Developable

                End Select

                ' A stored value outside the mapped cases returns Nothing, which for an enum is 0
                ' and shows as Normal.
                Return Nothing
            End Get
            Set(ByVal value As ProxyType)
                Select Case value
                    Case ProxyType.[Developable] : Me.m_owner.m_type = CType(4, IArgsRhinoLoft.eLoftType)
                    Case ProxyType.[Loose] : Me.m_owner.m_type = CType(1, IArgsRhinoLoft.eLoftType)
                    Case ProxyType.[Normal] : Me.m_owner.m_type = CType(0, IArgsRhinoLoft.eLoftType)
                    Case ProxyType.[Straight] : Me.m_owner.m_type = CType(3, IArgsRhinoLoft.eLoftType)
                    Case ProxyType.[Tight] : Me.m_owner.m_type = CType(2, IArgsRhinoLoft.eLoftType)
                    Case ProxyType.Uniform : Me.m_owner.m_type = CType(5, IArgsRhinoLoft.eLoftType)

                End Select
            End Set
        End Property

#End Region

#Region "Fitting"

        Public Enum ProxyFitting

            [None] = 0
            [Rebuild] = 1
            [Refit] = 2

        End Enum

        <CategoryAttribute("Fitting"), DescriptionAttribute("Specifies the fitting algorithm to use on the lofted surfaces")> _
        Public Property [Method]() As ProxyFitting
            Get
                Select Case Me.m_owner.m_simp

                    Case 0
                        Return ProxyFitting.None
                    Case 1
                        Return ProxyFitting.Rebuild
                    Case 2
                        Return ProxyFitting.Refit
                End Select

                ' As with Type, an unmatched stored value shows as None (0).
                Return Nothing
            End Get
            Set(ByVal value As ProxyFitting)
                Select Case value
                    Case ProxyFitting.None : Me.m_owner.m_simp = CType(0, IArgsRhinoLoft.eLoftSimplify)
                    Case ProxyFitting.Rebuild : Me.m_owner.m_simp = CType(1, IArgsRhinoLoft.eLoftSimplify)
                    Case ProxyFitting.Refit : Me.m_owner.m_simp = CType(2, IArgsRhinoLoft.eLoftSimplify)
                End Select
            End Set
        End Property


        <CategoryAttribute("Fitting"), DescriptionAttribute("The number of control points used for rebuilding")> _
        Public Property [Rebuild]() As Integer
            Get
                Return Me.m_owner.m_rebuild
            End Get
            Set(ByVal value As Integer)
                ' Repeats the same 2..1000 clamp as RebuildCount, since the proxy writes the field
                ' directly.
                value = Math.Max(value, 2)
                value = Math.Min(value, 1000)
                Me.m_owner.m_rebuild = value
            End Set
        End Property


        <CategoryAttribute("Fitting"), DescriptionAttribute("Tolerance used during refitting")> _
        Public Property [Refit]() As Double
            Get
                Return Me.m_owner.m_refit
            End Get
            Set(ByVal value As Double)
                ' Same 1e-8 lower bound as RefitTolerance.
                value = Math.Max(value, 0.00000001)
                Me.m_owner.m_refit = value
            End Set
        End Property

#End Region

#End Region

    End Class

#End Region

#Region "Write, Read"

    ''' <summary>
    ''' Writes the seven fields in a fixed order; Read_WRM must read the same types in exactly this
    ''' order, or later fields are misread.
    ''' </summary>
    Public Overrides Function Write_WRM(ByVal iWriter As Grasshopper.Archive.IEH_ArchiveWriter) As Boolean

        iWriter.WriteBoolean(m_adjust)
        iWriter.WriteBoolean(m_closed)
        iWriter.WriteInt32(m_rebuild)
        iWriter.WriteDouble(m_refit)
        iWriter.WriteInt32(CInt(m_type))
        iWriter.WriteInt32(CInt(m_ends))
        iWriter.WriteInt32(CInt(m_simp))

        Return True

    End Function

    ''' <summary>
    ''' Reads the fields back in the order Write_WRM wrote them, casting stored integers to enums
    ''' without range checks.
    ''' </summary>
    Public Overrides Function Read_WRM(ByVal iReader As Grasshopper.Archive.IEH_ArchiveReader) As Boolean

        m_adjust = iReader.ReadBoolean()
        m_closed = iReader.ReadBoolean()
        m_rebuild = iReader.ReadInt32()
        m_refit = iReader.ReadDouble()
        m_type = CType(iReader.ReadInt32(), IArgsRhinoLoft.eLoftType)
        m_ends = CType(iReader.ReadInt32(), IArgsRhinoLoft.eLoftEnds)
        m_simp = CType(iReader.ReadInt32(), IArgsRhinoLoft.eLoftSimplify)

        Return True

    End Function


    ''' <summary>
    ''' Keyed form of the same seven fields; the keys must match those used in Read.
    ''' </summary>
    Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean

        writer.SetBoolean("Adjust", m_adjust)
        writer.SetBoolean("Closed", m_closed)
        writer.SetInt32("Rebuild", m_rebuild)
        writer.SetDouble("Refit", m_refit)
        writer.SetInt32("LoftType", CInt(m_type))
        writer.SetInt32("LoftEnds", CInt(m_ends))
        writer.SetInt32("LoftSimp", CInt(m_simp))

        Return True

    End Function

    ''' <summary>
    ''' Restores each field by the key that Write used; enum values are cast from stored integers
    ''' without validation.
    ''' </summary>
    Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean

        m_adjust = reader.GetBoolean("Adjust")
        m_closed = reader.GetBoolean("Closed")
        m_rebuild = reader.GetInt32("Rebuild")
        m_refit = reader.GetDouble("Refit")

        m_type = CType(reader.GetInt32("LoftType"), IArgsRhinoLoft.eLoftType)
        m_ends = CType(reader.GetInt32("LoftEnds"), IArgsRhinoLoft.eLoftEnds)
        m_simp = CType(reader.GetInt32("LoftSimp"), IArgsRhinoLoft.eLoftSimplify)

        Return True

    End Function

#End Region

End Class

''' <summary>
''' Persistent parameter storing EH_LoftOptions values; it is hidden from the UI and is edited
''' through a custom menu item.
''' </summary>
Public Class Param_LoftOptions
    Inherits EH_PersistentParam(Of EH_LoftOptions)

    Public Sub New()
        MyBase.New(New EH_InstanceDescription("Loft Options", "Loft", "Represents a list of Loft options", "Surface", "Util"), False)
    End Sub


    Public Overrides ReadOnly Property ExposeInUI() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' No user prompt: a single value is always a fresh default option set.
    ''' </summary>
    Protected Overrides Function Prompt_Singular(ByRef value As EH_LoftOptions) As IRhinoCommand.result
        value = New EH_LoftOptions()
        Return IRhinoCommand.result.success
    End Function

    Protected Overrides Function Prompt_Plural(ByVal values As System.Collections.Generic.List(Of EH_LoftOptions)) As IRhinoCommand.result
        Return Prompt_ManageCollection(values)
    End Function

    ''' <summary>
    ''' Builds a menu item that hosts a LoftOptionsUI editor and takes a snapshot of the stored
    ''' values, which Menu_LoftOptionsKeyDown uses to commit or roll back.
    ''' </summary>
    Protected Overrides Function Menu_CustomSingleValueItem() As System.Windows.Forms.ToolStripMenuItem

        Dim item = New ToolStripMenuItem("Loft options")

        Dim UI As New LoftOptionsUI

        ' The editor starts from the one stored value only when exactly one exists; with none or
        ' several it starts from defaults.
        If Me.m_PersistentData.Count = 1 Then
            UI.SetArgs(Me.m_PersistentData(0))
        Else
            UI.SetArgs(New EH_LoftOptions())
        End If

        ' The snapshot holds copies, so edits made to the stored objects while the menu is open do
        ' not change what Escape restores.
        m_old_options = New List(Of EH_LoftOptions)
        For Each prm As EH_LoftOptions In Me.m_PersistentData
            m_old_options.Add(prm.DuplicateLoftOptions())
        Next

        EH_DefinitionObject.Menu_AppendGenericCustomItem(item.DropDown, UI, AddressOf Menu_LoftOptionsKeyDown, True, 150, True)

        Return item

    End Function

    ''' <summary>
    ''' An empty override, so no additional prompt items are appended to the menu.
    ''' </summary>
    Protected Overrides Sub Menu_AppendPromptMore(ByVal iMenu As System.Windows.Forms.ToolStripDropDown)

    End Sub

    Protected Sub Menu_LoftOptionsKeyDown(ByVal sender As EH_MenuCustomControlCollection, ByVal e As KeyEventArgs)

        Select Case e.KeyCode
            ' Enter replaces every stored value with a copy of the edited one (the editor goes on
            ' writing into its own) and triggers a new solution.
            Case Keys.Enter, Keys.Return
                'apply
                Me.m_PersistentData.Clear()
                Me.m_PersistentData.Add(CType(sender.Control, LoftOptionsUI).GetArgs().DuplicateLoftOptions())
                ' Expiring the solution makes downstream components recompute with the committed
                ' value.
                Me.OnSolutionExpired(True)

            Case Keys.Escape, Keys.Cancel


                'put back old values
                Me.m_PersistentData.Clear()
                ' The snapshot exists only once the menu item has been built; without it, Escape
                ' leaves the stored data empty.
                If m_old_options IsNot Nothing Then
                    Me.m_PersistentData.AddRange(m_old_options)
                End If
                Me.OnSolutionExpired(True)
        End Select

    End Sub

    ''' <summary>
    ''' Snapshot of the stored values taken when the menu item is built; it is read only by the
    ''' Escape branch.
    ''' </summary>
    Protected m_old_options As List(Of EH_LoftOptions)

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            Return New Guid("{A8DA9901-F5FB-49ec-9CD1-DFA7B788263E}")
        End Get
    End Property

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
        Get
            Return My.Resources.Default_24x24_Parameter_LoftOptions
        End Get
    End Property

End Class
End Namespace
