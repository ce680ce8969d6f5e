Imports Microsoft.Win32

Module Module1
    Sub Main()
        Dim i As Integer
        Dim WoL_setting As Integer
        Dim KeyPath As String
        Dim DeviceID As String

        i = 0
        KeyPath = ""
        DeviceID = ""

        ' Scans subkeys 0000 to 0050 in order and stops at the first whose ComponentId matches;
        ' "{0:0000}" turns 7 into "0007".
        Do
            'Scan for the exact Device ID
            Dim nNum As String = String.Format("{0:0000}", i)

            'Setting the Registry Key Reference Path
            Dim RegValuePath As String
            RegValuePath = "System\CurrentControlSet\Control\Class\{4D36E972-E325-11CE-BFC1-08002BE10318}" & "\" & nNum

            'Feature Name
            Dim RegKeyValue As String
            RegKeyValue = "ComponentId"

            Try
                Dim kkey As RegistryKey = Registry.LocalMachine.OpenSubKey(RegValuePath)
                Dim FoundDeviceID As String
                FoundDeviceID = kkey.GetValue(RegKeyValue)
                kkey.Close()

                'To keep the registry key path and the compenent ID.
                KeyPath = RegValuePath
                DeviceID = FoundDeviceID
            Catch ex As Exception
                Console.WriteLine("None Key")
            End Try

            'Checked the exact Device ID
            If (DeviceID = "pci\ven_11ab&dev_4363&subsys_9026104d") Then
                Exit Do
            End If
            i += 1
        Loop While (i <= 50)


        'To set the WoL0 and WoL1
        Dim KeyRef As String
        Dim KeyVar As String
        KeyRef = KeyPath
        KeyVar = "PnPCapabilities"
        WoL_setting = &H120

        ' The write happens only when the scan ended on the matching adapter.
        If (DeviceID = "pci\ven_11ab&dev_4363&subsys_9026104d") Then
            Try
                Dim kkey As RegistryKey = Registry.LocalMachine.OpenSubKey(KeyRef, True)
                ' An Integer value is stored as a DWORD; &H120 is 288.
                kkey.SetValue(KeyVar, WoL_setting)
                kkey.Close()

            Catch Exp As Exception
                Console.WriteLine(Exp.Message)
            End Try
        End If

    End Sub
End Module
