' Defines two exception types that only pass their message to System.Exception, so callers can
' catch EH_SyntaxException and EH_SolverException separately.
Namespace Kernel.Expressions

  Public Class EH_SyntaxException : Inherits System.Exception

    Public Sub New(nMessage As String)
      MyBase.New(nMessage)
    End Sub

  End Class

  Public Class EH_SolverException : Inherits System.Exception

    Public Sub New(nMessage As String)
      MyBase.New(nMessage)
    End Sub

  End Class

End Namespace
