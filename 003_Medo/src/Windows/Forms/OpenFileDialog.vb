Namespace Windows.Forms

    ''' <summary>
    ''' Represents a common dialog box that displays the control that allows the user to open a file.
    ''' </summary>
    Public Class OpenFileDialog

        Public Sub New()
            MyBase.New()

            xBufferSize = 32767
        End Sub

        Public Sub New(ByVal multiSelect As Boolean)
            MyBase.New()

            xMultiSelect = multiSelect
            xBufferSize = 32767
        End Sub

        ''' <summary>
        ''' This constructor stores bufferSize as given, without the minimum the BufferSize setter
        ''' applies.
        ''' </summary>
        Public Sub New(ByVal multiSelect As Boolean, ByVal bufferSize As Integer)
            MyBase.New()

            xMultiSelect = multiSelect
            xBufferSize = bufferSize
        End Sub

#Region "Properties"

        Private xAddExtension As Boolean = True
        ''' <summary>
        ''' Gets or sets a value indicating whether the dialog box automatically adds an extension to a file name if the user omits an extension.
        ''' </summary>
        Public Property AddExtension() As Boolean
            Get
                Return xAddExtension
            End Get
            Set(ByVal value As Boolean)
                xAddExtension = value
            End Set
        End Property

        ''' <summary>
        ''' The setter ignores values below 32767, so the buffer never shrinks below the default
        ''' through this property.
        ''' </summary>
        Private xBufferSize As Integer = 32767
        ''' <summary>
        ''' Gets or sets a size of a buffer in characters for file names.
        ''' Default value is 32767 characters. Value cannot be less than this.
        ''' </summary>
        Public Property BufferSize() As Integer
            Get
                Return xBufferSize
            End Get
            Set(ByVal value As Integer)
                If value >= 32767 Then
                    xBufferSize = value
                End If
            End Set
        End Property

        Private xCheckFileExists As Boolean = True
        ''' <summary>
        ''' Gets or sets a value indicating whether the dialog box displays a warning if the user specifies a file name that does not exist.
        ''' </summary>
        Public Property CheckFileExists() As Boolean
            Get
                Return xCheckFileExists
            End Get
            Set(ByVal value As Boolean)
                xCheckFileExists = value
            End Set
        End Property

        Private xCheckPathExists As Boolean = True
        ''' <summary>
        ''' Gets or sets a value indicating whether the dialog box displays a warning if the user specifies a path that does not exist.
        ''' </summary>
        Public Property CheckPathExists() As Boolean
            Get
                Return xCheckPathExists
            End Get
            Set(ByVal value As Boolean)
                xCheckPathExists = value
            End Set
        End Property

        Private xDefaultExt As String = ""
        ''' <summary>
        ''' Gets or sets the default file name extension.
        ''' </summary>
        Public Property DefaultExt() As String
            Get
                Return xDefaultExt
            End Get
            Set(ByVal value As String)
                xDefaultExt = value
            End Set
        End Property

        Private xDereferenceLinks As Boolean = True
        ''' <summary>
        ''' Gets or sets a value indicating whether the dialog box returns the location of the file referenced by the shortcut or whether it returns the location of the shortcut (.lnk).
        ''' </summary>
        Public Property DereferenceLinks() As Boolean
            Get
                Return xDereferenceLinks
            End Get
            Set(ByVal value As Boolean)
                xDereferenceLinks = value
            End Set
        End Property

        Private xFileName As String
        ''' <summary>
        ''' Gets or sets a string containing the file name selected in the file dialog box.
        ''' </summary>
        Public Property FileName() As String
            Get
                Return xFileName
            End Get
            Set(ByVal value As String)
                xFileName = value
            End Set
        End Property

        Private xFileNames As String()
        ''' <summary>
        ''' Gets the file names of all selected files in the dialog box.
        ''' </summary>
        Public Property FileNames() As String()
            Get
                Return xFileNames
            End Get
            Set(ByVal value As String())
                xFileNames = value
            End Set
        End Property

        Private xFilter As String = ""
        ''' <summary>
        ''' Gets or sets the current file name filter string, which determines the choices that appear in the "Save as file type" or "Files of type" box in the dialog box.
        ''' </summary>
        Public Property Filter() As String
            Get
                Return xFilter
            End Get
            Set(ByVal value As String)
                xFilter = value
            End Set
        End Property

        Private xFilterIndex As Integer = 1
        ''' <summary>
        ''' Gets or sets the index of the filter currently selected in the file dialog box.
        ''' </summary>
        Public Property FilterIndex() As Integer
            Get
                Return xFilterIndex
            End Get
            Set(ByVal value As Integer)
                ' Filter indexes start at 1, and values below 1 are ignored.
                If value >= 1 Then
                    xFilterIndex = value
                End If
            End Set
        End Property

        Private xInitialDirectory As String = ""
        ''' <summary>
        ''' Gets or sets the initial directory displayed by the file dialog box. 
        ''' </summary>
        Public Property InitialDirectory() As String
            Get
                Return xInitialDirectory
            End Get
            Set(ByVal value As String)
                xInitialDirectory = value
            End Set
        End Property

        Private xMultiSelect As Boolean = False
        ''' <summary>
        ''' Gets or sets a value indicating whether the dialog box allows multiple file names to be selected.
        ''' </summary>
        Public Property MultiSelect() As Boolean
            Get
                Return xMultiSelect
            End Get
            Set(ByVal value As Boolean)
                xMultiSelect = value
            End Set
        End Property


        Private xReadOnlyChecked As Boolean = False
        ''' <summary>
        ''' Gets or sets a value indicating whether the read-only check box is selected.
        ''' </summary>
        Public Property ReadOnlyChecked() As Boolean
            Get
                Return xReadOnlyChecked
            End Get
            Set(ByVal value As Boolean)
                xReadOnlyChecked = value
            End Set
        End Property

        Private xRestoreDirectory As Boolean = False
        ''' <summary>
        ''' Gets or sets a value indicating whether the dialog box restores the current directory before closing.
        ''' </summary>
        Public Property RestoreDirectory() As Boolean
            Get
                Return xRestoreDirectory
            End Get
            Set(ByVal value As Boolean)
                xRestoreDirectory = value
            End Set
        End Property

        Private xShowHelp As Boolean = False
        ''' <summary>
        ''' Gets or sets a value indicating whether the Help button is displayed in the file dialog box.
        ''' </summary>
        Public Property ShowHelp() As Boolean
            Get
                Return xShowHelp
            End Get
            Set(ByVal value As Boolean)
                xShowHelp = value
            End Set
        End Property

        Private xShowReadOnly As Boolean = False
        ''' <summary>
        ''' Gets or sets a value indicating whether the dialog box contains a read-only check box.
        ''' </summary>
        Public Property ShowReadOnly() As Boolean
            Get
                Return xShowReadOnly
            End Get
            Set(ByVal value As Boolean)
                xShowReadOnly = value
            End Set
        End Property

        Private xTitle As String = ""
        ''' <summary>
        ''' Gets or sets the file dialog box title.
        ''' </summary>
        Public Property Title() As String
            Get
                Return xTitle
            End Get
            Set(ByVal value As String)
                xTitle = value
            End Set
        End Property

        Private xValidateNames As Boolean = True
        ''' <summary>
        ''' Gets or sets a value indicating whether the dialog box accepts only valid Win32 file names.
        ''' </summary>
        Public Property ValidateNames() As Boolean
            Get
                Return xValidateNames
            End Get
            Set(ByVal value As Boolean)
                xValidateNames = value
            End Set
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Displays the dialog.
        ''' </summary>
        Public Function ShowDialog(ByVal owner As System.Windows.Forms.IWin32Window) As System.Windows.Forms.DialogResult
            Dim ofn As New OpenFileName()
            ' The size must be the marshalled size of the native layout, not the managed object
            ' size, or the call rejects the structure.
            ofn.structSize = Runtime.InteropServices.Marshal.SizeOf(ofn)
            ' Each "|" in the filter becomes a null separator and one more null ends the last
            ' pattern. The marshalled string adds its own terminator, which gives the double null
            ' the native call expects. For example, "Text|*.txt" becomes "Text\0*.txt\0\0".
            ofn.filter = xFilter.Replace("|", Chars.Null & "") & Chars.Null
            ofn.filterIndex = xFilterIndex

            '//  allocate buffer
            Dim bufferSize As Integer = xBufferSize * Runtime.InteropServices.Marshal.SystemDefaultCharSize
            ' The buffer is allocated in bytes, so the character count is multiplied by the system
            ' character size. With two-byte characters, 32767 characters take 65534 bytes.
            ofn.file = Runtime.InteropServices.Marshal.AllocHGlobal(bufferSize)
            ' The buffer is zeroed so that the text read back always has null terminators after
            ' whatever the dialog wrote. The parsing below depends on finding those nulls.
            LibWrap.RtlZeroMemory(ofn.file, bufferSize)

            ' maxFile counts characters. Keeping it two below the allocation leaves room for the
            ' closing double null inside the zeroed memory.
            ofn.maxFile = xBufferSize - 2 '//  allow some space for final chars
            ' The title buffer holds 64 characters plus a terminator, and maxFileTitle reports
            ' that same 65.
            ofn.fileTitle = New String(Chars.Null, 64 + 1)
            ofn.maxFileTitle = ofn.fileTitle.Length

            ' Without an owner, dlgOwner stays zero and the dialog has no parent window.
            If owner IsNot Nothing Then ofn.dlgOwner = owner.Handle

            '//  prepare flags
            ofn.flags = OpenFileName.OFN_LONGNAMES Or OpenFileName.OFN_EXPLORER
            If xCheckFileExists = True Then ofn.flags = ofn.flags Or OpenFileName.OFN_FILEMUSTEXIST
            If xCheckPathExists = True Then ofn.flags = ofn.flags Or OpenFileName.OFN_PATHMUSTEXIST
            ' An extension is passed only when adding is enabled and one is set. Otherwise defExt
            ' stays Nothing and no extension is appended.
            If xAddExtension = True AndAlso xDefaultExt.Length > 0 Then ofn.defExt = xDefaultExt
            If xDereferenceLinks = False Then ofn.flags = ofn.flags Or OpenFileName.OFN_NODEREFERENCELINKS
            If xInitialDirectory.Length > 0 Then ofn.initialDir = xInitialDirectory
            If xRestoreDirectory = True Then ofn.flags = ofn.flags Or OpenFileName.OFN_NOCHANGEDIR
            If xMultiSelect = True Then ofn.flags = ofn.flags Or OpenFileName.OFN_ALLOWMULTISELECT
            If xReadOnlyChecked = True Then ofn.flags = ofn.flags Or OpenFileName.OFN_READONLY
            If xShowHelp = True Then ofn.flags = ofn.flags Or OpenFileName.OFN_SHOWHELP
            If xShowReadOnly = False Then ofn.flags = ofn.flags Or OpenFileName.OFN_HIDEREADONLY
            If xTitle.Length > 0 Then ofn.title = xTitle
            ' Name validation is on unless disabled, so a False value adds the no-validate flag.
            If xValidateNames = False Then ofn.flags = ofn.flags Or OpenFileName.OFN_NOVALIDATE

            '//  call function
            If LibWrap.GetOpenFileName(ofn) = True Then
                ' The full buffer length is read, not up to the first null, so the null separators
                ' between multiple names survive. This must happen before the buffer is freed on
                ' the next line.
                Dim tempString As String = Runtime.InteropServices.Marshal.PtrToStringAuto(ofn.file, xBufferSize)
                ' The buffer is released on both the success and the cancel path. Zeroing the
                ' pointer afterwards keeps a freed address from lingering in the structure.
                Runtime.InteropServices.Marshal.FreeHGlobal(ofn.file)
                ofn.file = IntPtr.Zero

                '//  get file names
                If xMultiSelect = False Then
                    Try
                        xFileName = tempString.Substring(0, tempString.IndexOf(Chars.Null))
                        xFileNames = Nothing
                        ReDim xFileNames(0)
                        xFileNames(0) = xFileName
                        If xShowReadOnly = True Then xReadOnlyChecked = ((ofn.flags And OpenFileName.OFN_READONLY) = OpenFileName.OFN_READONLY)
                    Catch ex As Exception
                        '//  file name is not present... just ignore that.
                    End Try
                Else
                    Try
                        ' The name list ends at the first double null. Finding it at index 0 means
                        ' nothing was returned, and the file name fields are then left as they
                        ' were.
                        Dim position As Integer = tempString.IndexOf(Chars.Null & Chars.Null)
                        If position > 0 Then
                            '//  if there was at least one filename
                            Dim files() As String = tempString.Substring(0, position).Split(Chars.Null)
                            xFileNames = Nothing
                            ' A single entry already holds the full path, with no separate folder
                            ' part.
                            If files.Length = 1 Then
                                '//  only one file was selected
                                ReDim xFileNames(0)
                                xFileNames(0) = files(0)
                            Else '//  multiple files were selected
                                ' With several files, the first entry is the folder and the rest
                                ' are bare names. A root such as "C:\" already ends in a
                                ' backslash, so none is added. For example, "C:\Docs", "a.txt",
                                ' "b.txt" give "C:\Docs\a.txt" and "C:\Docs\b.txt".
                                If files(0).EndsWith("\") = False Then files(0) = files(0) & "\"
                                ' The upper bound is files.Length - 2, so the result holds one
                                ' path per name after the folder entry.
                                ReDim xFileNames(files.Length - 2)
                                For sourceIndex As Integer = 0 To xFileNames.Length - 1 Step 1
                                    xFileNames(sourceIndex) = files(0) & files(sourceIndex + 1)
                                Next
                            End If
                            ' FileName always mirrors the first entry of FileNames.
                            xFileName = xFileNames(0)
                            If xShowReadOnly = True Then xReadOnlyChecked = ((ofn.flags And OpenFileName.OFN_READONLY) = OpenFileName.OFN_READONLY)
                        End If
                    Catch ex As Exception
                        '//  file name is not present... just ignore that.
                    End Try
                End If

                xInitialDirectory = If(ofn.initialDir, "")
                Return System.Windows.Forms.DialogResult.OK
            Else
                Runtime.InteropServices.Marshal.FreeHGlobal(ofn.file)
                ofn.file = IntPtr.Zero
                ' A cancelled dialog clears FileName to an empty string and FileNames to Nothing.
                xFileName = ""
                xFileNames = Nothing
                Return System.Windows.Forms.DialogResult.Cancel
            End If
        End Function

        ''' <summary>
        ''' Displays the dialog.
        ''' </summary>
        Public Function ShowDialog() As System.Windows.Forms.DialogResult
            ' MyClass always calls this class's overload, even if a derived class overrides it.
            Return MyClass.ShowDialog(Nothing)
        End Function

