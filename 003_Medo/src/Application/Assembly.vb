' Exposes the entry assembly's identity, version numbers, build time and descriptive attributes as
' shared read-only properties. Each getter reads the entry assembly again through reflection on
' every call. Failures, including a missing entry assembly, are caught and turned into an empty
' string, zero or a default value instead of being thrown. IsAlreadyStarted detects another
' running instance by creating a named mutex and keeping it in a shared field for the life of the
' process. The mutex is the only shared state, so the other properties can be read in any order.
Option Compare Binary
Option Explicit On
Option Strict On

Imports System.Threading
Imports System.Reflection

Namespace Application

    ''' <summary>
    ''' Allows access to the Main assembly.
    ''' </summary>
    Public Class Assembly

        ''' <summary>
        ''' Returns Main assembly full name.
        ''' </summary>
        Public Shared ReadOnly Property FullName() As String
            Get
                ' GetEntryAssembly returns Nothing when there is no managed entry point, and the
                ' resulting NullReferenceException lands in the Catch, so callers get an empty
                ' string instead of an exception.
                Try
                    Return System.Reflection.Assembly.GetEntryAssembly().GetName.FullName
                Catch ex As Exception
                    Return ""
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Returns main assembly name.
        ''' </summary>
        Public Shared ReadOnly Property Name() As String
            Get
                Try
                    ' Name is the simple name without version, culture or public key token, unlike
                    ' the FullName above.
                    Return System.Reflection.Assembly.GetEntryAssembly().GetName.Name
                Catch ex As Exception
                    Return ""
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Returns main assembly version in form of "major.minor.build.revision".
        ''' </summary>
        Public Shared ReadOnly Property Version() As String
            Get
                Try
                    ' Version.ToString prints only the components that were defined, so a two-part
                    ' version yields "1.0" rather than four numbers.
                    Return System.Reflection.Assembly.GetEntryAssembly().GetName.Version.ToString()
                Catch ex As Exception
                    Return ""
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Returns MAJOR number of main assembly.
        ''' </summary>
        Public Shared ReadOnly Property VersionMajor() As Integer
            Get
                ' Zero is ambiguous here because it is both a valid major number and the fallback
                ' on failure.
                Try
                    Return System.Reflection.Assembly.GetEntryAssembly().GetName.Version.Major
                Catch ex As Exception
                    Return 0
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Returns MINOR number of main assembly.
        ''' </summary>
        Public Shared ReadOnly Property VersionMinor() As Integer
            Get
                Try
                    Return System.Reflection.Assembly.GetEntryAssembly().GetName.Version.Minor
                Catch ex As Exception
                    Return 0
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Returns BUILD number of main assembly.
        ''' </summary>
        Public Shared ReadOnly Property VersionBuild() As Integer
            Get
                ' System.Version reports -1 for a Build that was never defined, so this can return
                ' -1 as well as the 0 used on failure.
                Try
                    Return System.Reflection.Assembly.GetEntryAssembly().GetName.Version.Build
                Catch ex As Exception
                    Return 0
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Returns REVISION number of main assembly.
        ''' </summary>
        Public Shared ReadOnly Property VersionRevision() As Integer
            Get
                ' As with Build, Revision reads -1 when the version has three or fewer parts.
                Try
                    Return System.Reflection.Assembly.GetEntryAssembly().GetName.Version.Revision
                Catch ex As Exception
                    Return 0
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Returns build date of main assembly.
        ''' </summary>
        Public Shared ReadOnly Property VersionDate() As DateTime
            Get
                ' On any failure the Catch falls through without a Return, so the getter yields
                ' the default DateTime, which is MinValue.
                Try
                    ' Build is taken as days after this base date and Revision as half the seconds
                    ' since that day's midnight, the scheme wildcard versions such as 1.0.*
                    ' produce.
                    Dim versionJulianDays As New DateTime(2000, 1, 1)
                    versionJulianDays = versionJulianDays.AddDays(System.Reflection.Assembly.GetEntryAssembly().GetName.Version.Build)
                    ' For example, Build 10 and Revision 21600 give ten days after the base date
                    ' plus 43200 seconds, which is noon; the result has Unspecified kind and no
                    ' time zone adjustment.
                    Return versionJulianDays.AddSeconds(System.Reflection.Assembly.GetEntryAssembly().GetName.Version.Revision * 2) 'Seconds since midnight, (multiply by 2 to get original)
                Catch ex As Exception
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Company name of main assembly.
        ''' </summary>
        Public Shared ReadOnly Property Company() As String
            Get
                Try
                    ' The attribute's full type name is compared as text, so only that exact type
                    ' matches and the first match wins. If the assembly carries no such attribute,
                    ' the loop ends without a Return and the getter gives Nothing, while an
                    ' exception gives "".
                    For Each att As Object In System.Reflection.Assembly.GetEntryAssembly().GetCustomAttributes(False)
                        Dim currentType As String = att.GetType().ToString()
                        If currentType = "System.Reflection.AssemblyCompanyAttribute" Then
                            ' This CType cannot fail because the name check has already confirmed
                            ' the type.
                            Dim actAtt As AssemblyCompanyAttribute = CType(att, AssemblyCompanyAttribute)
                            Return actAtt.Company.ToString()
                        End If
                    Next
                Catch ex As Exception
                    Return ""
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Copyright of main assembly.
        ''' </summary>
        Public Shared ReadOnly Property Copyright() As String
            Get
                Try
                    For Each att As Object In System.Reflection.Assembly.GetEntryAssembly().GetCustomAttributes(False)
                        Dim currentType As String = att.GetType().ToString()
                        If currentType = "System.Reflection.AssemblyCopyrightAttribute" Then
                            Dim actAtt As AssemblyCopyrightAttribute = CType(att, AssemblyCopyrightAttribute)
                            Return actAtt.Copyright.ToString()
                        End If
                    Next
                Catch ex As Exception
                    Return ""
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Description of main assembly.
        ''' </summary>
        Public Shared ReadOnly Property Description() As String
            Get
                Try
                    For Each att As Object In System.Reflection.Assembly.GetEntryAssembly().GetCustomAttributes(False)
                        Dim currentType As String = att.GetType().ToString()
                        ' An assembly with no description attribute also yields Nothing.
                        If currentType = "System.Reflection.AssemblyDescriptionAttribute" Then
                            Dim actAtt As AssemblyDescriptionAttribute = CType(att, AssemblyDescriptionAttribute)
                            Return actAtt.Description.ToString()
                        End If
                    Next
                Catch ex As Exception
                    Return ""
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Product name of main assembly.
        ''' </summary>
        Public Shared ReadOnly Property Product() As String
            Get
                Try
                    For Each att As Object In System.Reflection.Assembly.GetEntryAssembly().GetCustomAttributes(False)
                        Dim currentType As String = att.GetType().ToString()
                        ' Only the first product attribute is used.
                        If currentType = "System.Reflection.AssemblyProductAttribute" Then
                            Dim actAtt As AssemblyProductAttribute = CType(att, AssemblyProductAttribute)
                            Return actAtt.Product.ToString()
                        End If
                    Next
                Catch ex As Exception
                    Return ""
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Title of main assembly.
        ''' </summary>
        Public Shared ReadOnly Property Title() As String
            Get
                Try
                    For Each att As Object In System.Reflection.Assembly.GetEntryAssembly().GetCustomAttributes(False)
                        Dim currentType As String = att.GetType().ToString()
                        ' The noExeCheck variants of IsAlreadyStarted build their mutex name from
                        ' this value.
                        If currentType = "System.Reflection.AssemblyTitleAttribute" Then
                            Dim actAtt As AssemblyTitleAttribute = CType(att, AssemblyTitleAttribute)
                            Return actAtt.Title.ToString()
                        End If
                    Next
                Catch ex As Exception
                    Return ""
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Trademark of main assembly.
        ''' </summary>
        Public Shared ReadOnly Property Trademark() As String
            Get
                Try
                    For Each att As Object In System.Reflection.Assembly.GetEntryAssembly().GetCustomAttributes(False)
                        Dim currentType As String = att.GetType().ToString()
                        ' An assembly with no trademark attribute also yields Nothing.
                        If currentType = "System.Reflection.AssemblyTrademarkAttribute" Then
                            Dim actAtt As AssemblyTrademarkAttribute = CType(att, AssemblyTrademarkAttribute)
                            Return actAtt.Trademark.ToString()
                        End If
                    Next
                Catch ex As Exception
                    Return ""
                End Try
            End Get
        End Property

#Region "IsAlreadyStarted"
        ''' <summary>
        ''' Returns true if assembly is already running (or another assembly with the same name).
        ''' Only for the same user.
        ''' </summary>
        Public Shared ReadOnly Property IsAlreadyStarted() As Boolean
            Get
                ' Uses per-session scope and a mutex name built from the executable path.
                Return IsAlreadyStarted(False, False)
            End Get
        End Property
        ''' <summary>
        ''' Returns true if assembly is already running (or another assembly with the same name).
        ''' </summary>
        ''' <param name="useGlobal">If set to true, checks all users. If set to false, checks just for the same user.</param>
        ''' <param name="noExeCheck">Set to true when just Assembly.Application are checked.</param>
        Public Shared ReadOnly Property IsAlreadyStarted(ByVal useGlobal As Boolean, ByVal noExeCheck As Boolean) As Boolean
            Get
                ' If the Mutex constructor throws, for example when a Global name exists but this
                ' user may not open it, the Catch ignores the error and the getter returns False.
                Try
                    ' Receives the createdNew result, which is True only when this call made the
                    ' named mutex, and then this call also owns it because initiallyOwned is True.
                    Dim ownsMutex As Boolean
                    If useGlobal = False Then
                        If noExeCheck = False Then
                            ' Backslashes are replaced because a mutex name may not contain them
                            ' after the Local\ or Global\ prefix. A path such as C:\Apps\Tool.exe
                            ' becomes Local\C:/Apps/Tool.exe, so the same executable started from
                            ' another folder counts as a different program.
                            mtxIsAlreadyStarted = New Mutex(True, "Local\" & System.Windows.Forms.Application.ExecutablePath.Replace("\", "/"), ownsMutex)
                        Else
                            ' The name comes from the Title attribute here, so copies in different
                            ' locations that share a title count as one program.
                            mtxIsAlreadyStarted = New Mutex(True, "Local\" & Title, ownsMutex)
                        End If
                    Else
                        ' The Global\ prefix makes the name seen from every user's session.
                        If noExeCheck = False Then
                            mtxIsAlreadyStarted = New Mutex(True, "Global\" & System.Windows.Forms.Application.ExecutablePath.Replace("\", "/"), ownsMutex)
                        Else
                            mtxIsAlreadyStarted = New Mutex(True, "Global\" & Title, ownsMutex)
                        End If
                    End If
                    ' An existing mutex means some earlier creator holds the name; a second call
                    ' in the same process therefore also returns True.
                    Return Not ownsMutex
                Catch ex As Exception
                    'Ignore
                End Try
            End Get
        End Property
        ''' <summary>
        ''' Holding the mutex in a shared field stops it from being collected and its handle closed,
        ''' so the name stays registered until the process exits; each call replaces the previous
        ''' reference.
        ''' </summary>
        Private Shared mtxIsAlreadyStarted As Mutex
#End Region

    End Class
End Namespace
