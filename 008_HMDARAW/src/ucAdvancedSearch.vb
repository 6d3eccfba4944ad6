' Partial Windows Forms user control that declares an advanced-search panel of combo boxes,
' operator selectors, labels and clear buttons for property type, occupancy, loan purpose, loan
' type and extra applicant race criteria. It also holds a per-instance previous-value store, two
' suppression flags, and designer-style construction and disposal.
Partial Public Class ucAdvancedSearch
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Each control instance gets its own holder, created during field initialization before the
    ''' constructor body runs.
    ''' </summary>
    Private AdvancedCriteriaPreviousValue As New classAdvancedCriteriaPreviousValue

    ''' <summary>
    ''' Both suppression flags start False for every new instance.
    ''' </summary>
    Private _blnSuppressSelectedIndexChanged As Boolean = False
    Private _blnSuppressTractListWindow As Boolean = False

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses bind to whichever control object is currently assigned to
    ''' the field.
    ''' </summary>
    Friend WithEvents cbxOccupancy As System.Windows.Forms.ComboBox
    Friend WithEvents cbxPropertyType As System.Windows.Forms.ComboBox
    Friend WithEvents cbxLoanPurpose As System.Windows.Forms.ComboBox
    Friend WithEvents btnClearPropertyType As System.Windows.Forms.Button
    Friend WithEvents cbxPropertyTypeOperator As System.Windows.Forms.ComboBox
    Friend WithEvents lblPropertyType As System.Windows.Forms.Label
    Friend WithEvents btnClearOccupancy As System.Windows.Forms.Button
    Friend WithEvents cbxOccupancyOperator As System.Windows.Forms.ComboBox
    Friend WithEvents lblOccupancy As System.Windows.Forms.Label
    Friend WithEvents btnClearLoanPurpose As System.Windows.Forms.Button
    Friend WithEvents cbxLoanPurposeOperator As System.Windows.Forms.ComboBox
    Friend WithEvents lblLoanPurpose As System.Windows.Forms.Label
    Friend WithEvents btnClearLoanType As System.Windows.Forms.Button
    Friend WithEvents cbxLoanTypeOperator As System.Windows.Forms.ComboBox
    Friend WithEvents lblLoanType As System.Windows.Forms.Label
    Friend WithEvents cbxLoanType As System.Windows.Forms.ComboBox
    Friend WithEvents btnClearApplicantRace3 As System.Windows.Forms.Button
    Friend WithEvents cbxApplicantRace3 As System.Windows.Forms.ComboBox
    Friend WithEvents btnClearApplicantRace2 As System.Windows.Forms.Button
    Friend WithEvents cbxApplicantRace2 As System.Windows.Forms.ComboBox

    Public Sub New()
        InitializeComponent()
    End Sub

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are released only on explicit disposal, and only if the container exists.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base disposal runs in both cases.
        MyBase.Dispose(disposing)
    End Sub

End Class
