' Wraps shell calls that locate special folders and launch items. GetSpecialFolderLocation turns a
' ShellFolderConstants value into a path, with Temp taking a separate temp-path branch.
' GetSpecialFolderPIDL returns the same folder as an item ID list, which ExecPIDL can launch
' through ShellExecuteEx. ExecStr launches a path or address through ShellExecute. Failures come
' back as the return type's default rather than as errors.
Namespace Shell
Public Class ShellTools

    Public Enum ShellFolderConstants
        AdminTools = &H30
        AltStartup = &H1D
        AppData = &H1A
        CDBurning = &H3B
        ConnectionsVF = &H31
        CommonAdminTools = &H2F
        CommonAltStartup = &H1E
        CommonAppData = &H23
        CommonDesktop = &H19
        CommonDocuments = &H2E
        CommonFavorites = &H1F
        CommonMusic = &H35
        CommonPictures = &H36
        CommonPrograms = &H17
        CommonStartMenu = &H16
        CommonStartup = &H18
        CommonTemplates = &H2D
        CommonVideo = &H37
        ControlPanelVF = &H3
        Cookies = &H21
        Desktop = &H10
        DesktopVF = &H0
        Documents = &H5
        Favorites = &H6
        Fonts = &H14
        History = &H22
        InternetVF = &H1
        InternetCache = &H20
        LocalAppData = &H1C
        MyComputerVF = &H11
        MyMusic = &HD
        MyPictures = &H27
        MyVideo = &HE
        Network = &H13
        NetworkVF = &H12
        NetworkNeighbourhood = &H3D
        OEMLinks = &H3A
        Printers = &H1B
        PrintersVF = &H4
        Profile = &H28
        ProgramFiles = &H26
        ProgramFilesX86 = &H2A
        Programs = &H2
        Resources = &H38
        ResourcesLocalized = &H39
        Recent = &H8
        RecycleBin = &HA
        SendTo = &H9
        SharedFiles = &H2B
        SharedFilesX86 = &H2C
        StartMenu = &HB
        Startup = &H7
        System = &H25
        SystemX86 = &H29
        Temp = &H3EB
        Templates = &H15
        Windows = &H24
    End Enum

    Public Shared Function GetSpecialFolderLocation _
    (ByVal SpecialFolder As ShellFolderConstants, Optional ByVal OwnerHwnd As Integer = 0) As String
        ' Values up to &H3E8 go to the shell. Temp (&H3EB, 1003) is above that limit and takes the
        ' GetTempPath branch. Any other value above the limit matches neither branch and returns
        ' Nothing.
        If SpecialFolder <= &H3E8 Then
            If OwnerHwnd = 0 Then OwnerHwnd = GetDesktopWindow()
            Dim Ret As Int32
            ' The buffer is pre-filled to MAX_PATH characters so the API has room to write the
            ' path. On failure the function returns Nothing.
            Dim Buffer As String = Space(MAX_PATH)
            Ret = SHGetSpecialFolderPath(OwnerHwnd, Buffer, SpecialFolder, NoLongerUsed)
            If Ret Then GetSpecialFolderLocation = ToolsA.GetCString(Buffer)
            Exit Function
        ElseIf SpecialFolder = ShellFolderConstants.Temp Then
            GetSpecialFolderLocation = ToolsA.RCut(GetTempPath(), 1)
            Exit Function
        End If
    End Function

    Public Shared Function GetSpecialFolderPIDL _
    (ByVal SpecialFolder As ShellFolderConstants, Optional ByVal OwnerHwnd As Integer = 0) As Integer
        If OwnerHwnd = 0 Then OwnerHwnd = GetDesktopWindow()
        Dim Ret As Int32
        Dim IDList As Int32
        ' A nonzero result means failure and leaves the return at 0. The ID list is not released
        ' here, so whoever receives it owns it.
        Ret = SHGetSpecialFolderLocation(OwnerHwnd, CShort(SpecialFolder), IDList)
        If Ret = 0 Then GetSpecialFolderPIDL = IDList
    End Function

    Public Shared Function ExecStr _
   (ByVal Address As String,
   Optional ByVal OwnerHwnd As Integer = 0,
   Optional ByVal Operation As String = "",
   Optional ByVal Parameters As String = "",
   Optional ByVal Directory As String = "",
   Optional ByVal ShowParam As Integer = SW_SHOWNORMAL) As Boolean
        If OwnerHwnd = 0 Then OwnerHwnd = GetDesktopWindow()
        ' In VB an empty string compares equal to Nothing, so only non-empty arguments get
        ' NullChar appended. Empty ones are passed unchanged.
        If Operation <> Nothing Then Operation = Operation & NullChar
        If Directory <> Nothing Then Directory = Directory & NullChar
        If Parameters <> Nothing Then Parameters = Parameters & NullChar
        Dim Ret As Int32 = ShellExecute _
        (OwnerHwnd, Operation, Address, Parameters, Directory, ShowParam)

        ' ShellExecute signals success with a value above 32. A result of 32 or less means an
        ' error, so the return stays False.
        If Ret > 32 Then ExecStr = True
    End Function

    Public Shared Function ExecPIDL _
   (ByVal IDList As Integer,
   Optional ByVal OwnerHwnd As Integer = 0,
   Optional ByVal Operation As String = "",
   Optional ByVal Parameters As String = "",
   Optional ByVal Directory As String = "",
   Optional ByVal ShowParam As Integer = SW_SHOWNORMAL) As Boolean

        If OwnerHwnd = 0 Then OwnerHwnd = GetDesktopWindow()

        If Operation <> Nothing Then Operation = Operation & NullChar
        If Directory <> Nothing Then Directory = Directory & NullChar
        If Parameters <> Nothing Then Parameters = Parameters & NullChar
        Dim SEI As SHELLEXECUTEINFO
        ' cbSize must hold the structure's size before the call. No file name is set, so the
        ' target is identified only by lpIDList.
        SEI.cbSize = Len(SEI)
        SEI.hwnd = OwnerHwnd
        SEI.fMask = &HC
        SEI.lpDirectory = Directory
        SEI.lpIDList = IDList
        SEI.lpParameters = Parameters
        SEI.lpVerb = Operation
        SEI.nShow = ShowParam
        Dim Ret As Int32 = ShellExecuteEx(SEI)
        ' ShellExecuteEx returns nonzero on success.
        If Ret Then ExecPIDL = True
    End Function

End Class
End Namespace
