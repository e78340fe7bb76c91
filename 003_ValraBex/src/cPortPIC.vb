' Talks to a USB HID device over Win32 setup and HID calls. Restart enumerates the HID interfaces
' that are present, opens each one, and keeps open handles only for devices whose vendor and
' product IDs match; each is wrapped in a cItemHID. Command1 sends text through the first kept
' item. Command3 splits that text into checksummed 9-byte report frames, exchanges each frame
' through Command2, then polls for reply frames until a carriage return arrives. The inherited
' Active flag records whether any device was found and gates Command1. The constructor runs
' Restart, so Items is filled before any command is sent.
Imports System.Linq.Enumerable
Imports System.Runtime.InteropServices
Imports Microsoft.Win32.SafeHandles
Imports System.IO
Public Class cPortPIC
    Inherits cPortZALDEFEN
    Public Shared BufferSize As Integer = 4096
    ''' <summary>
    ''' Wraps one open device handle. SetBuffer and GetBuffer move data through feature reports, and
    ''' Command2 and Command3 run the framed text protocol through output and input reports.
    ''' </summary>
    Public Class cItemHID
        Public PortHID As cPortPIC
        Public Tag As String
        Public Handle As SafeFileHandle
        ''' <summary>
        ''' Also the base command byte for outgoing text frames, which are sent as 128 plus a 4-bit
        ''' sequence counter.
        ''' </summary>
        Public Const TextBufferSize As Integer = 128
        Public ID As Integer = -1
        Public Sub New(ByVal Handle As SafeFileHandle, ByVal PortHID As cPortPIC)
            Me.Handle = Handle
            Me.PortHID = PortHID
        End Sub
        ''' <summary>
        ''' Index 0 of the report stays zero as the report ID and the payload starts at index 1, so
        ''' a 4-byte array becomes a 5-byte feature report.
        ''' </summary>
        Public Sub SetBuffer(ByVal Data() As Byte)
            Dim Buffer(Data.Length) As Byte
            For I As Integer = 0 To Data.Length - 1
                Buffer(I + 1) = Data(I)
            Next I
            HidD_SetFeature(Handle, Buffer, Buffer.Length)
        End Sub
        ''' <summary>
        ''' Reads one byte more than cPortHID.BufferSize and drops index 0, the report ID, so
        ''' callers get only the payload.
        ''' </summary>
        Public Function GetBuffer() As Byte()
            Dim Data((cPortHID.BufferSize)) As Byte
            HidD_GetFeature(Handle, Data, Data.Length)
            Dim Buffer(cPortHID.BufferSize - 1) As Byte
            For I As Integer = 0 To Buffer.Length - 1
                Buffer(I) = Data(I + 1)
            Next I
            Return Buffer
        End Function
        ''' <summary>
        ''' Returns True on failure and False on success. A frame is accepted when the reply's byte
        ''' 1 is 255, or when it echoes the sent command byte and byte 2 equals the low 8 bits of
        ''' the sum of bytes 3 onward. For example, reply data 200, 100, 0, 0, 0, 0 sums to 300, so
        ''' byte 2 must be 44.
        ''' </summary>
        Public Function Command2(ByVal Buffer1() As Byte, ByVal Buffer2() As Byte) As Boolean
            Dim Attempts As Integer = 0
            Do While True
                Dim R1 As Boolean = HidD_SetOutputReport(Handle, Buffer1, Buffer1.Length)
                Dim R2 As Boolean = HidD_GetInputReport(Handle, Buffer2, Buffer2.Length)
                If Not R1 Then
                    ' Retry has no initializer, so under VB loop semantics it keeps its count
                    ' across passes. A failed output report skips the Attempts count, and the
                    ' exchange gives up once Retry passes 100.
                    Dim Retry As Integer
                    Retry += 1
                    If Retry > 100 Then Return True
                    Continue Do
                ElseIf R2 AndAlso 255 = Buffer2(1) Then
                    Return False
                ElseIf R2 And Buffer1(1) = Buffer2(1) Then
                    Dim SumCheck As Integer = 0
                    For J As Integer = 3 To Buffer2.Count - 1
                        SumCheck = (SumCheck + Buffer2(J)) And &HFFS
                    Next J
                    If Buffer2(2) = SumCheck Then Return False
                End If
                ' Replies that fail every check above are counted here, and the exchange gives up
                ' once the count passes 100.
                Attempts += 1
                If Attempts > 100 Then Return True
            Loop
        End Function
        ''' <summary>
        ''' Returns Nothing if any exchange fails. Otherwise it returns the reply text decoded with
        ''' code page 932, without the terminating carriage return.
        ''' </summary>
        Public Function Command3(ByVal Text As String) As String
            ' Frame layout: index 0 is the report ID, 1 the command, 2 the checksum, and 3 to 8
            ' hold six data bytes.
            Dim Buffer1(8) As Byte
            Dim Buffer2(8) As Byte
            Buffer1(1) = &HFF
            Dim Byte1 As Byte() = System.Text.Encoding.GetEncoding(932).GetBytes(Text & vbCr)
            If Command2(Buffer1, Buffer2) Then Return Nothing
            Dim CommandCount As Integer
            ' Step 0 leaves all advancing to the inner loop. For example, "ABCDEFGH" plus CR is 9
            ' bytes, so it goes out as a 6-byte frame with command 128 and then a 3-byte frame
            ' with command 129.
            For Pointer1 As Integer = 0 To Byte1.Length - 1 Step 0
                Dim SumCheck As Integer = 0
                Dim Num As Integer = Math.Min(8 - 2, Byte1.Length - Pointer1)
                For I As Integer = 0 To Num - 1
                    SumCheck += Byte1(Pointer1)
                    Buffer1(I + 3) = Byte1(Pointer1)
                    Pointer1 += 1
                Next I
                ' The checksum covers only the bytes copied for this frame. Bytes after them keep
                ' the previous frame's values.
                Buffer1(2) = CByte(SumCheck And &HFF)
                Buffer1(1) = TextBufferSize + CommandCount
                CommandCount = (CommandCount + 1) And 15
                If Command2(Buffer1, Buffer2) Then Return Nothing
            Next Pointer1
            Dim R As String = ""
            Do While True
                ' Reply frames are requested with command 144 plus the same running counter, which
                ' continues from the send phase and wraps from 15 to 0.
                Buffer1(1) = 144 + CommandCount
                CommandCount = (CommandCount + 1) And 15
                If Command2(Buffer1, Buffer2) Then Return Nothing
                Dim CR As Boolean = False
                Dim Length As Integer = 0
                ' Copies data bytes until a 13 (CR) appears. A frame without CR contributes all
                ' six bytes, and polling continues.
                For I As Integer = 0 To 5
                    If Buffer2(I + 3) = 13 Then
                        CR = True
                        Exit For
                    End If
                    Length += 1
                Next I
                ' Sized to exactly Length bytes, and Length may be zero when CR is the first data
                ' byte.
                Dim Byte2(Length - 1 + 1 - 1) As Byte
                For I As Integer = 0 To Length - 1
                    Byte2(I) = Buffer2(I + 3)
                Next I
                Dim Text2 As String = System.Text.Encoding.GetEncoding(932).GetString(Byte2)
                R += Text2
                If CR Then Return R
            Loop
        End Function
    End Class
    ''' <summary>
    ''' Flags for SetupDiGetClassDevs: list only devices that are present, and treat the GUID as a
    ''' device-interface class.
    ''' </summary>
    Public Const DIGCF_PRESENT As Short = &H2
    Public Const DIGCF_DEVICEINTERFACE As Short = &H10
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
        ''' Marshalled inline as 17 shorts so the structure matches the native capabilities layout.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=17)> Public Reserved() As Short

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
    Public Declare Sub HidD_GetHidGuid Lib "hid.dll" _
        (ByRef HidGuid As Guid)
    Public Declare Auto Function SetupDiGetClassDevs Lib "setupapi.dll" Alias _
    "SetupDiGetClassDevs" (ByRef ClassGuid As Guid, ByVal Enumerator As String, _
       ByVal hwndParent As Integer, ByVal Flags As Integer) As IntPtr
    Public Declare Function SetupDiEnumDeviceInterfaces Lib "setupapi.dll" (ByVal DeviceInfoSet As IntPtr, ByVal DeviceInfoData As Integer, ByRef InterfaceClassGuid As Guid,
                                                                            ByVal MemberIndex As Integer, ByRef DeviceInterfaceData As SP_DEVICE_INTERFACE_DATA) As Boolean
    Public Declare Auto Function SetupDiGetDeviceInterfaceDetail Lib "setupapi.dll" (ByVal DeviceInfoSet As IntPtr, ByRef DeviceInterfaceData As SP_DEVICE_INTERFACE_DATA, ByVal DeviceInterfaceDetailData As IntPtr,
                                    ByVal DeviceInterfaceDetailDataSize As Integer, ByRef RequiredSize As Integer, ByVal DeviceInfoData As IntPtr) As Boolean
    Public Declare Function SetupDiDestroyDeviceInfoList Lib "setupapi.dll" (ByVal DeviceInfoSet As IntPtr) As Integer
    Public Declare Auto Function CreateFile Lib "Kernel32.dll" (ByVal Path As String, ByVal Access As UInt32, ByVal Mode As Integer,
                                                             ByVal Security As IntPtr, ByVal Create As Integer, ByVal Flag As Integer,
                                                             ByVal Temp As Integer) As SafeFileHandle
    Public Declare Function WriteFile Lib "Kernel32.dll" (ByVal Handle As SafeFileHandle, ByVal Buffer() As Byte, ByVal Number As Integer,
                                                          ByRef Count As Integer, ByVal Over As IntPtr) As Boolean
    Public Declare Function ReadFile Lib "Kernel32.dll" (ByVal Handle As SafeFileHandle, ByVal Buffer As IntPtr, ByVal Number As Integer,
                                                         ByRef Count As Integer, ByVal Over As IntPtr) As Boolean
    Public Declare Function HidD_SetFeature Lib "hid.dll" (ByVal Handle As SafeFileHandle, ByVal Buffer() As Byte, ByVal Number As Integer) As Boolean
    Public Declare Function HidD_GetFeature Lib "hid.dll" (ByVal Handle As SafeFileHandle, ByVal Buffer() As Byte, ByVal Number As Integer) As Boolean
    Public Declare Function HidD_SetOutputReport Lib "hid.dll" (ByVal Handle As SafeFileHandle, ByVal Buffer() As Byte, ByVal Number As Integer) As Boolean
    Public Declare Function HidD_GetInputReport Lib "hid.dll" (ByVal Handle As SafeFileHandle, ByVal Buffer() As Byte, ByVal Number As Integer) As Boolean
    Public Declare Function HidD_GetAttributes Lib "hid.dll" (ByVal Handle As SafeFileHandle, ByRef Attributes As HIDD_ATTRIBUTES) As Boolean
    Public Declare Function HidP_GetCaps Lib "hid.dll" (ByVal Data As IntPtr, ByRef Cap As HIDP_CAPS) As Short
    Public Declare Function HidD_GetPreparsedData Lib "hid.dll" (ByVal Handle As SafeFileHandle, ByRef Data As IntPtr) As Boolean
    Private Declare Function HidD_FreePreparsedData Lib "hid.dll" (ByVal Data As IntPtr) As Boolean
    ''' <summary>
    ''' Matching devices in enumeration order; Command1 uses only the first one.
    ''' </summary>
    Public Items As New List(Of cItemHID)
    Public VenderID As Integer
    Public ProductID As Integer
    Public Sub New(ByVal VenderID As Integer, ByVal ProductID As Integer)
        Me.VenderID = VenderID
        Me.ProductID = ProductID
        Restart()
    End Sub
    ''' <summary>
    ''' Closes and drops the current handles before scanning, so calling it again replaces Items
    ''' instead of appending to it.
    ''' </summary>
    Public Sub Restart()
        For Each Item As cItemHID In Items
            Item.Handle.Close()
        Next Item
        Items.Clear()
        Dim G As New Guid
        HidD_GetHidGuid(G)
        Dim DevInfoSet As IntPtr = SetupDiGetClassDevs(G, vbNullString, 0, DIGCF_PRESENT Or DIGCF_DEVICEINTERFACE)
        ' Scans interface indexes from 0 and stops at the first index for which the enumeration
        ' call fails.
        For index As Integer = 0 To 10000
            Dim DevInterfaceData As SP_DEVICE_INTERFACE_DATA
            DevInterfaceData.cbSize = Marshal.SizeOf(DevInterfaceData)
            If SetupDiEnumDeviceInterfaces(DevInfoSet, Nothing, G, index, DevInterfaceData) = 0 Then Exit For
            Dim RequiredSize As Integer
            ' This first call passes no buffer and serves only to obtain RequiredSize for the
            ' detail data.
            SetupDiGetDeviceInterfaceDetail(DevInfoSet, DevInterfaceData, Nothing, 0, RequiredSize, Nothing)
            Dim DevInterfaceDetailData As New SP_DEVICE_INTERFACE_DETAIL_DATA
            DevInterfaceDetailData.cbSize = Marshal.SizeOf(DevInterfaceDetailData)
            Dim Buffer As IntPtr = Marshal.AllocHGlobal(RequiredSize)
            ' The detail header's cbSize is written as 4 plus the system character size. The
            ' device path string then begins at offset 4, which is where it is read from below.
            Marshal.WriteInt32(Buffer, (4 + Marshal.SystemDefaultCharSize))
            SetupDiGetDeviceInterfaceDetail(DevInfoSet, DevInterfaceData, Buffer, RequiredSize, RequiredSize, Nothing)
            Dim PDevicePathName As New IntPtr(Buffer.ToInt64 + 4)
            Dim pathName As String = Marshal.PtrToStringAuto(PDevicePathName)
            ' Requests read and write access (&HC0000000) with read and write sharing (3), opens
            ' the existing device (3), and sets the overlapped and normal-attribute flags
            ' (&H40000080).
            Dim Handle As SafeFileHandle = CreateFile(pathName, &HC0000000UI, 3, IntPtr.Zero, 3, &H40000080, 0)
            Dim DeviceAttributes As HIDD_ATTRIBUTES
            DeviceAttributes.Size = Marshal.SizeOf(DeviceAttributes)
            Dim Result As Boolean = HidD_GetAttributes(Handle, DeviceAttributes)
            Dim venID As Integer = CType(DeviceAttributes.VendorID, Integer)
            Dim prodID As Integer = CType(DeviceAttributes.ProductID, Integer)
            ' Only a device whose attributes were read and whose IDs both match keeps its handle.
            ' The handle then belongs to its cItemHID and is closed by the next Restart.
            If (venID = VenderID) And (prodID = ProductID) And Result Then
                Dim PreParsedData As IntPtr
                HidD_GetPreparsedData(Handle, PreParsedData)
                Dim Cap As New HIDP_CAPS
                HidP_GetCaps(PreParsedData, Cap)
                HidD_FreePreparsedData(PreParsedData)
                Items.Add(New cItemHID(Handle, Me))
                Active = True
            Else
                Handle.Close()
            End If
            ' The detail buffer is freed on every pass, whether or not the device was kept.
            Marshal.FreeHGlobal(Buffer)
        Next index
        SetupDiDestroyDeviceInfoList(DevInfoSet)
    End Sub
    ''' <summary>
    ''' Returns "0" when no device is active. Otherwise it repeats the command, re-enumerating
    ''' devices after each failed exchange, until a reply arrives or no device is found.
    ''' </summary>
    Public Overrides Function Command1(ByVal Text1 As String) As String
        If Active Then
            Debug.WriteLine(Text1)
            Do
                ' A Nothing reply means a frame exchange gave up. Devices are then re-enumerated,
                ' and the loop retries on the new first item.
                Dim Text2 As String = Items(0).Command3(Text1)
                If IsNothing(Text2) Then
                    Restart()
                    If Items.Count = 0 Then
                        Active = False
                        Throw New Exception(Resource.msg.errCommunication)
                    End If
                Else
                    ' The reply is split at "@", and only the part before the first "@" is
                    ' returned. The part after it is compared with the sent command text.
                    Dim Texts() As String = Split(Text2, "@")
                    Text2 = Texts(0)
                    If Texts(1) <> Text1 Then Dim StopHere As Integer = 0
                    If IsNothing(Text2) Then
                        Active = False
                        Throw New Exception(Resource.msg.errCommunication)
                    End If
                    Debug.WriteLine(Text2)
                    Return Text2
                End If
            Loop
        Else
            Return "0"
        End If
    End Function
#If DEBUG Then
    Public Sub DoSleep(Optional ByVal Time As Double = 1.0)
        ' Time is multiplied by 100, with a minimum of one pass of 10 ms each while messages are
        ' pumped. For example, 1.0 gives 100 passes, about one second.
        Time = Math.Max(1.0, Time * 100)
        For I As Integer = 0 To CInt(Time - 1.0)
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Next I
    End Sub
#End If
End Class
Module aa
    Public Sub Test4()
        ' Opens devices with vendor &H4D8 and product &H3F. It then sends two 66-byte output
        ' reports with command bytes 1 and 2, ignoring the results.
        Dim Port As New cPortPIC(&H4D8, &H3F)
        Dim Buffer1(65) As Byte
        Dim Buffer2(65) As Byte
        Buffer1(1) = 1
        Port.Items(0).Command2(Buffer1, Buffer2)
        Buffer1(1) = 2
        Port.Items(0).Command2(Buffer1, Buffer2)
    End Sub
End Module
