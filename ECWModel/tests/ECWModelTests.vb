' All tests stay in one class: EATR_Calc opens EATR.mdl as file number 1, so the calls must not overlap.
Public Class ECWModelTests

    ' Summer case: outdoor 95 °F / 100 grains, return 75 °F / 60 grains, 2000 scfm each way,
    ' Poa 0 and Pra -2 in. w.c., purge angle computed.
    Private Function Summer() As ECWModel.ECWModel
        ' Every other input keeps its class default, so SupplyStd selects the flow mode and
        ' Vprocess and Vreturn are both 2000.
        Dim m As New ECWModel.ECWModel()
        m.HUMunits = "grains"
        m.HUMoa = 100
        m.HUMra = 60
        m.Purge = False
        Return m
    End Function

    ' Sea-level density of density1, in lb/ft³, for T in °F and W in grains.
    Private Function Density(T As Double, W As Double) As Double
        ' At 95 °F and 100 grains this gives 2116.2 / (53.34 × 554.67 × 1.02297) ≈ 0.06992 lb/ft³.
        Return 14.696 * 144 / (53.34 * (T + 459.67) * (1 + 1.607858 * W / 7000))
    End Function

    <Fact>
    Public Sub FlowModesKeepTheirInputFlowAndBalanceTheOthers()
        Dim m = Summer()
        m.CalcEnth()
        Assert.Equal(2000, m.Vsa)
        Assert.True(m.Vpurge > 0)
        ' In SupplyStd, Voa starts as Vsa + Vpurge, and CalcEnth then adds both face leakages. The
        ' Vptemp subtraction applies only when the purge was zeroed, and the assertion above rules
        ' that out.
        Assert.Equal(m.Vsa + m.Vpurge + m.Face1Leakage + m.Face2Leakage, m.Voa, 9)

        m = Summer()
        ' SupplyStd defaults to True and is tested before OutdoorAct and SupplyAct, so it must be
        ' cleared for those modes to run.
        m.SupplyStd = False
        m.OutdoorStd = True
        m.CalcEnth()
        Assert.Equal(2000, m.Voa)
        Assert.Equal(m.Voa - m.Vpurge - m.Face1Leakage - m.Face2Leakage, m.Vsa, 9)
        Assert.True(m.Vsa < m.Voa)

        m = Summer()
        m.SupplyStd = False
        m.OutdoorAct = True
        m.CalcEnth()
        Assert.Equal(2000, m.Voaa)
        ' Actual to standard: 2000 acfm × 0.06992 / 0.075 ≈ 1864.6 scfm. Voa gets no leakage
        ' adjustment in this mode.
        Assert.Equal(2000 * Density(95, 100) / 0.075, m.Voa, 9)

        m = Summer()
        m.SupplyStd = False
        m.SupplyAct = True
        m.CalcEnth()
        Assert.Equal(2000, m.Vsaa)
        ' After the 15 passes, Vsa comes from Vsaa at the final Tsa and Wsa density. The SupplyAct
        ' leakage step changes only Voa and Vea.
        Assert.Equal(2000 * Density(m.Tsa, m.Wsa) / 0.075, m.Vsa, 9)

        m = Summer()
        m.Vprocess = 0
        ' Return air is checked first, so with Vreturn at 2000 only the supply message can appear.
        Assert.Equal("A flowrate(scfm) of zero for the Supply Air stream is not allowed.", Assert.Throws(Of Exception)(Sub() m.CalcEnth()).Message)
        m = Summer()
        m.Vreturn = 0
        ' This throws before Vprocess is checked.
        Assert.Equal("A flowrate(scfm) of zero for the Return Air stream is not allowed.", Assert.Throws(Of Exception)(Sub() m.CalcEnth()).Message)
    End Sub

    <Fact>
    Public Sub EachHumidityUnitGivesTheSameAirStates()
        ' 95 °F / 78 °F wet bulb and 75 °F / 62 °F wet bulb at sea level, in each unit.
        Dim cases = {({"grains", 117.375, 62.106}), ({"WB", 78.0, 62.0}), ({"DP", 71.769, 54.034}), ({"%RH", 47.264, 48.058})}
        Dim first As ECWModel.ECWModel = Nothing
        For Each c In cases
            Dim m = Summer()
            m.HUMunits = c(0)
            m.HUMoa = c(1)
            m.HUMra = c(2)
            m.CalcEnth()
            ' The 0.05-grain tolerance covers the 0.01 °F steps of the dewpoint and wet-bulb
            ' searches.
            Assert.Equal(117.375, m.Woa, 0.05)
            Assert.Equal(62.106, m.Wra, 0.05)
            If first Is Nothing Then first = m
            ' Every unit is compared with the grains run, which is the first case.
            Assert.Equal(first.Tsa, m.Tsa, 0.01)
            If c(0) = "grains" Then
                Assert.Equal(m.Wsa, m.HUMsa)
                Assert.Equal(m.Wea, m.HUMea)
            ElseIf c(0) = "%RH" Then
                ' Only the range is checked, not a value.
                Assert.InRange(m.HUMsa, 0.0, 100.0)
                Assert.InRange(m.HUMea, 0.0, 100.0)
            End If
        Next

        ' Dry return air, 75 °F with a 20 °F dew point: the ice pressure at 20 °F over the water
        ' pressure at 75 °F is 11.739 %RH, and abshum1 at 20 °F gives 15.009 grains.
        Dim dry = Summer()
        dry.HUMunits = "%RH"
        dry.HUMoa = 47.264
        dry.HUMra = 11.739
        dry.CalcEnth()
        Assert.Equal(15.009, dry.Wra, 0.05)
    End Sub

    <Fact>
    Public Sub PurgeAngleIsComputedOrKeptAndRejectedAgainstThePressures()
        Dim m = Summer()
        m.CalcEnth()
        ' Summer leaves Purge False, yet the test expects a computed angle and purge flow. Both
        ' also require dpPurge to exceed dPsa after rounding, or CalcEnth zeroes them.
        Assert.True(m.PurgeAngle > 0)
        Assert.True(m.Vpurge > 0)

        m = Summer()
        m.Purge = True
        ' With Purge True, the given angle is expected back unchanged.
        m.PurgeAngle = 5
        m.CalcEnth()
        Assert.Equal(5, m.PurgeAngle)

        ' The same object is reused, with Poa now below Pra at -2.
        m.Poa = -3
        Assert.Equal("A purge cannot be selected when the outdoor airstream pressure is less than return airstream pressure.", Assert.Throws(Of Exception)(Sub() m.CalcEnth()).Message)
        ' Equal pressures: -2 against -2.
        m.Poa = -2
        Assert.Equal("A purge cannot be selected when the differential pressure between the outdoor and return airstreams is equal to zero.", Assert.Throws(Of Exception)(Sub() m.CalcEnth()).Message)
    End Sub

    <Fact>
    Public Sub EATRIsInterpolatedFromTheTableOrFlagged()
        ' Poa - Pra = 0.3 puts deltaP between the rows -1 (2.5) and 0 (2.0) of the 4 in column.
        Dim m = Summer()
        m.Poa = -1.7
        m.CalcEnth()
        Dim deltaP = m.dpPurge - m.dPsa
        Assert.InRange(deltaP, -1.0, 0.0)
        ' Linear between 2.5 and 2.0, rounded to one place. For example, deltaP -0.4 gives 2.5 −
        ' 0.3 = 2.2. EATR is a String, so CDbl is needed.
        Assert.Equal(Math.Round(2.5 - 0.5 * (deltaP + 1), 1), CDbl(m.EATR))

        m = Summer()
        m.WhlDepth = 2
        m.CalcEnth()
        Assert.True(m.dpPurge - m.dPsa > 1)
        ' A deltaP above 1 is expected to yield "NC" instead of a number.
        Assert.Equal("NC", m.EATR)

        m = Summer()
        ' isInOverride is also in the certification test, so this run is never certified.
        m.isInOverride = True
        m.CalcEnth()
        Assert.Equal("N/A", m.EATR)
    End Sub

    <Fact>
    Public Sub OACFCountsLeakageAndPurgeOverSupply()
        Dim m = Summer()
        m.CalcEnth()
        Assert.Equal(Math.Round((m.Poa - Math.Round(m.Pra - m.dPra, 3)) * m.WhlDiam), m.Face1Leakage)
        ' With Vsa 2000, leakages plus rounded purge of 300 cfm would give 1.15.
        Assert.Equal(Math.Round((m.Face1Leakage + m.Face2Leakage + Math.Round(m.Vpurge)) / m.Vsa + 1, 2), CDbl(m.OACF))
    End Sub

    <Fact>
    Public Sub SensibleOnlyWheelMovesNoMoisture()
        Dim m = Summer()
        m.SEWSelect = True
        m.CalcEnth()
        ' SEWSelect sets EunbalL to 0 before Cond runs, so Wsa equals Woa exactly.
        Assert.Equal(m.Woa, m.Wsa)
        Assert.Equal(0, m.EunbalL)
        Assert.Equal(0, m.HTLatent)
        Assert.Equal(m.HTSens, m.HTTotal)
    End Sub

    <Fact>
    Public Sub EffectivenessOverrideNeedsThePassword()
        Dim plain = Summer()
        plain.CalcEnth()
        Dim m = Summer()
        m.WhlSensOverride = True
        m.EsensOverride = 0.5
        m.OverridePW = "wrong"
        m.CalcEnth()
        ' PWTest rejects the password, so EunbalS matches a run with identical inputs exactly.
        Assert.Equal(plain.EunbalS, m.EunbalS)
    End Sub

    <Fact>
    Public Sub WheelSizeOverrideSetsTheFaceArea()
        Dim m = Summer()
        m.WhlSizeOverride = True
        m.CstmWhlArea = 12
        m.CalcEnth()
        ' The custom area of 12 is halved to 6 ft² for each stream.
        Assert.Equal((m.Vsa + m.Face2Leakage + m.Vpurge) / 6, m.VelocityOA, 9)
    End Sub

    <Fact>
    Public Sub RangeFlagsDecideTheCertification()
        Dim m = Summer()
        m.CalcEnth()
        Assert.StartsWith("Certified in accordance", m.Certified)
        m = Summer()
        m.Toa = 125
        ' 125 is above the 120 °F limit, which clears TempInRange.
        m.CalcEnth()
        Assert.False(m.TempInRange)
        Assert.Contains("outside of the scope", m.Certified)
    End Sub

    <Fact>
    Public Sub ReturnPressureDropFollowsTheFluteCoefficients()
        ' WheelPressDrop at 4 in: E 0.000306·4 + 0.000065, N 0.000152·4 + 0.00011, other 0.000055·4 + 0.000015.
        Dim drops As New List(Of Double)
        For Each f In {"E", "N", "X"}
            Dim m = Summer()
            ' "X" falls to the third flute set.
            m.Flute = f
            m.CalcEnth()
            drops.Add(m.dPra)
        Next
        ' FaceVel depends on Vra, WhlArea and the return state, and none of these change with
        ' Flute. At 4 in the coefficients give E 0.001289, N 0.000718 and other 0.000235.
        Assert.Equal(0.001289 / 0.000718, drops(0) / drops(1), 9)
        Assert.Equal(0.001289 / 0.000235, drops(0) / drops(2), 9)
    End Sub

End Class
