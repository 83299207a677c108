' Collects a snapshot of processor, operating system, disk and video controller details by running
' WMI queries, and copies selected fields into serializable data objects. GetSystemInfo builds an
' instance and then runs one "Select * from" query per WMI class in a fixed sequence. Each
' returned row is routed by class name to fill the matching part of the snapshot. Failures are
' passed to ReportException instead of being thrown, so a failed query or property leaves that
' part at its default value. Memory and size figures are stored as text produced by ToByteString,
' not as numbers.
Imports System.ComponentModel
Imports System.Management
Imports System.Runtime.Serialization

''' <summary>
''' Provides various system identifying attributes 
''' </summary>
<DataContract(Namespace:="")> <TypeConverter(GetType(ExpandableObjectConverter))> _
Public Class ValrefenSystemInfo

#Region "  Properties  "

    <DataMember()> _
    Public Property OperatingSystem As OperatingSystemInfo

    <DataMember()> _
    Public Property Processor As ProcessorInfo

    ''' <summary>
    ''' Holds one entry per Win32_LogicalDisk row that passes the DriveType filter in
    ''' GetSystemInformation, so it can be empty even when the query succeeds.
    ''' </summary>
    <DataMember()> _
    Public Property LogicalDisks As List(Of LogicalDiskInfo)

    <DataMember()> _
    Public Property VideoControllers As List(Of VideoControllerInfo)

#End Region

#Region "  Constructors  "

    ''' <summary>
    ''' The constructor is private, so instances come only from GetSystemInfo. The child objects and
    ''' lists are created here so the query step can assign into them and add to them without null
    ''' checks.
    ''' </summary>
    Private Sub New()
        Me.OperatingSystem = New OperatingSystemInfo
        Me.Processor = New ProcessorInfo
        Me.LogicalDisks = New List(Of LogicalDiskInfo)
        Me.VideoControllers = New List(Of VideoControllerInfo)

    End Sub

#End Region

