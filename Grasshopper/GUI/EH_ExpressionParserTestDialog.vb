' Tests the expression parser interactively: typed text is normalized for display, rewritten for
' the evaluator, evaluated against a fixed set of variables, and the result or error is appended
' to a rich-text history. The Return key and each preset menu item go through the Evaluate button
' click, so every evaluation follows one path. Results are printed in a format chosen by the
' variant's type, and errors show their message in red italic. A separate button lists the
' parser's registered functions, then a fixed list of operators.
Imports Grasshopper.Kernel.Expressions
Imports RMA.OpenNURBS

Namespace GUI
Public Class EH_ExpressionParserTestDialog

    Private Sub btnEval_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEval.Click

        Dim sExp As String
        ' The graphic-interface form is written back into the text box so the history echoes the
        ' normalized expression, while a second rewrite produces the string the evaluator actually
        ' parses.
        sExp = EH_ExpressionSyntaxWriter.RewriteForGraphicInterface(txtExpression.Text)
        txtExpression.Text = sExp
        Dim sEval As String
        sEval = EH_ExpressionSyntaxWriter.RewriteForEvaluator(sExp)

        ' A new parser is built on every click, so only the four variables added below exist, and
        ' no state carries over between evaluations.
        Dim oParse As EH_ExpressionParser
        oParse = New EH_ExpressionParser

        oParse.AddVariable("x", 2.0)
        ' V is passed as the vector interface type; for example, the expression V.x would use its
        ' first component, 1.5.
        oParse.AddVariable("V", CType(New On3dVector(1.5, 2.5, -5.0), IOn3dVector))
        oParse.AddVariable("bTrue", True)
        oParse.AddVariable("wXY", OnPlane.World_xy)

        Try

            Dim oVariant As IEH_ParserVariant
            oVariant = oParse.Evaluate(sEval)

            Dim bool As VAR_Boolean
            Dim str As VAR_String
            Dim dbl As VAR_Double
            Dim int As VAR_Integer
            Dim pnt As VAR_Point
            Dim pln As VAR_Plane

            ' Each case assigns the interface to its concrete VAR_ class, which is a runtime cast;
            ' a variant whose class does not match its reported type throws and is reported
            ' through the Catch block.
            Select Case (oVariant.VariantType)

                Case EH_VariantType.Null

                    rtfResult.AppendText(String.Format("{0} = {1}", sExp, "<Null>") & vbCrLf)

                Case EH_VariantType.Boolean

                    bool = oVariant
                    rtfResult.AppendText(String.Format("{0} = {1} [boolean]", sExp, bool.Value) & vbCrLf)

                Case EH_VariantType.String

                    str = oVariant
                    rtfResult.AppendText(String.Format("{0} = {1} [string]", sExp, str.Value) & vbCrLf)

                Case EH_VariantType.Double

                    dbl = oVariant
                    ' At least two decimals and up to sixteen are printed, so 2.0 shows as 2.00
                    ' and 2.5 as 2.50.
                    rtfResult.AppendText(String.Format("{0} = {1:0.00##############} [double]", sExp, dbl.Value) & vbCrLf)

                Case EH_VariantType.Integer

                    int = oVariant
                    rtfResult.AppendText(String.Format("{0} = {1} [integer]", sExp, int.Value) & vbCrLf)

                Case EH_VariantType.Point

                    pnt = oVariant
                    ' Doubled braces emit literal braces, so the vector V prints as {1.5,2.5,-5}.
                    rtfResult.AppendText(String.Format("{0} = {{{1:0.######},{2:0.######},{3:0.######}}} [vector]",
                        sExp, pnt.X, pnt.Y, pnt.Z) & vbCrLf)

                Case EH_VariantType.Plane

                    pln = oVariant
                    ' The equation is recomputed from the plane's origin and normal before its
                    ' coefficients a, b, c and d are read, so the printed values match the current
                    ' frame.
                    pln.UpdateEquation()
                    rtfResult.AppendText(String.Format("{0} = {{{1:0.######},{2:0.######},{3:0.######},{4:0.######}}} [plane]",
                        sExp, pln.plane_equation.x, pln.plane_equation.y, pln.plane_equation.z, pln.plane_equation.d) & vbCrLf)

                Case Else
                    rtfResult.AppendText("Unknown variant type encountered" & vbCrLf)

            End Select

        Catch ex As Exception

            rtfResult.AppendText(String.Format("{0} = <error>", sExp) & vbCrLf)
            Dim iStart As Integer
            Dim iEnd As Integer
            ' The text length is recorded before and after appending the message so that only the
            ' message line is selected and turned red italic, leaving the "<error>" line in the
            ' normal format.
            iStart = rtfResult.TextLength
            rtfResult.AppendText(vbTab & ex.Message & vbCrLf)
            iEnd = rtfResult.TextLength
            rtfResult.SelectionStart = iStart
            rtfResult.SelectionLength = iEnd - iStart
            rtfResult.SelectionColor = Drawing.Color.Red
            rtfResult.SelectionFont = New Font(rtfResult.Font, FontStyle.Italic)
            rtfResult.AppendText(vbCrLf)

        Finally

            ' Moving the caret to the end clears the highlighted range, and the colour and font are
            ' reset so later text does not take the error format.
            rtfResult.SelectionStart = rtfResult.TextLength
            rtfResult.SelectionColor = rtfResult.ForeColor
            rtfResult.SelectionFont = rtfResult.Font

        End Try
    End Sub

    Private Sub txtExpression_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtExpression.KeyDown
        Select Case e.KeyCode
            Case Keys.Return
                ' Return is treated as a click, so typing and pressing Enter evaluates the same
                ' way as the button.
                btnEval.PerformClick()
        End Select
    End Sub

    Private Sub DefaultsMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles def5.Click, def4.Click, def3.Click, def2.Click, def1.Click, def9.Click, def8.Click, def7.Click, def6.Click, def13.Click, def12.Click, def11.Click, def10.Click

        ' Each preset item's caption is itself an expression; it is copied into the text box and
        ' evaluated at once.
        txtExpression.Text = CType(sender, ToolStripMenuItem).Text
        btnEval.PerformClick()

    End Sub

    Private Sub btnDefaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDefaults.Click
        ' The preset menu opens 22 pixels below the button's top-left corner.
        mnuDefaults.Show(btnDefaults, 0, 22)
    End Sub

    Private Sub btnClearHistory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearHistory.Click
        ' Clearing removes the text and all of its colouring and fonts.
        rtfResult.Clear()
    End Sub


    Private Sub btnPrintFunctions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrintFunctions.Click

        Dim oParse As New EH_ExpressionParser
        ' The body font is kept so that each bold, underlined 10-point heading can be switched
        ' back to it afterwards.
        Dim fFont As Font = rtfResult.Font

        ' With the caret at the end, the selection font and colour apply to the text appended
        ' next, which makes the heading take this format.
        rtfResult.SelectionFont = New Font(rtfResult.Font.FontFamily, 10, FontStyle.Bold Or FontStyle.Underline)
        rtfResult.SelectionColor = SystemColors.Highlight
        rtfResult.AppendText(vbCrLf & "Available functions:" & vbCrLf)
        rtfResult.SelectionFont = fFont
        ' Body lines use the form's foreground colour.
        rtfResult.SelectionColor = ForeColor

        For Each oFunc As IEH_ParserFunction In oParse.Functions.Values
            ' Signatures are padded with spaces to 25 characters so the descriptions line up; a
            ' six-character signature gets 19 spaces.
            rtfResult.AppendText(oFunc.Signature & New String(" "c, 25 - oFunc.Signature.Length) & oFunc.Description & vbCrLf)
        Next


        rtfResult.SelectionFont = New Font(rtfResult.Font.FontFamily, 10, FontStyle.Bold Or FontStyle.Underline)
        rtfResult.SelectionColor = SystemColors.Highlight
        rtfResult.AppendText(vbCrLf & "Available Unary operators:" & vbCrLf)
        rtfResult.SelectionFont = fFont
        rtfResult.SelectionColor = ForeColor
        ' These operator lists are fixed text, not read from the parser the way the function table
        ' is.
        rtfResult.AppendText("-       Negates a number" & vbCrLf)
        rtfResult.AppendText("-       Inverts a vector" & vbCrLf)
        rtfResult.AppendText("!       Factorial (operates on left)" & vbCrLf)
        rtfResult.AppendText("²       Squaring shorthand (operates on left)" & vbCrLf)
        rtfResult.AppendText("³       Cubing shorthand (operates on left)" & vbCrLf)
        rtfResult.AppendText(".x      Extract vector x-component (operates on left)" & vbCrLf)
        rtfResult.AppendText(".y      Extract vector y-component (operates on left)" & vbCrLf)
        rtfResult.AppendText(".z      Extract vector z-component (operates on left)" & vbCrLf)
        rtfResult.AppendText("Not     Inverts boolean value" & vbCrLf)
        rtfResult.AppendText("{}      Vector definition {x,y,z}" & vbCrLf)
        rtfResult.AppendText("[]      Unitize contained vector" & vbCrLf)


        rtfResult.SelectionFont = New Font(rtfResult.Font.FontFamily, 10, FontStyle.Bold Or FontStyle.Underline)
        rtfResult.SelectionColor = SystemColors.Highlight
        rtfResult.AppendText(vbCrLf & "Available Binary operators:" & vbCrLf)
        rtfResult.SelectionFont = fFont
        rtfResult.SelectionColor = ForeColor
        rtfResult.AppendText("+       Vector and number addition" & vbCrLf)
        rtfResult.AppendText("-       Vector and number subtraction" & vbCrLf)
        rtfResult.AppendText("*       Multiplies two numbers" & vbCrLf)
        rtfResult.AppendText("*       Calculates Dot-Product of two vectors" & vbCrLf)
        rtfResult.AppendText("*       Multiplies all components of a vector by a number" & vbCrLf)
        rtfResult.AppendText("×       Calculates the Cross-Product of two vectors (**)" & vbCrLf)
        rtfResult.AppendText("/       Divides two numbers" & vbCrLf)
        rtfResult.AppendText("/       Divides all components of a vector by a number" & vbCrLf)
        rtfResult.AppendText("\       Divides two numbers and returns only the integer result" & vbCrLf)
        rtfResult.AppendText("^       Raises a number to a power" & vbCrLf)
        rtfResult.AppendText("Mod     Divides two numbers and returns only the remainder" & vbCrLf)
        rtfResult.AppendText("And     Performs a logical conjunction on two Boolean expressions" & vbCrLf)
        rtfResult.AppendText("Or      Performs a logical disjunction on two Boolean expressions" & vbCrLf)
        rtfResult.AppendText("Xor     Performs a logical exclusion on two Boolean expressions" & vbCrLf)

        ' The caret is moved to the end so that the next result is appended after the listing.
        rtfResult.SelectionStart = rtfResult.TextLength
    End Sub
End Class
End Namespace
