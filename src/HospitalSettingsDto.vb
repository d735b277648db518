Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>
    ''' The hospital settings row: the PACS result link.
    ''' </summary>
    Public Class HospitalSettingsDto
        Public Property EnablePACSButton As Boolean
        Public Property PacsLink As String
        Public Property PacsLinkFormat As String
        Public Property PacsUserName As String
        Public Property PacsPassword As String
    End Class
End Namespace
