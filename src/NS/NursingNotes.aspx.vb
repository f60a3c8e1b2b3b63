Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.SqlDataLayer
Imports System.Resources


''' <summary>
''' Runs the in-patient nursing notes page, where staff view earlier notes and add or edit a note
''' with a plan of action and a precaution flag. Page_Load sets up the CKEditor toolbar and reloads
''' the outlet's hour limit into _HospTime on every request. On the first request it fills the
''' patient header and binds the notes list. SaveNursingNotes reads its values back from the header
''' divs and inputs and checks the entry date against the hour window. It then saves a new note, or
''' edits one when the EditRow command has set hdnMode and hidReqNo. Binding the notes list runs
''' ItemDataBound, which hides the edit image using _HospTime, so LoadHospitalTime must run before
''' any binding.
''' </summary>
Public Class NS_NursingNotes
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager
    Protected WithEvents divLoadMessage As Global.System.Web.UI.UpdateProgress
    Protected WithEvents templatetype As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents Div_Patient_ID As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Div_Patient_Name As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Div_Doctor_Name As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Div_IP_Number As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Div_Admission_Date As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Div_Nursing_Station As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Div_Room_Type As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Div_Room As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Div_Bed_Number As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents txtNNDate As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents hidDefentryDate As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents ChkPrecautionAlert As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents showControlDiv As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents rptNursingNotes As Global.System.Web.UI.WebControls.Repeater
    Protected WithEvents btnTemplatesNotes As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents txtNursingNotes As Global.CKEditor.NET.CKEditorControl
    Protected WithEvents btnTemplatesAction As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents TxtPlanofAction As Global.System.Web.UI.HtmlControls.HtmlTextArea
    Protected WithEvents rptTemplate As Global.System.Web.UI.WebControls.Repeater
    Protected WithEvents lblEmptyData As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnClose As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents DivTemplate As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents hiddivstat As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnMode As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidReqNo As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnBack As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btSave As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnClear As Global.System.Web.UI.WebControls.Button
    Protected WithEvents UpdatePanel1 As Global.System.Web.UI.UpdatePanel
    Protected WithEvents NursingNotes As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Shared helper for registering client scripts and parsing dates in the "dd/MM/yyyy hh:mm:ss
    ''' tt" pattern.
    ''' </summary>
    Private _genFun As GenFunction = New GenFunction
    ''' <summary>
    ''' Not kept between postbacks: LoadHospitalTime sets it again on each Page_Load. Callers read
    ''' it with Val, so an empty or non-numeric value counts as 0 hours.
    ''' </summary>
    Dim _HospTime As String

    ''' <summary>
    ''' Fills the header divs from the Pt_No, IpNo and AdmitDate query values and two lookups. Any
    ''' exception is logged, and the header fields not yet set are left empty.
    ''' </summary>
    Private Sub LoadPatientInfo()

        Dim objPat As PatientBLL = New PatientBLL
        Dim objIpBLL As InPatientBLL = New InPatientBLL
        Dim dtInPatient As DataTable = New DataTable

        Dim dtPatInfo As DataTable = New DataTable
        Dim PatId As String = Request.Item("Pt_No")
        Dim IpNumber As String = Request.Item("IpNo")
        Dim AdmitDate As String = Request.Item("AdmitDate")
        Dim AdmittingDocCode = Request.Item("DoCode")
        Dim AdmitDocName As String
        Dim NurStation As String
        Dim BedNo As String
        Dim SQLAge As String = ""

        Try
            ' Patient details are filled only when a patient number is given. The code reads
            ' Rows(0) without a check, so an empty result throws into the Catch below.
            If PatId.Length > 0 Then
                dtInPatient = objPat.GetPatientById(PatId, "IP", "", "", "")
                Div_Patient_ID.InnerText = PatId
                Dim FullName As String
                ' Collapses doubled dots to one and then converts the name to proper case before
                ' showing it.
                FullName = StrConv(dtInPatient.Rows(0).Item("PTC_PTNAME").ToString.Replace("..", "."), VbStrConv.ProperCase)
                Div_Admission_Date.InnerText = AdmitDate
                Div_IP_Number.InnerText = IpNumber

                '.........show Age In Pat Information

                SQLAge = dtInPatient.Rows(0).Item("Gender") + "/ "
                If ((Not IsDBNull(dtInPatient.Rows(0).Item("PTN_YEARAGE"))) _
                    AndAlso dtInPatient.Rows(0).Item("PTN_YEARAGE") > 0) Then
                    If SQLAge <> "" Then
                        SQLAge &= ""
                    End If
                    SQLAge = SQLAge & dtInPatient.Rows(0).Item("PTN_YEARAGE") & "Y "
                End If
                If ((Not IsDBNull(dtInPatient.Rows(0).Item("PTN_MONTHAGE"))) _
                    AndAlso dtInPatient.Rows(0).Item("PTN_MONTHAGE") > 0) Then
                    If SQLAge <> "" Then
                        SQLAge &= ""
                    End If
                    SQLAge = SQLAge & dtInPatient.Rows(0).Item("PTN_MONTHAGE") & "M "
                End If
                If ((Not IsDBNull(dtInPatient.Rows(0).Item("PTN_DAYAGE"))) _
                    AndAlso dtInPatient.Rows(0).Item("PTN_DAYAGE") > 0) Then
                    If SQLAge <> "" Then
                        SQLAge &= ""
                    End If
                    SQLAge = SQLAge & dtInPatient.Rows(0).Item("PTN_DAYAGE") & "D"

                End If


                ' Set as InnerHtml so the age can sit in its own span after the name.
                Div_Patient_Name.InnerHtml = FullName & "&nbsp;,&nbsp;" & "  <span>" & SQLAge & "</span>"

            End If
            ' The bed lookup also takes the CallFrom query value. When it returns no rows, the
            ' bed, room and doctor fields stay empty and the admission date keeps its query-string
            ' value.
            If IpNumber.Length > 0 Then
                dtPatInfo = objIpBLL.GetPatientBedInfoById(IpNumber, Request.Item("CallFrom"))
                If dtPatInfo.Rows.Count > 0 Then
                    ' Replaces the query-string admission date with the stored one, formatted in
                    ' the same pattern used for entry dates.
                    Div_Admission_Date.InnerText = _genFun.GetDateString(CDate(dtPatInfo.Rows(0).Item("Admission_Date")), "dd/MM/yyyy hh:mm:ss tt")
                    AdmitDocName = dtPatInfo.Rows(0).Item("Doctor_Name")
                    Div_Doctor_Name.InnerText = "Dr. " & AdmitDocName
                    NurStation = dtPatInfo.Rows(0).Item("Nursing_Station")
                    Div_Nursing_Station.InnerText = NurStation
                    BedNo = dtPatInfo.Rows(0).Item("Bed_Number")
                    Div_Bed_Number.InnerText = BedNo
                    Dim RoomType As String
                    RoomType = dtPatInfo.Rows(0).Item("Room_Type")
                    Div_Room_Type.InnerText = RoomType
                    ' A null room description shows as blank rather than throwing.
                    If Not IsDBNull(dtPatInfo.Rows(0).Item("RMC_DESC")) Then
                        Dim RoomNum As String
                        RoomNum = dtPatInfo.Rows(0).Item("RMC_DESC")
                        Div_Room.InnerText = RoomNum
                    Else
                        Div_Room.InnerText = ""
                    End If
                Else
                End If
            End If
        Catch ex As Exception
            Dim _objGen As GenFunction = New GenFunction
            _objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Binds every note that GetNursingNotes returns for the IpNo, passing DateTime.MinValue as its
    ''' date and the Conn query value. Binding raises ItemDataBound for each row. The method then
    ''' sets the precaution checkbox from the patient's stored value.
    ''' </summary>
    Private Sub LoadNursingNotes()

        Dim objIpNursingNote As New Cylaza.Sysatro.CAS.Domain.IPNursingNotesBLL
        Dim dtNursingNote As New DataTable
        Dim IpNumber As String = ""

        IpNumber = Request.Item("IpNo")
        Dim patID As String
        patID = Request.Item("Pt_No").ToString()

        Try
            dtNursingNote = objIpNursingNote.GetNursingNotes(IpNumber, DateTime.MinValue, Request.Item("Conn"))

            If dtNursingNote.Rows.Count > 0 Then
                Me.rptNursingNotes.DataSource = dtNursingNote
                rptNursingNotes.DataBind()
                ' When notes already exist, Save is disabled in the browser. The EditRow command
                ' turns it back on.
                _genFun.RunScript(Me, "$('#btSave').attr('disabled','disabled');", True)
            Else
                ' With no notes yet, the entry area opens at once. hiddivstat "1" goes with
                ' ShowEntryDiv here as it does in the save, clear and edit handlers, and
                ' ClearControls resets it to "0".
                hiddivstat.Value = "1"
                Me.showControlDiv.Attributes.Add("style", "display:inline")
                Me.rptNursingNotes.DataSource = dtNursingNote
                rptNursingNotes.DataBind()
                _genFun.RunScript(Me, "ShowEntryDiv();", False)
            End If

            ' Only "Y" and "N" change the checkbox. Any other string leaves it as it was.
            Dim ObjRetVal As Object = objIpNursingNote.GetPrecautionValue(patID)

            Select Case ObjRetVal
                Case "Y"
                    Me.ChkPrecautionAlert.Checked = True
                Case "N"
                    Me.ChkPrecautionAlert.Checked = False
            End Select

        Catch ex As Exception
            Dim _objGen As GenFunction = New GenFunction
            _objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub
    ''' <summary>
    ''' Binds the templates for a type code: "NSPLAN" from the plan button or "NSNOTES" from the
    ''' notes button. An empty result still binds, and lblEmptyData is shown. Exceptions are logged
    ''' with their source only.
    ''' </summary>
    Public Sub LoadTemplates(type As String)
        Dim objIpNursingNotes As New Cylaza.Sysatro.CAS.Domain.IPNursingNotesBLL
        Dim dt As DataTable = New DataTable
        Try
            dt = objIpNursingNotes.LoadTemplate(type, "", 0)
            lblEmptyData.Visible = False
            If dt.Rows.Count <= 0 Then
                lblEmptyData.Visible = True
            End If
            Me.rptTemplate.DataSource = dt
            Me.rptTemplate.DataBind()
        Catch ex As Exception
            Dim objAppExp = New AppSettings()
            objAppExp.SaveTextToFile("Nursing Notes :LoadTemplates Exception Source : " & ex.Source, Nothing, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Builds jQuery that targets #divMessage. An empty message clears and hides it. Otherwise the
    ''' message is shown and, when bAutoHide is set, fades out after 6000 ms.
    ''' </summary>
    Private Sub ShowMessage(sMessage As String, Optional bAutoHide As Boolean = True)
        Dim _gen As GenFunction = New GenFunction
        Dim sScript As String

        If sMessage = "" Then
            sScript = "$('#divMessage').html('').hide();"
        Else
            sScript = "$('#divMessage').html('" & sMessage & "');" &
                             "$('#divMessage').show();"
            If bAutoHide Then
                sScript &= "$('#divMessage').delay(6000).fadeOut('slow');"
            End If
        End If

        _gen.RunScript(Me, sScript, False)
    End Sub

    ''' <summary>
    ''' Saves the entry. btSave is disabled first, and it is enabled again on each early exit and on
    ''' a failed save, so a double submit cannot slip through while a save is running.
    ''' </summary>
    Public Sub SaveNursingNotes()


        Dim objIpNursingNoteDto As New IPNursingNotesDto()
        Dim objNursingNoteBll As New Cylaza.Sysatro.CAS.Domain.IPNursingNotesBLL()
        btSave.Enabled = False

        Dim Entry_date As DateTime
        Dim Nursingnotes As String = ""
        Dim Precaut As String = ""
        Dim Pat_num As String = ""
        Dim IP_num As String = ""
        Dim Admitdate As String = ""
        Dim Userid As String = ""
        Dim Outletcode As String = ""


        Nursingnotes = txtNursingNotes.Text
        ' Patient, IP number and admission date come from the header divs rather than from the
        ' query string.
        Pat_num = Div_Patient_ID.InnerText
        IP_num = Div_IP_Number.InnerText
        Admitdate = Div_Admission_Date.InnerText


        If Me.ChkPrecautionAlert.Checked = True Then
            Precaut = "Y"
        Else
            Precaut = "N"
        End If
        Userid = Session("UserCode").ToString
        ' Prefers the session outlet and falls back to looking it up by the IP number, as
        ' LoadHospitalTime does.
        If IsNothing(Session("OutletCode")) Then
            Outletcode = objNursingNoteBll.GetOutLetCode(IP_num)
        Else
            Outletcode = Session("OutletCode").ToString
        End If




        _genFun.ConvertToDate(Me.txtNNDate.Value, Entry_date, "dd/MM/yyyy hh:mm:ss tt")


        ' When CallFrom is "DT", the back-dating window is skipped. Other callers must give a date
        ' later than now minus _HospTime hours. With "24" at 10:00, an entry at 09:59 the day
        ' before is blocked and one at 10:01 passes. With 0 hours, every date up to now is
        ' blocked.
        If Request.Item("Callfrom") = "DT" Then
            ' do nothing
        Else
            If (Entry_date <= DateTime.Now.AddHours(Val(_HospTime) * (-1))) Then
                RunScript("ShowError('Warning','Nursing Notes entry is blocked for selected date');")
                btSave.Enabled = True
                Exit Sub

            End If
        End If

        ' The future-date check applies to every caller, including "DT".
        If Entry_date > DateTime.Now Then
            RunScript("ShowError('Warning','Nursing Notes entry is blocked for future date');")
            btSave.Enabled = True
            Exit Sub
        End If
        ' Field validation runs only after both date checks have passed.
        If Not ValidatePage() Then
            btSave.Enabled = True
            Exit Sub
        End If

        ' The date is parsed a second time, straight into the DTO's EntryDate.
        _genFun.ConvertToDate(Me.txtNNDate.Value, objIpNursingNoteDto.EntryDate, "dd/MM/yyyy hh:mm:ss tt")
        objIpNursingNoteDto.PatNumber = Pat_num
        objIpNursingNoteDto.IPNO = IP_num
        objIpNursingNoteDto.NursingNote = Nursingnotes
        objIpNursingNoteDto.PrecAlert = Precaut
        objIpNursingNoteDto.PlanOfAction = Me.TxtPlanofAction.Value
        objIpNursingNoteDto.UserCode = Userid
        objIpNursingNoteDto.OuCode = Outletcode
        objIpNursingNoteDto.MultiHospitalCode = Session("HoCode").ToString
        Dim RetVal As Boolean

        ' "E" comes only from the EditRow command. hidReqNo then holds that row's CommandArgument,
        ' and an empty request number saves a new note.
        If Me.hdnMode.Value = "E" Then
            Dim TypeReq As String = ""
            TypeReq = Me.hidReqNo.Value
            RetVal = objNursingNoteBll.SaveNursingNote(objIpNursingNoteDto, TypeReq, Request.Item("CallFrom"))
        Else
            RetVal = objNursingNoteBll.SaveNursingNote(objIpNursingNoteDto, "", Request.Item("CallFrom"))
        End If

        ' On success the list is reloaded, which runs ItemDataBound and the Save-disabling script
        ' again. The inputs are then cleared. ClearControls enables btSave on the server, but the
        ' script below disables it again in the browser.
        If RetVal = True Then
            If Me.hdnMode.Value = "E" Then

                _genFun.RunScript(Me, "ShowError('Info','Nursing Notes Edited');", True)
            Else

                _genFun.RunScript(Me, "ShowError('Info','Nursing Notes Saved');", True)

            End If

            LoadNursingNotes()
            Me.showControlDiv.Attributes.Add("style", "display:inline")

            ClearControls()
            _genFun.RunScript(Me, "$('#btSave').attr('disabled','disabled');", True)
        Else
            btSave.Enabled = True

            _genFun.RunScript(Me, "ShowError('Warning','Unable To Save Nursing Note');", True)
        End If

    End Sub

    ''' <summary>
    ''' Needs a non-empty date and a note that is not blank. A note of only whitespace fails, and
    ''' the editor is emptied.
    ''' </summary>
    Function ValidatePage() As Boolean
        If txtNNDate.Value = "" Then
            _genFun.RunScript(Me, "ShowError('Warning','Please Select Entry Date');", False)
            Me.txtNNDate.Focus()
            Return False
        End If
        If String.IsNullOrEmpty(txtNursingNotes.Text) Or String.IsNullOrWhiteSpace(txtNursingNotes.Text) Then
            _genFun.RunScript(Me, "ShowError('Warning','Please Enter Nursing Notes');", False)
            txtNursingNotes.Text = String.Empty
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Clears the date, note and plan and leaves edit mode. The precaution checkbox and hidReqNo
    ''' are left unchanged.
    ''' </summary>
    Sub ClearControls()
        Me.txtNNDate.Value = ""
        txtNursingNotes.Text = ""
        Me.TxtPlanofAction.Value = ""
        btSave.Enabled = True
        Me.hdnMode.Value = ""
        hiddivstat.Value = "0"


        _genFun.RunScript(Me, "ShowEntryDiv();", False)
    End Sub

    'Hospital time getting


    Private Sub LoadHospitalTime()
        ' Reads the outlet's LMTENTRYHOURS into _HospTime. The outlet comes from the session, or
        ' from a lookup by IpNo when the session has none.
        Dim objData As NurseStationDto = New NurseStationDto
        Dim ObjNsBLL As NurseStationBLL = New NurseStationBLL
        Dim objNursingNoteBll As New Cylaza.Sysatro.CAS.Domain.IPNursingNotesBLL
        Dim Ip_no As String = ""

        Dim OutletCode As String = ""

        If String.IsNullOrEmpty(Session("OutletCode")) Then
            Ip_no = Request.Item("IpNo")
            OutletCode = objNursingNoteBll.GetOutLetCode(Ip_no)
            objData = ObjNsBLL.GetNurseParam(OutletCode)
        Else
            objData = ObjNsBLL.GetNurseParam(Session("OutletCode"))
        End If

        _HospTime = objData.LMTENTRYHOURS
    End Sub


    ''' <summary>
    ''' Checks the session first. The editor toolbar is rebuilt on every request, with Save and
    ''' Templates in its first group.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Dim _gen As GenFunction = New GenFunction

        _gen.CheckSession()
        Dim ckeditortoolbar As New ArrayList()
        ckeditortoolbar.Add(New String() {"Save", "-", "Templates"})
        ckeditortoolbar.Add(New String() {"Cut", "Copy", "Paste", "PasteText", "PasteFromWord"})
        ckeditortoolbar.Add(New String() {"Undo", "Redo", "-", "Find", "Replace", "-", "SelectAll", "RemoveFormat"})
        ckeditortoolbar.Add(New String() {"Bold", "Italic", "Underline", "Strike", "-", "Subscript", "Superscript"})
        ckeditortoolbar.Add(New String() {"JustifyLeft", "JustifyCenter", "JustifyRight", "JustifyBlock"})
        ckeditortoolbar.Add(New String() {"Find", "Replace", "-", "SelectAll", "-", "SpellChecker", "Scayt"})
        ckeditortoolbar.Add(New String() {"Styles", "Format"})
        ckeditortoolbar.Add(New String() {"NumberedList", "BulletedList"})
        txtNursingNotes.config.toolbar = ckeditortoolbar.ToArray()
        ckeditortoolbar = Nothing

        ' Runs before the first-load binding and before any later rebind in SaveNursingNotes, so
        ' ItemDataBound always has the hour limit.
        LoadHospitalTime()

        ' The header and notes list are loaded only on the first request. Postbacks keep what was
        ' rendered then.
        If Not IsPostBack Then
            LoadPatientInfo()
            LoadNursingNotes()
            txtNursingNotes.Enabled = True
        End If
        ' Registered on every request, postbacks included, not only on the first load.
        _genFun.RunScript(Me, "DrawDatePicker();", False)
    End Sub
    ''' <summary>
    ''' Keeps the entry area open before saving, so it stays visible when validation or the date
    ''' checks stop the save.
    ''' </summary>
    Protected Sub btSave_Click(sender As Object, e As System.EventArgs) Handles btSave.Click
        Me.hiddivstat.Value = "1"
        _genFun.RunScript(Me, "ShowEntryDiv();", False)
        SaveNursingNotes()
        txtNursingNotes.Enabled = True
    End Sub

    ''' <summary>
    ''' Clears only the note and plan. The date, precaution flag and edit mode stay, so a later save
    ''' during an edit still updates the same row.
    ''' </summary>
    Protected Sub btnClear_Click(sender As Object, e As System.EventArgs) Handles btnClear.Click
        txtNursingNotes.Text = ""
        Me.TxtPlanofAction.Value = ""

        Me.hiddivstat.Value = "1"

        _genFun.RunScript(Me, "ShowEntryDiv();", False)
    End Sub

    ''' <summary>
    ''' Only "EditRow" is handled. It copies the row's date, note, plan and precaution flag into the
    ''' entry inputs and turns Save back on.
    ''' </summary>
    Protected Sub rptNursingNotes_ItemCommand(source As Object, e As System.Web.UI.WebControls.RepeaterCommandEventArgs) Handles rptNursingNotes.ItemCommand
        Dim strPrecAlert As String
        Dim strCommand As String = e.CommandName
        Select Case strCommand

            Case "EditRow"
                Me.hdnMode.Value = "E"
                Me.hiddivstat.Value = "1"
                _genFun.RunScript(Me, "ShowEntryDiv();", False)
                _genFun.RunScript(Me, "$('#btSave').attr('disabled', false);", True)
                Dim LblDate As Label = CType(e.Item.FindControl("LblDate"), Label)
                Me.txtNNDate.Value = LblDate.Text
                Dim LblNursingNote As Label = CType(e.Item.FindControl("LblNursingNote"), Label)
                Me.txtNursingNotes.Text = LblNursingNote.Text
                Dim LblPlanOfAction As Label = CType(e.Item.FindControl("LblPlanOfAction"), Label)
                Me.TxtPlanofAction.Value = LblPlanOfAction.Text
                Dim hidPrecAlert As HtmlInputHidden = CType(e.Item.FindControl("hidPrecAlert"), HtmlInputHidden)
                strPrecAlert = hidPrecAlert.Value
                ' This row key becomes the request number that SaveNursingNotes passes in edit
                ' mode.
                Me.hidReqNo.Value = e.CommandArgument.ToString
                Select Case strPrecAlert
                    Case "N" : Me.ChkPrecautionAlert.Checked = False
                    Case "Y" : Me.ChkPrecautionAlert.Checked = True
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Shows the edit image only on data rows created by the current user with an entry date within
    ''' the last _HospTime hours. For example, with "12", a note from 13 hours ago loses its image.
    ''' This check ignores CallFrom.
    ''' </summary>
    Protected Sub rptNursingNotes_ItemDataBound(sender As Object, e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rptNursingNotes.ItemDataBound
        Dim _gen As GenFunction = New GenFunction

        If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Then
            If ((CType(e.Item.FindControl("HidUsCode"), HtmlInputHidden).Value) = Session("usercode")) Then
                Dim dtmDateTime As DateTime
                _gen.ConvertToDate(CType(e.Item.FindControl("hidEntryDate"), HtmlInputHidden).Value, dtmDateTime, "dd/MM/yyyy hh:mm:ss tt")

                ' The empty Then branch leaves the image visible. Only the Else hides it.
                If (dtmDateTime >= DateTime.Now.AddHours(-Val(_HospTime))) Then
                Else
                    e.Item.FindControl("imgEdit").Visible = False
                End If
            Else
                e.Item.FindControl("imgEdit").Visible = False
            End If

        End If
    End Sub

    ''' <summary>
    ''' Registers a script under a key made from the current second plus Rnd's next value.
    ''' ScriptManager keeps only one block per type and key, so several calls in the same second
    ''' would otherwise register only the first.
    ''' </summary>
    Private Sub RunScript(ByVal Script As String)
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), DateTime.Now.ToString("yyyyMMddHHmmss") & Rnd(1500), Script, True)
    End Sub

    ''' <summary>
    ''' Opens the plan-of-action templates: it binds the NSPLAN list, marks the type as "PLAN" and
    ''' swaps the panel's CSS class from NotesTemplates to ActionTemplate.
    ''' </summary>
    Protected Sub btnTemplatesAction_ServerClick(sender As Object, e As EventArgs) Handles btnTemplatesAction.ServerClick
        LoadTemplates("NSPLAN")
        templatetype.Value = "PLAN"
        RunScript("NsTemplateNotes();")
        _genFun.RunScript(Me, "DisplayNew();", False)
        RunScript(" $('#DivTemplate').removeClass('NotesTemplates');")
        RunScript(" $('#DivTemplate').addClass('ActionTemplate');")
        TxtPlanofAction.Focus()

    End Sub

    ''' <summary>
    ''' The notes counterpart: it binds NSNOTES, marks the type as "Notes" and swaps the panel's CSS
    ''' class from ActionTemplate to NotesTemplates.
    ''' </summary>
    Protected Sub btnTemplatesNotes_ServerClick(sender As Object, e As EventArgs) Handles btnTemplatesNotes.ServerClick
        LoadTemplates("NSNOTES")
        templatetype.Value = "Notes"
        RunScript("NsTemplateNotes();")
        _genFun.RunScript(Me, "DisplayNew();", False)
        RunScript(" $('#DivTemplate').removeClass('ActionTemplate');")
        RunScript(" $('#DivTemplate').addClass('NotesTemplates');")
        DivTemplate.Focus()
    End Sub

    ''' <summary>
    ''' Returns the context profile cast to DefaultProfile.
    ''' </summary>
    Protected ReadOnly Property Profile As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    ''' <summary>
    ''' Returns the application instance cast to the site's global_asax type.
    ''' </summary>
    Protected ReadOnly Property ApplicationInstance As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

End Class
