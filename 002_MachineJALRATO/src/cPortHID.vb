' Drives a USB HID device, chosen by vendor and product ID, through the SetupAPI and hid.dll calls
' declared here. Restart lists the present HID interfaces, opens every match and keeps each one as
' a cItemHID in Items. Active is set only when at least one interface matches, and the path of the
' last match goes to USBPath. Command1 sends text through Command3 on the first item, which splits
' it into small checksummed reports and rebuilds the reply up to a CR. Open2 and the outer
' Command2 are a second path, using WriteFile and ReadFile with 65-byte reports, so Restart must
' run before Open2.
Imports Microsoft.Win32.SafeHandles
Imports System.Runtime.InteropServices

''' <summary>
''' The constructor runs Restart at once. ThreadLoop and Command1 both use Items(0), which exists
''' only when Restart set Active.
''' </summary>
Public Class cPortHID : Inherits cPortZALDEFEN

  ' Port Class

  Public Class cItemHID
    ''' <summary>
    ''' Back-reference to the owning port, so that a failed exchange in Command3 can clear its
    ''' Active flag.
    ''' </summary>
    Public PortHID As cPortHID
    Public Tag As String
    ''' <summary>
    ''' Opened by Restart with read and write access; every report call in this class goes through
    ''' it.
    ''' </summary>
    Public Handle As Microsoft.Win32.SafeHandles.SafeFileHandle

    ''' <summary>
    ''' Command3 uses this as the base of the send command byte: 128 plus a sequence number from 0
    ''' to 15.
    ''' </summary>
    Public Const TextBufferSize As Integer = 128
    Public ID As Integer = -1
    Public Sub New(Handle As Microsoft.Win32.SafeHandles.SafeFileHandle, PortHID As cPortHID)
      Me.Handle = Handle
      Me.PortHID = PortHID
    End Sub

    ''' <summary>
    ''' A zero byte is put at index 0 and the data shifted up one, so 4 data bytes go out as a
    ''' 5-byte feature report.
    ''' </summary>
    Public Sub SetBuffer(Data() As Byte)
      Dim Buffer(Data.Length) As Byte

      For i As Integer = 0 To Data.Length - 1
        Buffer(i + 1) = Data(i)
      Next i
      HidD_SetFeature(Handle, Buffer, Buffer.Length)
    End Sub
    ''' <summary>
    ''' Reads a feature report of BufferSize + 1 bytes, drops byte 0 and returns the remaining
    ''' BufferSize bytes; a failed read throws the communication error.
    ''' </summary>
    Public Function GetBuffer() As Byte()
      Dim InBuffer(BufferSize) As Byte, OutBuffer() As Byte
      Dim Status As Boolean

      Status = HidD_GetFeature(Handle, InBuffer, InBuffer.Length)
      If Not Status Then Throw New Exception(msg.errCommunication)
      ReDim OutBuffer(BufferSize - 1)
      For i As Integer = 0 To OutBuffer.Length - 1
        OutBuffer(i) = InBuffer(i + 1)
      Next i
      Return OutBuffer
    End Function
    ''' <summary>
    ''' Sends Buffer1 as an output report and reads the reply into Buffer2, resending until the
    ''' reply echoes Buffer1(1) and its checksum matches. Byte 1 holds the command, byte 2 the
    ''' checksum and bytes 3 onward the payload.
    ''' </summary>
    Public Function Command2(Buffer1() As Byte, Buffer2() As Byte) As Boolean
      Dim Loop1 As Integer
      Dim Status1 As Boolean, Status2 As Boolean
      Dim Temp As Integer, Temp2 As Integer

      ' The checksum is the sum of bytes 3 to the end, modulo 256; for payload bytes 200 and 100
      ' it is 300 And &HFF = 44.
      Temp = 0
      For i As Integer = 3 To Buffer1.Count - 1
        Temp = (Temp + Buffer1(i)) And &HFF
      Next i
      Buffer1(2) = CByte(Temp)

      ' Returns False on success and True only after more than 100 failed attempts. Loop1 is
      ' never reset, so that count covers every resend in this call, replies with a wrong echo or
      ' checksum included.
      Do
        ' Cleared so that a byte left from an earlier attempt cannot pass the 255 check or the
        ' echo test.
        Buffer2(1) = 0
        Do
          ' Only a failed write repeats this inner loop; a failed read falls through to the echo
          ' test with Status2 False and counts as a resend.
          Status1 = HidD_SetOutputReport(Handle, Buffer1, Buffer1.Length)
          Status2 = HidD_GetInputReport(Handle, Buffer2, Buffer2.Length)
          If Status1 = False Then
            Loop1 += 1
            If Loop1 > 100 Then
              Return True
            End If
          Else
            Exit Do
          End If

        Loop

        ' A reply with 255 in byte 1 counts as success without the echo or checksum test; Command3
        ' opens each call by sending 255 in byte 1.
        If Buffer2(1) = 255 Then Return False
        If Status2 And Buffer1(1) = Buffer2(1) Then
          Temp2 = 0
          For i As Integer = 3 To Buffer2.Count - 1
            Temp2 = (Temp2 + Buffer2(i)) And &HFF
          Next i
          If Buffer2(2) = Temp2 Then Return False
        End If
        Loop1 += 1
        If Loop1 > 100 Then
          Return True
        End If

      Loop

    End Function
    ''' <summary>
    ''' Sends Text plus CR, encoded with code page 932, in chunks of up to 6 payload bytes. It then
    ''' asks for the reply in 6-byte chunks until a CR arrives and returns the decoded text without
    ''' that CR. Any failure in Command2 clears PortHID.Active and throws the communication error.
    ''' </summary>
    Public Function Command3(Text As String) As String
      Dim Buffer1(), Buffer2() As Byte, Status As Boolean
      Dim SourceBuffer() As Byte
      Dim BufferAddr As Integer
      Dim Temp As Integer, TempAddr As Integer
      Dim Temp1 As Integer, Temp2 As Integer
      Dim Temp3 As Integer, Temp4 As Integer
      Dim NoError As Boolean, Length As Integer
      Dim TempText As String

      SourceBuffer = System.Text.Encoding.GetEncoding(932).GetBytes(Text + vbCr)
      ' ReDim with 8 makes 9-byte reports: indices 0 to 2 hold the header and 3 to 8 hold 6
      ' payload bytes, which is why a chunk takes Length - 2 bytes.
      Length = 8
      ReDim Buffer1(Length)
      ReDim Buffer2(Length)

      Buffer1(1) = 255
      Status = Command2(Buffer1, Buffer2)
      If Status Then
