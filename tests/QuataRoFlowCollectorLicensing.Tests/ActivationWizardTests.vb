Imports System.Reflection
Imports QuataRo.FlowCollector.Licensing
Imports QuataRo.Shared.Components.WizardBuilder
Imports QuataRo.Shared.Licensing

Public Class ActivationWizardTests

    Private Shared Function NewWizard() As frmActivationWizard
        ' The wizard gets the Flow Collector application name and public key, and an empty string
        ' as its third argument.
        Return New frmActivationWizard(FlowCollectorLicenseController.ApplicationName, FlowCollectorLicenseController.GetPublicKey(), String.Empty)
    End Function

    ''' <summary>
    ''' Member tries a property first, public or not, and then a non-public instance field, so both
    ''' designer fields and properties can be reached by name.
    ''' </summary>
    Private Shared Function Member(Of T)(wizard As frmActivationWizard, name As String) As T
        Dim p = GetType(frmActivationWizard).GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
        If p IsNot Nothing Then Return CType(p.GetValue(wizard, Nothing), T)
        Return CType(GetType(frmActivationWizard).GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(wizard), T)
    End Function

    <Fact>
    Public Sub ValidateNewKey_RefusesAKeyFileThatDoesNotExist()
        Using wizard = NewWizard()
            Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".key")
            ' A GUID-named path under temp does not exist, so Next must stay disabled and
            ' ValidateNewKey must return False.
            Member(Of TextBox)(wizard, "txtActivationKeyPath").Text = path
            Assert.False(Member(Of Wizard)(wizard, "wizActivation").NextEnabled)
            Assert.False(wizard.ValidateNewKey(path))
        End Using
    End Sub

    <Fact>
    Public Sub RequestWithSerial_NeedsASerialOfFourGroupsAndAnEmail()
        Using wizard = NewWizard()
            Dim wiz = Member(Of Wizard)(wizard, "wizActivation")
            Dim serial = Member(Of TextBox)(wizard, "txtRequestSerial")
            Dim email = Member(Of TextBox)(wizard, "txtRequestEmail")

            ' A serial in four hyphen-separated groups is not enough on its own; the email is also
            ' needed.
            serial.Text = "AB12-CD34-EF56-GH78"
            Assert.False(wiz.NextEnabled)
            email.Text = "admin@example.com"
            Assert.True(wiz.NextEnabled)
            ' The same characters without hyphens fail the four-group rule, so Next is disabled
            ' again even with a valid email.
            serial.Text = "AB12CD34EF56GH78"
            Assert.False(wiz.NextEnabled)
        End Using
    End Sub

    <Fact>
    Public Sub RequestWithoutSerial_NeedsOwnerAddressAndAValidEmail()
        Using wizard = NewWizard()
            Dim wiz = Member(Of Wizard)(wizard, "wizActivation")
            Member(Of TextBox)(wizard, "txtOwner").Text = "Owner"
            Member(Of TextBox)(wizard, "txtAddress").Text = "Street 1"
            ' With owner and address filled, a text without an @ still keeps Next disabled.
            Member(Of TextBox)(wizard, "txtEmail").Text = "not-an-email"
            Assert.False(wiz.NextEnabled)
            Member(Of TextBox)(wizard, "txtEmail").Text = "owner@example.com"
            Assert.True(wiz.NextEnabled)
        End Using
    End Sub

    <Fact>
    Public Sub ChooseAction_OpensThePageOfTheCommand()
        Using wizard = NewWizard()
            ' Show and DoEvents let the form load and the wizard select its first page before that
            ' page is checked.
            wizard.Show()
            Application.DoEvents()
            Dim wiz = Member(Of Wizard)(wizard, "wizActivation")
            Assert.Same(Member(Of WizardPage)(wizard, "PageChooseAction"), wiz.SelectedPage)
            ' Clicking the activate command moves the wizard to PageActivation.
            Member(Of QuataRo.Shared.Components.CommandLink)(wizard, "cmdActivate").PerformClick()
            Assert.Same(Member(Of WizardPage)(wizard, "PageActivation"), wiz.SelectedPage)
        End Using
    End Sub
End Class
