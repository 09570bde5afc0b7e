Imports System.IO
Imports Xunit

' The library reports through the console, so tests that read it run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module ConsoleOutput
    ' Runs the action and returns what it wrote to the console.
    Function Capture(action As Action) As String
        Dim original As TextWriter = Console.Out
        Dim writer As New StringWriter()
        Console.SetOut(writer)
        Try
            action()
        Finally
            Console.SetOut(original)
        End Try
        Return writer.ToString()
    End Function
End Module
