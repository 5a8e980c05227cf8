Imports System.Management
Imports Microsoft.Win32
Imports System.Net.NetworkInformation

''' <summary>
''' Collects hardware and OS identifiers into a dictionary, one named entry per source. Each WMI
''' query has its own Try, so a source that fails or has no data simply leaves its key out, and the
''' result can differ from one machine to the next.
''' </summary>
Friend Class CompInfo
    Public Shared Function GetInfo() As Dictionary(Of String, String)
        Dim Result As New Dictionary(Of String, String)

        Dim moc As ManagementObjectSearcher
        Dim mo As ManagementObject

        'Processor Information
        Try
            ' Dictionary.Add throws on a duplicate key. When WMI returns more than one processor,
            ' the second Add throws, the Catch ends the loop, and only the first processor's value
            ' is kept. The same applies to the other loops below that have no Exit For.
            moc = New ManagementObjectSearcher("root\CIMV2", "SELECT * FROM Win32_Processor")
            For Each mo In moc.Get
                ' If the property is null, ToString throws. The Catch then drops the key instead
                ' of storing an empty value.
                Result.Add("ProcessorId", mo("ProcessorId").ToString)
            Next
        Catch
        End Try


        'CardId
        Try
            moc = New ManagementObjectSearcher("root\CIMV2", "SELECT * FROM CIM_Card")
            For Each mo In moc.Get
                Result.Add("CardID", mo("SerialNumber").ToString)
            Next
        Catch
        End Try

        'OSSerial Number
        Try
            moc = New ManagementObjectSearcher("root\CIMV2", "SELECT * FROM CIM_OperatingSystem")
            For Each mo In moc.Get
                Result.Add("OSSerialNumber", mo("SerialNumber").ToString)
            Next
        Catch
        End Try

        'CDROMID
        Try
            moc = New ManagementObjectSearcher("root\CIMV2", "SELECT * FROM Win32_CDROMDrive")
            For Each mo In moc.Get
                Result.Add("CDROMID", mo("DeviceID").ToString)
                ' Exit For keeps only the first drive WMI reports, so a second drive never reaches
                ' the duplicate-key Add.
                Exit For
            Next
        Catch
        End Try

        'UUID
        Try
            moc = New ManagementObjectSearcher("root\CIMV2", "SELECT UUID FROM Win32_ComputerSystemProduct")
            For Each mo In moc.Get
                Result.Add("UUID", mo("UUID").ToString)
            Next
        Catch
        End Try

        'HDD
        Result.Add("HDD", getHDDID)
        Result.Add("MAC", GetMAC)

        Return Result

    End Function
    ''' <summary>
    ''' Builds the disk identifier by appending the first physical medium's serial number to the
    ''' first disk drive's model. For example, model "ABC" and serial "123" give "ABC123". Without a
    ''' serial it returns the model alone, and without a drive it returns Nothing.
    ''' </summary>
    Private Shared Function getHDDID() As String
        Dim HDDId As String = Nothing
        Try


            Dim searchClass As ManagementObjectSearcher
            Dim oMO As ManagementObject

            'Get Model and Signature for the first found HDD
            Dim sWmiDiskDrive As String = "Model"
            Dim sWmiInterfaceTyp As String = "InterfaceType"
            Dim sWin32DiskNum As String = "Signature"
            Dim ALst As New ArrayList

            searchClass = New ManagementObjectSearcher("SELECT * FROM Win32_DiskDrive")
            For Each oMO In searchClass.Get
                Dim model As String = oMO.Item(sWmiDiskDrive).ToString
                Dim InterfaceTyp As String = oMO.Item(sWmiInterfaceTyp).ToString
                HDDId = model
                Exit For
            Next

            'Get SerialNumber for the first logical Drive

            searchClass = New ManagementObjectSearcher("SELECT * FROM Win32_PhysicalMedia")
            For Each oMO In searchClass.Get
                ' A missing serial stops here and leaves HDDId as just the model read above.
                If oMO("SerialNumber") Is Nothing Then Exit For
                HDDId = HDDId & oMO("SerialNumber").ToString

                Exit For
            Next
        Catch ex As Exception
            ' Passes any WMI error on to GetInfo, which does not catch it.
            Throw ex
        End Try

        Return HDDId
    End Function
    ''' <summary>
    ''' Returns the physical address of the first interface, in enumeration order, whose status is
    ''' Up. It returns Nothing when no interface is up. The result changes if a different adapter is
    ''' up first.
    ''' </summary>
    Private Shared Function GetMAC() As String

        For Each nic As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces
            If nic.OperationalStatus = OperationalStatus.Up Then

                Return nic.GetPhysicalAddress.ToString
            End If
        Next
        Return Nothing
    End Function
End Class
