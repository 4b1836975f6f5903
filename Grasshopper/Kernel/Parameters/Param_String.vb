' Defines a parameter that holds text strings. Its persistent values can be set in two ways:
' through Rhino command-line prompts, or through a text box in the parameter's context menu.
' Prompt_Singular and Prompt_Plural read strings from the command line into EH_String items.
' Menu_CustomSingleValueItem builds a menu item whose text box sends its keystrokes to
' Menu_SingleStringValueKeyDown. Pressing Enter there replaces all persistent data and expires the
' solution, so that objects downstream recompute.
Imports System.Drawing
Imports Grasshopper.Kernel.Types
Imports System.Windows.Forms
Imports Grasshopper.Extensions
Imports Grasshopper.GUI
Imports RMA

Namespace Kernel.Parameters
    Public Class Param_String
        Inherits EH_PersistentParam(Of EH_String)

        Public Sub New()
            MyBase.New(New EH_InstanceDescription("String", "Str", "Represents a list of text Strings", "Params", "Primitive"), False)
        End Sub

#Region "Methods"
        ''' <summary>
        ''' Supplies a fresh, empty EH_String whenever the base class asks for a new instance of the
        ''' data type.
        ''' </summary>
        Protected Overrides Function InstantiateT() As EH_String
            Return New EH_String
        End Function
        ''' <summary>
        ''' Prompts once on the command line. Only a string result counts as success. Any other
        ''' result, such as Escape, yields cancel and leaves value untouched. An existing value is
        ''' overwritten in place, while a Nothing value is replaced with a new EH_String.
        ''' </summary>
        Protected Overrides Function Prompt_Singular(ByRef value As EH_String) As Rhino.IRhinoCommand.Result
            Dim gs As New RMA.Rhino.MRhinoGetString()
            gs.SetCommandPrompt("New String value")
            Dim rc As Rhino.IRhinoGet.Result = gs.GetString()

            If rc = Rhino.IRhinoGet.Result.[string] Then
                If value Is Nothing Then
                    value = New EH_String(gs.String)
                Else
                    value.Value = gs.String
                End If
                Return Rhino.IRhinoCommand.Result.success
            End If

            Return Rhino.IRhinoCommand.Result.cancel
        End Function
        ''' <summary>
        ''' Keeps prompting until Enter is pressed on an empty line or a non-string result arrives.
        ''' Each string is appended to value immediately, so a later cancel keeps the strings
        ''' already entered. Example: entering "a", then "b", then Enter at prompt #2's successor
        ''' returns success with two items, while Enter at the very first prompt returns cancel with
        ''' none.
        ''' </summary>
        Protected Overrides Function Prompt_Plural(ByVal value As List(Of EH_String)) As Rhino.IRhinoCommand.Result
            Dim gs As New RMA.Rhino.MRhinoGetString()
            ' Letting the getter accept nothing is what allows a bare Enter to come back as the
            ' nothing result that ends the loop.
            gs.AcceptNothing(True)
            Dim index As Integer = 0
            Do
                index += 1
                If index = 1 Then
                    gs.SetCommandPrompt("Specify first String value")
                Else
                    ' From the second prompt onward, the prompt shows the ordinal produced by
                    ' EH_DataConverter.ToNumericString and mentions Enter to finish.
                    gs.SetCommandPrompt(String.Format("Specify String value #{0} or press Enter to accept", EH_DataConverter.ToNumericString(index)))
                End If

                Dim rc As Rhino.IRhinoGet.Result = gs.GetString()

                If rc = Rhino.IRhinoGet.Result.[string] Then
                    value.Add(New EH_String(gs.String))
                ElseIf rc = Rhino.IRhinoGet.Result.[nothing] Then
                    ' A bare Enter before any string was entered counts as cancel, not as an empty
                    ' success.
                    If index = 1 Then
                        Return Rhino.IRhinoCommand.Result.cancel
                    Else
                        Return Rhino.IRhinoCommand.Result.success
                    End If
                Else
                    Return Rhino.IRhinoCommand.Result.cancel
                End If

            Loop

        End Function
#End Region

#Region "UI.Components"
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_StringParameter
            End Get
        End Property
        ''' <summary>
        ''' Prefills the text box only when exactly one persistent value exists. Format may yield
        ''' Nothing, which is turned into an empty string before the box is built.
        ''' </summary>
        Protected Overrides Function Menu_CustomSingleValueItem() As System.Windows.Forms.ToolStripMenuItem
            Dim sString As String = ""
            If PersistentDataCount = 1 Then sString = Me.Format(PersistentData(0))
            If sString Is Nothing Then sString = ""

            Dim item As New ToolStripMenuItem(String.Format("Set {0}", TypeName))
            Dim box As ToolStripTextBox = Menu_AppendGenericTextItem(item.DropDown, sString, AddressOf Menu_SingleStringValueKeyDown, Nothing, True, 200, True)
            Return item
        End Function
        Protected Overloads Sub Menu_SingleStringValueKeyDown(ByVal sender As EH_MenuTextBoxCollection, ByVal e As System.Windows.Forms.KeyEventArgs)
            Select Case e.KeyCode
                Case Keys.Enter, Keys.Return

                    e.Handled = True
                    ' Enter always clears the existing persistent data first. Submitting an empty
                    ' box therefore leaves the parameter with no persistent value, rather than
                    ' storing an empty string.
                    ClearPersistentData()
                    Dim sString As String = sender.Text
                    If sString.Length > 0 Then PersistentData.Add(New EH_String(sString))
                    ' Expires the solution so the changed persistent data is picked up on the next
                    ' solve.
                    MyBase.OnSolutionExpired(True)

                Case Keys.Escape
                    ' Escape closes the whole menu and leaves the persistent data untouched.
                    sender.CloseEntireMenuStructure()

            End Select
        End Sub

#End Region

#Region "Implementation of IEH_InstanceHelpProvider"
        ''' <summary>
        ''' Builds the help page with EH_HtmlFormatter by setting the title and description, adding
        ''' the remarks, and rendering them through HtmlFormat.
        ''' </summary>
        Protected Friend Overrides Function HtmlHelp_Source() As String

            Dim html As New GUI.HTML.EH_HtmlFormatter(Me)
            html.Title = "String parameter"
            html.Description = "Represents a list of Strings. String parameters are capable of storing persistent data. You can set " & _
                "the persistent records through the parameter menu."
            html.ContactURI = "contact@plugin-vendor.example"

            html.AddRemark("Although expressions are capable of creating String data, the String parameter " & _
                "does not have in-build expression evaluators. If you want to compose Strings using expressions, " & _
                "you'll have to use the Expression Components (F(x), F(x,y), F(x,y,z) etc.)", GUI.HTML.EH_HtmlFormatterPalette.Black, GUI.HTML.EH_HtmlFormatterPalette.White)

            html.AddRemark("All Data (except null data) can be converted to Strings. Note that the conversion algorithms are typically " & _
                "provided by the individual class definitions (both Grasshopper, Rhino, OpenNurbs and DotNET classes) " & _
                "and may therefore behave in a useless fashion. If you need to specifically compose Strings, you should " & _
                "consider using Expression Components.", GUI.HTML.EH_HtmlFormatterPalette.Black, GUI.HTML.EH_HtmlFormatterPalette.White)

            Return html.HtmlFormat
        End Function
#End Region

#Region "GUID"
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
        Get
            ' Parses the same literal on every call, so every instance of this class reports the
            ' same identity.
            Return New System.Guid("{3EDE854E-C753-40eb-84CB-B48008F14FD4}")
        End Get
    End Property

#End Region

    End Class

End Namespace
