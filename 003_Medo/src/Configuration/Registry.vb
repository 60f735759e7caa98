Namespace Configuration
    ''' <summary>
    ''' Reads and writes registry values under a full key path, such as "HKCU\Software\Company\Name".
    ''' </summary>
    Public NotInheritable Class Registry

        ''' <summary>
        ''' Read value from registry.
        ''' </summary>
        ''' <param name="keyName">Full key name, starting with its hive.</param>
        ''' <param name="valueName">Value name.</param>
        ''' <param name="defaultValue">Default value if key or value is not found.</param>
        Public Shared Function Read(ByVal keyName As String, ByVal valueName As String, ByVal defaultValue As Integer) As Integer
            Try
                Dim registryHive As Microsoft.Win32.RegistryKey
                Medo.Application.Profile.SetHive(registryHive, keyName)
                Dim regKey = registryHive.OpenSubKey(keyName, False)
                If regKey Is Nothing Then Return defaultValue
                Dim value As Object = regKey.GetValue(valueName, defaultValue)
                regKey.Close()
                Return CType(value, Integer)
            Catch ex As Exception
                Return defaultValue
            End Try
        End Function

        ''' <summary>
        ''' Write value to registry. Missing key is created.
        ''' </summary>
        ''' <param name="keyName">Full key name, starting with its hive.</param>
        ''' <param name="valueName">Value name.</param>
        ''' <param name="value">Value to write.</param>
        Public Shared Sub Write(ByVal keyName As String, ByVal valueName As String, ByVal value As Integer)
            Dim registryHive As Microsoft.Win32.RegistryKey
            Medo.Application.Profile.SetHive(registryHive, keyName)
            Dim regKey = registryHive.OpenSubKey(keyName, True)
            If regKey Is Nothing Then regKey = registryHive.CreateSubKey(keyName)
            regKey.SetValue(valueName, value)
            regKey.Close()
        End Sub

    End Class
End Namespace
