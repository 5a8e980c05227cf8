' Runs a license activation wizard that starts on a choose-action page whose buttons jump to
' viewing the current key, applying a key file, or requesting activation with or without a serial.
' BeforeSwitchPages intercepts forward moves. From either request page it builds an XML request,
' uploads it and moves to the finish page itself. From the key-file page it loads the file to fill
' the info page, and leaving the info page uploads the key. TextChanged validators and
' AfterSwitchPages toggle NextEnabled. The server name and application name given to the public
' constructor are shared by every license controller call and most dialogs.
Imports QuataRo.Shared
Imports QuataRo.Shared.Components
Imports QuataRo.Shared.Dialogs
Imports QuataRo.Shared.Licensing

Imports System.IO

Public Class frmActivationWizard
#Region "Variables"
    ''' <summary>
    ''' Caption for most dialogs; the private constructor defaults it to the product name before the
    ''' public one overwrites it.
    ''' </summary>
    Private ApplicationName As String
    Private EncodedKey As String
    ''' <summary>
    ''' Passed to FlowCollectorLicenseController.Load whenever the current license is read or a key
    ''' is uploaded.
    ''' </summary>
    Private ServerName As String
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Runs designer initialization and opens the choose-action page, so callers must go through
    ''' the public overload to supply the server name.
    ''' </summary>
    Private Sub New()
        ' Llamada necesaria para el Diseñador
        InitializeComponent()
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent()
        ApplicationName = Application.ProductName
        wizActivation.ActivatePage(PageChooseAction)
    End Sub

    Sub New(ByVal ApplicationName As String, ByVal EncodedKey As String, ByVal ServerName As String)
        Me.New()
        Me.ApplicationName = ApplicationName
        Me.EncodedKey = EncodedKey
        Me.ServerName = ServerName
    End Sub
#End Region

#Region "Wizard events wizard tasks"

