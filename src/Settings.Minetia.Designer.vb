Partial Class Settings
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label_Minetia_KundenNummer As Label
    Friend WithEvents TextBox_Minetia_ExportFolder As TextBox
    Friend WithEvents Label_Minetia_ExportFolder As Label
    Friend WithEvents Button_Minetia_ExportFolder As Button
    Friend WithEvents CheckBox_Minetia_AnonymizeZIP As CheckBox
    Friend WithEvents TextBox_Minetia_URL As TextBox
    Friend WithEvents Label_Minetia_URL As Label
    Friend WithEvents cb_Devices As ComboBox
End Class
