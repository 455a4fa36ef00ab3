Imports BriviLia

' Does a caller's part: each argument Name=Value sets PRISAREN_Name on one clsCondenser, in the
' order given; then it lists the valid circuiting, runs PRISAREN_Execute and prints the results.
Module Program
    Function Main(ByVal args() As String) As Integer
        Dim coil As New clsCondenser
        Dim i, slot As Integer
        For Each arg As String In args
            ' Only the first "=" splits the argument, so everything after it, including any
            ' further "=", becomes the value and is passed as a string.
            Dim pos As Integer = InStr(arg, "=")
            ' Settings are applied strictly in argument order, each through a late-bound property
            ' Let. Later values can change what earlier ones produced; for example, tube
            ' conductivity stays 0 until TubeOD is set.
            CallByName(coil, "PRISAREN_" & Left(arg, pos - 1), CallType.Let, Mid(arg, pos + 1))
        Next
        Console.Write("ValidCircuits:")
        ' The valid-circuit lists are read 1-based, from 1 up to their counts.
        For i = 1 To coil.PRISAREN_ValidCircuits_Count
            Console.Write(" " & coil.PRISAREN_ValidCircuits(i))
        Next
        Console.WriteLine()
        Console.Write("ValidScCircuits:")
        For i = 1 To coil.PRISAREN_ValidScCircuits_Count
            Console.Write(" " & coil.PRISAREN_ValidScCircuits(i))
        Next
        Console.WriteLine()

        ' Execute returns 0 on success, -1 when the input check fails, or an error number such as
        ' 10002. Errors are listed in every case.
        Dim result As Integer = coil.PRISAREN_Execute()
        Console.WriteLine("Execute: " & result)
        For i = 1 To coil.PRISAREN_OutErrors_Count
            Console.WriteLine("  " & coil.PRISAREN_OutErrors(i))
        Next
        For slot = 1 To coil.PRISAREN_OutCount
            Console.WriteLine("Slot " & slot)
            For Each name As String In {"Rows", "FPI", "NCirc", "Qcoil", "Qcds", "LDB", "APD", "Wr", "DelPrcds", "DelPrCoil",
                                        "Trq20", "Prq20", "Trq10", "Prq10", "GLIDEi", "RTLDS", "ConnHG", "ConnLL", "ConnDL"}
                ' Each output is read late-bound as PRISAREN_Out plus the name, with the slot as
                ' its index.
                Console.WriteLine("  Out" & name & " = " & CallByName(coil, "PRISAREN_Out" & name, CallType.Get, slot))
            Next
            For Each line As String In {"HG", "LL", "DL"}
                ' Connection lists are counted per slot, and their entries are indexed from 0.
                Dim count As Integer = CallByName(coil, "PRISAREN_OutConn" & line & "ListCount", CallType.Get, slot)
                For i = 0 To count - 1
                    Console.WriteLine("  " & line & " line " & i & ": " &
                        CallByName(coil, "PRISAREN_OutConn" & line & "List", CallType.Get, slot, i) & " FPM " &
                        CallByName(coil, "PRISAREN_OutConn" & line & "FPM", CallType.Get, slot, i) & " DelT " &
                        CallByName(coil, "PRISAREN_OutConn" & line & "DelT", CallType.Get, slot, i))
                Next
            Next
        Next
        ' Execute's code becomes the exit code, so any failure gives a nonzero exit.
        Return result
    End Function
End Module
