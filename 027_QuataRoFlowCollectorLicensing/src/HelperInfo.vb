' Wraps the Flow Collector license controller as a COM-visible class. Load creates and loads the
' controller that Verify and GetElement both read, so it must run first; otherwise they fail with
' a null reference. ShowDialog does not touch that controller.
Imports System.Runtime.InteropServices
Imports QuataRo.Shared.Licensing

<ComClass(HelperInfo.ClassId, HelperInfo.InterfaceId, HelperInfo.EventsId)> _
<ComVisible(True)> Public Class HelperInfo


#Region "COM-Interface"

    Public Const ClassId = "ae6aba9a-5edb-4604-9cf9-49cb209bacd7"
    Public Const InterfaceId = "007fec00-f4d6-4df0-872b-1f78d89623d9"
    Public Const EventsId = "4b608eba-62d4-41af-b363-d1ce864a2872"

    Private pObject As QuataRo.Shared.Licensing.FlowCollectorLicenseController

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub Load()
        pObject = New QuataRo.Shared.Licensing.FlowCollectorLicenseController
        pObject.Load(String.Empty)
    End Sub

    Public Function Verify() As Integer
        ' A key with an empty application name yields -1 before Validate is called.
        If pObject.Key.ApplicationName = String.Empty Then Return -1
        Return pObject.Validate
    End Function

    Public Function GetElement(ByVal key As String) As String
        ' Both date attributes are nullable, so each becomes its string form, or an empty string
        ' when unset. Any other key is passed straight to the controller.
        If key = WellKnownAttributes.ValidTo Then
            Dim d = pObject.Key.GetValidTo
            If d.HasValue Then
                Return d.ToString
            End If
            Return String.Empty
        ElseIf key = WellKnownAttributes.ExpireDate Then
            Dim d = pObject.GetExpireDate
            If d.HasValue Then
                Return d.ToString
            End If
            Return String.Empty
        Else
            Return pObject.GetElement(key)
        End If
    End Function

    Public Sub ShowDialog()
        ' The wizard takes the public key from the class itself rather than from the loaded
        ' controller.
        Using f As New frmActivationWizard("Flow Collector", FlowCollectorLicenseController.GetPublicKey, String.Empty)
            f.ShowDialog()
        End Using
    End Sub

#End Region

End Class
