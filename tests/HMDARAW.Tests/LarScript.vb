''' <summary>
''' A stage-by-stage script on the running program's LAR search screen. Each tick, once the frame
''' has loaded, first answers an open message box (logged; "Yes" when offered, else "OK") and then
''' runs the next stage of Run; Run returns False to try the same stage again. Clicks that open a
''' modal form or a message box go through Later, so the tick ends and later ticks run inside it.
''' </summary>
Public MustInherit Class LarScript
    Implements IScript


    Protected Stage As Integer
    Protected Search As HMDARAW.frmLarSearch
    Protected Frame As Form
    Private _done As Boolean

    Protected MustOverride Function Run(ByVal log As Text.StringBuilder) As Boolean

    Public Sub Tick(ByVal tick As Integer, ByVal log As Text.StringBuilder) Implements IScript.Tick
        Dim text As String = ProgramRunner.AnswerOpenDialog(Nothing)
        If text <> "" Then log.AppendLine("MESSAGE " & text)
        If text IsNot Nothing Then Return
        Frame = ProgramRunner.FindForm("frmFrame")
        If _done OrElse Frame Is Nothing Then Return
        Search = HMDARAW.classReferenceManager._frmLarSearch
        If Search.Dock <> DockStyle.Fill Then Return
        Try
            If tick > 600 Then Throw New TimeoutException("stage " & Stage)
            If Run(log) Then Stage += 1
        Catch ex As Exception
            log.AppendLine("ERROR " & ex.ToString)
            For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray
                If f IsNot Frame AndAlso f.Visible AndAlso f.Modal Then f.Close()
            Next
            Finish()
        End Try
    End Sub

    ''' <summary>Closes the frame, which ends Main.</summary>
    Protected Function Finish() As Boolean
        _done = True
        ProgramRunner.CloseFrame(Frame)
        Return True
    End Function

    ''' <summary>Runs an action from the message loop, after this tick.</summary>
    Protected Function Later(ByVal action As MethodInvoker) As Boolean
        Frame.BeginInvoke(action)
        Return True
    End Function

    ''' <summary>Chooses an institution of the main criteria (value RID and agency), as the Name list does.</summary>
    Protected Sub PickInstitution(ByVal ridAgency As String)
        Search.btnReset.PerformClick()
        Search._ucSearch.cbxInstName.SelectedValue = ridAgency
    End Sub

    ''' <summary>Chooses a value of a main-criteria list that is (re)loaded when it gets the focus.</summary>
    Protected Shared Sub Pick(ByVal list As ComboBox, ByVal value As Object)
        list.Focus()
        list.SelectedValue = value
    End Sub

    ''' <summary>True once the last Display LAR has ended (its status label is set).</summary>
    Protected Function Displayed() As Boolean
        Return Search.lblStatus.Text <> "" AndAlso ProgramRunner.FindForm("frmProgress") Is Nothing
    End Function

    ''' <summary>True once the program has reported n completed LAR exports.</summary>
    Protected Shared Function Exported(ByVal log As Text.StringBuilder, ByVal n As Integer) As Boolean
        Return Text.RegularExpressions.Regex.Matches(log.ToString, "Export of LAR records completed!").Count >= n
    End Function

    Protected Function Sequences() As String
        Return String.Join(" ", Search.LarRowCollection.Cast(Of HMDARAW.classLarRow).Select(Function(r) r.sequence).OrderBy(Function(s) s))
    End Function

    ''' <summary>
    ''' Runs a script on fresh sample databases with the HMDA settings (tips off; warning and display
    ''' limits as given); returns the log.
    ''' </summary>
    Public Shared Function RunOnSample(ByVal script As Type, ByRef dir As String, Optional ByVal warning As String = "5000", Optional ByVal maxDisplay As String = "50000") As String
        dir = ProgramRunner.MakeDatabases(ProgramRunner.SampleData)
        For Each setting As String() In New String()() {New String() {"AppName", "HMDA"}, New String() {"CDCount", "3"}, New String() {"TIPS", "NO"}, _
                                                          New String() {"Warning", warning}, New String() {"MaxDisplayCount", maxDisplay}}
            ProgramRunner.SetConfig(setting(0), setting(1))
        Next
        Dim log As String = ProgramRunner.Run(dir, script)
        Console.WriteLine(log)
        StringAssert.DoesNotContain("ERROR", log)
        Return log
    End Function
End Class
