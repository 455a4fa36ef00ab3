Imports BriviLia

' Builds a clsCondenser the way the example program does: each "Name=Value" sets PRISAREN_Name,
' in order, after the settings of the plain R22 crossflow coil that the tests share.
Friend Module Coils
    Private ReadOnly BaseSettings() As String = {"TubeOD=5", "TubeMatl=copper", "TubeThickness=0.020",
        "FinMatl=aluminum", "FinThickness=0.006", "FIN_TYPE=W", "FinHeight=30", "FinLength=48", "Rows=2",
        "FPI=12", "EDB=95", "CFM=6000", "Ref=22", "VaporTemp=160", "CondTemp=120", "Circuits=8",
        "Conn_Tube=L", "CondFlow=0", "Choice=R"}

    Function Coil(ByVal ParamArray settings() As String) As clsCondenser
        Dim result As New clsCondenser
        Apply(result, BaseSettings.Concat(settings).ToArray())
        Return result
    End Function

    ' Sets each "Name=Value" on a clsCondenser that already exists, in order.
    Sub Apply(ByVal condenser As clsCondenser, ByVal ParamArray settings() As String)
        For Each setting As String In settings
            Dim pos As Integer = InStr(setting, "=")
            CallByName(condenser, "PRISAREN_" & Left(setting, pos - 1), CallType.Let, Mid(setting, pos + 1))
        Next
    End Sub

    Function Errors(ByVal condenser As clsCondenser) As String()
        Return Enumerable.Range(1, condenser.PRISAREN_OutErrors_Count).Select(Function(i) condenser.PRISAREN_OutErrors(i)).ToArray()
    End Function
End Module
