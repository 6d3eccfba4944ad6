Partial Class ucAdvancedSearch
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents cbxPurchaserType As System.Windows.Forms.ComboBox
    Friend WithEvents btnClearApplicantIncome As System.Windows.Forms.Button
    Friend WithEvents cbxApplicantIncomeOperator As System.Windows.Forms.ComboBox
    Friend WithEvents lblApplicantIncome As System.Windows.Forms.Label
    Friend WithEvents btnClearCoapplicantSex As System.Windows.Forms.Button
    Friend WithEvents cbxCoapplicantSexOperator As System.Windows.Forms.ComboBox
    Friend WithEvents lblCoapplicantSex As System.Windows.Forms.Label
    Friend WithEvents cbxCoapplicantSex As System.Windows.Forms.ComboBox
    Friend WithEvents btnClearEditStatus As System.Windows.Forms.Button
    Friend WithEvents cbxEditStatusOperator As System.Windows.Forms.ComboBox
    Friend WithEvents lblEditStatus As System.Windows.Forms.Label
    Friend WithEvents cbxEditStatus As System.Windows.Forms.ComboBox
    Friend WithEvents btnClearLien As System.Windows.Forms.Button
    Friend WithEvents cbxLienOperator As System.Windows.Forms.ComboBox
    Friend WithEvents lblLien As System.Windows.Forms.Label
    Friend WithEvents cbxLien As System.Windows.Forms.ComboBox
    Friend WithEvents btnClearApplicationDatePre2004 As System.Windows.Forms.Button
    Friend WithEvents cbxApplicationDatePre2004Operator As System.Windows.Forms.ComboBox
    Friend WithEvents lblApplicationDatePre2004 As System.Windows.Forms.Label
    Friend WithEvents cbxApplicationDatePre2004 As System.Windows.Forms.ComboBox
    Friend WithEvents txtLoanAmount As Syncfusion.Windows.Forms.Tools.CurrencyTextBox
    Friend WithEvents txtApplicantIncome As Syncfusion.Windows.Forms.Tools.CurrencyTextBox
    Friend WithEvents txtTract As Syncfusion.Windows.Forms.Tools.CurrencyTextBox
    Friend WithEvents txtRateSpread As Syncfusion.Windows.Forms.Tools.CurrencyTextBox
    Friend WithEvents lblApplicantRace As System.Windows.Forms.Label
    Friend WithEvents lblCoapplicant As System.Windows.Forms.Label
    Friend WithEvents lblDenialReason As System.Windows.Forms.Label
    Friend WithEvents cbxDenialReasonOperator As System.Windows.Forms.ComboBox
    Friend WithEvents cbxDenialReason As System.Windows.Forms.ComboBox
    Friend WithEvents btnClearDenialReason As System.Windows.Forms.Button
    Friend WithEvents lblApplicantRace1 As System.Windows.Forms.Label
    Friend WithEvents lblCoapplicantRace1 As System.Windows.Forms.Label
    Friend WithEvents lblCoapplicantRace5 As System.Windows.Forms.Label
    Friend WithEvents lblCoapplicantRace4 As System.Windows.Forms.Label
    Friend WithEvents lblCoapplicantRace3 As System.Windows.Forms.Label
    Friend WithEvents lblCoapplicantRace2 As System.Windows.Forms.Label
    Friend WithEvents lblApplicantRace5 As System.Windows.Forms.Label
    Friend WithEvents lblApplicantRace4 As System.Windows.Forms.Label
    Friend WithEvents lblApplicantRace3 As System.Windows.Forms.Label
    Friend WithEvents lblApplicantRace2 As System.Windows.Forms.Label
    Friend WithEvents btnBuildTractList As System.Windows.Forms.Button
    Friend WithEvents txtTractList As System.Windows.Forms.TextBox

End Class
