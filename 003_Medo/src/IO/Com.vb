Imports Microsoft.VisualBasic
Imports System
Imports System.Runtime.InteropServices
Imports System.Text


Namespace IO

    ''' <summary>
    ''' Access serial port.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Class Com

#Region "Win32"

        ''' <summary>
        ''' Five 32-bit fields in the Win32 order, all in milliseconds.
        ''' </summary>
        <StructLayoutAttribute(LayoutKind.Sequential, Pack:=1)> _
        Private Structure COMMTIMEOUTS
            Public ReadIntervalTimeout As Integer
            Public ReadTotalTimeoutMultiplier As Integer
            Public ReadTotalTimeoutConstant As Integer
            Public WriteTotalTimeoutMultiplier As Integer
            Public WriteTotalTimeoutConstant As Integer
        End Structure

        ''' <summary>
        ''' Field order and widths mirror the Win32 DCB, 28 bytes in all; Bits1 carries its packed
        ''' bit-field flags as one 32-bit value. Reordering or resizing any field breaks marshaling.
        ''' </summary>
        <StructLayoutAttribute(LayoutKind.Sequential, Pack:=1)> _
        Private Structure DCB
            Public DCBlength As Integer
            Public BaudRate As Integer
            Public Bits1 As Integer
            Public wReserved As Short
            Public XonLim As Short
            Public XoffLim As Short
            Public ByteSize As Byte
            Public Parity As Byte
            Public StopBits As Byte
            Public XonChar As Byte
            Public XoffChar As Byte
            Public ErrorChar As Byte
            Public EofChar As Byte
            Public EvtChar As Byte
            Public wReserved2 As Short
        End Structure

        Private Const PURGE_RXCLEAR As Integer = 8
        Private Const PURGE_TXCLEAR As Integer = 4

        ''' <summary>
        ''' The hex literal is a negative Integer whose bits match the 32-bit access flag; OR-ing it
        ''' with GENERIC_WRITE gives read and write access.
        ''' </summary>
        Private Const GENERIC_READ As Integer = &H80000000
        Private Const GENERIC_WRITE As Integer = &H40000000

        Private Const MS_CTS_ON As Integer = 16 ' 0x0010
        Private Const MS_DSR_ON As Integer = 32 ' 0x0020
        Private Const MS_RING_ON As Integer = 64 ' 0x0040
        Private Const MS_RLSD_ON As Integer = 128 ' 0x0080

        Private Const OPEN_EXISTING As Integer = 3

        Private Const SETRTS As Integer = 3
        Private Const CLRRTS As Integer = 4
        Private Const SETDTR As Integer = 5
        Private Const CLRDTR As Integer = 6
        Private Const SETBREAK As Integer = 8
        Private Const CLRBREAK As Integer = 9

        Private Const EV_RXCHAR As Integer = 1
        Private Const EV_RXFLAG As Integer = 2
        Private Const EV_TXEMPTY As Integer = 4
        Private Const EV_CTS As Integer = 8
        Private Const EV_DSR As Integer = 16
        Private Const EV_RLSD As Integer = 32
        Private Const EV_BREAK As Integer = 64
        Private Const EV_ERR As Integer = 128
        Private Const EV_RING As Integer = 256
        Private Const EV_PERR As Integer = 512
        Private Const EV_RX80FULL As Integer = 1024
        Private Const EV_EVENT1 As Integer = 2048
        Private Const EV_EVENT2 As Integer = 4096


        <DllImport("kernel32.dll", EntryPoint:="BuildCommDCB")> _
        Private Shared Function BuildCommDCB(ByVal lpDef As String, ByRef lpDCB As DCB) As Integer
        End Function

        <DllImport("kernel32.dll", EntryPoint:="ClearCommError")> _
        Private Shared Function ClearCommError(ByVal hFile As Integer, ByVal lpErrors As Integer, ByVal l As Integer) As Integer
        End Function

        <DllImport("kernel32.dll", EntryPoint:="CloseHandle")> _
        Private Shared Function CloseHandle(ByVal hObject As Integer) As Integer 'BOOL
        End Function

        <DllImport("kernel32.dll", EntryPoint:="CreateFile")> _
        Private Shared Function CreateFile(<MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String, _
                                            ByVal dwDesiredAccess As Integer, _
                                            ByVal dwShareMode As Integer, _
                                            ByVal lpSecurityAttributes As Integer, _
                                            ByVal dwCreationDisposition As Integer, _
                                            ByVal dwFlagsAndAttributes As Integer, _
                                            ByVal hTemplateFile As Integer) As Integer
        End Function

        <DllImport("kernel32.dll", EntryPoint:="EscapeCommFunction")> _
        Private Shared Function EscapeCommFunction(ByVal hFile As Integer, ByVal ifunc As Integer) As Boolean
        End Function

        <DllImport("kernel32.dll", EntryPoint:="GetCommMask")> _
        Private Shared Function GetCommMask(ByVal hFile As Integer, ByRef lpEvtMask As Integer) As Boolean
        End Function

        <DllImportAttribute("kernel32.dll", EntryPoint:="GetCommModemStatus")> _
        Public Shared Function GetCommModemStatus(ByVal hFile As Integer, ByRef lpModemStatus As Integer) As Boolean
        End Function

        <DllImport("kernel32.dll", EntryPoint:="GetCommState")> _
        Private Shared Function GetCommState(ByVal hCommDev As Integer, ByRef lpDCB As DCB) As Integer
        End Function

        <DllImport("kernel32.dll", EntryPoint:="PurgeComm")> _
        Private Shared Function PurgeComm(ByVal hFile As Integer, ByVal dwFlags As Integer) As Integer
        End Function

        <DllImport("kernel32.dll", EntryPoint:="ReadFile")> _
        Private Shared Function ReadFile(ByVal hFile As Integer, _
                                         ByVal Buffer() As Byte, _
                                         ByVal nNumberOfBytesToRead As Integer, _
                                         ByRef lpNumberOfBytesRead As Integer, _
                                         ByVal lpOverlapped As Integer) As Integer
        End Function

        <DllImport("kernel32.dll", EntryPoint:="SetCommMask")> _
        Private Shared Function SetCommMask(ByVal hFile As Integer, ByVal dwEvtMask As Integer) As Boolean
        End Function

        <DllImport("kernel32.dll", EntryPoint:="SetCommTimeouts")> _
        Private Shared Function SetCommTimeouts(ByVal hFile As Integer, _
                                                ByRef lpCommTimeouts As COMMTIMEOUTS) As Integer
        End Function

        <DllImport("kernel32.dll", EntryPoint:="SetCommState")> _
        Private Shared Function SetCommState(ByVal hCommDev As Integer, ByRef lpDCB As DCB) As Integer
        End Function

        <DllImport("kernel32.dll", EntryPoint:="SetupComm")> _
        Private Shared Function SetupComm(ByVal hFile As Integer, ByVal dwInQueue As Integer, ByVal dwOutQueue As Integer) As Integer
        End Function


        <DllImport("kernel32.dll", EntryPoint:="WaitCommEvent")> _
        Private Shared Function WaitCommEvent(ByVal hFile As Integer, ByRef lpEvtMask As Integer, ByVal lpOverlapped As Integer) As Boolean
        End Function

        <DllImport("kernel32.dll", EntryPoint:="WriteFile")> _
        Private Shared Function WriteFile(ByVal hFile As Integer, _
                                          ByVal Buffer() As Byte, _
                                          ByVal nNumberOfBytesToWrite As Integer, _
                                          ByRef lpNumberOfBytesWritten As Integer, _
                                          ByVal lpOverlapped As Integer) As Integer
        End Function

#End Region

#Region "Private"

        Private xHandle As Integer = -1
        Private xBaudRate As Integer = 9600
        Private xBufferSize As Integer = 1024
        Private xDataBits As Integer = 8
        Private xParity As ComParity = ComParity.None
        Private xPort As Integer = 1
        Private xStopBits As Integer = 1
        Private xTimeout As Integer = 0

#End Region


#Region "Constructors"

        ''' <summary>
        ''' Creates new instance of class with default properties.
        ''' </summary>
        Public Sub New()
            Me.New(1, 9600, ComParity.None, 8, 1, 1024, 0)
        End Sub

        ''' <summary>
        ''' Creates new instance of class with default properties.
        ''' </summary>
        ''' <param name="port">Port number (COM).</param>
        ''' <param name="baudRate">Baud rate.</param>
        Public Sub New(ByVal port As Integer, ByVal baudRate As Integer)
            Me.New(port, baudRate, ComParity.None, 8, 1, 1024, 0)
        End Sub


        ''' <summary>
        ''' Creates new instance of class from settings string (i.e. "com1:9600,n,8,1").
        ''' </summary>
        ''' <param name="settings">Configuration settings (i.e. "com1:9600,n,8,1"). Format is "comXX:number,parity,databit,stopbit".</param>
        Public Sub New(ByVal settings As String)
            ' These locals shadow the fields and hold the defaults; whatever was parsed before an
            ' exception is kept, and the rest stays at its default.
            Dim xPort As Integer = 1
            Dim xBaudRate As Integer = 9600
            Dim xParity As ComParity = ComParity.None
            Dim xDataBits As Integer = 8
            Dim xStopBits As Integer = 1
            ' Example: "com3:19200,x" gives port 3 and baud 19200; "x" matches no parity so None
            ' stays, and the missing data and stop bits throw into the Catch, leaving 8 and 1.
            ' Nothing, or input shorter than three characters, keeps all defaults.
            Try
                Dim portSettings() As String = settings.Split(":"c)
                ' The prefix check ignores case; without "com" no field is parsed and all defaults
                ' remain.
                If portSettings(0).Substring(0, 3).ToLower = "com" Then
                    ' Without a colon, portSettings(1) throws before the port number is read, so
                    ' "com3" alone keeps port 1.
                    Dim cnfgs() As String = portSettings(1).Split(","c)
                    Dim xParityString As String
                    xPort = CInt(portSettings(0).Substring(3, portSettings(0).Length - 3))
                    xBaudRate = CInt(cnfgs(0))
                    ' Only n, e, o and m are recognized, with spaces and case ignored; any other
                    ' letter keeps None.
                    xParityString = cnfgs(1).Trim.ToLower
                    If xParityString = "n" Then
                        xParity = ComParity.None
                    ElseIf xParityString = "e" Then
                        xParity = ComParity.Even
                    ElseIf xParityString = "o" Then
                        xParity = ComParity.Odd
                    ElseIf xParityString = "m" Then
                        xParity = ComParity.Mark
                    End If
                    xDataBits = CInt(cnfgs(2))
                    xStopBits = CInt(cnfgs(3))
                End If
            Catch ex As Exception

            End Try
            Me.Port = xPort
            Me.BaudRate = xBaudRate
            Me.Parity = xParity
            Me.DataBits = xDataBits
            Me.StopBits = xStopBits
            ' BufferSize and Timeout are not part of the settings string; Timeout 0 is stored as
            ' 50 by its setter.
            Me.BufferSize = 1024
            Me.Timeout = 0
        End Sub

        ''' <summary>
        ''' Creates new instance of class.
        ''' </summary>
        ''' <param name="port">Port number (COM).</param>
        ''' <param name="baudRate">Baud rate.</param>
        ''' <param name="parity">Parity checking.</param>
        ''' <param name="dataBits">Number of data bits.</param>
        ''' <param name="stopBits">Number of stop bits.</param>
        ''' <param name="bufferSize">Size of buffers (in bytes).</param>
        ''' <param name="timeout">Time-out for reading and writing (in milliseconds).</param>
        Public Sub New(ByVal port As Integer, ByVal baudRate As Integer, ByVal parity As ComParity, ByVal dataBits As Integer, ByVal stopBits As Integer, ByVal bufferSize As Integer, ByVal timeout As Integer)
            Me.Port = port
            Me.BaudRate = baudRate
            Me.Parity = parity
            Me.DataBits = dataBits
            Me.StopBits = stopBits
            Me.BufferSize = bufferSize
            Me.Timeout = timeout
        End Sub

#End Region


        '***********************
        '*** PUBLIC COMMANDS ***
        '***********************

#Region "Public"

#Region "Properties"

        ''' <summary>
        ''' Gets or sets the serial baud rate. (Default 9600)
        ''' </summary>
        <System.ComponentModel.DefaultValueAttribute(9600)> _
        Public Property BaudRate() As Integer
            Get
                Return Me.xBaudRate
            End Get
            Set(ByVal value As Integer)
                ' Only stored; an open port keeps its current speed until the next Open.
                Me.xBaudRate = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the serial buffer size. (Default 1024)
        ''' Size must be at least 1 byte.
        ''' </summary>
        <System.ComponentModel.DefaultValueAttribute(1024)> _
        Public Property BufferSize() As Integer
            Get
                Return Me.xBufferSize
            End Get
            Set(ByVal value As Integer)
                ' Used by Open for the driver queue sizes and by each Read for its receive buffer,
                ' so a change while open affects later reads.
                Me.xBufferSize = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the standard number of data bits per byte. (Default 8)
        ''' </summary>
        <System.ComponentModel.DefaultValueAttribute(8)> _
        Public Property DataBits() As Integer
            Get
                Return Me.xDataBits
            End Get
            Set(ByVal value As Integer)
                ' Only stored; takes effect at the next Open.
                Me.xDataBits = value
            End Set
        End Property

        ''' <summary>
        ''' Enables or disables the Data Terminal Ready (DTR) signal during serial communication.
        ''' This property does nothing if serial port is not open.
        ''' </summary>
        Public WriteOnly Property DTREnable() As Boolean
            Set(ByVal value As Boolean)
                ' The line state is sent to the open handle only and is not remembered, so it has
                ' to be set after Open.
                If Me.xHandle <> -1 Then
                    If value = True Then
                        EscapeCommFunction(Me.xHandle, SETDTR)
                    Else
                        EscapeCommFunction(Me.xHandle, CLRDTR)
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Enables or disables the Ready To Send (RTS) signal during serial communication.
        ''' This property does nothing if serial port is not open.
        ''' </summary>
        Public WriteOnly Property RTSEnable() As Boolean
            Set(ByVal value As Boolean)
                If Me.xHandle <> -1 Then
                    If value = True Then
                        EscapeCommFunction(Me.xHandle, SETRTS)
                    Else
                        EscapeCommFunction(Me.xHandle, CLRRTS)
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Enables or disables the BREAK (BRK) signal during serial communication.
        ''' This property does nothing if serial port is not open.
        ''' </summary>
        Public WriteOnly Property BREAKEnable() As Boolean
            Set(ByVal value As Boolean)
                If Me.xHandle <> -1 Then
                    If value = True Then
                        EscapeCommFunction(Me.xHandle, SETBREAK)
                    Else
                        EscapeCommFunction(Me.xHandle, CLRBREAK)
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Indicates the state of the Carrier Detect line for the serial port. Carrier Detect can also be named 
        ''' Data Carrier Detect or Receive Line Signal Detect.
        ''' This property returns false if serial port is not open.
        ''' </summary>
        Public ReadOnly Property CDHolding() As Boolean
            Get
                If Me.xHandle <> -1 Then
                    Dim lpModemStatus As Integer
                    If GetCommModemStatus(Me.xHandle, lpModemStatus) = True Then
                        ' When the port is closed or GetCommModemStatus fails, the getter ends
                        ' without Return, which yields False.
                        Return (lpModemStatus And MS_RLSD_ON) <> 0
                    End If
                End If
            End Get
        End Property

        ''' <summary>
        ''' Indicates the state of the Clear-to-Send line for the serial port. 
        ''' This property returns false if serial port is not open.
        ''' </summary>
        Public ReadOnly Property CTSHolding() As Boolean
            Get
                If Me.xHandle <> -1 Then
                    Dim lpModemStatus As Integer
                    If GetCommModemStatus(Me.xHandle, lpModemStatus) = True Then
                        Return (lpModemStatus And MS_CTS_ON) <> 0
                    End If
                End If
            End Get
        End Property

        ''' <summary>
        ''' Indicates the state of the Data Set Ready (DSR) signal.
        ''' This property returns false if serial port is not open.
        ''' </summary>
        Public ReadOnly Property DSRHolding() As Boolean
            Get
                If Me.xHandle <> -1 Then
                    Dim lpModemStatus As Integer
                    If GetCommModemStatus(Me.xHandle, lpModemStatus) = True Then
                        Return (lpModemStatus And MS_DSR_ON) <> 0
                    End If
                End If
            End Get
        End Property


        ''' <summary>
        ''' Indicates the state of the Ring Indicator. 
        ''' This property returns false if serial port is not open.
        ''' </summary>
        Public ReadOnly Property RINGHolding() As Boolean
            Get
                If Me.xHandle <> -1 Then
                    Dim lpModemStatus As Integer
                    If GetCommModemStatus(Me.xHandle, lpModemStatus) = True Then
                        Return (lpModemStatus And MS_RING_ON) <> 0
                    End If
                End If
            End Get
        End Property


        ''' <summary>
        ''' Gets a value indicating the open or closed status of the serial port object.
        ''' </summary>
        Public ReadOnly Property IsOpen() As Boolean
            Get
                ' CreateFile reports failure as -1, so a failed Open leaves IsOpen false.
                Return If(Me.xHandle = -1, False, True)
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the parity-checking protocol. (Default None)
        ''' </summary>
        <System.ComponentModel.DefaultValueAttribute(0)> _
        Public Property Parity() As ComParity
            Get
                Return Me.xParity
            End Get
            Set(ByVal value As ComParity)
                ' Only stored; takes effect at the next Open, where its numeric value selects the
                ' parity letter.
                Me.xParity = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the communications port (COM1, COM2, ...). (Default 1)
        ''' Value must be positive.
        ''' </summary>
        <System.ComponentModel.DefaultValueAttribute(1)> _
        Public Property Port() As Integer
            Get
                Return Me.xPort
            End Get
            Set(ByVal value As Integer)
                ' Only stored; Open builds the device name from it, so changing it while open does
                ' not move the connection.
                Me.xPort = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the standard number of stopbits per byte. (Value must be 1)
        ''' </summary>
        <System.ComponentModel.DefaultValueAttribute(1)> _
        Public Property StopBits() As Integer
            Get
                Return Me.xStopBits
            End Get
            Set(ByVal value As Integer)
                ' Only stored; takes effect at the next Open.
                Me.xStopBits = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the time-out for reading and writing (in milliseconds).
        ''' Values that are not positive are replaced by 50.
        ''' </summary>
        <System.ComponentModel.DefaultValueAttribute(0)> _
        Public Property Timeout() As Integer
            Get
                Return Me.xTimeout
            End Get
            Set(ByVal value As Integer)
                ' Every constructor passes through this setter, so the default 0 is kept as 50 and
                ' the getter never returns zero or less.
                If value <= 0 Then value = 50
                Me.xTimeout = value

                ' With the port closed the value is only stored; Open applies it later.
                If Me.xHandle <> -1 Then
                    Dim tCommTimeOuts As COMMTIMEOUTS
                    ' Zero interval and zero multipliers leave only the constant: each ReadFile or
                    ' WriteFile call waits at most Timeout milliseconds in total, whatever the
                    ' byte count. With Timeout 50 and BufferSize 1024, Read returns after 50 ms
                    ' with whatever has arrived, unless 1024 bytes come sooner.
                    tCommTimeOuts.ReadIntervalTimeout = 0
                    tCommTimeOuts.ReadTotalTimeoutMultiplier = 0
                    tCommTimeOuts.ReadTotalTimeoutConstant = Me.xTimeout
                    tCommTimeOuts.WriteTotalTimeoutMultiplier = 0
                    tCommTimeOuts.WriteTotalTimeoutConstant = Me.xTimeout
                    SetCommTimeouts(Me.xHandle, tCommTimeOuts)
                    tCommTimeOuts = CType(Nothing, COMMTIMEOUTS)
                End If
            End Set
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Clears the input and output buffers of the serial port.
        ''' </summary>
        Public Sub PurgeComm()
            If Me.xHandle <> -1 Then
                PurgeComm(Me.xHandle, PURGE_RXCLEAR)
                PurgeComm(Me.xHandle, PURGE_TXCLEAR)
            End If
        End Sub

        ''' <summary>
        ''' Clears the input or output buffer of the serial port.
        ''' </summary>
        Public Sub PurgeComm(ByVal rx As Boolean, ByVal tx As Boolean)
            If Me.xHandle <> -1 Then
                If rx = True Then
                    PurgeComm(Me.xHandle, PURGE_RXCLEAR)
                End If
                If tx = True Then
                    PurgeComm(Me.xHandle, PURGE_TXCLEAR)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Closes the port.
        ''' </summary>
        Public Sub Close()
            If Me.xHandle <> -1 Then
                CloseHandle(Me.xHandle)
                ' Resetting to -1 makes a second Close, and every other call that checks the
                ' handle, do nothing until the next Open.
                Me.xHandle = -1
            End If
        End Sub


        ''' <summary>
        ''' Opens a new serial port connection.
        ''' </summary>
        Public Sub Open()
            Dim sSettings As String
            Dim DCBCommPort As Integer

            ' A port number of zero or below leaves the port closed without raising any error.
            If Me.xPort <= 0 Then Return
            Try
                ' A port that is open already is closed first, so its handle is not lost.
                Me.Close()
                ' Share mode 0 asks for exclusive access, so opening a port already held elsewhere
                ' fails and leaves the handle at -1. The \\.\ prefix names ports from COM10 up too.
                Me.xHandle = CreateFile("\\.\COM" & Me.xPort.ToString, GENERIC_READ Or GENERIC_WRITE, 0, 0, OPEN_EXISTING, 0, 0)
                If Me.xHandle <> -1 Then
                    ' Clears any error state left on the port so it does not hold up later reads
                    ' and writes.
                    DCBCommPort = ClearCommError(Me.xHandle, Nothing, 0)
                    ' Both driver queues are emptied before the port is configured.
                    DCBCommPort = PurgeComm(Me.xHandle, PURGE_RXCLEAR Or PURGE_TXCLEAR)

                    Dim MyDCB As New DCB
                    ' Reading the current state first means the structure handed to BuildCommDCB
                    ' starts from the port's present values rather than from zeros.
                    DCBCommPort = GetCommState(Me.xHandle, MyDCB)

                    ' The numeric value of Parity indexes "NOEM", the parity letters BuildCommDCB
                    ' accepts, so the letter chosen follows the order of the ComParity members. A
                    ' value outside 0 to 3 makes Substring throw; the Catch below then closes the
                    ' port again, so IsOpen reports false.
                    Dim parityShort As String = "NOEM".Substring(CInt(Me.xParity), 1)
                    ' Example: 9600 baud, letter N, 8 data bits and 1 stop bit give "baud=9600
                    ' parity=N data=8 stop=1".
                    sSettings = String.Format("baud={0} parity={1} data={2} stop={3}", Me.xBaudRate, parityShort, Me.xDataBits, Me.xStopBits)
                    DCBCommPort = BuildCommDCB(sSettings, MyDCB)

                    If DCBCommPort <> 0 Then DCBCommPort = SetCommState(Me.xHandle, MyDCB)
                    MyDCB = CType(Nothing, DCB)
                    sSettings = Nothing
                    ' Settings that are rejected leave the port closed, as a failed CreateFile does.
                    If DCBCommPort = 0 Then
                        Me.Close()
                        Return
                    End If

                    ' Asks the driver for input and output queues of BufferSize bytes; Read uses
                    ' the same size for its receive buffer.
                    DCBCommPort = SetupComm(Me.xHandle, Me.xBufferSize, Me.xBufferSize)

                    ' The setter applies time-outs only while the handle is open, so assigning the
                    ' stored value again pushes them to the newly opened handle.
                    Me.Timeout = Me.xTimeout
                End If
            Catch ex As Exception
                Me.Close()
            End Try
        End Sub

        ''' <summary>
        ''' Reads data into this String.
        ''' </summary>
        ''' <param name="returnDataCount">This variable will reveal number of read bytes.</param>
        ''' <param name="waitEvent">Event to wait for.</param>
        Public Function ReadString(ByRef returnDataCount As Integer, ByVal waitEvent As ComEvents) As String
            Try
                ' GetString throws on Nothing, so a closed port, a failed read or a time-out with
                ' no data all come back as "". ASCII decoding turns each byte above 127 into "?".
                Return Encoding.ASCII.GetString(Me.Read(returnDataCount, waitEvent))
            Catch ex As Exception
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Reads data into this String.
        ''' </summary>
        ''' <param name="returnDataCount">This variable will reveal number of read bytes.</param>
        Public Function ReadString(ByRef returnDataCount As Integer) As String
            Try
                Return Encoding.ASCII.GetString(Me.Read(returnDataCount))
            Catch ex As Exception
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Reads data into this String.
        ''' </summary>
        Public Function ReadString() As String
            Try
                Return Encoding.ASCII.GetString(Me.Read())
            Catch ex As Exception
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Reads data into this Byte array.
        ''' </summary>
        ''' <param name="returnDataCount">This variable will reveal number of read bytes.</param>
        ''' <param name="waitEvent">Event to wait for.</param>
        Public Function Read(ByRef returnDataCount As Integer, ByVal waitEvent As ComEvents) As Byte()
            If Me.xHandle <> -1 Then
                Dim wMask As Integer
                ' ComEvents.None skips the wait and reads straight away, bounded only by the read
                ' time-out.
                If waitEvent <> ComEvents.None Then
                    GetCommMask(Me.xHandle, wMask)
                    ' The mask is replaced unless it is waitEvent already, so the wait ends only
                    ' on the requested events.
                    If wMask <> waitEvent Then SetCommMask(Me.xHandle, waitEvent)
                    ' Without an overlapped structure this blocks until one of the masked events
                    ' occurs; wMask receives the events that fired and is not used afterwards.
                    WaitCommEvent(Me.xHandle, wMask, 0)
                End If

                Try
                    ' One call returns at most BufferSize bytes; longer input stays queued for the
                    ' next read.
                    Dim buffer(Me.xBufferSize - 1) As Byte
                    Dim lRetVal As Integer = ReadFile(Me.xHandle, buffer, buffer.Length, returnDataCount, 0)
                    If lRetVal = 0 Then
                        Return Nothing
                    End If
                    ' A time-out with nothing received leaves returnDataCount at 0 and falls
                    ' through to Nothing, not an empty array.
                    If returnDataCount > 0 Then
                        Dim resultBuffer(returnDataCount - 1) As Byte
                        Array.Copy(buffer, resultBuffer, returnDataCount)
                        buffer = Nothing
                        Return resultBuffer
                    End If
                Catch ex As Exception
                End Try
            End If
            ' Also reached when the port is closed; returnDataCount is then left as passed in.
            Return Nothing
        End Function

        ''' <summary>
        ''' Reads data into this Byte array.
        ''' </summary>
        Public Function Read() As Byte()
            ' The literal 0 goes to a ByRef parameter as a temporary copy, so the byte count is
            ' discarded.
            Return Me.Read(0, ComEvents.None)
        End Function

        ''' <summary>
        ''' Reads data into this Byte array.
        ''' </summary>
        ''' <param name="returnDataCount">This variable will reveal number of read bytes.</param>
        Public Function Read(ByRef returnDataCount As Integer) As Byte()
            Return Me.Read(returnDataCount, ComEvents.None)
        End Function


        ''' <summary>
        ''' Writes data from this Byte array.
        ''' </summary>
        ''' <param name="data">Data to write.</param>
        Public Sub Write(ByVal data() As Byte)
            ' The literal 0 goes to a ByRef parameter as a temporary copy, so the written count is
            ' discarded.
            Me.Write(data, 0)
        End Sub

        ''' <summary>
        ''' Writes data from this Byte array.
        ''' </summary>
        ''' <param name="data">Data to write.</param>
        ''' <param name="returnDataCount">This variable will reveal number of written bytes.</param>
        Public Sub Write(ByVal data() As Byte, ByRef returnDataCount As Integer)
            ' An empty array returns without touching returnDataCount; a Nothing array throws
            ' here, outside the Try, to the caller.
            If data.Length = 0 Then Return
            If Me.xHandle <> -1 Then
                Try
                    Dim lRetVal As Integer
                    With data
                        ' Both queues are purged before every write, so received bytes not yet
                        ' read are dropped at this point.
                        PurgeComm(Me.xHandle, PURGE_RXCLEAR Or PURGE_TXCLEAR)
                        ' No overlapped structure is passed, so the call blocks until the bytes
                        ' are written or the write time-out runs out.
                        lRetVal = WriteFile(Me.xHandle, .ToArray(), .Length, returnDataCount, 0)
                    End With
                Catch ex As Exception
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Writes data from this String.
        ''' </summary>
        ''' <param name="data">Text that is be written to port.</param>
        Public Sub Write(ByVal data As String)
            Try
                ' GetBytes replaces characters outside 0 to 127 with "?"; a Nothing string throws
                ' ArgumentNullException, which is swallowed here, so nothing is sent.
                Me.Write(Encoding.ASCII.GetBytes(data))
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Writes data from this String.
        ''' </summary>
        ''' <param name="data">Text that is be written to port.</param>
        ''' <param name="returnDataCount">This variable will reveal number of written bytes.</param>
        Public Sub Write(ByVal data As String, ByRef returnDataCount As Integer)
            Try
                Me.Write(Encoding.ASCII.GetBytes(data), returnDataCount)
            Catch ex As Exception
            End Try
        End Sub

#End Region

#End Region

    End Class

End Namespace
