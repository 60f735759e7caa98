' Lets only the first running copy of the entry program act as the primary instance, and passes
' the command lines of later copies to it. Highlander's shared constructor runs before the class
' is first used and tries to create a named mutex. The copy that creates the mutex starts a
' background thread that serves a named pipe. Each later copy serializes its arguments, sends them
' through NamedPipe and returns. The listening thread decodes each message and raises
' NewInstanceDetected. Both sides build the mutex and pipe names from the same Name value, so
' copies only find each other when the entry assembly's full name matches.
Option Strict On


Imports System.IO
Imports System.Threading
Imports System.Reflection
Imports System.Runtime.InteropServices

''' <summary>
''' Carries one later copy's command line to NewInstanceDetected handlers. The setter is private, so
''' the array is fixed at construction.
''' </summary>
<Serializable()> _
Public Class NewInstanceEventArgs
    Inherits EventArgs

    Public Sub New(ByVal commandLineArgs As String())
        Me.CommandLineArgs = commandLineArgs
    End Sub

    Public Property CommandLineArgs() As String()
        Get
            Return _CommandLineArgs
        End Get
        Private Set(ByVal value As String())
            _CommandLineArgs = value
        End Set
    End Property
    Private _CommandLineArgs As String()
End Class

<CLSCompliant(False)> _
Public Class Highlander
    Public Delegate Sub NewInstanceDetectedEventHandler(ByVal sender As Object, ByVal e As NewInstanceEventArgs)

    ''' <summary>
    ''' Raised from the pipe thread with Nothing as sender, so handlers run on that thread and not
    ''' on the thread that attached them.
    ''' </summary>
    Public Shared Event NewInstanceDetected As NewInstanceDetectedEventHandler

    ''' <summary>
    ''' Stays referenced in a shared field for the life of the process. The first copy owns the
    ''' mutex from creation, and while it exists later copies find the name taken.
    ''' </summary>
    Private Shared _mtxFirstInstance As Mutex
    ''' <summary>
    ''' Shared field initializers run before the shared constructor body, so every copy creates this
    ''' thread object, but only the first copy starts it.
    ''' </summary>
    Private Shared _thrThread As New Thread(AddressOf Run)

    Shared Sub New()
        Dim bIsFirstInstance As Boolean
        ' Passing True for ownership only takes effect when this call creates the mutex.
        ' bIsFirstInstance comes back False when the name already exists, which marks this copy as
        ' a later one.
        _mtxFirstInstance = New Mutex(True, Name, bIsFirstInstance)
        IsAlreadyStarted = Not bIsFirstInstance

        If Not IsAlreadyStarted Then
            ' We were the first. Create thread and wait for subsequent instances. It is a
            ' background thread, so it keeps no process alive after its program ends.
            _thrThread.IsBackground = True
            _thrThread.Start()
        Else
            ' We were a subsequent instance.

            ' Serialize the arguments and write them into the named pipe.
            Dim mem As New MemoryStream
            ' The layout is an Int32 count followed by each string, written with BinaryWriter's
            ' length prefix and UTF-8 bytes, and Run reads it back in the same order. For the two
            ' args "a" and "bc" that is 4 + 2 + 3 = 9 bytes.
            Dim writer As New BinaryWriter(mem)
            ' GetCommandLineArgs includes the program path as its first element, so handlers
            ' receive it too.
            Dim args As String() = Environment.GetCommandLineArgs
            writer.Write(args.Length)
            For Each arg As String In args
                writer.Write(arg)
            Next
            writer.Flush()

            ' Create new named pipe object and open it.
            Dim np As New NamedPipe(Highlander.Name)
            ' The first copy may not have created its pipe yet, or the pipe may be busy with
            ' another launch, so this tries again for up to ten seconds. Only then does the
            ' error surface, from a shared constructor as a TypeInitializationException.
            Dim waited As Int32 = 0
            Do
                Try
                    np.OpenExisting()
                    Exit Do
                Catch ex As InvalidOperationException When waited < 10000
                    Thread.Sleep(100)
                    waited += 100
                End Try
            Loop
            ' GetBuffer hands over the stream's whole internal array, which can be longer than the
            ' bytes written. Run reads only the count and the strings, so any trailing bytes are
            ' left unread.
            np.Write(mem.GetBuffer)
            np.Close()
            mem.Close()
        End If
    End Sub

    Public Shared Property IsAlreadyStarted() As Boolean
        Get
            Return _IsAlreadyStarted
        End Get
        Private Set(value As Boolean)
            _IsAlreadyStarted = value
        End Set
    End Property
    Private Shared _IsAlreadyStarted As Boolean

    ''' <summary>
    ''' Backslashes are replaced because NamedPipe rejects them in a pipe name, and the same string
    ''' also names the mutex. Because an assembly's full name includes its version, builds with
    ''' different versions do not see each other.
    ''' </summary>
    Private Shared ReadOnly Property Name() As String
        Get
            Return Assembly.GetEntryAssembly.FullName.Replace("\", "/")
        End Get
    End Property

    ''' <summary>
    ''' Loops forever on a single pipe instance: it waits for a client, takes one read, disconnects
    ''' and then decodes. Exceptions from Create, Connect, Read or Disconnect are not caught here
    ''' and end the loop.
    ''' </summary>
    Private Shared Sub Run()
        Dim np As New NamedPipe(Highlander.Name)
        np.Create()
        Do
            np.Connect()
            Dim buffer() As Byte = np.Read
            ' Disconnecting before decoding frees the pipe for the next waiting copy, and any data
            ' not yet read is discarded.
            np.Disconnect()

            Dim mem As New MemoryStream(buffer)
            Dim reader As New BinaryReader(mem)
            Dim args As String() = Nothing
            Try
                ' An empty or short message makes ReadInt32 throw EndOfStreamException, which is
                ' an IOException, so the message is skipped.
                Dim count As Int32 = reader.ReadInt32
                ' Every string takes at least one byte for its length prefix.
                If count >= 0 AndAlso count <= mem.Length - mem.Position Then
                    ' With the 9-byte example, 5 bytes remain after the count, so any count from 0
                    ' to 5 passes. A count of 0 declares values(-1), an empty array, and the event
                    ' is still raised.
                    Dim values(count - 1) As String
                    For i As Int32 = 0 To count - 1
                        ' A bad length prefix throws FormatException, and a string running past
                        ' the data throws EndOfStreamException. Either one drops the whole
                        ' message.
                        values(i) = reader.ReadString
                    Next
                    args = values
                End If
            Catch ex As IOException
                args = Nothing
            Catch ex As FormatException
                args = Nothing
            End Try
            mem.Close()
            If args Is Nothing Then Continue Do
            Dim e As New NewInstanceEventArgs(args)

            ' Raise the event.
            RaiseEvent NewInstanceDetected(Nothing, e)
        Loop
    End Sub
