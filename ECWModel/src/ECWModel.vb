' Models an energy-recovery wheel that runs between an outside-air/supply stream and a
' return/exhaust stream. Callers set the public input fields, call CalcEnth, then read the
' calculated fields. CalcEnth turns the entered humidity into grains, settles standard and actual
' flows for the chosen flow basis, and calls ECWCalc. ECWCalc turns wheel geometry and flute type
' into sensible and latent effectiveness, leaving-air states, heat rates and pressure drops,
' working entirely through the shared fields. CalcEnth must therefore set the flows before each
' ECWCalc pass, and the drops that pass writes feed the purge, EATR, leakage and range-flag steps
' that follow.
Imports System.Math

Public Class ECWModel

    ''' <summary>
    ''' Per-flute wheel density and open area. CalcEnth picks one pair by Flute, and the density
    ''' sets wheel mass in ECWCalc.
    ''' </summary>
    Const WheelDensity45 As Double = 16.5
    Const OpenArea45 As Double = 0.71
    Const WheelDensity62 As Double = 15.0
    Const OpenArea62 As Double = 0.76
    Const WheelDensity94 As Double = 10.7
    Const OpenArea94 As Double = 0.83


    Public Tra As Double = 75
    Public HUMunits As String = "" 'WB,%RH..DP
    Public HUMra As Double = 75 'humidity of Return Air
    Public Wra As Double = 0.1
    Public Vreturn As Double = 2000 'Vreturn can be in acfm or scfm
    Public Pra As Double = -2
    Public Poa As Double = 0

    Public Toa As Double = 95 'Temperature of Outside Air
    Public HUMoa As Double = 75 'humidity of Outside Air
    Public Woa As Double = 0.1
    Public Vprocess As Double = 2000 'Vprocess can be in scfm or acfm
    Public WhlSpeed As Double = 35
    Public alt As Double = 0
    Public Purge As Boolean = True
    Public PurgeAngle As Double = 0
    Public dpPurge As Double = 0

    Public WhlDiam As Double = 42
    Public HbDiam As Double = 3.5
    Public WhlDepth As Double = 4 '4,6,12
    ''' <summary>
    ''' Every velocity in this class divides a flow by WhlArea / 2, one half of the face per stream.
    ''' </summary>
    Public WhlArea As Double = 9.396
    Public CstmWhlArea As Double = 1.0
    ''' <summary>
    ''' "E" and "N" select their own constants; any other text falls through to the third set
    ''' wherever Flute is tested.
    ''' </summary>
    Public Flute As String = "E"

    ''' <summary>
    ''' Flow basis flags are checked in this order and the first one set wins. The Outdoor flags
    ''' take Vprocess as outside air and the Supply flags take it as supply air; Std reads the
    ''' entered flows as standard, Act reads them as actual.
    ''' </summary>
    Public OutdoorStd As Boolean = False
    Public SupplyStd As Boolean = True
    Public OutdoorAct As Boolean = False
    Public SupplyAct As Boolean = False

    Public SEWSelect As Boolean = False

    ''' <summary>
    ''' The sensible and latent overrides apply in ECWCalc only when their flag is set and PWTest
    ''' accepts OverridePW. isInOverride instead makes EATR "N/A" and withholds the certified
    ''' message.
    ''' </summary>
    Public OverridePW As String = ""
    Public isInOverride = False

    Public WhlSizeOverride As Boolean = False

    Public WhlSensOverride As Boolean = False
    Public WhlLatOverride As Boolean = False

    Public EsensOverride As Double = 0.6
    Public ElatOverride As Double = 0.6

    'Calculated values
    Public Tsa As Double = 0
    Public HUMsa As Double = 0
    Public Wsa As Double = 0
    Public Tea As Double = 0
    Public HUMea As Double = 0
    Public Wea As Double = 0
    ''' <summary>
    ''' Starting drops, overwritten by each ECWCalc pass; CalcEnth compares dPsa with dpPurge once
    ''' the passes are done.
    ''' </summary>
    Public dPsa As Double = 1.4
    Public dPra As Double = 1.4
    Public Vpurge As Double = 0
    Public PurgeFract As Double = 0
    Public Vsa As Double = 2000 'Vsa can operate in scfm or acfm
    Public Vsaa As Double = 2000
    Public Voa As Double = 2000
    Public Voaa As Double = 2000
    Public Vra As Double = 2000
    Public Vraa As Double = 2000
    Public Vea As Double = 2000
    Public Veaa As Double = 2000
    ''' <summary>
    ''' Written by ECWCalc; EunbalT is taken from the first supply estimate, before purge mixing is
    ''' applied.
    ''' </summary>
    Public EunbalS As Double = 0.0
    Public EunbalL As Double = 0.0
    Public EunbalT As Double = 0
    Public HTSens As Double = 0
    Public HTLatent As Double = 0
    Public HTTotal As Double = 0
    ''' <summary>
    ''' Text results filled by OACF_Calc and EATR_Calc; EATR can hold a number or the text "NC" or
    ''' "N/A".
    ''' </summary>
    Public OACF As String = 0
    Public EATR As String = 0

    'Faces
    Public Face1Leakage As Double
    Public Face2Leakage As Double

    Public VelocityOA As Double
    Public VelocityEA As Double

    'Warnings and Certification
    Public TempInRange As Boolean
    ''' <summary>
    ''' Set at the end of CalcEnth; the certified message needs all four True and isInOverride
    ''' False.
    ''' </summary>
    Public OAGrainsInRange As Boolean
    Public dpInRange As Boolean
    Public SFRInRange As Boolean
    Public Certified As String

    Public Version = "2019.11.15"

    ''' <summary>
    ''' Runs the whole rating in order: altitude pressure, humidity to grains, purge, flow basis,
    ''' one or more ECWCalc passes, purge clean-up, EATR and OACF, leakage adjustment, velocities
    ''' and range flags. Throws when either entered flow is zero.
    ''' </summary>
    Public Sub CalcEnth()

        Dim a As Double
        Dim PoaAlt As Double
        Dim PraAlt As Double
        Dim WheelDensity As Double
        Dim RhoBarOA As Double
        Dim RhoBarRA As Double
        Dim RhoBarSA As Double
        Dim RhoBarEA As Double
        Dim Vbar As Double
        Dim PurgeFraction As Double = 0
        Dim WetBulbOA As Double
        Dim DewPointOA As Double
        Dim RelHumOA As Double
        Dim EnthalpyOA As Double
        Dim WetBulbRA As Double
        Dim DewPointRA As Double
        Dim RelHumRA As Double
        Dim EnthalpyRA As Double



        Dim OpenArea As Double

        If Flute = "E" Then
            WheelDensity = WheelDensity45
            OpenArea = OpenArea45
        ElseIf Flute = "N" Then
            WheelDensity = WheelDensity62
            OpenArea = OpenArea62
        Else
            WheelDensity = WheelDensity94
            OpenArea = OpenArea94
        End If

        ' Barometric pressure in psi at alt (14.696 at alt = 0), then turned into in. w.c. so the
        ' gauge pressures Poa and Pra can be added to it.
        a = 14.696 * ((1 - 0.0000068754 * alt) ^ 5.2559)

        'Converts to in. w.c.
        a = a * 27.68

        'The O/A and R/A pressures adjusted for altitude
        PoaAlt = Poa + a
        PraAlt = Pra + a

        ' Only non-temperature units are clamped: a negative reading becomes 0.1. Wet-bulb and
        ' dew-point inputs are temperatures, so they are left as entered.
        If HUMoa < 0 And HUMunits <> "WB" And HUMunits <> "DP" Then
            HUMoa = 0.1
        End If

        If HUMra < 0 And HUMunits <> "WB" And HUMunits <> "DP" Then
            HUMra = 0.1
        End If

        'Finds the grains of moisture for each state and needed property of air
        If HUMunits = "grains" Then
            ' Grains are taken as entered. For WB, DP and %RH, CalcProperties is called with the
            ' mode number matching the unit. Any other HUMunits text leaves Woa and Wra at their
            ' previous values.
            Woa = HUMoa
            Wra = HUMra
        ElseIf HUMunits = "WB" Then

            Call CalcProperties(Toa, HUMoa, alt, 1, WetBulbOA, DewPointOA, Woa, RelHumOA, EnthalpyOA)
            Call CalcProperties(Tra, HUMra, alt, 1, WetBulbRA, DewPointRA, Wra, RelHumRA, EnthalpyRA)

        ElseIf HUMunits = "DP" Then

            Call CalcProperties(Toa, HUMoa, alt, 2, WetBulbOA, DewPointOA, Woa, RelHumOA, EnthalpyOA)
            Call CalcProperties(Tra, HUMra, alt, 2, WetBulbRA, DewPointRA, Wra, RelHumRA, EnthalpyRA)

        ElseIf HUMunits = "%RH" Then

            Call CalcProperties(Toa, HUMoa, alt, 4, WetBulbOA, DewPointOA, Woa, RelHumOA, EnthalpyOA)
            Call CalcProperties(Tra, HUMra, alt, 4, WetBulbRA, DewPointRA, Wra, RelHumRA, EnthalpyRA)

        End If

        'Velocity calculations:
        Vbar = Vprocess / (WhlArea / 2)
        ' Vbar, the process face velocity over half the wheel, goes to PurgeCalc next; with the
        ' defaults it is 2000 / 4.698 ≈ 425.7.
        PurgeFraction = (Vbar * 0.075 / density1(Toa, (Woa + Wra) / 2 / 7000, alt))

        'Call subroutine to calculate the purge angle if one is used.
        Call PurgeCalc(WhlDepth, WhlSpeed, WhlArea, Flute, OpenArea, Vbar, Toa, Woa, Poa, Tra, Wra, Pra, alt, Purge, Vpurge, PurgeAngle, PurgeFract, dpPurge)


        RhoBarOA = density1(Toa, Woa / 7000, alt)
        RhoBarRA = density1(Tra, Wra / 7000, alt)

        ' Each branch fixes the stream the user entered, rejects a zero entry, and converts
        ' between standard and actual using the entering density. It then sets the partner
        ' streams, with purge air drawn from outside air. Example for OutdoorStd: Vprocess 2000
        ' and Vpurge 100 give Vsa 1900, and Vreturn 2000 gives Vea 2100.
        If OutdoorStd = True Then

            'Return Air
            Vra = Vreturn

            If Vra = 0 Then
                Throw New Exception("A flowrate(scfm) of zero for the Return Air stream is not allowed.")
            End If

            Vraa = Vra * (0.075 / RhoBarRA)

            'Outside Air
            Voa = Vprocess

            If Voa = 0 Then
                Throw New Exception("A flowrate(scfm) of zero for the Outside Air stream is not allowed.")
            End If

            Voaa = Voa * (0.075 / RhoBarOA)

            'Supply Air
            Vsa = Voa - Vpurge

            'Exhaust Air
            Vea = Vra + Vpurge

            'Standard
        ElseIf SupplyStd = True Then
            'Return Air
            Vra = Vreturn

            If Vra = 0 Then
                Throw New Exception("A flowrate(scfm) of zero for the Return Air stream is not allowed.")
            End If

            Vraa = Vra * (0.075 / RhoBarRA)

            'Supply Air
            Vsa = Vprocess

            If Vsa = 0 Then
                Throw New Exception("A flowrate(scfm) of zero for the Supply Air stream is not allowed.")
            End If

            'Outside Air
            Voa = Vsa + Vpurge
            Voaa = Voa * (0.075 / RhoBarOA)

            'Exhaust Air
            Vea = Vra + Vpurge

            'Actual
        ElseIf OutdoorAct = True Then
            'Return Air
            Vraa = Vreturn

            If Vraa = 0 Then
                Throw New Exception("A flowrate(acfm) of zero for the Return Air stream is not allowed.")
            End If

            Vra = Vraa * (RhoBarRA / 0.075)

            'Outside Air
            Voaa = Vprocess

            If Voaa = 0 Then
                Throw New Exception("A flowrate(acfm) of zero for the Outside Air stream is not allowed.")
            End If

            Voa = Voaa * (RhoBarOA / 0.075)

            'Supply Air
            Vsa = Voa - Vpurge

            'Exhaust Air
            Vea = Vra + Vpurge

        ElseIf SupplyAct = True Then
            'Return Air
            Vraa = Vreturn

            If Vraa = 0 Then
                Throw New Exception("A flowrate(acfm) of zero for the Return Air stream is not allowed.")
            End If

            Vra = Vraa * (RhoBarRA / 0.075)

            'Supply Air
            Vsaa = Vprocess

            If Vsaa = 0 Then
                Throw New Exception("A flowrate(acfm) of zero for the Supply Air stream is not allowed.")
            End If

            ' Supply density is unknown until ECWCalc has run, so the first guess uses a fixed 80
            ' °F and 90 grains; the pass loop refines it.
            Vsa = Vsaa * (density1(80, 90 / 7000, alt) / 0.075)

            'Outside Air
            Voa = Vsa + Vpurge

            'Exhaust Air
            Vea = Vra + Vpurge

        End If

        ' SupplyAct needs repeated passes because Vsa depends on supply density, which depends on
        ' the Tsa and Wsa that ECWCalc returns; 15 passes are run with no convergence test. If no
        ' basis flag is set, Passes stays 0 and ECWCalc is not called.
        Dim Passes As Integer
        If OutdoorStd = True Then
            Passes = 1

        ElseIf SupplyStd = True Then
            Passes = 1

        ElseIf OutdoorAct = True Then
            Passes = 1

        ElseIf SupplyAct = True Then
            Passes = 15

        End If

        For i = 1 To Passes


            Call ECWCalc(WheelDensity)

            'Create flowrates based on density
            RhoBarEA = density1(Tea, Wea / 7000, alt)
            ' Leaving-air densities from this pass turn standard exhaust and supply flows into
            ' actual ones. For SupplyAct the direction reverses: standard Vsa is rebuilt from the
            ' fixed actual Vsaa, so the next pass sees the corrected flow.
            Veaa = Vea * (0.075 / RhoBarEA)
            RhoBarSA = density1(Tsa, Wsa / 7000, alt)
            If SupplyAct = False Then Vsaa = Vsa * (0.075 / RhoBarSA)
            If SupplyAct = True Then
                Vsa = Vsaa * (density1(Tsa, Wsa / 7000, alt) / 0.075)
                Voa = Vsa + Vpurge
                Voaa = Voa * (0.075 / RhoBarOA)
            End If

        Next i

        ' Declared Integer, so the purge flow saved here is rounded to a whole number on
        ' assignment, with halves going to the even value.
        Dim Vptemp As Integer = 0


        ' When the purge pressure does not exceed the supply drop (compared to two decimals),
        ' purge is switched off. Vptemp keeps the old flow so the leakage step can move it back
        ' from exhaust to supply. Example: dpPurge 1.20 and dPsa 1.23 give −0.03, so purge is
        ' cleared.
        If Round(dpPurge - dPsa, 2) <= 0 Then

            'Added to clear out all purge data if no purge is used.
            PurgeAngle = 0
            PurgeFract = 0
            Vptemp = Vpurge
            Vpurge = 0
        End If


        'also need to calculate the OACF and EATR
        Call EATR_Calc(EATR, dpPurge, dPsa, WhlDiam, WhlDepth, isInOverride)
        ' Face1Leakage and Face2Leakage are passed here and used right after as leakage flows;
        ' Vpurge is already 0 if purge was cleared.
        Call OACF_Calc(OACF, Face1Leakage, Face2Leakage, WhlDiam, WhlDepth, Vsa, Vra, dPsa, dPra, Poa, Pra, Vpurge)

        'OutdoorStd, Outdoor Actual, SupplyStd, SupplyActual

        If OutdoorStd = True Then

            ' On an outside-air basis, leakage is taken out of supply and added to exhaust. On a
            ' supply basis (below), it is added to outside air instead, so the entered supply flow
            ' is kept. When PurgeAngle is 0, as after clearing, Vptemp undoes the earlier purge
            ' split.
            Vsa = Vsa - Face1Leakage - Face2Leakage
            Vea = Vea + Face1Leakage + Face2Leakage

            If PurgeAngle = 0 Then
                Vsa = Vsa + Vptemp
                Vea = Vea - Vptemp
            Else

                'No AC adjustment needed
            End If

            ' Actual flows use the densities from the last ECWCalc pass.
            Vsaa = Vsa * (0.075 / RhoBarSA)
            Veaa = Vea * (0.075 / RhoBarEA)

        ElseIf SupplyStd = True Then

            Voa = Voa + Face1Leakage + Face2Leakage
            Vea = Vea + Face1Leakage + Face2Leakage
            If PurgeAngle = 0 Then
                Voa = Voa - Vptemp
                Vea = Vea - Vptemp
            Else
                'No AC adjustment needed
            End If

            Voaa = Voa * (0.075 / RhoBarOA)
            Veaa = Vea * (0.075 / RhoBarEA)

        ElseIf OutdoorAct = True Then

            Vsa = Vsa - Face1Leakage - Face2Leakage
            Vea = Vea + Face1Leakage + Face2Leakage
            If PurgeAngle = 0 Then
                Vsa = Vsa + Vptemp
                Vea = Vea - Vptemp
            Else
                'No AC adjustment needed
            End If

            Vsaa = Vsa * (0.075 / RhoBarSA)
            Veaa = Vea * (0.075 / RhoBarEA)

        ElseIf SupplyAct = True Then

            Voa = Voa + Face1Leakage + Face2Leakage
            Vea = Vea + Face1Leakage + Face2Leakage

            If PurgeAngle = 0 Then
                Voa = Voa - Vptemp
                Vea = Vea - Vptemp
            Else
                'No AC adjustment needed
            End If

            Voaa = Voa * (0.075 / RhoBarOA)
            Veaa = Vea * (0.075 / RhoBarEA)

        End If

        ' The velocity over half the face counts supply, one leakage term and purge;
        ' WhlSizeOverride swaps in CstmWhlArea. Example: 1900 supply, 50 leakage and no purge over
        ' 9.396 give 1950 / 4.698 ≈ 415.
        VelocityOA = ((Vsa + Face2Leakage + Vpurge) / (WhlArea / 2))
        VelocityEA = ((Vra + Face2Leakage + Vpurge) / (WhlArea / 2))

        If WhlSizeOverride = True Then

            VelocityOA = (Vsa + Face2Leakage + Vpurge) / (CstmWhlArea / 2)
            VelocityEA = (Vra + Face2Leakage + Vpurge) / (CstmWhlArea / 2)

        End If


        'Flags for warning messages
        If (Toa < 35 Or Toa > 120) Then
            ' Bounds are inclusive, so 35 and 120 count as in range.
            TempInRange = False
        Else : TempInRange = True
        End If

        If Woa > 150 Then
            OAGrainsInRange = False
        Else : OAGrainsInRange = True
        End If

        ' The purge margin over the supply drop (rounded to two places) must lie within ±5,
        ' inclusive.
        If dpPurge - (Math.Round(dPsa, 2)) < -5.0 Or dpPurge - (Math.Round(dPsa, 2)) > 5.0 Then
            dpInRange = False
        Else
            dpInRange = True
        End If

        ' The supply-to-return ratio must lie within 0.5 to 2.0; for example, Vsa 2000 over Vra
        ' 900 is about 2.22 and fails.
        If Vsa / Vra < 0.5 Or Vsa / Vra > 2.0 Then
            SFRInRange = False
        Else : SFRInRange = True
        End If


        'Certification message
        If TempInRange And OAGrainsInRange And Not isInOverride And dpInRange And SFRInRange Then
            Certified = "Certified in accordance with the AHRI ERV Certification Program, which is based on AHRI " & vbCrLf &
                "           Standard 1060. Certified units may be found in the AHRI Directory at www.ahridirectory.org"
        Else
            Certified = "Application Rating is outside of the scope of AHRI ERV Certification Program but is rated in " & vbCrLf &
                "           accordance with AHRI Standard 1060."
        End If

    End Sub

    ''' <summary>
    ''' One effectiveness pass over the current shared flows and entering states. It builds sensible
    ''' and latent NTU from flute, depth and a density-corrected face velocity, adjusts them for
    ''' rotation and depth, and corrects for unequal flows. It then writes leaving states, heat
    ''' rates and pressure drops back to the fields.
    ''' </summary>
    Private Sub ECWCalc(ByVal WhlDensity As Double)

        Dim retNTU As Double
        Dim retNTU2 As Double
        Dim NTUSens As Double
        Dim NTULat As Double
        Dim VelFace2 As Double
        Dim SORCoeff As Double
        Dim MaxDot As Double
        Dim R As Double
        Dim MassRA As Double
        Dim MassSA As Double
        Dim MR As Double
        Dim MR2 As Double
        Dim retSteff As Double
        Dim AdjNTU As Double
        Dim retSteff2 As Double
        Dim AdjNTU2 As Double
        Dim DepthFactor As Double
        Dim TempRatio As Double
        Dim MixT As Double
        Dim WRMixt As Double
        Dim MinDot As Double

        ' The smaller flow limits transfer. R is min over max, so it equals 1 exactly when Vsa
        ' equals Vra; 1600 and 2000 give 0.8.
        If Vsa >= Vra Then
            MinDot = Vra
            MaxDot = Vsa
        Else
            MinDot = Vsa
            MaxDot = Vra
        End If

        R = MinDot / MaxDot

        Dim WhlVolume As Double
        Dim WhlMass As Double
        Dim VelOA As Double
        Dim VelSA As Double
        Dim FaceVelSA As Double
        Dim VelEA As Double = Vea / (WhlArea / 2)
        Dim FaceMult As Double
        Dim VelRA As Double = Vra / (WhlArea / 2)

        ' Outside and supply velocities use only the non-purge part of the half face, so a
        ' PurgeFract of 0.1 raises them by 1 / 0.9.
        VelOA = Voa / ((WhlArea / 2) * (1.0 - PurgeFract))
        VelSA = Vsa / ((WhlArea / 2) * (1.0 - PurgeFract))
        FaceMult = VelEA * 0.075 / density1((Toa + Tra) / 2.0, (Woa + Wra) / 2.0 / 7000, alt)
        Dim FaceVel As Double = VelRA * 0.075 / density1(Tra, Wra / 7000, alt)
        ' SORCoeff is the smaller stream's velocity over half the face, corrected by the density
        ' at mean outside and return conditions. A lower value gives a higher NTU below.
        VelFace2 = MinDot / (WhlArea / 2)
        SORCoeff = VelFace2 * 0.075 / density1((Toa + Tra) / 2.0, (Woa + Wra) / 2.0 / 7000, alt)
        MassSA = Vsa * 0.075
        MassRA = Vra * 0.075

        'Wheel volume in cubic feet: Pi / 4 * (D^2 - d^2) * depth / 1728
        WhlVolume = 0.00045449942129629627 * (WhlDiam ^ 2 - HbDiam ^ 2) * WhlDepth
        ' Example: a 42 in. wheel with a 3.5 in. hub and 4 in. depth gives (1764 − 12.25) × 4 ×
        ' 0.0004545 ≈ 3.18, so with density 16.5 the mass is about 52.5.
        WhlMass = WhlDensity * WhlVolume

        ' Sensible NTU rises with depth and falls with SORCoeff, scaled by 491, 340 or 157 for the
        ' flute.
        If Flute = "E" Then
            NTUSens = 491.0 * WhlDepth / SORCoeff
        ElseIf Flute = "N" Then
            NTUSens = 340.0 * WhlDepth / SORCoeff
        Else
            NTUSens = 157.0 * WhlDepth / SORCoeff
        End If

        ' With 52.5 mass, speed 35 and 2000 cfm in each stream, MR = 35 × 52.5 / (150 + 150) ≈
        ' 6.1.
        MR = WhlSpeed * WhlMass / (MassSA + MassRA)
        ' NTU(Ebal(x)) returns x, so retNTU equals NTUSens here. EAdj applies the rotation
        ' correction, and its result is scaled by DepthFactor and mapped linearly onto balanced
        ' sensible effectiveness.
        retSteff = Ebal(NTUSens)
        retNTU = NTU(retSteff)
        AdjNTU = EAdj(retNTU, MR)
        TempRatio = 1.0
        ' TempRatio is fixed at 1, so DepthFactor depends only on depth over diameter: 4 / 42
        ' gives about 0.998.
        DepthFactor = 1 - 0.0216 * (WhlDepth / WhlDiam) * TempRatio
        AdjNTU = AdjNTU * DepthFactor
        retSteff = (AdjNTU - 1) * 0.85 + 0.957

        ' Latent uses a reduced NTU per flute, 0.75 of the rotation ratio, and its own linear
        ' mapping.
        If Flute = "E" Then
            NTULat = 0.82 * NTUSens
        ElseIf Flute = "N" Then
            NTULat = 0.87 * NTUSens
        Else
            NTULat = 0.94 * NTUSens
        End If

        MR2 = 0.75 * MR
        retSteff2 = Ebal(NTULat)
        retNTU2 = NTU(retSteff2)
        AdjNTU2 = EAdj(retNTU2, MR2)
        AdjNTU2 = AdjNTU2 * DepthFactor
        retSteff2 = (AdjNTU2 - 1) * 0.9 + 0.966

        ' NTU is re-derived from the adjusted effectiveness so that Eunbal can correct it for
        ' unequal flows.
        retNTU = NTU(retSteff)
        retNTU2 = NTU(retSteff2)

        'Balanced streams use the balanced effectiveness directly
        If R = 1 Then
            ' Eunbal is 0/0 at R = 1, so equal flows take the balanced value directly; in the
            ' unequal case, NTU 3 with R 0.5 gives about 0.875.
            EunbalS = retSteff
            EunbalL = retSteff2
        Else
            EunbalS = Eunbal(retNTU, R)
            EunbalL = Eunbal(retNTU2, R)
        End If

        If WhlSensOverride = True And PWTest(OverridePW) Then
            EunbalS = EsensOverride
        End If

        If WhlLatOverride = True And PWTest(OverridePW) Then
            EunbalL = ElatOverride
        End If

        ' This first estimate ignores purge mixing. It is used only for EunbalT and is replaced by
        ' the Cond results below.
        Tsa = Toa - EunbalS * MinDot / Vsa * (Toa - Tra)

        Wsa = Woa - EunbalL * MinDot / Vsa * (Woa - Wra)


        If SEWSelect = True Then
            Wsa = Woa
            Wea = Wra
            EunbalL = 0
        End If

        Dim EnthRA, EnthOA, EnthSA, EnthEA, WetBulb, DewPoint, HumRatio, RelHum As Double

        ' WetBulb, DewPoint, HumRatio and RelHum are overwritten by every call, so they are read
        ' only straight after the call for the state they describe.
        Call CalcProperties(Tsa, Wsa, alt, 3, WetBulb, DewPoint, HumRatio, RelHum, EnthSA)
        Call CalcProperties(Toa, Woa, alt, 3, WetBulb, DewPoint, HumRatio, RelHum, EnthOA)
        Call CalcProperties(Tra, Wra, alt, 3, WetBulb, DewPoint, HumRatio, RelHum, EnthRA)

        ' Compares the supply change with the entering difference, each weighted 0.24 per degree
        ' and 1060 / 7000 per grain, scaled by Vsa / MinDot.
        EunbalT = Vsa / MinDot * ((Math.Abs(Tsa - Toa)) * 0.24 + (Math.Abs(Wsa - Woa) * (1060 / 7000))) / ((Math.Abs(Toa - Tra)) * 0.24 + (Math.Abs(Woa - Wra) * (1060 / 7000)))

        ' Cond solves Tsa = Toa − E·Z·(Toa − Mix) in closed form, where Mix = (Tra·Vra +
        ' Tsa·Vpurge) / Vea blends return air with purge air at the supply state; grains work the
        ' same way. With SEWSelect, EunbalL is 0, so Wsa comes back as Woa.
        Tsa = Cond(Toa, EunbalS, MinDot / Voa, Tra, Vra, Vea, Vpurge)
        Wsa = Cond(Woa, EunbalL, MinDot / Voa, Wra, Vra, Vea, Vpurge)
        MixT = ((Tra * Vra) + (Tsa * Vpurge)) / Vea
        WRMixt = ((Wra * Vra) + (Wsa * Vpurge)) / Vea

        ' Exhaust moves from the return-plus-purge mix toward outside air, scaled by MinDot / Vea.
        Tea = MixT - ((MinDot / Vea) * EunbalS * (MixT - Toa))

        Wea = WRMixt - ((MinDot / Vea) * EunbalL * (WRMixt - Woa))

        Call CalcProperties(Tsa, Wsa, alt, 3, WetBulb, DewPoint, HumRatio, RelHum, EnthSA)

        ' Reports supply humidity in the unit the user entered; an unknown unit leaves HUMsa
        ' unchanged.
        If HUMunits = "grains" Then
            HUMsa = Wsa
        ElseIf HUMunits = "WB" Then
            HUMsa = WetBulb
        ElseIf HUMunits = "DP" Then
            HUMsa = DewPoint
        ElseIf HUMunits = "%RH" Then
            HUMsa = RelHum
        End If

        Call CalcProperties(Tea, Wea, alt, 3, WetBulb, DewPoint, HumRatio, RelHum, EnthEA)

        If HUMunits = "grains" Then
            HUMea = Wea
        ElseIf HUMunits = "WB" Then
            HUMea = WetBulb
        ElseIf HUMunits = "DP" Then
            HUMea = DewPoint
        ElseIf HUMunits = "%RH" Then
            HUMea = RelHum
        End If

        ' Uses standard density and 60 minutes per hour: 0.075 × 2000 × 60 × 0.24 × 20 °F =
        ' 43,200. Latent is total minus sensible, or zero (with total set to sensible) under
        ' SEWSelect.
        HTSens = Math.Abs(0.075 * Vsa * 60.0 * 0.24 * (Toa - Tsa))

        HTTotal = Math.Abs(0.075 * Vsa * 60.0 * (EnthOA - EnthSA))
        If SEWSelect Then
            HTLatent = 0
            HTTotal = HTSens
        Else
            HTLatent = Math.Abs(HTTotal - HTSens)
        End If

        ' The supply drop uses the purge-adjusted supply velocity at leaving-supply density, and
        ' the return drop uses return velocity at return density. CalcEnth compares these results
        ' with dpPurge.
        FaceVelSA = VelSA * 0.075 / density1(Tsa, Wsa / 7000, alt)

        dPsa = WheelPressDrop(FaceVelSA, WhlDepth, Flute)
        dPra = WheelPressDrop(FaceVel, WhlDepth, Flute)

    End Sub
    ''' <summary>
    ''' Balanced effectiveness x / (1 + x); NTU below is its inverse, so NTU 3 maps to 0.75 and
    ''' back.
    ''' </summary>
    Private Function Ebal(ByVal NTU As Double) As Double

        Ebal = NTU / (1.0 + NTU)

    End Function
    Private Function NTU(ByVal Ebal As Double) As Double

        NTU = Ebal / (1.0 - Ebal)

    End Function

    ''' <summary>
    ''' Counterflow relation for capacity ratio Z; the caller handles Z = 1 itself.
    ''' </summary>
    Private Function Eunbal(ByVal NTU As Double, ByVal Z As Double) As Double

        Eunbal = (1.0 - Math.Exp(-NTU * (1 - Z))) / (1 - (Z * Math.Exp(-NTU * (1 - Z))))

    End Function

    ''' <summary>
    ''' Scales NTU by MR / (1 + MR), which nears 1 as MR grows, and returns the result in Ebal form:
    ''' NTU 3 with MR 4 gives 2.4 / 3.4 ≈ 0.706.
    ''' </summary>
    Private Function EAdj(ByVal NTU As Double, ByVal MR As Double) As Double

        EAdj = ((NTU * MR) / (1 + MR)) / (1 + (((NTU * MR) / (1 + MR))))

    End Function

    ''' <summary>
    ''' The denominator accounts for the purge share that comes back at the supply state itself;
    ''' with Vp = 0 it is 1.
    ''' </summary>
    Private Function Cond(ByVal OA As Double, ByVal Eff As Double, ByVal Zr As Double, ByVal RA As Double, ByVal Vr As Double, ByVal Ve As Double, ByVal Vp As Double) As Double

        Cond = (OA * (1.0 - Eff * Zr) + (Eff * Zr * RA * Vr / Ve)) / (1 - (Eff * Zr * Vp / Ve))

    End Function

    ''' <summary>
    ''' True only when PW equals one of the four fixed strings; it gates the sensible and latent
    ''' overrides.
    ''' </summary>
    Private Function PWTest(ByVal PW As String) As Boolean

        If PW = "OVERRIDE_PASSWORD_1" Or PW = "OVERRIDE_PASSWORD_2" Or PW = "OVERRIDE_PASSWORD_3" Or PW = "OVERRIDE_PASSWORD_4" Then
            Return True
        Else : Return False
        End If

    End Function

End Class
