' Models a formula as a head, an expression string and a name-keyed table of variables, and caches
' its computed value behind a dirty flag. Changing the head, expression, value or variable table
' sets the flag. Reading Value on a dirty formula runs calculate. That method first recalculates
' any dirty nested formula variables, then raises Calculating so a handler or an OnCalculating
' override writes the result into the event args. Finally it stores the result and clears the
' flag. DirtyChanged fires only when the flag actually flips, and Clone copies the whole state
' into a fresh instance.
Imports Wolfram.NETLink
Imports System.ComponentModel
Imports System.Drawing.Text

Public class RTFormula : Implements ICloneable
    ' delegates
    Public Delegate Sub CalculatingEventHandler(ByVal sender As RTFormula, ByVal e As CalculatingEventArgs)
    Public Delegate Sub DirtyChangedEventHandler(ByVal sender As RTFormula, ByVal e As EventArgs)

    ' events
    Public event Calculating as CalculatingEventHandler
    Public event DirtyChanged As DirtyChangedEventHandler

    ' members
    Friend _dirty as Boolean = false
    ''' <summary>
    ''' Keys are variable names and values RTVariable objects, so each name maps to at most one
    ''' variable; string keys compare case-sensitively.
    ''' </summary>
    Friend _variables as Hashtable = new Hashtable
    Friend _head as String = ""
    Friend _expression as String = ""
    Friend _description as String = ""
    ''' <summary>
    ''' Cached result of the last calculate; current only while _dirty is false.
    ''' </summary>
    Friend _value as String = ""

    ' constructors
    public sub New()
    end sub
    ''' <summary>
    ''' The passed hashtable is stored by reference, not copied, so changes made through either
    ''' reference affect both; it must not be Nothing, because every variable method dereferences
    ''' it.
    ''' </summary>
    public sub New(head as string, expr as string, vars as hashtable)
        me.Head = head
        me.Expression = expr
        me.Variables = vars
    end sub

    ' methods
    Public Property Dirty() as Boolean
        get
            Return _dirty
        end Get
        Set(ByVal Value As Boolean)
            ' Comparing against the old state means repeated assignments raise nothing: setting
            ' True twice fires DirtyChanged only once.
            Dim old as Boolean = _dirty
            _dirty = value
            If old <> value Then
                ' Event wird nur geworfen, wenn sich der Dirty-Status ändert
                fireDirtyChangedEvent()
            End If
        End Set
    end Property
    Friend Sub fireDirtyChangedEvent()
        ' The overridable hook runs before external subscribers, so a derived class sees the
        ' change first.
        OnDirtyChanged(me, new EventArgs)
        RaiseEvent DirtyChanged(me, new EventArgs)
    End Sub
    Public Overridable Sub OnDirtyChanged(sender As RTFormula, e As EventArgs)
        ' Do nothing in base class
    End Sub

    Public Property Variables as Hashtable
        Get
            return _variables
        end Get
        Set(ByVal Value as Hashtable)
            _variables = value
            ' Replacing the table always marks dirty, even if the new table holds the same
            ' variables.
            dirty = true
        end Set
    end Property
    Public Sub addVariable(v as RTVariable)
        ' A second variable with an existing name is silently ignored, leaving the first one and
        ' the dirty flag untouched.
        if not Variables.Contains(v.Name) then
            Variables.Add(v.Name, v)
            dirty = true
        end if
    end Sub
    Public Sub addVariables(c as Collection)
        dim c1 as RTVariable
        ' Every item must be an RTVariable; any other item fails the conversion to the loop
        ' variable and throws InvalidCastException.
        For Each c1 In c
            addVariable(c1)
        Next
    End Sub
    Public Sub removeVariable(v as RTVariable)
        ' Removal is by name, so whichever variable holds that name is removed, not necessarily
        ' the instance passed in.
        if Variables.Contains(v.Name) then
            Variables.Remove(v.Name)
            dirty = true
        end if
    end Sub
    Public Sub removeVariables(c as Collection)
        dim c1 as RTVariable
        For Each c1 In c
            removeVariable(c1)
        Next
    End Sub
    Public Sub clearVariables()
        ' Marks dirty even when the table was already empty; the next calculate then stores an
        ' empty value without raising Calculating.
        Variables.Clear()
        dirty = true
    End Sub
    Public Function existVariable(name as String) as Boolean
        Return Variables.Contains(name)
    End Function
    Public Function getVariable(name as string) as RTVariable
        ' Hashtable returns Nothing for a missing key, so unknown names yield Nothing instead of
        ' throwing.
        Return CType(Variables.Item(name), RTVariable)
    End Function
    ''' <summary>
    ''' Default property, so f("Kp") reads or writes a variable's value directly; reading an unknown
    ''' name returns Nothing.
    ''' </summary>
    Default Public Property ValueOfVariable(ByVal name as string) as Object
        Get
            dim v as RTVariable
            v = getVariable(name)
            If v is nothing Then
                Return Nothing
            Else
                Return v.Value
            End If
        end get
        Set(ByVal Value as Object)
            ' check wether the variable is already existing or not
            dim v as RTVariable
            v = getVariable(name)
            if not (v is nothing) then
                ' variable is existing
                v.Value = value
            else
                ' variable is not existing
                ' so we have to create the new matching variable
                If TypeOf value Is RTFormula Then
                    v = new RTVariableFormula(name, CType(value, RTFormula))
                ElseIf TypeOf value Is String Then
                    v = new RTVariableExpression(name, CStr(value))
                ElseIf TypeOf value Is Double Then
                    v = new RTVariableNumericValue(name, CDbl(value))
                Else
                    v = new RTVariable(name, value)
                End If
                ' add the new variable to the table of variables
                addVariable(v)
            end if
            ' Set in both branches, so changing an existing variable's value also forces a
            ' recalculation.
            dirty = true
        end set
    end property
    ''' <summary>
    ''' Returns the known variables in the fixed order of the checks below, independent of the
    ''' hashtable's enumeration order, and leaves out every other name. A table holding Tn, Kp and x
    ''' yields [Kp, Tn].
    ''' </summary>
    Public Function VariablesToArray() as ArrayList
        dim p as ArrayList = new ArrayList
        if Variables.Contains("Kp") then p.Add(getVariable("Kp"))
        if Variables.Contains("Ki") then p.Add(getVariable("Ki"))
        if Variables.Contains("Kd") then p.Add(getVariable("Kd"))
        if Variables.Contains("Tn") then p.Add(getVariable("Tn"))
        if Variables.Contains("Tv") then p.Add(getVariable("Tv"))
        if Variables.Contains("T1") then p.Add(getVariable("T1"))
        if Variables.Contains("T2") then p.Add(getVariable("T2"))
        ' "D" here and "d" below are distinct keys, because the hashtable compares strings
        ' case-sensitively.
        if Variables.Contains("D") then p.Add(getVariable("D"))
        if Variables.Contains("omega0") then p.Add(getVariable("omega0"))
        if Variables.Contains("k") then p.Add(getVariable("k"))
        if Variables.Contains("a") then p.Add(getVariable("a"))
        if Variables.Contains("b") then p.Add(getVariable("b"))
        if Variables.Contains("c") then p.Add(getVariable("c"))
        if Variables.Contains("d") then p.Add(getVariable("d"))
        Return p
    End Function

    Public Property Head as String
        get
            Return _head
        end Get
        Set(ByVal Value as String)
            _head = value
            dirty = true
        end Set
    end Property
    Public Property Expression as String
        get
            Return _expression
        end Get
        set(ByVal Value as String)
            _expression = value
            dirty = true
        end set
    end Property
    Public Property Description as String
        get
            Return _description
        end Get
        set(ByVal Value as String)
            ' Description takes no part in the computation, so changing it leaves the dirty flag
            ' alone.
            _description = value
        end set
    end Property
    ''' <summary>
    ''' A value assigned through this setter also marks dirty, so it lasts only until the next read,
    ''' which recalculates and overwrites it.
    ''' </summary>
    Public Property Value as String
        get
            ' check if the formula is dirty
            ' if so we have to calculate a new value
            if dirty then calculate()
            ' return the new value
            Return _value
        end Get
        set(ByVal Value as String)
            _value = value
            dirty = true
        end set
    end Property
    ''' <summary>
    ''' Storing the result through Value sets the flag again, which is why Dirty is cleared as the
    ''' very last step; in the reverse order the formula would stay dirty and recalculate on every
    ''' read.
    ''' </summary>
    Public Sub calculate()
        If Not Dirty then Exit Sub

        Dim v as ArrayList
        ' check if there are no variables
        ' if so set the value to empty
        if Variables.Count = 0 then
            ' With no variables, no handler is asked and the value becomes empty.
            Value = ""
        else
            ' otherwise we generate a new value
            v = VariablesToArray()
            ' check if one or more variables are also formulas and if they dirty
            ' in this case we have to have a recalculate before (recursive)
            dim p as Object
            ' Only variables returned by VariablesToArray are checked, so a nested formula under
            ' any other name is not refreshed here. Each dirty one is calculated first, recursing
            ' through deeper nesting, so the handler sees current values.
            for each p in v
                if TypeOf p is RTVariableFormula then
                    dim rtvf as RTVariableFormula = CType(p,RTVariableFormula)
                    if rtvf.FormulaValue isnot Nothing then
                        ' calculate value of formula
                        if rtvf.FormulaValue.Dirty then
                            rtvf.FormulaValue.calculate()
                            dirty = True
                        end if
                    end If
                end if
            Next

            ' create new event args
            Dim args As New CalculatingEventArgs
            ' fill the argument list with the actual head and expression
            With args
                ' Handing over the formula itself lets the handler read the variables as well as
                ' the head and expression text.
                .formula = me
                .head = CStr(Head.Clone())
                .expr = CStr(Expression.Clone())
            End With
            ' fire the event
            fireCalculatingEvent(args)
            ' save the value of the formula
            Value = args.result
        end if

        ' formula is actual
        Dirty = False
    End Sub
    ''' <summary>
    ''' OnCalculating runs first and then every subscriber, all on the same args object, so the last
    ''' one to write result decides the stored value; if nobody writes it, the result stays empty.
    ''' </summary>
    Friend Sub fireCalculatingEvent(e as CalculatingEventArgs)
        OnCalculating(me, e)
        RaiseEvent Calculating(me, e)
    End Sub
    Public Overridable Sub OnCalculating(sender As RTFormula, e As CalculatingEventArgs)
        ' Do nothing in base class
    End Sub

    ''' <summary>
    ''' The copy is always a plain RTFormula with no event subscribers.
    ''' </summary>
    Public Overridable Function Clone() As Object Implements System.ICloneable.Clone
        Dim f as new RTFormula

        With f
            .Head = Head
            .Expression = Expression

            ' add the variables
            .Variables = New Hashtable
            Dim de as IDictionaryEnumerator = Variables.GetEnumerator()
            Dim e1 as RTVariable
            ' Each variable is added directly as its own Clone, bypassing addVariable, so the two
            ' formulas do not share a table.
            Do While de.MoveNext()
                e1 = CType(de.Value, RTVariable)
                dim v As RTVariable = CType(e1.Clone(), RTVariable)
                .Variables.Add(v.Name, v)
            Loop

            .Description = Description
            ' Reading Value on a dirty source runs its calculate and raises its Calculating event.
            ' Dirty is then copied from the now-clean source, so the copy normally ends clean with
            ' the same value.
            .Value = Value
            .Dirty = Dirty
        End With

        Return f
    End Function
End Class
