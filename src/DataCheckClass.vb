Imports System.Text
Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.Diagnostics
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Security.Cryptography
Imports System.Net
Imports System.Net.Sockets

Namespace DataCheck
''' <summary>
''' Gathers one inventory item per call into m_DCheckData, choosing the item by number. Items that
''' cannot be read are stored as "取得不可能".
''' </summary>
Public Class DataCheckClass
    '=======================================================
    ' DataCheckClass
    '-------------------------------------------------------
    ' DataCheckの取得処理を行うクラス
    ' 
    '-------------------------------------------------------
    ' 作成日 2014/01/06
    '-------------------------------------------------------
    '=======================================================
    '-------------------------------------------------------
    ' 1.クラス変数定義
    '-------------------------------------------------------
    Private Declare Function StrFormatByteSize64A Lib "SHLWAPI.DLL" (ByVal qdw As Long, ByVal pszBuf As String, ByVal uiBufSize As Integer) As Integer
    ''' <summary>
    ''' This is the HKEY_LOCAL_MACHINE root value that StdRegProv methods take as their first
    ''' argument.
    ''' </summary>
    Private Const HKEY_LOCAL_MACHINE = &H80000002
    Private Shared ReadOnly _KEY As String = "YOUR_ENCRYPTION_KEY"
    Private Shared ReadOnly _IV As String = "YOUR_ENCRYPTION_IV"

    '---------------------------------------------------
    ' ファイルのサイズを適切な単位に整形して返します
    '---------------------------------------------------
    ' [IN]  myFileSize :ファイルサイズ
    '---------------------------------------------------
    Public Function fGetFormatByteSize(ByVal myFileSize As Decimal) As String
        Const BufferLen As Integer = 64
        Dim sBuf As String
        Dim Ret As Integer

        ' The buffer is pre-filled with null characters so the API has room to write into it, and
        ' TrimEnd then strips the unused padding. For example, 1536 bytes formats as "1.50 KB".
        ' The return code in Ret is not checked.
        sBuf = New String(vbNullChar, BufferLen)
        ' Convert.ToInt64 rounds the Decimal to a whole number and throws OverflowException for
        ' values outside the Int64 range.
        Ret = StrFormatByteSize64A(Convert.ToInt64(myFileSize), sBuf, sBuf.Length)
        Return sBuf.TrimEnd(vbNullChar)

    End Function

    ''' <summary>
    ''' loop_count selects a single item. Numbers outside 1–19 do nothing. The function always
    ''' returns True; failures are either stored as "取得不可能" or thrown to the caller.
    ''' </summary>
    Public Function DCheck_Load(ByVal loop_count As Integer) As Boolean
        '-------------------------------------------------------
        ' 機能    :定期的にデータチェック情報を収集する
        '-------------------------------------------------------
        ' 引数    :loop_count 取得する情報の番号
        '-------------------------------------------------------
        ' 戻り値  :True
        '-------------------------------------------------------
        Dim ObjWMIService, colItems, objItem
        Dim strHostName As String = ""
        Dim ipAdress_Get As System.Net.IPAddress()
        Dim registry = ""
        Dim wc As WebClient = New WebClient()

        Dim WMILocator As Object
        Dim ManagementObject As Object
        Dim DirectX As Object
        Dim DirectXWork As Object
        Dim DirectXVersion As String

        ' The WMI connection is made on every call, including cases that never use it.
        ' ConnectServer with no arguments connects to the local machine's default namespace.
        WMILocator = CreateObject("WbemScripting.SWbemLocator")
        ObjWMIService = WMILocator.ConnectServer

        Select Case loop_count
            Case 1
                'コンピュータ名取得
                Try
                    strHostName = System.Net.Dns.GetHostName()
                    m_DCheckData.HostNameText = strHostName
                Catch ex As Exception
                    m_DCheckData.HostNameText = "取得不可能"
                End Try
            Case 2
                'IPアドレス取得
                Try
                    strHostName = System.Net.Dns.GetHostName()
                    ipAdress_Get = System.Net.Dns.GetHostEntry(strHostName).AddressList
                    For Each ipAddress As System.Net.IPAddress In ipAdress_Get
                        ' Only the first IPv4 address in the host entry is stored. If there is
                        ' none, IPAdressText is left unchanged.
                        If ipAddress.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                            m_DCheckData.IPAdressText = ipAddress.ToString()
                            Exit For
                        End If
                    Next
                Catch ex As Exception
                    m_DCheckData.IPAdressText = "取得不可能"
                End Try
            Case 3
                'グローバルIPアドレス取得
                Dim ipAddress_view_global As String
                Dim ipAdress_Get_global As MatchCollection
                Dim reg As Regex
                Dim StSR As StreamReader
                Dim http_stream As Stream
                Dim StStr As String
                Dim global_view_url As String = ""
                Dim iLoop As Integer

                ' If several entries have HPUse = 1, the last one in the list wins.
                For iLoop = 0 To m_DBData.IDCount - 1
                    If m_DBData.HPUse(iLoop) = 1 Then
                        global_view_url = m_DBData.HPURL(iLoop)
                    End If
                Next

                If global_view_url <> "" Then
                    ' Only http or https URLs made of the listed characters are fetched. Any other
                    ' URL leaves GlobalIPAdressText unchanged.
                    If Regex.IsMatch(global_view_url, _
                                    "^s?https?://[-_.!~*'()a-zA-Z0-9;/?:@&=+$,%#]+$") Then

                        ' There is no Try around the download, so a network or HTTP failure
                        ' propagates to the caller of DCheck_Load.
                        http_stream = wc.OpenRead(global_view_url)
                        ' The response body is decoded as EUC-JP before the address is searched
                        ' for.
                        StSR = New StreamReader(http_stream, Encoding.GetEncoding("euc-jp"))
                        StStr = StSR.ReadToEnd()
                        StSR.Close()
                        http_stream.Close()

                        ipAddress_view_global = ""
                        reg = New Regex("\d{1,3}(\.\d{1,3}){3}(/\d{1,2})?", _
                            RegexOptions.IgnoreCase)

                        For Each m As Match In reg.Matches(StStr)
                            ipAddress_view_global = m.Value
                        Next m

                        m_DCheckData.GlobalIPAdressText = ipAddress_view_global
                    End If
                Else
                    m_DCheckData.GlobalIPAdressText = "URL未登録"
                End If

            Case 4
                'ビデオコントローラー名等取得
                colItems = ObjWMIService.ExecQuery("Select * From Win32_VideoController")
                ' Where several devices are returned, each one overwrites the same field, so the
                ' last device wins. A DBNull value leaves the previous text in place.
                For Each objItem In colItems
                    Try
                        If Not IsDBNull(objItem.Name) Then
                            m_DCheckData.Graphic1Text = objItem.Name
                        End If
                    Catch
                        m_DCheckData.Graphic1Text = "取得不可能"
                    End Try
                    Try
                        If Not IsDBNull(objItem.VideoModeDescription) Then
                            m_DCheckData.Graphic2Text = objItem.VideoModeDescription
                        End If
                    Catch
                        m_DCheckData.Graphic2Text = "取得不可能"
                    End Try
                Next

            Case 5
                'プロセッサー取得
                colItems = ObjWMIService.ExecQuery("Select * From Win32_Processor")
                For Each objItem In colItems
                    Try
                        If Not IsDBNull(objItem.Name) Then
                            m_DCheckData.CPUText = objItem.Name
                        End If
                    Catch
                        m_DCheckData.CPUText = "取得不可能"
                    End Try
                Next
            Case 6
                'マザー取得
                colItems = ObjWMIService.ExecQuery("Select * From Win32_BaseBoard")
                For Each objItem In colItems
                    Try
                        If Not IsDBNull(objItem.Manufacturer) Then
                            m_DCheckData.Mother1Text = objItem.Manufacturer
                        End If
                    Catch
                        m_DCheckData.Mother1Text = "取得不可能"
                    End Try

                    Try
                        If Not IsDBNull(objItem.Product) Then
                            m_DCheckData.Mother2Text = objItem.Product
                        End If
                    Catch
                        m_DCheckData.Mother2Text = "取得不可能"
                    End Try
                Next

            Case 7
                'BIOS情報
                colItems = ObjWMIService.ExecQuery("Select * From Win32_BIOS")
                For Each objItem In colItems
                    Try
                        If Not IsDBNull(objItem.Description) Then
                            m_DCheckData.BIOSText = objItem.Description
                        End If
                    Catch
                        m_DCheckData.BIOSText = "取得不可能"
                    End Try
                Next

            Case 8
                'メモリ取得
                colItems = ObjWMIService.ExecQuery("Select * from Win32_ComputerSystem")
                For Each objItem In colItems
                    Try
                        If Not IsDBNull(objItem.TotalPhysicalMemory) Then
                            m_DCheckData.MemoryText = fGetFormatByteSize(CDec(objItem.TotalPhysicalMemory))
                        End If
                    Catch
                        m_DCheckData.MemoryText = "取得不可能"
                    End Try
                Next
            Case 9
                'ハードディスク関連取得

                colItems = ObjWMIService.ExecQuery("Select * from Win32_LogicalDisk")
                Dim sCount As Integer = 0
                For Each objItem In colItems
                    Try
                        ' The disk name is joined to the size with no separator, for example "C:"
                        ' and "465 GB" give "C:465 GB". sCount advances only when both values are
                        ' present, so the list stays packed. Any exception writes to entry 0 and
                        ' does not stop later disks.
                        If Not IsDBNull(objItem.Name) And Not IsDBNull(objItem.Size) Then
                            m_DCheckData.HDDList(sCount) = objItem.Name & fGetFormatByteSize(CDec(objItem.Size))
                            sCount += 1
                        End If
                    Catch
                        m_DCheckData.HDDList(0) = "取得不可能"
                    End Try
                Next

            Case 10
                'OS情報
                colItems = ObjWMIService.ExecQuery("Select * From Win32_OperatingSystem")
                For Each objItem In colItems
                    Try
                        If Not IsDBNull(objItem.Caption) Then
                            m_DCheckData.OS1Text = objItem.Caption
                        End If
                    Catch
                        m_DCheckData.OS1Text = "取得不可能"
                    End Try
                    Try
                        If Not IsDBNull(objItem.ServicePackMajorVersion) Then
                            ' A value of 0 is stored as "Service Pack 0".
                            m_DCheckData.OS2Text = "Service Pack " & objItem.ServicePackMajorVersion
                        End If
                    Catch
                        m_DCheckData.OS2Text = "取得不可能"
                    End Try

                    ' OSType is read outside any Try, so a failure here propagates to the caller.
                    ' Only value 18 reads OSArchitecture, and it assumes 32-bit if that property
                    ' cannot be read.
                    Select Case objItem.OSType
                        Case 16, 17
                            m_DCheckData.OS3Text = "16 ビット版"
                        Case 18
                            Try
                                If Not IsDBNull(objItem.OSArchitecture) Then
                                    m_DCheckData.OS3Text = objItem.OSArchitecture & "版"
                                End If
                            Catch
                                m_DCheckData.OS3Text = "32 ビット版"
                            End Try
                        Case Else
                            m_DCheckData.OS3Text = "取得不可能"
                    End Select
                Next

            Case 11
                'サウンドカード名取得
                colItems = ObjWMIService.ExecQuery("Select * From Win32_SoundDevice")
                For Each objItem In colItems
                    Try
                        If Not IsDBNull(objItem.Name) Then
                            m_DCheckData.SOUNDText = objItem.Name
                        End If
                    Catch
                        m_DCheckData.SOUNDText = "取得不可能"
                    End Try
                Next

            Case 12
                'モニター情報
                colItems = ObjWMIService.ExecQuery("Select * From Win32_DesktopMonitor")
                For Each objItem In colItems
                    Try
                        If Not IsDBNull(objItem.Name) Then
                            m_DCheckData.Monitor1Text = objItem.Name
                        End If
                    Catch
                        m_DCheckData.Monitor1Text = "取得不可能"
                    End Try
                    Try
                        If Not IsDBNull(objItem.ScreenWidth) And Not IsDBNull(objItem.ScreenHeight) Then
                            m_DCheckData.Monitor2Text = objItem.ScreenWidth & "x" & objItem.ScreenHeight
                        End If
                    Catch
                        m_DCheckData.Monitor2Text = "取得不可能"
                    End Try
                Next


            Case 13
                'フォント情報取得
                If m_DBUseData.PrinterFont_flg = 1 Then
                    colItems = ObjWMIService.ExecQuery("Select * From Win32_FontInfoAction")
                    Dim sCount As Integer = 0
                    For Each objItem In colItems
                        Try
                            If Not IsDBNull(objItem.File) Then
                                ' IndexOf is case-sensitive and matches anywhere in the path. So
                                ' only all-lowercase or all-uppercase "ttf" or "ttc" is accepted,
                                ' and a mixed-case extension is dropped.
                                If objItem.File.IndexOf("ttf") >= 0 Or objItem.File.IndexOf("TTF") >= 0 _
                                    Or objItem.File.IndexOf("ttc") >= 0 Or objItem.File.IndexOf("TTC") >= 0 Then

                                    m_DCheckData.FontList(sCount) = objItem.File
                                    sCount = sCount + 1

                                End If
                            End If
                        Catch
                            m_DCheckData.FontList(0) = "取得不可能"
                        End Try
                    Next
                End If

            Case 14
                'プリンター情報取得
                If m_DBUseData.PrinterFont_flg = 1 Then
                    colItems = ObjWMIService.ExecQuery("Select * From Win32_Printer")
                    For Each objItem In colItems
                        Try
                            If Not IsDBNull(objItem.Caption) Then
                                m_DCheckData.PrinterText = objItem.Caption
                            End If
                        Catch
                            m_DCheckData.PrinterText = "取得不可能"
                        End Try
                    Next
                End If

            Case 15
                'プロセス情報取得
                If m_DBUseData.Process_flg = 1 Then
                    colItems = ObjWMIService.ExecQuery("Select * From Win32_Process")
                    Dim sCount As Integer = 0
                    For Each objItem In colItems
                        Try
                            If Not IsDBNull(objItem.Description) Then
                                m_DCheckData.ProcessList(sCount) = objItem.Description
                                sCount += 1
                            End If
                        Catch
                            m_DCheckData.ProcessList(0) = "取得不可能"
                        End Try
                    Next
                End If

            Case 16
                'アプリケーション情報取得
                If m_DBUseData.Application_flg = 1 Then
                    colItems = ObjWMIService.ExecQuery("Select * From Win32_ScheduledJob")
                    Dim sCount As Integer = 0
                    For Each objItem In colItems
                        Try
                            If Not IsDBNull(objItem.Name) Then '登録されているバッチジョブ名取得
                                m_DCheckData.ApplicationList1(sCount) = objItem.Name
                                sCount += 1
                            End If
                        Catch
                            m_DCheckData.ApplicationList1(0) = "取得不可能"
                        End Try
                    Next
                End If
            Case 17
                'Description:アプリケーション情報取得
                '            プロセス名 と与えられたウィンドウタイトル名を取得する
                '            但し、ウィンドウタイトル名がないもの（サービスとして動作しているプロセス）は非表示とする
                Dim thisProcess As Process

                'プロセスおよびウィンドウタイトル名の取得
                If m_DBUseData.Application_flg = 1 Then
                    Dim sCount As Integer = 0
                    For Each thisProcess In System.Diagnostics.Process.GetProcesses()
                        Try
                            ' Only processes that own a main window are listed, which excludes
                            ' services. Processes that cannot be inspected go to the Catch, which
                            ' overwrites entry 0.
                            If Not thisProcess.MainWindowHandle.Equals(IntPtr.Zero) Then
                                m_DCheckData.ApplicationList2(sCount) = thisProcess.ProcessName & ":" & thisProcess.MainWindowTitle
                                sCount += 1
                            End If
                        Catch
                            m_DCheckData.ApplicationList2(0) = "取得不可能"
                        End Try
                    Next
                End If

                '登録されているタスクジョブが存在しない場合で プロセス:タイトル がない場合
                If m_DCheckData.ApplicationList1(0) = "取得不可能" And m_DCheckData.ApplicationList2(0) = "取得不可能" Then
                    m_DCheckData.ApplicationList2(0) = "取得不可能"
                End If

            Case 18
                'DirectX情報取得
                DirectXWork = ""
                DirectXVersion = ""

                ' The registry is read through WMI's StdRegProv in the root\default namespace
                ' rather than through Microsoft.Win32.
                DirectX = GetObject("winmgmts:\\.\root\default:StdRegProv")

                ' GetStringValue fills DirectXWork through its out parameter. If the value cannot
                ' be read, DirectXWork stays "".
                DirectX.GetStringValue(HKEY_LOCAL_MACHINE, _
                           "Software\Microsoft\DirectX", "Version", DirectXWork)
                ' This is an exact string match on the registry value, so both spellings of one
                ' release are listed. Any value not listed, including an empty one when the key is
                ' missing, becomes "取得不可能".
                Select Case DirectXWork
                    Case "4.02.0095"
                        DirectXVersion = "1.0"
                    Case "4.03.00.1096"
                        DirectXVersion = "2.0"
                    Case "4.04.0068"
                        DirectXVersion = "3.0"
                    Case "4.04.0069"
                        DirectXVersion = "3.0"
                    Case "4.05.00.0155"
                        DirectXVersion = "5.0"
                    Case "4.05.01.1721"
                        DirectXVersion = "5.0"
                    Case "4.05.01.1998"
                        DirectXVersion = "5.0"
                    Case "4.06.02.0436"
                        DirectXVersion = "6.0"
                    Case "4.07.00.0700"
                        DirectXVersion = "7.0"
                    Case "4.07.00.0716"
                        DirectXVersion = "7.0a"
                    Case "4.08.00.0400"
                        DirectXVersion = "8.0"
                    Case "4.08.01.0881"
                        DirectXVersion = "8.1"
                    Case "4.08.01.0810"
                        DirectXVersion = "8.1"
                    Case "4.09.0000.0900"
                        DirectXVersion = "9.0"
                    Case "4.09.00.0900"
                        DirectXVersion = "9.0"
                    Case "4.09.0000.0901"
                        DirectXVersion = "9.0a"
                    Case "4.09.00.0901"
                        DirectXVersion = "9.0a"
                    Case "4.09.0000.0902"
                        DirectXVersion = "9.0b"
                    Case "4.09.00.0902"
                        DirectXVersion = "9.0b"
                    Case "4.09.00.0904"
                        DirectXVersion = "9.0c"
                    Case "4.09.0000.0904"
                        DirectXVersion = "9.0c"
                    Case Else
                        DirectXVersion = "取得不可能"
                End Select
                m_DCheckData.DirectXText = DirectXVersion

            Case 19
                ' Install Program Check
                If m_DBUseData.Install_flg = 1 Then
                    Dim keyString = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall"
                    Dim keySubString As String
                    Dim subKeys As String()
                    ' The key is opened read-only. If it does not exist, key is Nothing and
                    ' GetSubKeyNames raises outside the Try.
                    Dim key As RegistryKey = _
                            Microsoft.Win32.Registry.LocalMachine.OpenSubKey(keyString, False)
                    Dim sCount As Integer = 0

                    subKeys = key.GetSubKeyNames()
                    For Each keySubString In subKeys
                        Try
                            ' Subkeys whose names contain "{" are skipped, so only non-brace-named
                            ' entries are listed.
                            If keySubString.IndexOf("{") >= 0 Then
                                '何もしない
                            Else
                                m_DCheckData.InstallList(sCount) = keySubString
                                sCount += 1
                            End If
                        Catch
                            m_DCheckData.InstallList(0) = "取得不可能"
                        End Try
                    Next
                    key.Close()

                End If

            Case 20


        End Select

        '---------------------------------------------------------------------
        colItems = Nothing
        objItem = Nothing
        ObjWMIService = Nothing
        WMILocator = Nothing
        DirectXVersion = Nothing
        DirectXWork = Nothing
        ManagementObject = Nothing
        DirectX = Nothing

        Return True

    End Function
    '----------------------------------------------------------------------------
    '実行ファイルのあるフォルダのパスを取得する
    '----------------------------------------------------------------------------
    Public Function GetAppPath() As String
        ' This returns the folder of the running assembly's file, not the current working
        ' directory.
        Return Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location)
    End Function

End Class

End Namespace
