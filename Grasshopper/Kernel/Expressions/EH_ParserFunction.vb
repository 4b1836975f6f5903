Option Explicit On
Option Strict On

Namespace Kernel.Expressions

    ''' <summary>
    ''' Abstract base class for function implementations. Inherit from this class.
    ''' </summary>
    Public MustInherit Class EH_ParserFunction
        Implements IEH_ParserFunction

        Protected m_Name As String
        Protected m_Signature As String
        Protected m_Description As String
        Protected m_FriendlyName As String

        ''' <summary>
        ''' Run this function instance.
        ''' </summary>
        ''' <param name="args">A list of evaluated arguments.</param>
        ''' <returns>This method should always return a valid IEH_ParserVariant instance.</returns>
        ''' <remarks>Make sure you use the EH_VariantFactory class to emit variants.</remarks>
        Public MustOverride Function Run(ByVal args As List(Of IEH_ParserVariant)) As IEH_ParserVariant Implements IEH_ParserFunction.Run

#Region "Error Control"
        ''' <summary>
        ''' These flags are Shared, so changing them affects every function instance, not only the
        ''' one being run.
        ''' </summary>
        Private Shared m_bThrowSyntaxExceptions As Boolean = True
        Private Shared m_bThrowSolverExceptions As Boolean = True

        ''' <summary>
        ''' All EH_ParserFunction instances inherit from this constructor.
        ''' </summary>
        ''' <param name="nName">The Function name.</param>
        ''' <param name="nDescription">The Function description. What does the function do?</param>
        ''' <param name="nSignature">A clear string denoting the syntax of this function (Including commas, spaces, etc.)</param>
        ''' <param name="nFriendlyName">This can be a decorated name. For a sin instance you could set it to ∠.</param>
        Protected Sub New(ByVal nName As String, _
                          ByVal nSignature As String, _
                          ByVal nDescription As String, _
                          Optional ByVal nFriendlyName As String = Nothing)
            m_Name = nName
            m_Signature = nSignature
            m_Description = nDescription
            ' Only Nothing falls back to nName. An empty string passed as nFriendlyName is kept as
            ' given.
            If nFriendlyName Is Nothing Then
                m_FriendlyName = nName
            Else
                m_FriendlyName = nFriendlyName
            End If
        End Sub

        ''' <summary>
        ''' The name of this Function instance. This should be unique within the Function namespace.
        ''' </summary>
        Public Overridable ReadOnly Property Name() As String Implements IEH_ParserFunction.Name
            Get
                Return m_Name
            End Get
        End Property

        ''' <summary>
        ''' Gets a string denoting the signature of this Function and a description of its arguments.
        ''' </summary>
        ''' <returns></returns>
        Public Overridable ReadOnly Property Signature() As String Implements IEH_ParserFunction.Signature
            Get
                Return m_Signature
            End Get
        End Property

        ''' <summary>
        ''' Gets a string denoting the friendly textual name of this Function.
        ''' </summary>
        Public Overridable ReadOnly Property FriendlyName() As String Implements IEH_ParserFunction.FriendlyName
            Get
                Return m_FriendlyName
            End Get
        End Property

        ''' <summary>
        ''' Gets a string that contains a text description of this Function.
        ''' </summary>
        Public Overridable ReadOnly Property Description() As String Implements IEH_ParserFunction.Description
            Get
                Return m_Description
            End Get
        End Property

        ''' <summary>
        ''' Run this Function instance but watch out for exceptions. If exceptions are thrown, they are caught
        ''' and reported in the sMessages list.
        ''' </summary>
        ''' <param name="args"></param>
        ''' <param name="sMessages"></param>
        ''' <returns></returns>
        Public Function TryRun(ByVal args As System.Collections.Generic.List(Of IEH_ParserVariant), ByVal sMessages As System.Collections.Generic.List(Of String)) As IEH_ParserVariant Implements IEH_ParserFunction.TryRun
            ' Every exception from Run ends up here, including syntax and solver exceptions. The
            ' caller gets VAR_Null and the message instead of an exception.
            Try
                Return Run(args)
            Catch ex As Exception
                ' sMessages must not be Nothing. If it is, the Add throws from inside the Catch
                ' and that exception escapes TryRun.
                sMessages.Add(ex.Message)
                Return New VAR_Null()
            End Try
        End Function

        ''' <summary>
        ''' Throws a SyntaxException is the arguments count is not equal to arg_count.
        ''' </summary>
        ''' <param name="args">The arguments actually passed in by the Run call.</param>
        ''' <param name="arg_count">The exact required number of arguments.</param>
        ''' <returns></returns>
        Protected Function ParameterCount_SyntaxCheck(ByVal args As List(Of IEH_ParserVariant), ByVal arg_count As Integer) As Boolean
            If args.Count <> arg_count Then
                ThrowSyntaxException(String.Format("Wrong number of arguments for Function {0}", FriendlyName))
                ' This line is reached only when ThrowSyntaxExceptions is False. Run
                ' implementations have to check the result, or they go on with the wrong argument
                ' count.
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Throws a SyntaxException is the arguments count is not equal to arg_count_A or arg_count_B.
        ''' </summary>
        ''' <param name="args">The arguments actually passed in by the Run call.</param>
        ''' <param name="arg_count_A">The first possible required number of arguments.</param>
        ''' <param name="arg_count_B">The second possible required number of arguments.</param>
        ''' <returns></returns>
        Protected Function ParameterCount_SyntaxCheck(ByVal args As List(Of IEH_ParserVariant), ByVal arg_count_A As Integer, ByVal arg_count_B As Integer) As Boolean
            ' Each count is an exact match, not a range. For example, (1, 3) accepts one or three
            ' arguments but rejects two.
            If args.Count = arg_count_A Then Return True
            If args.Count = arg_count_B Then Return True
            ThrowSyntaxException(String.Format("Wrong number of arguments for Function {0}", FriendlyName))
            Return False
        End Function

        ''' <summary>
        ''' Throws a SyntaxException is the arguments count is not equal to arg_count_A, arg_count_B or arg_count_C.
        ''' </summary>
        ''' <param name="args">The arguments actually passed in by the Run call.</param>
        ''' <param name="arg_count_A">The first possible required number of arguments.</param>
        ''' <param name="arg_count_B">The second possible required number of arguments.</param>
        ''' <param name="arg_count_C">The third possible required number of arguments.</param>
        ''' <returns></returns>
        Protected Function ParameterCount_SyntaxCheck(ByVal args As List(Of IEH_ParserVariant), ByVal arg_count_A As Integer, ByVal arg_count_B As Integer, ByVal arg_count_C As Integer) As Boolean
            If args.Count = arg_count_A Then Return True
            If args.Count = arg_count_B Then Return True
            If args.Count = arg_count_C Then Return True
            ThrowSyntaxException(String.Format("Wrong number of arguments for Function {0}", FriendlyName))
            Return False
        End Function

        ''' <summary>
        ''' Returns false and throws a SolverException if the type of the argument at the specified param_index
        ''' does not match the expected param_type.
        ''' </summary>
        ''' <param name="args">The complete set of arguments.</param>
        ''' <param name="param_index">The index of the individual argument to check.</param>
        ''' <param name="param_type">The type of variant that is expected.</param>
        ''' <returns></returns>
        Protected Function ParameterType_SolverCheck(ByVal args As List(Of IEH_ParserVariant), ByVal param_index As Integer, ByVal param_type As EH_VariantType) As Boolean
            Dim v As IEH_ParserVariant
            ' An index outside args throws ArgumentOutOfRangeException whatever the solver flag
            ' says.
            v = args(param_index)
            ' The variant types are treated as bit flags: the check passes when every bit of the
            ' argument's type is also set in param_type. A param_type that combines several flags
            ' therefore accepts any one of those types.
            If (v.VariantType And param_type) = v.VariantType Then Return True

            ' This Return False is only reached when ThrowSolverExceptions is False. With
            ' exceptions turned off, callers must test the return value and stop themselves.
            ThrowSolverException(String.Format("Function {0} not defined for {1} at parameter index {2}", FriendlyName, v.VariantType, param_index))
            Return False
        End Function

        ''' <summary>
        ''' Sets the behaviour of all EH_ParserFunction instances to 
        ''' ThrowSyntaxExceptions = True
        ''' ThrowSolverExceptions = True
        ''' </summary>
        Public Shared Sub ResetExceptionBehaviour()
            m_bThrowSyntaxExceptions = True
            m_bThrowSolverExceptions = True
        End Sub

        ''' <summary>
        ''' Gets or sets the boolean flag that controls whether or not exceptions are thrown when syntax errors occur.
        ''' </summary>
        Public Shared Property ThrowSyntaxExceptions() As Boolean
            Get
                Return m_bThrowSyntaxExceptions
            End Get
            Set(ByVal value As Boolean)
                m_bThrowSyntaxExceptions = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the boolean flag that controls whether or not exceptions are thrown when solver errors occur.
        ''' </summary>
        Public Shared Property ThrowSolverExceptions() As Boolean
            Get
                Return m_bThrowSolverExceptions
            End Get
            Set(ByVal value As Boolean)
                m_bThrowSolverExceptions = value
            End Set
        End Property

        ''' <summary>
        ''' Throws a SyntaxException with the specified message if the ThrowSyntaxExceptions flag is set to True.
        ''' Throws nothing if the flag is set to False.
        ''' </summary>
        ''' <param name="nMessage"></param>
        Protected Sub ThrowSyntaxException(ByVal nMessage As String)
            ' When the flag is off this returns normally, and execution continues in the caller.
            If Not m_bThrowSyntaxExceptions Then Return
            Throw New EH_SyntaxException(nMessage)
        End Sub

        ''' <summary>
        ''' Throws a SolverException with the specified message if the ThrowSolverExceptions flag is set to True.
        ''' Throws nothing if the flag is set to False.
        ''' </summary>
        ''' <param name="nMessage"></param>
        Protected Sub ThrowSolverException(ByVal nMessage As String)
            If Not m_bThrowSolverExceptions Then Return
            Throw New EH_SolverException(nMessage)
        End Sub
#End Region
    End Class

End Namespace
