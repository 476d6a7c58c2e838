''' <summary>
''' Caches one network account's details and group memberships. The caller sets UserName and
''' optionally Server, then calls Refresh. Refresh asks NetUserGetInfo for level-3 data, copies each
''' field from the returned buffer into m_UserInfo, and fills the global and local group lists
''' through GetGroupNames. The properties then read these cached values, so they show what was true
''' at the last successful Refresh. Refresh must succeed before the group and LogonHours properties
''' are read, because their arrays are only allocated there.
''' </summary>
Public Class UserInfo


#Region "Requirements"
    Private Structure GROUP_INFO_2
        Dim Name As String
        Dim Comment As String
        Dim GroupID As Integer
        Dim Attributes As Integer
    End Structure

    '3 is the highest level of information about the user
    Private Structure USER_INFO_3
        Dim Name As String
        Dim Password As String
        Dim PasswordAge As Integer
        Dim Privilege As Integer
        Dim HomeDir As String
        Dim Comment As String
        Dim Flags As Integer
        Dim ScriptPath As String
        Dim AuthFlags As Integer
        Dim FullName As String
        Dim UserComment As String
        Dim Parms As String
        Dim Workstations As String
        Dim LastLogon As Integer
        Dim LastLogoff As Integer
        Dim AcctExpires As Integer
        Dim MaxStorage As Integer
        Dim UnitsPerWeek As Integer
        ''' <summary>
        ''' Indices 0 to 20 give 21 bytes, which hold 168 bits, one for each hour of a 168-hour
        ''' week.
        ''' </summary>
        <VBFixedArray(20)> Dim LogonHours() As Byte
        Dim BadPwCount As Integer
        Dim NumLogons As Integer
        Dim LogonServer As String
        Dim CountryCode As Integer
        Dim CodePage As Integer
        Dim UserID As Integer
        Dim PrimaryGroupID As Integer
        Dim Profile As String
        Dim HomeDirDrive As String
        Dim PasswordExpired As Boolean
        ''' <summary>
        ''' A VB structure cannot size an array in its declaration. Refresh therefore calls this
        ''' before it copies 21 bytes into LogonHours.
        ''' </summary>
        Public Sub Initialize()
            ReDim LogonHours(20)
        End Sub
    End Structure

#End Region

#Region "Fields"
    Private Const FILTER_TEMP_DUPLICATE_ACCOUNT As Integer = &H1

    Private Const FILTER_NORMAL_ACCOUNT As Integer = &H2

    Private Const FILTER_PROXY_ACCOUNT As Integer = &H4
    Private Const FILTER_INTERDOMAIN_TRUST_ACCOUNT _
            As Integer = &H8
    Private Const FILTER_WORKSTATION_TRUST_ACCOUNT _
                    As Integer = &H10
    Private Const FILTER_SERVER_TRUST_ACCOUNT _
                    As Integer = &H20

    ''' <summary>
    ''' Success code checked after every NetUser call in this class.
    ''' </summary>
    Private Const NERR_Success As Integer = &H0

    Private Const TIMEQ_FOREVER As Short = -1
    Private Const USER_MAXSTORAGE_UNLIMITED As Short = -1
    Private Const USER_NO_LOGOFF As Short = -1

    ''' <summary>
    ''' Values a returned UnitsPerWeek may take: 7 days, 7 × 24 = 168 hours, or 168 × 60 = 10080
    ''' minutes.
    ''' </summary>
    Enum UnitsPerWeekDefaults
        DaysPerWeek = 7
        HoursPerWeek = 168
        MinutesPerWeek = 10080
    End Enum

    Private Const UNITS_PER_DAY As Short = 24
    Private Const UNITS_PER_WEEK As Short = 168

    Private Const SAM_DAYS_PER_WEEK As Short = 7
    Private Const SAM_HOURS_PER_WEEK As Short = 168
    Private Const SAM_MINUTES_PER_WEEK As Short = 10080

    Private Const UNLEN As Short = 256
    Private Const GNLEN As Short = 256
    Private Const CNLEN As Short = 15

    Private Const MAXCOMMENTSZ As Short = 256

    ''' <summary>
    ''' LG_INCLUDE_INDIRECT makes the local-group query add groups held through other groups. A
    ''' MAX_PREFERRED_LENGTH of -1 lets the API size its buffer itself.
    ''' </summary>
    Private Const LG_INCLUDE_INDIRECT As Integer = &H1
    Private Const MAX_PREFERRED_LENGTH As Integer = -1

#End Region

#Region "Variables"
    ''' <summary>
    ''' Filled only by a successful Refresh. Until then its strings are Nothing and LogonHours is
    ''' unallocated.
    ''' </summary>
    Private m_UserInfo As USER_INFO_3

    Private m_UserName As String
    Private m_Server As String
    ''' <summary>
    ''' Both arrays stay Nothing until Refresh assigns them. After that, an empty list is a
    ''' zero-length array whose UBound is -1.
    ''' </summary>
    Private m_Groups() As String
    Private m_LocalGroups() As String
    Private m_IsWinNT As Boolean

#End Region

#Region "Constructors/Destructors"
    ''' <summary>
    ''' Only the platform check runs here; no account data is loaded until Refresh.
    ''' </summary>
    Public Sub New()
        m_IsWinNT = ToolsB.GetWindowsPlatform() = ToolsB.WindowsPlatformTypes.WinNT
    End Sub

