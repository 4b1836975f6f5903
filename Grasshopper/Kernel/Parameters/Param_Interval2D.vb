' Defines two parameters for two-dimensional (U and V) numeric intervals.
' Param_Interval2D_OBSOLETE derives from EH_Param rather than EH_PersistentParam, is hidden from
' the user interface, and returns its own GUID. Param_Interval2D stores persistent data, which can
' be filled through Rhino command-line prompts or through an EH_Interval2DPicker embedded in its
' menu. The prompt path runs from Prompt_Plural to Prompt_Singular to Prompt_Number, with NaN
' marking "no default" and each level passing nothing and cancel straight up. The menu path writes
' directly into m_PersistentData and then expires the solution.
Imports System
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Collections.Generic
Imports RMA
Imports Grasshopper.Kernel.Types
Imports Grasshopper.GUI

Namespace Kernel.Parameters
#Region "Param_Interval2D_OBSOLETE"
    ''' <summary>
    ''' A hidden, non-persistent variant. It shares its icon and help text with Param_Interval2D but
    ''' reports a different GUID.
    ''' </summary>
    Public Class Param_Interval2D_OBSOLETE
        Inherits EH_Param(Of EH_Interval2D)

        Public Sub New()
            MyBase.New(New EH_InstanceDescription("Interval²", "Interval²", "Represents a list of 2D numeric Intervals. This parameter is obsolete, it has been replaced with a parameter that can store persistent data.", "Params", "Primitive"))
        End Sub

        ''' <summary>
        ''' False keeps this variant from being exposed in the user interface, even though the class
        ''' itself still exists.
        ''' </summary>
        Public Overrides ReadOnly Property ExposeInUI() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Resources.Default_24x24_2DIntervalParameter
            End Get
        End Property

        Protected Friend Overrides Function HtmlHelp_Source() As String
            Dim SR As New GUI.HTML.EH_HtmlFormatter(Me) With {.Title = "Interval² parameter"}
            SR.Description = "Represents a list of two-dimensional intervals (or 'uv domains'). 2D Intervals are typically used to represent surface domains. " & _
                             "A 2D interval consists of two 1D intervals."
            SR.ContactURI = "contact@devteam.example"
            SR.AddRemark("2D Intervals can instantiate themselves from 1D intervals. The 1D interval is copied into both the U and the V component.", GUI.HTML.EH_HtmlFormatterPalette.Black, GUI.HTML.EH_HtmlFormatterPalette.White)
            SR.AddRemark("2D Intervals can instantiate themselves from all surface types. In these cases the surface domain is duplicated", GUI.HTML.EH_HtmlFormatterPalette.Black, GUI.HTML.EH_HtmlFormatterPalette.White)
            SR.AddRemark("If confronted with uncastable data, the parameter will contain an error message for each failed conversion", GUI.HTML.EH_HtmlFormatterPalette.Black, GUI.HTML.EH_HtmlFormatterPalette.White)
            Return SR.HtmlFormat
        End Function

        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                ' This differs from the GUID that Param_Interval2D returns, so the two classes
                ' report different identities.
                Return New Guid("{FA36C19D-B108-440c-B33D-A0A4642B45CC}")
            End Get
        End Property
    End Class
