Namespace GrapeCity.ActiveReports
    Public Class SectionReport
    End Class
End Namespace
Namespace GrapeCity.ActiveReports.Document
    Public Class SectionDocument
    End Class
End Namespace