End Class

' Named pipe class.
Class NamedPipe
    ''' <summary>
    ''' Read takes at most BUFFER_INPUT bytes per message, because it makes a single ReadFile call
    ''' with a buffer of that size.
    ''' </summary>
    Friend Const BUFFER_INPUT As Int32 = 16384
    Friend Const BUFFER_OUTPUT As Int32 = 16384

    Public Sub New(ByVal pipeName As String)
        Me.Name = pipeName
    End Sub

    Public Property Name() As String
        Get
            Return _Name
        End Get
        Private Set(value As String)
            ' Accepts 1 to 245 characters. FullName then adds the 9-character \\.\pipe\ prefix.
            If value.Length < 1 OrElse value.Length >= 246 Then Throw New ArgumentException("Pipe name must be between 1 and 247 characters long.")
            If value.Contains("\") Then Throw New ArgumentException("Pipe name cannot contain backslash (\).")
            _Name = value
        End Set
    End Property
    Private _Name As String

    Public ReadOnly Property FullName() As String
        Get
            Return "\\.\pipe\" & Me.Name
        End Get
    End Property

    Public Property Handle() As Int32
        Get
            Return _Handle
        End Get
        Private Set(value As Int32)
            _Handle = value
        End Set
    End Property
    ''' <summary>
    ''' INVALID_HANDLE_VALUE marks a pipe that is not open: before Create or OpenExisting, and again
    ''' after Close.
    ''' </summary>
    Private _Handle As Int32 = NativeMethods.INVALID_HANDLE_VALUE

    ''' <summary>
    ''' Server side: creates a duplex, byte-mode pipe with blocking calls, so Connect and Read wait
    ''' until a client or data arrives. Only the first copy calls this, and only once.
    ''' </summary>
    Public Sub Create()
        Me.Handle = NativeMethods.CreateNamedPipe( _
            lpName:=Me.FullName, _
            dwOpenMode:=NativeMethods.PIPE_ACCESS_DUPLEX Or NativeMethods.FILE_FLAG_WRITE_THROUGH, _
            dwPipeMode:=NativeMethods.PIPE_TYPE_BYTE Or NativeMethods.PIPE_READMODE_BYTE Or NativeMethods.PIPE_WAIT, _
            nMaxInstances:=NativeMethods.PIPE_UNLIMITED_INSTANCES, _
            nOutBufferSize:=BUFFER_OUTPUT, _
            nInBufferSize:=BUFFER_INPUT, _
            nDefaultTimeOut:=NativeMethods.NMPWAIT_WAIT_FOREVER, _
            lpSecurityAttributes:=Nothing _
        )
        If Me.Handle = NativeMethods.INVALID_HANDLE_VALUE Then Throw New InvalidOperationException("CreateNamedPipeA returned invalid handle.")
    End Sub

    ''' <summary>
    ''' Client side: opens the server's pipe like a file for reading and writing. It fails while no
    ''' pipe instance exists or the instance is busy with another client, which is why Highlander
    ''' retries it.
    ''' </summary>
    Public Sub OpenExisting()
        Me.Handle = NativeMethods.CreateFile( _
            lpFileName:=Me.FullName, _
            dwDesiredAccess:=(NativeMethods.GENERIC_READ Or NativeMethods.GENERIC_WRITE), _
            dwShareMode:=(NativeMethods.FILE_SHARE_READ Or NativeMethods.FILE_SHARE_WRITE), _
            lpSecurityAttributes:=Nothing, _
            dwCreationDisposition:=NativeMethods.OPEN_EXISTING, _
            dwFlagsAndAttributes:=0, _
            hTemplateFile:=Nothing _
        )
        If Me.Handle = NativeMethods.INVALID_HANDLE_VALUE Then Throw New InvalidOperationException("CreateFile returned invalid handle.")
    End Sub

    Public Sub Close()
        Dim result As Int32 = NativeMethods.CloseHandle(Me.Handle)
        If result = 0 Then Throw New InvalidOperationException("CloseHandle failed.")
        Me.Handle = NativeMethods.INVALID_HANDLE_VALUE
    End Sub

    ''' <summary>
    ''' Blocks until a client opens the pipe, because the handle was not created for overlapped use.
    ''' </summary>
    Public Sub Connect()
        Dim result As Int32 = NativeMethods.ConnectNamedPipe(Me.Handle, 0)
        ' A client that came between Disconnect and this call leaves the pipe connected.
        If result = 0 AndAlso Marshal.GetLastWin32Error <> NativeMethods.ERROR_PIPE_CONNECTED Then Throw New InvalidOperationException("ConnectNamedPipe failed.")
    End Sub

    ''' <summary>
    ''' Ends the current client's session so that Connect can accept the next client on the same
    ''' handle.
    ''' </summary>
    Public Sub Disconnect()
        Dim result As Int32 = NativeMethods.DisconnectNamedPipe(Me.Handle)
        If result = 0 Then Throw New InvalidOperationException("DisconnectNamedPipe failed.")
    End Sub

    ''' <summary>
    ''' Only the bytesRead bytes are copied out, so a 9-byte message yields a 9-byte array, and a
    ''' read of zero bytes yields an empty one.
    ''' </summary>
    Public Function Read() As Byte()
        Dim buffer(BUFFER_INPUT - 1) As Byte
        Dim bytesRead As Int32 = 0
        Dim result As Int32 = NativeMethods.ReadFile(Me.Handle, buffer(0), buffer.Length, bytesRead, 0)
        If result = 0 Then Throw New InvalidOperationException("ReadFile failed.")
        If bytesRead = 0 Then Return New Byte() {}
        Dim data As Byte() = New Byte(bytesRead - 1) {}
        Array.Copy(buffer, data, bytesRead)
        Return data
    End Function

    ''' <summary>
    ''' Passing value(0) by reference gives the native call the address of the array's first byte.
    ''' An empty array is skipped because it has no element 0.
    ''' </summary>
    Public Sub Write(ByVal value As Byte())
        If value.Length > 0 Then
            Dim result As Int32
            Dim bytesWrote As Int32 = 0
            result = NativeMethods.WriteFile(Me.Handle, value(0), value.Length, bytesWrote, 0)
            If result = 0 Then Throw New InvalidOperationException("WriteFile failed.")
        End If
    End Sub

#Region "PInvoke external methods"
    ''' <summary>
    ''' Declares the kernel32 functions with handles and pointers typed as Int32. CloseHandle,
    ''' ConnectNamedPipe, DisconnectNamedPipe, ReadFile and WriteFile return zero on failure, and
    ''' the two create functions return INVALID_HANDLE_VALUE. SetLastError lets Connect read the
    ''' error code through Marshal.GetLastWin32Error.
    ''' </summary>
    Private Class NativeMethods
        Friend Const ERROR_PIPE_CONNECTED As Int32 = 535
        Friend Const FILE_FLAG_WRITE_THROUGH As Int32 = &H80000000
        Friend Const FILE_SHARE_READ As Int32 = &H1
        Friend Const FILE_SHARE_WRITE As Int32 = &H2
        Friend Const GENERIC_READ As Int32 = &H80000000
        Friend Const GENERIC_WRITE As Int32 = &H40000000
        Friend Const INVALID_HANDLE_VALUE As Int32 = -1
        Friend Const NMPWAIT_WAIT_FOREVER As Int32 = &HFFFF
        Friend Const OPEN_EXISTING As Int32 = 3
        Friend Const PIPE_ACCESS_DUPLEX As Int32 = &H3
        Friend Const PIPE_READMODE_BYTE As Int32 = &H0
        Friend Const PIPE_TYPE_BYTE As Int32 = &H0
        Friend Const PIPE_UNLIMITED_INSTANCES As Int32 = 255
        Friend Const PIPE_WAIT As Int32 = &H0

        <DllImport("kernel32.dll", SetLastError:=True, CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.StdCall)> _
        Friend Shared Function CloseHandle( _
                ByVal hObject As Int32 _
            ) As Int32
        End Function

        <DllImport("kernel32.dll", SetLastError:=True, CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.StdCall)> _
        Friend Shared Function ConnectNamedPipe( _
                ByVal hNamedPipe As Int32, _
                ByVal lpOverlapped As Int32 _
            ) As Int32
        End Function

        <DllImport("kernel32.dll", SetLastError:=True, CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.StdCall)> _
        Friend Shared Function CreateFile( _
                ByVal lpFileName As String, _
                ByVal dwDesiredAccess As Int32, _
                ByVal dwShareMode As Int32, _
                ByVal lpSecurityAttributes As Int32, _
                ByVal dwCreationDisposition As Int32, _
                ByVal dwFlagsAndAttributes As Int32, _
                ByVal hTemplateFile As Int32 _
            ) As Int32
        End Function

        <DllImport("kernel32.dll", SetLastError:=True, CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.StdCall)> _
        Friend Shared Function CreateNamedPipe( _
                ByVal lpName As String, _
                ByVal dwOpenMode As Int32, _
                ByVal dwPipeMode As Int32, _
                ByVal nMaxInstances As Int32, _
                ByVal nOutBufferSize As Int32, _
                ByVal nInBufferSize As Int32, _
                ByVal nDefaultTimeOut As Int32, _
                ByVal lpSecurityAttributes As Int32 _
            ) As Int32
        End Function

        <DllImport("kernel32.dll", SetLastError:=True, CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.StdCall)> _
        Friend Shared Function DisconnectNamedPipe( _
                ByVal hNamedPipe As Int32 _
            ) As Int32
        End Function

        <DllImport("kernel32.dll", SetLastError:=True, CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.StdCall)> _
        Friend Shared Function ReadFile( _
                ByVal hFile As Int32, _
                ByRef lpBuffer As Byte, _
                ByVal nNumberOfBytesToRead As Int32, _
                ByRef lpNumberOfBytesRead As Int32, _
                ByVal lpOverlapped As Int32 _
            ) As Int32
        End Function

        <DllImport("kernel32.dll", SetLastError:=True, CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.StdCall)> _
        Friend Shared Function WriteFile( _
                ByVal hFile As Int32, _
                ByRef lpBuffer As Byte, _
                ByVal nNumberOfBytesToWrite As Int32, _
                ByRef lpNumberOfBytesWritten As Int32, _
                ByVal lpOverlapped As Int32 _
            ) As Int32
        End Function
    End Class
#End Region

End Class
