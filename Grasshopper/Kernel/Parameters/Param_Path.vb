' Parameter for file, folder or web paths, stored as EH_String values and reported as not exposed
' in the UI. Paths are entered as plain strings through the plural command-line prompt, with no
' checking of their form; the singular prompt returns without asking. Read_WRM reads the base data
' and then reads two strings and an integer that follow it in this type's archive record,
' discarding them so the reader ends past the whole record.
Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms


Imports RMA.Rhino

Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Components
Imports Grasshopper.GUI.HTML

Namespace Kernel.Parameters
  Public Class Param_Path
    Inherits EH_PersistentParam(Of EH_String)

#Region " Constructors "
    Public Sub New()
      MyBase.New(New EH_InstanceDescription("Uri path", "Uri", "Represents a list of file or folder paths", "Params", "Primitive"), False)

    End Sub
#End Region

#Region " Properties "
    Protected Overrides Function InstantiateT() As EH_String
      Return New EH_String
    End Function
    ''' <summary>
    ''' Returns False on every call, whatever the instance holds.
    ''' </summary>
    Public Overrides ReadOnly Property ExposeInUI() As Boolean
      Get
        Return False
      End Get
    End Property

    Protected Overrides Function Prompt_Singular(ByRef value As EH_String) As IRhinoCommand.result

      ' Returns result.nothing, neither success nor cancel, without prompting and without touching
      ' value.
      Return IRhinoCommand.result.nothing

    End Function
    Protected Function Prompt_SingleFile(ByRef value As EH_String) As IRhinoCommand.result

      Dim gsp_Custom As New Windows.Forms.OpenFileDialog
      gsp_Custom.Dispose()

    End Function
    Protected Function Prompt_SingleFolder(ByRef value As EH_String) As IRhinoCommand.result


    End Function
    Protected Function Prompt_SingleUrl(ByRef value As EH_String) As IRhinoCommand.result

    End Function
    Protected Overrides Function Prompt_Plural(ByVal value As List(Of EH_String)) As IRhinoCommand.result

      Dim gt_String As New MRhinoGetString
      ' Accepting an empty entry lets Enter end the loop, which arrives as
      ' IRhinoGet.result.nothing.
      gt_String.AcceptNothing(True)

      Dim i As Integer = 0
      ' Each entered string is added verbatim to the caller's list; strings entered before a
      ' cancel remain in it.
      While True
        i += 1

        If i = 1 Then
          gt_String.SetCommandPrompt("Specify first String value")
        Else
          gt_String.SetCommandPrompt(String.Format("Specify String value #{0} or press Enter to accept", EH_DataConverter.ToNumericString(i)))
        End If

        Dim rc As IRhinoGet.result = gt_String.GetString

        If rc = IRhinoGet.result.string Then
          value.Add(New EH_String(gt_String.String))
        ElseIf rc = IRhinoGet.result.nothing Then
          ' Enter at the first prompt means no paths were given, so cancel; later Enter accepts,
          ' e.g. two paths then Enter gives success with two items.
          If i = 1 Then
            Return IRhinoCommand.result.cancel
          Else
            Return IRhinoCommand.result.success
          End If
        Else
          ' Any other result, such as Escape or an option, cancels.
          Return IRhinoCommand.result.cancel
        End If
      End While

    End Function
#End Region

    Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
      Get
        Return My.Resources.Default_24x24_PathParameter
      End Get
    End Property

#Region "Help"
    ''' <inheritdoc />
    ''' <remarks>In Html.</remarks>
    Protected Friend Overrides Function HtmlHelp_Source() As String
      Dim pFormat As New EH_HtmlFormatter(Me)
      pFormat.Title = "Path parameter"
      pFormat.Description = "Represents a list of Uri path strings. Path parameters are capable of storing persistent data. You can set the persistent records through the parameter menu."
      pFormat.ContactURI = "contact@mail.example"
      pFormat.AddRemark("Path parameters are used by components which need to read or write data to local or remote files/folders.", EH_HtmlFormatterPalette.Black, EH_HtmlFormatterPalette.White)
      pFormat.AddRemark("Since it is not possible to verify the validity of a Uri format, it is usually better to specify a persistent value rather than to inherit String data from elsewhere which may or may not be a valid Uri.", EH_HtmlFormatterPalette.Black, EH_HtmlFormatterPalette.White)
      Return pFormat.HtmlFormat
    End Function
#End Region

#Region " Component Guid "

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{6F54D4B5-3D9D-483f-A46C-1DF63881122B}")
      End Get
    End Property

    Public Overrides Function Read_WRM(ByVal iReader As Archive.IEH_ArchiveReader) As Boolean
      ' The base read result is returned, but the trailing fields are read whether or not it
      ' succeeded.
      Dim bSuccessful As Boolean = MyBase.Read_WRM(iReader)
      ' These values are discarded; reading them is what moves the reader past this type's fields.
      Call iReader.ReadString()
      Call iReader.ReadString()
      Call iReader.ReadInt32()

      Return bSuccessful
    End Function

#End Region

  End Class
End Namespace
