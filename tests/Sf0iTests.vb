Imports System.IO
Imports Xunit

Public Class Sf0iTests
    ''' <summary>
    ''' Builds a unique path in the temp folder from a new GUID in "N" format (32 hex digits, no
    ''' hyphens), so tests that write files never collide; the files are left behind afterwards.
    ''' </summary>
    Private Function TempFile() As String
        Return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".txt")
    End Function

    <Fact>
    Public Sub StartLoadsSampleDataAndRegistersCandidates()
        ' A new Sf0i already holds three sample candidates, so the one registered here lands at
        ' index 3 and starts as Pending.
        Dim sf As New Sf0i()
        Assert.Equal(3, CInt(sf.GetAllCandidates().Count))
        sf.RegisterCandidate("Ann Lee", "ann@x.com", 4, "ann.pdf")
        Dim all = sf.GetAllCandidates()
        Assert.Equal(4, CInt(all.Count))
        Dim c = sf.FindCandidateByID(all(3).ID)
        Assert.Equal("Ann Lee", CStr(c.Name))
        Assert.Equal("Pending", CStr(c.Status))
        ' An unknown ID is expected to return an object whose ID is Nothing, not Nothing itself;
        ' reading .ID off a Nothing result would throw instead.
        Assert.Null(sf.FindCandidateByID("CAND_none").ID)
    End Sub

    <Fact>
    Public Sub SearchMatchesNameOrEmailIgnoringCase()
        Dim sf As New Sf0i()
        ' Upper-case "JANE" finding a match shows the search ignores case, and a bare email
        ' fragment matches as well as a name.
        Dim byName = sf.SearchCandidatesByKeyword("JANE")
        Assert.Equal(1, CInt(byName.Count))
        Assert.Equal("Jane Smith", CStr(byName(0).Name))
        Dim byEmail = sf.SearchCandidatesByKeyword("robert.b@")
        Assert.Equal("Robert Brown", CStr(byEmail(0).Name))
    End Sub

    <Fact>
    Public Sub InterviewersAvailableAndFound()
        Dim sf As New Sf0i()
        ' Two sample interviewers count as available and INTV1003 is not among them, yet
        ' FindInterviewerByID still returns it, so lookup does not depend on availability.
        Dim available = sf.GetAvailableInterviewers()
        Assert.Equal(2, CInt(available.Count))
        For Each i In available
            Assert.NotEqual("INTV1003", CStr(i.ID))
        Next
        Assert.Equal("Sarah Lee", CStr(sf.FindInterviewerByID("INTV1003").Name))
        ' Adding an interviewer with the True flag raises the available count from 2 to 3.
        sf.AddInterviewer("INTV2000", "Tom Ray", "QA", True, 3)
        Assert.Equal("Tom Ray", CStr(sf.FindInterviewerByID("INTV2000").Name))
        Assert.Equal(3, CInt(sf.GetAvailableInterviewers().Count))
    End Sub

    <Fact>
    Public Sub CandidatesReportListsEveryCandidate()
        Dim sf As New Sf0i()
        Dim file = TempFile()
        ' The report must begin with its title and hold a "Name:" line for each sample candidate
        ' plus their experience levels.
        sf.ExportCandidatesReport(file)
        Dim text = IO.File.ReadAllText(file)
        Assert.StartsWith("Candidate Report", text)
        Assert.Contains("Name: John Doe", text)
        Assert.Contains("Name: Robert Brown", text)
        Assert.Contains("Experience Level: 5", text)
    End Sub

    <Fact>
    Public Sub ReportFileWritesOneLinePerProperty()
        Dim sf As New Sf0i()
        Dim file = TempFile()
        ' Each property is written on its own line as the name padded to 20 characters, then ": "
        ' and the value; a property left unset prints "[null]".
        sf.GenerateInterviewReportFile(New Sf0i.TimelineEntry With {.Message = "hello"}, file)
        Dim lines = IO.File.ReadAllLines(file)
        Assert.Contains("Message".PadRight(20) & ": hello", lines)
        Assert.Contains("Level".PadRight(20) & ": [null]", lines)
        ' Six lines in all are expected, so any change to the number of lines written breaks this
        ' count.
        Assert.Equal(3 + 3, lines.Length)
    End Sub

    <Fact>
    Public Sub ExportToXmlRoundTrips()
        Dim sf As New Sf0i()
        Dim timeline As New List(Of Sf0i.TimelineEntry)
        ' Level is passed as the string "Info" here and as the integer 2 in the timeline test, and
        ' each comes back as given.
        sf.UpdateInterviewTimeline(timeline, "first", "Info")
        Dim file = TempFile()
        sf.ExportToXML(timeline, file)
        ' The file is read with a serializer built for List(Of Sf0i.TimelineEntry), so ExportToXML
        ' must write that exact root type for the round trip to succeed.
        Dim serializer As New Xml.Serialization.XmlSerializer(GetType(List(Of Sf0i.TimelineEntry)))
        Using reader As New StreamReader(file)
            Dim back = CType(serializer.Deserialize(reader), List(Of Sf0i.TimelineEntry))
            Assert.Equal("first", back.Single().Message)
            Assert.Equal("Info", CStr(back.Single().Level))
        End Using
    End Sub

    <Fact>
    Public Sub WordCountScoreIsClampedFromOneToFive()
        Dim sf As New Sf0i()
        ' A phrase of three positive words scores 5; unknown words and a phrase of negative words
        ' both score 1, so the score never leaves 1 to 5.
        Assert.Equal(5, sf.GetWordCountScore("strong communication skills"))
        Assert.Equal(1, sf.GetWordCountScore("xyz qwerty"))
        Assert.Equal(1, sf.GetWordCountScore("poor communication skills"))
    End Sub

    <Fact>
    Public Sub TimelineAddsStampedEntry()
        Dim sf As New Sf0i()
        Dim timeline As New List(Of Sf0i.TimelineEntry)
        ' Now is read before and after the call, so the entry's Timestamp must fall between those
        ' two readings.
        Dim before = Now
        sf.UpdateInterviewTimeline(timeline, "called", 2)
        Assert.Equal("called", timeline.Single().Message)
        Assert.Equal(2, CInt(timeline.Single().Level))
        Assert.InRange(timeline.Single().Timestamp, before, Now)
    End Sub

    ''' <summary>
    ''' Reads a candidate's generated ID by position, which relies on GetAllCandidates keeping
    ''' registration order (indexes 0, 1 and 2 for the three samples).
    ''' </summary>
    Private Function CandidateID(sf As Sf0i, index As Integer) As String
        Return CStr(sf.GetAllCandidates()(index).ID)
    End Function

    <Fact>
    Public Sub ScheduleChecksIDsAndDailyLimit()
        Dim sf As New Sf0i()
        ' Bookings start two days ahead at 09:00; the session is expected to end 60 minutes later,
        ' so one hour is the default length.
        Dim day = Today.AddDays(2).AddHours(9)
        Dim john = CandidateID(sf, 0)
        sf.ScheduleInterview(john, "INTV1001", day, "Room 1", "Onsite")
        Dim sessions = sf.GetInterviewerSchedule("INTV1001")
        Assert.Equal(1, CInt(sessions.Count))
        Assert.Equal(john, CStr(sessions(0).CandidateID))
        Assert.Equal(day.AddMinutes(60), CDate(sessions(0).EndTime))
        Assert.Equal(1, sf.CountTotalInterviews())
        ' An unknown candidate ID or interviewer ID raises ArgumentException, and the total below
        ' shows that neither call added a session.
        Assert.Throws(Of ArgumentException)(Sub() sf.ScheduleInterview("CAND_none", "INTV1001", day, Nothing, Nothing))
        Assert.Throws(Of ArgumentException)(Sub() sf.ScheduleInterview(john, "INTV9999", day, Nothing, Nothing))
        ' Four more bookings from 10:00 to 13:00 make five on one day for this candidate and
        ' interviewer; a sixth at 15:00 raises InvalidOperationException.
        For offset = 1 To 4
            sf.ScheduleInterview(john, "INTV1001", day.AddHours(offset), Nothing, Nothing)
        Next
        Assert.Throws(Of InvalidOperationException)(Sub() sf.ScheduleInterview(john, "INTV1001", day.AddHours(6), Nothing, Nothing))
        sf.ScheduleInterview(john, "INTV1001", day.AddDays(1), Nothing, Nothing)
        ' 1 + 4 + 1 = 6: rejected calls add nothing, and the next day starts a fresh limit.
        Assert.Equal(6, sf.CountTotalInterviews())
        ' A booking with another interviewer raises the total to 7 but leaves INTV1001's schedule
        ' at 6.
        sf.ScheduleInterview(CandidateID(sf, 1), "INTV1002", day, Nothing, Nothing)
        Assert.Equal(7, sf.CountTotalInterviews())
        Assert.Equal(6, CInt(sf.GetInterviewerSchedule("INTV1001").Count))
    End Sub

    <Fact>
    Public Sub ScheduledCandidatesAreListedUntilCompleted()
        Dim sf As New Sf0i()
        Dim jane = CandidateID(sf, 1)
        ' Scheduling moves the candidate from Pending to Scheduled, and the candidate counts as
        ' waiting until feedback completes the session.
        sf.ScheduleInterview(jane, "INTV1002", Today.AddDays(1).AddHours(10), Nothing, Nothing)
        Dim waiting = sf.GetScheduledCandidatesWithoutCompletedInterview()
        Assert.Equal(1, CInt(waiting.Count))
        Assert.Equal(jane, CStr(waiting(0).ID))
        Assert.Equal("Scheduled", CStr(sf.FindCandidateByID(jane).Status))
    End Sub

    <Fact>
    Public Sub HistoryRecordsScheduling()
        Dim sf As New Sf0i()
        Dim jane = CandidateID(sf, 1)
        ' The single history line written for this booking must name the session, the candidate
        ' and the interviewer.
        Dim session = Book(sf, jane, "INTV1002", Today.AddDays(1).AddHours(10))
        Dim line = sf.GetInterviewHistory().Single()
        Assert.Contains(session, line)
        Assert.Contains(jane, line)
        Assert.Contains("INTV1002", line)
    End Sub

    ''' <summary>
    ''' Schedules a session, then finds its ID by matching StartTime to the requested time; it
    ''' returns Nothing if no session of that interviewer starts then.
    ''' </summary>
    Private Function Book(sf As Sf0i, candidate As String, interviewer As String, time As Date) As String
        sf.ScheduleInterview(candidate, interviewer, time, Nothing, Nothing)
        For Each session In sf.GetInterviewerSchedule(interviewer)
            If session.StartTime = time Then Return CStr(session.SessionID)
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub FeedbackCompletesSessionAndSetsOutcome()
        Dim sf As New Sf0i()
        Dim john = CandidateID(sf, 0), jane = CandidateID(sf, 1), robert = CandidateID(sf, 2)
        ' The first candidate gets sessions at 09:00 and 11:00 with two interviewers, and the
        ' other two get one session each; INTV1001 holds three bookings that day, within the daily
        ' limit.
        Dim day = Today.AddDays(1)
        Dim johnFirst = Book(sf, john, "INTV1001", day.AddHours(9))
        Dim johnSecond = Book(sf, john, "INTV1002", day.AddHours(11))
        Dim janeSession = Book(sf, jane, "INTV1001", day.AddHours(13))
        Dim robertSession = Book(sf, robert, "INTV1001", day.AddHours(15))

        ' Ratings 0 and 6 raise ArgumentOutOfRangeException, so valid ratings run from 1 to 5;
        ' with no feedback yet the average is 0.0, not an error.
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() sf.SubmitFeedback(johnFirst, "x", 0))
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() sf.SubmitFeedback(johnFirst, "x", 6))
        Assert.Equal(0, sf.CountFeedbacks(john))
        Assert.Equal(0.0, sf.CalculateAverageRating())

        ' One rating completes that session, but the candidate stays Scheduled while the second
        ' session is still open.
        sf.SubmitFeedback(johnFirst, "good", 5)
        Assert.Equal("Completed", CStr(sf.GetInterviewerSchedule("INTV1001")(0).Status))
        Assert.Equal("Scheduled", CStr(sf.FindCandidateByID(john).Status))
        sf.SubmitFeedback(johnSecond, "fine", 3)
        sf.SubmitFeedback(janeSession, "fine", 3)
        sf.SubmitFeedback(robertSession, "weak", 2)
        ' Expected outcomes: ratings 5 and 3 give Hired, a single 3 gives Waitlisted and a single
        ' 2 gives Rejected; after that, nobody is waiting.
        Assert.Equal("Hired", CStr(sf.FindCandidateByID(john).Status))
        Assert.Equal("Waitlisted", CStr(sf.FindCandidateByID(jane).Status))
        Assert.Equal("Rejected", CStr(sf.FindCandidateByID(robert).Status))
        Assert.Equal(0, CInt(sf.GetScheduledCandidatesWithoutCompletedInterview().Count))
        Assert.Equal(2, sf.CountFeedbacks(john))
        ' The overall average covers every feedback: (5 + 3 + 3 + 2) / 4 = 3.25.
        Assert.Equal(13 / 4, sf.CalculateAverageRating())
        Assert.Equal(2, CInt(sf.GetFeedbackForInterview(john).Count))

        ' Feedback for an unknown session is still counted: the average becomes (13 + 1) / 5 =
        ' 2.8, and no candidate's status changes.
        sf.SubmitFeedback("SESS_none", "lost", 1)
        Assert.Equal(14 / 5, sf.CalculateAverageRating())
        Assert.Equal("Rejected", CStr(sf.FindCandidateByID(robert).Status))
    End Sub

    <Fact>
    Public Sub FeedbackSummaryAveragesAndRanksWords()
        Dim sf As New Sf0i()
        Dim jane = CandidateID(sf, 1)
        ' Before any feedback exists, the summary reports NoFeedback.
        Assert.True(CBool(sf.GetFeedbackSummary(jane).NoFeedback))
        Dim first = Book(sf, jane, "INTV1001", Today.AddDays(1).AddHours(9))
        Dim second = Book(sf, jane, "INTV1002", Today.AddDays(1).AddHours(11))
        ' Ratings 2 and 5 average 3.5, which the summary flags as HighRated; the keywords list the
        ' word used twice first, then the rest in the order they first appear.
        sf.SubmitFeedback(first, "solid design skills", 2)
        sf.SubmitFeedback(second, "great design work", 5)
        Dim summary = sf.GetFeedbackSummary(jane)
        Assert.False(CBool(summary.NoFeedback))
        Assert.Equal(3.5, CDbl(summary.AverageRating))
        Assert.Equal(2, CInt(summary.FeedbackCount))
        Assert.True(CBool(summary.HighRated))
        Assert.Equal({"design", "solid", "skills", "great", "work"}, CType(summary.Keywords, List(Of String)))
    End Sub

    <Fact>
    Public Sub FilterKeepsCandidatesFromExperienceLevel()
        Dim sf As New Sf0i()
        ' A filter on ExperienceLevel 3 keeps two of the three samples, in their original order.
        Dim kept = sf.FilterCandidates(New Dictionary(Of String, Object) From {{"ExperienceLevel", 3}})
        Assert.Equal(2, CInt(kept.Count))
        Assert.Equal("John Doe", CStr(kept(0).Name))
        Assert.Equal("Jane Smith", CStr(kept(1).Name))
    End Sub

    <Fact>
    Public Async Function SuggestionsSkipBookedSlotsOverEveryDay() As Task
        Dim sf As New Sf0i()
        Dim day = Today.AddDays(1)
        ' INTV1001 is booked at 10:00 on the first day; with 60-minute slots the suggestions run
        ' on the hour from 09:00 to 16:00, so the first day offers 8 − 1 = 7 slots and the second
        ' offers 8, giving 15, the last being 16:00 on the second day.
        sf.ScheduleInterview(CandidateID(sf, 0), "INTV1001", day.AddHours(10), Nothing, Nothing)
        Dim slots = Await sf.AutoAssignInterviewers("INTV1001", {day, day.AddDays(1)}, 60)
        Assert.Contains(day.AddHours(9), slots)
        Assert.DoesNotContain(day.AddHours(10), slots)
        Assert.Contains(day.AddHours(11), slots)
        Assert.Contains(day.AddDays(1).AddHours(10), slots)
        Assert.Equal(day.AddDays(1).AddHours(16), slots.Last())
        Assert.Equal(7 + 8, slots.Count)
    End Function

    <Fact>
    Public Sub InvitationsScheduleCandidatesWhileInterviewersCanTakeThem()
        Dim sf As New Sf0i()
        Dim time = Today.AddDays(1).AddHours(14)
        ' Clearing this list is expected to leave later calls unaffected; inviting with no
        ' interviewers books nothing and leaves candidates Pending.
        Dim noInterviewers = sf.GetAvailableInterviewers()
        noInterviewers.Clear()
        sf.SendInterviewInvitation(sf.GetAllCandidates(), noInterviewers, time)
        Assert.Equal(0, sf.CountTotalInterviews())
        Assert.Equal("Pending", CStr(sf.FindCandidateByID(CandidateID(sf, 0)).Status))

        ' With two available interviewers, the first two candidates are booked for the same time
        ' and the third stays Pending, so one candidate goes to each interviewer.
        sf.SendInterviewInvitation(sf.GetAllCandidates(), sf.GetAvailableInterviewers(), time)
        Assert.Equal(2, sf.CountTotalInterviews())
        Assert.Equal("Scheduled", CStr(sf.FindCandidateByID(CandidateID(sf, 0)).Status))
        Assert.Equal("Scheduled", CStr(sf.FindCandidateByID(CandidateID(sf, 1)).Status))
        Assert.Equal("Pending", CStr(sf.FindCandidateByID(CandidateID(sf, 2)).Status))

        ' Five bookings with each interviewer between 09:00 and 13:59 fill both daily limits, so
        ' the new candidate invited for 14:00 that day stays Pending.
        Dim fullDay = time.AddDays(1)
        For offset = 1 To 5
            sf.ScheduleInterview(CandidateID(sf, 0), "INTV1001", fullDay.AddHours(-offset), Nothing, Nothing)
            sf.ScheduleInterview(CandidateID(sf, 0), "INTV1002", fullDay.AddMinutes(-offset), Nothing, Nothing)
        Next
        sf.RegisterCandidate("Ann Lee", "ann@x.com", 4, "ann.pdf")
        sf.SendInterviewInvitation(sf.SearchCandidatesByKeyword("ann@x.com"), sf.GetAvailableInterviewers(), fullDay)
        Assert.Equal("Pending", CStr(sf.FindCandidateByID(CandidateID(sf, 3)).Status))
    End Sub

    <Fact>
    Public Async Function ResultMailArrivesAsHtml() As Task
        ' SF0I_MAILDIR must be set, as tests/run.sh does, and the test reads the only file in its
        ' "new" subfolder, so that folder must start empty or Single() throws.
        Dim maildir = Environment.GetEnvironmentVariable("SF0I_MAILDIR")
        Assert.False(String.IsNullOrEmpty(maildir), "run the tests with tests/run.sh")
        Dim sf As New Sf0i()
        Await sf.SendInterviewResult("jane.smith@email.com", "Interview result", "<p>You are <b>hired</b>.</p>")
        Dim mail = IO.File.ReadAllText(Directory.GetFiles(Path.Combine(maildir, "new")).Single())
        Assert.Contains("To: jane.smith@email.com", mail)
        Assert.Contains("Subject: Interview result", mail)
        ' The message must carry To and Subject headers and an HTML content type, with the body
        ' markup left unchanged.
        Assert.Contains("Content-Type: text/html", mail)
        Assert.Contains("<b>hired</b>", mail)
    End Function
End Class