Error1:
        PortHID.Active = False
        Throw New Exception(msg.errCommunication)
      End If

      Temp = 0
      ' With Step 0, the inner loop alone moves Temp1, one step per copied byte; 9 source bytes go
      ' out as a 6-byte chunk and then a 3-byte chunk.
      For Temp1 = 0 To SourceBuffer.Length - 1 Step 0
        Temp2 = 0
        Temp3 = Math.Min(Length - 2, SourceBuffer.Length - Temp1)
        For Temp4 = 0 To Temp3 - 1
          Temp2 = Temp2 + SourceBuffer(Temp1)
          Buffer1(Temp4 + 3) = SourceBuffer(Temp1)
          Temp1 += 1
        Next Temp4
        ' Temp is a sequence number that wraps from 15 back to 0, so send commands run from 128 to
        ' 143; the read phase carries on with the same count.
        Buffer1(1) = CByte(TextBufferSize + Temp)
        Temp = (Temp + 1) And &HF
        Status = Command2(Buffer1, Buffer2)
        If Status Then GoTo Error1
      Next Temp1
      Text = ""

      Do
        ' With two send chunks numbered 0 and 1, the first read request is &H90 + 2 = &H92.
        Buffer1(1) = CByte(&H90 + Temp)
        Temp = (Temp + 1) And &HF
        Status = Command2(Buffer1, Buffer2)
        If Status Then GoTo Error1

        NoError = False
        ' Looks for CR among the 6 reply payload bytes. If none is found, BufferAddr ends at 6, so
        ' all 6 bytes are appended and another read follows.
        For BufferAddr = 0 To 5
          If Buffer2(BufferAddr + 3) = 13 Then
            NoError = True
            Exit For
          End If
        Next BufferAddr

        ' BufferAddr is the count of bytes before the CR; a CR at payload position 2 keeps two
        ' bytes.
        ReDim SourceBuffer(BufferAddr - 1)
        For TempAddr = 0 To BufferAddr - 1
          SourceBuffer(TempAddr) = Buffer2(TempAddr + 3)
        Next TempAddr
        TempText = System.Text.Encoding.GetEncoding(932).GetString(SourceBuffer)

        Text += TempText

        If NoError Then Return Text
      Loop

    End Function

  End Class

  ''' <summary>
  ''' Size must be set to the structure size before HidD_GetAttributes is called, as OpenHID and
  ''' Restart do.
  ''' </summary>
  Public Structure HIDD_ATTRIBUTES
    Dim Size As Integer
    Public VendorID As UInt16
    Public ProductID As UInt16
    Public VersionNumber As UInt16
  End Structure

  Public Structure HIDP_CAPS
    Dim Usage As Short
    Dim UsagePage As Short
    Dim InLength As Short
    Dim OutLength As Short
    Dim FeatureLength As Short
    ''' <summary>
    ''' Marshalled as 17 inline shorts so the fields after it keep the native layout that
    ''' HidP_GetCaps fills.
    ''' </summary>
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=17)> Dim Reserved() As Short
    Dim Nodes As Short
    Dim InButton As Short
    Dim InValue As Short
    Dim InData As Short
    Dim OutButton As Short
    Dim OutValue As Short
    Dim OutData As Short
    Dim FeButton As Short
    Dim FeValue As Short
    Dim FeData As Short
  End Structure

  Public Structure SP_DEVICE_INTERFACE_DATA
    Dim cbSize As Integer
    Dim InterfaceClassGuid As System.Guid
    Dim Flags As Integer
    Dim Reserved As Integer
  End Structure

  ''' <summary>
  ''' OpenHID and Restart do not marshal this structure; they write cbSize into raw memory and read
  ''' the path at offset 4.
  ''' </summary>
  Public Structure SP_DEVICE_INTERFACE_DETAIL_DATA
    Dim cbSize As Integer
    Dim DevicePath As String
  End Structure

  ''' <summary>
  ''' Returns an open handle to the first present HID interface whose vendor and product IDs match,
  ''' or Nothing if none matches. The caller owns the handle, as CheckHID shows by closing it.
  ''' </summary>
  Public Shared Function OpenHID(ByVal VenderID As Integer, ByVal ProductID As Integer) As SafeFileHandle
    Dim StatusB As Boolean
    Dim MemberIndex As Integer = 0
    Dim ClassGuid As System.Guid
    Dim DeviceDataH As IntPtr
    Dim SPdidd As SP_DEVICE_INTERFACE_DATA, DevicePath As String
    Dim DeviceDetailDataBuffer As IntPtr
    Dim DeviceDetailData As SP_DEVICE_INTERFACE_DETAIL_DATA
    Dim PVDevicePath As IntPtr
    Dim HidAttributes As HIDD_ATTRIBUTES
    Dim PAttributes As Boolean, HidHandle As SafeFileHandle
    Dim V As Integer, P As Integer
    Dim Length As Integer
    Dim Handle As SafeFileHandle = Nothing

    ClassGuid = New Guid()
    HidD_GetHidGuid(ClassGuid)

    DeviceDataH = SetupDiGetClassDevs(ClassGuid, Nothing, Nothing, DIGCF_PRESENT Or DIGCF_DEVICEINTERFACE)
    Do
      SPdidd.cbSize = Marshal.SizeOf(SPdidd)

      StatusB = SetupDiEnumDeviceInterfaces(DeviceDataH, 0, ClassGuid, MemberIndex, SPdidd)
      If StatusB = False Then Exit Do

      ' This first call passes no buffer; it only obtains the required size in Length.
      SetupDiGetDeviceInterfaceDetail(DeviceDataH, SPdidd, Nothing, 0, Length, Nothing)

      DeviceDetailData = New SP_DEVICE_INTERFACE_DETAIL_DATA()
      DeviceDetailData.cbSize = Marshal.SizeOf(DeviceDetailData)
      DeviceDetailDataBuffer = Marshal.AllocHGlobal(Length)
      ' cbSize takes the fixed header size, 4 bytes plus one character, not the buffer length; the
      ' path text begins right after the 4-byte field.
      Marshal.WriteInt32(DeviceDetailDataBuffer, 4 + Marshal.SystemDefaultCharSize)
      SetupDiGetDeviceInterfaceDetail(DeviceDataH, SPdidd, DeviceDetailDataBuffer, Length, Length, Nothing)

      PVDevicePath = New IntPtr(DeviceDetailDataBuffer.ToInt64() + 4)
      DevicePath = Marshal.PtrToStringAuto(PVDevicePath)

      ' Every interface is opened so that its attributes can be read; handles that are not kept
      ' are closed below.
      HidHandle = CreateFile(DevicePath, GENERIC_READ Or GENERIC_WRITE, FILE_SHARE_READ Or FILE_SHARE_WRITE, Nothing, OPEN_EXISTING, &H40000080, 0)
      HidAttributes.Size = Marshal.SizeOf(HidAttributes)
      PAttributes = HidD_GetAttributes(HidHandle, HidAttributes)

      V = HidAttributes.VendorID
      P = HidAttributes.ProductID

      ' The isNothing(Handle) test keeps only the first match; later matches are closed like
      ' non-matches.
      StatusB = ((V = VenderID) And (P = ProductID) And PAttributes And (isNothing(Handle)))

      If StatusB Then
        Handle = HidHandle
      Else
        HidHandle.Close()
      End If

      Marshal.FreeHGlobal(DeviceDetailDataBuffer)
      ' The loop ends when enumeration fails or after index &H2710, which is 10000.
      MemberIndex += 1
    Loop While (MemberIndex <= &H2710)

    SetupDiDestroyDeviceInfoList(DeviceDataH)

    Return Handle

  End Function
  ''' <summary>
  ''' Tests whether the device is present by opening the first match and closing it at once.
  ''' </summary>
  Public Shared Function CheckHID(ByVal VenderID As Integer, ByVal ProductID As Integer) As Boolean
    Dim Handle As SafeFileHandle = OpenHID(VenderID, ProductID)

    If isObject(Handle) Then
      Handle.Close()
      Return True
    Else
      Return False
    End If
  End Function

  ' Shared Variable

  Public Shared BufferSize As Integer = 4096

  ' Shared Functions
  <DllImport("hid.dll")> _
  Public Shared Sub HidD_GetHidGuid(ByRef HidGuid As Guid)
  End Sub
  <DllImport("setupapi.dll", CharSet:=CharSet.Auto)> _
  Public Shared Function SetupDiGetClassDevs(ByRef ClassGuid As Guid, ByVal Enumerator As String, ByVal hwndParent As Integer, ByVal Flags As Integer) As IntPtr
  End Function
  <DllImport("setupapi.dll")> _
  Public Shared Function SetupDiEnumDeviceInterfaces(ByVal DeviceInfoSet As IntPtr, ByVal DeviceInfoData As Integer, ByRef InterfaceClassGuid As Guid, ByVal MemberIndex As Integer, ByRef DeviceInterfaceData As SP_DEVICE_INTERFACE_DATA) As Boolean
  End Function
  <DllImport("setupapi.dll", CharSet:=CharSet.Auto)> _
  Public Shared Function SetupDiGetDeviceInterfaceDetail(ByVal DeviceInfoSet As IntPtr, ByRef DeviceInterfaceData As SP_DEVICE_INTERFACE_DATA, ByVal DeviceInterfaceDetailData As IntPtr, ByVal DeviceInterfaceDetailDataSize As Integer, ByRef RequiredSize As Integer, ByVal DeviceInfoData As IntPtr) As Boolean
  End Function
  <DllImport("setupapi.dll")> _
  Public Shared Function SetupDiDestroyDeviceInfoList(ByVal DeviceInfoSet As IntPtr) As Integer
  End Function

  <DllImport("Kernel32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
  Public Shared Function CreateFile(ByVal Path As String, ByVal Access As UInt32, ByVal Mode As Integer, ByVal Security As IntPtr, ByVal Create As Integer, ByVal Flag As Integer, ByVal Temp As Integer) As SafeFileHandle
  End Function
  <DllImport("Kernel32.dll", SetLastError:=True)> _
  Public Shared Function WriteFile(ByVal Handle As SafeFileHandle, ByVal Buffer As Byte(), ByVal Number As Integer, ByRef Count As Integer, ByVal Over As IntPtr) As Boolean
  End Function
  <DllImport("Kernel32.dll", SetLastError:=True)> _
  Public Shared Function ReadFile(ByVal Handle As SafeFileHandle, ByVal Buffer As IntPtr, ByVal Number As Integer, ByRef Count As Integer, ByVal Over As IntPtr) As Boolean
  End Function
  <DllImport("hid.dll", SetLastError:=True)> _
  Public Shared Function HidD_SetFeature(ByVal Handle As SafeFileHandle, ByVal Buffer() As Byte, ByVal Number As Integer) As Boolean
  End Function
  <DllImport("hid.dll", SetLastError:=True)> _
  Public Shared Function HidD_GetFeature(ByVal Handle As SafeFileHandle, ByVal Buffer() As Byte, ByVal Number As Integer) As Boolean
  End Function
  <DllImport("hid.dll", SetLastError:=True)> _
  Public Shared Function HidD_SetOutputReport(ByVal Handle As SafeFileHandle, ByVal Buffer() As Byte, ByVal Number As Integer) As Boolean
  End Function
  <DllImport("hid.dll", SetLastError:=True)> _
  Public Shared Function HidD_GetInputReport(ByVal Handle As SafeFileHandle, ByVal Buffer() As Byte, ByVal Number As Integer) As Boolean
  End Function
  <DllImport("hid.dll", SetLastError:=True)> _
  Public Shared Function HidD_GetAttributes(ByVal Handle As SafeFileHandle, ByRef Attributes As HIDD_ATTRIBUTES) As Boolean
  End Function
  <DllImport("hid.dll", SetLastError:=True)> _
  Public Shared Function HidP_GetCaps(ByVal Data As IntPtr, ByRef Cap As HIDP_CAPS) As Short
  End Function
  <DllImport("hid.dll", SetLastError:=True)> _
  Public Shared Function HidD_GetPreparsedData(ByVal Handle As SafeFileHandle, ByRef Data As IntPtr) As Boolean
  End Function
  <DllImport("hid.dll", SetLastError:=True)> _
  Private Shared Function HidD_FreePreparsedData(ByVal Data As IntPtr) As Boolean
  End Function

  ' Constant

  Public Const DIGCF_PRESENT As Short = 2
  Public Const DIGCF_DEVICEINTERFACE As Short = &H10

  Private Const FILE_ATTRIBUTE_NORMAL As Short = &H80
  Private Const INVALID_HANDLE_VALUE As Short = -1
  Private Const GENERIC_READ As UInt32 = &H80000000UI
  Private Const GENERIC_WRITE As UInt32 = &H40000000
  Private Const CREATE_NEW As UInt32 = 1
  Private Const CREATE_ALWAYS As UInt32 = 2
  Private Const OPEN_EXISTING As UInt32 = 3
  Private Const FILE_SHARE_READ As UInt32 = 1
  Private Const FILE_SHARE_WRITE As UInt32 = 2
  ' WM_DEVICECHANGE message parameters
  Private Const WM_DEVICECHANGE As UInt32 = &H219
  Private Const DBT_DEVICEARRIVAL As UInt32 = &H8000
  Private Const DBT_DEVICEREMOVEPENDING As UInt32 = &H8003
  Private Const DBT_DEVICEREMOVECOMPLETE As UInt32 = &H8004
  Private Const DBT_CONFIGCHANGED As UInt32 = &H18

  ' Variable

  Public VenderID As Integer, ProductID As Integer
  ''' <summary>
  ''' One entry per matching interface found by the last Restart.
  ''' </summary>
  Public Items As New List(Of cItemHID)
  Public Sync As New Object
  ''' <summary>
  ''' Request and reply slots for ThreadLoop: a caller sets Text1, waits for ThreadLoop to reset it
  ''' to Nothing, then reads Text2.
  ''' </summary>
  Public Text1, Text2 As String
  ''' <summary>
  ''' Holds the last match found by Restart; Open2 opens both of its handles on this path.
  ''' </summary>
  Public USBPath As String

  ''' <summary>
  ''' Set only by Open2; the outer Command2 reads and writes through these two handles.
  ''' </summary>
  Private ReadHandleToUSBDevice As SafeFileHandle
  Private WriteHandleToUSBDevice As SafeFileHandle

  ' Function

  Public Sub New(ByVal VenderID As Integer, ByVal ProductID As Integer)
    Me.VenderID = VenderID : Me.ProductID = ProductID
    Restart()
  End Sub
  ''' <summary>
  ''' Clears Active and Items first, so a device that is gone leaves Active False and ends the retry
  ''' loop in Command1.
  ''' </summary>
  Public Sub Restart()
    Dim StatusB As Boolean
    Dim ClassGuid As System.Guid
    Dim DeviceDataH As IntPtr, MemberIndex As Integer
    Dim SPdidd As SP_DEVICE_INTERFACE_DATA, DevicePath As String
    Dim DeviceDetailDataBuffer As IntPtr
    Dim DeviceDetailData As SP_DEVICE_INTERFACE_DETAIL_DATA
    Dim PVDevicePath As IntPtr
    Dim HidAttributes As HIDD_ATTRIBUTES
    Dim Preparsed As IntPtr
    Dim PAttributes As Boolean, HidHandle As SafeFileHandle
    Dim Caps As HIDP_CAPS
    Dim V As Integer, P As Integer
    Dim Length As Integer

    Active = False

    Items.Clear()

    ClassGuid = New Guid()
    HidD_GetHidGuid(ClassGuid)

    MemberIndex = 0
    DeviceDataH = SetupDiGetClassDevs(ClassGuid, Nothing, Nothing, DIGCF_PRESENT Or DIGCF_DEVICEINTERFACE)
    Do
      SPdidd.cbSize = Marshal.SizeOf(SPdidd)

      StatusB = SetupDiEnumDeviceInterfaces(DeviceDataH, 0, ClassGuid, MemberIndex, SPdidd)
      If StatusB = False Then Exit Do

      SetupDiGetDeviceInterfaceDetail(DeviceDataH, SPdidd, Nothing, 0, Length, Nothing)

      DeviceDetailData = New SP_DEVICE_INTERFACE_DETAIL_DATA()
      DeviceDetailData.cbSize = Marshal.SizeOf(DeviceDetailData)
      DeviceDetailDataBuffer = Marshal.AllocHGlobal(Length)
      Marshal.WriteInt32(DeviceDetailDataBuffer, 4 + Marshal.SystemDefaultCharSize)
      SetupDiGetDeviceInterfaceDetail(DeviceDataH, SPdidd, DeviceDetailDataBuffer, Length, Length, Nothing)

      PVDevicePath = New IntPtr(DeviceDetailDataBuffer.ToInt64() + 4)
      DevicePath = Marshal.PtrToStringAuto(PVDevicePath)

      HidHandle = CreateFile(DevicePath, GENERIC_READ Or GENERIC_WRITE, FILE_SHARE_READ Or FILE_SHARE_WRITE, Nothing, OPEN_EXISTING, &H40000080, 0)
      HidAttributes.Size = Marshal.SizeOf(HidAttributes)
      PAttributes = HidD_GetAttributes(HidHandle, HidAttributes)

      V = HidAttributes.VendorID
      P = HidAttributes.ProductID

      ' Unlike OpenHID, Restart keeps every match, so two identical devices give two items.
      StatusB = ((V = VenderID) And (P = ProductID) And PAttributes)

      If StatusB Then
        USBPath = DevicePath
        ' The preparsed data is freed right after HidP_GetCaps has filled Caps.
        If HidD_GetPreparsedData(HidHandle, Preparsed) Then
          Caps = New HIDP_CAPS() : HidP_GetCaps(Preparsed, Caps)
          HidD_FreePreparsedData(Preparsed)
        End If
        Items.Add(New cItemHID(HidHandle, Me))
        Active = True
      Else
        HidHandle.Close()
      End If

      Marshal.FreeHGlobal(DeviceDetailDataBuffer)
      MemberIndex += 1
    Loop While (MemberIndex <= &H2710)

    SetupDiDestroyDeviceInfoList(DeviceDataH)
  End Sub
  ''' <summary>
  ''' Never returns, so it needs a thread of its own; it polls Text1 without pausing and sends each
  ''' request through Items(0).
  ''' </summary>
  Public Sub ThreadLoop()
    Do
      If isObject(Text1) Then
        Text2 = Items(0).Command3(Text1)
        Text1 = Nothing
      End If
    Loop
  End Sub
  ''' <summary>
  ''' Loops only while Active. A Nothing reply leads to Restart and another try; if Restart finds no
  ''' device, Active becomes False and "0" is returned.
  ''' </summary>
  Public Overrides Function Command1(ByVal Text1 As String) As String
    Dim c() As String, Text As String

    Do While Active
      Text = Items(0).Command3(Text1)

      If isNothing(Text) Then
        Restart()
      Else
        ' Only the part before the first @ is returned; a reply of 12@34 gives 12.
        c = Split(Text, "@")
        Text = c(0)
        If isNothing(Text) Then
          Active = False
          Throw New Exception(msg.errCommunication)
        End If
        Return Text

      End If
    Loop

    Return "0"

  End Function
  ''' <summary>
  ''' Waits about Time seconds in 10 ms sleeps while pumping window messages; Time = 1 gives 100
  ''' sleeps, and any Time up to 0.01 still gives one.
  ''' </summary>
  Public Sub DoSleep(Optional ByVal Time As Double = 1)
    Time = Math.Max(1, Time * 100)
    For i As Integer = 0 To CInt(Time - 1)
      Application.DoEvents()
      System.Threading.Thread.Sleep(10)
    Next i
  End Sub

  ' *** 2nd Port ***

  Public Sub Open2()
    ' Opens two separate synchronous handles on the stored path, one write-only and one read-only.
    WriteHandleToUSBDevice = CreateFile(USBPath, GENERIC_WRITE, FILE_SHARE_READ Or FILE_SHARE_WRITE, IntPtr.Zero, OPEN_EXISTING, 0, IntPtr.Zero)
    ReadHandleToUSBDevice = CreateFile(USBPath, GENERIC_READ, FILE_SHARE_READ Or FILE_SHARE_WRITE, IntPtr.Zero, OPEN_EXISTING, 0, IntPtr.Zero)
  End Sub
  ''' <summary>
  ''' Sends Text1 as one 65-byte report, with byte 0 left at 0 and the bytes from index 1, then
  ''' reads one 65-byte reply. Returns the decoded text up to the first zero byte, or Nothing when
  ''' the write or the read fails.
  ''' </summary>
  Public Function Command2(Text1 As String) As String
    Dim lpNumberOfBytesWritten As UInt32
    Dim lpNumberOfBytesRead As UInt32
    Dim usb_out_buffer2(65) As Byte
    Dim InBuffer(65) As Byte
    Dim b() As Byte, Result As Boolean
    Dim i1, i2 As Integer
    Dim b2() As Byte
    Dim Text2 As String

    lpNumberOfBytesWritten = 0
    lpNumberOfBytesRead = 0

    b = System.Text.Encoding.GetEncoding(932).GetBytes(Text1)
    For i As Integer = 0 To b.Length - 1
      usb_out_buffer2(i + 1) = b(i)
    Next i
    Result = WriteFile(WriteHandleToUSBDevice, usb_out_buffer2, 65, lpNumberOfBytesWritten, IntPtr.Zero)
    If Result Then
      If ReadFileManagedBuffer(ReadHandleToUSBDevice, InBuffer, 65, lpNumberOfBytesRead, IntPtr.Zero) Then
        ' Finds the first zero among reply bytes 1 to 64. A zero at index 3 gives i1 = 2 and two
        ' text bytes; with no zero, i1 ends at 64 and all 64 bytes are used.
        For i1 = 0 To 63
          If InBuffer(i1 + 1) = 0 Then Exit For
        Next i1
        ReDim b2(i1 - 1)
        For i2 = 0 To i1 - 1
          b2(i2) = InBuffer(i2 + 1)
        Next i2
        Text2 = System.Text.Encoding.GetEncoding(932).GetString(b2)

        Return Text2
      End If
    End If
    Return Nothing
  End Function
  ''' <summary>
  ''' Reads into an unmanaged buffer, copies only the bytes actually read into INBuffer and frees
  ''' the buffer; returns False when the read fails or throws.
  ''' </summary>
  Private Function ReadFileManagedBuffer(ByVal hFile As SafeFileHandle, ByRef INBuffer() As Byte, ByVal nNumberOfBytesToRead As UInteger, ByRef lpNumberOfBytesRead As UInteger, ByVal lpOverlapped As IntPtr) As Boolean
    Dim LPINBuffer As IntPtr = IntPtr.Zero

    Try
      LPINBuffer = Marshal.AllocHGlobal(CInt(nNumberOfBytesToRead))
      If ReadFile(hFile, LPINBuffer, CInt(nNumberOfBytesToRead), lpNumberOfBytesRead, lpOverlapped) Then
        Marshal.Copy(LPINBuffer, INBuffer, 0, CInt(lpNumberOfBytesRead))
        Marshal.FreeHGlobal(LPINBuffer)
        Return True
      Else
        Marshal.FreeHGlobal(LPINBuffer)
        Return False
      End If
    Catch ex As Exception
      If LPINBuffer <> System.IntPtr.Zero Then
        Marshal.FreeHGlobal(LPINBuffer)
        Return False
      End If
    End Try

  End Function

End Class
