Imports GarroVik.SRG

''' <summary>
''' The activation dialog (run under Xvfb): its own checks of the typed product key, and the
''' "Get Key" request, whose hidden service address is not decoded here.
''' </summary>
Public Class ActivationDialogTests

    ''' <summary>
    ''' Clicks OK, lets pending window messages run through DoEvents, and returns the alert text
    ''' that the check left behind.
    ''' </summary>
    Private Shared Function clickOK(oDialog As ApplicationActivationDialog) As String
        oDialog.btnOK.PerformClick()
        Application.DoEvents()
        Return oDialog.lblAlert.Text
    End Function

    <Fact>
    Public Sub MalformedOrInvalidProductKeysAreRejectedByTheDialog()
        Dim oSA As New clsSoftwareActivation
        Using oDialog As New ApplicationActivationDialog(enActivationFormFunction.ApplicationProductKeyDialog, oSA, "")
            oDialog.Show()
            ' Empty and 4-character input get the length message; a 12-character key passes the
            ' form check but is reported as not valid.
            oDialog.tbKey1.Text = ""
            Assert.Equal("Please enter your product key! (12 digits)", clickOK(oDialog))
            oDialog.tbKey1.Text = "12AB"
            Assert.Equal("Please enter your product key! (12 digits)", clickOK(oDialog))
            oDialog.tbKey1.Text = "0123456789AB"
            Assert.Equal("Your product key is not valid!", clickOK(oDialog))
            ' The dialog stays at the product key step and nothing is activated.
            Assert.False(oDialog.tbKey2.Visible)
            Assert.Equal("", oSA.RequestKey)
            Assert.False(oSA.IsActivated)
        End Using

        Dim lstAllowed As New List(Of enLDProducts) From {enLDProducts.ConfigToolLight}
        Using oDialog As New ApplicationActivationDialog(lstAllowed, oSA, "")
            oDialog.Show()
            oDialog.tbKey1.Text = "0123456789AB"
            ' With an allowed-product list, the same key draws the not-supported message instead
            ' of the not-valid one.
            Assert.Equal("Your product key is not supported!", clickOK(oDialog))
        End Using
    End Sub

    <Fact>
    Public Sub GetKeyWithoutTheHiddenServiceAddressEndsInTheDialogsErrorAndAWrongKeyIsRefused()
        Dim oSA As New clsSoftwareActivation(False, "", "0123456789ABCDEF")
        Using oDialog As New ApplicationActivationDialog(enActivationFormFunction.ApplicationActivationKeyDialog, oSA, "")
            oDialog.Show()
            ' In the activation-key step, the request key given to clsSoftwareActivation fills the
            ' first box.
            Assert.Equal("0123456789ABCDEF", oDialog.tbKey1.Text)
            oDialog.btnGetActivationKey.PerformClick()
            Application.DoEvents()
            ' The Get Key request fails, and its error appears in the alert label.
            Assert.StartsWith("Error while getting Activation Key", oDialog.lblAlert.Text)

            oDialog.tbKey2.Text = "01234567"
            Assert.Equal("Your software activation key is not valid!", clickOK(oDialog))
            ' A wrong 8-character activation key leaves DialogResult at None, so the dialog stays
            ' open and nothing is activated.
            Assert.Equal(DialogResult.None, oDialog.DialogResult)
            Assert.False(oSA.IsActivated)
        End Using
    End Sub
End Class
