''' <summary>
''' A named variable of an RTFormula. The subclasses hold a number, a formula or an expression.
''' </summary>
Public Class RTVariable
    Implements ICloneable

    Protected _name As String
    Protected _value As Object

    Public Sub New(ByVal name As String, ByVal value As Object)
        _name = name
        _value = value
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

    Public Overridable Property Value() As Object
        Get
            Return _value
        End Get
        Set(ByVal Value As Object)
            _value = Value
        End Set
    End Property

    ''' <summary>The value as a number; 0 when it is none.</summary>
    Public Overridable Function DoubleValue() As Double
        If IsNumeric(_value) Then Return CDbl(_value)
        Return 0
    End Function

    ''' <summary>A copy of the same type with the same name and value.</summary>
    Public Overridable Function Clone() As Object Implements ICloneable.Clone
        Return MemberwiseClone()
    End Function
End Class

Public Class RTVariableNumericValue
    Inherits RTVariable

    Public Sub New(ByVal name As String, ByVal value As Double)
        MyBase.New(name, value)
    End Sub
End Class

Public Class RTVariableFormula
    Inherits RTVariable

    Public Sub New(ByVal name As String, ByVal f As RTFormula)
        MyBase.New(name, f)
    End Sub

    Public ReadOnly Property FormulaValue() As RTFormula
        Get
            Return CType(_value, RTFormula)
        End Get
    End Property

    Public Overrides Function Clone() As Object
        Return New RTVariableFormula(_name, CType(FormulaValue.Clone(), RTFormula))
    End Function
End Class

Public Class RTVariableExpression
    Inherits RTVariable

    Public Sub New(ByVal name As String, ByVal expr As String)
        MyBase.New(name, expr)
    End Sub
End Class
