' Holds values of any type, each wrapped in EH_Object, and draws whatever of them the viewport can
' show. Preview data is built lazily into one cached EH_GenericBucket: BakePreview fills it from
' the volatile data on its first call with data present and re-adds the same bucket on later
' calls. Solution_Blank, an empty data set and ClearPreviewGeometry each drop the cache, so the
' next bake rebuilds it from current data. The other members give the type name, icon, HTML help
' and a fixed Guid.
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms

Imports RMA.Rhino
Imports RMA.OpenNURBS

Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Components
Imports Grasshopper.Display
Imports Grasshopper.GUI.HTML

Namespace Kernel.Parameters
  Public Class Param_GenericObject
    Inherits EH_Param(Of EH_Object)

    ''' <summary>
    ''' Cached preview bucket for the current volatile data; Nothing means the next BakePreview must
    ''' build a fresh one.
    ''' </summary>
    Protected m_Bucket As EH_GenericBucket

#Region " Constructors "

    Public Sub New()
      MyBase.New(New EH_InstanceDescription("Data", "Data", "Represents a list of generic data", "Params", "Primitive"), False)
    End Sub

#End Region

#Region " Properties "

    Protected Overrides Function InstantiateT() As EH_Object
      Return New EH_Object
    End Function
    Protected Friend Overrides Sub Solution_Blank()
      ' Dropping the cache here keeps the next BakePreview from re-adding a bucket built from the
      ' previous solution's data.
      MyBase.Solution_Blank() : If m_Bucket IsNot Nothing Then m_Bucket = Nothing
    End Sub

#End Region

#Region " Preview "

    Public Overrides ReadOnly Property PreviewCapable() As Boolean
      Get
        Return True
      End Get
    End Property
    Public Overrides Sub BakePreview(ByVal iConduit As EH_Conduit)
      If iConduit Is Nothing Then Return

      ' With no volatile data nothing is added to the conduit, and any cached bucket is discarded.
      If Me.VolatileDataCount = 0 Then
        If m_Bucket IsNot Nothing Then
          m_Bucket = Nothing
        End If
      Else
        ' Reusing the cached bucket avoids rebuilding the list on every redraw; it stays correct
        ' only because solution blanking and ClearPreviewGeometry reset m_Bucket.
        If m_Bucket IsNot Nothing Then
          iConduit.AddBucket(m_Bucket)
          Return
        End If

        Dim attList As New List(Of IEH_Goo)
        For Each refObject As EH_Object In m_VolatileData
          ' Entries whose wrapped value is Nothing are skipped, so the bucket can hold fewer items
          ' than VolatileDataCount, e.g. three entries with one empty give two.
          If refObject.Value IsNot Nothing Then attList.Add(refObject.Value)
        Next
        m_Bucket = New EH_GenericBucket(Me, attList)
        iConduit.AddBucket(m_Bucket)
      End If
    End Sub
    Public Overrides Sub ClearPreviewGeometry(ByVal iConduit As EH_Conduit)
      If m_Bucket IsNot Nothing Then
        If iConduit IsNot Nothing Then iConduit.RemoveBucket(m_Bucket)
        ' The bucket is marked expired even when no conduit is passed and so nothing is removed
        ' from one; the reference is then released so the next bake rebuilds.
        m_Bucket.Expired = True

        m_Bucket = Nothing
      End If
    End Sub
#End Region

#Region " Overrides "

    Public Overrides ReadOnly Property TypeName() As String
      Get
        Return "Generic Data"
      End Get
    End Property
#End Region

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_GenericParameter
      End Get
    End Property

#Region "Help"
    ''' <inheritdoc />
    ''' <remarks>In Html.</remarks>
    Protected Friend Overrides Function HtmlHelp_Source() As String
      Dim pFormat As New EH_HtmlFormatter(Me)
      pFormat.Title = "Object parameter"
      pFormat.Description = "Represents a list of... well, anything really. This parameter type will happily eat whatever you decide to feed it. As a result, the preview of this parameter may be incomplete as it might fail to recognize some data types that could -under ideal circumstances- have been displayed in the viewport."
      pFormat.ContactURI = "contact@mail.example"

      pFormat.AddRemark("This is the only parameter type that does not duplicate its input data. If the data is a primitive type such as Double, Integer, String or any other Structure or MarshalByRef type, a copy will be made automatically, but all class instances will simply be referenced. Only after the data has been converted back into specific types can copies once more be made. <BR>" & vbCrLf & "This is only really a problem with components that operate on the actual data of Object parameters. The standard library that ships with this plugin has no such components.", EH_HtmlFormatterPalette.Red, EH_HtmlFormatterPalette.White)

      Return pFormat.HtmlFormat
    End Function
#End Region

#Region " Component Guid "

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        ' A new Guid with the same fixed value is returned on each call, so every instance reports
        ' the same identifier.
        Return New Guid("{8EC86459-BF01-4409-BAEE-174D0D2B13D0}")
      End Get
    End Property

#End Region

  End Class
End Namespace