#End Region

    ''' <summary>
    ''' The persistent version: values can be stored on the parameter itself and edited through
    ''' prompts or through the menu picker.
    ''' </summary>
    Public Class Param_Interval2D
        Inherits EH_PersistentParam(Of EH_Interval2D)

        Public Sub New()
            MyBase.New(New EH_InstanceDescription("Interval²", "Interval²", "Represents a list of 2D numeric Intervals", "Params", "Primitive"))
        End Sub

        ''' <summary>
        ''' Returns a new default EH_Interval2D whenever the base class needs an instance of the
        ''' type.
        ''' </summary>
        Protected Overrides Function InstantiateT() As EH_Interval2D
            Return New EH_Interval2D
        End Function

        ''' <summary>
        ''' Same logic as the Param_Interval version. A NaN [default] means none; an empty reply
        ''' gives the default with success, or nothing when there is no default; any other GetNumber
        ''' outcome is cancel.
        ''' </summary>
        Protected Function Prompt_Number(ByVal prompt As String, ByRef value As Double, Optional ByVal [default] As Double = Double.NaN) As Rhino.IRhinoCommand.result
            Dim gn As New Rhino.MRhinoGetNumber
            gn.SetCommandPrompt(prompt)
            gn.AcceptNothing(True)
            If Not Double.IsNaN([default]) Then gn.SetDefaultNumber([default])

            Select Case gn.GetNumber()

                Case Rhino.IRhinoGet.result.number
                    value = gn.Number
                    Return Rhino.IRhinoCommand.result.success

                Case Rhino.IRhinoGet.result.nothing
                    If Double.IsNaN([default]) Then Return Rhino.IRhinoCommand.result.nothing
                    value = [default] : Return Rhino.IRhinoCommand.result.success

                Case Else
                    Return Rhino.IRhinoCommand.result.cancel

            End Select
        End Function

        ''' <summary>
        ''' Asks for four numbers in the order U start, U end, V start, V end, each defaulting to
        ''' the matching bound of the current value. For example, with U 0 to 1 and V 0 to 2, typing
        ''' 5 at the first prompt and pressing Enter at the others gives U 5 to 1 and V 0 to 2. No
        ''' check is made that start is below end.
        ''' </summary>
        Protected Overrides Function Prompt_Singular(ByRef value As EH_Interval2D) As Rhino.IRhinoCommand.result
            Dim _u0 As Double, _u1 As Double, _v0 As Double, _v1 As Double
            If value IsNot Nothing Then
                _u0 = value.U0 : _u1 = value.U1 : _v0 = value.V0 : _v1 = value.V1
            Else
                ' With no current value, none of the four prompts offers a default. An empty reply
                ' at any of them ends the whole entry with nothing, discarding numbers already
                ' typed.
                _u0 = Double.NaN : _u1 = Double.NaN : _v0 = Double.NaN : _v1 = Double.NaN
            End If

            Select Case Prompt_Number("Start of numeric domain in U direction", _u0, _u0)
                Case Rhino.IRhinoCommand.result.success
                Case Rhino.IRhinoCommand.result.nothing
                    Return Rhino.IRhinoCommand.result.nothing
                Case Else
                    Return Rhino.IRhinoCommand.result.cancel
            End Select

            Select Case Prompt_Number("End of numeric domain in U direction", _u1, _u1)
                Case Rhino.IRhinoCommand.result.success
                Case Rhino.IRhinoCommand.result.nothing
                    Return Rhino.IRhinoCommand.result.nothing
                Case Else
                    Return Rhino.IRhinoCommand.result.cancel
            End Select

            Select Case Prompt_Number("Start of numeric domain in V direction", _v0, _v0)
                Case Rhino.IRhinoCommand.result.success
                Case Rhino.IRhinoCommand.result.nothing
                    Return Rhino.IRhinoCommand.result.nothing
                Case Else
                    Return Rhino.IRhinoCommand.result.cancel
            End Select

            Select Case Prompt_Number("End of numeric domain in V direction", _v1, _v1)
                Case Rhino.IRhinoCommand.result.success
                Case Rhino.IRhinoCommand.result.nothing
                    Return Rhino.IRhinoCommand.result.nothing
                Case Else
                    Return Rhino.IRhinoCommand.result.cancel
            End Select

            ' value is replaced only after all four prompts succeed, so a nothing or cancel
            ' partway through leaves the caller's value untouched.
            value = New EH_Interval2D(_u0, _u1, _v0, _v1)
            Return Rhino.IRhinoCommand.result.success
        End Function

        ''' <summary>
        ''' Calls Prompt_Singular in a loop with a fresh Nothing value each round, so no defaults
        ''' are shown and the first empty reply ends input. Intervals are buffered locally and
        ''' appended to value only when at least one was entered. Any cancel discards the buffer and
        ''' returns cancel.
        ''' </summary>
        Protected Overrides Function Prompt_Plural(ByVal value As System.Collections.Generic.List(Of EH_Interval2D)) As Rhino.IRhinoCommand.result
            Dim interval_list As New List(Of EH_Interval2D)
            While True
                Dim interval As EH_Interval2D = Nothing
                Select Case Prompt_Singular(interval)
                    Case Rhino.IRhinoCommand.result.success
                        interval_list.Add(interval)
                    Case Rhino.IRhinoCommand.result.nothing
                        Exit While
                    Case Else
                        Return Rhino.IRhinoCommand.result.cancel
                End Select
            End While
            ' Ending without any interval is reported as cancel rather than nothing.
            If interval_list.Count = 0 Then Return Rhino.IRhinoCommand.result.cancel

            value.AddRange(interval_list)
            Return Rhino.IRhinoCommand.result.success
        End Function

#Region "Menu"
        ''' <summary>
        ''' Builds the "Interval" menu entry, which hosts a picker seeded with the first persistent
        ''' value, or with Nothing when there is none. Edits made in the picker reach the parameter
        ''' through IntervalPicker_IntervalChanged.
        ''' </summary>
        Protected Overrides Function Menu_CustomSingleValueItem() As System.Windows.Forms.ToolStripMenuItem
            Dim tsi As New ToolStripMenuItem("Interval")
            Dim pick As New EH_Interval2DPicker
            If m_PersistentData.Count > 0 Then
                pick.Interval = m_PersistentData(0)
            Else
                pick.Interval = Nothing
            End If
            pick.BackColor = SystemColors.Window

            ' The handler is attached to the picker created in this call, so each time this item
            ' is built a new picker is wired up.
            AddHandler pick.IntervalChanged, AddressOf IntervalPicker_IntervalChanged
            EH_DefinitionObject.Menu_AppendGenericCustomItem(tsi.DropDown, pick, Nothing, True, 200, True)
            Return tsi
        End Function

        ''' <summary>
        ''' Reads the interval from sender.Interval rather than from the int argument. It then calls
        ''' OnSolutionExpired(True) on the base so the new value is used.
        ''' </summary>
        Private Sub IntervalPicker_IntervalChanged(ByVal sender As EH_Interval2DPicker, ByVal int As EH_Interval2D)
            ' Clearing first means a parameter that held several intervals ends up with only the
            ' picker's one.
            m_PersistentData.Clear()
            AddPersistentData(sender.Interval)
            MyBase.OnSolutionExpired(True)
        End Sub

        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Resources.Default_24x24_2DIntervalParameter
            End Get
        End Property
        Public Overrides ReadOnly Property TypeName() As String
            Get
                Return "Interval²"
            End Get
        End Property
