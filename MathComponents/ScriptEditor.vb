' Hosts a dialog for editing scripts in VB or C#, where the editor holds a mix of read-only
' wrapper lines and editable lines. Callers fill it with SetSourceCode and read back either every
' line with its flag (GetSourceCode) or just the editable text (GetScriptCode and
' GetAdditionalCode). Those two readers walk the same line flags through the SourceCodeBlocks
' states. RegisterMembers must run before code completion can offer types, and the Lexer property
' decides which parser, and so which completion repository, is active. The dialog size is read
' from settings on creation and written back when either button is clicked.
Imports System.Drawing
Imports System.Windows.Forms

Imports Grasshopper.GUI
Imports Grasshopper.GUI.RibbonControl

Imports QWhale.Syntax
Imports QWhale.Syntax.Lexer
Imports QWhale.Syntax.Parsers
Imports QWhale.Syntax.CodeCompletion
Imports QWhale.Editor
Imports QWhale.Editor.TextSource

Imports Grasshopper.Plugin

Partial Public Class ScriptEditor

#Region "Uninteresting stuff"

    Public Sub New()
        InitializeComponent()

        ' The stored size is restored here and saved again by both button handlers, so the dialog
        ' reopens at its last size; 700 by 400 is used when nothing is stored yet.
        Me.Width = EH_InstanceServer.SettingsServer.GetValue("ScriptEditor.Width", 700)
        Me.Height = EH_InstanceServer.SettingsServer.GetValue("ScriptEditor.Height", 400)
    End Sub

    Private Sub ScriptEditor_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        EH_ControlTextRenderingUtil.FixTextRenderingDefault(Me.Controls)

        ' Read-only lines are painted slightly darker than the normal background, so wrapper code
        ' stands apart from the editable code.
        srcScript.SyntaxPaint.ReadonlyBackColor = EH_RibbonPainter.ScaleColour(srcScript.BackColor, 0.9)
        srcScript.CodeCompletionBox.ShowTabs = False

        ' Zero delay makes the completion box appear at once; the Lexer setter sets it again.
        SyntaxConsts.DefaultCompletionDelay = 0
    End Sub


    Public Enum ScriptLanguage
        None
        VB
        CS
    End Enum

    Protected m_lexer As ScriptLanguage = ScriptLanguage.None
    Public Property Lexer() As ScriptLanguage
        Get
            Return m_lexer
        End Get
        Set(ByVal value As ScriptLanguage)
            ' This is set before the early return, so the delay is applied even when the language
            ' does not change.
            SyntaxConsts.DefaultCompletionDelay = 0
            If m_lexer = value Then Return
            m_lexer = value

            ' Each language swaps the parser, the icon image index and the help link text
            ' together; None clears all three.
            Select Case value
                Case ScriptLanguage.None
                    srcScript.Lexer = Nothing
                    lblIcon.Image = Nothing
                    lnkSupport.Text = String.Empty

                Case ScriptLanguage.VB
                    srcScript.Lexer = VbParser
                    lblIcon.Image = imgDNIcons.Images(1)
                    lnkSupport.Text = "VB.NET on MSDN"

                Case ScriptLanguage.CS
                    srcScript.Lexer = CsParser
                    lblIcon.Image = imgDNIcons.Images(0)
                    lnkSupport.Text = "C#.NET on MSDN"
            End Select

            ' Set after every language change, so indentation is inserted as spaces whatever the
            ' chosen parser.
            srcScript.Lines.UseSpaces = True
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Pairs an assembly with a path; only the assembly field is used when registering for
    ''' completion.
    ''' </summary>
    Public Class CustomAssemblyReference
        Public path As String
        Public assembly As Reflection.Assembly
    End Class

    Public Class EditorCodeLine
        Public m_line As String
        Public m_readonly As Boolean

        Public Sub New()
        End Sub

        Public Sub New(ByVal line As String)
            m_line = line
            m_readonly = False
        End Sub

        Public Sub New(ByVal line As String, ByVal [readonly] As Boolean)
            m_line = line
            m_readonly = [readonly]
        End Sub
    End Class

    Public Class EditorCodeLines
        Inherits List(Of EditorCodeLine)

        ''' <summary>
        ''' Multi-line text is split on CRLF so that every piece becomes its own line with the same
        ''' read-only flag. With fewer than two pieces the text is stored unchanged, so "a" + CRLF
        ''' (which splits to just "a") is kept whole, line break included.
        ''' </summary>
        Public Overloads Sub Add(ByVal line As String, ByVal [readonly] As Boolean)
            Dim lines As List(Of String) = StringSplit(vbCrLf, line)
            If lines Is Nothing OrElse lines.Count < 2 Then
                Add(New EditorCodeLine(line, [readonly]))

            Else
                For Each s As String In lines
                    Add(New EditorCodeLine(s, [readonly]))
                Next
            End If
        End Sub

        ''' <summary>
        ''' Gives the index of the first editable line, or -1 when every line is read-only or the
        ''' list is empty.
        ''' </summary>
        Public ReadOnly Property FirstNonReadOnlyIndex() As Integer
            Get
                For i As Integer = 0 To Me.Count - 1
                    If Me.Item(i).m_readonly = False Then Return i
                Next
                Return -1
            End Get
        End Property

        ''' <summary>
        ''' Splits on the whole delimiter string, not on single characters. A trailing delimiter
        ''' yields no empty last entry ("a,b," gives "a","b"), a leading one yields an empty first
        ''' entry, and an empty stream gives one empty string.
        ''' </summary>
        Public Shared Function StringSplit(ByVal delim As String, ByVal stream As String) As List(Of String)
            Dim s As Integer = 0
            Dim r As Integer = -1
            Dim Result As List(Of String) = New List(Of String)

            Do
                r = stream.IndexOf(delim, s)
                If r < 0 Then
                    Result.Add(stream.Substring(s))
                    Exit Do

                Else
                    Result.Add(stream.Substring(s, r - s))
                    s = r + delim.Length

                    ' Stopping here is what drops the empty piece after a trailing delimiter.
                    If s >= stream.Length Then Exit Do
                End If
            Loop

            Return Result
        End Function
    End Class

    ''' <summary>
    ''' States of a walk down the lines: read-only lines before the script, the first editable run,
    ''' the read-only lines after it, a second editable run, and whatever follows that.
    ''' </summary>
    Private Enum SourceCodeBlocks
        pre_script
        in_script
        post_script

        in_additional
        post_additional
    End Enum

    ''' <summary>
    ''' The read-only flag is applied by index, so each line must land at the same index it has in
    ''' the input list.
    ''' </summary>
    Public Sub SetSourceCode(ByVal lines As EditorCodeLines)
        srcScript.Text = String.Empty

        For i As Integer = 0 To lines.Count - 1
            srcScript.Lines.Add(lines.Item(i).m_line)
            srcScript.SetLineReadonly(i, lines.Item(i).m_readonly)
        Next
        srcScript.Source.Lines.TabStops = {2}
        ' The document is reformatted after loading, using the two-column tab stop set just above.
        srcScript.Selection.SmartFormatDocument()
        ' Clearing the flag means that loading the text alone does not make Cancel ask about
        ' unsaved changes.
        srcScript.Modified = False
    End Sub

    ''' <summary>
    ''' Every editor line is returned with its flag. Each line is passed through the CRLF-splitting
    ''' Add, so the result can be fed back to SetSourceCode.
    ''' </summary>
    Public Function GetSourceCode() As EditorCodeLines
        Dim Result As EditorCodeLines = New EditorCodeLines
        For i As Integer = 0 To srcScript.Lines.Count - 1
            Result.Add(srcScript.Lines.Item(i), srcScript.LineIsReadonly(i))
        Next
        Return Result
    End Function

    Public Function GetScriptCode() As String
        Dim Result As List(Of String) = New List(Of String)
        Dim block As SourceCodeBlocks = SourceCodeBlocks.pre_script

        For i As Integer = 0 To srcScript.Lines.Count - 1
            ' Reaching a read-only line after the run has started ends the script block, so later
            ' editable lines are left for GetAdditionalCode.
            If block = SourceCodeBlocks.in_script AndAlso srcScript.LineIsReadonly(i) Then Exit For

            If srcScript.LineIsReadonly(i) = False Then
                block = SourceCodeBlocks.in_script
            End If

            If block = SourceCodeBlocks.in_script Then
                Result.Add(srcScript.Lines.Item(i))
            End If
        Next

        Return String.Join(vbCrLf, Result.ToArray)
    End Function

    Public Function GetAdditionalCode() As String
        Dim Result As List(Of String) = New List(Of String)
        Dim block As SourceCodeBlocks = SourceCodeBlocks.pre_script

        For i As Integer = 0 To srcScript.Lines.Count - 1
            If srcScript.LineIsReadonly(i) Then
                Select Case block
                    Case SourceCodeBlocks.in_script
                        block = SourceCodeBlocks.post_script

                    Case SourceCodeBlocks.in_additional
                        block = SourceCodeBlocks.post_additional
                End Select

            Else
                Select Case block
                    Case SourceCodeBlocks.pre_script
                        block = SourceCodeBlocks.in_script

                    Case SourceCodeBlocks.post_script
                        block = SourceCodeBlocks.in_additional
                End Select
            End If

            ' Any third editable run is ignored, because the walk stops once the second run is
            ' closed.
            If block = SourceCodeBlocks.post_additional Then Exit For

            If block = SourceCodeBlocks.in_additional Then
                Result.Add(srcScript.Lines.Item(i))
            End If
        Next

        Return String.Join(vbCrLf, Result.ToArray)
    End Function

    ''' <summary>
    ''' Each parser needs its own repository, because each one is built on that parser's syntax
    ''' tree; both get the same default and custom registrations.
    ''' </summary>
    Public Sub RegisterMembers(Optional ByVal custom_assemblies As List(Of CustomAssemblyReference) = Nothing)
        Dim refrep As New ReflectionRepository(False, VbParser.SyntaxTree)

        Register_Default_Assemblies(refrep)
        Register_Default_Members(refrep)
        Register_Custom_Assemblies(refrep, custom_assemblies)

        VbParser.CompletionRepository = refrep

        refrep = New ReflectionRepository(False, CsParser.SyntaxTree)

        Register_Default_Assemblies(refrep)
        Register_Default_Members(refrep)
        Register_Custom_Assemblies(refrep, custom_assemblies)

        CsParser.CompletionRepository = refrep
    End Sub

    Protected Sub Register_Default_Assemblies(ByVal refrep As ReflectionRepository)
        refrep.RegisterAssembly(Reflection.Assembly.GetAssembly(GetType(RMA.OpenNURBS.IOn)))
        refrep.RegisterAssembly(Reflection.Assembly.GetAssembly(GetType(RMA.Rhino.IRhinoApp)))
        refrep.RegisterAssembly(Reflection.Assembly.GetAssembly(GetType(Double)))
        refrep.RegisterAssembly(Reflection.Assembly.GetAssembly(GetType(EH_GrasshopperPlugin)))
    End Sub

    Protected Sub Register_Custom_Assemblies(ByVal refrep As ReflectionRepository, ByVal assemblies As List(Of CustomAssemblyReference))
        If assemblies Is Nothing Then Return
        If assemblies.Count = 0 Then Return

        For Each a As CustomAssemblyReference In assemblies
            ' Null entries in the list are skipped, so callers may pass sparse lists.
            If a Is Nothing Then Continue For

            refrep.RegisterAssembly(a.assembly)
        Next
    End Sub

    ''' <summary>
    ''' These names show up in completion as if they were variables of the Rhino application and
    ''' document types.
    ''' </summary>
    Protected Sub Register_Default_Members(ByVal refrep As ReflectionRepository)
        ' Register imported members...
        refrep.RegisterType("app", GetType(RMA.Rhino.MRhinoApp))
        refrep.RegisterType("doc", GetType(RMA.Rhino.MRhinoDoc))
    End Sub

    ''' <summary>
    ''' Only the dialog size is saved in this handler; no dialog result is set here.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        EH_InstanceServer.SettingsServer.SetValue("ScriptEditor.Width", Me.Width)
        EH_InstanceServer.SettingsServer.SetValue("ScriptEditor.Height", Me.Height)
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        EH_InstanceServer.SettingsServer.SetValue("ScriptEditor.Width", Me.Width)
        EH_InstanceServer.SettingsServer.SetValue("ScriptEditor.Height", Me.Height)

        ' The prompt appears only when the text was edited after SetSourceCode; otherwise the
        ' dialog closes with Cancel.
        If srcScript.Modified Then
            Select Case MsgBox("Do you want to save the changes you've made to the code?", _
                                MsgBoxStyle.Question Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.OkCancel, _
                                "Discard changes?")
                Case MsgBoxResult.Yes
                    btnOK.PerformClick()

                Case MsgBoxResult.No
                    Me.DialogResult = Windows.Forms.DialogResult.Cancel
            End Select
        Else
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    Private Sub lnkSupport_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles lnkSupport.LinkClicked
        ' Which help page opens follows the current language; with no language nothing happens,
        ' and a failure to start the browser is swallowed.
        Select Case m_lexer
            Case ScriptLanguage.CS
                Try
                    Process.Start("http://msdn.microsoft.com/en-us/library/kx37x362.aspx")

                Catch ex As Exception
                    ' ignore
                End Try

            Case ScriptLanguage.VB
                Try
                    Process.Start("http://msdn.microsoft.com/en-us/library/2x7h1hfk.aspx")

                Catch ex As Exception
                    ' ignore
                End Try
        End Select
    End Sub
End Class
