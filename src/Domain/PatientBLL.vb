Namespace Cylaza.Sysatro.CAS.Domain

    Public Class PatientBLL

        ' The patient's name and gender, and the age today from the date of birth in years, months and days.
        Public Function GetPatientById(patientId As String, patientType As String, ParamArray filters() As String) As DataTable
            ' An unknown patient gives an empty table, not an error.
            Dim table As DataTable = SqlHelper.GetDataTable(
                "SELECT PTC_PTNAME, GENDER AS Gender, PTD_DOB FROM Patient WHERE PTC_PTNO = @p0", patientId)
            ' The three age columns stay DBNull when no date of birth is stored.
            table.Columns.Add("PTN_YEARAGE", GetType(Integer))
            table.Columns.Add("PTN_MONTHAGE", GetType(Integer))
            table.Columns.Add("PTN_DAYAGE", GetType(Integer))
            For Each row As DataRow In table.Rows
                If Not IsDBNull(row("PTD_DOB")) Then
                    Dim birth As Date = CDate(row("PTD_DOB")), today As Date = Date.Today
                    ' Whole months elapsed, less one while this month's day of birth is still
                    ' ahead. For example, born 15 Mar 1990 and today 10 Jan 2026: 432 + 1 - 3 =
                    ' 430, less 1 = 429 months, which is 35 years 9 months.
                    Dim months As Integer = (today.Year - birth.Year) * 12 + today.Month - birth.Month
                    If today.Day < birth.Day Then months -= 1
                    row("PTN_YEARAGE") = months \ 12
                    row("PTN_MONTHAGE") = months Mod 12
                    ' The remaining days are counted from the last monthly anniversary. In the
                    ' example, 15 Dec 2025 to 10 Jan 2026 is 26 days.
                    row("PTN_DAYAGE") = (today - birth.AddMonths(months)).Days
                End If
            Next
            Return table
        End Function

    End Class

    Public Class InPatientBLL

        Public Function GetPatientBedInfoById(ipNo As String, callFrom As String) As DataTable
            ' This is an inner join, so an admission whose outlet has no NurseStation row gives an
            ' empty table.
            Return SqlHelper.GetDataTable(
                "SELECT a.ADMITDATE AS Admission_Date, a.DOCTOR AS Doctor_Name, s.NAME AS Nursing_Station, a.BED AS Bed_Number," &
                " a.ROOMTYPE AS Room_Type, a.ROOM AS RMC_DESC" &
                " FROM Admission a JOIN NurseStation s ON s.OUTLETCODE = a.OUTLETCODE WHERE a.IPNO = @p0", ipNo)
        End Function

    End Class

    Public Class NurseStationBLL

        Public Function GetNurseParam(outletCode As String) As NurseStationDto
            Dim station As New NurseStationDto
            Dim hours As Object = SqlHelper.ExecuteScalar("SELECT LMTENTRYHOURS FROM NurseStation WHERE OUTLETCODE = @p0", outletCode)
            ' For an unknown outlet, ExecuteScalar returns Nothing and the limit stays 0.
            If hours IsNot Nothing Then station.LMTENTRYHOURS = CInt(hours)
            Return station
        End Function

    End Class

End Namespace
