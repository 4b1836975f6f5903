' Defines a parameter holding date and time values. Its persistent data is set only through a text
' box in the parameter's context menu, because both command-line prompt methods return the nothing
' result without prompting. As the user types, Menu_SingleTimeValueTextChanged trial-parses the
' text through an EH_Time proxy and colours it red when parsing fails. On Enter,
' Menu_SingleTimeValueKeyDown parses the text the same way, replaces the persistent data with the
' result, and expires the solution.
Imports System.Drawing
Imports Grasshopper.Kernel.Types
Imports System.Windows.Forms
Imports Grasshopper.Extensions
Imports Grasshopper.GUI
Imports RMA

Namespace Kernel.Parameters
    Public Class Param_Time
        Inherits EH_PersistentParam(Of EH_Time)

        Public Sub New()
            MyBase.New(New EH_InstanceDescription("Time", "Time", "Represents a list of Time and Date values", "Params", "Primitive"), False)
        End Sub

#Region "Methods"
        ''' <summary>
        ''' Supplies a fresh, empty EH_Time whenever the base class asks for a new instance of the
        ''' data type.
        ''' </summary>
        Protected Overrides Function InstantiateT() As EH_Time
            Return New EH_Time
        End Function
        ''' <summary>
        ''' Offers no command-line input: it returns the nothing result and never assigns value.
        ''' </summary>
        Protected Overrides Function Prompt_Singular(ByRef value As EH_Time) As Rhino.IRhinoCommand.Result
            Return Rhino.IRhinoCommand.Result.[nothing]
        End Function
        ''' <summary>
        ''' Like the singular prompt, it adds nothing to value and returns the nothing result.
        ''' </summary>
        Protected Overrides Function Prompt_Plural(ByVal value As List(Of EH_Time)) As Rhino.IRhinoCommand.Result
            Return Rhino.IRhinoCommand.Result.[nothing]
        End Function
#End Region

#Region "UI.Components"
        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Default_24x24_TimeParameter
            End Get
        End Property
        Protected Overrides Function Menu_CustomSingleValueItem() As System.Windows.Forms.ToolStripMenuItem
            Dim sTime As String = ""
            ' The text box is prefilled with the formatted value only when exactly one persistent
            ' value exists; otherwise it starts empty.
            If PersistentDataCount = 1 Then sTime = Me.Format(PersistentData(0))

            Dim item As New ToolStripMenuItem(String.Format("Set {0}", TypeName))
            ' Unlike the string parameter, this box has both a key handler and a text-changed
            ' handler, the latter giving live validation feedback.
            Dim box As ToolStripTextBox = Menu_AppendGenericTextItem(item.DropDown, sTime, AddressOf Menu_SingleTimeValueKeyDown, AddressOf Menu_SingleTimeValueTextChanged, True, 200, True)
            Return item
        End Function
        Protected Overloads Sub Menu_SingleTimeValueTextChanged(ByVal sender As EH_MenuTextBoxCollection, ByVal iText As String)
            ' Empty text is shown in the normal colour, because pressing Enter on an empty box
            ' simply clears the data.
            If iText.Length = 0 Then
                sender.TextBoxItem.ForeColor = SystemColors.WindowText
            Else
                ' Parsing runs on the proxy of a throwaway EH_Time, so validation never touches
                ' stored data. The colour depends only on the result of FromString. Example: text
                ' that FromString rejects turns red, and pressing Enter on that same text adds
                ' nothing.
                Dim proxy As IEH_GooProxy = New EH_Time().EmitProxy()
                If proxy.FromString(iText) Then
                    sender.TextBoxItem.ForeColor = SystemColors.WindowText
                Else
                    sender.TextBoxItem.ForeColor = Color.Red
                End If
            End If
        End Sub
        Protected Overloads Sub Menu_SingleTimeValueKeyDown(ByVal sender As EH_MenuTextBoxCollection, ByVal e As System.Windows.Forms.KeyEventArgs)
            Select Case e.KeyCode
                Case Keys.Enter, Keys.Return

                    e.Handled = True
                    ' Clearing happens first, so empty or unparsable text leaves the parameter
                    ' with no persistent value.
                    ClearPersistentData()
                    Dim sTime As String = sender.Text
                    If sTime.Length > 0 Then
                        Dim proxy As IEH_GooProxy = New EH_Time().EmitProxy()
                        If proxy.FromString(sTime) Then
                            ' The parsed value is read from the proxy's owner and copied into a
                            ' new EH_Time, which is what gets stored.
                            PersistentData.Add(New EH_Time(CType(proxy.ProxyOwner, EH_Time).Value))
                        End If
                    End If
                    ' Expires the solution whether or not a value was added, so a cleared
                    ' parameter also recomputes downstream.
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
        ''' three remarks, and rendering them through HtmlFormat.
        ''' </summary>
        Protected Friend Overrides Function HtmlHelp_Source() As String
            Dim html As New GUI.HTML.EH_HtmlFormatter(Me)
            html.Title = "Integer parameter"
            html.Description = "Represents a list of Integer numeric values. Integer parameters are capable of storing persistent data. You can set " & _
                "the persistent records through the parameter menu."
            html.ContactURI = "contact@plugin-vendor.example"
            html.AddRemark("Integer values that pass through this parameter can be post-processed by any expression by setting " & _
                "a custom expression string in the parameter menu. Note that expressions can result in invalid numbers (Logarithms " & _
                "and Square roots of negative numbers for example). <BR> " & vbCrLf & "If the result of an expression is not a valid number, " & _
                "the corresponding data entry will be set to zero and a warning will be added to the parameter. The value will " & _
                "not be removed from the data set in order to avoid list mismaching down the line.", _
                GUI.HTML.EH_HtmlFormatterPalette.Black, _
                GUI.HTML.EH_HtmlFormatterPalette.White)

            html.AddRemark("Integer parameters accept data in multiple formats. When confronted with numeric data (both integer " & _
                "types and floating point types) a rounding conversion takes place. When confronted with Strings, a textual " & _
                "evaluation is performed. All floating point input is rounded to the nearest integer value.", _
                                GUI.HTML.EH_HtmlFormatterPalette.Black, _
                GUI.HTML.EH_HtmlFormatterPalette.White)
            html.AddRemark("If confronted with uncastable data, the parameter will contain an error message for each failed conversion", _
                GUI.HTML.EH_HtmlFormatterPalette.Black, _
                GUI.HTML.EH_HtmlFormatterPalette.White)
            Return html.HtmlFormat
        End Function
#End Region

#Region "GUID"
        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                ' Parses the same literal on every call, so every Param_Time reports the same
                ' identity.
                Return New System.Guid("{81DFFF08-0C83-4f1b-A358-14791D642D9E}")
            End Get
        End Property
#End Region
    End Class

End Namespace
