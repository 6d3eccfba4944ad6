''' <summary>
''' Binds the state drop-down to the search form's shared state view when the control loads. Each
''' item shows a formatted state name and yields its state code, and a binding failure is shown and
''' logged as a warning.
''' </summary>
Public Class ucByHomeOfficeLocation
    
    Private Sub ucByHomeOfficeLocation_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            cbxState.ValueMember = "state_code"
            cbxState.DisplayMember = "formatted_state_name"
            cbxState.DataSource = classReferenceManager._frmTSSearch.dvState

        Catch excError As Exception
            classReferenceManager._classErrorService.DisplayAndLogErrorMessage("WARNING", excError, True)
            Exit Sub
        End Try

    End Sub
End Class
