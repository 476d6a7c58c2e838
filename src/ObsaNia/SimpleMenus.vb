' Builds a Win32 popup menu item by item through the user32 menu calls and shows it with
' TrackPopupMenuEx, returning the key string of the chosen item. Each item gets a command ID one
' above the current mIndex, and mItemKeys, a 1-based Collection, holds the key at that same index,
' so the ID the menu returns maps straight to a key. Separators and items that open a submenu
' store empty keys to keep this alignment. Submenus are built in place: BeginSubmenu removes the
' last item and sends later Add calls to a child menu, until CompleteSubmenu re-adds that item
' with the child attached and renumbers the child's IDs into this menu's range.
Option Explicit On
Option Strict On

Public Class SimplePopupMenu
    Private hMenu As Integer
    Private mItemKeys As Collection
    Private mIndex As Integer
    ''' <summary>
    ''' Pending column break type (MFT_MENUBARBREAK or MFT_MENUBREAK) for the next item added; 0
    ''' when no break is pending.
    ''' </summary>
    Private mVBar As Integer

    ''' <summary>
    ''' While True, every Add and BeginSubmenu call is passed on to mSubmenu, the child menu being
    ''' built.
    ''' </summary>
    Private mRedirectToSubmenu As Boolean
    Private mSubmenu As SimplePopupMenu
    Private mPreservedSubmenus As Collection

    Private mBackColor As Drawing.Color = Drawing.SystemColors.Menu
    Private mAutoDismiss As Boolean
    Private mMaxHeight As Integer

    ''' <summary>
    ''' The enum values are TrackPopupMenuEx alignment flags and are ORed straight into its flags;
    ''' in AccessButtons, 2 is TPM_RIGHTBUTTON, which lets either mouse button pick an item.
    ''' </summary>
    Public Enum VerticalAlignment As Integer
        spmvaTop = 0
        spmvaCenter = 16
        spmvaBottom = 32
    End Enum
    Public Enum HorizontalAlignment As Integer
        spmhaLeft = 0
        spmhaCenter = 4
        spmhaRight = 8
    End Enum
    Public Enum AccessButtons As Integer
        spmabLeft = 0
        spmvaAny = 2
    End Enum

    ''' <summary>
    ''' Holds the GDI bitmap handles made from Bitmap arguments; handles passed in as hBitmap are
    ''' not recorded here.
    ''' </summary>
    Private mBitmapHandles As New ArrayList
    Public Sub New()
        hMenu = CreatePopupMenu()
        mItemKeys = New Collection
        mPreservedSubmenus = New Collection
    End Sub


    Public Function AddMenuItem(ByVal Key As String, Optional ByVal Caption As String = "", Optional ByVal ItemBitmap As System.Drawing.Bitmap = Nothing, Optional ByVal [Enabled] As Boolean = True, Optional ByVal DefaultEntry As Boolean = False, Optional ByVal [Checked] As Boolean = False, Optional ByRef Submenu As SimplePopupMenu = Nothing, Optional ByVal hBitmap As Integer = 0, Optional ByVal HelpText As String = "") As Boolean
        Dim Success As Boolean
        ' While a submenu is open, all arguments go to the child unchanged, so keys are stored in
        ' the child's collection first.
        If mRedirectToSubmenu Then
            Return mSubmenu.AddMenuItem(Key, Caption, ItemBitmap, [Enabled], DefaultEntry, [Checked], Submenu, hBitmap, HelpText)
        End If
        If hMenu = 0 Then
            Throw New PopupMenuExcption("Unable to initialize menu.")
        ElseIf (Caption = "" And ItemBitmap Is Nothing) And (hBitmap = 0) Then
            Throw New PopupMenuExcption("Menu entry must have either caption or bitmap.")
        End If

        Dim mii As MENUITEMINFO
        Dim saveFlags As Integer

        ' cch counts the appended null character, so a 4-character caption gives 5.
        mii.cbSize = Len(mii)
        If Caption <> "" Then
            saveFlags = saveFlags Or MIIM_STRING
            mii.dwTypeData = Caption & vbNullChar
            mii.cch = Len(mii.dwTypeData)
        End If
        If Not ItemBitmap Is Nothing Then
            saveFlags = saveFlags Or MIIM_BITMAP
            ' GetHbitmap fills transparent areas with mBackColor, so BackColor must be set before
            ' adding any items that should match the menu background.
            mii.hBitmap = ItemBitmap.GetHbitmap(mBackColor).ToInt32()
            If mii.hBitmap <> 0 Then mBitmapHandles.Add(mii.hBitmap)
        ElseIf hBitmap <> 0 Then
            saveFlags = saveFlags Or MIIM_BITMAP
            mii.hBitmap = hBitmap
        End If
        If [Enabled] = True Then
            mii.fState = mii.fState Or MFS_ENABLED
        Else
            mii.fState = mii.fState Or MFS_DISABLED Or MFS_GRAYED
        End If
        If [Checked] = True Then
            mii.fState = mii.fState Or MFS_CHECKED
        Else
            mii.fState = mii.fState Or MFS_UNCHECKED
        End If
        If DefaultEntry = True Then
            mii.fState = mii.fState Or MFS_DEFAULT
        End If
        saveFlags = saveFlags Or MIIM_STATE

        ' A bar queued by AddVerticalBar becomes this item's column break and is then cleared, so
        ' each bar affects exactly one item.
        If mVBar <> 0 Then
            saveFlags = saveFlags Or MIIM_FTYPE
            mii.fType = mii.fType Or mVBar
            mVBar = 0
        End If
        ' The child's IDs are renumbered into this menu's range before the child is attached,
        ' which advances mIndex. For example, with 2 items here and a 3-item child, the child's
        ' items become IDs 3, 4 and 5, and this item gets ID 6.
        If Not Submenu Is Nothing Then
            Dim SHMenu As Integer = Submenu.Handle
            If SHMenu <> 0 Then
                ReindexSubmenu(SHMenu, Submenu)
                mii.hSubmenu = SHMenu
                saveFlags = saveFlags Or MIIM_SUBMENU
            Else
                Throw New PopupMenuExcption("Invalid submenu.")
            End If
        End If

        saveFlags = saveFlags Or MIIM_ID
        mii.wID = mIndex + 1    'items are 1-based
        mLI_MenuID = mii.wID
        mii.fMask = saveFlags

        ' The third argument 1 inserts by position, and position mIndex places the item after
        ' those already added.
        Dim R As Integer = InsertMenuItem(hMenu, mIndex, 1, mii)
        If R = 0 Then
            Err.Raise(vbObjectError, "SimplePopupMenu", "Unable to add menu item.")
        Else
            ' The last item's settings are saved so that BeginSubmenu can delete it and
            ' CompleteSubmenu can add it again with a child.
            mIndex += 1
            mItemKeys.Add(Key)
            Success = True
            mLI_Key = Key
            mLI_Caption = Caption
            mLI_ItemBitmap = ItemBitmap
            mLI_hBitmap = hBitmap
            mLI_Enabled = [Enabled]
            mLI_DefaultEntry = DefaultEntry
            mLI_Checked = [Checked]
            mLI_HasSubmenu = (Not Submenu Is Nothing)
            mLI_VBar = mii.fType
        End If
        Return Success
    End Function
    Friend ReadOnly Property Handle() As Integer    'used into submenus
        Get
            ' An empty menu yields 0, which AddMenuItem rejects as an invalid submenu.
            If mIndex > 0 Then Return hMenu
        End Get
    End Property
    Friend ReadOnly Property HasOpenSubmenu() As Boolean
        Get
            Return mRedirectToSubmenu
        End Get
    End Property
    ''' <summary>
    ''' Index is a command ID, which matches the 1-based key index.
    ''' </summary>
    Default Friend ReadOnly Property ItemKey(ByVal Index As Integer) As String  'used while resolving nested submenus
        Get
            Return CStr(mItemKeys(Index))
        End Get
    End Property
    Public ReadOnly Property ItemCount() As Integer
        Get
            Return mIndex
        End Get
    End Property

    Public Function AddSeparator() As Boolean
        If mRedirectToSubmenu Then Return mSubmenu.AddSeparator()
        AddSeparator = False
        If hMenu = 0 Then
            Throw New PopupMenuExcption("Unable to initialize menu.")
        Else
            Dim mii As MENUITEMINFO
            mii.cbSize = Len(mii)
            mii.fType = MFT_SEPARATOR
            mii.fMask = MIIM_TYPE
            Dim R As Integer = InsertMenuItem(hMenu, mIndex, 1, mii)
            ' A separator gets no ID and an empty key, and it sets mLI_MenuID to 0 so that
            ' BeginSubmenu cannot attach a child to it.
            If R <> 0 Then
                mIndex += 1
                mItemKeys.Add("")
                AddSeparator = True
                mLI_MenuID = 0
            End If
        End If
    End Function
    Public Function AddVerticalBar(Optional ByVal Visible As Boolean = True) As Boolean
        If mRedirectToSubmenu Then Return mSubmenu.AddVerticalBar(Visible)
        If hMenu = 0 Then
            Throw New PopupMenuExcption("Unable to initialize menu.")
        ElseIf mIndex = 0 Then
            Throw New PopupMenuExcption("Insert a menu item before inserting bars.")
        End If
        If mVBar <> 0 Then Throw New PopupMenuExcption("At least one menu item must be placed between two bars.")

        ' MFT_MENUBARBREAK starts a new column with a dividing line; MFT_MENUBREAK starts one
        ' without a line.
        If Visible Then
            mVBar = MFT_MENUBARBREAK
        Else
            mVBar = MFT_MENUBREAK
        End If
        Return True
    End Function

    Public Property BackColor() As Drawing.Color
        Get
            Return mBackColor
        End Get
        Set(ByVal Value As Drawing.Color)
            mBackColor = Value
        End Set
    End Property
    Public Property MaxHeight() As Integer
        Get
            Return mMaxHeight
        End Get
        Set(ByVal Value As Integer)
            mMaxHeight = Value
        End Set
    End Property
    Public Property AutoDismiss() As Boolean
        Get
            Return mAutoDismiss
        End Get
        Set(ByVal Value As Boolean)
            mAutoDismiss = Value
        End Set
    End Property
    Public Function Display(ByVal OwnerHwnd As IntPtr, Optional ByVal x As Integer = -1, Optional ByVal y As Integer = -1, Optional ByVal HAlign As HorizontalAlignment = HorizontalAlignment.spmhaLeft, Optional ByVal VAlign As VerticalAlignment = VerticalAlignment.spmvaTop, Optional ByVal Button As AccessButtons = AccessButtons.spmabLeft, Optional ByVal Instant As Boolean = False) As String
        If hMenu = 0 Then
            Throw New PopupMenuExcption("Unable to initialize menu.")
        ElseIf mIndex = 0 Then
            Throw New PopupMenuExcption("Menu needs to have at least one item.")
        ElseIf mRedirectToSubmenu = True Then
            Throw New PopupMenuExcption("Complete open submenu first (call CompleteSubmenu).")
        End If

        Dim mi2 As MENUINFO
        Dim hBr As Integer
        ' Only settings changed from their defaults are written, and MIM_APPLYTOSUBMENUS passes
        ' them on to every nested submenu.
        If Not mBackColor.Equals(Drawing.SystemColors.Menu) Then
            mi2.fMask = mi2.fMask Or MIM_BACKGROUND Or MIM_APPLYTOSUBMENUS
            hBr = CreateSolidBrush(Drawing.ColorTranslator.ToWin32(mBackColor))
            mi2.hbrBack = hBr
        End If
        If mAutoDismiss = True Then
            mi2.fMask = mi2.fMask Or MIM_STYLE Or MIM_APPLYTOSUBMENUS
            mi2.dwStyle = mi2.dwStyle Or MNS_AUTODISMISS
        End If
        If mMaxHeight > 0 Then
            mi2.fMask = mi2.fMask Or MIM_MAXHEIGHT Or MIM_APPLYTOSUBMENUS
            mi2.cyMax = mMaxHeight
        End If
        If mBackColor.Equals(Drawing.SystemColors.Menu) = False Or mAutoDismiss = True Or mMaxHeight > 0 Then
            mi2.cbSize = Len(mi2)
            SetMenuInfo(hMenu, mi2)
        End If

        Dim TPMFlags As Integer
        TPMFlags = TPMFlags Or HAlign
        TPMFlags = TPMFlags Or VAlign
        TPMFlags = TPMFlags Or Button
        ' TPM_RETURNCMD makes the call return the chosen item's ID, or 0 when the menu is
        ' dismissed, and TPM_NONOTIFY stops it posting WM_COMMAND to the owner window.
        TPMFlags = TPMFlags Or TPM_NONOTIFY Or TPM_RETURNCMD
        If Instant = True Then TPMFlags = TPMFlags Or TPM_NOANIMATION

        ' The default -1 coordinates, or any negative one, send both values to
        ' ToolsB.GetMouseCursorPos before the menu is shown.
        If x < 0 Or y < 0 Then ToolsB.GetMouseCursorPos(x, y)

        Dim R As Integer = TrackPopupMenuEx(hMenu, TPMFlags, x, y, OwnerHwnd.ToInt32, 0)

        ' The brush is needed only while the menu is tracked, so it is deleted as soon as
        ' TrackPopupMenuEx returns.
        If Not mBackColor.Equals(Drawing.SystemColors.Menu) Then DeleteObject(hBr)

        ' A dismissed menu returns Nothing.
        If R = 0 Then
            Exit Function
        End If
        On Error Resume Next
        ' The returned ID is the 1-based index of its key, so ID 6 returns the sixth key stored.
        Display = CStr(mItemKeys(R))
        On Error GoTo 0
    End Function

    ''' <summary>
    ''' Gives each item of hSubmenu, and of any submenus nested in it, the next ID after mIndex, and
    ''' appends its key looked up in Submenu, so that one TrackPopupMenuEx result can name an item
    ''' at any depth. Nested children are walked before their parent item, and every item advances
    ''' mIndex.
    ''' </summary>
    Private Sub ReindexSubmenu(ByVal hSubmenu As Integer, ByRef Submenu As SimplePopupMenu)
        Dim miiCount As Integer = GetMenuItemCount(hSubmenu)
        ' GetMenuItemCount returns -1 on failure.
        If miiCount < 0 Then Exit Sub
        ' Sized miiCount + 1 so slots 1 to miiCount can hold the old IDs; these are read before
        ' any ID changes because Submenu.ItemKey needs the child's own numbering.
        Dim SubmenuItems(miiCount) As Integer
        Dim I As Integer
        For I = 1 To miiCount
            SubmenuItems(I) = GetMenuItemID(hSubmenu, I - 1)
        Next I

        For I = 1 To miiCount
            Dim hSM As Integer = GetSubMenu(hSubmenu, I - 1)
            If hSM <> 0 Then ReindexSubmenu(hSM, Submenu)
            ' GetMenuItemID gives 0 for separators and -1 for items that open a submenu, and these
            ' items get an empty key to keep keys aligned with IDs.
            If SubmenuItems(I) > 0 Then
                Dim InfoSubmenu As MENUITEMINFO
                InfoSubmenu.cbSize = Len(InfoSubmenu)
                InfoSubmenu.wID = mIndex + 1
                InfoSubmenu.fMask = MIIM_ID
                Dim R As Integer = SetMenuItemInfo(hSubmenu, I - 1, 1, InfoSubmenu)
                If R <> 0 Then mItemKeys.Add(Submenu.ItemKey(SubmenuItems(I)))
            Else
                mItemKeys.Add("")
            End If
            mIndex += 1
        Next I
    End Sub

    ''' <summary>
    ''' Settings of the last item added, kept so that BeginSubmenu can remove it and CompleteSubmenu
    ''' can rebuild it with a submenu.
    ''' </summary>
    Private mLI_MenuID As Integer   'last item
    Private mLI_Key As String
    Private mLI_Caption As String
    Private mLI_ItemBitmap As Image
    Private mLI_hBitmap As Integer
    Private mLI_Enabled As Boolean
    Private mLI_DefaultEntry As Boolean
    Private mLI_Checked As Boolean
    Private mLI_HasSubmenu As Boolean
    Private mLI_VBar As Integer

    ''' <summary>
    ''' Turns the last added item into a submenu holder. Call it after an AddMenuItem with a key,
    ''' add the child's items, then call CompleteSubmenu. Nesting is allowed, and an open child
    ''' receives the call.
    ''' </summary>
    Public Sub BeginSubmenu()
        If mRedirectToSubmenu Then
            mSubmenu.BeginSubmenu()
        ElseIf hMenu = 0 Then
            Err.Raise(vbObjectError, "SimplePopupMenu", "Unable to initialize menu.")
        ElseIf mIndex = 0 Then
            Err.Raise(vbObjectError, "SimplePopupMenu", "Must insert a menu item first.")
        ElseIf mVBar <> 0 Then
            Err.Raise(vbObjectError, "SimplePopupMenu", "Cannot call BeginSubmenu after AddVerticalBar.")
        ElseIf mLI_Key = "" Then
            Err.Raise(vbObjectError, "SimplePopupMenu", "Cannot insert submenu after seperator/item without key.")
        ElseIf mLI_HasSubmenu = True Then
            Err.Raise(vbObjectError, "SimplePopupMenu", "Last menu item already has a submenu.")
        ElseIf mLI_MenuID = 0 Then
            Err.Raise(vbObjectError, "SimplePopupMenu", "Cannot insert submenu after seperator/item without ID.")
        Else
            Dim R As Integer
            ' MF_BYCOMMAND selects the item by command ID, not by position.
            R = DeleteMenu(hMenu, mLI_MenuID, MF_BYCOMMAND)
            If R = 0 Then
                Err.Raise(vbObjectError, "SimplePopupMenu", "Error adding submenu while removing last item.")
            Else
                ' Removing the last key and stepping mIndex back lets CompleteSubmenu re-add the
                ' item after the child's renumbered IDs.
                mItemKeys.Remove(mItemKeys.Count)
                mIndex -= 1
                mRedirectToSubmenu = True
                mSubmenu = New SimplePopupMenu
            End If
        End If
    End Sub

    ''' <summary>
    ''' Closes the deepest open submenu, one level per call.
    ''' </summary>
    Public Sub CompleteSubmenu()
        If mRedirectToSubmenu Then
            If mSubmenu.HasOpenSubmenu Then
                mSubmenu.CompleteSubmenu()
            Else
                ' The flag must be cleared before AddMenuItem, or the re-added item would be
                ' passed on into the child itself.
                mRedirectToSubmenu = False
                ' The re-added item takes back the column break it had.
                mVBar = mLI_VBar
                AddMenuItem(mLI_Key, mLI_Caption, CType(mLI_ItemBitmap, Drawing.Bitmap), mLI_Enabled, mLI_DefaultEntry, mLI_Checked, mSubmenu, mLI_hBitmap)
                ' The finished child object stays referenced by this menu after mSubmenu is
                ' cleared.
                mPreservedSubmenus.Add(mSubmenu)
                mSubmenu = Nothing
                mLI_ItemBitmap = Nothing
            End If
        Else
            Err.Raise(vbObjectError, "SimplePopupMenu", "No submenu in production.")
        End If
    End Sub
End Class

Public Class PopupMenuExcption
    Inherits System.ApplicationException
    Public Sub New(ByVal Msg As String)
        MyBase.New(Msg)
    End Sub
End Class
