''' <summary>大分類マスター</summary>
Public Class DbClassificationRepository
    Inherits clsCommDB.mclsMaster
    Public Sub New()
        ' Same loading as the other masters, from DBNRI, for company mintKAISYA.
        MyBase.New("SELECT CD, NAME FROM DBNRI WHERE KAISYA = :KAISYA")
    End Sub
End Class
