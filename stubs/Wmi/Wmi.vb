' Stand-in for WMI (there is no COM here): CreateObject("WbemScripting.SWbemLocator") makes
' SWbemLocator, whose ConnectServer().ExecQuery("Select * From Win32_...") answers the Win32_*
' classes DataCheckClass queries, with the properties it reads, from this machine (/proc, /sys,
' /etc/os-release, the drives, fonts, printers and processes). A value this machine does not have
' is DBNull, as WMI gives it; a class with nothing behind it gives no instance.
' "winmgmts:...:StdRegProv" (GetObject) reads Mono's registry store.
Imports System.IO
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Namespace WbemScripting

<ProgId("WbemScripting.SWbemLocator")> _
Public Class SWbemLocator

    ''' <summary>
    ''' strServer is ignored, so this always answers for the local machine, where WMI would connect
    ''' to the named server.
    ''' </summary>
    Public Function ConnectServer(Optional ByVal strServer As String = ".", Optional ByVal strNamespace As String = "root\cimv2") As SWbemServices
        Return New SWbemServices(strNamespace)
    End Function

End Class

Public Class SWbemServices

    Private _ns As String

    Public Sub New(ByVal ns As String)
        _ns = ns
    End Sub

    Public Function [Get](ByVal path As String) As Object
        If path = "StdRegProv" Then Return New StdRegProv()
        Throw New COMException("Not found: " & path)
    End Function

    ' Only "Select * From <class>" is asked for.
    Public Function ExecQuery(ByVal wql As String) As List(Of Object)
        Dim words() As String = wql.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        Dim items As New List(Of Object)
        ' Only the last word of the query is read as the class, so WHERE clauses and property
        ' lists are ignored, unlike WMI, which applies them.
        Select Case words(words.Length - 1).ToLowerInvariant()
            Case "win32_videocontroller"
                Dim s As Screen = Screen.PrimaryScreen
                items.Add(New Win32_VideoController With {
                    .Name = Field("/sys/class/drm/card0/device/uevent", "DRIVER="),
                    .VideoModeDescription = s.Bounds.Width & " x " & s.Bounds.Height & " x " & CDec(2 ^ s.BitsPerPixel) & " colors"})
            Case "win32_processor"
                For Each line As String In Lines("/proc/cpuinfo")
                    If line.StartsWith("model name") Then items.Add(New Win32_Processor With {.Name = line.Split(":"c)(1).Trim()})
                Next
            Case "win32_baseboard"
                If Directory.Exists("/sys/class/dmi/id") Then items.Add(New Win32_BaseBoard With {
                    .Manufacturer = SysText("/sys/class/dmi/id/board_vendor"), .Product = SysText("/sys/class/dmi/id/board_name")})
            Case "win32_bios"
                If Directory.Exists("/sys/class/dmi/id") Then items.Add(New Win32_BIOS With {
                    .Description = SysText("/sys/class/dmi/id/bios_vendor") & " " & SysText("/sys/class/dmi/id/bios_version")})
            Case "win32_computersystem"
                For Each line As String In Lines("/proc/meminfo")
                    If line.StartsWith("MemTotal:") Then
                        ' MemTotal is in kB, so 8000000 gives 8192000000 bytes. The value is a
                        ' ULong here, where WMI scripting hands uint64 properties back as strings.
                        items.Add(New Win32_ComputerSystem With {.TotalPhysicalMemory = CULng(line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)(1)) * 1024UL})
                    End If
                Next
            Case "win32_logicaldisk"
                For Each d As DriveInfo In DriveInfo.GetDrives()
                    If d.DriveType = DriveType.Fixed AndAlso d.IsReady AndAlso d.TotalSize > 0 Then
                        items.Add(New Win32_LogicalDisk With {.Name = d.Name, .Size = CULng(d.TotalSize)})
                    End If
                Next
            Case "win32_operatingsystem"
                Dim caption As Object = Field("/etc/os-release", "PRETTY_NAME=")
                ' OSType 36 is LINUX in the CIM list (18 would be WINNT).
                items.Add(New Win32_OperatingSystem With {.Caption = caption, .ServicePackMajorVersion = 0, .OSType = 36,
                    .OSArchitecture = If(Environment.Is64BitOperatingSystem, "64 ビット", "32 ビット")})
            Case "win32_sounddevice"
                For Each line As String In Lines("/proc/asound/cards")
                    If line.Contains("]: ") Then items.Add(New Win32_SoundDevice With {.Name = line.Substring(line.IndexOf("]: ") + 3).Trim()})
                Next
            Case "win32_desktopmonitor"
                For Each s As Screen In Screen.AllScreens
                    items.Add(New Win32_DesktopMonitor With {.Name = s.DeviceName, .ScreenWidth = s.Bounds.Width, .ScreenHeight = s.Bounds.Height})
                Next
            Case "win32_fontinfoaction"
                For Each dir As String In New String() {"/usr/share/fonts", "/usr/local/share/fonts"}
                    If Directory.Exists(dir) Then
                        For Each f As String In Directory.GetFiles(dir, "*.*", SearchOption.AllDirectories)
                            Select Case Path.GetExtension(f).ToLowerInvariant()
                                Case ".ttf", ".ttc", ".otf", ".pfb"
                                    items.Add(New Win32_FontInfoAction With {.File = Path.GetFileName(f)})
                            End Select
                        Next
                    End If
                Next
            Case "win32_printer"
                For Each p As String In Drawing.Printing.PrinterSettings.InstalledPrinters
                    items.Add(New Win32_Printer With {.Caption = p})
                Next
            Case "win32_process"
                For Each p As Process In Process.GetProcesses()
                    Try
                        ' ProcessName has no extension, while WMI's Description for a process
                        ' normally carries the executable's file name with it.
                        items.Add(New Win32_Process With {.Description = p.ProcessName})
                    Catch ex As Exception
                        ' The process ended after it was listed.
                    End Try
                Next
            Case "win32_scheduledjob"
                ' No jobs are scheduled through WMI on this machine.
            Case Else
                Throw New COMException("Invalid class: " & wql)
        End Select
        Return items
    End Function

    Private Shared Function Lines(ByVal file As String) As String()
        If IO.File.Exists(file) Then Return IO.File.ReadAllLines(file)
        Return New String() {}
    End Function

    Private Shared Function SysText(ByVal file As String) As Object
        Try
            Return IO.File.ReadAllText(file).Trim()
        Catch ex As Exception
            Return DBNull.Value
        End Try
    End Function

    Private Shared Function Field(ByVal file As String, ByVal prefix As String) As Object
        For Each line As String In Lines(file)
            If line.StartsWith(prefix) Then Return line.Substring(prefix.Length).Trim(""""c)
        Next
        Return DBNull.Value
    End Function

End Class

''' <summary>
''' StdRegProv of root\default: reads Mono's registry store.
''' </summary>
Public Class StdRegProv

    Public Function GetStringValue(ByVal hDefKey As Object, ByVal sSubKeyName As String, ByVal sValueName As String, ByRef sValue As Object) As Integer
        ' Any hive other than HKEY_CURRENT_USER is read from LocalMachine, whereas StdRegProv also
        ' serves the other root keys.
        Dim root As RegistryKey = If(CLng(hDefKey) = &H80000001L, Registry.CurrentUser, Registry.LocalMachine)
        Using key As RegistryKey = root.OpenSubKey(sSubKeyName, False)
            If key Is Nothing OrElse key.GetValue(sValueName) Is Nothing Then Return 2
            sValue = key.GetValue(sValueName).ToString()
        End Using
        Return 0
    End Function

End Class

Public Class Win32_VideoController
    Public Name As Object
    Public VideoModeDescription As Object
End Class

Public Class Win32_Processor
    Public Name As Object
End Class

Public Class Win32_BaseBoard
    Public Manufacturer As Object
    Public Product As Object
End Class

Public Class Win32_BIOS
    Public Description As Object
End Class

Public Class Win32_ComputerSystem
    Public TotalPhysicalMemory As Object
End Class

Public Class Win32_LogicalDisk
    Public Name As Object
    Public Size As Object
End Class

Public Class Win32_OperatingSystem
    Public Caption As Object
    Public ServicePackMajorVersion As Object
    Public OSType As Object
    Public OSArchitecture As Object
End Class

Public Class Win32_SoundDevice
    Public Name As Object
End Class

Public Class Win32_DesktopMonitor
    Public Name As Object
    Public ScreenWidth As Object
    Public ScreenHeight As Object
End Class

Public Class Win32_FontInfoAction
    Public File As Object
End Class

Public Class Win32_Printer
    Public Caption As Object
End Class

Public Class Win32_Process
    Public Description As Object
End Class

End Namespace
