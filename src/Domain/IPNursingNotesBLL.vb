Namespace Cylaza.Sysatro.CAS.Domain

    Public Class IPNursingNotesBLL

        ' The admission's notes entered from fromDate on, oldest first, numbered from 1, with their date as dd/MM/yyyy hh:mm:ss tt.
        Public Function GetNursingNotes(ipNo As String, fromDate As DateTime, conn As String) As DataTable
            ' The LEFT JOIN keeps a note whose user code has no Users row, with UseName null.
            ' REQNO orders notes that share an entry time, so their numbering does not change
            ' between calls.
            Dim table As DataTable = SqlHelper.GetDataTable(
                "SELECT n.ENTRYDATE, n.PLANOFACTION AS Planof_Action, n.NURSINGNOTE AS Nursing_Note, u.USENAME AS UseName," &
                " n.USERCODE AS UseCode, n.PRECALERT AS PrecAlert, n.REQNO AS ReqNo" &
                " FROM NursingNote n LEFT JOIN Users u ON u.USECODE = n.USERCODE" &
                " WHERE n.IPNO = @p0 AND n.ENTRYDATE >= @p1 ORDER BY n.ENTRYDATE, n.REQNO", ipNo, fromDate)
            ' Slno and NursingNote_Date are filled in here rather than by the query. Both depend
            ' on the row order set by ORDER BY.
            table.Columns.Add("Slno", GetType(Integer))
            table.Columns.Add("NursingNote_Date", GetType(String))
            Dim genFunction As New GenFunction
            For i As Integer = 0 To table.Rows.Count - 1
                ' The first row, the oldest note, gets 1, the next 2, and so on.
                table.Rows(i)("Slno") = i + 1
                ' hh with tt gives a 12-hour clock with AM/PM in the invariant culture. For
                ' example, 15:04:05 becomes 03:04:05 PM after the dd/MM/yyyy date.
                table.Rows(i)("NursingNote_Date") = genFunction.GetDateString(CDate(table.Rows(i)("ENTRYDATE")), "dd/MM/yyyy hh:mm:ss tt")
            Next
            Return table
        End Function

        ' The patient's precaution alert as last saved: "Y" or "N".
        Public Function GetPrecautionValue(patId As String) As Object
            ' ExecuteScalar gives Nothing when no patient has that number, and DBNull when the
            ' column is null.
            Return SqlHelper.ExecuteScalar("SELECT PRECALERT FROM Patient WHERE PTC_PTNO = @p0", patId)
        End Function

        Public Function LoadTemplate(templateType As String, ParamArray filters() As Object) As DataTable
            ' Returns the templates of that type, in serial order, as serial number and
            ' description.
            Return SqlHelper.GetDataTable("SELECT TMN_SLNO, TMC_DESC FROM Template WHERE TMC_TYPE = @p0 ORDER BY TMN_SLNO", templateType)
        End Function

        Public Function GetOutLetCode(ipNo As String) As String
            ' Convert.ToString turns a missing admission (Nothing), or a null code, into an empty
            ' string.
            Return Convert.ToString(SqlHelper.ExecuteScalar("SELECT OUTLETCODE FROM Admission WHERE IPNO = @p0", ipNo))
        End Function

        ' A new note when reqNo is empty, else note reqNo updated; the patient keeps the note's precaution alert.
        Public Function SaveNursingNote(note As IPNursingNotesDto, reqNo As String, callFrom As String) As Boolean
            Dim sql As String
            ' A null or empty reqNo means a new note.
            If String.IsNullOrEmpty(reqNo) Then
                ' The insert does not name @p0 or REQNO. Both statements are bound from the same
                ' value list, where reqNo is always the first value.
                sql = "INSERT INTO NursingNote (IPNO, PTC_PTNO, ENTRYDATE, NURSINGNOTE, PLANOFACTION, PRECALERT, USERCODE, OUCODE, HOCODE)" &
                      " VALUES (@p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9)"
            Else
                ' The update also matches IPNO and patient number. A reqNo belonging to another
                ' admission or patient matches no row, so the method returns False.
                sql = "UPDATE NursingNote SET ENTRYDATE = @p3, NURSINGNOTE = @p4, PLANOFACTION = @p5, PRECALERT = @p6," &
                      " USERCODE = @p7, OUCODE = @p8, HOCODE = @p9 WHERE REQNO = @p0 AND IPNO = @p1 AND PTC_PTNO = @p2"
            End If
            ' When no row is affected, the method returns False and the patient's alert stays as
            ' it was.
            If SqlHelper.ExecuteNonQuery(sql, reqNo, note.IPNO, note.PatNumber, note.EntryDate, note.NursingNote, note.PlanOfAction,
                                         note.PrecAlert, note.UserCode, note.OuCode, note.MultiHospitalCode) = 0 Then Return False
            ' The patient row takes the alert of the note just saved. This is the value
            ' GetPrecautionValue returns afterwards.
            SqlHelper.ExecuteNonQuery("UPDATE Patient SET PRECALERT = @p0 WHERE PTC_PTNO = @p1", note.PrecAlert, note.PatNumber)
            Return True
        End Function

    End Class

End Namespace
