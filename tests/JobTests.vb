Imports BriviLia
Imports Xunit

' One test for each job of the library, run through clsCondenser as a caller would.
Public Class JobTests
    ''' <summary>
    ''' The desuperheater settings are one comma-separated string, split and applied over the shared
    ''' base. Job09 edits its exact text, so "Choice=D,CondFlow=2" must stay in this form.
    ''' </summary>
    Private Const Desuperheater As String = "FinHeight=12,FinLength=24,CFM=1000,VaporTemp=220,Wr=2000,Choice=D,CondFlow=2"

    <Fact>
    Public Sub Job01_ConstructionReadsTheFinTubeCatalogue()
        Dim condenser As New clsCondenser
        condenser.PRISAREN_FinMatl = "aluminum"
        condenser.PRISAREN_FinThickness = 0.006
        condenser.PRISAREN_TubeOD = 4
        ' With only these settings and no Execute, construction already yields 128 for aluminum
        ' fin conductivity and no result slots.
        Assert.Equal(128.0, condenser.PRISAREN_FinConductivity)
        Assert.Equal(0, condenser.PRISAREN_OutCount)
    End Sub

    <Fact>
    Public Sub Job02_ConductivityFollowsTubeAndFinSettingsInAnyOrder()
        Dim condenser As New clsCondenser
        condenser.PRISAREN_TubeThickness = 0.02
        condenser.PRISAREN_TubeMatl = "Copper"
        condenser.PRISAREN_FinMatl = "COPPER"
        condenser.PRISAREN_FinThickness = 0.006
        ' Tube conductivity is 0 until TubeOD is set, even when material and thickness are already
        ' set. Setting TubeOD afterwards recalculates it, and material names match regardless of
        ' case.
        Assert.Equal(0.0, condenser.PRISAREN_TubeConductivity)
        condenser.PRISAREN_TubeOD = 5
        Assert.Equal(225.0, condenser.PRISAREN_TubeConductivity)
        Assert.Equal(225.0, condenser.PRISAREN_FinConductivity)
        condenser.PRISAREN_TubeThickness = 0.016
        ' A 0.016 tube thickness gives 0, which the input check reports as error 18105.
        Assert.Equal(0.0, condenser.PRISAREN_TubeConductivity)
    End Sub

    <Fact>
    Public Sub Job03_StandardAirflowCorrectsActualAirflow()
        Dim condenser = Coil("ALTD=0")
        ' With no altitude, SCFM is the base 6000 CFM × 530/555, about 5729.7. At ALTD=5000 the
        ' factor (1 − 0.0000068754×5000)^5.2559 is about 0.832, giving about 4767.
        Assert.Equal(6000 * 530 / 555, condenser.PRISAREN_SCFM, 6)
        condenser.PRISAREN_ALTD = 5000
        Assert.Equal(6000 * 530 / 555 * (1 - 0.0000068754 * 5000) ^ 5.2559, condenser.PRISAREN_SCFM, 6)
        condenser.PRISAREN_CFMT = "S"
        condenser.PRISAREN_CFM = 6000
        ' With CFMT=S the CFM that was set is read back unchanged as SCFM.
        Assert.Equal(6000.0, condenser.PRISAREN_SCFM)
    End Sub

    <Fact>
    Public Sub Job04_ValidCircuitingForCoilAndSubcooler()
        Dim condenser = Coil()
        ' The valid lists are read from 1 up to their counts. The base coil allows 40 or 8
        ' circuits. With 6 subcooler tubes the main coil allows 34 (40 − 6) or 2, and the
        ' subcooler allows 6 or 2.
        Assert.Equal({40, 8}, Enumerable.Range(1, condenser.PRISAREN_ValidCircuits_Count).Select(Function(i) condenser.PRISAREN_ValidCircuits(i)))
        condenser.PRISAREN_ScTubes = 6
        Assert.Equal({34, 2}, Enumerable.Range(1, condenser.PRISAREN_ValidCircuits_Count).Select(Function(i) condenser.PRISAREN_ValidCircuits(i)))
        Assert.Equal({6, 2}, Enumerable.Range(1, condenser.PRISAREN_ValidScCircuits_Count).Select(Function(i) condenser.PRISAREN_ValidScCircuits(i)))
    End Sub

    <Fact>
    Public Sub Job05_InputCheckListsEachFault()
        ' 7 is not among the valid circuits, and an EDB of 125 is above the 120 CondTemp. Both
        ' faults are listed, in this order, so the check does not stop at the first one.
        Dim condenser = Coil("Circuits=7", "EDB=125")
        Assert.False(condenser.PRISAREN_VerifyInputs())
        Assert.Equal({"18019 - Illegal Circuiting Specified.",
                      "18101 - Invalid Entering Air Temperature. Range 30.00 - Condensing temp."}, Errors(condenser))
        Assert.True(Coil().PRISAREN_VerifyInputs())
    End Sub

    <Fact>
    Public Sub Job06_RateACrossflowCondenser()
        Dim condenser = Coil()
        ' Without a subcooler, condensing capacity equals total capacity and the two Trq values
        ' match. LDB rises from 95 by Qcoil/(SCFM×4.5×0.243).
        Assert.Equal(0, condenser.PRISAREN_Execute())
        Assert.True(condenser.PRISAREN_Qcoil > 0)
        Assert.Equal(condenser.PRISAREN_Qcoil, condenser.PRISAREN_Qcds)
        Assert.Equal(95 + condenser.PRISAREN_Qcoil / (condenser.PRISAREN_SCFM * 4.5 * 0.243), condenser.PRISAREN_LDB, 6)
        Assert.True(condenser.PRISAREN_Wr > 0)
        Assert.True(condenser.PRISAREN_APD > 0)
        Assert.Equal(condenser.PRISAREN_Trq20, condenser.PRISAREN_Trq10)
        Assert.Equal("3/8", condenser.PRISAREN_OutConnLL(1))
    End Sub

    <Fact>
    Public Sub Job07_SelectTheSmallestCoilThatMeetsTheTarget()
        Dim condenser = Coil("Choice=S", "TargetCapacity=30000")
        Assert.Equal(0, condenser.PRISAREN_Execute())
        ' A selection fills two slots. Slot 1 holds a coil meeting the target, and slot 2 holds
        ' one with fewer rows that falls short. With no subcooler, the drain line is "None".
        Assert.Equal(2, condenser.PRISAREN_OutCount)
        Assert.True(condenser.PRISAREN_OutQcoil(1) >= 30000)
        Assert.Equal(condenser.PRISAREN_OutQcoil(1), condenser.PRISAREN_OutQcds(1))
        Assert.Equal("None", condenser.PRISAREN_OutConnDL(1))
        Assert.True(condenser.PRISAREN_OutQcoil(2) < 30000)
        Assert.True(condenser.PRISAREN_OutRows(2) < condenser.PRISAREN_OutRows(1))
        ' A coil one row smaller or at a lower fin density falls short.
        Dim smaller = Coil("Rows=" & condenser.PRISAREN_OutRows(1) - 1, "CondFlow=0", "Circuits=" & condenser.PRISAREN_OutNCirc(2))
        smaller.PRISAREN_Execute()
        Assert.True(smaller.PRISAREN_Qcoil < 30000)
    End Sub

    <Fact>
    Public Sub Job08_RateADesuperheater()
        ' A Rate run first, on the same object: none of its results may stay with the desuperheater.
        Dim condenser = Coil()
        ' The Rate run leaves results on the object. The empty liquid line and zero condensing
        ' capacity show the desuperheater run replaces them.
        condenser.PRISAREN_Execute()
        Apply(condenser, Desuperheater.Split(","c))
        Assert.Equal(0, condenser.PRISAREN_Execute())
        Assert.Equal("", condenser.PRISAREN_OutConnLL(1))
        Assert.Equal(0.0, condenser.PRISAREN_OutQcds(1))
        Assert.True(condenser.PRISAREN_Qcoil > 0)
        ' The desuperheater's RTLDS lies between the 120 CondTemp and the 220 VaporTemp.
        Assert.InRange(condenser.PRISAREN_RTLDS, 120.0, 220.0)
        Assert.Equal(condenser.PRISAREN_OutConnHG(1), condenser.PRISAREN_OutConnHGList(1, 0))
        Assert.NotEqual("None", condenser.PRISAREN_OutConnHG(1))
    End Sub

    <Fact>
    Public Sub Job09_RateAReheatCoil()
        ' Swapping to Choice=H with CondFlow=3 turns the desuperheater settings into a reheat
        ' coil.
        Dim condenser = Coil(Desuperheater.Replace("Choice=D,CondFlow=2", "Choice=H,CondFlow=3").Split(","c))
        Assert.Equal(0, condenser.PRISAREN_Execute())
        Assert.True(condenser.PRISAREN_Qcoil > 0)
        Assert.InRange(condenser.PRISAREN_RTLDS, 120.0, 220.0)
        Assert.InRange(condenser.PRISAREN_OutRows(1), 1, 6)
    End Sub

    <Fact>
    Public Sub Job10_ReadResultsBySlot()
        Dim condenser = Coil("Choice=S", "TargetCapacity=30000")
        condenser.PRISAREN_Execute()
        ' SetCoilIndex chooses which slot the unindexed Out properties read.
        condenser.PRISAREN_SetCoilIndex = 2
        Assert.Equal(condenser.PRISAREN_OutQcoil(2), condenser.PRISAREN_OutQcoil)
        Assert.Equal(condenser.PRISAREN_OutLDB(2), condenser.PRISAREN_OutLDB)
        condenser.PRISAREN_SetCoilIndex = 1
        Assert.Equal(condenser.PRISAREN_OutFPI(1), condenser.PRISAREN_OutFPI)
        Dim count = condenser.PRISAREN_OutConnLLListCount(1)
        Assert.True(count > 1)
        Assert.Equal(condenser.PRISAREN_OutConnLL(1), condenser.PRISAREN_OutConnLLList(1, 0))
        ' The first entry in the liquid-line list equals the chosen connection. The first and last
        ' entries share the same FPM.
        Assert.Equal(condenser.PRISAREN_OutConnLLFPM(1, 0), condenser.PRISAREN_OutConnLLFPM(1, count - 1))
        ' Slots outside 1..2 give an empty string and a count of 0, but setting the index to 3
        ' throws.
        Assert.Equal("", condenser.PRISAREN_OutConnLLList(3, 0))
        Assert.Equal("", condenser.PRISAREN_OutConnLLList(0, 0))
        Assert.Equal(0, condenser.PRISAREN_OutConnLLListCount())
        Assert.ThrowsAny(Of Exception)(Sub() condenser.PRISAREN_SetCoilIndex = 3)
    End Sub

    <Fact>
    Public Sub Job11_ReportFailures()
        Dim condenser = Coil("FIN_TYPE=X")
        Assert.Equal(-1, condenser.PRISAREN_Execute())
        ' The message combines TubeOD 5, fin type X and the 2 rows. An unknown fin surface fails
        ' the input check with -1.
        Assert.Equal({"18020 - Cannot find Fin Surface for 5X with 2 Rows"}, Errors(condenser))
        condenser = Coil("Ref=999")
        ' A refrigerant error returns its own number, 10002, instead of -1.
        Assert.Equal(10002, condenser.PRISAREN_Execute())
        Assert.Equal({"10002 - Illegal Refrigerant"}, Errors(condenser))
        condenser = Coil(Desuperheater.Split(","c).Concat({"Conn_Tube="}).ToArray())
        ' An empty Conn_Tube on a desuperheater returns 20005 with a single message.
        Assert.Equal(20005, condenser.PRISAREN_Execute())
        Assert.Single(Errors(condenser))
        Assert.StartsWith("20005 - ", Errors(condenser)(0))
    End Sub
End Class
