' What the Nursing Notes page does, through the running site on an empty database (test.sh).
Public Class NursingNotesTests

    ''' <summary>
    ''' ASP.NET takes the posting control from __EVENTTARGET. Setting this field to a button's name
    ''' posts the form as if that button was used.
    ''' </summary>
    Private Const Save As String = "__EVENTTARGET"

    ''' <summary>
    ''' xUnit builds a new instance for each test. INSERT OR IGNORE lets this setup run repeatedly
    ''' on the same database.
    ''' </summary>
    Public Sub New()
        Site.Query("INSERT OR IGNORE INTO NurseStation VALUES ('TS1', 'Test Station', 12)")
        Site.Query("INSERT OR IGNORE INTO Users VALUES ('T1', 'Tess Nurse'), ('T2', 'Other Nurse')")
    End Sub

    ' A patient with an admission at station TS1 (entry limit 12 hours); returns the page's query string.
    Private Shared Function Admit(patient As String, Optional precaution As String = "N") As String
        ' A date of birth 30 years and 40 days back makes the shown age start with 30Y. Each test
        ' needs its own patient number, because this is a plain INSERT.
        Site.Query("INSERT INTO Patient VALUES (@p0, 'ANNA..M JONES', 'F', @p1, @p2)", patient, Date.Today.AddYears(-30).AddDays(-40), precaution)
        ' A fixed admission time lets the test compare the shown admission date exactly.
        Site.Query("INSERT INTO Admission VALUES (@p0, @p1, @p2, 'Ravi Kumar', 'TS1', 'Deluxe', '12', 'B7')",
                   "IP" & patient, patient, New DateTime(2026, 1, 2, 15, 4, 5))
        Return "Pt_No=" & patient & "&IpNo=IP" & patient
    End Function

    ''' <summary>
    ''' Entry times are relative to now, so a note falls inside or outside station TS1's 12-hour
    ''' limit.
    ''' </summary>
    Private Shared Sub AddNote(patient As String, user As String, hoursAgo As Double, note As String)
        Site.Query("INSERT INTO NursingNote (IPNO, PTC_PTNO, ENTRYDATE, NURSINGNOTE, PRECALERT, USERCODE) VALUES (@p0, @p1, @p2, @p3, 'N', @p4)",
                   "IP" & patient, patient, DateTime.Now.AddHours(-hoursAgo), note, user)
    End Sub

    ''' <summary>
    ''' The browser's cookie container carries the signed-in session into later requests.
    ''' </summary>
    Private Shared Function SignedIn() As Browser
        Dim browser As New Browser
        browser.SignIn("T1", "TS1")
        Return browser
    End Function

    ''' <summary>
    ''' Uses the page's txtNNDate format. A negative number of hours gives a past time.
    ''' </summary>
    Private Shared Function Hours(fromNow As Double) As String
        Return DateTime.Now.AddHours(fromNow).ToString("dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture)
    End Function

    <Fact>
    Public Sub OpenPage_AfterSignInShowsThePatient()
        Dim query As String = Admit("TP1")
        Dim browser As New Browser
        browser.Open(query)
        ' A visitor who has not signed in is redirected. HttpClient follows the redirect, so
        ' Address holds the sign-in page with the return address.
        Assert.Contains("/Host/SignIn.aspx?ReturnUrl=", browser.Address)
        browser.SignIn("T1", "TS1")
        Dim html As String = browser.Open(query)
        ' Only the 30 years is fixed. The months and days depend on today's date.
        Assert.Matches("Anna.M Jones&nbsp;,&nbsp;  <span>F/ 30Y \d+M \d+D</span>", html)
        Assert.Equal("Dr. Ravi Kumar", Site.Text(html, "Div_Doctor_Name"))
        Assert.Equal("02/01/2026 03:04:05 PM", Site.Text(html, "Div_Admission_Date"))
        Assert.Equal("Test Station Deluxe 12 B7", String.Join(" ", {"Div_Nursing_Station", "Div_Room_Type", "Div_Room", "Div_Bed_Number"}.Select(Function(id) Site.Text(html, id))))
    End Sub

    <Fact>
    Public Sub ListNotes_EditOnlyOwnNotesWithinTheEntryHours()
        Dim query As String = Admit("TP2", "Y")
        AddNote("TP2", "T1", 13, "own, too old")
        AddNote("TP2", "T1", 1, "own, recent")
        AddNote("TP2", "T2", 1, "another nurse's")
        Dim html As String = SignedIn().Open(query)
        ' Notes are expected oldest first, numbered 1 to 3, with the user's name taken from the
        ' Users table.
        Assert.Matches("(?s)>1<.*own, too old.*Tess Nurse.*>2<.*own, recent.*>3<.*another nurse's.*Other Nurse", html)
        ' ctl01 is the first note row, as the edit test uses. Only ctl02, the recent note by T1,
        ' may have an edit button: the 13-hour-old note and the other nurse's note get none.
        Assert.Equal({"rptNursingNotes$ctl02$imgEdit"}, Regex.Matches(html, "rptNursingNotes\$ctl\d+\$imgEdit").Cast(Of Match).Select(Function(m) m.Value).Distinct())
        ' A patient admitted with "Y" shows the precaution box checked.
        Assert.Contains("checked=""checked""", Regex.Match(html, "<input[^>]*ChkPrecautionAlert[^>]*>").Value)
        Assert.Contains("$('#btSave').attr('disabled','disabled');", html)
        Dim noOutlet As New Browser
        ' An empty outlet code still leaves the recent own note editable.
        noOutlet.SignIn("T1", "")
        Assert.Contains("rptNursingNotes$ctl02$imgEdit", noOutlet.Open(query))
    End Sub

    <Fact>
    Public Sub AddNote_SavesItWithTheUserAndPrecaution()
        Dim query As String = Admit("TP3")
        Dim browser As Browser = SignedIn()
        ' A patient with no notes is expected to open with the entry form shown.
        Assert.Contains("ShowEntryDiv();", browser.Open(query))
        ' A checked box with no value attribute posts "on". The note's HTML is posted as typed.
        Dim html As String = browser.PostBack(Save, "btSave", "txtNNDate", Hours(-0.1), "txtNursingNotes", "<p><strong>Slept well</strong></p>",
                                              "TxtPlanofAction", "Observe", "ChkPrecautionAlert", "on")
        Assert.Contains("ShowError('Info','Nursing Notes Saved');", html)
        Assert.Contains("<p><strong>Slept well</strong></p>", html)
        ' HOCODE is the H1 that SignIn posts, and OUCODE is the outlet signed in with.
        Assert.Equal("T1 TS1 H1 Y Observe", Site.Query("SELECT USERCODE || ' ' || OUCODE || ' ' || HOCODE || ' ' || PRECALERT || ' ' || PLANOFACTION FROM NursingNote WHERE PTC_PTNO = @p0", "TP3"))
        ' A fresh GET reads the alert back from the patient row, which is now Y.
        Assert.Contains("checked=""checked""", Regex.Match(browser.Open(query), "<input[^>]*ChkPrecautionAlert[^>]*>").Value)
    End Sub

    <Fact>
    Public Sub AddNote_RefusesFutureOldAndEmptyEntriesUnlessFromDayTreatment()
        Dim query As String = Admit("TP4")
        Dim browser As Browser = SignedIn()
        browser.Open(query)
        ' A future time, a time 13 hours back (past the 12-hour limit) and a blank note are each
        ' refused, and nothing is stored.
        Assert.Contains("blocked for future date", browser.PostBack(Save, "btSave", "txtNNDate", Hours(1), "txtNursingNotes", "x"))
        Assert.Contains("blocked for selected date", browser.PostBack(Save, "btSave", "txtNNDate", Hours(-13), "txtNursingNotes", "x"))
        Assert.Contains("Please Enter Nursing Notes", browser.PostBack(Save, "btSave", "txtNNDate", Hours(-0.1), "txtNursingNotes", " "))
        Assert.Equal(0L, Site.Query("SELECT COUNT(*) FROM NursingNote WHERE PTC_PTNO = @p0", "TP4"))
        ' Opening with CallFrom=DT lifts the limit, so the same 13-hour-old entry is saved.
        browser.Open(query & "&CallFrom=DT")
        Assert.Contains("Nursing Notes Saved", browser.PostBack(Save, "btSave", "txtNNDate", Hours(-13), "txtNursingNotes", "x"))
    End Sub

    <Fact>
    Public Sub EditNote_UpdatesThatSameNote()
        Dim query As String = Admit("TP5")
        AddNote("TP5", "T1", 1, "<p>first</p>")
        Dim browser As Browser = SignedIn()
        browser.Open(query)
        ' An image button posts its click point as name.x and name.y. ctl01 is the only note's
        ' row.
        Dim html As String = browser.PostBack("rptNursingNotes$ctl01$imgEdit.x", "1", "rptNursingNotes$ctl01$imgEdit.y", "1")
        ' The editor's textarea holds the note HTML-encoded.
        Assert.Contains("&lt;p&gt;first&lt;/p&gt;</textarea>", html)
        ' Only the first 13 characters, the date and the hour, are compared, because the seconds
        ' move between AddNote and now.
        Assert.Equal(Hours(-1).Substring(0, 13), Regex.Match(html, "name=""txtNNDate""[^>]*value=""([^""]*)""").Groups(1).Value.Substring(0, 13))
        ' A save after an edit changes the same note, so one row remains with the new text.
        Assert.Contains("ShowError('Info','Nursing Notes Edited');", browser.PostBack(Save, "btSave", "txtNursingNotes", "<p>changed</p>"))
        Assert.Equal("1 <p>changed</p>", Site.Query("SELECT COUNT(*) || ' ' || MAX(NURSINGNOTE) FROM NursingNote WHERE PTC_PTNO = @p0", "TP5"))
    End Sub

    <Fact>
    Public Sub Templates_ListThoseOfTheFieldsType()
        Site.Query("INSERT INTO Template (TMC_TYPE, TMC_DESC) VALUES (@p0, @p1)", "NSNOTES", "Wound dressed")
        Dim browser As Browser = SignedIn()
        browser.Open(Admit("TP6"))
        ' The notes button is expected to list NSNOTES templates. The plan button lists another
        ' type, for which there are none.
        Dim html As String = browser.PostBack(Save, "btnTemplatesNotes")
        Assert.Contains("Wound dressed", html)
        Assert.Contains("NsTemplateNotes();", html)
        html = browser.PostBack(Save, "btnTemplatesAction")
        Assert.DoesNotContain("Wound dressed", html)
        Assert.Contains("No Data To Display", html)
    End Sub

    <Fact>
    Public Sub Clear_EmptiesNoteAndPlan()
        Dim browser As Browser = SignedIn()
        browser.Open(Admit("TP7"))
        ' btnClear is posted by name and value, as a browser posts a submit button, rather than
        ' through __EVENTTARGET.
        Dim html As String = browser.PostBack("btnClear", "Clear", "txtNursingNotes", "draft note", "TxtPlanofAction", "draft plan")
        Assert.DoesNotContain("draft", html)
    End Sub

    <Fact>
    Public Sub ViewPreviousAndPrint_HandThePortalThePatientsReport()
        Dim html As String = SignedIn().Open(Admit("TP8"))
        ' The patient and admission numbers are expected as quoted pieces of the script's query
        ' string.
        Assert.Contains("'Pt_No=' + 'TP8' + '&IpNo=' + 'IPTP8'", html)
        Assert.Equal("TP8 IPTP8", Site.Text(html, "Div_Patient_ID") & " " & Site.Text(html, "Div_IP_Number"))
        ' Two calls are expected, one for the view previous button and one for the print button.
        Assert.Equal(2, Regex.Matches(html, "top\.OBJ\.OpenPage\(\$\('#divPageTitle'\)\.text\(\), '/games/product_catalog_crud\.ashx\?").Count)
    End Sub

End Class
