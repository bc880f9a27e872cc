Imports System.Windows.Forms
Imports GarroVik.Tools.UserControls

Public Class UserControlsTests

    <Fact>
    Public Sub MessageDialogAnswersByTheCaptionOfTheButtonClicked()
        Using oDialog As New MessageDialog("Top", "Title", "Delete the file?", MessageBoxIcon.Question, MessageBoxButtons.YesNo,
                                           MessageDialog.UserDefaultButtonEnum.Button2, "more details")
            oDialog.Show()
            Assert.Equal("Top", oDialog.Text)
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

End Class
