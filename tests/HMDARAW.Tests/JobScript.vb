Imports System.Reflection

''' <summary>
''' A script for one job of the running program: once the frame has loaded (splash hidden) each
''' tick runs the next stage of Run, unless a message box is open: that is logged and answered Yes
''' or OK. Run returns False to try the same stage again on the next tick. Actions that open a
''' modal form are posted with BeginInvoke, so the tick ends and the next ticks run inside the
''' form's loop.
''' </summary>
Public MustInherit Class JobScript
    Implements IScript

    Private Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance

    ''' <summary>The stage Run does next.</summary>
    Protected Stage As Integer
    ''' <summary>The text of the last message box answered.</summary>
    Protected LastMessage As String = ""
    Private _done, _failed As Boolean

    Protected MustOverride Function Run(ByVal frame As HMDARAW.frmFrame, ByVal log As Text.StringBuilder) As Boolean

    Public Sub Tick(ByVal tick As Integer, ByVal log As Text.StringBuilder) Implements IScript.Tick
        ' Yes (the disk space question) or OK.
        Dim caption As String = Nothing
        Dim text As String = ProgramRunner.AnswerOpenDialog(caption)
        If text <> "" Then
            LastMessage = text
            log.AppendLine("MESSAGE " & caption & ": " & LastMessage)
        End If
        If text IsNot Nothing Then Return
        Dim frame As HMDARAW.frmFrame = CType(ProgramRunner.FindForm("frmFrame"), HMDARAW.frmFrame)
        ' The frame's Load has ended once the LAR search screen is docked in it.
        If _done OrElse frame Is Nothing OrElse HMDARAW.classReferenceManager._frmLarSearch.Dock <> DockStyle.Fill Then Return
        Try
            If tick > 900 Then Throw New TimeoutException("stage " & Stage)
            If _failed Then
                Finish(frame)
            ElseIf Run(frame, log) Then
                Stage += 1
            End If
        Catch ex As Exception
            ' Ends the run: the forms over the frame close first, so that the frame can close.
            log.AppendLine("ERROR " & ex.ToString)
            _failed = True
        End Try
    End Sub

    ''' <summary>Closes the forms open over the frame, then (on a later tick) the frame, which ends Main.</summary>
    Protected Function Finish(ByVal frame As Form) As Boolean
        ' The last opened form first: Mono closes only the top modal form.
        For Each f As Form In Application.OpenForms.Cast(Of Form).Reverse.ToArray
            If f IsNot frame AndAlso f.Visible AndAlso Not f.IsMdiChild Then
                f.BeginInvoke(New MethodInvoker(AddressOf f.Close))
                Return False
            End If
        Next
        _done = True
        ProgramRunner.CloseFrame(frame)
        Return True
    End Function

    ''' <summary>Clicks a button of the frame's toolbar, as the user does.</summary>
    Protected Shared Sub ClickToolButton(ByVal frame As HMDARAW.frmFrame, ByVal button As Integer)
        Dim e As New ToolBarButtonClickEventArgs(frame.ToolBarRawData.Buttons(button))
        Dim click As MethodInfo = GetType(ToolBar).GetMethod("OnButtonClick", Flags)
        frame.BeginInvoke(New MethodInvoker(Sub() click.Invoke(frame.ToolBarRawData, New Object() {e})))
    End Sub

    ''' <summary>Clicks a menu item later, from the message loop.</summary>
    Protected Shared Sub ClickMenu(ByVal frame As Form, ByVal item As MenuItem)
        frame.BeginInvoke(New MethodInvoker(AddressOf item.PerformClick))
    End Sub

    ''' <summary>Clicks a button later, from the message loop (for buttons that open a modal form).</summary>
    Protected Shared Sub ClickLater(ByVal button As Button)
        button.BeginInvoke(New MethodInvoker(AddressOf button.PerformClick))
    End Sub

    Friend Shared Function FindButton(ByVal parent As Control, ByVal text As String) As Button
        For Each c As Control In parent.Controls
            If TypeOf c Is Button AndAlso c.Text.Replace("&", "") = text Then Return CType(c, Button)
            Dim b As Button = FindButton(c, text)
            If b IsNot Nothing Then Return b
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Answers an open file dialog with a file name in the current (database) folder and its
    ''' Save/Open button; False when none is open.
    ''' (Mono's file dialog is a form that holds its CommonDialog in the field "owner".)
    ''' </summary>
    Friend Shared Function AnswerFileDialog(ByVal fileName As String) As Boolean
        For Each f As Form In Application.OpenForms
            If f.Visible AndAlso f.GetType.Name = "DialogForm" Then
                Dim dialog As Object = GetField(f, "owner")
                If Not TypeOf dialog Is FileDialog Then Continue For
                CType(GetField(dialog, "fileNameComboBox"), ComboBox).Text = Path.Combine(Directory.GetCurrentDirectory, fileName)
                CType(GetField(dialog, "openSaveButton"), Button).PerformClick()
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>Answers an open print dialog with OK; False when none is open.</summary>
    Protected Shared Function AnswerPrintDialog() As Boolean
        For Each f As Form In Application.OpenForms
            If f.Visible AndAlso TypeOf GetField(f, "owner") Is PrintDialog Then
                FindButton(f, "OK").PerformClick()
                Return True
            End If
        Next
        Return False
    End Function

    Protected Shared Function GetField(ByVal o As Object, ByVal name As String) As Object
        Dim t As Type = o.GetType
        Do While t IsNot Nothing
            Dim f As FieldInfo = t.GetField(name, Flags)
            If f IsNot Nothing Then Return f.GetValue(o)
            t = t.BaseType
        Loop
        Return Nothing
    End Function
End Class
