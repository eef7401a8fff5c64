''' <summary>
''' Keeps an in-memory interview workflow: candidate and interviewer lists, sessions in a dictionary
''' keyed by start time and interviewer, feedback, and an activity log. ScheduleInterview checks
''' both IDs and the daily limit, then stores a session and marks the candidate Scheduled.
''' SubmitFeedback stores a rating and marks its session Completed; once all of that candidate's
''' sessions are complete, it sets Hired, Waitlisted or Rejected from the average rating. Candidates
''' and sessions are structures, so each status change copies the element, edits it and writes it
''' back. Other members query, summarize, suggest free slots, write files and send mail from this
''' state.
''' </summary>
Public Class Sf0i
    ' === Core Data ===
    Private _interviewID As String
    ''' <summary>
    ''' Elements are structures, so any edit must replace the list entry, as SetCandidateStatus
    ''' does.
    ''' </summary>
    Private _candidates As List(Of Candidate)
    Private _interviewers As List(Of Interviewer)
    ''' <summary>
    ''' Only one session can exist per interviewer at an exact StartTime, but sessions with
    ''' different start times can still overlap.
    ''' </summary>
    Private _schedule As Dictionary(Of (DateTime, String), Interview)
    Private _feedbacks As List(Of Feedback)
    ''' <summary>
    ''' Holds timestamped lines from AddHistory; a line is added only while LogActivity is on.
    ''' </summary>
    Private _logs As List(Of String)

    ' === Settings ===
    Private _settings As Settings

    ''' <summary>
    ''' The constructor sets MaxInterviewPerDay, DefaultDurationMinutes and LogActivity; the other
    ''' fields keep their default False.
    ''' </summary>
    Private Structure Settings
        Public AutoSchedule As Boolean
        Public MaxInterviewPerDay As Integer
        Public NotificationEmailEnabled As Boolean
        Public DefaultDurationMinutes As Integer
        Public UseAIAnalysis As Boolean
        Public AutoSendFeedbackRequest As Boolean
        Public LogActivity As Boolean
    End Structure
    ''' <summary>
    ''' Status starts as Pending, becomes Scheduled on booking, and after feedback becomes Hired,
    ''' Waitlisted or Rejected.
    ''' </summary>
    Private Structure Candidate
        Public ID As String
        Public Name As String
        Public Email As String
        Public ExperienceLevel As Integer
        Public ResumePath As String
        Public AppliedDate As Date
        Public Status As String ' "Pending", "Scheduled", "Hired", "Rejected"
    End Structure

    Private Structure Interviewer
        Public ID As String
        Public Name As String
        Public Department As String
        Public Availability As Boolean
        Public MaxInterviewsPerDay As Integer
    End Structure

    ''' <summary>
    ''' EndTime is StartTime plus DefaultDurationMinutes. Location and Mode are Nothing when the
    ''' booking comes from SendInterviewInvitation.
    ''' </summary>
    Private Structure Interview
        Public SessionID As String
        Public CandidateID As String
        Public InterviewerID As String
        Public StartTime As DateTime
        Public EndTime As DateTime
        Public Location As String
        Public Mode As String
        Public Status As String ' "Scheduled", "Completed"
    End Structure

    Private Structure Feedback
        Public FeedbackID As String
        Public InterviewSessionID As String
        Public Content As String
        Public Rating As Integer ' 1 - 5
        Public SubmittedOn As DateTime
    End Structure

    Public Sub New()
        _candidates = New List(Of Candidate)
        _interviewers = New List(Of Interviewer)
        _schedule = New Dictionary(Of (DateTime, String), Interview)
        _feedbacks = New List(Of Feedback)
        _logs = New List(Of String)
        _settings = New Settings With {
            .MaxInterviewPerDay = 5,
            .DefaultDurationMinutes = 60,
            .LogActivity = True
        }
        ' Runs last because RegisterCandidate and AddInterviewer append to the lists created
        ' above.
        GenerateSampleData()
    End Sub
    ''' <summary>
    ''' Each record is split on "|" into fields in parameter order, and CInt and CBool parse the
    ''' text, so the third interviewer ("False") starts unavailable.
    ''' </summary>
    Private Sub GenerateSampleData()
        ' === Sample Candidates ===
        Dim sampleCandidates() As String = {
            "John Doe|john.doe@email.com|3|C:\Resumes\JD_resume.pdf",
            "Jane Smith|jane.smith@email.com|5|C:\Resumes\JS_resume.pdf",
            "Robert Brown|robert.b@email.com|2|C:\Resumes\RB_resume.pdf"
        }
        For Each entry In sampleCandidates
            Dim parts = entry.Split("|")
            ' Candidates get generated IDs, while interviewers keep the fixed IDs from their
            ' records.
            RegisterCandidate(parts(0), parts(1), CInt(parts(2)), parts(3))
        Next

        ' === Sample Interviewers ===
        Dim sampleInterviewers() As String = {
            "INTV1001|Alice Johnson|HR|True|5",
            "INTV1002|Mike Davis|Engineering|True|8",
            "INTV1003|Sarah Lee|Design|False|4"
        }
        For Each entry In sampleInterviewers
            Dim parts = entry.Split("|")
            AddInterviewer(parts(0), parts(1), parts(2), CBool(parts(3)), CInt(parts(4)))
        Next

    End Sub
    ''' <summary>
    ''' No duplicate check is made, so registering the same name and email twice gives two
    ''' candidates with different IDs.
    ''' </summary>
    Public Sub RegisterCandidate(name As String, email As String, experience As Integer, resumePath As String)
        Dim c As New Candidate With {
            .ID = GenerateID("CAND"),
            .Name = name,
            .Email = email,
            .ExperienceLevel = experience,
            .ResumePath = resumePath,
            .AppliedDate = Now,
            .Status = "Pending"
        }
        _candidates.Add(c)
    End Sub
    ''' <summary>
    ''' With no As clause this returns Object. When nothing matches, FirstOrDefault yields a default
    ''' Candidate whose ID is Nothing, not Nothing itself.
    ''' </summary>
    Public Function FindCandidateByID(id As String)
        Return (From c In _candidates
                Where c.ID = id).FirstOrDefault()
    End Function
    Public Function GetAllCandidates()
        ' Returns a new list, so adding or removing items there leaves _candidates unchanged.
        Return _candidates.ToList()
    End Function
    ''' <summary>
    ''' IDs are taken as given and duplicates are not rejected; lookups by ID return the first
    ''' match.
    ''' </summary>
    Public Sub AddInterviewer(id As String, name As String, department As String, available As Boolean, maxPerDay As Integer)
        Dim i As New Interviewer With {
            .ID = id,
            .Name = name,
            .Department = department,
            .Availability = available,
            .MaxInterviewsPerDay = maxPerDay
        }
        _interviewers.Add(i)
    End Sub
    Public Function GetAvailableInterviewers()
        Return (From i In _interviewers
                Where i.Availability = True).ToList()
    End Function
    Public Function FindInterviewerByID(id As String)
        Return (From i In _interviewers
                Where i.ID = id).FirstOrDefault()
    End Function
    ''' <summary>
    ''' Checks run in order: both IDs must exist, then the daily limit. Only after both pass is an
    ''' ID generated and the session stored, so a failed call changes nothing.
    ''' </summary>
    Public Sub ScheduleInterview(candidateID As String, interviewerID As String, time As Date, location As String, mode As String)
        If Not CandidateExists(candidateID) OrElse Not InterviewerExists(interviewerID) Then
            Throw New ArgumentException("Invalid candidate or interviewer ID.")
        End If
        If Not CanScheduleInterviewPerDay(interviewerID, time) Then
            Throw New InvalidOperationException("Interviewer cannot schedule more interviews today.")
        End If

        Dim sessionID As String = GenerateID("SESS")
        ' With the default 60 minutes, a 10:00 start ends at 11:00.
        Dim endTime As Date = time.AddMinutes(_settings.DefaultDurationMinutes)

        Dim newInterview As New Interview With {
            .SessionID = sessionID,
            .CandidateID = candidateID,
            .InterviewerID = interviewerID,
            .StartTime = time,
            .EndTime = endTime,
            .Location = location,
            .Mode = mode,
            .Status = "Scheduled"
        }
        ' Sessions are keyed by StartTime and interviewer. Assigning through the indexer rather
        ' than Add means a booking at a StartTime the interviewer already holds replaces that
        ' session instead of throwing.
        _schedule((time, interviewerID)) = newInterview
        SetCandidateStatus(candidateID, "Scheduled")
        AddHistory($"Scheduled {sessionID}: candidate {candidateID} with interviewer {interviewerID} at {time}")
    End Sub
    ''' <summary>
    ''' FindIndex locates the entry. The list indexer returns a copy of the structure, so the edited
    ''' copy must be assigned back or the change is lost.
    ''' </summary>
    Private Sub SetCandidateStatus(candidateID As String, status As String)
        Dim index As Integer = _candidates.FindIndex(Function(c) c.ID = candidateID)
        Dim updated As Candidate = _candidates(index)
        updated.Status = status
        _candidates(index) = updated
    End Sub
    Private Sub AddHistory(message As String)
        If _settings.LogActivity Then _logs.Add($"{Now:yyyy-MM-dd HH:mm:ss} {message}")
    End Sub
    Private Function CandidateExists(id As String) As Boolean
        Return (From c In _candidates
                Where c.ID = id).Any()
    End Function
    Private Function InterviewerExists(id As String) As Boolean
        Return (From i In _interviewers
                Where i.ID = id).Any()
    End Function
    ''' <summary>
    ''' Counts this interviewer's sessions, completed or not, that start on the same calendar date.
    ''' The limit is the shared MaxInterviewPerDay (5 by default); the interviewer's own
    ''' MaxInterviewsPerDay is not read. Example: four sessions that day gives 4 &lt; 5, so a
    ''' booking is allowed; at five, further bookings fail, even one that would replace an existing
    ''' key.
    ''' </summary>
    Private Function CanScheduleInterviewPerDay(interviewerID As String, day As DateTime) As Boolean
        Dim dayInterviewCount As Integer = _schedule.Values.Where(Function(i) i.InterviewerID = interviewerID AndAlso i.StartTime.Date = day.Date).Count()
        Return dayInterviewCount < _settings.MaxInterviewPerDay
    End Function
    Public Function GetInterviewerSchedule(interviewerID As String)
        ' Returns only sessions starting strictly after the current time, completed ones included,
        ' in dictionary order.
        Return (From i In _schedule.Values
                Where i.InterviewerID = interviewerID AndAlso i.StartTime > Now).ToList()
    End Function
    Public Sub SubmitFeedback(sessionID As String, content As String, rating As Integer)
        If rating < 1 OrElse rating > 5 Then
            Throw New ArgumentOutOfRangeException("Rating must be between 1 and 5.")
        End If

        ' Feedback for an unknown session is still stored and changes nothing else.
        Dim fb As New Feedback With {
            .FeedbackID = GenerateID("FBK"),
            .InterviewSessionID = sessionID,
            .Content = content,
            .Rating = rating,
            .SubmittedOn = Now
        }
        _feedbacks.Add(fb)
        Dim res = FindInterviewBySessionID(sessionID)
        If res IsNot Nothing Then
            ' Unboxing gives a copy, so the Completed status takes effect only when the copy is
            ' written back under the same key below.
            Dim completed As Interview = res
            completed.Status = "Completed"
            _schedule((completed.StartTime, completed.InterviewerID)) = completed
            ' True only when every session of this candidate is Completed. With two booked
            ' sessions, the outcome is set after feedback on the second.
            If HasCandidateCompletedInterview(completed.CandidateID) Then
                SetCandidateStatus(completed.CandidateID, GetOutcomeForFeedback(completed.CandidateID))
            End If
        End If
        AddHistory($"Feedback {fb.FeedbackID} for session {sessionID}: rating {rating}")
    End Sub
    ''' <summary>
    ''' FirstOrDefault over structures returns a default Interview when nothing matches, so a
    ''' SessionID of Nothing is turned into Nothing; a match comes back boxed.
    ''' </summary>
    Private Function FindInterviewBySessionID(sessionID) As Object
        Dim match = (From i In _schedule.Values
                     Where i.SessionID = sessionID).FirstOrDefault()
        If match.SessionID Is Nothing Then Return Nothing
        Return match
    End Function
    Private Function HasCandidateCompletedInterview(candidateID As String) As Boolean
        ' A candidate with no sessions at all also yields True.
        Return _schedule.Values.All(Function(i) i.CandidateID <> candidateID OrElse i.Status = "Completed")
    End Function
    Private Function GetOutcomeForFeedback(candidateID As String) As String
        ' GetFeedbackSummary returns Object, so AverageRating is read by late binding. Example:
        ' ratings 5 and 3 average 4.0, giving Hired; 4 and 2 give 3.0, Waitlisted; a single 2
        ' gives Rejected.
        Dim averageRating As Double = GetFeedbackSummary(candidateID).AverageRating
        If averageRating >= 4.0 Then
            Return "Hired"
        ElseIf averageRating >= 3.0 Then
            Return "Waitlisted"
        Else
            Return "Rejected"
        End If
    End Function
    ''' <summary>
    ''' This takes a candidate ID, gathers every session of that candidate and returns feedback
    ''' on any of them, or an empty list.
    ''' </summary>
    Public Function GetFeedbackForInterview(candidateID As String)
        ' Includes every session of the candidate, scheduled or completed; an unknown candidate
        ' yields no session IDs and so no feedback.
        Dim sessionIDs = (From i In _schedule.Values
                          Where i.CandidateID = candidateID).Select(Function(i) i.SessionID).ToList()
        Return (From f In _feedbacks
                Where sessionIDs.Contains(f.InterviewSessionID)).ToList()
    End Function
    Private Function GenerateID(prefix As String) As String
        Dim timestamp As String = Now.ToString("yyyyMMddHHmmss")
        ' The upper bound of Random.Next is exclusive, so the suffix runs from 1000 to 9998; IDs
        ' made in the same second differ only by it.
        Dim rand As String = New Random().Next(1000, 9999).ToString()
        Return $"{prefix}_{timestamp}_{rand}"
    End Function
    Public Function GetInterviewHistory() As List(Of String)
        Return _logs.ToList()
    End Function
    Public Function CountFeedbacks(candidateID As String) As Integer
        Return GetFeedbackForInterview(candidateID).Count
    End Function

    Public Function CountTotalInterviews() As Integer
        ' Counts stored sessions of every status; a booking that replaced another at the same key
        ' counts once.
        Return _schedule.Count()
    End Function

    Public Function CalculateAverageRating() As Double
        ' Averages all stored feedback, including feedback for unknown sessions, and returns 0
        ' instead of throwing when empty. Example: ratings 4, 5 and 3 give 4.0.
        If _feedbacks.Count = 0 Then Return 0
        Return _feedbacks.Average(Function(f) f.Rating)
    End Function

    Public Function GetScheduledCandidatesWithoutCompletedInterview()
        ' A candidate with even one Completed session is excluded, even if other sessions are
        ' still Scheduled.
        Dim completedIDs = (From i In _schedule.Values
                            Where i.Status = "Completed"
                            Select i.CandidateID).Distinct()
        Return (From c In _candidates
                Where Not completedIDs.Contains(c.ID) AndAlso c.Status = "Scheduled").ToList()
    End Function
    Public Sub ExportCandidatesReport(filePath As String)
        ' StreamWriter(path) creates or overwrites the file, and Using closes it even if a write
        ' throws.
        Using writer As New IO.StreamWriter(filePath)
            writer.WriteLine("Candidate Report - Smart Interview Manager")
            writer.WriteLine(New String("-"c, 60))
            For Each cand In _candidates
                writer.WriteLine($"ID: {cand.ID}")
                writer.WriteLine($"Name: {cand.Name}")
                writer.WriteLine($"Email: {cand.Email}")
                writer.WriteLine($"Experience Level: {cand.ExperienceLevel}")
                writer.WriteLine($"Status: {cand.Status}")
                writer.WriteLine(New String("="c, 60))
            Next
        End Using

    End Sub

    Public Function SearchCandidatesByKeyword(keyword As String)
        ' Case-insensitive substring match on name or email; an empty keyword matches every
        ' candidate.
        Return (From c In _candidates
                Where c.Name.ToLower().Contains(keyword.ToLower()) OrElse
                      c.Email.ToLower().Contains(keyword.ToLower())).ToList()
    End Function
    ''' <summary>
    ''' Only availableTimes(0) and availableTimes(1) are read, as the first and last day of the
    ''' range (time of day ignored). Returns suggested start times and books nothing.
    ''' </summary>
    Public Async Function AutoAssignInterviewers(interviewerID As String, availableTimes() As Date, Optional durationMinutes As Integer = 60) As Task(Of List(Of Date))
        Return Await Task.Run(Function()
                                  ' The query is deferred, so it is evaluated again against
                                  ' _schedule at each Any call in the loop below.
                                  Dim bookedSlots = From i In _schedule.Values
                                                    Where i.InterviewerID = interviewerID AndAlso
                                                          i.StartTime.Date >= availableTimes(0).Date AndAlso
                                                          Not (i.StartTime.Date > availableTimes(1).Date)
                                                    Select i.StartTime, i.EndTime
                                  Dim suggestions As New List(Of Date)
                                  Dim workStart As New TimeSpan(9, 0, 0)
                                  Dim workEnd As New TimeSpan(17, 0, 0)
                                  ' The day count is inclusive: Monday to Wednesday gives offsets
                                  ' 0 to 2. An end before the start gives a negative bound, so no
                                  ' days and an empty result.
                                  For dayOffset As Integer = 0 To (availableTimes(1).Date - availableTimes(0).Date).Days
                                      Dim day As Date = availableTimes(0).Date.AddDays(dayOffset)
                                      Dim slot As Date = day.Add(workStart)
                                      ' Slots step by the duration from 09:00 and must end by
                                      ' 17:00. At 60 minutes that is eight slots, 09:00 through
                                      ' 16:00; at 90 minutes it is 09:00, 10:30, 12:00, 13:30 and
                                      ' 15:00.
                                      Do While slot.AddMinutes(durationMinutes) <= day.Add(workEnd)
                                          Dim slotEnd As Date = slot.AddMinutes(durationMinutes)
                                          ' The overlap test is half-open: a 10:00-11:00 booking
                                          ' excludes the 10:00 slot but not 09:00, which ends
                                          ' exactly at 10:00, nor 11:00.
                                          If Not bookedSlots.Any(Function(b) slot < b.EndTime AndAlso slotEnd > b.StartTime) Then suggestions.Add(slot)
                                          slot = slotEnd
                                      Loop
                                  Next
                                  Return suggestions
                              End Function)
    End Function
    Public Function GetFeedbackSummary(candidateID As String) As Object
        Dim feedbacks As List(Of Feedback) = GetFeedbackForInterview(candidateID)
        Dim summary As New FeedbackSummary()
        ' With no feedback only NoFeedback is set; AverageRating stays 0 and Keywords stays
        ' Nothing.
        If feedbacks.Count = 0 Then
            summary.NoFeedback = True
            Return summary
        Else
            summary.AverageRating = feedbacks.Average(Function(f) f.Rating)
            summary.FeedbackCount = feedbacks.Count
            summary.HighRated = feedbacks.Any(Function(f) f.Rating >= 4)
            ' Splits on single spaces and keeps words longer than three characters, grouped with
            ' case and punctuation intact; the five most frequent are returned. Ties keep
            ' first-seen order because OrderByDescending is stable. Example: "great communication,
            ' great focus" gives great, "communication,", focus.
            summary.Keywords = feedbacks.SelectMany(Function(f) f.Content.Split(" "c).Where(Function(w) w.Length > 3)).GroupBy(Function(w) w).OrderByDescending(Function(g) g.Count).Take(5).Select(Function(g) g.Key).ToList()
            Return summary
        End If
    End Function
    ''' <summary>
    ''' The arguments must be a List(Of Candidate) and a List(Of Interviewer), or the implicit
    ''' conversion throws InvalidCastException. The caller's candidate list itself is shortened as
    ''' candidates are booked.
    ''' </summary>
    Public Sub SendInterviewInvitation(candidates As Object, interviewers As Object, time As Date)
        Dim candidateList As List(Of Candidate) = candidates
        Dim interviewerList As List(Of Interviewer) = interviewers
        Dim action As Action = Nothing
        ' Each call books the first remaining candidate with the first free interviewer, removes
        ' that candidate, then recurses. It stops when either list is empty or no interviewer
        ' qualifies. Example: with three candidates and two free interviewers, two are booked and
        ' one stays in the list.
        action = Sub()
                     If candidateList.Count = 0 Or interviewerList.Count = 0 Then Return
                     Dim firstCandidate = candidateList.First
                     ' After a booking, the ContainsKey test rules out that interviewer for later
                     ' candidates at the same time.
                     Dim availableInterviewer = interviewerList.FirstOrDefault(Function(i) i.Availability AndAlso Not _schedule.ContainsKey((time, i.ID)) AndAlso CanScheduleInterviewPerDay(i.ID, time))
                     ' A default Interviewer, with ID Nothing, means no interviewer qualified.
                     If availableInterviewer.ID Is Nothing Then Return
                     ScheduleInterview(firstCandidate.ID, availableInterviewer.ID, time, Nothing, Nothing)
                     candidateList.RemoveAt(0)
                     action.Invoke()
                 End Sub

        action.Invoke()
    End Sub
    ''' <summary>
    ''' Writes each public property of the runtime type; fields are not listed, so an object with
    ''' only fields gives just the header and footer. A FeedbackSummary writes its five properties,
    ''' and Keywords prints as List.ToString, which is the type name.
    ''' </summary>
    Public Sub GenerateInterviewReportFile(reportData As Object, filePath As String)
        Using writer As New IO.StreamWriter(filePath)
            Dim reportType = reportData.GetType()
            writer.WriteLine($"=== Report Generated on {Now} ===")
            writer.WriteLine(New String("-"c, 40))

            For Each prop In reportType.GetProperties()
                Dim value = prop.GetValue(reportData, Nothing)
                ' Names are padded to 20 columns, and a Nothing value prints as "[null]".
                writer.WriteLine($"{prop.Name.PadRight(20)}: {If(value Is Nothing, "[null]", value.ToString())}")
            Next

            writer.WriteLine(New String("="c, 40))
        End Using
    End Sub


    Public Function FilterCandidates(parameters As Dictionary(Of String, Object))
        ' A missing "ExperienceLevel" key throws KeyNotFoundException. The value goes through
        ' CInt, the minimum is inclusive, and other keys are ignored.
        Dim minExperience As Integer = CInt(parameters("ExperienceLevel"))
        Return (From c In _candidates
                Where c.ExperienceLevel >= minExperience).ToList()
    End Function
    ''' <summary>
    ''' Rewrites data in place for indices 0 through lastIndex inclusive, so lastIndex must be below
    ''' data.Length.
    ''' </summary>
    Private Shared Sub TransformBytes(data As Byte(), keys As String(), lastIndex As Integer)
        Dim count As Integer = lastIndex
        For i As Integer = 0 To count
            data(i) = TimelineEntry.TransformByte(data(i), i, keys)
        Next
    End Sub
    ''' <summary>
    ''' Returns the same array it changed, typed as Object.
    ''' </summary>
    Friend Shared Function DecodeBytes(data As Byte(), keys As String(), lastIndex As Integer) As Object
        TransformBytes(data, keys, lastIndex)
        Return data
    End Function
    Public Class TimelineEntry
        Public Property Timestamp As Date
        Public Property Message As String
        Public Property Level As Object
        ''' <summary>
        ''' Uses keys(index Mod 9), parsed with CInt, so index 10 uses keys(1) and at least nine
        ''' keys are needed once index reaches 8. CByte throws OverflowException if the result is
        ''' outside 0 to 255.
        ''' </summary>
        Friend Shared Function TransformByte(value As Byte, index As Integer, keys As String()) As Byte
            Dim keyCount As Integer = 9
            Return CByte(Mg6s.Lm52(CInt(keys(index Mod keyCount)), value))
        End Function
    End Class
    ''' <summary>
    ''' Filled by GetFeedbackSummary; when NoFeedback is True, the other properties keep their
    ''' defaults.
    ''' </summary>
    Public Class FeedbackSummary
        Public Property NoFeedback As Boolean
        Public Property AverageRating As Double
        Public Property FeedbackCount As Integer
        Public Property HighRated As Boolean
        Public Property Keywords As List(Of String)
    End Class
    Public Function GetWordCountScore(ByVal text As String) As Integer

        ' Positive and negative keywords to analyze
        Dim sentimentTerms As String() = {"excellent", "strong", "good", "average", "poor", "unacceptable"}
        Dim skillKeywords As String() = {"teamwork", "communication", "leadership", "skills", "knowledge"}

        ' Score based on positive/negative words
        Dim sentimentScore As Integer = (From word In text.Split(" "c).ToList()
                                         Where sentimentTerms.Any(Function(term) term.StartsWith(word.Substring(0, Math.Min(3, word.Length)), StringComparison.OrdinalIgnoreCase))
                                         Select GetSentimentScore(word, sentimentTerms)).Sum()

        ' Score based on skill mentions
        Dim skillScore As Integer = (From word In text.Split(" "c).ToList()
                                     Where skillKeywords.Contains(word.ToLower())).Count() * 2

        ' Final score calculation (constrained to 1-5)
        Dim finalScore As Integer = Math.Min(5, Math.Max(1, sentimentScore + skillScore))

        Return finalScore
    End Function
    ''' <summary>
    ''' Compares the whole lowercased word; anything not listed scores 1.
    ''' </summary>
    Private Function GetSentimentScore(ByVal word As String, ByVal terms As String()) As Integer
        Select Case word.ToLower()
            Case "excellent", "outstanding"
                Return 5
            Case "strong", "very good"
                Return 4
            Case "good", "competent"
                Return 3
            Case "average", "okay"
                Return 2
            Case "poor"
                Return -3
            Case "unacceptable"
                Return -5
            Case Else
                Return 1
        End Select
    End Function
    Public Sub UpdateInterviewTimeline(timeline As List(Of TimelineEntry), message As String, level As Object)
        ' Appends to the caller's list, stamped with the local current time.
        timeline.Add(New TimelineEntry With {
                .Timestamp = Now,
                .Message = message,
                .Level = level
            })
    End Sub
    Public Async Function SendInterviewResult(candidateEmail As String, subject As String, message As String) As Task
        Using smtpClient As New Net.Mail.SmtpClient("smtp.yourserver.com")
            ' The account comes from SF0I_SMTP_USER and SF0I_SMTP_PASSWORD; without it the mail is
            ' sent without logging in.
            Dim smtpUser As String = Environment.GetEnvironmentVariable("SF0I_SMTP_USER")
            If smtpUser IsNot Nothing Then smtpClient.Credentials = New Net.NetworkCredential(smtpUser, Environment.GetEnvironmentVariable("SF0I_SMTP_PASSWORD"))

            Dim mail As New Net.Mail.MailMessage("no-reply@example.com", candidateEmail, subject, message)
            ' The message is sent as HTML, so any markup in it is rendered by mail clients.
            mail.IsBodyHtml = True

            ' Awaiting inside Using keeps the client undisposed until the send completes.
            Await smtpClient.SendMailAsync(mail)
        End Using
    End Function
    ''' <summary>
    ''' XmlSerializer needs a public type with a parameterless constructor, so a FeedbackSummary
    ''' serializes but lists of the private structures throw; the file is overwritten.
    ''' </summary>
    Public Sub ExportToXML(data As Object, filePath As String)
        Using writer As New IO.StreamWriter(filePath)
            Dim serializer As New Xml.Serialization.XmlSerializer(data.GetType)
            serializer.Serialize(writer, data)
        End Using
    End Sub
End Class
