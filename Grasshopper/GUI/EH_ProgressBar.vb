' Paints a horizontal progress bar that carries a left-aligned message and an optional
' right-aligned percentage or "N of M" step count. Progress is a fraction of the width, either set
' directly or derived from SetStep over the count given to SetMaxSteps. All drawing happens in
' OnPaintBackground: the text is drawn in the fore color, the filled part is painted, and then the
' text is drawn again in the highlight-text color clipped to that fill, so letters change color
' where the bar passes under them.
Imports System.Drawing
Imports System.Drawing.Text

Namespace GUI
Public Partial Class EH_ProgressBar
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Fraction of the client width to fill, where 1 is full. It is not clamped, so paint uses
    ''' whatever value is stored.
    ''' </summary>
    Protected m_progress As Double = 0
    Protected m_steps As Integer = 1
    Protected m_step As Integer = 0

    Protected m_bIncludePercentage As Boolean = False
    Protected m_bIncludeSteps As Boolean = False


    Public Property Message() As String
        Get
            Return Me.Text
        End Get
        Set(ByVal Value As String)
            Me.Text = Value
        End Set
    End Property
    Public Property Progress() As Double
        Get
            Return m_progress
        End Get

        Set(ByVal Value As Double)
            m_progress = Value
        End Set
    End Property
    Public ReadOnly Property CurrentStep() As Integer
        Get
            Return m_step
        End Get
    End Property
    Public Property DrawPercentage() As Boolean
        Get
            Return m_bIncludePercentage
        End Get
        Set(ByVal value As Boolean)
            m_bIncludePercentage = value
        End Set
    End Property
    Public Property DrawSteps() As Boolean
        Get
            Return m_bIncludeSteps
        End Get
        Set(ByVal value As Boolean)
            m_bIncludeSteps = value
        End Set
    End Property

    Public Sub SetMaxSteps(ByVal S As Integer)
        m_steps = S
    End Sub
    Public Sub SetStep(ByVal N As Integer)
        m_step = N
        ' Guards against dividing by zero, so a maximum of zero or less shows an empty bar.
        If (m_steps <= 0) Then
            m_progress = 0
        Else
            ' In VB, / returns a Double even for two Integers, so step 3 of 4 gives 0.75 rather
            ' than 0.
            m_progress = m_step / m_steps
        End If
    End Sub
    Public Sub SetStep(ByVal N As Integer, ByVal sText As String)
        SetStep(N)
        Message = sText
    End Sub

    ''' <summary>
    ''' Left empty so that OnPaintBackground does all the drawing. Because the base is not called,
    ''' handlers of the Paint event are not raised.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
    End Sub
    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        e.Graphics.Clear(BackColor)
        e.Graphics.TextRenderingHint = TextRenderingHint.ClearTypeGridFit

        'Define some internal variables
        Dim barBounds As Rectangle = Me.ClientRectangle
        Dim textBounds As Rectangle = barBounds
        ' Keeps the text 5 pixels clear of the left and right edges.
        textBounds.Inflate(-5, 0)
        Dim fillBounds As Rectangle = barBounds
        ' For example, a width of 200 at progress 0.37 gives a fill 74 pixels wide.
        fillBounds.Width = Convert.ToInt32(fillBounds.Width * m_progress)

        Dim sfLeft As StringFormat = New StringFormat
        sfLeft.Alignment = StringAlignment.Near
        sfLeft.LineAlignment = StringAlignment.Center
        sfLeft.FormatFlags = StringFormatFlags.NoWrap
        sfLeft.Trimming = StringTrimming.EllipsisCharacter
        Dim sfRight As StringFormat = New StringFormat
        sfRight.Alignment = StringAlignment.Far
        sfRight.LineAlignment = StringAlignment.Center
        sfRight.FormatFlags = StringFormatFlags.NoWrap
        sfRight.Trimming = StringTrimming.EllipsisCharacter

        Dim fgBr As SolidBrush = New SolidBrush(ForeColor)
        Dim hlBr As SolidBrush = New SolidBrush(SystemColors.HighlightText)
        Dim hBr As SolidBrush = New SolidBrush(SystemColors.Highlight)

        If (Not String.IsNullOrEmpty(Text)) Then
            e.Graphics.DrawString(Text, Font, fgBr, textBounds, sfLeft)
        End If
        ' The percentage and the step count share the same right-aligned slot.
        If (m_bIncludePercentage) Then
            ' For example, progress 0.756 prints as "76%".
            e.Graphics.DrawString(String.Format("{0:0}%", m_progress * 100), Font, fgBr, textBounds, sfRight)
        End If
        If (m_bIncludeSteps) Then
            e.Graphics.DrawString(String.Format("{0} of {1}", m_step, m_steps), Font, fgBr, textBounds, sfRight)
        End If
        e.Graphics.FillRectangle(hBr, fillBounds)
        ' Clipping to the fill makes the second pass recolor only the text that lies over the bar.
        e.Graphics.SetClip(fillBounds)
        If (Not String.IsNullOrEmpty(Text)) Then
            e.Graphics.DrawString(Text, Font, hlBr, textBounds, sfLeft)
        End If
        If (m_bIncludePercentage) Then
            e.Graphics.DrawString(String.Format("{0:0}%", m_progress * 100), Font, hlBr, textBounds, sfRight)
        End If
        If (m_bIncludeSteps) Then
            e.Graphics.DrawString(String.Format("{0} of {1}", m_step, m_steps), Font, hlBr, textBounds, sfRight)
        End If
        e.Graphics.ResetClip()
        sfLeft.Dispose()
        sfRight.Dispose()
        fgBr.Dispose()
        hlBr.Dispose()
        hBr.Dispose()

    End Sub

End Class
End Namespace
