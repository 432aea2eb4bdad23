''' <summary>
''' Builds Mathematica scripts that draw Bode plots and hands them to the inherited MathPictureBox1.
''' setMathCommand sets DiagramType from its display argument, starts the script with a Get[] that
''' loads the package, and appends the output of createMathCommand, which calls one of three
''' builders depending on DiagramType. Each builder assigns every entry of the inherited _functions
''' history and then the current function to p0, p1, … and ends with a Show over all of them, so
''' earlier curves are drawn together with the new one. The option builders call PlotRange, which
''' also clamps the X range and writes it back to the text boxes.
''' </summary>
Public Class BodeFunctionControl
    Inherits FunctionControl

    ''' <summary>
    ''' When True, setMathCommand echoes the finished script to the console before handing it over.
    ''' </summary>
    Private _debug As Boolean = False

    ''' <summary>
    ''' File name passed to Get[] at the head of every generated script.
    ''' </summary>
    Friend _packageName As String = "Regelungstechnik.m"
    ''' <summary>
    ''' Starts as the executable folder, but setMathCommand overwrites it from the APP_DIRECTORY
    ''' property on every call that gets past the link check.
    ''' </summary>
    Friend _packagePath As String = System.Windows.Forms.Application.StartupPath

    ''' <summary>
    ''' Initial value only: setMathCommand reassigns it when display is Nothing, "amp", "phase" or
    ''' "both"; any other display value keeps the previous type.
    ''' </summary>
    Friend _bodeType As BodeType = BodeType.BOTH

    Sub New()


        ' Bode plots hide the inherited X-scale panel, slider and zero button.
        Me.PanelScale.Visible = False
        Me.TrackBarX.Visible = False
        Me.ButtonXZero.Visible = False

    End Sub

#Region "Setter und Getter"

    Public Property PackageName() As String
        Get
            Return Me._packageName
        End Get
        Set(ByVal Value As String)
            Me._packageName = Value
        End Set

    End Property

    Public Property PackagePath() As String
        Get
            Return Me._packagePath
        End Get
        Set(ByVal Value As String)
            Me._packagePath = Value
        End Set
    End Property

    Public Property DiagramType() As BodeType
        Get
            Return Me._bodeType
        End Get
        Set(ByVal Value As BodeType)
            Me._bodeType = Value
        End Set
    End Property

#End Region

    Public Overrides Sub setMathCommand(ByVal funcStr As String, ByVal funcStyle As FunctionStyle, Optional ByVal display As String = Nothing)
        ' Stored before the link check, so the function and style are kept even when no link
        ' exists and nothing is built.
        _funcStr = funcStr
        _funcStyle = funcStyle

        If Me.MathPictureBox1.Link Is Nothing Then
            Exit Sub ' kein Mathematica Link, abbrechen
        End If

        ' Nothing selects the amplitude plot. String.Equals compares case-sensitively, so "Amp"
        ' matches no branch and leaves DiagramType unchanged.
        If display Is Nothing Then
            Me.DiagramType = BodeType.AMPLITUDE
        ElseIf display.Equals("amp") Then
            Me.DiagramType = BodeType.AMPLITUDE
        ElseIf display.Equals("phase") Then
            Me.DiagramType = BodeType.PHASE
        ElseIf display.Equals("both") Then
            Me.DiagramType = BodeType.BOTH
        End If

        ' Pfad des Mathematikapackets zuweisen
        Me.PackagePath = props.getPropertyString(DefaultConstants.APP_DIRECTORY).Replace("\", "/")   ' Windows Backslash in Slash umwandeln

        ' The path was given forward slashes because it is embedded in a Mathematica string
        ' literal, where a backslash starts an escape sequence.
        Dim mathCommand As String = ""

        ' All three branches build the same Get[...] prefix followed by CRLF; the kind of plot is
        ' decided only inside createMathCommand, which reads DiagramType again.
        If Me.DiagramType = BodeType.AMPLITUDE Then

            ' Amplitudengang
            mathCommand = "Get[""" + Me.PackageName + """" + _
                                    ",Path->{" + """" + Me.PackagePath + """" + "}]" + Chr(13) + Chr(10)

            mathCommand += createMathCommand(funcStr, funcStyle)

        ElseIf Me.DiagramType = BodeType.PHASE Then

            ' Phasengang
            mathCommand = "Get[""" + Me.PackageName + """" + _
                                ",Path->{" + """" + Me.PackagePath + """" + "}]" + Chr(13) + Chr(10)

            mathCommand += createMathCommand(funcStr, funcStyle)

        ElseIf Me.DiagramType = BodeType.BOTH Then

            ' Beide
            mathCommand = "Get[""" + Me.PackageName + """" + _
                                    ",Path->{" + """" + Me.PackagePath + """" + "}]" + Chr(13) + Chr(10)

            mathCommand += createMathCommand(funcStr, funcStyle)

        End If

        If Me._debug Then
            Console.Out.WriteLine(mathCommand)
        End If

        ' The finished script leaves this method only through this property; nothing is drawn here
        ' directly.
        Me.MathPictureBox1.MathCommand = mathCommand

    End Sub

    ''' <summary>
    ''' Returns the PlotRange option and, as a side effect, clamps X to 0.0001…1000000, storing
    ''' clamped values in the fields and the X text boxes. Commas become dots because ToString uses
    ''' the current culture's decimal separator: 2,5 under a German culture becomes 2.5. Example: X
    ''' from 0 to 100 with automatic Y gives PlotRange-&gt;{{0.0001,100}, Automatic}.
    ''' </summary>
    Public Overrides Function PlotRange() As String
        Dim retStr As String = "PlotRange->{"

        ' Plotrange X
        If Me._plotRangeFromX < 0.0001 Then
            retStr += "{" + "0.0001" + ","
            Me._plotRangeFromX = 0.0001
            Me.TextBoxMinX.Text = Me._plotRangeFromX.ToString()
        Else
            retStr += "{" + Me._plotRangeFromX.ToString().Replace(",", ".") + ","
        End If

        If Me._plotRangeToX > 1000000 Then
            retStr += "1000000" + "}"
            Me._plotRangeToX = 1000000
            Me.TextBoxMaxX.Text = Me._plotRangeToX.ToString()
        Else
            retStr += Me._plotRangeToX.ToString().Replace(",", ".") + "}"
        End If

        ' Plotrange Y
        If Me.PlotRangeYAutomatic Then
            retStr += ", Automatic"
        Else
            retStr += "," & "{" + Me._plotRangeFromY.ToString().Replace(",", ".") + "," + Me._plotRangeToY.ToString().Replace(",", ".") + "}"
        End If

        retStr += "}"

        Return retStr
    End Function

    ''' <summary>
    ''' Calls the amplitude, phase or combined builder depending on DiagramType.
    ''' </summary>
    Public Overridable Function createMathCommand(ByVal cmdStr As String, ByVal style As FunctionStyle) As String

        If Me.DiagramType = BodeType.AMPLITUDE Then
            Return createBodeAmplitudeMathCommand(cmdStr, style)
        ElseIf Me.DiagramType = BodeType.PHASE Then
            Return createBodePhaseMathCommand(cmdStr, style)
        ElseIf Me.DiagramType = BodeType.BOTH Then
            Return createBodeMathCommand(cmdStr, style)
        Else
            ' do nothing
        End If

    End Function

    ''' <summary>
    ''' Builds the arguments that follow the transfer function inside BodeAmplitude[...]: s, Omega,
    ''' a sample count and a braced option list. The count is MathPictureBox1.Width divided by 100,
    ''' 50, 10 or 1 for VERYLOW to HIGH and rounded by CInt, so a 600-pixel box gives 6, 12, 60 or
    ''' 600.
    ''' </summary>
    Public Overridable Function createOptionsStringForAmplitude(ByVal style As FunctionStyle) As String

        Dim retStr As String = ""

        retStr += ",s,Omega,"

        Select Case Resolution
            Case ResolutionEnum.VERYLOW
                retStr += CInt(Me.MathPictureBox1.Width / 100).ToString()
            Case ResolutionEnum.LOW
                retStr += CInt(Me.MathPictureBox1.Width / 50).ToString()
            Case ResolutionEnum.NORMAL
                retStr += CInt(Me.MathPictureBox1.Width / 10).ToString()
            Case ResolutionEnum.HIGH
                retStr += (Me.MathPictureBox1.Width).ToString()
            ' For any other Resolution value no count is appended, so ",s,Omega," is followed
            ' directly by the option list.
            Case Else

        End Select
        retStr += ", {PlotJoined->True, " + Me.PlotRange()

        ' Achsen
        retStr += ",Frame->True, Axes->False"

        ' Style
        retStr += ",PlotStyle->{"
        retStr += "" + style.getMathematicaStyleString() + "}"
        retStr += ""

        ' Achsenbeschriftung
        If Me.DiagramType = BodeType.AMPLITUDE Then
            ' Amplitude labels are added for AMPLITUDE and BOTH; in PHASE mode no FrameLabel
            ' option is emitted. The fourth label, for the right edge, is filled only for BOTH.
            retStr += ",FrameLabel-> TraditionalForm /@ {""" + "Kreisfrequenz (\[Omega]=2\[Pi]*f) (Hz)" + _
                                                    """,""" + "Amplitude A(\[Omega]) (dB)" + _
                                                    """,""" + "" + _
                                                    """,""" + "" + """}"
        ElseIf Me.DiagramType = BodeType.BOTH Then
            retStr += ",FrameLabel-> TraditionalForm /@ {""" + "Kreisfrequenz (\[Omega]=2\[Pi]*f) (Hz)" + _
                                                    """,""" + "Amplitude A(\[Omega]) (dB)" + _
                                                    """,""" + "" + _
                                                    """,""" + "Phase \[CurlyPhi](\[Omega]) (Grad)" + """}"
        End If

        ' Größe
        retStr += ",ImageSize->{" & Me.Width & "," & Me.Height & "}"

        ' The ImageSize above uses the whole control's Width and Height, not the picture box's;
        ' this brace closes the option list opened after the sample count.
        retStr += "}"

        Return retStr

    End Function

    ''' <summary>
    ''' Same layout and sample count as the amplitude options; only the FrameLabel choice differs.
    ''' createBodeMathCommand also uses this version for the combined plot.
    ''' </summary>
    Public Overridable Function createOptionsStringForPhase(ByVal style As FunctionStyle) As String

        Dim retStr As String = ""

        retStr += ",s,Omega,"

        Select Case Resolution
            Case ResolutionEnum.VERYLOW
                retStr += CInt(Me.MathPictureBox1.Width / 100).ToString()
            Case ResolutionEnum.LOW
                retStr += CInt(Me.MathPictureBox1.Width / 50).ToString()
            Case ResolutionEnum.NORMAL
                retStr += CInt(Me.MathPictureBox1.Width / 10).ToString()
            Case ResolutionEnum.HIGH
                retStr += (Me.MathPictureBox1.Width).ToString()
            Case Else

        End Select
        retStr += ", {PlotJoined->True, " + Me.PlotRange()

        ' Achsen
        retStr += ",Frame->True, Axes->False"

        ' Style
        retStr += ",PlotStyle->{"
        retStr += "" + style.getMathematicaStyleString() + "}"
        retStr += ""

        ' Achsenbeschriftung
        If Me.DiagramType = BodeType.PHASE Then
            ' PHASE gets a phase label on the left, BOTH gets amplitude on the left and phase on
            ' the right, and AMPLITUDE gets no FrameLabel here.
            retStr += ",FrameLabel-> TraditionalForm /@ {""" + "Kreisfrequenz (\[Omega]=2\[Pi]*f) (Hz)" + _
                                                    """,""" + "Phase \[CurlyPhi](\[Omega]) (Grad)" + _
                                                    """,""" + "" + _
                                                    """,""" + "" + """}"
        ElseIf Me.DiagramType = BodeType.BOTH Then
            retStr += ",FrameLabel-> TraditionalForm /@ {""" + "Kreisfrequenz (\[Omega]=2\[Pi]*f) (Hz)" + _
                                                    """,""" + "Amplitude A(\[Omega]) (dB)" + _
                                                    """,""" + "" + _
                                                    """,""" + "Phase \[CurlyPhi](\[Omega]) (Grad)" + """}"
        End If

        ' Größe
        retStr += ",ImageSize->{" & Me.Width & "," & Me.Height & "}"

        retStr += "}"

        Return retStr

    End Function

    ''' <summary>
    ''' Emits one line per history entry, p0 … p(n-1), each with that entry's own style, then pn for
    ''' cmdStr with the given style, each line ending in a semicolon and CRLF, then Show[...] over
    ''' all of them. With two history entries the script ends in Show[p0, p1, p2]; with an empty
    ''' history it is p0 = ...; followed by Show[p0].
    ''' </summary>
    Public Overridable Function createBodeAmplitudeMathCommand(ByVal cmdStr As String, ByVal style As FunctionStyle) As String
        Dim retStr As String = ""

        ' counter
        Dim anz As Integer = 0

        For Each fct As FunctionHistory In _functions
            retStr += "p" + anz.ToString() + " = BodeAmplitude" + "[" + fct.funcStr + createOptionsStringForAmplitude(fct.funcStyle) + "];" + Chr(13) + Chr(10)
            anz += 1
        Next

        retStr += "p" + anz.ToString() + " = BodeAmplitude" + "[" + cmdStr + createOptionsStringForAmplitude(style) + "];" + Chr(13) + Chr(10)

        retStr += "Show["
        ' Runs to anz inclusive because anz is not incremented after the line for the current
        ' function, so pN is included.
        For i As Integer = 0 To anz
            If i > 0 Then
                retStr += ", " + "p" + i.ToString()
            Else
                retStr += "p0"
            End If
        Next
        retStr += "]"

        Return retStr
    End Function

    ''' <summary>
    ''' Same numbering and Show scheme as the amplitude builder, but it calls BodePhase[...] with
    ''' the phase options.
    ''' </summary>
    Public Overridable Function createBodePhaseMathCommand(ByVal cmdStr As String, ByVal style As FunctionStyle) As String
        Dim retStr As String = ""

        ' counter
        Dim anz As Integer = 0

        For Each fct As FunctionHistory In _functions
            retStr += "p" + anz.ToString() + " = BodePhase" + "[" + fct.funcStr + createOptionsStringForPhase(fct.funcStyle) + "];" + Chr(13) + Chr(10)
            anz += 1
        Next

        retStr += "p" + anz.ToString() + " = BodePhase" + "[" + cmdStr + createOptionsStringForPhase(style) + "];" + Chr(13) + Chr(10)

        retStr += "Show["
        For i As Integer = 0 To anz
            If i > 0 Then
                retStr += ", " + "p" + i.ToString()
            Else
                retStr += "p0"
            End If
        Next
        retStr += "]"

        Return retStr
    End Function

    ''' <summary>
    ''' Combined plot: calls Bode[...] and takes its options from createOptionsStringForPhase, whose
    ''' BOTH branch supplies both the amplitude and the phase axis label.
    ''' </summary>
    Public Overridable Function createBodeMathCommand(ByVal cmdStr As String, ByVal style As FunctionStyle) As String
        Dim retStr As String = ""

        ' counter
        Dim anz As Integer = 0

        For Each fct As FunctionHistory In _functions
            retStr += "p" + anz.ToString() + " = Bode" + "[" + fct.funcStr + createOptionsStringForPhase(fct.funcStyle) + "];" + Chr(13) + Chr(10)
            anz += 1
        Next

        retStr += "p" + anz.ToString() + " = Bode" + "[" + cmdStr + createOptionsStringForPhase(style) + "];" + Chr(13) + Chr(10)

        retStr += "Show["
        For i As Integer = 0 To anz
            If i > 0 Then
                retStr += ", " + "p" + i.ToString()
            Else
                retStr += "p0"
            End If
        Next
        retStr += "]"

        Return retStr
    End Function

End Class
