Public Class FrmH0518KC_設定
    Inherits Form
End Class
