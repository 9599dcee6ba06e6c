''' <summary>
''' Thin wrapper over the WinINet FTP functions; one instance holds one session. File and folder
''' operations throw FtpException with [FTP03] until Open has succeeded.
''' </summary>
Public Class clFtpClient

#Region "Enumerations"

    Public Enum eTransferType
        Ascii = 0
        Binary = 1
    End Enum

    Public Enum eConnectionMode
        Passive = 0
        ActiveIsNotSupported = 1
    End Enum

#End Region

#Region "Win32 API constants"

    Private Const INTERNET_DEFAULT_FTP_PORT As Int32 = 21
    Private Const INTERNET_SERVICE_FTP As Int32 = 1
    Private Const INTERNET_SERVICE_GOPHER As Int32 = 2
    Private Const INTERNET_SERVICE_HTTP As Int32 = 3
    Private Const INTERNET_FLAG_RELOAD As Int32 = &H80000000
    Private Const INTERNET_FLAG_NO_CACHE_WRITE As Int32 = &H4000000
    Private Const INTERNET_FLAG_NEED_FILE As Int32 = &H10
    Private Const INTERNET_FLAG_RESYNCHRONIZE As Int32 = &H800
    Private Const INTERNET_FLAG_HYPERLINK As Int32 = &H400
    Private Const INTERNET_FLAG_PASSIVE As Int32 = &H8000000
    Private Const FTP_TRANSFER_TYPE_ASCII As Int32 = &H1
    Private Const FTP_TRANSFER_TYPE_BINARY As Int32 = &H2

    Private Const INTERNET_OPEN_TYPE_PRECONFIG As Int32 = 0
    Private Const INTERNET_OPEN_TYPE_DIRECT As Int32 = 1
    Private Const INTERNET_OPEN_TYPE_PROXY As Int32 = 3
    Private Const INTERNET_OPEN_TYPE_PRECONFIG_WITH_NO_AUTOPROXY As Int32 = 4

    'Constants used to set the FTP file attributes.
    Private Const FILE_ATTRIBUTE_NORMAL As Int32 = &H80
    Private Const MAX_PATH As Int32 = 260

#End Region