#End Region


#Region "Properties"
    Public Property UserName() As String
        Get
            ' The name returned by the last successful Refresh wins. Setting UserName afterwards
            ' changes only what the next Refresh looks up, not what this getter shows until then.
            If (m_UserInfo.Name) <> "" Then
                UserName = m_UserInfo.Name
            Else
                UserName = m_UserName
            End If
        End Get
        Set(ByVal Value As String)
            m_UserName = Value
        End Set
    End Property

    Public Property Server() As String
        Get
            Server = m_Server
        End Get
        Set(ByVal Value As String)
            m_Server = Value
        End Set
    End Property

    Public ReadOnly Property GroupCount() As Integer
        Get
            ' An empty list has UBound -1, giving a count of 0.
            GroupCount = UBound(m_Groups) + 1
        End Get
    End Property

    Default Public ReadOnly Property [Group](ByVal Index As Integer) As String
        Get
            ' An index outside the array returns Nothing instead of raising.
            If Index >= LBound(m_Groups) And Index <= UBound(m_Groups) Then
                [Group] = m_Groups(Index)
            End If
        End Get
    End Property

    Public ReadOnly Property LocalGroupCount() As Integer
        Get
            LocalGroupCount = UBound(m_LocalGroups) + 1
        End Get
    End Property

    Public ReadOnly Property LocalGroup(ByVal Index As Integer) As String
        Get
            ' Same bounds check as Group, applied to the local-group list.
            If Index >= LBound(m_LocalGroups) _
                And Index <= UBound(m_LocalGroups) Then
                LocalGroup = m_LocalGroups(Index)
            End If
        End Get
    End Property


    Public ReadOnly Property Password() As Object
        Get
            ' The getter always raises, so the password read by Refresh stays inside m_UserInfo.
            Err.Raise(-2147221503, _
                "CNetUser.Password", _
                "Password property is write-only for security.")
        End Get
    End Property

    'Property Access - Read Only
    Public ReadOnly Property PasswordAge() As Integer
        Get
            PasswordAge = m_UserInfo.PasswordAge
        End Get
    End Property

    Public ReadOnly Property LastPasswordChange() As Date
        Get
            ' An age of zero or less leaves the default Date value.
            If m_UserInfo.PasswordAge > 0 Then
                ' Counted back from now. An age of 86400 gives this time yesterday.
                LastPasswordChange = DateAdd(DateInterval.Second, -m_UserInfo.PasswordAge, Now)
            End If
        End Get
    End Property

    ''' <summary>
    ''' The raw level-3 value is cast to UserPrivilegeConstants, so 0, 1 and 2 read as Guest, User
    ''' and Admin.
    ''' </summary>
    Public ReadOnly Property Privilege() As UserPrivilegeConstants
        Get
            Privilege = m_UserInfo.Privilege
        End Get
    End Property

    Public ReadOnly Property HomeDir() As String
        Get
            HomeDir = m_UserInfo.HomeDir
        End Get
    End Property

    Public ReadOnly Property Comment() As String
        Get
            Comment = m_UserInfo.Comment
        End Get
    End Property

    ''' <summary>
    ''' Raw bit field in which several UserFlags can be set at once; for example, &amp;H202 is
    ''' NormalAccount plus AccountDisabled.
    ''' </summary>
    Public ReadOnly Property Flags() As UserFlags
        Get
            Flags = m_UserInfo.Flags
        End Get
    End Property

    Public ReadOnly Property ScriptPath() As String
        Get
            ScriptPath = m_UserInfo.ScriptPath
        End Get
    End Property

    ''' <summary>
    ''' Bit field of AuthenticationFlags; for example, &amp;H5 reads as PrintOperator plus
    ''' ServerOperator.
    ''' </summary>
    Public ReadOnly Property AuthFlags() As AuthenticationFlags
        Get
            AuthFlags = m_UserInfo.AuthFlags
        End Get
    End Property

    Public ReadOnly Property FullName() As String
        Get
            FullName = m_UserInfo.FullName
        End Get
    End Property

    Public ReadOnly Property UserComment() As String
        Get
            UserComment = m_UserInfo.UserComment
        End Get
    End Property

    Public ReadOnly Property Parms() As String
        Get
            Parms = m_UserInfo.Parms
        End Get
    End Property

    Public ReadOnly Property Workstations() As String
        Get
            Workstations = m_UserInfo.Workstations
        End Get
    End Property

    Public ReadOnly Property LastLogon() As Integer
        Get
            LastLogon = m_UserInfo.LastLogon
        End Get
    End Property

    Public ReadOnly Property LastLogoff() As Integer
        Get
            LastLogoff = m_UserInfo.LastLogoff
        End Get
    End Property

    Public ReadOnly Property LastLogonDate() As Date
        Get
            ' Built from the raw LastLogon value through NetTimeToVbTime and DoubleToDate, so it
            ' changes only when Refresh reloads the record.
            Return DoubleToDate(NetTimeToVbTime(m_UserInfo.LastLogon))
        End Get
    End Property

    Public ReadOnly Property LastLogoffDate() As Date
        Get
            Return DoubleToDate(NetTimeToVbTime(m_UserInfo.LastLogoff))
        End Get
    End Property


    Public ReadOnly Property AcctExpires() As Integer
        Get
            AcctExpires = m_UserInfo.AcctExpires
        End Get
    End Property


    Public ReadOnly Property AcctExpiresDate() As Date
        Get
            Return DoubleToDate(NetTimeToVbTime(m_UserInfo.AcctExpires))
        End Get
    End Property

    Public ReadOnly Property MaxStorage() As Integer
        Get
            MaxStorage = m_UserInfo.MaxStorage
        End Get
    End Property

    Public ReadOnly Property UnitsPerWeek() As UnitsPerWeekDefaults
        Get
            UnitsPerWeek = m_UserInfo.UnitsPerWeek
        End Get
    End Property

    Public ReadOnly Property LogonHours(ByVal Index As Integer) As Byte
        Get
            ' Indices 0 to 20 match the 21 bytes copied by Refresh; any other index returns 0.
            If Index >= 0 _
                And Index <= 20 _
                    Then LogonHours = _
                        m_UserInfo.LogonHours(Index)
        End Get
    End Property

    Public ReadOnly Property BadPasswordCount() As Integer
        Get
            BadPasswordCount = m_UserInfo.BadPwCount
        End Get
    End Property

    Public ReadOnly Property NumLogons() As Integer
        Get
            NumLogons = m_UserInfo.NumLogons
        End Get
    End Property

    Public ReadOnly Property LogonServer() As String
        Get
            LogonServer = m_UserInfo.LogonServer
        End Get
    End Property

    Public ReadOnly Property CountryCode() As Integer
        Get
            CountryCode = m_UserInfo.CountryCode
        End Get
    End Property

    Public ReadOnly Property CodePage() As Integer
        Get
            CodePage = m_UserInfo.CodePage
        End Get
    End Property

    Public ReadOnly Property UserID() As Integer
        Get
            UserID = m_UserInfo.UserID
        End Get
    End Property

    Public ReadOnly Property PrimaryGroupID() As Integer
        Get
            PrimaryGroupID = m_UserInfo.PrimaryGroupID
        End Get
    End Property

    Public ReadOnly Property Profile() As String
        Get
            Profile = m_UserInfo.Profile
        End Get
    End Property

    Public ReadOnly Property HomeDirDrive() As String
        Get
            HomeDirDrive = m_UserInfo.HomeDirDrive
        End Get
    End Property

    Public ReadOnly Property PasswordExpired() As Boolean
        Get
            PasswordExpired = m_UserInfo.PasswordExpired
        End Get
    End Property

