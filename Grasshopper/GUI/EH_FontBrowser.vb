' Declares EH_FontBrowser in the GUI namespace; this declaration adds no members.
Namespace GUI
Public Class EH_FontBrowser

End Class
End Namespace
