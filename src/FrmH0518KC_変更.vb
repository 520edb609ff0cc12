Public Class FrmH0518KC_変更
    Inherits Form
    Public mXml画面定義 As ImportForm.XmlData
    Public gblnRead_only As Boolean
    Public gblnSetFlag As Boolean
End Class