#End Region


#Region "Methods"

    Public Enum UserPrivilegeConstants
        Guest = 0
        User = 1
        Admin = 2
    End Enum


    Public Enum UserFlags
        LogonScriptExecuted = &H1
        AccountDisabled = &H2
        HomedirRequired = &H8
        LockedOut = &H10
        NoPasswordRequired = &H20
        CannotChangePassword = &H40
        EncryptedTextPasswordAllowed = &H80
        NormalAccount = &H200
        PasswordNotExpiring = &H10000
        SmartcardRequired = &H40000
        TrustedAccount = &H80000
        SensitiveAccount = &H100000
        UseDESKeyOnly = &H200000
        KerberosPreauthNotRequired = &H400000
    End Enum


    Enum AuthenticationFlags
        PrintOperator = &H1
        CommunicationsOperator = &H2
        ServerOperator = &H4
        AccountsOperator = &H8
    End Enum

    ''' <summary>
    ''' Loads the account named by m_UserName from m_Server, or from the local machine when Server
    ''' is empty. Returns True only when NetUserGetInfo succeeds. A failed call returns False and
    ''' keeps the values cached by any earlier Refresh.
    ''' </summary>
    Public Function Refresh() As Boolean

        'Get uni user info
        Dim Var As Integer
        Dim Ret As Integer
        Dim tmpUName As String = m_UserName & NullChar
        Dim UServer As String = ""

        ' The local branch passes 0 and the unchanged m_UserName. The remote branch uses the copy
        ' with NullChar appended.
        If m_Server = "" Then
            Ret = NetUserGetInfo _
             (0, _
             m_UserName, _
             3, _
             Var)
        Else

            ' Only two BkSlash at the very start count as already prefixed. "HOST" becomes BkSlash
            ' & BkSlash & "HOST" & NullChar, while a name that starts with them gets only NullChar
            ' added.
            If InStr(m_Server, BkSlash & BkSlash) = 1 Then
                UServer = m_Server & NullChar
            Else
                UServer = BkSlash & BkSlash & m_Server & NullChar
            End If
            Ret = NetUserGetInfo _
         (UServer, _
         tmpUName, _
         3, _
         Var)
        End If

        ' NetUserGetInfo returns 0 on success and leaves Var pointing at a buffer it allocated.
        If Ret = NERR_Success Then
            'Set info
            Dim tmpUserInfo As USER_INFO_3_API
            ' The raw level-3 record is copied out of the API buffer. Its string members are
            ' addresses that PointerToString reads below, so every read has to finish before the
            ' buffer is freed at the end.
            CopyMemory(tmpUserInfo, Var, Len(tmpUserInfo))

            m_UserInfo.Initialize()

            m_UserInfo.Name = PointerToString _
                (tmpUserInfo.Name, True)
            m_UserInfo.Password = PointerToString _
                (tmpUserInfo.Password, True)
            ' Numeric members copy across directly; string members go through PointerToString.
            m_UserInfo.PasswordAge = tmpUserInfo.PasswordAge
            m_UserInfo.Privilege = tmpUserInfo.Privilege
            m_UserInfo.HomeDir = PointerToString _
                (tmpUserInfo.HomeDir, True)
            m_UserInfo.Comment = PointerToString _
                (tmpUserInfo.Comment, True)
            m_UserInfo.Flags = tmpUserInfo.Flags
            m_UserInfo.ScriptPath = PointerToString _
                (tmpUserInfo.ScriptPath, True)
            m_UserInfo.AuthFlags = tmpUserInfo.AuthFlags
            m_UserInfo.FullName = PointerToString _
                (tmpUserInfo.FullName, True)
            m_UserInfo.UserComment = PointerToString _
                (tmpUserInfo.UserComment, True)
            m_UserInfo.Parms = PointerToString _
                (tmpUserInfo.Parms, True)
            m_UserInfo.Workstations = PointerToString _
                (tmpUserInfo.Workstations, True)
            m_UserInfo.LastLogon = tmpUserInfo.LastLogon
            m_UserInfo.LastLogoff = tmpUserInfo.LastLogoff
            m_UserInfo.AcctExpires = tmpUserInfo.AcctExpires
            m_UserInfo.MaxStorage = tmpUserInfo.MaxStorage
            m_UserInfo.UnitsPerWeek = tmpUserInfo.UnitsPerWeek
            ' Copies 21 bytes from the address in the record's LogonHours member into the array
            ' Initialize allocated, starting at element 0.
            CopyMemory(m_UserInfo.LogonHours(0), tmpUserInfo.LogonHours, 21)

            m_UserInfo.BadPwCount = tmpUserInfo.BadPwCount
            m_UserInfo.NumLogons = tmpUserInfo.NumLogons
            m_UserInfo.LogonServer = PointerToString _
                (tmpUserInfo.LogonServer, True)
            m_UserInfo.CountryCode = tmpUserInfo.CountryCode
            m_UserInfo.CodePage = tmpUserInfo.CodePage
            m_UserInfo.UserID = tmpUserInfo.UserID
            m_UserInfo.PrimaryGroupID = tmpUserInfo.PrimaryGroupID
            m_UserInfo.Profile = PointerToString _
                (tmpUserInfo.Profile, True)
            m_UserInfo.HomeDirDrive = PointerToString _
                (tmpUserInfo.HomeDirDrive, True)
            ' Any nonzero value from the API counts as expired.
            m_UserInfo.PasswordExpired = tmpUserInfo.PasswordExpired <> 0

            ' UServer is empty for the local machine.
            m_Groups = GetGroupNames(UServer, tmpUName, False)
            ' Both group lookups reuse the same server and name strings. A failed lookup gives an
            ' empty list without affecting Refresh's result.
            m_LocalGroups = GetGroupNames(UServer, tmpUName, True)

            Refresh = True
        End If
        ' The buffer is freed whether or not the call succeeded, and only after every field has
        ' been copied out of it.
        If Var <> 0 Then NetAPIBufferFree(Var)
    End Function

    ''' <summary>
    ''' Reads the account's level-0 group names, an array of string addresses, from
    ''' NetUserGetLocalGroups (indirect memberships included) or NetUserGetGroups. A failed call
    ''' gives an empty list.
    ''' </summary>
    Private Function GetGroupNames(ByVal UServer As String, ByVal UName As String, ByVal LocalGroups As Boolean) As String()
        Dim Var As Integer
        Dim Ret As Integer
        Dim EntriesRead As Integer
        Dim TotalEntries As Integer
        ' Bounds of -1 make a zero-length array, which is the result whenever the API call fails.
        Dim Names(-1) As String

        If LocalGroups Then
            Ret = NetUserGetLocalGroups(UServer, UName, 0, LG_INCLUDE_INDIRECT, Var, MAX_PREFERRED_LENGTH, EntriesRead, TotalEntries)
        Else
            Ret = NetUserGetGroups(UServer, UName, 0, Var, MAX_PREFERRED_LENGTH, EntriesRead, TotalEntries)
        End If

        ' Only a successful call fills the list. EntriesRead tells how many addresses the buffer
        ' holds.
        If Ret = NERR_Success Then
            Dim NameAddress(3) As Byte
            Dim i As Integer
            ' An EntriesRead of 0 gives Names(-1), again an empty list.
            ReDim Names(EntriesRead - 1)
            For i = 0 To EntriesRead - 1
                ' Each entry is a 4-byte address, so entry i sits at Var + i * 4; the third name
                ' (i = 2) is read from Var + 8.
                CopyMemory(NameAddress(0), Var + i * 4, 4)
                Names(i) = PointerToString(BitConverter.ToInt32(NameAddress, 0), True)
            Next
        End If
        ' Freed after every name has been copied into a managed string.
        If Var <> 0 Then NetAPIBufferFree(Var)
        Return Names
    End Function


#End Region

End Class