#Region "Class Attributes"

    Private dwmycontext As Int32
    ''' <summary>
    ''' Ascii lets line endings be translated in transit, which alters binary files, so set Binary
    ''' before moving them.
    ''' </summary>
    Public TransferType As eTransferType = eTransferType.Ascii

    'handles for managing network access
    Private hinet As Int32
    ''' <summary>
    ''' hftp is a child of hinet, and Close releases it before hinet.
    ''' </summary>
    Private hftp As Int32
    'flag whether an FTP session is active
    Private mIsConnected As Boolean = False

#End Region

#Region "Win32 API functions"

    ''' <summary>
    ''' Auto picks the ANSI or Unicode entry point for the platform, as CharSet.Auto does on
    ''' Win32FindData. The two must stay alike for file names to decode.
    ''' </summary>
    Private Declare Auto Function InternetOpen Lib "wininet.dll" ( _
                            ByVal lpAgent As String, _
                            ByVal dwAccessType As Int32, _
                            ByVal lpProxyName As String, _
                            ByVal lpProxyBypass As String, _
                            ByVal dwFlags As Int32) As Int32

    Private Declare Auto Function InternetCloseHandle Lib "wininet.dll" ( _
                            ByVal h As Int32) As Boolean

    Private Declare Auto Function InternetConnect Lib "wininet.dll" ( _
                            ByVal hInternet As Int32, _
                            ByVal lpServerName As String, _
                            ByVal nServerPort As Int32, _
                            ByVal lpUserName As String, _
                            ByVal lpPassword As String, _
                            ByVal dwService As Int32, _
                            ByVal dwFlags As Int32, _
                            ByRef dwContext As Int32) As Int32


    Private Declare Auto Function FtpCommand Lib "wininet.dll" ( _
                            ByVal hConnect As Int32, _
                            ByVal ExpectResponse As Boolean, _
                            ByVal dwFlags As Int32, _
                            ByVal Command As String, _
                            ByRef dwContext As Int32, _
                            ByRef phFtpCommand As Int32) As Boolean

    Private Declare Auto Function FtpPutFile Lib "wininet.dll" ( _
                            ByVal hConnect As Int32, _
                            ByVal lpLocalFile As String, _
                            ByVal lpNewRemoteFile As String, _
                            ByVal dwFlags As Int32, _
                            ByRef dwContext As Int32) As Boolean

    Private Declare Auto Function FtpGetFile Lib "wininet.dll" ( _
                            ByVal hConnect As Int32, _
                            ByVal lpRemoteFile As String, _
                            ByVal lpNewLocalFile As String, _
                            ByVal fFailIfExists As Boolean, _
                            ByVal dwFlagsAndAttributes As Int32, _
                            ByVal dwFlags As Int32, _
                            ByRef dwContext As Int32) As Boolean

    Private Structure FILETIME
        Dim dwLowDateTime As Int32
        Dim dwHighDateTime As Int32
    End Structure

    ''' <summary>
    ''' pFindData is a class, so ByVal hands native code a pointer. [In, Out] makes the marshaler
    ''' copy the filled entry back into the object.
    ''' </summary>
    Private Declare Auto Function FtpFindFirstFile Lib "wininet.dll" ( _
                            ByVal hConnect As Int32, _
                            ByVal lpSearchFile As String, _
                            <Runtime.InteropServices.[In](), _
                            Runtime.InteropServices.Out()> _
                            ByVal pFindData As Win32FindData, _
                            ByVal dwFlags As Int32, _
                            ByRef dwContext As Int32) As Int32

    Private Declare Auto Function InternetFindNextFile Lib "wininet.dll" ( _
                            ByVal hFind As Int32, _
                            <Runtime.InteropServices.[In](), _
                            Runtime.InteropServices.Out()> _
                            ByVal pFindData As Win32FindData) As Boolean

    Private Structure WIN32_FIND_DATA
        Dim dwFileAttributes As Int32
        Dim ftCreationTime As FILETIME
        Dim ftLastAccessTime As FILETIME
        Dim ftLastWriteTime As FILETIME
        Dim nFileSizeHigh As Int32
        Dim nFileSizeLow As Int32
        Dim dwReserved0 As Int32
        Dim dwReserved1 As Int32
        <VBFixedString(259)> Public FileName As String
        <VBFixedString(13)> Public cAlternateFileName As String
    End Structure

    ''' <summary>
    ''' Field order and the 260 and 14 character name sizes mirror the native WIN32_FIND_DATA.
    ''' Changing either shifts what the find calls write.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, CharSet:=System.Runtime.InteropServices.CharSet.Auto)> _
    Private Class Win32FindData

        Public fileAttributes As Int32 = 0
        Public creationTime_lowDateTime As Int32 = 0
        Public creationTime_highDateTime As Int32 = 0
        Public lastAccessTime_lowDateTime As Int32 = 0
        Public lastAccessTime_highDateTime As Int32 = 0
        Public lastWriteTime_lowDateTime As Int32 = 0
        Public lastWriteTime_highDateTime As Int32 = 0
        Public nFileSizeHigh As Int32 = 0
        Public nFileSizeLow As Int32 = 0
        Public dwReserved0 As Int32 = 0
        Public dwReserved1 As Int32 = 0
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=MAX_PATH)> _
        Public fileName As String = Nothing
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=14)> _
        Public alternateFileName As String = Nothing

    End Class

    Private Declare Auto Function FtpDeleteFile Lib "wininet.dll" ( _
                            ByVal hConnect As Int32, _
                            ByVal lpDirectory As String) As Boolean

    Private Declare Auto Function FtpRenameFile Lib "wininet.dll" ( _
                        ByVal hConnect As Int32, _
                        ByVal NameExisting As String, _
                        ByVal NewName As String) As Boolean

    Private Declare Auto Function FtpSetCurrentDirectory Lib "wininet.dll" ( _
                            ByVal hConnect As Int32, _
                            ByVal lpDirectory As String) As Boolean

    Private Declare Auto Function FtpCreateDirectory Lib "wininet.dll" ( _
                            ByVal hConnect As Int32, _
                            ByVal lpDirectory As String) As Boolean

    Private Declare Auto Function FtpRemoveDirectory Lib "wininet.dll" ( _
                            ByVal hConnect As Int32, _
                            ByVal lpDirectory As String) As Boolean

    Private Declare Auto Function FtpGetCurrentDirectory Lib "wininet.dll" ( _
                            ByVal hConnect As Int32, _
                            ByVal CurrentDir As System.Text.StringBuilder, _
                            ByRef BuflenCurrentDirectory As Int32) As Boolean

    ''' <summary>
    ''' Buflen works both ways: it carries the buffer size in and the text length out.
    ''' </summary>
    Private Declare Auto Function InternetGetLastResponseInfo Lib "wininet.dll" ( _
                            ByRef dwErrorCode As Int32, _
                            ByVal ErrMsg As System.Text.StringBuilder, _
                            ByRef Buflen As Int32) As Boolean

#End Region

#Region "Class Properties"

    Public ReadOnly Property IsConnected() As Boolean
        Get
            Return mIsConnected
        End Get
    End Property

#End Region

#Region "Class methods"

    'constructor
    Public Sub New()

    End Sub

    ' the Open() method connects the control 
    ' to the FTP server.
    Public Function Open(ByVal server As String, ByVal user As String, ByVal password As String)

        'make certain session is not open
        If mIsConnected Then Throw New FtpException("[FTP12] is already open")
        ' Passive mode makes the client open the data connections, and direct access skips any
        ' configured proxy. mIsConnected becomes True only after both handles are non-zero.
        mIsConnected = False

        ' open Inet internet handle
        hinet = InternetOpen("IXRARIX FTP client" + vbNullChar, INTERNET_OPEN_TYPE_DIRECT, 0, 0, 0)

        ' test that handle is valid
        If hinet = 0 Then Throw New FtpException("[FTP01] open failed")

        ' get an Ftp handle
        ' INTERNET_FLAG_PASSIVE not supported in Win95 initial relase or NT 4.0
        hftp = InternetConnect(hinet, server + vbNullChar, INTERNET_DEFAULT_FTP_PORT, user + vbNullChar, password + vbNullChar, INTERNET_SERVICE_FTP, INTERNET_FLAG_PASSIVE, dwmycontext)

        ' test the handle
        If hftp = 0 Then
            InternetCloseHandle(hinet)
            Throw New FtpException("[FTP02] connect failed")
        End If

        ' if still executing then we are connected
        mIsConnected = True

    End Function


    ''' <summary>
    ''' Closes the FTP handle before its parent internet handle. Return values are ignored, so this
    ''' always reports True, even with no session.
    ''' </summary>
    Public Function Close() As Boolean

        ' mark as no longer open
        mIsConnected = False

        ' done with Ftp Handle
        InternetCloseHandle(hftp)

        ' Done with internet handle
        InternetCloseHandle(hinet)

        ' return successful close
        Return True

    End Function

    ' the RenameFile() method renames the specified file 
    ' on the FTP server
    Public Function RenameFile(ByVal oldfilename As String, ByVal newfilename As String)

        'checkout if mIsConnected
        If mIsConnected = False Then Throw New FtpException("[FTP03] not connected")

        'rename the remote file 
        If (FtpRenameFile(hftp, oldfilename + vbNullChar, newfilename + vbNullChar) = False) Then
            Throw New FtpException("[FTP11] rename file error")
        End If

    End Function

    ' the DeleteFile() method deletes a file on the FTP server
    Public Function DeleteFile(ByVal filename As String)

        'check if connected
        If mIsConnected = False Then Throw New FtpException("[FTP03] not connected")

        'delete the file 
        If (FtpDeleteFile(hftp, filename + vbNullChar) = False) Then
            Throw New FtpException("[FTP09] delete file error")
        End If

    End Function

    ' the GetCurrentDirectory methodmethod retrieves the default folder
    'of the FTP server.
    Public Function GetCurrentDirectory() As String

        Dim Curdir, cBuffer As System.Text.StringBuilder
        cBuffer = New System.Text.StringBuilder(512)
        ' Both names refer to the same 512-character buffer, and its capacity is passed as the
        ' size WinINet may fill.
        Curdir = cBuffer

        'check if connected
        If mIsConnected = False Then Throw New FtpException("[FTP03] not connected")

        'retrieve current directory name
        If (FtpGetCurrentDirectory(hftp, Curdir, Curdir.Capacity) = False) Then
            Throw New FtpException("[FTP10] get directory error")
        End If

        ' return the current directory path
        Return (Curdir.ToString)

    End Function

    ' the ChangeDirectory() method sets the default directory
    ' of the control.
    Public Function ChangeDirectory(ByVal path As String)

        'check if connected
        If mIsConnected = False Then Throw New FtpException("[FTP03] not connected")

        'change current working directory
        If (FtpSetCurrentDirectory(hftp, path + vbNullChar) = False) Then
            ' Relative names in later transfers, listings and folder calls resolve against this
            ' folder.
            Throw New FtpException("[FTP06] set directory error")
        End If

    End Function

    ' the MakeDirectory() method creates a new directory folder
    ' in the default FTP server folder.
    Public Function MakeDirectory(ByVal path As String)

        'check if connected
        If mIsConnected = False Then Throw New FtpException("[FTP03] not connected")

        ' create the alternate directory
        If (FtpCreateDirectory(hftp, path + vbNullChar) = False) Then
            ' Declare records the Win32 error, so LastDllError here holds the code from
            ' FtpCreateDirectory.
            Throw New FtpException("[FTP07] create directory error, " + Err.LastDllError().ToString())
        End If

    End Function

    ' the RemoveDirectory() method deletes the specified directory
    ' from the FTP server.
    Public Function RemoveDirectory(ByVal path As String)

        'check if connected
        If mIsConnected = False Then Throw New FtpException("[FTP03] not connected")

        'delete the specified alternative directory
        If (FtpRemoveDirectory(hftp, path + vbNullChar) = False) Then
            Throw New FtpException("[FTP08] remove directory error")
        End If

    End Function

    ' the ListDirectory() method returns a list of all files in the current
    ' directory in the Filename parameter array
    Public Function ListDirectory(ByRef filenames() As String)

        ' hresult is the find handle, not an error code, and it must be released with
        ' InternetCloseHandle.
        Dim hresult As Int32
        Dim ftpffd As New Win32FindData
        ' An empty search pattern lists the current server folder, and the flags fetch it fresh
        ' without caching it. An empty folder also makes the first find fail, so the caller gets
        ' an exception rather than an empty array.
        Dim listcount As Int32

        'check if connected
        If mIsConnected = False Then Throw New FtpException("[FTP03] not connected")

        ' begin an ftpFind session
        hresult = FtpFindFirstFile(hftp, vbNullChar, ftpffd, INTERNET_FLAG_RELOAD + INTERNET_FLAG_NO_CACHE_WRITE, dwmycontext)

        'test that we have results
        If hresult = 0 Then Throw New FtpException("[FTP07] find first failed, " + Err.LastDllError().ToString())

        ' start the list
        listcount = 1
        ' The result holds one entry per name found. Folders are listed too, since attributes are
        ' not checked.
        ReDim filenames(listcount - 1)

        ' fill the list with files found by
        ' searching the default directory 
        filenames(listcount - 1) = ftpffd.fileName

        ' while the file is found on the
        ' hinet handle being worked with
        While InternetFindNextFile(hresult, ftpffd) = True

            'list the file name
            listcount = listcount + 1
            ' Grows by one per entry, copying the array each time.
            ReDim Preserve filenames(listcount - 1)
            filenames(listcount - 1) = ftpffd.fileName

        End While

        ' close the ftpfind session
        InternetCloseHandle(hresult)

    End Function

    ' the Download() method downloads the Remotefilename file
    ' from the FTP server to the local disk drive in the Localfilename parameter
    Public Function DownloadFile(ByVal remotefilename As String, ByVal localfilename As String)

        'check if connected
        If mIsConnected = False Then Throw New FtpException("[FTP03] not connected")

        'download a file from the FTP server
        If TransferType = eTransferType.Ascii Then
            ' A fFailIfExists of 0 overwrites an existing local file, and the new file gets normal
            ' attributes.
            If (FtpGetFile(hftp, remotefilename + vbNullChar, localfilename + vbNullChar, 0, FILE_ATTRIBUTE_NORMAL, FTP_TRANSFER_TYPE_ASCII, dwmycontext) = False) Then
                Throw New FtpException("[FTP05] GET file failed")
            End If
        Else
            If (FtpGetFile(hftp, remotefilename + vbNullChar, localfilename + vbNullChar, 0, FILE_ATTRIBUTE_NORMAL, FTP_TRANSFER_TYPE_BINARY, dwmycontext) = False) Then
                Throw New FtpException("[FTP05] GET file failed")
            End If
        End If

    End Function

    ' the UploadFile() method transfers a local file from the disk drive
    ' to the FTP server. 
    Public Function UploadFile(ByVal localfilename As String, ByVal remotefilename As String)

        'check if connected
        If mIsConnected = False Then Throw New FtpException("[FTP03] not connected")

        'Send a file to the FTP server
        If TransferType = eTransferType.Ascii Then
            If (FtpPutFile(hftp, localfilename + vbNullChar, remotefilename + vbNullChar, FTP_TRANSFER_TYPE_ASCII, dwmycontext) = False) Then
                Throw New FtpException("[FTP04] PUT file failed")
            End If
        Else
            If (FtpPutFile(hftp, localfilename + vbNullChar, remotefilename + vbNullChar, FTP_TRANSFER_TYPE_BINARY, dwmycontext) = False) Then
                Throw New FtpException("[FTP04] PUT file failed")
            End If
        End If

    End Function

    'return errorcode and text
    Public Function GetLastResponseInfo() As String

        ' Returns "[code] text". Call it right after the failed operation, before another WinINet
        ' call replaces the information.
        Dim dwErrCode As Int32
        Dim cBuffer As System.Text.StringBuilder
        ' &H400 sizes the buffer at 1024 characters.
        cBuffer = New System.Text.StringBuilder(INTERNET_FLAG_HYPERLINK)

        InternetGetLastResponseInfo(dwErrCode, cBuffer, cBuffer.Capacity)

        Return ("[" + dwErrCode.ToString() + "] " + cBuffer.ToString())

    End Function

#End Region

End Class
