' Shows a license agreement as generated HTML and records the user's acceptance in persistent
' settings. On load, GenerateLicense joins an HTML prologue, a title, two header paragraphs and
' six numbered sections, each returned as a fragment by its own helper, and places the result in
' htmlContent. The OK button starts disabled and then follows the checkbox, so acceptance needs an
' explicit tick. Clicking OK while ticked sets the LicenseAgreementAccepted setting, writes the
' settings to storage, and sets DialogResult to OK so the caller sees the agreement accepted.
Imports System.Drawing
Imports System.Windows.Forms

Imports Grasshopper.Plugin.EH_InstanceServer
Imports Grasshopper.GUI.HTML

Namespace GUI
  Partial Public Class EH_LicenseForm

    ''' <summary>
    ''' Runs before the form first appears, so the license text and the locked OK button are in
    ''' place before the user can interact.
    ''' </summary>
    Private Sub EH_LicenseForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

      ' The whole document is rebuilt from the section helpers on each load and nothing is cached,
      ' so an edit to any helper shows up the next time the form opens.
      htmlContent.DocumentText = GenerateLicense()

      ' Enabled is set directly because assigning False to a checkbox that is already unchecked
      ' raises no CheckedChanged event, so the handler below would not disable the button.
      btnOK.Enabled = False
      chkEnableOK.Checked = False

    End Sub

    ''' <summary>
    ''' Keeps OK enabled exactly while the box is ticked, so ticking and unticking toggle it back
    ''' and forth.
    ''' </summary>
    Private Sub chkEnableOK_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkEnableOK.CheckedChanged
      btnOK.Enabled = chkEnableOK.Checked
    End Sub
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

      ' Checks the box again instead of relying on the button's Enabled state, so acceptance is
      ' never stored unless the box is ticked at the moment of the click.
      If chkEnableOK.Checked = False Then Exit Sub

      ' The value must be set before WritePersistentSettings, otherwise the write would save the
      ' settings without the acceptance flag.
      SettingsServer.SetValue("LicenseAgreementAccepted", True)
      SettingsServer.WritePersistentSettings()
      ' Assigning DialogResult on a modal form closes it and makes ShowDialog return OK, so no
      ' explicit Close is needed.
      Me.DialogResult = Windows.Forms.DialogResult.OK

    End Sub


    ''' <summary>
    ''' Builds the complete page by appending fragments in reading order: prologue, title, headers,
    ''' sections 1 to 6, then the closing tags. Section numbers are hard-coded in each helper, so
    ''' reordering the calls here would not renumber them.
    ''' </summary>
    Private Function GenerateLicense() As String
      Dim strl As String

      ' Each appended piece ends with vbCrLf only to keep the generated source readable, because
      ' the HTML layout comes from the tags and not from the line breaks.
      strl = "<!DOCTYPE HTML PUBLIC ""-//W3C//DTD HTML 4.0 Transitional//EN"">" & vbCrLf
      strl &= "<HTML>" & vbCrLf
      strl &= "<BODY>" & vbCrLf

      strl &= LicenseTitle()
      strl &= LicenseHeader_01()
      strl &= LicenseHeader_02()

      strl &= License_Definitions()
      strl &= License_SoftwareLicense()
      strl &= License_ProhibitedAndPermittedActions()
      strl &= License_AllRightsReserved()
      strl &= License_Warranty()
      strl &= License_Liability()

      strl &= "</BODY>" & vbCrLf
      strl &= "</HTML>" & vbCrLf

      ' Assigning to the function name sets the return value, the older VB alternative to Return.
      GenerateLicense = strl
    End Function

    ''' <summary>
    ''' Returns two centred headings followed by a horizontal rule that separates the title from the
    ''' header text.
    ''' </summary>
    Private Function LicenseTitle() As String
      Dim strl As String

      ' Doubled quotes inside the literal emit a literal quotation mark around each attribute
      ' value, and the line continuation joins both headings into one string.
      strl = "<h5 align=""center""> Robert TelteRa & Associates </h5><br>" & vbCrLf & _
        "<h4 align=""center""> <font color=""#3c9600"">GRASSHOPPER™</font> LICENSE AGREEMENT </h4><br><hr><br>" & vbCrLf
      LicenseTitle = strl
    End Function
    ''' <summary>
    ''' Three small-print paragraphs separated by double line breaks, and the closing triple break
    ''' leaves extra space before the second header.
    ''' </summary>
    Private Function LicenseHeader_01() As String
      Dim strl As String
      strl = "<small><b>Read carefully:</b> Robert TelteRa & Associates, (<u>""RMA""</u>) licenses this software (<u>""Grasshopper™""</u>) to you only upon the condition that you accept all of the terms contained in this software license agreement (<u>""Agreement""</u>). <br><br>" & vbCrLf & _
        "By selecting the <u>I Accept</u> button below this agreement or by accessing or using all or any portion of Grasshopper™ you agree to enter into this agreement. A contract is then formed between RMA and either you personally, if you acquire Grasshopper™ for yourself, or the company or other legal entity for which you are acquiring Grasshopper™. <br><br>" & vbCrLf & _
        "If you do not agree or do not wish to bind yourself or the entity you represent: <br>(A) do not copy, upload, access or use Grasshopper™; <br>(B) select the <u>Cancel</u> button below this agreement (which will cancel the loading of Grasshopper™). </small> <br><br><br>" & vbCrLf
      LicenseHeader_01 = strl

    End Function
    Private Function LicenseHeader_02() As String
      Dim strl As String
      ' Ends with a rule, matching the separator that each numbered section also appends after
      ' itself.
      strl = "<small>Copying, uploading, access or use of Grasshopper™ or any accompanying documentation or materials except as permitted by agreement is unauthorized and constitutes a material breach of this agreement and an infringement of the copyright and other intellectual property rights in such software and documentation. If you copy, upload, access or use all or any portion of Grasshopper™ or its user documentation without entering into this agreement or otherwise obtaining written permission of RMA, you are violating copyright and other intellectual property law. You may be liable to RMA for damages, and you may be subject to criminal penalties. </small> <br><br><hr><br>" & vbCrLf

      LicenseHeader_02 = strl
    End Function


    ''' <summary>
    ''' Builds section 1 as a two-column table in which column 0 holds the clause number and column
    ''' 1 its text, with Content indexed as (row, column). Every section helper repeats this same
    ''' layout setup so the sections line up when stacked.
    ''' </summary>
    Private Function License_Definitions() As String
      Dim strl As String
      Dim table As EH_HtmlTable

      ' Five rows: the heading row plus clauses 1.1 to 1.4. Adding a clause means raising this
      ' count and filling both cells of the new row.
      table = New EH_HtmlTable(5, 2, False)
      table.Border = 0
      table.Padding = 5
      table.Width = 90
      ' Only the number column gets a width, which keeps it narrow so the clause text takes the
      ' rest of the table.
      table.ColumnWidth(0) = 5

      table.Content(0, 0) = "1"
      table.Content(1, 0) = "1.1"
      table.Content(2, 0) = "1.2"
      table.Content(3, 0) = "1.3"
      table.Content(4, 0) = "1.4"

      table.Content(0, 1) = "<u>DEFINITIONS</u>"
      table.Content(1, 1) = "<u>""Access""</u> means to use or benefit from using the functionality of Grasshopper™."
      table.Content(2, 1) = "<u>""RMA Materials""</u> is the collective term for the Software, User Documentation and Excluded Materials."
      table.Content(3, 1) = "<u>""Computer""</u> means a single electronic device with one or more central processing units (CPUs) that accepts information in digital or similar form and manipulates the information for a specific result based on a sequence of instructions."
      table.Content(4, 1) = "<u>""You""</u> means you personally (<i>i.e.</i>, the individual who reads and is prompted to accept this Agreement) if you acquire Grasshopper™ for yourself or the company or other legal entity for whom you acquire Grasshopper™."

      ' Each section is followed by a break, a rule and a break, so consecutive sections are
      ' visually separated.
      strl = table.FormatHtml() & "<br><hr><br>" & vbCrLf
      License_Definitions = strl
    End Function

    Private Function License_SoftwareLicense() As String
      Dim strl As String
      Dim table As EH_HtmlTable

      ' Two rows: the heading and the single clause 2.1.
      table = New EH_HtmlTable(2, 2, False)
      table.Border = 0
      table.Padding = 5
      table.Width = 90
      table.ColumnWidth(0) = 5

      table.Content(0, 0) = "2"
      table.Content(1, 0) = "2.1"

      table.Content(0, 1) = "<u>SOFTWARE LICENSE</u>"
      table.Content(1, 1) = "<u>License Grant.</u> RMA grants you a non-sublicensable, limited license to use copies of Grasshopper™, within the scope of the License Parameters. RMA's license grant is conditioned on Your continuous compliance with all license limitations and restrictions described in this Agreement. If you violate any of these limitations or restrictions, the license grant will automatically and immediately expire. The license descriptions in this Section 2 (Software License) define the scope of rights that RMA grants to you. Any usage of Grasshopper™ outside the scope of the applicable license grant constitutes an infringement of RMA’s intellectual property rights as well as a material breach of this Agreement. No license is granted under the terms of this Agreement if you did not lawfully acquire the Software."

      strl = table.FormatHtml() & "<br><hr><br>" & vbCrLf
      License_SoftwareLicense = strl
    End Function
    Private Function License_ProhibitedAndPermittedActions() As String
      Dim strl As String
      Dim table As EH_HtmlTable

      ' Ten rows: the heading, 3.1 with its two subclauses, and 3.2 with its five subclauses,
      ' giving 1 + 3 + 6 = 10.
      table = New EH_HtmlTable(10, 2, False)
      table.Border = 0
      table.Padding = 5
      table.Width = 90
      table.ColumnWidth(0) = 5


      ' Nesting is expressed only by the dotted numbers in column 0, and all rows share the same
      ' indentation.
      table.Content(0, 0) = "3"
      table.Content(1, 0) = "3.1"
      table.Content(2, 0) = "3.1.1"
      table.Content(3, 0) = "3.1.2"
      table.Content(4, 0) = "3.2"
      table.Content(5, 0) = "3.2.1"
      table.Content(6, 0) = "3.2.2"
      table.Content(7, 0) = "3.2.3"
      table.Content(8, 0) = "3.2.4"
      table.Content(9, 0) = "3.2.5"

      table.Content(0, 1) = "<u>PERMITTED AND PROHIBITED ACTIONS</u>"
      table.Content(1, 1) = "<u>Permitted Actions.</u>"
      table.Content(2, 1) = "<u>Backup Copy.</u> With respect to any version of Grasshopper™, you may make unlimited backup copies of Grasshopper™ for backup purposes in the event that your primary copy of Grasshopper™ becomes inoperable."
      table.Content(3, 1) = "<u>Installations.</u> With respect to any version of Grasshopper™, you may install unlimited copies of Grasshopper™ for usage purposes."
      table.Content(4, 1) = "<u>Prohibited Actions.</u> RMA does not permit any of the following actions and you acknowledge that such actions shall be prohibited:"
      table.Content(5, 1) = "<u>Reverse Engineering.</u> You may not (and may not permit any third party to) reverse engineer, decompile, or disassemble Grasshopper™."
      table.Content(6, 1) = "<u>Transfers.</u> You may not rent, loan, lease, sell, sublicense, or otherwise transfer all or any portion of Grasshopper™, or any rights granted in this Agreement, to any other person without the prior written consent of RMA."
      table.Content(7, 1) = "<u>Notices.</u> You may not remove, alter, or obscure any proprietary notices, labels, or marks from the RMA Materials."
      table.Content(8, 1) = "<u>Modifications.</u> You may not modify or create derivative works based on the RMA Materials for any purpose."
      table.Content(9, 1) = "<u>Circumvention.</u> You may not utilize any equipment, device, software, or other means designed to circumvent or remove any form of copy protection used by RMA in connection with Grasshopper™, or use Grasshopper™ together with any, authorization code, serial number, or other copy protection device not supplied by RMA directly or through an authorized distributor."

      strl = table.FormatHtml() & "<br><hr><br>" & vbCrLf
      License_ProhibitedAndPermittedActions = strl
    End Function
    Private Function License_AllRightsReserved() As String
      Dim strl As String
      Dim table As EH_HtmlTable

      ' Sections 4 to 6 fill each row's number and text together, which gives the same result as
      ' the column-by-column filling above.
      table = New EH_HtmlTable(2, 2, False)
      table.Border = 0
      table.Padding = 5
      table.Width = 90
      table.ColumnWidth(0) = 5

      table.Content(0, 0) = "4"
      table.Content(0, 1) = "<u>ALL RIGHTS RESERVED</u>"
      table.Content(1, 0) = "4.1"
      ' The clause text is wrapped in small tags inside the cell, so sections 4 to 6 print smaller
      ' than sections 1 to 3.
      table.Content(1, 1) = "<small> Except as expressly provided otherwise in this Agreement, title, ownership and all rights and interest including, without limitation, patents, copyrights, trademarks, trade secrets and other intellectual property rights, in and to the RMA Materials and any authorized copies made by you remain with RMA. The structure, organization, and code of the RMA Materials are somewhat valuable trade secrets of RMA and you shall keep such trade secrets confidential. The Software and User Documentation are licensed, not given away for free. </small>" & vbCrLf
      strl = table.FormatHtml() & "<br><hr><br>" & vbCrLf
      License_AllRightsReserved = strl
    End Function
    Private Function License_Warranty() As String
      Dim strl As String
      Dim table As EH_HtmlTable

      table = New EH_HtmlTable(2, 2, False)
      table.Border = 0
      table.Padding = 5
      table.Width = 90
      table.ColumnWidth(0) = 5

      table.Content(0, 0) = "5"
      table.Content(0, 1) = "<u>LIMITED WARRANTY AND DISCLAIMERS</u>"
      table.Content(1, 0) = "5.1"
      table.Content(1, 1) = "<small><u>Disclaimer</u> RMA makes and you receive no express warranties. Any statements or representations about the software and its functionality in the user documentation or any communication with you constitute technical information and not an express warranty or guarantee. In addition, RMA specifically disclaims any other warranty including, without limitation, the implied warranty of merchantability, fitness for a particular purpose and non-infringement. Without limiting the foregoing, RMA does not warrant that the operation of the software will be uninterrupted or error free. </small>" & vbCrLf
      strl = table.FormatHtml() & "<br><hr><br>" & vbCrLf
      License_Warranty = strl
    End Function
    Private Function License_Liability() As String
      Dim strl As String
      Dim table As EH_HtmlTable

      table = New EH_HtmlTable(2, 2, False)
      table.Border = 0
      table.Padding = 5
      table.Width = 90
      table.ColumnWidth(0) = 5

      table.Content(0, 0) = "6"
      table.Content(0, 1) = "<u>LIMITATION OF LIABILITY</u>"
      table.Content(1, 0) = "6.1"
      ' A br inside the cell splits the clause into two paragraphs while keeping them under the
      ' single number 6.1.
      table.Content(1, 1) = "<small> In no event shall RMA have any liability for any incidental, special, indirect, or consequential damages, loss of profits, revenue, data, or cost of cover. in addition, in no event shall the liability of rma for any damages arising out of or in connection with the software, user documentation or this agreement exceed the amount paid or payable by you for the software directly responsible for such damages. The limitations of liability in this section 6 shall apply to any damages, however caused and regardless of the theory of liability, whether derived from contract, tort (including, but not limited to, negligence), or otherwise, even if RMA has been advised of the possibility of such damages and regardless of whether the limited remedies available hereunder fail of their essential purpose. <br>RMA shall have no responsibility or liability whatsoever arising from loss or theft of the software or the media on which the software is furnished to you. RMA shall not be obligated to replace any lost or stolen software or software media. You are solely responsible for safeguarding the software and the media on which the software is furnished. </small>" & vbCrLf
      strl = table.FormatHtml() & "<br><hr><br>" & vbCrLf
      License_Liability = strl
    End Function


  End Class
End Namespace
