' Stand-in for the outside programs the re-validation and ADP jobs start and that can't be had: the
' return validator (TFiles.exe of the validator install) and the ADP designer (Designer.exe). A plain
' program: it notes the arguments it was started with, one line, in "<its own path>.log", and ends.
Module ValidatorStandIn
    Function Main(args As String()) As Integer
        IO.File.AppendAllText(Reflection.Assembly.GetEntryAssembly().Location & ".log", String.Join(" ", args) & vbLf)
        Return 0
    End Function
End Module
