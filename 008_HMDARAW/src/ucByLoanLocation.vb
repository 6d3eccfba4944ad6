''' <summary>
''' Keeps a state combo box and an MSA combo box filtering each other for a loan-location search.
''' Choosing a state loads that state's MSAs from the database into the MSA box, and choosing an MSA
''' loads its states into the state box. A selected value of 0 rebinds the other box to the full
''' list held by _frmTSSearch. Rebinding goes through the Bind methods, which keep the prior
''' selection and raise the shared suppression flag so the resulting index-change events do not
''' bounce back.
''' </summary>
Public Class ucByLoanLocation
    ''' <summary>
    ''' Starts True so index changes fired while the boxes are first bound on load are ignored.
    ''' </summary>
    Dim blnSuppressSelectedIndexChanged As Boolean = True

    ''''''''''''''''''''''''''''''
    '   * Methods start here.    '
    ''''''''''''''''''''''''''''''
    Private Sub ucByLoanLocation_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            blnSuppressSelectedIndexChanged = True
            ResetComboboxes()
            blnSuppressSelectedIndexChanged = False
        Catch ex As Exception
            _classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
        End Try
    End Sub
    Public Sub ResetComboboxes()
        BindStateComboBox(_frmTSSearch.dvStateWithNA)
        BindMSAComboBox(_frmTSSearch.dvMSA)
    End Sub
    Private Sub BindStateComboBox(ByVal dv As DataView)
        ' Read before rebinding so the same code can be reselected in the new list; with nothing
        ' selected, Convert.ToInt32 of Nothing yields 0.
        Dim intState As Int32 = Convert.ToInt32(cbxState.SelectedValue)
        blnSuppressSelectedIndexChanged = True
        cbxState.ValueMember = "state_code"
        cbxState.DisplayMember = "formatted_state_name"
        ' Assigning DataSource raises SelectedIndexChanged, which the flag set above keeps from
        ' triggering the other box's reload.
        cbxState.DataSource = dv
        cbxState.SelectedValue = intState
        blnSuppressSelectedIndexChanged = False
    End Sub
    Private Sub BindMSAComboBox(ByVal dv As DataView)
        Dim intMSA As Int32 = Convert.ToInt32(cbxMSA.SelectedValue)
        blnSuppressSelectedIndexChanged = True
        cbxMSA.ValueMember = "msa_code"
        cbxMSA.DisplayMember = "formatted_msa_name"
        cbxMSA.DataSource = dv
        cbxMSA.SelectedValue = intMSA
        blnSuppressSelectedIndexChanged = False
    End Sub
    Private Sub cbxState_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxState.SelectedIndexChanged
        Dim dvMSA As DataView
        Dim classSP As classLARSearchParameters
        Dim intState As Int32
        Try
            If blnSuppressSelectedIndexChanged Then Exit Sub
            intState = Convert.ToInt32(cbxState.SelectedValue)
            If intState = 0 Then
                BindMSAComboBox(_frmTSSearch.dvMSA)
                Exit Sub
            End If
            classSP = New classLARSearchParameters
            classSP.intState = intState
            ' Queries MSAs limited to the chosen state; the list then gets the extra row from
            ' AddAllRowMSACombobox before binding.
            dvMSA = New DataView(classDBManager.RetrieveCombobox(classSP, "msa").Tables("msa_list"))
            _frmTSSearch.AddAllRowMSACombobox(dvMSA)
            BindMSAComboBox(dvMSA)
        Catch ex As Exception
            _classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
        End Try
    End Sub
    Private Sub cbxMSA_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxMSA.SelectedIndexChanged
        Dim dvState As DataView
        Dim classSP As classLARSearchParameters
        Dim intMSA As Int32
        Try
            If blnSuppressSelectedIndexChanged Then Exit Sub
            intMSA = Convert.ToInt32(cbxMSA.SelectedValue)
            If intMSA = 0 Then
                BindStateComboBox(_frmTSSearch.dvStateWithNA)
                Exit Sub
            End If

            classSP = New classLARSearchParameters
            classSP.intMSA = intMSA
            ' Mirrors the state handler: queries states limited to the chosen MSA.
            dvState = New DataView(classDBManager.RetrieveCombobox(classSP, "state").Tables("state_list"))
            _frmTSSearch.AddAllRowStateCombobox(dvState)
            BindStateComboBox(dvState)
        Catch ex As Exception
            _classErrorService.DisplayAndLogErrorMessage("WARNING", ex, True)
        End Try
    End Sub
End Class
