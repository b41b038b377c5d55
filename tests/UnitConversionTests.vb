Imports Lightning_mini_config

Public Class UnitConversionTests
    ''' <summary>
    ''' PreExponent is the power of ten of the stored unit: −6 stores micro-units and −3
    ''' milli-units.
    ''' </summary>
    Private Function Converter(ByVal i_unit As String, ByVal i_pre_exponent As Integer) As Class_UnitConversion
        Dim conversion As New Class_UnitConversion
        conversion.UnitString = i_unit
        conversion.PreExponent = i_pre_exponent
        Return conversion
    End Function

    <Fact>
    Public Sub BestFitPicksTheLargestPrefixNotAboveTheValue()
        Dim conversion = Converter("A", -6)
        ' 2500 µA is 2.5 mA. 999900000 µA stays below 1000 A and prints as 999.9A, while 1e9 µA
        ' reaches 1 kA.
        Assert.Equal("2.5mA", conversion.ValueStringWithUnit(2500))
        Assert.Equal("999.9A", conversion.ValueStringWithUnit(999900000))
        Assert.Equal("1kA", conversion.ValueStringWithUnit(1000000000))
        Assert.Equal("0A", conversion.ValueStringWithUnit(0))
    End Sub

    <Fact>
    Public Sub TextWithUnitGoesBackToStoredUnits()
        Dim conversion = Converter("A", -3)
        ' Stored in mA: "5" means 5 A, which is 5000 mA. The "k" argument supplies the prefix, so
        ' 5 kA is 5000000 mA. 150 is clamped to the upper bound of 100.
        Assert.Equal(2.5, conversion.NumericValue("2,5 mA"), 9)
        Assert.Equal(5000.0, conversion.NumericValue("5"), 9)
        Assert.Equal(5000000.0, conversion.NumericValue("5", "k"), 9)
        Assert.Equal(100.0, conversion.LimitedNumericValue("150", 0, 100), 9)
    End Sub

    <Fact>
    Public Sub UnknownPrefixGivesZero()
        Assert.Equal(0.0, Converter("A", -3).NumericValue("5 xA"))
    End Sub

    <Fact>
    Public Sub UserPrefixChangesThePrintedPrefix()
        Dim conversion = Converter("V", -3)
        ' "500m" is read with its typed prefix as 500 mV.
        conversion.AllowUserMultiplyUnit = True
        conversion.MultiplyUnit = MultiplyUnit.none
        Assert.Equal(500.0, conversion.NumericValue("500m"), 9)
        Assert.Equal("500mV", conversion.ValueStringWithUnit(500))
    End Sub

    <Fact>
    Public Sub ResolutionRoundsToTheNearestStep()
        Dim conversion = Converter("", 0)
        ' The results land on multiples of ten, rounded to the nearest: 2537 becomes 2540 and 2533
        ' becomes 2530.
        conversion.UnitResolution = -10
        Assert.Equal(2540.0, conversion.NumericValue("2537"), 9)
        Assert.Equal(2530.0, conversion.NumericValue("2533"), 9)
    End Sub
End Class
