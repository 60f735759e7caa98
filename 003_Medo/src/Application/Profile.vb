Namespace Application
    ''' <summary>
    ''' Save and load program options to and from registry.
    ''' </summary>
    Public NotInheritable Class Profile

        ''' <summary>
        ''' Set or get use of cache.
        ''' Under normal circumstances keep this true.
        ''' </summary>
        Shared Property UseCache() As Boolean
            Get
                Return xUseCache
            End Get
            Set(ByVal Value As Boolean)
                ' Writes skip the cache while it is off, so entries from before may be stale. Any
                ' change of the flag therefore starts from an empty cache.
                If Value <> xUseCache Then
                    ClearCache()
                End If
                xUseCache = Value
            End Set
        End Property
        Private Shared xUseCache As Boolean = True
        Private Shared xCacheHash As New Collections.Hashtable

        ''' <summary>
        ''' Remove all values from cache.
        ''' </summary>
        Shared Sub ClearCache()
            ' Only the in-memory copies go; registry values stay as they are.
            xCacheHash.Clear()
        End Sub

        ''' <summary>
        ''' Gets or sets registry key name. Default is "HKCU\Software\Company\Name".
        ''' </summary>
        Shared Property KeyName() As String
            Get
                ' An empty name means the default, which is rebuilt from the assembly's company
                ' and product on every get.
                If xKeyName.Length = 0 Then
                    Return "HKCU\Software\" & Assembly.Company & "\" & Assembly.Name
                Else
                    Return xKeyName
                End If
            End Get
            Set(ByVal Value As String)
                xKeyName = Value
            End Set
        End Property
        Private Shared xKeyName As String = ""

        ''' <summary>
        ''' Read value from registry, using "HKCU\Software\Company\Name" as a key, found in Medo.Application.Profile.KeyName.
        ''' </summary>
        ''' <param name="valueName">Value name.</param>
        ''' <param name="defaultValue">Default value if value is not found.</param>
        Shared Function Read(ByVal valueName As String, ByVal defaultValue As String) As String
            If Profile.xUseCache Then
                If xCacheHash.ContainsKey(valueName) Then
                    Return Convert.CToString(xCacheHash(valueName))
                End If
            End If

            Dim result As String
            ' An app setting overrides the registry. In VB, comparing a String to Nothing with =
            ' is also true for "", so an empty app setting falls back to the registry.
            If System.Configuration.ConfigurationSettings.AppSettings(valueName) = Nothing Then
                Try
                    Dim keyname = Profile.KeyName
                    Dim registryHive As Microsoft.Win32.RegistryKey
                    SetHive(registryHive, keyname)
                    registryHive = registryHive.OpenSubKey(keyname, False)
                    ' If the key does not exist, OpenSubKey returns Nothing and this line throws,
                    ' so the Catch returns defaultValue.
                    result = registryHive.GetValue(valueName, defaultValue).ToString
                    registryHive.Close()
                    registryHive = Nothing
                Catch ex As Exception
                    result = defaultValue
                End Try
            Else
                result = System.Configuration.ConfigurationSettings.AppSettings(valueName)
            End If

            ' Every read is written back. The registry then holds the value actually used,
            ' including an app-setting override or the default, and the cache is filled for the
            ' next read.
            Write(valueName, result)
            Return result
        End Function

        ''' <summary>
        ''' Read value from registry, using "HKCU\Software\Company\Name" as a key, found in Medo.Application.Profile.KeyName.
        ''' </summary>
        ''' <param name="valueName">Value name.</param>
        ''' <param name="defaultValue">Default value if value is not found.</param>
        Shared Function Read(ByVal valueName As String, ByVal defaultValue As Integer) As Integer
            If Profile.xUseCache Then
                If xCacheHash.ContainsKey(valueName) Then
                    Return Convert.CToInteger(xCacheHash(valueName))
                End If
            End If

            Dim result As Integer
            If System.Configuration.ConfigurationSettings.AppSettings(valueName) = Nothing Then
                Try
                    Dim keyname = Profile.KeyName
                    Dim registryHive As Microsoft.Win32.RegistryKey
                    SetHive(registryHive, keyname)
                    registryHive = registryHive.OpenSubKey(keyname, False)
                    ' A value stored as text, such as "12", is converted here too. A value that
                    ' cannot convert throws, and the default is used.
                    result = CType(registryHive.GetValue(valueName, defaultValue), Integer)
                    registryHive.Close()
                    registryHive = Nothing
                Catch ex As Exception
                    result = defaultValue
                End Try
            Else
                Try
                    result = CInt(System.Configuration.ConfigurationSettings.AppSettings(valueName))
                Catch ex As Exception
                    result = defaultValue
                End Try
            End If
            Write(valueName, result)
            Return result
        End Function

        ''' <summary>
        ''' Write value to registry, using "HKCU\Software\Company\Name" as a key, found in Medo.Application.Profile.KeyName.
        ''' </summary>
        ''' <param name="valueName">Value name.</param>
        ''' <param name="value">Value to write.</param>
        Shared Sub Write(ByVal valueName As String, ByVal value As String)
            Try
                Dim keyname = Profile.KeyName
                Dim registryHive As Microsoft.Win32.RegistryKey
                SetHive(registryHive, keyname)
                Dim regKey = registryHive.OpenSubKey(keyname, True)
                If regKey Is Nothing Then regKey = registryHive.CreateSubKey(keyname)

                regKey.SetValue(valueName, value)
                regKey.Close()
                regKey = Nothing

                If xUseCache Then
                    xCacheHash(valueName) = value
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Write value to registry, using "HKCU\Software\Company\Name" as a key, found in Medo.Application.Profile.KeyName.
        ''' </summary>
        ''' <param name="valueName">Value name.</param>
        ''' <param name="value">Value to write.</param>
        Shared Sub Write(ByVal valueName As String, ByVal value As Integer)
            Try
                Dim keyname = Profile.KeyName
                Dim registryHive As Microsoft.Win32.RegistryKey
                SetHive(registryHive, keyname)
                Dim regKey = registryHive.OpenSubKey(keyname, True)
                If regKey Is Nothing Then regKey = registryHive.CreateSubKey(keyname)

                regKey.SetValue(valueName, value)
                regKey.Close()
                regKey = Nothing

                If xUseCache Then
                    ' Cached values are kept as strings, so 42 is cached as "42" and converted
                    ' back by CToInteger on the next read.
                    xCacheHash(valueName) = CType(value, String)
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Read value from registry, using "HKCU\Software\Company\Name" as a key, found in Medo.Application.Profile.KeyName.
        ''' </summary>
        ''' <param name="valueName">Value name.</param>
        ''' <param name="defaultvalue">Default value if value is not found.</param>
        Shared Function Read(ByVal valueName As String, ByVal defaultvalue As Boolean) As Boolean
            Try
                ' Booleans are stored as integers 0 and 1. Any non-zero stored value, such as 5,
                ' reads as True.
                Dim value As Integer = Read(valueName, CType(IIf(defaultvalue = False, 0, 1), Integer))
                If value = 0 Then Return False Else Return True
            Catch ex As Exception
                Return defaultvalue
            End Try
        End Function

        ''' <summary>
        ''' Write value to registry, using "HKCU\Software\Company\Name" as a key, found in Medo.Application.Profile.KeyName.
        ''' </summary>
        ''' <param name="valueName">Value name.</param>
        ''' <param name="value">Value to write.</param>
        Shared Sub Write(ByVal valueName As String, ByVal value As Boolean)
            Select Case value
                Case False : Write(valueName, 0)
                Case True : Write(valueName, 1)
            End Select
        End Sub

        ''' <summary>
        ''' Read value from registry, using "HKCU\Software\Company\Name" as a key, found in Medo.Application.Profile.KeyName.
        ''' </summary>
        ''' <param name="valueName">Value name.</param>
        ''' <param name="defaultvalue">Default value if value is not found.</param>
        Shared Function Read(ByVal valueName As String, ByVal defaultvalue As Date) As Date
            Try
                ' Dates go through invariant text, so a value saved under one regional setting
                ' parses the same under another.
                Return Convert.CToDateTimeFromInvariant(Read(valueName, Convert.CToInvariant(defaultvalue)))
            Catch ex As Exception
                Return defaultvalue
            End Try
        End Function

        ''' <summary>
        ''' Write value to registry, using "HKCU\Software\Company\Name" as a key, found in Medo.Application.Profile.KeyName.
        ''' </summary>
        ''' <param name="valueName">Value name.</param>
        ''' <param name="value">Value to write.</param>
        Shared Sub Write(ByVal valueName As String, ByVal value As Date)
            Try
                Write(valueName, Convert.CToInvariant(value))
            Catch ex As Exception
                ' A date that cannot be converted is stored as an empty string.
                Write(valueName, "")
            End Try
        End Sub

        ''' <summary>
        ''' Read value from registry, using "HKCU\Software\Company\Name" as a key, found in Medo.Application.Profile.KeyName.
        ''' </summary>
        ''' <param name="valueName">Value name.</param>
        ''' <param name="defaultvalue">Default value if value is not found.</param>
        Shared Function Read(ByVal valueName As String, ByVal defaultvalue As Decimal) As Decimal
            Return Convert.CToDecimalFromInvariant(Read(valueName, Convert.CToInvariant(defaultvalue)))
        End Function

        ''' <summary>
        ''' Write value to registry, using "HKCU\Software\Company\Name" as a key, found in Medo.Application.Profile.KeyName.
        ''' </summary>
        ''' <param name="valueName">Value name.</param>
        ''' <param name="value">Value to write.</param>
        Shared Sub Write(ByVal valueName As String, ByVal value As Decimal)
            Write(valueName, Convert.CToInvariant(value))
        End Sub

        ''' <summary>
        ''' Read value from registry, using "HKCU\Software\Company\Name" as a key, found in Medo.Application.Profile.KeyName.
        ''' </summary>
        ''' <param name="valueName">Value name.</param>
        ''' <param name="defaultvalue">Default value if value is not found.</param>
        Shared Function Read(ByVal valueName As String, ByVal defaultvalue As Double) As Double
            Return Convert.CToDoubleFromInvariant(Read(valueName, Convert.CToInvariant(defaultvalue)))
        End Function

        ''' <summary>
        ''' Write value to registry, using "HKCU\Software\Company\Name" as a key, found in Medo.Application.Profile.KeyName.
        ''' </summary>
        ''' <param name="valueName">Value name.</param>
        ''' <param name="value">Value to write.</param>
        Shared Sub Write(ByVal valueName As String, ByVal value As Double)
            Write(valueName, Convert.CToInvariant(value))
        End Sub

        ''' <summary>
        ''' Read value from registry, using "HKCU\Software\Company\Name" as a key, found in Medo.Application.Profile.KeyName.
        ''' </summary>
        ''' <param name="valueName">Value name.</param>
        ''' <param name="defaultvalue">Default value if value is not found.</param>
        Shared Function Read(ByVal valueName As String, ByVal defaultvalue As System.Drawing.Color) As System.Drawing.Color
            Try
                ' Colours are stored as one ARGB integer. Opaque red, A=255 R=255 G=0 B=0, is
                ' stored as -65536.
                Return System.Drawing.Color.FromArgb(Read(valueName, defaultvalue.ToArgb))
            Catch ex As Exception
                Return defaultvalue
            End Try
        End Function

        ''' <summary>
        ''' Write value to registry, using "HKCU\Software\Company\Name" as a key, found in Medo.Application.Profile.KeyName.
        ''' </summary>
        ''' <param name="valueName">Value name.</param>
        ''' <param name="value">Value to write.</param>
        Shared Sub Write(ByVal valueName As String, ByVal value As System.Drawing.Color)
            Try
                Write(valueName, value.ToArgb)
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Load saved state (location and size) of a form.
        ''' </summary>
        Shared Sub Load(ByVal [class] As System.Windows.Forms.Form)
            ' The form's key is KeyName followed by the control's parent chain, with a backslash
            ' added only when KeyName lacks a trailing one. For example, "HKCU\Software\A\B" and a
            ' form named "Main" give "HKCU\Software\A\B\Main", so each form keeps its own set of
            ' values.
            Dim globalClassName = KeyName & IIf(KeyName.EndsWith("\"), "", "\") & GetClassPath([class])
            Try
                [class].Left = Medo.Configuration.Registry.Read(globalClassName, "Left", [class].Left)
                [class].Top = Medo.Configuration.Registry.Read(globalClassName, "Top", [class].Top)
                [class].Width = Medo.Configuration.Registry.Read(globalClassName, "Width", [class].Width)
                [class].Height = Medo.Configuration.Registry.Read(globalClassName, "Height", [class].Height)
                ' The state is applied after the bounds, which are the Normal-state values saved
                ' above.
                [class].WindowState = CType(Medo.Configuration.Registry.Read(globalClassName, "WindowState", CType([class].WindowState, Integer)), System.Windows.Forms.FormWindowState)
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Save state (location and size) of a form.
        ''' </summary>
        Shared Sub Save(ByVal [class] As System.Windows.Forms.Form)
            Dim globalClassName = KeyName & IIf(KeyName.EndsWith("\"), "", "\") & GetClassPath([class])
            Try
                ' Bounds are saved only in the Normal state, so the maximized or minimized bounds
                ' never replace the ones restored later. WindowState is saved in every state.
                If [class].WindowState = FormWindowState.Normal Then
                    Medo.Configuration.Registry.Write(globalClassName, "Left", [class].Left)
                    Medo.Configuration.Registry.Write(globalClassName, "Top", [class].Top)
                    Medo.Configuration.Registry.Write(globalClassName, "Width", [class].Width)
                    Medo.Configuration.Registry.Write(globalClassName, "Height", [class].Height)
                End If
                Medo.Configuration.Registry.Write(globalClassName, "WindowState", CType([class].WindowState, Integer))
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Load state of a listview.
        ''' </summary>
        Shared Sub Load(ByVal [class] As System.Windows.Forms.ListView)
            Dim globalClassName = KeyName & IIf(KeyName.EndsWith("\"), "", "\") & GetClassPath([class])
            Try
                Dim itm As System.Windows.Forms.ColumnHeader
                For Each itm In [class].Columns
                    ' Widths are keyed by column position as "Column [0]", "Column [1]" and so on,
                    ' so a reordered column takes the width saved for its new index.
                    itm.Width = Medo.Configuration.Registry.Read(globalClassName, "Column [" & itm.Index & "]", itm.Width)
                Next
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Save state of a listview.
        ''' </summary>
        Shared Sub Save(ByVal [class] As System.Windows.Forms.ListView)
            Dim globalClassName = KeyName & IIf(KeyName.EndsWith("\"), "", "\") & GetClassPath([class])
            Try
                Dim itm As System.Windows.Forms.ColumnHeader
                For Each itm In [class].Columns
                    Medo.Configuration.Registry.Write(globalClassName, "Column [" & itm.Index & "]", itm.Width)
                Next
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Load saved state (location) of a splitter.
        ''' </summary>
        Shared Sub Load(ByVal [class] As System.Windows.Forms.Splitter)
            Dim globalClassName = KeyName & IIf(KeyName.EndsWith("\"), "", "\") & GetClassPath([class])
            Try
                [class].SplitPosition = Medo.Configuration.Registry.Read(globalClassName, "SplitPosition", [class].SplitPosition)
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Save state (location and size) of a splitter.
        ''' </summary>
        Shared Sub Save(ByVal [class] As System.Windows.Forms.Splitter)
            Dim globalClassName = KeyName & IIf(KeyName.EndsWith("\"), "", "\") & GetClassPath([class])
            Try
                Medo.Configuration.Registry.Write(globalClassName, "SplitPosition", [class].SplitPosition)
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Load state of a datagrid.
        ''' </summary>
        Shared Sub Load(ByVal [class] As System.Windows.Forms.DataGrid)
            Dim globalClassName = KeyName & IIf(KeyName.EndsWith("\"), "", "\") & GetClassPath([class])
            Try
                ' Only a DataSet source is handled; other source types leave the grid as it is. A
                ' Nothing DataSource throws here and the Catch ends the load.
                Select Case [class].DataSource.GetType.Name
                    Case "DataSet"
                        Dim myDataGridTableStyle As New System.Windows.Forms.DataGridTableStyle()
                        ' The table style is looked up by DataMember when saving, so both methods
                        ' must see the same DataMember.
                        myDataGridTableStyle.MappingName = [class].DataMember
                        Dim i As Integer
                        ' The columns always come from the first table of the DataSet.
                        For i = 0 To CType([class].DataSource, DataSet).Tables(0).Columns.Count - 1
                            Dim myDataGridColumnStyle As New System.Windows.Forms.DataGridTextBoxColumn()
                            myDataGridColumnStyle.MappingName = CType([class].DataSource, DataSet).Tables(0).Columns(i).ColumnName
                            myDataGridColumnStyle.HeaderText = CType([class].DataSource, DataSet).Tables(0).Columns(i).ColumnName & " "

                            ' Alignment follows the column's data type. Types not listed keep the
                            ' control's default alignment.
                            Select Case CType([class].DataSource, DataSet).Tables(0).Columns(i).DataType.FullName
                                Case "System.DateTime", "System.Object", "System.String"
                                    myDataGridColumnStyle.Alignment = HorizontalAlignment.Left
                                Case "System.Boolean"
                                    myDataGridColumnStyle.Alignment = HorizontalAlignment.Center
                                Case "System.Byte", "System.Char", "System.Decimal", "System.Double", "System.Int16", "System.Int32", "System.Int64", "System.Single"
                                    myDataGridColumnStyle.Alignment = HorizontalAlignment.Right
                            End Select

                            ' Each width is named by DataSetName and column index, for example
                            ' "Orders [2]", and is 75 when nothing is saved.
                            myDataGridColumnStyle.Width = Medo.Configuration.Registry.Read(globalClassName, CType([class].DataSource, DataSet).DataSetName & " [" & i.ToString & "]", 75)

                            myDataGridTableStyle.GridColumnStyles.Add(myDataGridColumnStyle)
                        Next
                        [class].TableStyles.Add(myDataGridTableStyle)
                End Select
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Save state of a datagrid.
        ''' </summary>
        Shared Sub Save(ByVal [class] As System.Windows.Forms.DataGrid)
            Dim globalClassName = KeyName & IIf(KeyName.EndsWith("\"), "", "\") & GetClassPath([class])
            Try
                Select Case [class].DataSource.GetType.Name
                    Case "DataSet"
                        Dim i As Integer
                        ' Only the style mapped to DataMember is saved. If no such style exists,
                        ' the lookup fails and nothing is written.
                        For i = 0 To [class].TableStyles.Item([class].DataMember).GridColumnStyles.Count - 1
                            Medo.Configuration.Registry.Write(globalClassName, CType([class].DataSource, DataSet).DataSetName & " [" & i.ToString & "]", [class].TableStyles.Item([class].DataMember).GridColumnStyles(i).Width)
                        Next
                End Select
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Both arguments are ByRef. keyName loses its hive prefix so that OpenSubKey and
        ''' CreateSubKey get a path relative to the hive. For example, "HKCU\Software\A\B" sets
        ''' CurrentUser and leaves "Software\A\B".
        ''' </summary>
        Friend Shared Sub SetHive(ByRef registryHive As Microsoft.Win32.RegistryKey, ByRef keyName As String)
            Dim position As Integer = keyName.IndexOf("\")
            ' With no backslash, or with an unknown prefix below, neither argument changes. The
            ' caller's hive then stays Nothing, its next call throws, and its Catch takes over.
            If position = -1 Then Exit Sub

            Select Case keyName.Substring(0, position).ToUpper
                Case "HKEY_CLASSES_ROOT", "HKCR"
                    registryHive = Microsoft.Win32.Registry.ClassesRoot
                Case "HKEY_CURRENT_CONFIG"
                    registryHive = Microsoft.Win32.Registry.CurrentConfig
                Case "HKEY_CURRENT_USER", "HKCU"
                    registryHive = Microsoft.Win32.Registry.CurrentUser
                Case "HKEY_DYN_DATA"
                    registryHive = Microsoft.Win32.Registry.DynData
                Case "HKEY_LOCAL_MACHINE", "HKLM"
                    registryHive = Microsoft.Win32.Registry.LocalMachine
                Case "HKEY_PERFORMANCE_DATA"
                    registryHive = Microsoft.Win32.Registry.PerformanceData
                Case "HKEY_USERS"
                    registryHive = Microsoft.Win32.Registry.Users
                Case Else
                    Exit Sub
            End Select

            keyName = keyName.Substring(position + 1)
        End Sub

        ''' <summary>
        ''' Name and Parent are late bound, so this accepts any control. It builds the path from the
        ''' topmost parent down, for example "Main\noname\lvFiles" for a list view inside an unnamed
        ''' panel on form "Main".
        ''' </summary>
        Private Shared Function GetClassPath(ByVal [class] As Object) As String
            Dim result As String = [class].Name
            Dim parent As Object = [class]
            Do
                parent = parent.parent
                Try
                    If parent Is Nothing Then Exit Do
                Catch ex As Exception
                    Exit Do
                End Try
                If parent.Name <> "" Then
                    result = parent.name & "\" & result
                Else
                    ' Unnamed parents still add a level, so two controls with the same name under
                    ' different unnamed containers keep separate paths only if their named
                    ' ancestors differ.
                    result = "noname\" & result
                End If
            Loop
            Return result
        End Function

    End Class
End Namespace