#Region "  Methods  "

    ''' <summary>
    ''' Creates a new instance and sets its properties based on the current system
    ''' </summary>
    Public Shared Function GetSystemInfo() As ValrefenSystemInfo
        Dim t As New ValrefenSystemInfo
        t.GetSystemInformation()

        Return t

    End Function

    ''' <summary>
    ''' Executes the logic to get the system information 
    ''' </summary>
    Private Sub GetSystemInformation()
        ' Each WMI class writes a different set of properties, so the order of these calls does
        ' not change the result. Win32_ComputerSystem supplies only ProcessorCount, while
        ' Win32_Processor fills the rest of Processor.
        GetSystemInformation("Win32_ComputerSystem")
        GetSystemInformation("Win32_Processor")
        GetSystemInformation("Win32_OperatingSystem")
        GetSystemInformation("Win32_LogicalDisk")
        GetSystemInformation("Win32_VideoController")

    End Sub

    ''' <summary>
    ''' Get some system information and use ManagementObjectSearcher to retrieve the information
    ''' </summary>
    Private Sub GetSystemInformation(ByVal groupName As String)
        ' The outer Try handles failures of the query itself, which leaves the whole group
        ' unfilled. The inner Try runs once per row, so one bad row is reported and the loop moves
        ' on to the next row.
        Try
            Using query As System.Management.ManagementObjectSearcher = New System.Management.ManagementObjectSearcher("Select * from " & groupName)
                Using queryCollection As ManagementObjectCollection = query.Get()

                    For Each mo As ManagementObject In queryCollection
                        Try
                            Select Case groupName
                                Case "Win32_ComputerSystem"
                                    ' GetItemObject returns Nothing after reporting a missing
                                    ' value, and CInt turns Nothing into 0.
                                    Me.Processor.ProcessorCount = CInt(GetItemObject(mo, groupName, "NumberOfProcessors"))
                                Case "Win32_Processor"
                                    ' If GetItemObject returns Nothing, calling ToString throws.
                                    ' The inner Catch reports that, and the remaining assignments
                                    ' for this row are skipped. When several processor rows are
                                    ' returned, each one overwrites these properties, so the last
                                    ' row wins.
                                    Me.Processor.Name = GetItemObject(mo, groupName, "Name").ToString
                                    Me.Processor.Version = GetItemObject(mo, groupName, "Version").ToString
                                    ' For example, an AddressWidth of 64 becomes "64 bit".
                                    Me.Processor.AddressWidth = GetItemObject(mo, groupName, "AddressWidth").ToString & " bit"
                                    Me.Processor.CoreCount = CInt(GetItemObject(mo, groupName, "NumberOfCores"))
                                    Me.Processor.LogicalProcessorCount = CInt(GetItemObject(mo, groupName, "NumberOfLogicalProcessors"))
                                    ' Codes not listed below leave Architecture at its previous
                                    ' value, which is Nothing on a fresh instance.
                                    Select Case GetItemObject(mo, groupName, "Architecture").ToString
                                        Case "0" : Me.Processor.Architecture = "x86"
                                        Case "1" : Me.Processor.Architecture = "MIPS"
                                        Case "2" : Me.Processor.Architecture = "Alpha"
                                        Case "3" : Me.Processor.Architecture = "PowerPC"
                                        Case "6" : Me.Processor.Architecture = "Itanium-based systems"
                                        Case "9" : Me.Processor.Architecture = "x64"
                                    End Select
                                Case "Win32_OperatingSystem"
                                    Me.OperatingSystem.OSName = GetItemObject(mo, groupName, "Name").ToString
                                    Me.OperatingSystem.OSVersion = GetItemObject(mo, groupName, "Version").ToString
                                    ' Convert.ToString turns Nothing into an empty string, so a
                                    ' missing CSDVersion still lets the rest of this row be read.
                                    ' The gap is still reported by GetItemObject.
                                    Me.OperatingSystem.CSDVersion = Convert.ToString(GetItemObject(mo, groupName, "CSDVersion"))
                                    Me.OperatingSystem.BuildNumber = GetItemObject(mo, groupName, "BuildNumber").ToString
                                    ' WMI reports these four memory counters in kilobytes, which
                                    ' is why the Kilobytes unit is passed to ToByteString.
                                    Me.OperatingSystem.TotalVisibleMemorySize = CDbl(GetItemObject(mo, groupName, "TotalVisibleMemorySize")).ToByteString(ValrefenUnitType.Kilobytes)
                                    Me.OperatingSystem.FreePhysicalMemory = CDbl(GetItemObject(mo, groupName, "FreePhysicalMemory")).ToByteString(ValrefenUnitType.Kilobytes)
                                    Me.OperatingSystem.TotalVirtualMemorySize = CDbl(GetItemObject(mo, groupName, "TotalVirtualMemorySize")).ToByteString(ValrefenUnitType.Kilobytes)
                                    Me.OperatingSystem.FreeVirtualMemory = CDbl(GetItemObject(mo, groupName, "FreeVirtualMemory")).ToByteString(ValrefenUnitType.Kilobytes)
                                Case "Win32_LogicalDisk"
                                    'Obtain in this part drives information.
                                    If GetItemObject(mo, groupName, "DriveType").ToString = "3" Then

                                        Dim disk As New LogicalDiskInfo
                                        disk.Name = GetItemObject(mo, groupName, "Name").ToString
                                        ' FreeSpace calls ToByteString without a unit argument,
                                        ' unlike the kilobyte memory values above, so the method's
                                        ' default unit applies.
                                        disk.FreeSpace = CDbl(GetItemObject(mo, groupName, "FreeSpace")).ToByteString
                                        Me.LogicalDisks.Add(disk)
                                    End If
                                Case "Win32_VideoController"
                                    ' A new object is created per row and added only after every
                                    ' property has been read. If any read throws, this controller
                                    ' is left out of the list.
                                    Dim vc As New VideoControllerInfo
                                    vc.DeviceId = GetItemObject(mo, groupName, "DeviceID").ToString
                                    vc.Name = GetItemObject(mo, groupName, "Name").ToString
                                    vc.VideoModeDescription = GetItemObject(mo, groupName, "VideoModeDescription").ToString
                                    vc.AdapterRam = CDbl(GetItemObject(mo, groupName, "AdapterRAM")).ToByteString
                                    vc.DriverDate = GetItemObject(mo, groupName, "DriverDate").ToString
                                    vc.DriverVersion = GetItemObject(mo, groupName, "DriverVersion").ToString
                                    Me.VideoControllers.Add(vc)
                            End Select
                        Catch ex As Exception
                            ex.ReportException("Error getting system information:  {0}", groupName)
                        End Try
                    Next
                End Using
            End Using

        Catch ex As Exception
            ex.ReportException("Could not get system information:  {0}", groupName)
        End Try
    End Sub

    ''' <summary>
    ''' Retrieve an item object from the ManagementObject
    ''' </summary>
    Private Function GetItemObject(ByVal mo As ManagementObject, ByVal groupName As String, ByVal itemName As String) As Object
        Try
            ' The indexer looks up a WMI property by name. An unknown name throws, and that
            ' exception is reported by the Catch below.
            Dim t As Object = mo(itemName)
            ' A null value is turned into an exception so it goes through the same report path as
            ' a lookup failure. In both cases the caller receives Nothing.
            If t Is Nothing Then
                Throw New NullReferenceException
            End If
            Return t

        Catch ex As Exception
            ex.ReportException("Could not get system information object:  {0} -- {1}", groupName, itemName)
            Return Nothing

        End Try
    End Function