#End Region

#Region "Win32 Interop"

        ''' <summary>
        ''' Field order and types must match the native open-file structure exactly, because the
        ''' layout is sequential. Auto character set marshals the string fields with the same width
        ''' as the native function chosen by the import below.
        ''' </summary>
        <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, CharSet:=Runtime.InteropServices.CharSet.Auto)> _
        Private Class OpenFileName
            Public structSize As Integer = 0
            Public dlgOwner As IntPtr = IntPtr.Zero
            Public instance As IntPtr = IntPtr.Zero
            Public filter As String = Nothing
            Public customFilter As String = Nothing
            Public maxCustFilter As Integer = 0
            Public filterIndex As Integer = 0
            Public file As IntPtr
            Public maxFile As Integer = 0
            Public fileTitle As String = Nothing
            Public maxFileTitle As Integer = 0
            Public initialDir As String = Nothing
            Public title As String = Nothing
            Public flags As Integer = 0
            Public fileOffset As Short = 0
            Public fileExtension As Short = 0
            Public defExt As String = Nothing
            Public custData As IntPtr = IntPtr.Zero
            Public hook As IntPtr = IntPtr.Zero
            Public templateName As String = Nothing
            ''' <summary>
            ''' The three trailing fields are counted in structSize and must stay even though they
            ''' are never set.
            ''' </summary>
            Public reservedPtr As IntPtr = IntPtr.Zero
            Public reservedInt As Integer = 0
            Public flagsEx As Integer = 0

            Public Const OFN_READONLY As Integer = &H1
            Public Const OFN_OVERWRITEPROMPT As Integer = &H2
            Public Const OFN_HIDEREADONLY As Integer = &H4
            Public Const OFN_NOCHANGEDIR As Integer = &H8
            Public Const OFN_SHOWHELP As Integer = &H10
            Public Const OFN_ENABLEHOOK As Integer = &H20
            Public Const OFN_ENABLETEMPLATE As Integer = &H40
            Public Const OFN_ENABLETEMPLATEHANDLE As Integer = &H80
            Public Const OFN_NOVALIDATE As Integer = &H100
            Public Const OFN_ALLOWMULTISELECT As Integer = &H200
            Public Const OFN_EXTENSIONDIFFERENT As Integer = &H400
            Public Const OFN_PATHMUSTEXIST As Integer = &H800
            Public Const OFN_FILEMUSTEXIST As Integer = &H1000
            Public Const OFN_CREATEPROMPT As Integer = &H2000
            Public Const OFN_SHAREAWARE As Integer = &H4000
            Public Const OFN_NOREADONLYRETURN As Integer = &H8000
            Public Const OFN_NOTESTFILECREATE As Integer = &H10000
            Public Const OFN_NONETWORKBUTTON As Integer = &H20000
            Public Const OFN_NOLONGNAMES As Integer = &H40000
            Public Const OFN_EXPLORER As Integer = &H80000
            Public Const OFN_NODEREFERENCELINKS As Integer = &H100000
            Public Const OFN_LONGNAMES As Integer = &H200000
        End Class

        Private Class LibWrap

            ''' <summary>
            ''' The structure is a reference type passed with In and Out, so values the dialog
            ''' writes are copied back into ofn. A False result means the user cancelled or the call
            ''' failed.
            ''' </summary>
            <Runtime.InteropServices.DllImport("Comdlg32.dll", CharSet:=Runtime.InteropServices.CharSet.Auto, SetLastError:=True)> _
            Public Shared Function GetOpenFileName(<Runtime.InteropServices.[In](), Runtime.InteropServices.Out()> ByVal ofn As OpenFileName) As Boolean
            End Function

            <Runtime.InteropServices.DllImport("Kernel32.dll", CharSet:=Runtime.InteropServices.CharSet.Auto, SetLastError:=True)> _
            Public Shared Sub RtlZeroMemory(ByVal mem As IntPtr, ByVal size As Integer)
            End Sub
        End Class

#End Region


    End Class

End Namespace
