Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>
    ''' A patient's out-patient visits.
    ''' </summary>
    Public Class OpConsultBLL

        ''' <summary>
        ''' One row: MinVisitDate and MaxVisitDate of the patient's visits, NULL when there are none.
        ''' </summary>
        Public Function GetTotVisitPeriod(ByVal pt_no As String) As DataTable
            Return New ClassDbFunctions().GetDataTable("SELECT MIN(VisitDate) AS MinVisitDate, MAX(VisitDate) AS MaxVisitDate FROM OpVisit WHERE pt_no = ?", pt_no)
        End Function

        ''' <summary>
        ''' The patient's visits from fromDate to toDate, both days included, latest first; only
        ''' doctor DoCode's when one is given.
        ''' </summary>
        Public Function GetOpVisitsInGivenLimits(ByVal pt_no As String, ByVal DoCode As String, ByVal fromDate As Date, ByVal toDate As Date) As DataTable
            Return New ClassDbFunctions().GetDataTable(
                "SELECT v.OPN_KEY, v.VisitDate AS VISITDATE, v.VisitSlNo, d.SalutAlieas, d.DoctorName AS Doctor, d.Speciality" &
                " FROM OpVisit v JOIN Doctor d ON d.DoCode = v.DoCode" &
                " WHERE v.pt_no = ? AND v.DoCode = coalesce(nullif(?, ''), v.DoCode) AND v.VisitDate BETWEEN date(?) AND date(?)" &
                " ORDER BY v.VisitDate DESC, v.VisitSlNo DESC", pt_no, DoCode, fromDate, toDate)
        End Function

        ''' <summary>
        ''' The visit's examination notes, empty when none are recorded.
        ''' </summary>
        Public Function GetExaminationNotes(ByVal opn_key As String) As String
            Dim dt As DataTable = New ClassDbFunctions().GetDataTable("SELECT ExaminationNotes FROM OpVisit WHERE OPN_KEY = ?", opn_key)
            Return If(dt.Rows.Count = 0, "", Convert.ToString(dt.Rows(0)(0)))
        End Function
    End Class
End Namespace
