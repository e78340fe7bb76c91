' Finds attached HID devices whose vendor and product IDs match the values given to the
' constructor, keeps an open handle to each in Items, and exchanges text commands with the first
' one. Restart enumerates the present HID interfaces through SetupAPI and sets Active when a match
' is found. Command1, which the base class calls for every command line, sends the text through
' cItemHID.Command3 and calls Restart again when no reply comes back. Command3 splits the text
' into small output reports, each guarded by a sequence byte and an 8-bit checksum, then polls
' input reports until a carriage return arrives. Open2 with the outer Command2 is a separate path
' that uses USBPath and 65-byte WriteFile/ReadFile transfers.
Imports System.Runtime.InteropServices
Imports Microsoft.Win32.SafeHandles

Public Class cPortHID
    Inherits cPortZALDEFEN

    ''' <summary>
    ''' One entry per matching device found by the last Restart; Command1 only talks to the first.
    ''' </summary>
    Public Items As New List(Of cItemHID)
    Public VenderID As Integer
    Public ProductID As Integer
    ''' <summary>
    ''' Device path of the last match found by Restart; Open2 opens it.
    ''' </summary>
    Public USBPath As String

    Private ReadHandleToUSBDevice As SafeFileHandle
    Private WriteHandleToUSBDevice As SafeFileHandle
    Public Const DIGCF_PRESENT As Short = 2
    Public Const DIGCF_DEVICEINTERFACE As Short = 16
    Private Const FILE_ATTRIBUTE_NORMAL As Short = &H80
    Private Const INVALID_HANDLE_VALUE As Short = -1
    Private Const GENERIC_READ As UInt32 = &H80000000UL
    Private Const GENERIC_WRITE As UInt32 = &H40000000
    Private Const CREATE_NEW As UInt32 = 1
    Private Const CREATE_ALWAYS As UInt32 = 2
    Private Const OPEN_EXISTING As UInt32 = 3
    Private Const FILE_SHARE_READ As UInt32 = &H1
    Private Const FILE_SHARE_WRITE As UInt32 = &H2
    Private Const WM_DEVICECHANGE As UInt32 = &H219
    Private Const DBT_DEVICEARRIVAL As UInt32 = &H8000
    Private Const DBT_DEVICEREMOVEPENDING As UInt32 = &H8003
    Private Const DBT_DEVICEREMOVECOMPLETE As UInt32 = &H8004
    Private Const DBT_CONFIGCHANGED As UInt32 = &H18

    <DllImport("hid.dll", EntryPoint:="HidD_GetHidGuid")> _
    Public Shared Sub HidD_GetHidGuid(ByRef HidGuid As Guid)
    End Sub

    <DllImport("setupapi.dll", EntryPoint:="SetupDiGetClassDevs", CharSet:=CharSet.Auto)> _
    Public Shared Function SetupDiGetClassDevs(ByRef ClassGuid As Guid, ByVal Enumerator As String, ByVal hwndParent As Int32, ByVal Flags As Int32) As IntPtr
    End Function

    <DllImport("setupapi.dll", EntryPoint:="SetupDiEnumDeviceInterfaces")> _
    Public Shared Function SetupDiEnumDeviceInterfaces(ByVal DeviceInfoSet As IntPtr, ByVal DeviceInfoData As Int32, ByRef InterfaceClassGuid As Guid, ByVal MemberIndex As Int32, ByRef DeviceInterfaceData As SP_DEVICE_INTERFACE_DATA) As Boolean
    End Function

    <DllImport("setupapi.dll", EntryPoint:="SetupDiGetDeviceInterfaceDetail", CharSet:=CharSet.Auto)> _
    Public Shared Function SetupDiGetDeviceInterfaceDetail(ByVal DeviceInfoSet As IntPtr, ByRef DeviceInterfaceData As SP_DEVICE_INTERFACE_DATA, ByVal DeviceInterfaceDetailData As IntPtr, ByVal DeviceInterfaceDetailDataSize As Int32, ByRef RequiredSize As Int32, ByVal DeviceInfoData As IntPtr) As Boolean
    End Function

    <DllImport("setupapi.dll", EntryPoint:="SetupDiDestroyDeviceInfoList")> _
    Public Shared Function SetupDiDestroyDeviceInfoList(ByVal DeviceInfoSet As IntPtr) As Int32
    End Function

    Public Declare Auto Function CreateFile Lib "Kernel32.dll" (ByVal Path As String, ByVal Access As UInt32, ByVal Mode As Integer, ByVal Security As IntPtr, ByVal Create As Integer, ByVal Flag As Integer, ByVal Temp As Integer) As SafeFileHandle
    Public Declare Function WriteFile Lib "Kernel32.dll" (ByVal Handle As SafeFileHandle, ByVal Buffer() As Byte, ByVal Number As Integer, ByRef Count As Integer, ByVal Over As IntPtr) As Boolean
    Public Declare Function ReadFile Lib "Kernel32.dll" (ByVal Handle As SafeFileHandle, ByVal Buffer As IntPtr, ByVal Number As Integer, ByRef Count As Integer, ByVal Over As IntPtr) As Boolean

    Public Declare Function HidD_SetFeature Lib "hid.dll" (ByVal Handle As SafeFileHandle, ByVal Buffer() As Byte, ByVal Number As Integer) As Boolean
    Public Declare Function HidD_GetFeature Lib "hid.dll" (ByVal Handle As SafeFileHandle, ByVal Buffer() As Byte, ByVal Number As Integer) As Boolean
    Public Declare Function HidD_SetOutputReport Lib "hid.dll" (ByVal Handle As SafeFileHandle, ByVal Buffer() As Byte, ByVal Number As Integer) As Boolean
    Public Declare Function HidD_GetInputReport Lib "hid.dll" (ByVal Handle As SafeFileHandle, ByVal Buffer() As Byte, ByVal Number As Integer) As Boolean

    Public Declare Function HidD_GetAttributes Lib "hid.dll" (ByVal Handle As SafeFileHandle, ByRef Attributes As HIDD_ATTRIBUTES) As Boolean
    Public Declare Function HidP_GetCaps Lib "hid.dll" (ByVal Data As IntPtr, ByRef Cap As HIDP_CAPS) As Int16
    Public Declare Function HidD_GetPreparsedData Lib "hid.dll" (ByVal Handle As SafeFileHandle, ByRef Data As IntPtr) As Boolean
    Private Declare Function HidD_FreePreparsedData Lib "hid.dll" (ByVal Data As IntPtr) As Boolean

    ''' <summary>
    ''' Payload size of the feature report used by GetBuffer; the buffer passed to the driver is one
    ''' byte larger to hold the report ID.
    ''' </summary>
    Public Shared BufferSize As Integer = 4096

    Sub New(VenderID As Integer, ProductID As Integer)
        Me.VenderID = VenderID
        Me.ProductID = ProductID
        Restart()
    End Sub

    ''' <summary>
    ''' Rebuilds Items from scratch: Active is cleared and all entries are dropped first, so a
    ''' rescan that finds nothing leaves the port inactive and Command1 stops looping.
    ''' </summary>
    Public Sub Restart()
        Active = False
        Items.Clear()
        Dim HID_CLASS_GUID As Guid = Nothing
        HidD_GetHidGuid(HID_CLASS_GUID)
        Dim DeviceInfoSet As IntPtr = SetupDiGetClassDevs(HID_CLASS_GUID, vbNullString, 0, DIGCF_PRESENT Or DIGCF_DEVICEINTERFACE)
        Dim Index As Integer = 0
        Dim DeviceInterfaceData As SP_DEVICE_INTERFACE_DATA
        Dim DeviceInterfaceDetailData As SP_DEVICE_INTERFACE_DETAIL_DATA
        Dim RequiredLength As Int32
        Dim DetailDataBuffer As IntPtr
        Dim tDevicePathName As IntPtr
        Dim DevicePathName As String
        Dim Attributes As HIDD_ATTRIBUTES

        Dim VendorID As Integer
        ' This local hides the ProductID field, so the match below must use Me.ProductID for the
        ' configured value.
        Dim ProductID As Integer
        Dim ReadHandleToDevice As Boolean
        Dim Capabilities As HIDP_CAPS
        Dim PreparsedData As IntPtr
        Dim HIDHandle As SafeFileHandle

        Do
            DeviceInterfaceData.cbSize = Marshal.SizeOf(DeviceInterfaceData)

            ' Enumeration ends when no interface exists at Index; the Loop While also stops after
            ' index 10000.
            If SetupDiEnumDeviceInterfaces(DeviceInfoSet, 0, HID_CLASS_GUID, Index, DeviceInterfaceData) = 0 Then Exit Do

            ' The first call passes no buffer and only fills RequiredLength with the size of the
            ' detail block for this interface.
            SetupDiGetDeviceInterfaceDetail(DeviceInfoSet, DeviceInterfaceData, IntPtr.Zero, 0, RequiredLength, IntPtr.Zero)
            DeviceInterfaceDetailData = New SP_DEVICE_INTERFACE_DETAIL_DATA
            DeviceInterfaceDetailData.cbSize = Marshal.SizeOf(DeviceInterfaceDetailData)
            DetailDataBuffer = Marshal.AllocHGlobal(RequiredLength)
            ' The first field of the detail block is its cbSize, which SetupAPI checks; the device
            ' path string follows directly after those 4 bytes, which is why the path is read from
            ' offset 4.
            Marshal.WriteInt32(DetailDataBuffer, 4 + Marshal.SystemDefaultCharSize)
            SetupDiGetDeviceInterfaceDetail(DeviceInfoSet, DeviceInterfaceData, DetailDataBuffer, RequiredLength, RequiredLength, IntPtr.Zero)
            tDevicePathName = New IntPtr(DetailDataBuffer.ToInt64() + 4)
            DevicePathName = Marshal.PtrToStringAuto(tDevicePathName)

            ' Every interface is opened so its attributes can be read; handles that do not match
            ' are closed in the Else branch, and matching ones are handed to a cItemHID.
            HIDHandle = CreateFile(DevicePathName, GENERIC_READ Or GENERIC_WRITE, FILE_SHARE_READ Or FILE_SHARE_WRITE, IntPtr.Zero, OPEN_EXISTING, &H40000000 Or FILE_ATTRIBUTE_NORMAL, 0)
            Attributes.Size = Marshal.SizeOf(Attributes)
            ReadHandleToDevice = HidD_GetAttributes(HIDHandle, Attributes)
            ProductID = Attributes.ProductID
            VendorID = Attributes.VendorID

            ' A match needs both IDs equal and HidD_GetAttributes to have succeeded.
            If VendorID = Me.VenderID And ProductID = Me.ProductID And ReadHandleToDevice Then
                USBPath = DevicePathName
                HidD_GetPreparsedData(HIDHandle, PreparsedData)
                Capabilities = New HIDP_CAPS
                HidP_GetCaps(PreparsedData, Capabilities)
                HidD_FreePreparsedData(PreparsedData)
                Items.Add(New cItemHID(HIDHandle, Me))
                Active = True
            Else
                HIDHandle.Close()
            End If

            ' The detail buffer is freed on each pass whether or not the device matched, since the
            ' path has already been copied into a managed string.
            Marshal.FreeHGlobal(DetailDataBuffer)
            Index += 1
        Loop While Index <= 10000
        SetupDiDestroyDeviceInfoList(DeviceInfoSet)

    End Sub

    ''' <summary>
    ''' Keeps trying while a device is known: a reply is cut at the first "@" and only the part
    ''' before it is returned, e.g. "123@OK" gives "123". A Nothing reply triggers Restart; if the
    ''' rescan finds no device, Active is False, the loop ends and "0" is returned.
    ''' </summary>
    Public Overrides Function Command1(Text1 As String) As String
        Do While Active
            Dim Text As String = Items(0).Command3(Text1)
            If Not IsNothing(Text) Then
                Dim t() As String = Split(Text, "@")
                Text = t(0)
                If IsNothing(Text) Then
                    Active = False
                    Throw New Exception(Resource.msg.errCommunication)
                End If
                Return Text
            End If
            Restart()
        Loop
        Return "0"
    End Function

    ''' <summary>
    ''' Waits about Time seconds in 10 ms steps while letting the UI process messages. Time=1 gives
    ''' 100 steps, about 1 s; Time=0.005 gives 0.5, which Math.Max raises to 1, so the loop runs to
    ''' CInt(0) and takes a single step.
    ''' </summary>
    Public Sub DoSleep(Optional Time As Double = 1)
        Time = Math.Max(1, Time * 100)
        For i = 0 To CInt(Time - 1)
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Next
    End Sub

    ''' <summary>
    ''' Opens separate write and read handles on USBPath for the outer Command2; USBPath is only set
    ''' once Restart has found a device.
    ''' </summary>
    Public Sub Open2()
        WriteHandleToUSBDevice = CreateFile(USBPath, GENERIC_WRITE, FILE_SHARE_READ Or FILE_SHARE_WRITE, IntPtr.Zero, OPEN_EXISTING, 0, CInt(IntPtr.Zero))
        ReadHandleToUSBDevice = CreateFile(USBPath, GENERIC_READ, FILE_SHARE_READ Or FILE_SHARE_WRITE, IntPtr.Zero, OPEN_EXISTING, 0, CInt(IntPtr.Zero))
    End Sub

    ''' <summary>
    ''' Wraps one open HID handle and talks to the device through feature, output and input reports;
    ''' report byte 0 is the report ID and stays 0 in every buffer built here.
    ''' </summary>
    Public Class cItemHID
        Public PortHID As cPortHID
        Public Tag As String
        Public Handle As SafeFileHandle
        Public Const TextBufferSize As Integer = 128
        Public ID As Integer = -1

        Sub New(Handle As SafeFileHandle, PortHID As cPortHID)
            Me.Handle = Handle
            Me.PortHID = PortHID
        End Sub

        ''' <summary>
        ''' Copies Data one byte to the right so that byte 0 is report ID 0; 3 data bytes become a
        ''' 4-byte feature report.
        ''' </summary>
        Public Sub SetBuffer(Data() As Byte)
            Dim r(Data.Length) As Byte
            For i = 0 To Data.Length - 1
                r(i + 1) = Data(i)
            Next
            Dim Ret As Boolean = HidD_SetFeature(Handle, r, r.Length)

        End Sub

        ''' <summary>
        ''' Reads a feature report of BufferSize+1 bytes, throws on failure, and returns the
        ''' BufferSize bytes that follow the report ID.
        ''' </summary>
        Public Function GetBuffer() As Byte()
            Dim r(BufferSize) As Byte
            Dim Ret As Boolean = HidD_GetFeature(Handle, r, r.Length)
            If Not Ret Then Throw New Exception(Resource.msg.errCommunication)
            Dim tr(BufferSize - 1) As Byte
            For i = 0 To tr.Length - 1
                tr(i) = r(i + 1)
            Next
            Return tr
        End Function

        ''' <summary>
        ''' Sends Buffer1 as an output report and reads the answer into Buffer2, repeating until the
        ''' answer is accepted. Returns False on success and True once the attempt counter passes
        ''' 100. In both buffers byte 1 is the command or sequence byte, byte 2 the checksum and
        ''' bytes 3 onward the payload.
        ''' </summary>
        Public Function Command2(Buffer1() As Byte, Buffer2() As Byte) As Boolean
            Dim CheckSum1 As Integer = 0
            Dim Count As Integer = 0
            ' The checksum is the sum of bytes 3 to the end, kept to 8 bits: payload &HF0,&H20
            ' gives (&HF0+&H20) And &HFF = &H10.
            For i = 3 To Buffer1.Count - 1
                CheckSum1 = (CheckSum1 + Buffer1(i)) And &HFF
            Next
            Buffer1(2) = CheckSum1

            Do While True
                ' Clearing byte 1 first keeps a value left from an earlier reply from passing the
                ' checks below when the read fails.
                Buffer2(1) = 0
                Dim Ret1 As Boolean
                Dim Ret2 As Boolean
                Do
                    ' The input report is requested even when the send failed; only a successful
                    ' send leaves the inner loop.
                    Ret1 = HidD_SetOutputReport(Handle, Buffer1, Buffer1.Length)
                    Ret2 = HidD_GetInputReport(Handle, Buffer2, Buffer2.Length)
                    If Ret1 Then Exit Do
                    ' Count is never reset across outer retries, so more than 100 failed attempts in
                    ' total end the call.
                    Count += 1
                    If Count > 100 Then
                        Return True
                    End If
                Loop
                ' A reply whose byte 1 is &HFF is accepted at once, without the echo or checksum
                ' checks.
                If Buffer2(1) = &HFF Then
                    Return False
                ElseIf Ret2 And Buffer1(1) = Buffer2(1) Then
                    Dim CheckSum2 As Integer = 0
                    For i = 3 To Buffer2.Count - 1
                        CheckSum2 = (CheckSum2 + Buffer2(i)) And &HFF
                    Next
                    If Buffer2(2) = CheckSum2 Then Return False
                End If
                Count += 1
                If Count > 100 Then
                    Return True
                End If
            Loop
        End Function

        ''' <summary>
        ''' Sends Text plus a carriage return, encoded with code page 932, and returns the device's
        ''' reply text without its carriage return. Any exchange that gives up marks the port
        ''' inactive and throws.
        ''' </summary>
        Public Function Command3(Text As String) As String
            Dim TextByte() As Byte = System.Text.Encoding.GetEncoding(932).GetBytes(Text & vbCr)
            Dim CallCount As Integer = 8
            ' Dim with 8 gives 9 bytes: report ID, command byte, checksum and six payload bytes.
            Dim Buffer1(CallCount) As Byte
            Dim ReadBuffer(CallCount) As Byte
            ' An opening exchange with command byte 255 must succeed before any text is sent.
            Buffer1(1) = 255
            If Command2(Buffer1, ReadBuffer) Then
            Else
                Dim TextCount As Integer = 0
                Dim i As Integer = 0
                Do While i < TextByte.Length
                    Dim CheckSum As Integer = 0
                    ' At most six bytes go in each packet: an 11-byte text goes out as 6 bytes and
                    ' then 5, with command bytes 128 and 129.
                    Dim len As Integer = Math.Min(CallCount - 2, TextByte.Length - i)
                    For j = 0 To len - 1
                        CheckSum += TextByte(i)
                        Buffer1(j + 3) = TextByte(i)
                        i += 1
                    Next
                    ' Send packets use 128 plus a 4-bit counter, so the command bytes run from 128
                    ' to 143 and then wrap; the counter carries on into the read phase.
                    Buffer1(1) = TextBufferSize + TextCount
                    TextCount = (TextCount + 1) And &HF
                    If Command2(Buffer1, ReadBuffer) Then
                        PortHID.Active = False
                        Throw New Exception(Resource.msg.errCommunication)
                    End If
                Loop
                Dim Data As New List(Of Byte)
                Do While True
                    ' Read requests use &H90 plus the same counter, 144 to 159; after the two
                    ' packets in the example above, the first request is &H90+2 = 146.
                    Buffer1(1) = &H90 + TextCount
                    TextCount = (TextCount + 1) And &HF
                    If Command2(Buffer1, ReadBuffer) Then
                        Exit Do
                    End If
                    Dim CR As Boolean = False
                    Dim Len As Integer = 0
                    ' Counts the reply bytes before the first carriage return in positions 3 to 8;
                    ' with no carriage return, all six bytes are kept and another request follows.
                    For i = 0 To 5
                        If ReadBuffer(Len + 3) = 13 Then
                            CR = True
                            Exit For
                        End If
                        Len += 1
                    Next
                    Dim TextData(Len - 1) As Byte
                    For i = 0 To Len - 1
                        TextData(i) = ReadBuffer(i + 3)
                    Next
                    Data.AddRange(TextData)
                    If CR Then
                        ' The collected bytes, without the carriage return, are decoded with the
                        ' same code page.
                        Return System.Text.Encoding.GetEncoding(932).GetString(Data.ToArray())
                    End If
                Loop
            End If
            ' Reached when the opening exchange or a read request gives up.
            PortHID.Active = False
            Throw New Exception(Resource.msg.errCommunication)
        End Function

    End Class

    ''' <summary>
    ''' Size must be set to the structure size before HidD_GetAttributes is called, as Restart does.
    ''' </summary>
    Public Structure HIDD_ATTRIBUTES
        Public Size As Integer
        Public VendorID As UShort
        Public ProductID As UShort
        Public VersionNumber As UShort
    End Structure

    Public Structure HIDP_CAPS
        Public Usage As Short
        Public UsagePage As Short
        Public InLength As Short
        Public OutLength As Short
        Public FeatureLength As Short
        ''' <summary>
        ''' A fixed 17-element array, so the structure marshals with the layout that HidP_GetCaps
        ''' writes into.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=17)> _
        Public Reserved() As Short
        Public Nodes As Short
        Public InButton As Short
        Public InValue As Short
        Public InData As Short
        Public OutButton As Short
        Public OutValue As Short
        Public OutData As Short
        Public FeButton As Short
        Public FeValue As Short
        Public FeData As Short
    End Structure

    Public Structure SP_DEVICE_INTERFACE_DATA
        Public cbSize As Integer
        Public InterfaceClassGuid As Guid
        Public Flags As Integer
        Public Reserved As Integer
    End Structure

    Public Structure SP_DEVICE_INTERFACE_DETAIL_DATA
        Public cbSize As Integer
        Public DevicePath As String
    End Structure

        ''' <summary>
        ''' Reads through ReadFile into a temporary unmanaged buffer of nNumberOfBytesToRead bytes,
        ''' then copies only the bytes actually read into INBuffer. The buffer is freed on success,
        ''' on failure and in the Catch; an exception thrown before the allocation returns the
        ''' default False.
        ''' </summary>
        Private Function ReadFileManagedBuffer(
                        ByVal hFile As SafeFileHandle,
                        ByRef INBuffer As Byte(),
                        ByVal nNumberOfBytesToRead As UInt32,
                        ByRef lpNumberOfBytesRead As UInt32,
                        ByVal lpOverlapped As IntPtr) _
                        As Boolean

            Dim Result As Boolean
            Dim UnmanagedBuffer As IntPtr = IntPtr.Zero
            Try
                UnmanagedBuffer = Marshal.AllocHGlobal(CInt(nNumberOfBytesToRead))
                If ReadFile(hFile,
                           UnmanagedBuffer,
                           CInt(nNumberOfBytesToRead),
                           lpNumberOfBytesRead,
                           lpOverlapped) Then

                    Marshal.Copy(UnmanagedBuffer, INBuffer, 0, CInt(lpNumberOfBytesRead))
                    Marshal.FreeHGlobal(UnmanagedBuffer)
                    Result = True
                Else
                    Marshal.FreeHGlobal(UnmanagedBuffer)
                    Result = False
                End If

            Catch ex As Exception
                If UnmanagedBuffer <> IntPtr.Zero Then
                    Marshal.FreeHGlobal(UnmanagedBuffer)
                    Result = False
                    Return Result
                End If
            End Try
            Return Result
        End Function


    ''' <summary>
    ''' Exchanges one report over the handles from Open2: the text, encoded with code page 932,
    ''' fills the output buffer from byte 1 after a zero report ID, then 65 bytes are written and 65
    ''' read back. The reply is the bytes from index 1 up to the first zero, at most 64, so "OK"
    ''' followed by 0 gives "OK". Returns Nothing if either transfer fails.
    ''' </summary>
    Public Function Command2(Text1 As String) As String
        Dim OutBuffer(65) As Byte
        Dim InBuffer(65) As Byte
        Dim CountIn As UInt32 = 0
        Dim BytesRead As UInt32 = 0
        Dim str() As Byte = System.Text.Encoding.GetEncoding(932).GetBytes(Text1)
        For i = 0 To str.Length - 1
            OutBuffer(i + 1) = str(i)
        Next

        If WriteFile(WriteHandleToUSBDevice, OutBuffer, 65, CountIn, IntPtr.Zero) Then
            If ReadFileManagedBuffer(ReadHandleToUSBDevice, InBuffer, 65, BytesRead, IntPtr.Zero) Then
                Dim Len As Integer = 0
                For i = 0 To 63
                    If InBuffer(Len + 1) = 0 Then Exit For
                    Len += 1
                Next
                Dim BufferByte(Len - 1) As Byte
                For i = 0 To Len - 1
                    BufferByte(i) = InBuffer(i + 1)
                Next
                Dim str1 As String = System.Text.Encoding.GetEncoding(932).GetString(BufferByte)
                Return str1
            End If
        End If
        Return Nothing
    End Function


End Class
