' Supplies the fixed publisher details that Rhino reads from the plug-in's attributes:
' organisation, postal address, country, email, update page and website. Each value is a constant
' string returned by its own override, so changing a detail means editing the matching function.
Imports RMA.Rhino


Namespace Plugin

  Public Class EH_GrasshopperPluginAttributes
    Inherits MRhinoPlugInAttributes

    Public Overrides Function Address() As String
      Return "100 Example Street" & vbNewLine & "Springfield, ST 00000"
    End Function

    Public Overrides Function Country() As String
      Return "United States"
    End Function

    Public Overrides Function Email() As String
      Return "support@vendor.example"
    End Function

    Public Overrides Function Fax() As String
      Return ""
    End Function

    Public Overrides Function Organization() As String
      Return "Example Software Ltd"
    End Function

    Public Overrides Function Phone() As String
      Return ""
    End Function

    Public Overrides Function UpdateURL() As String
      Return "http://updates.vendor.example/"
    End Function

    Public Overrides Function Website() As String
      Return "http://www.vendor.example"
    End Function

  End Class

End Namespace
