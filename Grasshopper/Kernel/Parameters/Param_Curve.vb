' Defines a curve parameter whose items come either from upstream data or from curve objects the
' user picks in the Rhino model, and which draws those curves as a preview. The field m_UnitDomain
' is the state that ties the class together. The Reparameterize menu item toggles it and expires
' the solution. OnVolatileDataCollected runs after the base class's own collection step, which it
' calls first, and when the flag is on it rewrites curve domains to 0 to 1. Both serialization
' pairs store the flag so it survives saving and loading.
Imports Grasshopper.Display
Imports Grasshopper.GUI
Imports Grasshopper.GUI.HTML
Imports Grasshopper.Plugin
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters

Imports RMA.Rhino

Namespace Kernel.Parameters
    Public Class Param_Curve : Inherits EH_PersistentGeometryParam(Of EH_Curve)

#Region "Constructor"

        Public Sub New()
            MyBase.New(New EH_InstanceDescription("Curve", "Crv", "Represents a list of 3D Curves", "Params", "Geometry"), False)
        End Sub

#End Region

#Region "Managed EH_Curve instantiator"

        Protected Overrides Function InstantiateT() As EH_Curve
            Return New EH_Curve()
        End Function

#End Region

#Region "MRhinoGet methods to prompt for values"

        ''' <summary>
        ''' A null list from GetCurve is treated as a user cancel. Any count other than exactly one
        ''' is reported as failure, and in that case value is left untouched.
        ''' </summary>
        Protected Overrides Function Prompt_Singular(ByRef value As EH_Curve) As IRhinoCommand.result
            Dim lCrv As List(Of EH_Curve) = EH_Curve.GetCurve("Curve object to reference", False, False)
            If lCrv Is Nothing Then Return IRhinoCommand.result.cancel
            If lCrv.Count = 1 Then
                value = lCrv(0)
                Return IRhinoCommand.result.success
            Else
                Return IRhinoCommand.result.failure
            End If
        End Function

        ''' <summary>
        ''' Picked curves are appended to the caller's list rather than replacing its contents. Both
        ''' a null result and an empty selection count as cancel, so success means at least one
        ''' curve was added.
        ''' </summary>
        Protected Overrides Function Prompt_Plural(ByVal value As List(Of EH_Curve)) As IRhinoCommand.result
            Dim lCrv As List(Of EH_Curve) = EH_Curve.GetCurve("Curve objects to reference", False, True)
            If lCrv Is Nothing Then Return IRhinoCommand.result.cancel
            If lCrv.Count = 0 Then Return IRhinoCommand.result.cancel
            value.AddRange(lCrv)
            Return IRhinoCommand.result.success
        End Function

#End Region

#Region "Preview Functions"

        ''' <summary>
        ''' Null entries are skipped, as are entries whose conversion to OnCurve yields Nothing, so
        ''' the bucket holds only curves that can be drawn.
        ''' </summary>
        Protected Overrides Function CreatePreviewBucket() As IEH_ConduitBucket
            Dim pLines As New List(Of RMA.OpenNURBS.OnCurve)
            For Each item As EH_Curve In m_VolatileData
                If item Is Nothing Then Continue For
                Dim pItem As RMA.OpenNURBS.OnCurve = CType(item, RMA.OpenNURBS.OnCurve)
                If Not pItem Is Nothing Then pLines.Add(pItem)
            Next
            Return New EH_CurveBucket(Me, pLines)
        End Function

        Public Overrides ReadOnly Property TypeName() As String
            Get
                Return "Curve"
            End Get
        End Property

        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_CurveParameter
            End Get
        End Property

        Public Overrides ReadOnly Property PreviewCapable() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides Sub Menu_AppendDerivedItems(ByVal iMenu As System.Windows.Forms.ToolStripDropDown)
            MyBase.Menu_AppendDerivedItems(iMenu)
            ' Reparameterize is offered only on parameters that are not outputs. m_UnitDomain is
            ' passed as the item's last argument, so the item's state follows the flag.
            If Kind = EH_ParamKind.Output Then Return

            EH_DefinitionObject.Menu_AppendSeparator(iMenu)
            EH_DefinitionObject.Menu_AppendGenericMenuItem(iMenu, "Reparameterize", AddressOf Menu_ReparameterizeClicked, Nothing, Nothing, True, m_UnitDomain)

        End Sub

        Private Sub Menu_ReparameterizeClicked(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Passing True to OnSolutionExpired makes the next solution run
            ' OnVolatileDataCollected again, which either applies or skips the unit-domain step
            ' under the new flag value.
            m_UnitDomain = Not m_UnitDomain
            OnSolutionExpired(True)
        End Sub
#End Region

#Region "Help"
        Protected Friend Overrides Function HtmlHelp_Source() As String
            Dim HTML_Help As New EH_HtmlFormatter(Me)

            HTML_Help.Title = "Curve parameter"
            HTML_Help.Description = "Represents a list of Curve geometry. Curve geometry is the common denominator of all curve types in Grasshopper."
            HTML_Help.ContactURI = "contact@developer.example"
            HTML_Help.AddRemark("Curve data can either be inherited from other components inside the Grasshopper Network, or they can be referenced objects in the Rhino model. If you reference an existing curve or edge object, this Grasshopper Network becomes dependent to your current Rhino model.", EH_HtmlFormatterPalette.Black, EH_HtmlFormatterPalette.White)
            HTML_Help.AddRemark("Curve geometry can have any intrinsic parameter domain, depending on what subtype of curve is represented and the method of creation that was used. However, by enabling the 'Reparameterize' option in Parameter menu, all local curves will be forced unit domains (0.0 ~ 1.0).", EH_HtmlFormatterPalette.Black, EH_HtmlFormatterPalette.White)
            HTML_Help.AddRemark("Curve geometry can instantiate itself from all other curve types such as Lines, Polylines, Circles and Arcs (incomplete list)", EH_HtmlFormatterPalette.Black, EH_HtmlFormatterPalette.White)
            HTML_Help.AddRemark("If confronted with uncastable data, the parameter will contain an error message for each failed conversion", EH_HtmlFormatterPalette.Black, EH_HtmlFormatterPalette.White)

            Return HTML_Help.HtmlFormat()
        End Function

#End Region

#Region "Post Collection Transformations"

        ''' <summary>
        ''' When True, collected curves are given the domain 0 to 1. It defaults to False, so new
        ''' parameters and archives written without the flag leave domains as they are.
        ''' </summary>
        Private m_UnitDomain As Boolean = False

        Protected Overrides Sub OnVolatileDataCollected()
            MyBase.OnVolatileDataCollected()

            ' With the flag off, the collected data passes through unchanged.
            If Not m_UnitDomain Then Return
            For i As Integer = 0 To m_VolatileData.Count - 1
                Dim pCrv As EH_Curve = m_VolatileData(i)
                If pCrv Is Nothing Then Continue For
                ' Entries whose geometry does not load are left in the list as they are.
                If pCrv.LoadGeometry Then
                    ' A curve whose domain is already exactly 0.0 to 1.0 is kept. Any other curve,
                    ' for example one with domain 2.5 to 7.0, is replaced at the same index by a
                    ' duplicate set to 0 to 1, so the list length and order stay the same.
                    If pCrv.Curve.Domain.m_t(0) = 0.0 AndAlso pCrv.Curve.Domain.m_t(1) = 1.0 Then Continue For
                    ' SetDomain is called on the copy, so the instance the data was collected from
                    ' keeps its own domain.
                    Dim pDup As EH_Curve = pCrv.DuplicateCurve
                    pDup.Curve.SetDomain(0.0, 1.0)
                    m_VolatileData(i) = pDup
                End If
            Next
        End Sub

#End Region

#Region "Custom Serialization Functions"
        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{D5967B9F-E8EE-436b-A8AD-29FDCECF32D5}")
            End Get
        End Property

#Region "Version 0.1.568"

        Public Overrides Function Write_WRM(ByVal iWriter As Grasshopper.Archive.IEH_ArchiveWriter) As Boolean
            Dim bResult As Boolean = MyBase.Write_WRM(iWriter)

            ' The flag is written after the base data, so Read_WRM must read it at the same point,
            ' right after the base read.
            iWriter.WriteBoolean(m_UnitDomain)

            Return bResult
        End Function

        Public Overrides Function Read_WRM(ByVal iReader As Grasshopper.Archive.IEH_ArchiveReader) As Boolean
            Dim bResult As Boolean = MyBase.Read_WRM(iReader)

            ' Only archives newer than 0.1.568 contain the flag. For older archives it is set to
            ' False instead of reading a value that is not there.
            If iReader.Archive.Version.CompareTo(0, 1, 568) = EH_VersionComparison.IAmNewer Then
                m_UnitDomain = iReader.ReadBoolean
            Else
                m_UnitDomain = False
            End If

            Return bResult
        End Function

#End Region

#Region "Version 0.2.5"

        Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
            Dim bResult As Boolean = MyBase.Write(writer)

            ' The key UnitizeStream must match the one Read looks up.
            writer.SetBoolean("UnitizeStream", m_UnitDomain)

            Return bResult
        End Function

        Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
            Dim bResult As Boolean = MyBase.Read(reader)

            m_UnitDomain = reader.GetBoolean("UnitizeStream")

            Return bResult
        End Function

#End Region

#End Region

    End Class

End Namespace
