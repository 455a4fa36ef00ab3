Imports BriviLia
Imports Xunit

' The rules, branches and error paths that the jobs rest on.
Public Class RuleTests
    ''' <summary>
    ''' Each row applies its settings over the base coil and expects -1 with that message alone. For
    ''' example, 3 circuits × 11 tubes uses 33 of 40 tubes, dropping 7, which is more than the 2
    ''' allowed by 5%. And 5 × 9 = 45 tubes is more than 40.
    ''' </summary>
    <Theory>
    <InlineData("Circuits=2,Tubes=20", "18016 - Tubes per Circuit must be ODD for Opposite End Connections.")>
    <InlineData("Circuits=5,Tubes=9", "18017 - User-specified Circuiting exceeds total Coil Tubes.")>
    <InlineData("Circuits=3,Tubes=11", "18018 - Dropped Tubes (7) exceeds 5% of Total Tubes (40).")>
    <InlineData("Rows=4", "18013 - Rows must be <= 3 for CROSSFLOW Coils")>
    <InlineData("CondFlow=1", "18014 - Rows must be >= 3 for COUNTERFLOW Coils")>
    <InlineData("FinHeight=31,Circuits=41", "18010 - Illegal Fin Height for this tube spacing. (1.5)")>
    <InlineData("SameEnd=True,Circuits=40,Tubes=1", "18015 - Tubes per Circuit must be EVEN for Same End Connections.")>
    <InlineData("Choice=S,TargetCapacity=0,TargetLDB=95", "18102 - Invalid Requested Capacity.")>
    <InlineData("TubeThickness=0.016", "18105 - Illegal Tube Material, Thickness or Conductivity.")>
    <InlineData("FinMatl=steel", "18106 - Illegal Fin Material, Thickness or Conductivity.")>
    Public Sub InputCheckRejects(ByVal settings As String, ByVal message As String)
        Dim condenser = Coil(settings.Split(","c))
        Assert.Equal(-1, condenser.PRISAREN_Execute())
        Assert.Equal({message}, Errors(condenser))
    End Sub

    <Fact>
    Public Sub CounterflowCoilRates()
        ' Counterflow needs at least 3 rows, so this coil uses 4 rows with 16 circuits.
        Dim condenser = Coil("CondFlow=1", "Rows=4", "Circuits=16")
        Assert.Equal(0, condenser.PRISAREN_Execute())
        Assert.True(condenser.PRISAREN_Qcoil > 0)
        Assert.Equal(4, condenser.PRISAREN_OutRows(1))
    End Sub

    <Fact>
    Public Sub SubcoolerAddsCapacityAndADrainLine()
        ' Two circuits is valid once 6 tubes go to the subcooler, as Job04 shows.
        Dim condenser = Coil("ScTubes=6", "Circuits=2")
        Assert.Equal(0, condenser.PRISAREN_Execute())
        Assert.True(condenser.PRISAREN_Qsub > 0)
        ' With a subcooler, total capacity and pressure drop are the condensing part plus the
        ' subcooler part. Trq10 falls below Trq20, and a drain line is sized.
        Assert.Equal(condenser.PRISAREN_Qcds + condenser.PRISAREN_Qsub, condenser.PRISAREN_Qcoil, 6)
        Assert.True(condenser.PRISAREN_Trq10 < condenser.PRISAREN_Trq20)
        Assert.Equal(condenser.PRISAREN_DelPrcds + condenser.PRISAREN_DelPrsc, condenser.PRISAREN_DelPrCoil, 9)
        Assert.NotEqual("None", condenser.PRISAREN_OutConnDL(1))
        ' No subcooler circuiting suits this flow: no subcooler drop, and a liquid line still sized.
        Dim unsuited = Coil("FinHeight=60", "FinLength=120", "CFM=30000", "Rows=3", "FPI=14", "ScTubes=1", "Circuits=17")
        Assert.Equal(0, unsuited.PRISAREN_Execute())
        ' With no subcooler circuiting possible, Prq10 equals Prq20, so no subcooler drop is
        ' added.
        Assert.Equal(unsuited.PRISAREN_Prq20, unsuited.PRISAREN_Prq10)
        Assert.Equal("7/8", unsuited.PRISAREN_OutConnLL(1))
    End Sub

    <Fact>
    Public Sub CallersCircuitingCountsDroppedTubes()
        ' 3 circuits × 13 tubes uses 39 of 40 tubes, so 1 tube is dropped, within the 2 allowed. A
        ' caller-given Tubes value leaves the valid list empty.
        Dim condenser = Coil("Circuits=3", "Tubes=13")
        Assert.Equal(0, condenser.PRISAREN_Execute())
        Assert.Equal(1, condenser.PRISAREN_DropT)
        Assert.Equal(0, condenser.PRISAREN_ValidCircuits_Count)
        Assert.True(condenser.PRISAREN_Qcoil > 0)
    End Sub

    <Theory>
    <InlineData(717)>
    <InlineData(410)>
    Public Sub PureFluidsAndMixturesRate(ByVal refrigerant As Integer)
        Dim condenser = Coil("Ref=" & refrigerant)
        Assert.Equal(0, condenser.PRISAREN_Execute())
        ' Both refrigerants, 717 and 410, must heat the air above the 95 EDB.
        Assert.True(condenser.PRISAREN_LDB > 95)
    End Sub

    <Fact>
    Public Sub SelectionByLeavingAirMatchesSelectionByCapacity()
        ' TargetCapacity=0 makes TargetLDB the target. Its 5-degree rise over EDB 95 equals a
        ' capacity of 5 × SCFM × 4.5 × 0.243.
        Dim byLDB = Coil("Choice=S", "TargetCapacity=0", "TargetLDB=100")
        Assert.Equal(0, byLDB.PRISAREN_Execute())
        Dim byCapacity = Coil("Choice=S", "TargetCapacity=" & 5 * byLDB.PRISAREN_SCFM * 4.5 * 0.243)
        byCapacity.PRISAREN_Execute()
        Assert.Equal(byCapacity.PRISAREN_OutQcoil(1), byLDB.PRISAREN_OutQcoil(1))
        Assert.True(byLDB.PRISAREN_OutLDB(1) >= 100)
    End Sub

    <Fact>
    Public Sub SelectionShortOfTheTargetKeepsTheBestCoilInSlotTwo()
        Dim condenser = Coil("Choice=S", "TargetCapacity=400000")
        Assert.Equal(0, condenser.PRISAREN_Execute())
        ' When no coil reaches the target, slot 1 stays at 0 and slot 2 holds the best coil found.
        Assert.Equal(0.0, condenser.PRISAREN_OutQcoil(1))
        Assert.True(condenser.PRISAREN_OutQcoil(2) > 0)
    End Sub

    <Fact>
    Public Sub SelectionEndsWhenNoCoilRates()
        Dim condenser = Coil("Choice=S", "TargetCapacity=30000", "Ref=999")
        ' In selection, a refrigerant error returns 0 with one empty slot, whereas Rate returns
        ' 10002.
        Assert.Equal(0, condenser.PRISAREN_Execute())
        Assert.Equal(1, condenser.PRISAREN_OutCount)
        Assert.Equal(0, condenser.PRISAREN_OutRows(1))
    End Sub

    <Theory>
    <InlineData("Wr=800")>
    <InlineData("Wr=3500,FinHeight=6,FinLength=96,CFM=2000,VaporTemp=180")> ' one row has no valid circuiting
    Public Sub DesuperheaterTooLargeForTheFlowIsReported(ByVal settings As String)
        Dim condenser = Coil({"Choice=D", "CondFlow=2"}.Concat(settings.Split(","c)).ToArray())
        ' A desuperheater that would condense is reported as 18210 followed by 10008, and no slots
        ' are filled.
        Assert.Equal(10008, condenser.PRISAREN_Execute())
        Assert.Equal({"18210 - Minimum Coil Produces Condensing - Consider Reheat Coil", "10008 - Unknown Execute Error."}, Errors(condenser))
        Assert.Equal(0, condenser.PRISAREN_OutCount)
    End Sub

    <Fact>
    Public Sub DesuperheaterRejectsAnUnknownRefrigerant()
        Dim condenser = Coil("Choice=D", "CondFlow=2", "Wr=800", "Ref=12")
        ' Refrigerant 12 is rejected on the desuperheater path with 10002 alone.
        Assert.Equal(10002, condenser.PRISAREN_Execute())
        Assert.Equal({"10002 - Illegal Refrigerant"}, Errors(condenser))
    End Sub
End Class
