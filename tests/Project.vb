<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Opens project/ in the host's start and types commands, as a user would.</summary>
Module Project
    Public ReadOnly Folder As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../project"))

    ''' <summary>Returns what the host printed.</summary>
    Function Open(ParamArray commands As String()) As String
        Dim output As New StringWriter
        Console.SetOut(output)
        Host.Open(Folder)
        For Each typed In commands
            Host.Run(typed)
        Next
        Return output.ToString()
    End Function

    Function Current(table As String) As Row
        Return GlobalProperties.Tables(table).Current
    End Function
End Module
