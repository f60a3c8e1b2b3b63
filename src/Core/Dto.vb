Namespace Cylaza.Sysatro.CAS.Core

    Public Class IPNursingNotesDto
        Public Property EntryDate As DateTime
        Public Property PatNumber As String
        Public Property IPNO As String
        Public Property NursingNote As String
        Public Property PrecAlert As String
        Public Property PlanOfAction As String
        Public Property UserCode As String
        Public Property OuCode As String
        Public Property MultiHospitalCode As String
    End Class

    Public Class NurseStationDto
        ' Hours after which a nursing note may no longer be entered or edited.
        Public Property LMTENTRYHOURS As Integer
    End Class

End Namespace
