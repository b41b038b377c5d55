''' <summary>
''' Converts between stored numbers and display text that carries an SI prefix and a unit symbol.
''' Values are held scaled by 10^PreExponent, which is micro units by default. ValueStringWithUnit
''' scales a stored value back to base units, picks or forces a prefix, and rounds it.
''' LimitedNumericValue works the other way: it splits typed text into digits and unit letters, maps
''' the prefix through UnitFromText, scales the result to stored units, clamps it and snaps it to
''' UnitResolution. When AllowUserMultiplyUnit is set, parsing also rewrites the display prefix, so
''' a parse changes later output from the same instance.
''' </summary>
Public Class Class_UnitConversion
    ''' <summary>
    ''' Prefix factors shared by the best-fit thresholds, UnitFromText and factorFromUnit.
    ''' </summary>
    Const UNIT_PICO As Double = 0.000000000001
    Const UNIT_NANO As Double = 0.000000001
    Const UNIT_MICRO As Double = 0.000001
    Const UNIT_MILLI As Double = 0.001
    Const UNIT_NONE As Double = 1
    Const UNIT_KILO As Double = 1000
    Const UNIT_MEGA As Double = 1000000
    Const UNIT_GIGA As Double = 1000000000
    Const UNIT_TERA As Double = 1000000000000

    Dim unit_string As String = "" 'default unit string is empty, for example 'A', 'V', 'Hz', ..
    Dim pre_exponent As Integer = -6 ' values stored as micro unit
    ''' <summary>
    ''' best_fit lets ValueStringWithUnit choose a prefix per value, and any other value forces that
    ''' prefix; LimitedNumericValue can overwrite it when AllowUserMultiplyUnit is on.
    ''' </summary>
    Dim mPrintMultiplyUnit As MultiplyUnit = MultiplyUnit.best_fit
    Dim default_round_digits As Integer = 2 'default number of digits after the decimal point
    Dim allow_user_MultiplyUnit As Boolean = False ' per default, the multiply unit is not parsed from the input text
    Dim M_UnitResolution As Single = 0.0F '0 is no action

    ''' <summary>
    ''' The number goes to oValueText and the prefix plus unit symbol to oUnitText, so callers can
    ''' show them in separate fields.
    ''' </summary>
    Public Function ValueStringWithUnit(ByVal iValue As Double, ByRef oValueText As String, ByRef oUnitText As String) As Boolean
        'gibt die Texte für Zahlenwert und Einheit für den Wert mit den eigenschaften des Objektes
        'value as string contains >Value< ,>unit string< and >multiply unit<

        ' muss auf jeden Fall false zurückliefern.

        Dim print_unit As MultiplyUnit

        Dim value_unitstring As String = ""
        Dim value_viewdouble, local_double As Double
        Dim pos_value_double As Double

        ' Converts from stored units to base units, for example 4700 * 10^-6 = 0.0047.
        value_viewdouble = iValue * Math.Pow(10, pre_exponent)

        ' The absolute value is used only to choose the prefix; value_viewdouble keeps its sign,
        ' so the text still shows the minus.
        If value_viewdouble < 0 Then
            pos_value_double = -value_viewdouble ' make it positive
        Else
            pos_value_double = value_viewdouble
        End If

        ' Each threshold is an exclusive upper bound: 0.0047 gives milli, 999.9 gives none,
        ' exactly 1000 gives kilo, and anything below one nano, except zero, falls to pico.
        If mPrintMultiplyUnit = MultiplyUnit.best_fit Then
            'wähle best passende einheit
            If pos_value_double = 0 Then
                print_unit = MultiplyUnit.none
            ElseIf pos_value_double < UNIT_NANO Then
                print_unit = MultiplyUnit.pico
            ElseIf pos_value_double < UNIT_MICRO Then
                print_unit = MultiplyUnit.nano
            ElseIf pos_value_double < UNIT_MILLI Then
                print_unit = MultiplyUnit.micro
            ElseIf pos_value_double < UNIT_NONE Then
                print_unit = MultiplyUnit.milli
            ElseIf pos_value_double < UNIT_KILO Then
                print_unit = MultiplyUnit.none
            ElseIf pos_value_double < UNIT_MEGA Then
                print_unit = MultiplyUnit.kilo
            ElseIf pos_value_double < UNIT_GIGA Then
                print_unit = MultiplyUnit.mega
            ElseIf pos_value_double < UNIT_TERA Then
                print_unit = MultiplyUnit.giga
            Else
                print_unit = MultiplyUnit.tera
            End If
        Else
            print_unit = mPrintMultiplyUnit
        End If
        value_unitstring = TextFromMultiplyUnit(print_unit)
        ' 0.0047 / 0.001 = 4.7, which gives "4.7" and "mA" when the unit symbol is "A".
        local_double = value_viewdouble / factorFromUnit(print_unit)
        ' ToString uses the current culture and may write a comma, which LimitedNumericValue
        ' accepts back as a decimal point.
        oValueText = Math.Round(local_double, default_round_digits).ToString
        oUnitText = value_unitstring & unit_string
        Return False
    End Function

    ''' <summary>
    ''' Joins number and unit with no space, for example "4.7mA".
    ''' </summary>
    Public Function ValueStringWithUnit(ByVal iValue As Double) As String
        Dim valueString, unitString As String
        valueString = ""
        unitString = ""
        Call ValueStringWithUnit(iValue, valueString, unitString)
        Return valueString & unitString
    End Function

    ''' <summary>
    ''' The full Double range leaves the clamping step with nothing to do.
    ''' </summary>
    Public Function NumericValue(ByVal i_text As String, Optional ByVal i_unit As String = "") As Double

        Return LimitedNumericValue(i_text, System.Double.MinValue, System.Double.MaxValue, i_unit)
    End Function

    ''' <summary>
    ''' Worked example with UnitString "A" and PreExponent -6: "4,7 mA" gives digits "4.7" and
    ''' letters "mA", the prefix "m" gives 0.0047, and scaling gives 4700.
    ''' </summary>
    Public Function LimitedNumericValue(ByVal i_text As String, ByVal i_limit_low As Double, ByVal i_limit_high As Double, Optional ByVal ioUnit As String = "") As Double

        Dim isNegative As Boolean = False
        Dim iscomma As Boolean = False
        Dim error_wrong_digit As Boolean = False
        Dim i As Integer
        Dim ch As Char
        Dim unit_string As String = ""
        Dim num_string As String = ""
        Dim numeric_value As Double = 0

        ' Returns 0 with no clamping, even when 0 lies outside the limits.
        If i_text Is Nothing Then Exit Function

        ' Each character is sorted by kind rather than position, so digits and unit letters may be
        ' interleaved; spaces are dropped.
        For i = 0 To i_text.Length - 1

            ch = i_text.Substring(i, 1)
            If (Asc(ch) >= Asc("0") And Asc(ch) <= Asc("9")) Or ch = "-" Or ch = "." Or ch = "," Then
                Select Case ch
                    Case "-"
                        If Not isNegative Then isNegative = True Else error_wrong_digit = True
                    Case ","
                        ' Only the first comma becomes "." because Val reads only a period; a
                        ' second comma is appended unchanged, and Val stops reading there.
                        If Not iscomma Then
                            iscomma = True
                            ch = "."
                        Else
                            error_wrong_digit = True
                        End If
                End Select
                num_string &= ch
            Else
                If ch <> " " Then
                    unit_string &= ch ' Else bedeutet als einheit an den eingabewert anhängen
                End If
            End If
        Next i

        If num_string = "" Then
            numeric_value = 0
        Else
            ' Val reads the leading number and ignores whatever follows, so "4.7.1" yields 4.7.
            numeric_value = Val(num_string)
        End If

        ' ioUnit is used only when the text has no unit letters at all, for example "4,7" with
        ' ioUnit "m" is read as milli.
        If unit_string = "" Then
            unit_string = ioUnit
        Else
            If allow_user_MultiplyUnit Then
                ' This changes the display prefix shared with ValueStringWithUnit; a prefix it
                ' doesn't recognise sets pico.
                mPrintMultiplyUnit = MultiplyUnitFromText(unit_string)
            End If

        End If

        ' The local unit_string is passed by reference, and inside UnitFromText that name refers
        ' to the class field, so the unit symbol is stripped from the local. An unknown prefix
        ' returns 0, which zeroes the value before clamping.
        numeric_value *= UnitFromText(unit_string)
        ' Converts base units to stored units: 0.0047 * 10^6 = 4700.
        numeric_value *= Math.Pow(10, -pre_exponent)

        ' now limit the value to limit high or lower if below its limit
        If numeric_value > i_limit_high Then
            numeric_value = i_limit_high
        End If

        If numeric_value < i_limit_low Then
            numeric_value = i_limit_low
        End If

        ' now round the value with the given resolution
        If Not (M_UnitResolution = 0) Then
            ' Resolution is in stored units and is applied after clamping. For example, with a
            ' resolution of 10, 2537 has remainder 7 > 5 and becomes 2540, while 2533 becomes
            ' 2530, and -2537 becomes -2540. A step up past the high limit goes back down.
            Dim div As Double = numeric_value Mod M_UnitResolution
            If div > M_UnitResolution / 2 Then
                'round up
                numeric_value += M_UnitResolution - div
                If numeric_value > i_limit_high Then numeric_value -= M_UnitResolution
            ElseIf div < -M_UnitResolution / 2 Then
                'negative value: round away from zero
                numeric_value -= M_UnitResolution + div
            Else
                'round down
                numeric_value -= div
            End If
        End If

        Return numeric_value

    End Function

    ''' <summary>
    ''' The unit symbol in the field is removed case-insensitively at its first occurrence, and the
    ''' caller's string changes through ByRef. What remains must be exactly one prefix letter
    ''' matched case-sensitively, so "m" is milli and "M" is mega.
    ''' </summary>
    Public Function UnitFromText(ByRef iText As String) As Double
        ' returns the factor due to the string iText
        Dim unit_string_index As Integer

        If Not (unit_string = "") Then
            unit_string_index = iText.ToUpper.IndexOf(unit_string.ToUpper)
            If unit_string_index >= 0 Then 'gefunden !
                iText = iText.Remove(unit_string_index, unit_string.Length)
            End If
        End If

        ' With unit "Hz", "kHz" becomes "k" and gives 1000; a leftover such as "x" gives 0.
        Select Case iText
            Case "p"
                Return UNIT_PICO
            Case "n"
                Return UNIT_NANO
            Case "u"
                Return UNIT_MICRO
            Case "m"
                Return UNIT_MILLI
            Case ""
                Return UNIT_NONE
            Case "k"
                Return UNIT_KILO
            Case "K"
                Return UNIT_KILO
            Case "M"
                Return UNIT_MEGA
            Case "G"
                Return UNIT_GIGA
            Case "T"
                Return UNIT_TERA
            Case Else
                Return 0
        End Select

    End Function

    ''' <summary>
    ''' Same mapping as UnitFromText but to the enum, and an unknown prefix gives pico rather than
    ''' 0.
    ''' </summary>
    Public Function MultiplyUnitFromText(ByRef iText As String) As MultiplyUnit
        Dim unit_string_index As Integer

        ' With an empty unit symbol, IndexOf("") returns 0 and Remove(0, 0) leaves the text
        ' unchanged.
        unit_string_index = iText.ToUpper.IndexOf(unit_string.ToUpper)
        If unit_string_index >= 0 Then 'gefunden !
            iText = iText.Remove(unit_string_index, unit_string.Length)
        End If


        Select Case iText
            Case "p"
                Return MultiplyUnit.pico
            Case "n"
                Return MultiplyUnit.nano
            Case "u"
                Return MultiplyUnit.micro
            Case "m"
                Return MultiplyUnit.milli
            Case ""
                Return MultiplyUnit.none
            Case "k"
                Return MultiplyUnit.kilo
            Case "K"
                Return MultiplyUnit.kilo
            Case "M"
                Return MultiplyUnit.mega
            Case "G"
                Return MultiplyUnit.giga
            Case "T"
                Return MultiplyUnit.tera
            Case Else
                Return MultiplyUnit.pico

        End Select

    End Function

    ''' <summary>
    ''' Reverse of MultiplyUnitFromText; a value not listed gives "" and prints no prefix.
    ''' </summary>
    Public Function TextFromMultiplyUnit(ByRef iMultiplyUnit As MultiplyUnit) As String

        Dim print_unit_string As String = ""

        Select Case iMultiplyUnit
            Case MultiplyUnit.pico
                print_unit_string = "p"
            Case MultiplyUnit.nano
                print_unit_string = "n"
            Case MultiplyUnit.micro
                print_unit_string = "u"
            Case MultiplyUnit.milli
                print_unit_string = "m"
            Case MultiplyUnit.none
                print_unit_string = ""
            Case MultiplyUnit.kilo
                print_unit_string = "k"
            Case MultiplyUnit.mega
                print_unit_string = "M"
            Case MultiplyUnit.giga
                print_unit_string = "G"
            Case MultiplyUnit.tera
                print_unit_string = "T"

        End Select
        Return print_unit_string

    End Function

    ''' <summary>
    ''' Takes Integer, so enum values convert implicitly; an unlisted value returns 0.
    ''' </summary>
    Public Function factorFromUnit(ByVal i_unit As Integer) As Double
        Select Case i_unit

            Case MultiplyUnit.pico
                Return UNIT_PICO
            Case MultiplyUnit.nano
                Return UNIT_NANO
            Case MultiplyUnit.micro
                Return UNIT_MICRO
            Case MultiplyUnit.milli
                Return UNIT_MILLI
            Case MultiplyUnit.none
                Return UNIT_NONE
            Case MultiplyUnit.kilo
                Return UNIT_KILO
            Case MultiplyUnit.mega
                Return UNIT_MEGA
            Case MultiplyUnit.giga
                Return UNIT_GIGA
            Case MultiplyUnit.tera
                Return UNIT_TERA
            Case Else
                Return 0
        End Select

    End Function


    ''' <summary>
    ''' Maps -12 to pico and rises one unit for every 3 of exponent, up to 12 mapping to tera. Any
    ''' other exponent returns 0, the default Integer, which is pico too.
    ''' </summary>
    Public Function UnitFromExponent(ByVal i_exponent As Integer) As Integer
        ' gibt die MultiplyUnit für den Exponentenwert  zurück

        Select Case i_exponent
            Case -12
                Return MultiplyUnit.pico
            Case -9
                Return MultiplyUnit.nano
            Case -6
                Return MultiplyUnit.micro
            Case -3
                Return MultiplyUnit.milli
            Case 0
                Return MultiplyUnit.none
            Case 3
                Return MultiplyUnit.kilo
            Case 6
                Return MultiplyUnit.mega
            Case 9
                Return MultiplyUnit.giga
            Case 12
                Return MultiplyUnit.tera
        End Select

    End Function

    ''' <summary>
    ''' The symbol is appended on display and stripped on parse, so changing it affects both
    ''' directions.
    ''' </summary>
    Public Property UnitString() As String
        Get
            Return unit_string
        End Get
        Set(ByVal Value As String)
            unit_string = Value
        End Set
    End Property

    ''' <summary>
    ''' Sets the scale of stored values: with -3, 4.7 mA is stored as 4.7 instead of 4700.
    ''' </summary>
    Public Property PreExponent() As Integer
        Get
            Return pre_exponent
        End Get
        Set(ByVal Value As Integer)
            pre_exponent = Value
        End Set
    End Property

    ''' <summary>
    ''' When true, a prefix typed by the user becomes the prefix used for later display.
    ''' </summary>
    Public Property AllowUserMultiplyUnit() As Boolean
        Get
            Return allow_user_MultiplyUnit
        End Get
        Set(ByVal Value As Boolean)
            allow_user_MultiplyUnit = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting best_fit brings back automatic prefix choice.
    ''' </summary>
    Public Property MultiplyUnit() As MultiplyUnit
        Get
            Return mPrintMultiplyUnit
        End Get
        Set(ByVal Value As MultiplyUnit)
            mPrintMultiplyUnit = Value
        End Set
    End Property

    ''' <summary>
    ''' Values outside 1 to 10 are ignored and the previous setting stays, so 0 can't be set.
    ''' </summary>
    Public Property DefaultRoundDigits() As Integer
        Get
            Return default_round_digits
        End Get
        Set(ByVal Value As Integer)
            ' zahlenwert wird ab jetzt mit x stellen hinter dem komma standardisiert
            If Value > 0 And Value <= 10 Then
                default_round_digits = Value
            End If
        End Set
    End Property

    Public Property UnitResolution As Single
        Get
            If M_UnitResolution < 0 Then M_UnitResolution = -M_UnitResolution
            Return M_UnitResolution
        End Get

        Set(ByVal Value As Single)
            ' Stored as an absolute value, so -10 and 10 round alike; it is in stored units, and 0
            ' turns rounding off.
            M_UnitResolution = Value
            If M_UnitResolution < 0 Then M_UnitResolution = -M_UnitResolution
        End Set
    End Property
End Class