#Region "Wizard select buttons events"
    ''' <summary>
    ''' Each choose-action button jumps straight to its page rather than using the wizard's Next
    ''' order.
    ''' </summary>
    Private Sub cmdLinkActiveKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLinkActiveKey.Click
        wizActivation.ActivatePage(PageCurrentKey)
    End Sub

    Private Sub cmdActivate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdActivate.Click
        wizActivation.ActivatePage(PageActivation)
    End Sub

    Private Sub cmdRegister_Click2(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRegisterNoSerial.Click
        wizActivation.ActivatePage(PageRequestNoSerial)
    End Sub

    Private Sub cmdRegister2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRegister.Click
        wizActivation.ActivatePage(PageRequestSerial)
    End Sub


#End Region

#Region "Wizard page change events"
    ''' <summary>
    ''' NewIndex = OldIndex + 1 means a forward move. Backward moves from the request and key-file
    ''' pages pass through untouched.
    ''' </summary>
    Private Sub wizActivation_BeforeSwitchPages(ByVal sender As Object, ByVal e As QuataRo.Shared.Components.WizardBuilder.Wizard.BeforeSwitchPagesEventArgs) Handles wizActivation.BeforeSwitchPages
        Try
            Cursor.Current = Cursors.WaitCursor

            ' Are we requesting an activation request
            If e.OldPage Is Me.PageRequestNoSerial AndAlso (e.NewIndex = e.OldIndex + 1) Then
                ' Build the activation request message
                Me.BuildActivationRequest()
                ' The default move is cancelled because BuildActivationRequest either activates
                ' PageFinish itself or leaves the user on this page when a field is missing.
                e.Cancel = True
            ElseIf e.OldPage Is Me.PageRequestSerial AndAlso (e.NewIndex = e.OldIndex + 1) Then
                ' Build the activation request message
                Me.BuildActivationRequest(True)
                e.Cancel = True
            ElseIf e.OldPage Is Me.PageActivation AndAlso (e.NewIndex = e.OldIndex + 1) Then
                ' Validate that the file is an authentic key
                Cursor.Current = Cursors.WaitCursor
                ' The key file is loaded and shown on the info page. If no file exists at the
                ' path, the move is cancelled with a damage message.
                If Not Me.ValidateNewKey(txtActivationKeyPath.Text) Then
                    VDialog.Show(My.Resources.LicenseResources.DAMAGE, Me.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    e.Cancel = True
                End If
            ElseIf e.OldPage Is Me.PageActivationInfo Then
                Cursor.Current = Cursors.WaitCursor
                If Me.SaveNewKeyLocation(txtActivationKeyPath.Text) Then
                    LinkTextBuilder.SetLinkText(lblFinishText, My.Resources.LicenseResources.ActivationKeyAppliedSuccessfully)
                Else
                    LinkTextBuilder.SetLinkText(lblFinishText, My.Resources.LicenseResources.CannotApplyActivationKey)
                End If
            ElseIf e.OldPage Is Me.PageChooseAction AndAlso e.NewPage Is Me.PageCurrentKey Then
                ' Loading the current license can throw; the catch below only shows the message
                ' and leaves e.Cancel unset, so the switch still happens.
                Me.ShowKeyInfo()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, Application.ProductName, _
                                        MessageBoxButtons.OK, _
                                        MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub wizActivation_AfterSwitchPages(ByVal sender As Object, ByVal e As QuataRo.Shared.Components.WizardBuilder.Wizard.AfterSwitchPagesEventArgs) Handles wizActivation.AfterSwitchPages
        Try
            Cursor.Current = Cursors.WaitCursor
            If e.NewPage Is PageRequestNoSerial Then
                ' The Windows user name is prefilled and selected so typing replaces it.
                txtOwner.Text = Environment.UserName
                txtOwner.SelectAll()
                txtOwner.Focus()
                ' Assigning the same text raises no TextChanged, so the validator is called
                ' directly to set NextEnabled for the prefilled form.
                Me.ValidateActivationRequestForm()
            ElseIf e.NewPage Is PageRequestSerial Then
                txtRequestSerial.Focus()
                ' The fields may already hold text from an earlier visit, so Next is re-evaluated
                ' on entry.
                ValidateRequestSerialType(sender, e)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)

        End Try
    End Sub

#End Region

#Region "Validation methods"
    ''' <summary>
    ''' Builds a &lt;Registration&gt; XML document, adds the computer ID from the license controller
    ''' and uploads it via a temp file. If the upload fails, it offers to save the request for
    ''' manual sending. Returning early on missing fields leaves the user on the current page,
    ''' because the caller has already cancelled the move.
    ''' </summary>
    Private Sub BuildActivationRequest(Optional ByVal Serial As Boolean = False)
        Cursor.Current = Cursors.WaitCursor
        If Serial AndAlso txtRequestSerial.Text.IsNullOrWhitespace Then
            VDialog.Show(My.Resources.LicenseResources.FillSerialNumberToContinueActivation, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        If Not Serial AndAlso (txtOwner.Text.IsNullOrWhitespace OrElse txtEmail.Text.IsNullOrWhitespace) Then
            VDialog.Show(My.Resources.LicenseResources.FILLOWNER, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' Build the activation request
        Dim ActivationRequest As New Xml.XmlDocument()
        ActivationRequest.AppendChild(ActivationRequest.CreateElement("Registration"))
        Dim RootNode As Xml.XmlElement = ActivationRequest.DocumentElement
        ' The fixed "2.0" goes in the Version element and is separate from the ProductVersion
        ' written below.
        RootNode.AppendChild(ActivationRequest.CreateElement(WellKnownAttributes.Version)).InnerText = "2.0"
        RootNode.AppendChild(ActivationRequest.CreateElement(WellKnownAttributes.ApplicationName)).InnerText = ApplicationName
        RootNode.AppendChild(ActivationRequest.CreateElement(WellKnownAttributes.ApplicationVersion)).InnerText = Application.ProductVersion


        If Serial Then
            RootNode.AppendChild(ActivationRequest.CreateElement(WellKnownAttributes.Serial)).InnerText = txtRequestSerial.Text
            RootNode.AppendChild(ActivationRequest.CreateElement(WellKnownAttributes.Email)).InnerText = txtRequestEmail.Text
            RootNode.AppendChild(ActivationRequest.CreateElement(WellKnownAttributes.Comment)).InnerText = txtRequestComment.Text
        Else
            RootNode.AppendChild(ActivationRequest.CreateElement(WellKnownAttributes.Owner)).InnerText = txtOwner.Text
            RootNode.AppendChild(ActivationRequest.CreateElement(WellKnownAttributes.Contact)).InnerText = txtContact.Text
            RootNode.AppendChild(ActivationRequest.CreateElement(WellKnownAttributes.Address)).InnerText = txtAddress.Text
            RootNode.AppendChild(ActivationRequest.CreateElement(WellKnownAttributes.Email)).InnerText = txtEmail.Text
            RootNode.AppendChild(ActivationRequest.CreateElement(WellKnownAttributes.Comment)).InnerText = txtComment.Text
        End If


        Dim pckLicense As New FlowCollectorLicenseController()

        Try
            ' A failed Load is ignored, so GetID is still attempted. Only a GetID failure reaches
            ' the outer catch.
            Try
                pckLicense.Load(ServerName)
            Catch

            End Try

            ' Include the hwid
            RootNode.AppendChild(ActivationRequest.CreateElement(WellKnownAttributes.ComputerID)).InnerText = (pckLicense.GetID())
        Catch ex As Exception
            MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Re-activating the selected page keeps the user where they are after the error.
            wizActivation.ActivatePage(wizActivation.SelectedPage)
            Exit Sub
        End Try

        ' Save the activation request and send it to the server
        Try
            ' A name such as "<temp>\<guid>.rk" with the GUID in hyphenated "D" format. The same
            ' GUID, recovered by stripping the extension, is the identifier passed to
            ' StartActivationLookup.
            Dim tmpReq As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("D") + ".rk")
            ActivationRequest.Save(tmpReq)

            Dim wc As New Net.WebClient()
            wc.UploadFile(WellKnownAttributes.UploadAddress, tmpReq)

            pckLicense.StartActivationLookup(Path.GetFileNameWithoutExtension(tmpReq))
            LinkTextBuilder.SetLinkText(lblFinishText, My.Resources.LicenseResources.ActivationRequestSent)
            wizActivation.ActivatePage(PageFinish)
            Try
                ' A failed delete is ignored and leaves the request file in the temp folder.
                File.Delete(tmpReq)
            Catch

            End Try


        Catch ex As Exception
            ' Unable to send the activation... Let's try to save the file and ask our client to send this file
            If VDialog.Show(My.Resources.LicenseResources.CannotContactQuataRoMsg, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.Cancel Then
                ' Cancel leaves the user on the current request page.
                Exit Sub
            End If

            Try
                Dim sf As New SaveFileDialog()
                sf.Filter = My.Resources.LicenseResources.REGFILTER
                sf.FileName = "register.rk"
                If sf.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    ' Save the file
                    ActivationRequest.Save(sf.FileName)
                    ' After a successful save the form closes with a Cancel result, since no
                    ' activation happened.
                    Me.DialogResult = Windows.Forms.DialogResult.Cancel
                    Me.Close()
                End If
            Catch ex2 As Exception
                MessageBox.Show(String.Format(My.Resources.LicenseResources.CANNOTSAVE, ex2.Message))
            End Try
            ' Reached whether the file was saved, the save dialog was dismissed, or saving failed.
            LinkTextBuilder.SetLinkText(lblFinishText, My.Resources.LicenseResources.CannotContactQuataRoLabel)
            wizActivation.ActivatePage(PageFinish)
        End Try


    End Sub

    ''' <summary>
    ''' Next is allowed only when the serial matches the pattern and the email is not blank; the
    ''' email format itself is not checked here.
    ''' </summary>
    Private Sub ValidateRequestSerialType(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtRequestSerial.TextChanged, txtRequestEmail.TextChanged
        Dim CanContinue As Boolean = False
        ' Each "?" matches exactly one character, so "AB12-CD34-EF56-GH78" matches while
        ' "AB12CD34EF56GH78" or a five-character group does not.
        Dim guidLike As String = "????-????-????-????"
        If txtRequestSerial.Text Like guidLike Then
            ' A match marks the field with "OK"; otherwise the mark is cleared.
            IconProvider.SetError(txtRequestSerial, "OK")
            CanContinue = True
        Else
            IconProvider.SetError(txtRequestSerial, String.Empty)
            CanContinue = False
        End If

        If txtRequestEmail.Text.IsNullOrWhitespace Then
            CanContinue = False
        End If

        wizActivation.NextEnabled = CanContinue
    End Sub

    ''' <summary>
    ''' Owner only needs to be non-empty, so whitespace passes; address must be non-blank, and email
    ''' must pass IsEmail. Contact and comment are optional and are not watched.
    ''' </summary>
    Private Sub ValidateActivationRequestForm(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOwner.TextChanged, txtAddress.TextChanged, txtEmail.TextChanged
        wizActivation.NextEnabled = (txtOwner.Text <> String.Empty) AndAlso _
        (txtEmail.Text <> String.Empty) AndAlso (IsEmail(txtEmail.Text)) AndAlso (Not txtAddress.Text.IsNullOrWhitespace)
    End Sub

    Private Shared Function IsEmail(ByVal inputEmail As String) As Boolean
        Dim emailExpr As New System.Text.RegularExpressions.Regex("^([a-zA-Z0-9_\-\.]+)@((\[[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.)|(([a-zA-Z0-9\-]+\.)+))([a-zA-Z]{2,4}|[0-9]{1,3})(\]?)$")
        Return emailExpr.IsMatch(inputEmail)
    End Function

    ''' <summary>
    ''' Parameterless overload for calls made outside a TextChanged event.
    ''' </summary>
    Private Sub ValidateActivationRequestForm()
        ValidateActivationRequestForm(Nothing, EventArgs.Empty)
    End Sub

#End Region

#Region "Key management methods and events"
    ''' <summary>
    ''' Fills the current-key page from an already loaded controller. Owner and Serial have their
    ''' own boxes, so they are left out of the attribute list, whose entries read "Key: Value".
    ''' </summary>
    Sub ShowKeyInfo(ByVal License As FlowCollectorLicenseController)
        ' Show all the info of current registration card
        txtKeyOwner.Text = License.Key().GetAttribute(WellKnownAttributes.Owner, "")
        txtKeySerial.Text = License.Key().GetAttribute(WellKnownAttributes.Serial, "")
        txtKeyValidTo.Text = License.GetExpireDate().ToString()
        txtKeySupportTo.Text = License.Key().GetSubscriptionTo().ToString()
        txtKeyDescription.Text = License.Key().KeyDescription.ToString()
        lstKeyAttributes.Items.Clear()
        lstKeyAttributes.Items.AddRange((From x As KeyValuePair(Of String, String) _
                                            In License.Key().Attributes _
                                        Where (x.Key <> WellKnownAttributes.Owner) AndAlso (x.Key <> WellKnownAttributes.Serial) _
                                        Select x.Key + ": " + x.Value).ToArray())

        ' When the key is valid the error label's text is cleared, but its visibility is not
        ' changed.
        If License.Validate() = EnumVerifyResult.OK Then
            lblKeyError.Text = String.Empty
        Else
            lblKeyError.Text = My.Resources.LicenseResources.INVALID
            lblKeyError.Show()
        End If

    End Sub

    ''' <summary>
    ''' Unlike the other loads in this form, a Load failure here is not swallowed and propagates to
    ''' the BeforeSwitchPages handler.
    ''' </summary>
    Sub ShowKeyInfo()
        Dim License As New FlowCollectorLicenseController()
        License.Load(Me.ServerName)
        Me.ShowKeyInfo(License)
    End Sub

    ''' <summary>
    ''' Validates the new key file and displays its info
    ''' </summary>
    ''' <param name="Filename">The key file name</param>
    ''' <returns>Whether the key file was valid or not</returns>
    Function ValidateNewKey(ByVal Filename As String) As Boolean
        ' The existence check and load both use the text box path. A missing file returns False
        ' and leaves the info controls as they were.
        If IO.File.Exists(txtActivationKeyPath.Text) Then
            ' Store the key info to our controls on page info
            Dim LicenseKey As New FlowCollectorLicenseController()
            ' Exceptions from loading or reading the key propagate to BeforeSwitchPages, which
            ' shows them without cancelling the move.
            LicenseKey.Load(txtActivationKeyPath.Text, True)

            txtActivateValidTo.Text = LicenseKey.GetExpireDate().ToString()
            txtActivateSupportTo.Text = LicenseKey.Key().GetSubscriptionTo().ToString()
            txtActivateOwner.Text = LicenseKey.Key().GetAttribute(WellKnownAttributes.Owner, "")
            txtActivateSerial.Text = LicenseKey.Key().GetAttribute(WellKnownAttributes.Serial, "")
            txtActivateDescription.Text = LicenseKey.Key().KeyDescription
            lstActivateAttributes.Items.Clear()
            lstActivateAttributes.Items.AddRange((From x As KeyValuePair(Of String, String) _
                                                In LicenseKey.Key().Attributes _
                                            Where (x.Key <> WellKnownAttributes.Owner) AndAlso (x.Key <> WellKnownAttributes.Serial) _
                                            Select x.Key + ": " + x.Value).ToArray())

            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Uploads the new key file to the license controller
    ''' </summary>
    Private Function SaveNewKeyLocation(ByVal FileName As String) As Boolean
        ' Any failure, from reading the file or from uploading, is shown in a dialog and turned
        ' into False, which selects the cannot-apply finish text.
        Try
            Dim pck As New FlowCollectorLicenseController()
            Try
                ' A failed Load is ignored, so the upload is still attempted on the controller.
                pck.Load(ServerName)

            Catch
            End Try


            pck.UploadKey(IO.File.ReadAllBytes(FileName))
            Return True


        Catch ex As Exception
            VDialog.Show(My.Resources.LicenseResources.CannotSaveActivationKeyLocation + vbCrLf + ex.Message, ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    Private Sub btnChooseFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChooseFile.Click
        Dim frm As New OpenFileDialog
        frm.Filter = My.Resources.LicenseResources.KEYFILTER
        ' Using disposes the dialog after it closes.
        Using fd As OpenFileDialog = frm
            If fd.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                ' Setting the path raises TextChanged, which runs ValidateKeyExist to update Next.
                txtActivationKeyPath.Text = fd.FileName
            End If
        End Using
    End Sub

    Private Sub ValidateKeyExist(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtActivationKeyPath.TextChanged
        ' Only existence is checked here; the file's contents are checked by ValidateNewKey when
        ' Next is pressed.
        wizActivation.NextEnabled = File.Exists(txtActivationKeyPath.Text)
    End Sub
#End Region

#End Region
End Class
