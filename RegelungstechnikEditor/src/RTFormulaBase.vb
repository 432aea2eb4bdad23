''' <summary>
''' Builds ready-made RTFormula instances through shared factory functions, each call returning a
''' new object. The first group uses the head F[s] and the Signal functions use W[s]. Each
''' expression is Mathematica input text in which every \!\(v\_n\) box marks a parameter. Each
''' parameter is added as an RTVariableNumericValue starting at 1, and in every expression the
''' number of distinct v_n placeholders equals the number of variables added. Setting Head marks the
''' new formula dirty, so its first Value read runs calculate.
''' </summary>
Public Class RTFormulaBase
    ''' <summary>
    ''' Single variable Kp; with it at 1 the expression reads just (1).
    ''' </summary>
    Public Shared Function TransferFunction_P() As RTFormula
        Dim rtf As RTFormula
        rtf = New RTFormula

        With rtf
            .Head = "F[s]"
            .Expression = "(\!\(v\_1\))"
        End With

        Dim k As New RTVariableNumericValue("Kp", 1)

        With rtf
            .addVariable(k)
        End With

        Return rtf
    End Function

    ''' <summary>
    ''' Ki over s, reading 1/s at the default; the expression text is identical to
    ''' TransferFunction_Signal_Jump, which differs only in its head and variable name.
    ''' </summary>
    Public Shared Function TransferFunction_I() As RTFormula
        Dim rtf As RTFormula
        rtf = New RTFormula

        With rtf
            .Head = "F[s]"
            .Expression = "(\!\(v\_1\) / s)"
        End With

        Dim Ki As New RTVariableNumericValue("Ki", 1)

        With rtf
            .addVariable(Ki)
        End With

        Return rtf
    End Function

    ''' <summary>
    ''' The space between the box and s is Mathematica's implicit multiplication, so with Kd at 1
    ''' this reads s.
    ''' </summary>
    Public Shared Function TransferFunction_D() As RTFormula
        Dim rtf As RTFormula
        rtf = New RTFormula

        With rtf
            .Head = "F[s]"
            .Expression = "(\!\(v\_1\) s)"
        End With

        Dim Kd As New RTVariableNumericValue("Kd", 1)

        With rtf
            .addVariable(Kd)
        End With

        Return rtf
    End Function

    ''' <summary>
    ''' Kp and Ki in a sum of a constant and a 1/s term; with both at 1 it reads 1 + 1/s.
    ''' </summary>
    Public Shared Function TransferFunction_PI() As RTFormula
        Dim rtf As RTFormula
        rtf = New RTFormula

        With rtf
            .Head = "F[s]"
            .Expression = "(\!\(v\_1\) + \!\(v\_2\)/s)"
        End With

        Dim Kp As New RTVariableNumericValue("Kp", 1)
        Dim Ki As New RTVariableNumericValue("Ki", 1)

        With rtf
            .addVariable(Kp)
            .addVariable(Ki)
        End With

        Return rtf
    End Function

    ''' <summary>
    ''' Kp and Kd as a constant plus an s term; at the defaults it reads 1 + s.
    ''' </summary>
    Public Shared Function TransferFunction_PD() As RTFormula
        Dim rtf As RTFormula
        rtf = New RTFormula

        With rtf
            .Head = "F[s]"
            .Expression = "(\!\(v\_1\) + \!\(v\_2\) s)"
        End With

        Dim Kp As New RTVariableNumericValue("Kp", 1)
        Dim Kd As New RTVariableNumericValue("Kd", 1)

        With rtf
            .addVariable(Kp)
            .addVariable(Kd)
        End With

        Return rtf
    End Function

    ''' <summary>
    ''' Three-term sum over Kp, Ki and Kd; with all at 1 it reads 1 + 1/s + s.
    ''' </summary>
    Public Shared Function TransferFunction_PID() As RTFormula
        Dim rtf As RTFormula
        rtf = New RTFormula

        With rtf
            .Head = "F[s]"
            .Expression = "(\!\(v\_1\) + \!\(v\_2\)/s + \!\(v\_3\) s)"
        End With

        Dim Kp As New RTVariableNumericValue("Kp", 1)
        Dim Ki As New RTVariableNumericValue("Ki", 1)
        Dim Kd As New RTVariableNumericValue("Kd", 1)

        With rtf
            .addVariable(Kp)
            .addVariable(Ki)
            .addVariable(Kd)
        End With

        Return rtf
    End Function

    ''' <summary>
    ''' Kp and T1 as a placeholder over a first-order denominator; at the defaults it reads 1/(1 +
    ''' s).
    ''' </summary>
    Public Shared Function TransferFunction_PT1() As RTFormula
        Dim rtf As RTFormula
        rtf = New RTFormula

        With rtf
            .Head = "F[s]"
            .Expression = "(\!\(v\_1\) /( 1+ \!\(v\_2\) s))"
        End With

        Dim Kp As New RTVariableNumericValue("Kp", 1)
        Dim T1 As New RTVariableNumericValue("T1", 1)

        With rtf
            .addVariable(Kp)
            .addVariable(T1)
        End With

        Return rtf
    End Function

    ''' <summary>
    ''' s s in the text means s squared; with Kp, T1 and T2 at 1 it reads 1/(1 + s + s^2).
    ''' </summary>
    Public Shared Function TransferFunction_PT2() As RTFormula
        Dim rtf As RTFormula
        rtf = New RTFormula

        With rtf
            .Head = "F[s]"
            .Expression = "(\!\(v\_1\) /(1 + \!\(v\_2\) s + \!\(v\_3\) s s))"
        End With

        Dim Kp As New RTVariableNumericValue("Kp", 1)
        Dim T1 As New RTVariableNumericValue("T1", 1)
        Dim T2 As New RTVariableNumericValue("T2", 1)

        With rtf
            .addVariable(Kp)
            .addVariable(T1)
            .addVariable(T2)
        End With

        Return rtf
    End Function

    ''' <summary>
    ''' \[ExponentialE] is Mathematica's named constant e, so with Kp and T1 at 1 this reads e^(-s).
    ''' </summary>
    Public Shared Function TransferFunction_PTt() As RTFormula
        Dim rtf As RTFormula
        rtf = New RTFormula

        With rtf
            .Head = "F[s]"
            .Expression = "(\!\(v\_1\) \[ExponentialE]^(-\!\(v\_2\) s))"
        End With

        Dim Kp As New RTVariableNumericValue("Kp", 1)
        Dim T1 As New RTVariableNumericValue("T1", 1)

        With rtf
            .addVariable(Kp)
            .addVariable(T1)
        End With

        Return rtf
    End Function

#Region "TEST"

    ''' <summary>
    ''' A single variable T1 sits in the denominator next to s; at 1 it reads 1/s, the same as
    ''' TransferFunction_I at its default.
    ''' </summary>
    Public Shared Function TransferFunction_I_2() As RTFormula
        Dim rtf As RTFormula
        rtf = New RTFormula

        With rtf
            .Head = "F[s]"
            .Expression = "(1/(s \!\(v\_1\)))"
        End With

        Dim T1 As New RTVariableNumericValue("T1", 1)

        With rtf
            .addVariable(T1)
        End With

        Return rtf
    End Function

    ''' <summary>
    ''' Written as v_1 (1 + 1/(s v_2)) with Kp and Tn. All ones give 1 + 1/s, while v_1 = 2 and v_2
    ''' = 4 give 2 + 0.5/s.
    ''' </summary>
    Public Shared Function TransferFunction_PI_2() As RTFormula
        Dim rtf As RTFormula
        rtf = New RTFormula

        With rtf
            .Head = "F[s]"
            .Expression = "(\!\(v\_1\)(1+1/(s \!\(v\_2\))))"
        End With

        Dim Kp As New RTVariableNumericValue("Kp", 1)
        Dim Tn As New RTVariableNumericValue("Tn", 1)

        With rtf
            .addVariable(Kp)
            .addVariable(Tn)
        End With

        Return rtf
    End Function

    ''' <summary>
    ''' Factored form v_1 (1 + s v_2) with Kp and Tv; v_1 = 2 and v_2 = 3 expand to 2 + 6 s, and all
    ''' ones give 1 + s.
    ''' </summary>
    Public Shared Function TransferFunction_PD_2() As RTFormula
        Dim rtf As RTFormula
        rtf = New RTFormula

        With rtf
            .Head = "F[s]"
            .Expression = "(\!\(v\_1\)(1+s \!\(v\_2\)))"
        End With

        Dim Kp As New RTVariableNumericValue("Kp", 1)
        Dim Tv As New RTVariableNumericValue("Tv", 1)

        With rtf
            .addVariable(Kp)
            .addVariable(Tv)
        End With

        Return rtf
    End Function

    ''' <summary>
    ''' The gain multiplies 1 plus a 1/s term plus an s term, using Kp, Tn and Tv; at all ones it
    ''' reads 1 + 1/s + s.
    ''' </summary>
    Public Shared Function TransferFunction_PID_2IDEAL_ADD() As RTFormula
        Dim rtf As RTFormula
        rtf = New RTFormula

        With rtf
            .Head = "F[s]"
            .Expression = "(\!\(v\_1\)(1+1/(s \!\(v\_2\))+s \!\(v\_3\)))"
        End With

        Dim Kp As New RTVariableNumericValue("Kp", 1)
        Dim Tn As New RTVariableNumericValue("Tn", 1)
        Dim Tv As New RTVariableNumericValue("Tv", 1)

        With rtf
            .addVariable(Kp)
            .addVariable(Tn)
            .addVariable(Tv)
        End With

        Return rtf
    End Function

    ''' <summary>
    ''' Product form in which v_2 appears in both a numerator factor and the denominator. At all
    ''' ones it gives (1 + s)^2/s = 2 + s + 1/s, unlike the additive variant's 1 + s + 1/s.
    ''' </summary>
    Public Shared Function TransferFunction_PID_2IDEAL_MUL() As RTFormula
        Dim rtf As RTFormula
        rtf = New RTFormula

        With rtf
            .Head = "F[s]"
            .Expression = "(\!\(v\_1\)(1+s \!\(v\_2\))(1+s \!\(v\_3\))/(s \!\(v\_2\)))"
        End With

        Dim Kp As New RTVariableNumericValue("Kp", 1)
        Dim Tn As New RTVariableNumericValue("Tn", 1)
        Dim Tv As New RTVariableNumericValue("Tv", 1)

        With rtf
            .addVariable(Kp)
            .addVariable(Tn)
            .addVariable(Tv)
        End With

        Return rtf
    End Function

    ''' <summary>
    ''' Like the additive form, but the s term is divided by (1 + s v_4), with T1 added as a fourth
    ''' variable; at all ones it reads 1 + 1/s + s/(1 + s).
    ''' </summary>
    Public Shared Function TransferFunction_PID_2REAL_ADD() As RTFormula
        Dim rtf As RTFormula
        rtf = New RTFormula

        With rtf
            .Head = "F[s]"
            .Expression = "(\!\(v\_1\)(1+(1/(s \!\(v\_2\)) + (s \!\(v\_3\)/(1+s \!\(v\_4\))))))"
        End With

        Dim Kp As New RTVariableNumericValue("Kp", 1)
        Dim Tn As New RTVariableNumericValue("Tn", 1)
        Dim Tv As New RTVariableNumericValue("Tv", 1)
        Dim T1 As New RTVariableNumericValue("T1", 1)

        With rtf
            .addVariable(Kp)
            .addVariable(Tn)
            .addVariable(Tv)
            .addVariable(T1)
        End With

        Return rtf
    End Function

    ''' <summary>
    ''' Product form with an extra (1 + s v_4) factor in the denominator; at all ones (1 + s)^2/(s
    ''' (1 + s)) reduces to (1 + s)/s.
    ''' </summary>
    Public Shared Function TransferFunction_PID_2REAL_MUL() As RTFormula
        Dim rtf As RTFormula
        rtf = New RTFormula

        With rtf
            .Head = "F[s]"
            .Expression = "(\!\(v\_1\)(1+s \!\(v\_2\))(1+s \!\(v\_3\))/(s \!\(v\_2\)(1+s \!\(v\_4\))))"
        End With

        Dim Kp As New RTVariableNumericValue("Kp", 1)
        Dim Tn As New RTVariableNumericValue("Tn", 1)
        Dim Tv As New RTVariableNumericValue("Tv", 1)
        Dim T1 As New RTVariableNumericValue("T1", 1)

        With rtf
            .addVariable(Kp)
            .addVariable(Tn)
            .addVariable(Tv)
            .addVariable(T1)
        End With

        Return rtf
    End Function


    ''' <summary>
    ''' A second-order denominator built from Kp, D and omega0 instead of two time constants; at all
    ''' ones it reads 1/(1 + 2 s + s^2), which equals 1/(1 + s)^2.
    ''' </summary>
    Public Shared Function TransferFunction_PT2_2() As RTFormula
        Dim rtf As RTFormula
        rtf = New RTFormula

        With rtf
            .Head = "F[s]"
            .Expression = "(\!\(v\_1\)/( 1+(2 \!\(v\_2\) s/ \!\(v\_3\))+(s^2/(\!\(v\_3\))^2)))"
        End With

        Dim Kp As New RTVariableNumericValue("Kp", 1)
        Dim D As New RTVariableNumericValue("D", 1)
        Dim omega0 As New RTVariableNumericValue("omega0", 1)

        With rtf
            .addVariable(Kp)
            .addVariable(D)
            .addVariable(omega0)
        End With

        Return rtf
    End Function

#End Region

    ''' <summary>
    ''' Kd and T1, with an s term over a first-order denominator; it reads s/(1 + s) at the
    ''' defaults.
    ''' </summary>
    Public Shared Function TransferFunction_DT1() As RTFormula
        Dim rtf As RTFormula
        rtf = New RTFormula

        With rtf
            .Head = "F[s]"
            .Expression = "(\!\(v\_1\) s/( 1+s \!\(v\_2\)))"
        End With

        Dim Kd As New RTVariableNumericValue("Kd", 1)
        Dim T1 As New RTVariableNumericValue("T1", 1)

        With rtf
            .addVariable(Kd)
            .addVariable(T1)
        End With

        Return rtf
    End Function

    ''' <summary>
    ''' Kp, Tv and T1 in a ratio of first-order terms; at all ones numerator and denominator cancel
    ''' to 1, so the s dependence appears only once v_2 and v_3 differ.
    ''' </summary>
    Public Shared Function TransferFunction_PDT1() As RTFormula
        Dim rtf As RTFormula
        rtf = New RTFormula

        With rtf
            .Head = "F[s]"
            .Expression = "(\!\(v\_1\) (1+s \!\(v\_2\))/( 1+s \!\(v\_3\)))"
        End With

        Dim Kp As New RTVariableNumericValue("Kp", 1)
        Dim Tv As New RTVariableNumericValue("Tv", 1)
        Dim T1 As New RTVariableNumericValue("T1", 1)

        With rtf
            .addVariable(Kp)
            .addVariable(Tv)
            .addVariable(T1)
        End With

        Return rtf
    End Function

    ''' <summary>
    ''' Produces exactly the same head, expression and variables as TransferFunction_PDT1.
    ''' </summary>
    Public Shared Function TransferFunction_PPT1() As RTFormula
        Dim rtf As RTFormula
        rtf = New RTFormula

        With rtf
            .Head = "F[s]"
            .Expression = "(\!\(v\_1\) (1+s \!\(v\_2\))/( 1+s \!\(v\_3\)))"
        End With

        Dim Kp As New RTVariableNumericValue("Kp", 1)
        Dim Tv As New RTVariableNumericValue("Tv", 1)
        Dim T1 As New RTVariableNumericValue("T1", 1)

        With rtf
            .addVariable(Kp)
            .addVariable(Tv)
            .addVariable(T1)
        End With

        Return rtf
    End Function

    ''' <summary>
    ''' v_2 appears in both (1 - s v_2) and (1 + s v_2), so two variables suffice; at the defaults
    ''' it reads (1 - s)/(1 + s).
    ''' </summary>
    Public Shared Function TransferFunction_PTa() As RTFormula
        Dim rtf As RTFormula
        rtf = New RTFormula

        With rtf
            .Head = "F[s]"
            .Expression = "(\!\(v\_1\) (1-s \!\(v\_2\))/( 1+s \!\(v\_2\)))"
        End With

        Dim Kp As New RTVariableNumericValue("Kp", 1)
        Dim T1 As New RTVariableNumericValue("T1", 1)

        With rtf
            .addVariable(Kp)
            .addVariable(T1)
        End With

        Return rtf
    End Function


    ''' <summary>
    ''' With no variables, calculate sets Value to an empty string without raising Calculating, so
    ''' the expression 0 never reaches a handler.
    ''' </summary>
    Public Shared Function TransferFunction_Signal_None() As RTFormula
        Dim rtf As RTFormula
        rtf = New RTFormula

        With rtf
            .Head = "W[s]"
            .Expression = "0"
        End With

        Return rtf
    End Function

    ''' <summary>
    ''' The constant k alone, reading 1 at the default; the text matches TransferFunction_P apart
    ''' from the head and variable name.
    ''' </summary>
    Public Shared Function TransferFunction_Signal_Impuls() As RTFormula
        Dim rtf As RTFormula
        rtf = New RTFormula

        With rtf
            .Head = "W[s]"
            .Expression = "(\!\(v\_1\))"
        End With

        Dim k As New RTVariableNumericValue("k", 1)

        With rtf
            .addVariable(k)
        End With

        Return rtf
    End Function

    ''' <summary>
    ''' k over s; k = 1 gives 1/s.
    ''' </summary>
    Public Shared Function TransferFunction_Signal_Jump() As RTFormula
        Dim rtf As RTFormula
        rtf = New RTFormula

        With rtf
            .Head = "W[s]"
            .Expression = "(\!\(v\_1\) / s)"
        End With

        Dim k As New RTVariableNumericValue("k", 1)

        With rtf
            .addVariable(k)
        End With

        Return rtf
    End Function

    ''' <summary>
    ''' k over s s, that is s squared; k = 2 gives 2/s^2.
    ''' </summary>
    Public Shared Function TransferFunction_Signal_Ramp() As RTFormula
        Dim rtf As RTFormula
        rtf = New RTFormula

        With rtf
            .Head = "W[s]"
            .Expression = "(\!\(v\_1\) / (s s))"
        End With

        Dim k As New RTVariableNumericValue("k", 1)

        With rtf
            .addVariable(k)
        End With

        Return rtf
    End Function

    ''' <summary>
    ''' k over (1 + s s); at the default it reads 1/(1 + s^2).
    ''' </summary>
    Public Shared Function TransferFunction_Signal_Sinus() As RTFormula
        Dim rtf As RTFormula
        rtf = New RTFormula

        With rtf
            .Head = "W[s]"
            .Expression = "(\!\(v\_1\) / (1+s s))"
        End With

        Dim k As New RTVariableNumericValue("k", 1)

        With rtf
            .addVariable(k)
        End With

        Return rtf
    End Function

    ''' <summary>
    ''' Same denominator as TransferFunction_Signal_Sinus with an extra s in the numerator, giving
    ''' s/(1 + s^2) at k = 1.
    ''' </summary>
    Public Shared Function TransferFunction_Signal_Cosinus() As RTFormula
        Dim rtf As RTFormula
        rtf = New RTFormula

        With rtf
            .Head = "W[s]"
            .Expression = "(\!\(v\_1\) s / (1+ s s))"
        End With

        Dim k As New RTVariableNumericValue("k", 1)

        With rtf
            .addVariable(k)
        End With

        Return rtf
    End Function


#Region "TEST"

    ''' <summary>
    ''' Unlike the earlier expressions, the whole text is one \!\( box with escaped spaces and no
    ''' outer parentheses; it holds k and a and applies UnitStep to the second placeholder.
    ''' </summary>
    Public Shared Function TransferFunction_Signal_Impuls2() As RTFormula
        Dim rtf As RTFormula
        rtf = New RTFormula

        With rtf
            .Head = "W[s]"
            .Expression = "\!\(\[ExponentialE]\^\(\(-s\)\ v\_2\)\ v\_1\ UnitStep[v\_2]\)"
        End With

        Dim k As New RTVariableNumericValue("k", 1)
        Dim a As New RTVariableNumericValue("a", 1)

        With rtf
            .addVariable(k)
            .addVariable(a)
        End With

        Return rtf
    End Function

    ''' <summary>
    ''' Same single-box style as TransferFunction_Signal_Impuls2, combining an \[ExponentialE] power
    ''' with a division by s, over k and a.
    ''' </summary>
    Public Shared Function TransferFunction_Signal_Jump2() As RTFormula
        Dim rtf As RTFormula
        rtf = New RTFormula

        With rtf
            .Head = "W[s]"
            .Expression = "\!\(\(\[ExponentialE]\^\(\(-s\)\ v\_2\)\ v\_1\)\/s\)"
        End With

        Dim k As New RTVariableNumericValue("k", 1)
        Dim a As New RTVariableNumericValue("a", 1)

        With rtf
            .addVariable(k)
            .addVariable(a)
        End With

        Return rtf
    End Function

    ''' <summary>
    ''' k and d in the text v_1/s^2 + v_2/s, so all ones give 1/s^2 + 1/s.
    ''' </summary>
    Public Shared Function TransferFunction_Signal_Ramp2() As RTFormula
        Dim rtf As RTFormula
        rtf = New RTFormula

        With rtf
            .Head = "W[s]"
            .Expression = "\!\(v\_1\/s\^2 + v\_2\/s\)"
        End With

        Dim k As New RTVariableNumericValue("k", 1)
        Dim d As New RTVariableNumericValue("d", 1)

        With rtf
            .addVariable(k)
            .addVariable(d)
        End With

        Return rtf
    End Function

    ''' <summary>
    ''' v_3 appears only in the denominator v_3 v_3 + s s and beside Cos, and v_2 only inside Cos
    ''' and Sin; all ones give (Cos[1] + s Sin[1])/(1 + s^2).
    ''' </summary>
    Public Shared Function TransferFunction_Signal_Sinus2() As RTFormula
        Dim rtf As RTFormula
        rtf = New RTFormula

        With rtf
            .Head = "W[s]"
            .Expression = "((\!\(v\_1\)( \!\(v\_3\) Cos[\!\(v\_2\)] + s Sin[\!\(v\_2\)]))/(\!\(v\_3\) \!\(v\_3\) + s s))"
        End With

        Dim k As New RTVariableNumericValue("k", 1)
        Dim a As New RTVariableNumericValue("a", 1)
        Dim b As New RTVariableNumericValue("b", 1)

        With rtf
            .addVariable(k)
            .addVariable(a)
            .addVariable(b)
        End With

        Return rtf
    End Function

    ''' <summary>
    ''' Same variables and denominator as TransferFunction_Signal_Sinus2, with the numerator s
    ''' Cos[v_2] - v_3 Sin[v_2]; all ones give (s Cos[1] - Sin[1])/(1 + s^2).
    ''' </summary>
    Public Shared Function TransferFunction_Signal_Cosinus2() As RTFormula
        Dim rtf As RTFormula
        rtf = New RTFormula

        With rtf
            .Head = "W[s]"
            .Expression = "((\!\(v\_1\)( s Cos[\!\(v\_2\)] - \!\(v\_3\) Sin[\!\(v\_2\)]))/(\!\(v\_3\) \!\(v\_3\) + s s))"
        End With

        Dim k As New RTVariableNumericValue("k", 1)
        Dim a As New RTVariableNumericValue("a", 1)
        Dim b As New RTVariableNumericValue("b", 1)

        With rtf
            .addVariable(k)
            .addVariable(a)
            .addVariable(b)
        End With

        Return rtf
    End Function

    ''' <summary>
    ''' The vbCrLf concatenation puts a carriage return and line feed into the expression text
    ''' itself, right after a backslash, so handlers receive a two-line string; the variables are k,
    ''' a and d.
    ''' </summary>
    Public Shared Function TransferFunction_Signal_Ramp3() As RTFormula
        Dim rtf As RTFormula
        rtf = New RTFormula

        With rtf
            .Head = "W[s]"
            .Expression = "(\!\(\(\[ExponentialE]\^\(\(-s\)\ v\_2\)\ \((v\_1\ \((1 + s\ v\_2)\) + s\ \" & vbCrLf & _
                "v\_3)\)\)\/s\^2\))"
        End With

        Dim k As New RTVariableNumericValue("k", 1)
        Dim a As New RTVariableNumericValue("a", 1)
        Dim d As New RTVariableNumericValue("d", 1)

        With rtf
            .addVariable(k)
            .addVariable(a)
            .addVariable(d)
        End With

        Return rtf
    End Function

    ''' <summary>
    ''' Joined over three lines with vbCrLf like TransferFunction_Signal_Ramp3; it adds a, b and c
    ''' but no k, and v_3 occurs several times.
    ''' </summary>
    Public Shared Function TransferFunction_Signal_Saw() As RTFormula
        Dim rtf As RTFormula
        rtf = New RTFormula

        With rtf
            .Head = "W[s]"
            .Expression = "(\!\(\(v\_1\ \((\(-\[ExponentialE]\^\(\(-s\)\ v\_3\)\)\ s + \" & vbCrLf & _
                "\(\[ExponentialE]\^\(\(-s\)\ v\_2\) - \[ExponentialE]\^\(\(-s\)\ v\_3\)\)\/\(\" & vbCrLf & _
                "\(-v\_2\) + v\_3\))\)\)\/s\^2\))"

        End With

        Dim a As New RTVariableNumericValue("a", 1)
        Dim b As New RTVariableNumericValue("b", 1)
        Dim c As New RTVariableNumericValue("c", 1)

        With rtf
            .addVariable(a)
            .addVariable(b)
            .addVariable(c)
        End With

        Return rtf
    End Function

    ''' <summary>
    ''' Two lines joined with vbCrLf, using variables a, b and c and squaring a difference of two
    ''' \[ExponentialE] powers.
    ''' </summary>
    Public Shared Function TransferFunction_Signal_Triangle() As RTFormula
        Dim rtf As RTFormula
        rtf = New RTFormula

        With rtf
            .Head = "W[s]"
            .Expression = "(\!\(\(2\ \((\[ExponentialE]\^\(-\(\(s\ v\_2\)\/2\)\) - \[ExponentialE]\^\(-\(\" & vbCrLf & _
                "\(s\ v\_3\)\/2\)\))\)\^2\ v\_1\)\/\(s\^2\ \((\(-v\_2\) + v\_3)\)\)\))"

        End With

        Dim a As New RTVariableNumericValue("a", 1)
        Dim b As New RTVariableNumericValue("b", 1)
        Dim c As New RTVariableNumericValue("c", 1)

        With rtf
            .addVariable(a)
            .addVariable(b)
            .addVariable(c)
        End With

        Return rtf
    End Function

    ''' <summary>
    ''' Two lines joined with vbCrLf, over a, b and c; the text multiplies a difference of two
    ''' \[ExponentialE] powers by a placeholder and divides by s.
    ''' </summary>
    Public Shared Function TransferFunction_Signal_Square() As RTFormula
        Dim rtf As RTFormula
        rtf = New RTFormula

        With rtf
            .Head = "W[s]"
            .Expression = "(\!\(\(\((\[ExponentialE]\^\(\(-s\)\ v\_2\) - \[ExponentialE]\^\(\(-s\)\ \" & vbCrLf & _
                "v\_3\))\)\ v\_1\)\/s\))"

        End With

        Dim a As New RTVariableNumericValue("a", 1)
        Dim b As New RTVariableNumericValue("b", 1)
        Dim c As New RTVariableNumericValue("c", 1)

        With rtf
            .addVariable(a)
            .addVariable(b)
            .addVariable(c)
        End With

        Return rtf
    End Function

#End Region
End Class
