''' <summary>
''' Walks one candidate through registration, an onsite interview booked for tomorrow at 10:00, and
''' a rated feedback, then prints the candidates, the interviewer's schedule, the average rating and
''' the history. Each ID is taken from element (0) of a search or schedule result, so each step
''' relies on the step before it having produced at least one match.
''' </summary>
Module Program
    Sub Main()
        Dim manager As New Sf0i()
        manager.RegisterCandidate("Emma Stone", "emma.stone@email.com", 4, "emma.pdf")
        ' The keyword matches part of the email just registered; an empty search result would make
        ' element (0) throw.
        Dim candidateID = manager.SearchCandidatesByKeyword("emma.stone")(0).ID

        manager.ScheduleInterview(candidateID, "INTV1002", Today.AddDays(1).AddHours(10), "Room 2", "Onsite")
        Dim sessionID = manager.GetInterviewerSchedule("INTV1002")(0).SessionID
        manager.SubmitFeedback(sessionID, "strong communication skills", 5)

        Console.WriteLine("Candidates:")
        For Each c In manager.GetAllCandidates()
            Console.WriteLine($"  {c.ID}  {c.Name}  {c.Email}  {c.Status}")
        Next
        Console.WriteLine("Schedule of INTV1002:")
        For Each i In manager.GetInterviewerSchedule("INTV1002")
            Console.WriteLine($"  {i.SessionID}  {i.CandidateID}  {i.StartTime}-{i.EndTime}  {i.Status}")
        Next
        Console.WriteLine($"Average rating: {manager.CalculateAverageRating()}")
        Console.WriteLine("History:")
        For Each line In manager.GetInterviewHistory()
            Console.WriteLine("  " & line)
        Next
    End Sub
End Module
