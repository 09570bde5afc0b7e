' A short caller of the d3ZY library: keeps a few tasks and uses two helpers.
Imports d3ZY

Module Program
    Sub Main()
        Dim keeper As New Pk18Az()
        keeper.AddTask("Write the weekly report")
        keeper.AddTask("Call Bob about the report")
        keeper.AddTask("Book the meeting room")
        keeper.DisplayAllTasks()

        Console.WriteLine("Tasks about the report: " & String.Join("; ", keeper.SearchTasks("report")))
        keeper.LogCommunication("Sent the agenda to the team")
        Console.WriteLine(keeper.GenerateTaskReport())

        Console.WriteLine("Levenshtein distance kitten/sitting: " & keeper.CalculateLevenshteinDistance("kitten", "sitting"))
        Console.WriteLine("Title case: " & keeper.ConvertToTitleCase("the quick brown fox"))
    End Sub
End Module
