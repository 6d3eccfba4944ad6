' Lets the user pick a printer inside a parent form and keeps the choice in
' HMDARawData.DefaultPrinterName. On load, the list is filled with the installed printers, and the
' stored name is selected; that name is first taken from a new PrintDocument when it is Nothing or
' empty. OK writes the selection back and closes the parent with OK. Cancel closes it without
' changing the name. Set Up edits the shared HMDARawData.DefaultPageSettings through a
' PageSetupDialog.
Imports System.Windows.Forms
Imports System.Drawing.Printing

Public Class ucPrinters

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.ParentForm.DialogResult = DialogResult.Cancel
        Me.ParentForm.Close()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        'get the selected prnter name and set to default
        Dim ps As PrintDocument = New PrintDocument

        Try
            ' With nothing selected, SelectedIndex is -1 and indexing Items throws; the message is
            ' shown, the stored name is kept, and the form still closes with OK.
            HMDARawData.DefaultPrinterName = Convert.ToString(lsbPrinters.Items(lsbPrinters.SelectedIndex))
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Me.ParentForm.DialogResult = DialogResult.OK
        Me.ParentForm.Close()

    End Sub

    Private Sub btnSetUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetUp.Click

        Dim pgsettingsSetting As PageSetupDialog = New PageSetupDialog

        Try
            ' A fresh PageSettings is created when none is stored, so the dialog always has an
            ' object to edit.
            If HMDARawData.DefaultPageSettings Is Nothing Then
                Dim PageSettings1 As PageSettings = New PageSettings
                HMDARawData.DefaultPageSettings = PageSettings1
            End If

            pgsettingsSetting.PageSettings = HMDARawData.DefaultPageSettings
            pgsettingsSetting.ShowDialog()
            ' The dialog's result is not examined, so the settings are written back after either
            ' button.
            HMDARawData.DefaultPageSettings = pgsettingsSetting.PageSettings

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub ucPrinters_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ps As PrintDocument = New PrintDocument
        Try
            ' Nothing and an empty string both fall back to the printer name of a new
            ' PrintDocument.
            If HMDARawData.DefaultPrinterName Is Nothing Then
                'if the user has not yet selected a printer
                HMDARawData.DefaultPrinterName = ps.PrinterSettings.PrinterName
            ElseIf HMDARawData.DefaultPrinterName = "" Then
                HMDARawData.DefaultPrinterName = ps.PrinterSettings.PrinterName
            End If

            Dim sPrinter As String
            For Each sPrinter In PrinterSettings.InstalledPrinters
                lsbPrinters.Items.Add(sPrinter)
            Next

            ' If the stored name is not among the installed printers, IndexOf gives -1 and the
            ' list shows no selection.
            lsbPrinters.SelectedIndex = lsbPrinters.Items.IndexOf(HMDARawData.DefaultPrinterName)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

End Class