#End Region

        ''' <summary>
        ''' Builds the same help page as the obsolete class, with the same title, description and
        ''' remarks.
        ''' </summary>
        Protected Friend Overrides Function HtmlHelp_Source() As String
            Dim SR As New GUI.HTML.EH_HtmlFormatter(Me) With {.Title = "Interval² parameter"}
            SR.Description = "Represents a list of two-dimensional intervals (or 'uv domains'). 2D Intervals are typically used to represent surface domains. " & _
                             "A 2D interval consists of two 1D intervals."
            SR.ContactURI = "contact@devteam.example"
            SR.AddRemark("2D Intervals can instantiate themselves from 1D intervals. The 1D interval is copied into both the U and the V component.", GUI.HTML.EH_HtmlFormatterPalette.Black, GUI.HTML.EH_HtmlFormatterPalette.White)
            SR.AddRemark("2D Intervals can instantiate themselves from all surface types. In these cases the surface domain is duplicated", GUI.HTML.EH_HtmlFormatterPalette.Black, GUI.HTML.EH_HtmlFormatterPalette.White)
            SR.AddRemark("If confronted with uncastable data, the parameter will contain an error message for each failed conversion", GUI.HTML.EH_HtmlFormatterPalette.Black, GUI.HTML.EH_HtmlFormatterPalette.White)
            Return SR.HtmlFormat
        End Function

        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                ' Differs from the obsolete class's GUID above, so the persistent and
                ' non-persistent versions stay distinct types.
                Return New Guid("{90744326-EB53-4a0e-B7EF-4B45F5473D6E}")
            End Get
        End Property
    End Class
End Namespace
