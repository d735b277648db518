Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>
    ''' Loads the hospital settings row that decides the PACS link on the pages.
    ''' </summary>
    Public Class SettingsBLL
        Public Function GetHospitalSettings() As HospitalSettingsDto
            ' Only the first row is read, and an empty table makes Rows(0) throw.
            Dim Row As DataRow = New ClassDbFunctions().GetDataTable("SELECT * FROM HospitalSettings").Rows(0)
            ' CBool and CStr throw on a NULL column, so every column must hold a value.
            Return New HospitalSettingsDto With {
                .EnablePACSButton = CBool(Row("EnablePACSButton")),
                .PacsLink = CStr(Row("PacsLink")),
                .PacsLinkFormat = CStr(Row("PacsLinkFormat")),
                .PacsUserName = CStr(Row("PacsUserName")),
                .PacsPassword = CStr(Row("PacsPassword"))}
        End Function
    End Class
End Namespace