#End Region

End Class

''' <summary>
''' Serves as a data object for the logical disk properties
''' </summary>
<TypeConverter(GetType(ExpandableObjectConverter))> _
<DataContract(Namespace:="")> _
Public Class LogicalDiskInfo
    Public Sub New()

    End Sub

    <DataMember()> _
    Public Property Name As String

    <DataMember()> _
    Public Property FreeSpace As String

    ''' <summary>
    ''' ExpandableObjectConverter shows the ToString text on the collapsed row, so returning an
    ''' empty string leaves that row blank while the child properties stay expandable. The other
    ''' info classes below use the same override.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return ""
    End Function

End Class

''' <summary>
''' Provides various operatingsystem oriented attributes 
''' </summary>
<DataContract(Namespace:="")> <TypeConverter(GetType(ExpandableObjectConverter))> _
Public Class OperatingSystemInfo
    Public Sub New()

    End Sub

    <DataMember()> _
    Public Property OSName As String

    <DataMember()> _
    Public Property OSVersion As String

    <DataMember()> _
    Public Property CSDVersion As String

    <DataMember()> _
    Public Property BuildNumber As String

    <DataMember()> _
    Public Property TotalVisibleMemorySize As String

    <DataMember()> _
    Public Property FreePhysicalMemory As String

    <DataMember()> _
    Public Property TotalVirtualMemorySize As String

    <DataMember()> _
    Public Property FreeVirtualMemory As String

    Public Overrides Function ToString() As String
        Return ""
    End Function
End Class

''' <summary>
''' Provides processor information 
''' </summary>
<DataContract(Namespace:="")> <TypeConverter(GetType(ExpandableObjectConverter))> _
Public Class ProcessorInfo
    Public Sub New()

    End Sub

    <DataMember()> _
    Public Property Name As String

    <DataMember()> _
    Public Property Version As String

    <DataMember()> _
    Public Property AddressWidth As String

    <DataMember()> _
    Public Property Architecture As String

    <DataMember()> _
    Public Property ProcessorCount As Integer

    <DataMember()> _
    Public Property CoreCount As Integer

    <DataMember()> _
    Public Property LogicalProcessorCount As Integer

    Public Overrides Function ToString() As String
        Return ""
    End Function

End Class

''' <summary>
''' Provides information about video controller(s) in this computer.
''' </summary>
<DataContract(Namespace:="")> <TypeConverter(GetType(ExpandableObjectConverter))> _
Public Class VideoControllerInfo

    Public Sub New()

    End Sub

    <DataMember()> _
    Public Property DeviceId As String

    <DataMember()> _
    Public Property Name As String

    <DataMember()> _
    Public Property VideoModeDescription As String

    <DataMember()> _
    Public Property AdapterRam As String

    <DataMember()> _
    Public Property DriverDate As String

    <DataMember()> _
    Public Property DriverVersion As String

    Public Overrides Function ToString() As String
        Return ""
    End Function

End Class
