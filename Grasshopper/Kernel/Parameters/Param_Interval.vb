' Defines the persistent parameter for one-dimensional numeric intervals, and lets users enter
' values by typing numbers at Rhino command prompts. Prompt_Plural calls Prompt_Singular
' repeatedly, and Prompt_Singular calls Prompt_Number once for the start and once for the end.
' Each layer turns the prompt outcome into success, nothing or cancel, and passes nothing and
' cancel straight up to its caller. NaN is the shared marker for "no default" in all three calls.
' The class also supplies the icon, the HTML help page and a fixed component GUID.
Imports System
Imports System.Drawing
Imports System.Collections.Generic
Imports RMA
Imports Grasshopper.Kernel.Types

Namespace Kernel.Parameters
    Public Class Param_Interval
        Inherits EH_PersistentParam(Of EH_Interval)

        Public Sub New()
            MyBase.New(New EH_InstanceDescription("Interval", "Interval", "Represents a list of numeric Intervals", "Params", "Primitive"))
        End Sub

        ''' <summary>
        ''' Returns a new default EH_Interval whenever the persistent-parameter base asks for an
        ''' instance of the type.
        ''' </summary>
        Protected Overrides Function InstantiateT() As EH_Interval
            Return New EH_Interval
        End Function

        ''' <summary>
        ''' Asks for one number, where a NaN [default] means no default is offered. Because
        ''' AcceptNothing is on, pressing Enter returns the default when there is one: with a
        ''' default of 4, an empty reply sets value to 4 and returns success. Without a default, the
        ''' same reply returns nothing and leaves value untouched. Any other GetNumber outcome maps
        ''' to cancel.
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
        ''' Prompts for the start, then the end, using the current endpoints as defaults when value
        ''' exists. For example, with an existing interval of 2 to 5, typing 3 and then pressing
        ''' Enter gives a new interval of 3 to 5. value is replaced only after both prompts succeed,
        ''' so an early nothing or cancel leaves it as it was.
        ''' </summary>
        Protected Overrides Function Prompt_Singular(ByRef value As EH_Interval) As Rhino.IRhinoCommand.result
            Dim _t0 As Double, _t1 As Double
            If value IsNot Nothing Then
                _t0 = value.m_t(0) : _t1 = value.m_t(1)
            Else
                ' NaN makes Prompt_Number offer no default, so with no prior value an empty reply
                ' stops the prompt with nothing.
                _t0 = Double.NaN : _t1 = Double.NaN
            End If

            ' The same variable is passed as both the result and the default. The default is
            ' copied in by value before the prompt can overwrite the ByRef argument.
            Select Case Prompt_Number("Start of numeric domain", _t0, _t0)
                Case Rhino.IRhinoCommand.result.success
                Case Rhino.IRhinoCommand.result.nothing
                    Return Rhino.IRhinoCommand.result.nothing
                Case Else
                    Return Rhino.IRhinoCommand.result.cancel
            End Select

            Select Case Prompt_Number("End of numeric domain", _t1, _t1)
                Case Rhino.IRhinoCommand.result.success
                Case Rhino.IRhinoCommand.result.nothing
                    Return Rhino.IRhinoCommand.result.nothing
                Case Else
                    Return Rhino.IRhinoCommand.result.cancel
            End Select

            value = New EH_Interval(_t0, _t1) : Return Rhino.IRhinoCommand.result.success
        End Function

        ''' <summary>
        ''' Collects intervals until an empty reply. Each round starts from Nothing, so no defaults
        ''' are shown. Pressing Enter at an end prompt also stops the loop and drops that
        ''' half-entered interval. A cancel at any point discards everything gathered so far.
        ''' </summary>
        Protected Overrides Function Prompt_Plural(ByVal value As System.Collections.Generic.List(Of EH_Interval)) As Rhino.IRhinoCommand.result
            Dim interval_list As New List(Of EH_Interval)

            While True
                Dim interval As EH_Interval = Nothing
                Select Case Prompt_Singular(interval)
                    Case Rhino.IRhinoCommand.result.success
                        interval_list.Add(interval)
                    Case Rhino.IRhinoCommand.result.nothing
                        Exit While
                    Case Else
                        Return Rhino.IRhinoCommand.result.cancel
                End Select
            End While
            ' Finishing without any interval counts as cancel, not nothing.
            If interval_list.Count = 0 Then Return Rhino.IRhinoCommand.result.cancel

            ' Appends rather than replaces. The caller's list is touched only on success, so any
            ' existing items stay ahead of the new ones.
            value.AddRange(interval_list)
            Return Rhino.IRhinoCommand.result.success
        End Function

        Public Overrides ReadOnly Property Icon_24x24() As System.Drawing.Bitmap
            Get
                Return My.Resources.Resources.Default_24x24_IntervalParameter
            End Get
        End Property


        Protected Friend Overrides Function HtmlHelp_Source() As String
            Dim SR As New GUI.HTML.EH_HtmlFormatter(Me) With {.Title = "Interval parameter"}
            SR.Description = "Represents a list of 1D intervals (or 'domains'). This data type is a wrapper around ON_Interval. Intervals are typically used to represent curve domains. <BR> <BR> " & _
                             "An interval consists of two numbers that indicate the limits of the domain, everything in between these number is part of the interval."
            SR.ContactURI = "contact@devteam.example"
            SR.AddRemark("Intervals can instantiate themselves from numeric data. If the input (v) is a floating point or integer number, a new interval from zero to (v) will be created, even if (v) is zero or negative. Note that this can result in descending intervals.", GUI.HTML.EH_HtmlFormatterPalette.Black, GUI.HTML.EH_HtmlFormatterPalette.White)
            SR.AddRemark("Intervals can instantiate themselves from all curve types. In these cases the curve domain is duplicated.", GUI.HTML.EH_HtmlFormatterPalette.Black, GUI.HTML.EH_HtmlFormatterPalette.White)
            SR.AddRemark("Intervals can instantiate themselves from 2D Intervals. In these cases the U component of the 2D Interval is duplicated.", GUI.HTML.EH_HtmlFormatterPalette.Black, GUI.HTML.EH_HtmlFormatterPalette.White)
            SR.AddRemark("If confronted with uncastable data, the parameter will contain an error message for each failed conversion", GUI.HTML.EH_HtmlFormatterPalette.Black, GUI.HTML.EH_HtmlFormatterPalette.White)
            Return SR.HtmlFormat
        End Function

        Public Overrides ReadOnly Property ComponentGuid() As System.Guid
            Get
                ' A constant, so every instance reports the same type identity.
                Return New Guid("{15B7AFE5-D0D0-43e1-B894-34FCFE3BE384}")
            End Get
        End Property
    End Class
End Namespace
