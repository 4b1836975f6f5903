Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("MathComponents.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Friend ReadOnly Property Default_24x24_ACos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_ACos", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_AHSV() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_AHSV", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_AND() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_AND", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_ARGB() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_ARGB", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_ARGB_Fractional() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_ARGB_Fractional", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_ArrayIndex() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_ArrayIndex", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_ArrayReverse() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_ArrayReverse", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_ArrayShift() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_ArrayShift", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_ArraySort() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_ArraySort", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_ArraySplit() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_ArraySplit", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_ArraySubSet() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_ArraySubSet", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_ASin() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_ASin", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_ATan() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_ATan", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_Average() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_Average", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_BooleanSplit() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_BooleanSplit", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_BoxPlot() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_BoxPlot", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_ColourAddition() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_ColourAddition", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_ColourInterpolation() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_ColourInterpolation", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_ColourMultiplication() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_ColourMultiplication", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_ColourSubtraction() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_ColourSubtraction", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_Cos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_Cos", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_CreateOGLShader() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_CreateOGLShader", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_CSNET_Script() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_CSNET_Script", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_CullArrayNth() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_CullArrayNth", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_CullArrayPattern() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_CullArrayPattern", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_Decompose2DInterval() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_Decompose2DInterval", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_Decompose2DInterval_Numeric() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_Decompose2DInterval_Numeric", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_DecomposeInterval() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_DecomposeInterval", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_Divide2DInterval() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_Divide2DInterval", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_Divide2DInterval1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_Divide2DInterval1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_DivideInterval() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_DivideInterval", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_DivideInterval1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_DivideInterval1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_Division() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_Division", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_DuplicateNTimes() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_DuplicateNTimes", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_e() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_e", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_Emacht() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_Emacht", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_Epsilon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_Epsilon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_ExpressionParameter() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_ExpressionParameter", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_F1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_F1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_F2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_F2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_F3() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_F3", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_F4() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_F4", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_F5() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_F5", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_F6() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_F6", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_F7() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_F7", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_F8() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_F8", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_Factorial() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_Factorial", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_Fibonacci() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_Fibonacci", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_GoldenRatioPhi() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_GoldenRatioPhi", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_Jitter() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_Jitter", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_ListLength() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_ListLength", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_Ln() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_Ln", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_Log() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_Log", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_LogN() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_LogN", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_MachtsVerheffen() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_MachtsVerheffen", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_Make2DInterval_Numeric() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_Make2DInterval_Numeric", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_Make2DInterval1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_Make2DInterval1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_MakeInterval1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_MakeInterval1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_MassAddition() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_MassAddition", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_Max() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_Max", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_Merge10() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_Merge10", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_Merge2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_Merge2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_Merge3() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_Merge3", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_Merge4() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_Merge4", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_Merge5() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_Merge5", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_Merge6() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_Merge6", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_Merge8() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_Merge8", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_Min() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_Min", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_Modulus() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_Modulus", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_Multiplication() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_Multiplication", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_NAND() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_NAND", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_NOR() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_NOR", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_NOT() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_NOT", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_OR() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_OR", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_Pi() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_Pi", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_RandomEngine() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_RandomEngine", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_Range() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_Range", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_Series() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_Series", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_Sin() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_Sin", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_SplitAHSV() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_SplitAHSV", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_SplitARGB() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_SplitARGB", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_Subtraction() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_Subtraction", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_Summation() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_Summation", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_Tan() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_Tan", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_TernaryAND() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_TernaryAND", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_TernaryMajorityVote() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_TernaryMajorityVote", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_TernaryOr() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_TernaryOr", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_TienMacht() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_TienMacht", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_TweeMacht() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_TweeMacht", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_VariantParameter() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_VariantParameter", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_VBNET_Script() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_VBNET_Script", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_XNOR() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_XNOR", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_24x24_XOR() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_24x24_XOR", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
