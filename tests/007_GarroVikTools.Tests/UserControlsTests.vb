Imports System.Windows.Forms
Imports GarroVik.Tools.UserControls

Public Class UserControlsTests

    ''' <summary>
    ''' Show creates the window and its buttons; Button.PerformClick raises Click only on a button
    ''' that can be selected, so each dialog is shown before its button is clicked.
    ''' </summary>
    <Fact>
    Public Sub MessageDialogAnswersByTheCaptionOfTheButtonClicked()
        Using oDialog As New MessageDialog("Top", "Title", "Delete the file?", MessageBoxIcon.Question, MessageBoxButtons.YesNo,
                                           MessageDialog.UserDefaultButtonEnum.Button2, "more details")
            oDialog.Show()
            Assert.Equal("Top", oDialog.Text)
            ' With YesNo buttons the accept button still answers Yes, even though Button2 is
            ' passed as the default.
            oDialog.AcceptButton.PerformClick()
            Assert.Equal(DialogResult.Yes, oDialog.DialogResult)
        End Using
        Using oDialog As New MessageDialog("Top", "Title", "Delete the file?", MessageBoxIcon.Question, MessageBoxButtons.YesNo,
                                           MessageDialog.UserDefaultButtonEnum.Button2)
            oDialog.Show()
            oDialog.CancelButton.PerformClick()
            Assert.Equal(DialogResult.No, oDialog.DialogResult)
        End Using
    End Sub

    <Fact>
    Public Sub TrayNotificationShowsTitleAndMessage()
        Using oOwner As New Form With {.ShowInTaskbar = False}
            oOwner.Show()
            ' The call returns a pair: a success flag and the tray NotifyIcon, which carries the
            ' balloon title and text.
            Dim r = WindowsNotification.exectuteWindowsNotification("Backup finished", 0, "ConfigTool", Nothing, oOwner)
            Assert.True(r.Item1)
            Assert.Equal("ConfigTool", r.Item2.BalloonTipTitle)
            Assert.Equal("Backup finished", r.Item2.BalloonTipText)
            ' Disposing the icon takes it out of the tray; the owner form is closed by its Using
            ' block.
            r.Item2.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub HandledExceptionReportShowsAnErrorInItsDialog()
        Dim strShown As String = Nothing
        Dim oTimer As New Timer With {.Interval = 200}
        ' A Windows Forms timer ticks only while this thread pumps messages, so the check relies
        ' on logLog pumping them while its dialog is open. Each tick looks for a visible
        ' ExceptionDialog, records the text of its top-level controls joined with |, and closes it
        ' so logLog can return.
        AddHandler oTimer.Tick,
            Sub()
                For Each oForm As Form In Application.OpenForms
                    If TypeOf oForm Is GarroVik.Tools.Logging.ExceptionDialog AndAlso oForm.Visible Then
                        strShown = String.Join("|", oForm.Controls.Cast(Of Control).Select(Function(c) c.Text))
                        oForm.Close()
                        Exit For
                    End If
                Next
            End Sub
        oTimer.Start()
        GarroVik.Tools.Logging.clsHandledExceptionReport.logLog(Of GarroVik.Tools.Logging.clsGeneralLog)(
            GarroVik.Tools.Logging.enLogType.ERROR, GarroVik.Tools.Logging.enLogStatus.FAILURE, "Port lost", "COM3 vanished")
        oTimer.Dispose()
        Assert.Contains("Port lost", strShown)
        Assert.Contains("COM3 vanished", strShown)
    End Sub

End Class
