Module Selection
    Public Function ValidCircuitOptions(ByRef TotalTubes As Integer, ByRef NcircArray() As Integer, Optional ByRef sameEnd As Integer = 1) As Integer
        ' For each Num of rows in coil
        '   same end :  num circs between 2 and max (tdc,tpr)/4 with gap of 2: 2,4,6...
        '   return end - num circs between 1 and max (tdc,tpr)/4 with gap of 2: 1,3,5...
        Dim circOption, numTubes, sameEndIn As Integer
        Dim index As Integer
        Const incrCircInc = 2
        ValidCircuitOptions = 0

        circOption = 0
        ' A sameEnd of 1 steps 2, 4, 6 and a sameEnd of 0 steps 1, 3, 5. For TotalTubes 24 with
        ' sameEnd 1, the stored values are 12, 6, 4, 3, 2, 1.
        sameEndIn = (incrCircInc - 1) + sameEnd
        For index = sameEndIn To TotalTubes Step incrCircInc
            numTubes = Int(TotalTubes / index)
            If TotalTubes = numTubes * index Then

                circOption = circOption + 1  ' One More circuit option to add
                ' NcircArray fills from index 1, so it needs room for 20 entries after index 0.
                NcircArray(circOption) = numTubes


            End If
            If circOption = MAXCIROPTIONS Then
                Exit For
            End If

        Next index
        Return circOption

    End Function
End Module
