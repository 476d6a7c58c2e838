' Declares the Win32 entry points, constants and structures through which the program drives
' windows, menus, list-view custom draw and tooltips. Declares without a charset keyword marshal
' strings as ANSI, which matches the A-suffixed aliases. Every handle and pointer is held in a
' 32-bit Integer, so the structures follow the 32-bit layouts. Structures are passed ByRef, and
' any with a cbSize or dwSize field needs that field set to its byte size before the call. A
' WM_NOTIFY lParam points to a block that starts with an NMHDR, and its code field, such as
' NM_CUSTOMDRAW or a TTN_ value, decides which larger structure follows.
Option Strict Off 
Option Explicit On
Module ModDeclaresE

    ''' <summary>
    ''' Property names for SetProp, GetProp and RemoveProp. A value stored under a name on a window
    ''' stays until RemoveProp takes it off, so each SetProp needs a matching RemoveProp before the
    ''' window is destroyed.
    ''' </summary>
    Public Const PROP As String = "OLDPROC"
    Public Const OBJPROP As String = "cTTOBJ" 'Used for Storing pointer to control class.

    ''' <summary>
    ''' RtlMoveMemory copies nCount bytes from the source address to the destination and allows the
    ''' two ranges to overlap. ByRef Integer on both sides passes the addresses of two variables, so
    ''' nCount must not exceed 4 here.
    ''' </summary>
    Public Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByRef lpDest As Integer, ByRef lpSource As Integer, ByVal nCount As Integer)
    ''' <summary>
    ''' These copy nCount bytes from the address lpSource into a string buffer, a byte or a
    ''' structure.
    ''' </summary>
    Public Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByVal lpDest As String, ByVal lpSource As Integer, ByVal nCount As Integer)
    Public Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByRef lpDest As Byte, ByVal lpSource As Integer, ByVal nCount As Integer)
    Public Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByRef lpDest As USER_INFO_3_API, ByVal lpSource As Integer, ByVal nCount As Integer)
    ''' <summary>
    ''' Same entry point as CopyMemory under another name. LOWORD in ModToolsE calls it with a
    ''' length of 2 to copy only the low two bytes.
    ''' </summary>
    Public Declare Sub MoveMemory Lib "kernel32" Alias "RtlMoveMemory" (ByRef pDest As Integer, ByRef pSource As Integer, ByVal dwLength As Integer)

    ' UNTESTED below here
    Public Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Short, ByVal lParam As Integer) As Integer

    Public Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    ''' <summary>
    ''' The String overload passes lParam as a pointer to an ANSI copy of the text, for messages
    ''' such as TTM_SETTITLE whose lParam is a string.
    ''' </summary>
    Public Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As String) As Integer

    ''' <summary>
    ''' Returns the object that was selected before. That object must be selected back before the
    ''' new one is deleted with DeleteObject.
    ''' </summary>
    Public Declare Function SelectObject Lib "gdi32" (ByVal hdc As Integer, ByVal hObject As Integer) As Integer

    Public Declare Function GetProp Lib "user32" Alias "GetPropA" (ByVal hwnd As Integer, ByVal lpString As String) As Integer
    Public Declare Function SetProp Lib "user32" Alias "SetPropA" (ByVal hwnd As Integer, ByVal lpString As String, ByVal hData As Integer) As Integer
    Public Declare Function RemoveProp Lib "user32" Alias "RemovePropA" (ByVal hwnd As Integer, ByVal lpString As String) As Integer

    ''' <summary>
    ''' crColor is a COLORREF laid out as &amp;H00BBGGRR, so &amp;HFF is pure red and &amp;HFF0000
    ''' is pure blue. The brush lives until DeleteObject frees it.
    ''' </summary>
    Public Declare Function CreateSolidBrush Lib "gdi32" (ByVal crColor As Integer) As Integer
    Public Declare Function DeleteObject Lib "gdi32" (ByVal hObject As Integer) As Integer

    Public Structure InitCommonControlsEx
        ''' <summary>
        ''' dwSize must be 8, two 4-byte Integers. dwICC takes ICC_ flags combined with Or, for
        ''' example ICC_LISTVIEW_CLASSES Or ICC_BAR_CLASSES = &amp;H5.
        ''' </summary>
        Dim dwSize As Integer '  size of this structure
        Dim dwICC As Integer  '  flags indicating which classes to be initialized
    End Structure
    '
    Public Declare Function InitCommonControlsEx_Renamed Lib "comctl32.dll" Alias "InitCommonControlsEx" (ByRef LPINITCOMMONCONTROLSEX As InitCommonControlsEx) As Boolean
    ''' <summary>
    ''' The Ex call below the structure has the _Renamed suffix because the structure already uses
    ''' its name. Either call registers common control classes, which must happen before
    ''' CreateWindowEx is given TOOLTIPS_CLASS.
    ''' </summary>
    Public Declare Function InitCommonControls Lib "comctl32.dll" () As Boolean
    '
    Public Declare Function CreateWindowEx Lib "user32" Alias "CreateWindowExA" (ByVal dwExStyle As Integer, ByVal lpClassName As String, ByVal lpWindowName As String, ByVal dwStyle As Integer, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hWndParent As Integer, ByVal hMenu As Integer, ByVal hInstance As Integer, ByVal lpParam As Integer) As Integer
    ''' <summary>
    ''' CreateWindowEx above returns 0 on failure; otherwise DestroyWindow must later release the
    ''' handle it returns. Position and size may be CW_USEDEFAULT.
    ''' </summary>
    Public Declare Function DestroyWindow Lib "user32" (ByVal hwnd As Integer) As Integer

    Public Structure NMHDR
        ''' <summary>
        ''' hwndFrom is the sending control, idFrom is its identifier, and code is the notification,
        ''' for example -12 for NM_CUSTOMDRAW or -520 for TTN_GETDISPINFO.
        ''' </summary>
        Dim hwndFrom As Integer
        Dim idFrom As Integer
        Dim code As Integer 'NMHDR Alignment code varies with different platforms!
    End Structure
    '
    Public Structure POINTAPI
        Dim x As Integer
        Dim y As Integer
    End Structure
    '
    Public Structure RECT
        ''' <summary>
        ''' Four 4-byte edges, 16 bytes in all. Width is Right_Renamed minus Left_Renamed, so edges
        ''' of 10 and 110 give 100.
        ''' </summary>
        Dim Left_Renamed As Integer
        Dim Top As Integer
        Dim Right_Renamed As Integer
        Dim Bottom As Integer
    End Structure
    '
    Public Const GWL_WNDPROC As Short = (-4)
    ''' <summary>
    ''' SetWindowLong with GWL_WNDPROC returns the previous window procedure. A replacement
    ''' procedure forwards messages it does not handle to that value through CallWindowProc, and
    ''' putting the same value back with SetWindowLong undoes the swap.
    ''' </summary>
    Public Declare Function CallWindowProc Lib "user32" Alias "CallWindowProcA" (ByVal lpPrevWndFunc As Integer, ByVal hwnd As Integer, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    Public Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
    Public Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer) As Integer


    ''' <summary>
    ''' A popup menu that is not attached to a window must be freed with DestroyMenu, which also
    ''' destroys its submenus.
    ''' </summary>
    Public Declare Function CreatePopupMenu Lib "user32" () As Integer
    Public Declare Function AppendMenu Lib "user32" Alias "AppendMenuA" (ByVal hMenu As Integer, ByVal wFlags As Integer, ByVal wIDNewItem As Integer, ByVal lpNewItem As String) As Integer
    Public Declare Function CheckMenuItem Lib "user32" (ByVal hMenu As Integer, ByVal wIDCheckItem As Integer, ByVal wCheck As Integer) As Integer
    ''' <summary>
    ''' DeleteMenu destroys an item's submenu, while RemoveMenu only detaches it and leaves the
    ''' handle valid. nPosition is an item id with MF_BYCOMMAND and a zero-based index with
    ''' MF_BYPOSITION.
    ''' </summary>
    Public Declare Function DeleteMenu Lib "user32" (ByVal hMenu As Integer, ByVal nPosition As Integer, ByVal wFlags As Integer) As Integer
    Public Declare Function DestroyMenu Lib "user32" (ByVal hMenu As Integer) As Integer
    Public Declare Function EnableMenuItem Lib "user32" (ByVal hMenu As Integer, ByVal wIDEnableItem As Integer, ByVal wEnable As Integer) As Integer
    Public Declare Function GetMenu Lib "user32" (ByVal hwnd As Integer) As Integer
    Public Declare Function GetMenuCheckMarkDimensions Lib "user32" () As Integer
    Public Declare Function GetMenuContextHelpId Lib "user32" (ByVal hMenu As Integer) As Integer
    Public Declare Function GetMenuDefaultItem Lib "user32" (ByVal hMenu As Integer, ByVal fByPos As Integer, ByVal gmdiFlags As Integer) As Integer
    Public Declare Function GetMenuItemCount Lib "user32" (ByVal hMenu As Integer) As Integer
    Public Declare Function GetMenuItemID Lib "user32" (ByVal hMenu As Integer, ByVal nPos As Integer) As Integer
    Public Declare Function GetMenuItemInfo Lib "user32" Alias "GetMenuItemInfoA" (ByVal hMenu As Integer, ByVal un As Integer, ByVal b As Integer, ByRef lpMenuItemInfo As MENUITEMINFO) As Integer
    ''' <summary>
    ''' The _B form takes MENUITEMINFO_B, so dwTypeData can point to a buffer the caller owns, with
    ''' cch giving its capacity. With MIIM_STRING and a dwTypeData of 0, the call returns only the
    ''' text length in cch.
    ''' </summary>
    Public Declare Function GetMenuItemInfo_B Lib "user32" Alias "GetMenuItemInfoA" (ByVal hMenu As Integer, ByVal un As Integer, ByVal b As Integer, ByRef lpMenuItemInfo As MENUITEMINFO_B) As Integer

    Public Declare Function GetMenuItemRect Lib "user32" (ByVal hwnd As Integer, ByVal hMenu As Integer, ByVal uItem As Integer, ByRef lprcItem As RECT) As Integer
    Public Declare Function GetMenuState Lib "user32" (ByVal hMenu As Integer, ByVal wID As Integer, ByVal wFlags As Integer) As Integer
    Public Declare Function GetMenuString Lib "user32" Alias "GetMenuStringA" (ByVal hMenu As Integer, ByVal wIDItem As Integer, ByVal lpString As String, ByVal nMaxCount As Integer, ByVal wFlag As Integer) As Integer
    Public Declare Function GetSubMenu Lib "user32" (ByVal hMenu As Integer, ByVal nPos As Integer) As Integer
    Public Declare Function InsertMenuItem Lib "user32" Alias "InsertMenuItemA" (ByVal hMenu As Integer, ByVal uItem As Integer, ByVal fByPosition As Integer, ByRef lpcMenuItemInfo As MENUITEMINFO) As Integer
    Public Declare Function IsMenu Lib "user32" (ByVal hMenu As Integer) As Integer
    Public Declare Function ModifyMenu Lib "user32" Alias "ModifyMenuA" (ByVal hMenu As Integer, ByVal nPosition As Integer, ByVal wFlags As Integer, ByVal wIDNewItem As Integer, ByVal lpString As String) As Integer
    Public Declare Function RemoveMenu Lib "user32" (ByVal hMenu As Integer, ByVal nPosition As Integer, ByVal wFlags As Integer) As Integer
    Public Declare Function SetMenu Lib "user32" (ByVal hwnd As Integer, ByVal hMenu As Integer) As Integer
    Public Declare Function SetMenuContextHelpId Lib "user32" (ByVal hMenu As Integer, ByVal dw As Integer) As Integer
    Public Declare Function SetMenuDefaultItem Lib "user32" (ByVal hMenu As Integer, ByVal uItem As Integer, ByVal fByPos As Integer) As Integer
    Public Declare Function SetMenuItemBitmaps Lib "user32" (ByVal hMenu As Integer, ByVal nPosition As Integer, ByVal wFlags As Integer, ByVal hBitmapUnchecked As Integer, ByVal hBitmapChecked As Integer) As Integer
    Public Declare Function SetMenuItemInfo Lib "user32" Alias "SetMenuItemInfoA" (ByVal hMenu As Integer, ByVal un As Integer, ByVal bByPos As Integer, ByRef lpcMenuItemInfo As MENUITEMINFO) As Integer
    ''' <summary>
    ''' n1 and n2 are screen coordinates, and un combines TPM_ flags. With TPM_RETURNCMD the result
    ''' is the chosen item id, or 0 if the menu was dismissed. lpTPMParams is an Integer so that 0
    ''' can be passed for no exclusion rectangle.
    ''' </summary>
    Public Declare Function TrackPopupMenuEx Lib "user32" (ByVal hMenu As Integer, ByVal un As Integer, ByVal n1 As Integer, ByVal n2 As Integer, ByVal hwnd As Integer, ByVal lpTPMParams As Integer) As Integer

    'Type not UDT!
    Public Structure MENUITEMINFO
        ''' <summary>
        ''' In a 32-bit process cbSize must be 48: twelve 4-byte fields, with the String marshalled
        ''' as a pointer. fMask selects which fields the call reads or fills; MIIM_ID Or MIIM_STATE
        ''' = &amp;H3 touches only wID and fState.
        ''' </summary>
        Dim cbSize As Integer
        Dim fMask As Integer
        Dim fType As Integer 'MFT_*
        Dim fState As Integer ' MFS_*
        Dim wID As Integer
        Dim hSubmenu As Integer 'HMENU
        Dim hbmpChecked As Integer 'HBITMAP
        Dim hbmpUnchecked As Integer 'HBITMAP
        Dim dwItemData As Integer
        Dim dwTypeData As String
        Dim cch As Integer 'UINT
        Dim hBitmap As Integer 'HBITMAP  Win NT5 or higher
    End Structure
    '
    Public Structure MENUITEMINFO_B
        ''' <summary>
        ''' Same 48-byte layout as MENUITEMINFO, except that dwTypeData is a raw address and is
        ''' never marshalled as a string.
        ''' </summary>
        Dim cbSize As Integer
        Dim fMask As Integer
        Dim fType As Integer 'MFT_*
        Dim fState As Integer ' MFS_*
        Dim wID As Integer
        Dim hSubmenu As Integer 'HMENU
        Dim hbmpChecked As Integer 'HBITMAP
        Dim hbmpUnchecked As Integer 'HBITMAP
        Dim dwItemData As Integer
        Dim dwTypeData As Integer
        Dim cch As Integer 'UINT
        Dim hBitmap As Integer 'HBITMAP  Win NT5 or higher
    End Structure
    Public Structure MENUINFO
        ''' <summary>
        ''' cbSize must be 28, seven 4-byte fields. fMask MIM_BACKGROUND applies hbrBack, and
        ''' MIM_STYLE applies the MNS_ bits in dwStyle. Adding MIM_APPLYTOSUBMENUS carries the
        ''' change down to submenus.
        ''' </summary>
        Dim cbSize As Integer
        Dim fMask As Integer
        Dim dwStyle As Integer
        Dim cyMax As Integer
        Dim hbrBack As Integer
        Dim dwContextHelpID As Integer
        Dim dwMenuData As Integer
    End Structure
    Public Declare Function SetMenuInfo Lib "user32" (ByVal hMenu As Integer, ByRef miInfo As MENUINFO) As Integer

    '
    Public Const WS_EX_TOPMOST As Integer = 8
    ''' <summary>
    ''' &amp;H80000000 as an Integer is -2147483648, the lowest Integer. When CreateWindowEx gets it
    ''' for x, it picks a default position.
    ''' </summary>
    Public Const CW_USEDEFAULT As Integer = &H80000000
    '
    '
    '
    Public Const MIIM_STATE As Short = &H1s
    Public Const MIIM_ID As Short = &H2s
    Public Const MIIM_SUBMENU As Short = &H4s
    Public Const MIIM_CHECKMARKS As Short = &H8s
    Public Const MIIM_TYPE As Short = &H10s
    Public Const MIIM_DATA As Short = &H20s
    Public Const MIIM_STRING As Short = &H40s
    Public Const MIIM_BITMAP As Short = &H80s
    Public Const MIIM_FTYPE As Short = &H100s
    '
    Public Const MF_INSERT As Short = &H0s
    Public Const MF_CHANGE As Short = &H80s
    Public Const MF_APPEND As Short = &H100s
    Public Const MF_DELETE As Short = &H200s
    Public Const MF_REMOVE As Short = &H1000s
    '
    Public Const MF_BYCOMMAND As Short = &H0s
    Public Const MF_BYPOSITION As Short = &H400s
    '
    Public Const MF_SEPARATOR As Short = &H800s
    '
    Public Const MF_ENABLED As Short = &H0s
    Public Const MF_GRAYED As Short = &H1s
    Public Const MF_DISABLED As Short = &H2s
    '
    Public Const MF_UNCHECKED As Short = &H0s
    Public Const MF_CHECKED As Short = &H8s
    Public Const MF_USECHECKBITMAPS As Short = &H200s
    '
    Public Const MF_STRING As Short = &H0s
    Public Const MF_BITMAP As Short = &H4s
    Public Const MF_OWNERDRAW As Short = &H100s
    '
    Public Const MF_POPUP As Short = &H10s
    Public Const MF_MENUBARBREAK As Short = &H20s
    Public Const MF_MENUBREAK As Short = &H40s
    '
    Public Const MF_UNHILITE As Short = &H0s
    Public Const MF_HILITE As Short = &H80s
    Public Const MF_DEFAULT As Short = &H1000s
    Public Const MF_SYSMENU As Short = &H2000s
    Public Const MF_HELP As Short = &H4000s
    Public Const MF_RIGHTJUSTIFY As Short = &H4000s
    '
    Public Const MF_MOUSESELECT As Short = &H8000s
    '
    Public Const MFT_STRING As Short = MF_STRING
    Public Const MFT_BITMAP As Short = MF_BITMAP
    Public Const MFT_MENUBARBREAK As Short = MF_MENUBARBREAK
    Public Const MFT_MENUBREAK As Short = MF_MENUBREAK
    Public Const MFT_OWNERDRAW As Short = MF_OWNERDRAW
    Public Const MFT_RADIOCHECK As Short = &H200s
    Public Const MFT_SEPARATOR As Short = MF_SEPARATOR
    Public Const MFT_RIGHTORDER As Short = &H2000s
    Public Const MFT_RIGHTJUSTIFY As Short = MF_RIGHTJUSTIFY
    '
    Public Const MFS_GRAYED As Short = &H3s
    Public Const MFS_DISABLED As Short = MFS_GRAYED
    Public Const MFS_CHECKED As Short = MF_CHECKED
    Public Const MFS_HILITE As Short = MF_HILITE
    Public Const MFS_ENABLED As Short = MF_ENABLED
    Public Const MFS_UNCHECKED As Short = MF_UNCHECKED
    Public Const MFS_UNHILITE As Short = MF_UNHILITE
    Public Const MFS_DEFAULT As Short = MF_DEFAULT
    '
    Public Const TPM_LEFTBUTTON As Short = &H0s
    ''' <summary>
    ''' Pick one horizontal alignment (LEFT 0, CENTER &amp;H4, RIGHT &amp;H8) and one vertical
    ''' alignment (TOP 0, VCENTER &amp;H10, BOTTOM &amp;H20). For example, TPM_RIGHTBUTTON Or
    ''' TPM_RETURNCMD = &amp;H102.
    ''' </summary>
    Public Const TPM_RIGHTBUTTON As Short = &H2s
    Public Const TPM_LEFTALIGN As Short = &H0s
    Public Const TPM_CENTERALIGN As Short = &H4s
    Public Const TPM_RIGHTALIGN As Short = &H8s
    Public Const TPM_TOPALIGN As Short = &H0s
    Public Const TPM_VCENTERALIGN As Short = &H10s
    Public Const TPM_BOTTOMALIGN As Short = &H20s
    Public Const TPM_HORIZONTAL As Short = &H0s
    Public Const TPM_VERTICAL As Short = &H40s
    Public Const TPM_NONOTIFY As Short = &H80s
    Public Const TPM_RETURNCMD As Short = &H100s
    Public Const TPM_RECURSE As Short = &H1s
    Public Const TPM_HORPOSANIMATION As Short = &H400s
    Public Const TPM_HORNEGANIMATION As Short = &H800s
    Public Const TPM_VERPOSANIMATION As Short = &H1000s
    Public Const TPM_VERNEGANIMATION As Short = &H2000s
    Public Const TPM_NOANIMATION As Short = &H4000s
    Public Const TPM_LAYOUTRTL As Short = &H8000s
    '
    '
    '
    Public Const MIM_STYLE As Short = &H10s
    Public Const MIM_MAXHEIGHT As Short = &H1s
    Public Const MIM_APPLYTOSUBMENUS As Integer = &H80000000
    Public Const MIM_BACKGROUND As Short = &H2s
    '
    Public Const MNS_MODELESS As Integer = &H40000000
    Public Const MNS_DRAGDROP As Integer = &H20000000
    Public Const MNS_AUTODISMISS As Integer = &H10000000
    '
    '
    'Listview Stuff

    Public Const LPSTR_TEXTCALLBACK As Short = -1
    Public Const WM_NOTIFY As Short = &H4Es

    Public Const WM_GETFONT As Short = &H31s
    Public Const NM_FIRST As Short = 0 ' // generic to all controls`
    Public Const NM_CUSTOMDRAW As Short = (NM_FIRST - 12)
    Public Const WM_USER As Short = &H400s

    Public Const WM_MOUSEMOVE As Short = &H200s
    Public Const WM_LBUTTONDOWN As Short = &H201s
    Public Const WM_LBUTTONUP As Short = &H202s
    Public Const WM_MBUTTONDOWN As Short = &H207s
    Public Const WM_MBUTTONUP As Short = &H208s
    Public Const WM_RBUTTONDOWN As Short = &H204s
    Public Const WM_RBUTTONUP As Short = &H205s

    Public Const LVM_FIRST As Short = &H1000s
    ''' <summary>
    ''' &amp;H1000 + 4 = &amp;H1004. The message returns the number of rows in the list view.
    ''' </summary>
    Public Const LVM_GETITEMCOUNT As Integer = (LVM_FIRST + 4)

    '// Drawing stage flags
    Public Const CDDS_PREPAINT As Short = &H1s
    Public Const CDDS_ITEM As Integer = &H10000
    Public Const CDDS_SUBITEM As Integer = &H20000
    ''' <summary>
    ''' &amp;H10000 Or &amp;H1 = &amp;H10001, which is the dwDrawState of each item's prepaint
    ''' stage.
    ''' </summary>
    Public Const CDDS_ITEMPREPAINT As Integer = (CDDS_ITEM Or CDDS_PREPAINT)

    '// Return values for notifications
    Public Const CDRF_DODEFAULT As Short = &H0
    ''' <summary>
    ''' On CDDS_PREPAINT, returning CDRF_NOTIFYITEMDRAW asks for one CDDS_ITEMPREPAINT notification
    ''' per item. That handler may set clrText and return CDRF_DODEFAULT, or select a font with
    ''' SelectObject and return CDRF_NEWFONT.
    ''' </summary>
    Public Const CDRF_NEWFONT As Short = &H2s
    Public Const CDRF_NOTIFYITEMDRAW As Short = &H20
    Public Const CDRF_NOTIFYSUBITEMDRAW As Short = &H20   '// flags are the same, we can distinguish by context


    ''' <summary>
    ''' Bits of uItemState, tested with And; for example, uItemState And CDIS_SELECTED is nonzero
    ''' for a selected row.
    ''' </summary>
    Public Const CDIS_SELECTED As Short = &H1s
    Public Const CDIS_GRAYED As Short = &H2s
    Public Const CDIS_DISABLED As Short = &H4s
    Public Const CDIS_CHECKED As Short = &H8s
    Public Const CDIS_FOCUS As Short = &H10s
    Public Const CDIS_DEFAULT As Short = &H20s
    Public Const CDIS_HOT As Short = &H40s
    Public Const CDIS_MARKED As Short = &H80s
    Public Const CDIS_INDETERMINATE As Short = &H100s

    Public Structure NMCUSTOMDRAW
        ''' <summary>
        ''' 48 bytes. dwItemSpec is the row index for a list view, and hdc is the device context to
        ''' draw into.
        ''' </summary>
        Dim hdr As NMHDR
        Dim dwDrawState As Integer
        Dim hdc As Integer
        Dim rc As RECT
        Dim dwItemSpec As Integer
        Dim uItemState As Integer
        Dim lItemlParam As Integer
    End Structure
    Public Structure NMLVCUSTOMDRAW
        Dim nmcd As NMCUSTOMDRAW
        ''' <summary>
        ''' clrText and clrTextBk are COLORREF values read back after the handler returns. iSubItem
        ''' is the column and is meaningful only when dwDrawState includes CDDS_SUBITEM.
        ''' </summary>
        Dim clrText As Integer
        Dim clrTextBk As Integer
        Dim iSubItem As Short   '// Win Nt Only
    End Structure
    '
    '
    'INITCOMMONCONTROLSEX.dwICC
    Public Const ICC_LISTVIEW_CLASSES As Short = &H1s
    Public Const ICC_TREEVIEW_CLASSES As Short = &H2s
    Public Const ICC_BAR_CLASSES As Short = &H4s
    Public Const ICC_TAB_CLASSES As Short = &H8s
    Public Const ICC_UPDOWN_CLASS As Short = &H10s
    Public Const ICC_PROGRESS_CLASS As Short = &H20s
    Public Const ICC_HOTKEY_CLASS As Short = &H40s
    Public Const ICC_ANIMATE_CLASS As Short = &H80s
    ''' <summary>
    ''' &amp;HFF is the Or of the eight flags from &amp;H1 through &amp;H80 above.
    ''' </summary>
    Public Const ICC_WIN95_CLASSES As Short = &HFFs
    'NT5
    Public Const ICC_DATE_CLASSES As Short = &H100s
    Public Const ICC_USEREX_CLASSES As Short = &H200s
    Public Const ICC_COOL_CLASSES As Short = &H400s
    Public Const ICC_INTERNET_CLASSES As Short = &H800s
    Public Const ICC_PAGESCROLLER_CLASS As Short = &H1000s
    Public Const ICC_NATIVEFNTCTL_CLASS As Short = &H2000s
    '
    '
    ' ////ToolTip Strings
    Public Const TOOLTIPS_CLASS As String = "tooltips_class32"
    '
    Public Const TTS_ALWAYSTIP As Short = &H1s
    ''' <summary>
    ''' TTS_ bits go into the dwStyle of CreateWindowEx. TTS_ALWAYSTIP shows tips even when the
    ''' owner window is inactive.
    ''' </summary>
    Public Const TTS_NOPREFIX As Short = &H2s
    Public Const TTS_NOANIMATE As Short = &H10s
    Public Const TTS_NOFADE As Short = &H20s
    Public Const TTS_BALLOON As Short = &H40s
    '
    '// tool tip icon indexes for TTM_SETTITLE
    Public Const TTI_NOICON As Short = 0
    Public Const TTI_INFOICON As Short = 1
    Public Const TTI_WARNINGICON As Short = 2
    Public Const TTI_ERRORICON As Short = 3
    '
    Public Const TTF_IDISHWND As Short = &H1s
    ''' <summary>
    ''' These are uFlags bits of TOOLINFO. TTF_IDISHWND means uId holds the tool window's handle and
    ''' RECT is ignored. TTF_SUBCLASS lets the tooltip read mouse messages itself instead of
    ''' receiving them through TTM_RELAYEVENT.
    ''' </summary>
    Public Const TTF_CENTERTIP As Short = &H2s
    Public Const TTF_RTLREADING As Short = &H4s
    Public Const TTF_SUBCLASS As Short = &H10s
    Public Const TTF_TRACK As Short = &H20s
    Public Const TTF_ABSOLUTE As Short = &H80s
    Public Const TTF_TRANSPARENT As Short = &H100s
    Public Const TTF_DI_SETITEM As Integer = &H8000    '// valid only on the TTN_NEEDTEXT callback
    '
    Public Const TTDT_AUTOMATIC As Short = 0
    ''' <summary>
    ''' The wParam of TTM_SETDELAYTIME; lParam holds the delay in milliseconds. TTDT_AUTOMATIC
    ''' derives all three delays from that one value.
    ''' </summary>
    Public Const TTDT_RESHOW As Short = 1
    Public Const TTDT_AUTOPOP As Short = 2
    Public Const TTDT_INITIAL As Short = 3
    '

    Public Const TTM_ACTIVATE As Integer = (WM_USER + 1)
    Public Const TTM_SETDELAYTIME As Integer = (WM_USER + 3)
    ''' <summary>
    ''' WM_USER + 4 = &amp;H404. These are the ANSI message numbers that pair with the ANSI
    ''' TOOLINFO. TTM_SETTITLE (&amp;H420) takes a TTI_ icon in wParam and the title as lParam.
    ''' </summary>
    Public Const TTM_ADDTOOL As Integer = (WM_USER + 4)
    Public Const TTM_DELTOOL As Integer = (WM_USER + 5)
    Public Const TTM_NEWTOOLRECT As Integer = (WM_USER + 6)
    Public Const TTM_RELAYEVENT As Integer = (WM_USER + 7)
    Public Const TTM_GETTOOLINFO As Integer = (WM_USER + 8)
    Public Const TTM_SETTOOLINFO As Integer = (WM_USER + 9)
    Public Const TTM_HITTEST As Integer = (WM_USER + 10)
    Public Const TTM_GETTEXT As Integer = (WM_USER + 11)
    Public Const TTM_UPDATETIPTEXT As Integer = (WM_USER + 12)
    Public Const TTM_GETTOOLCOUNT As Integer = (WM_USER + 13)
    Public Const TTM_ENUMTOOLS As Integer = (WM_USER + 14)
    Public Const TTM_GETCURRENTTOOL As Integer = (WM_USER + 15)
    Public Const TTM_WINDOWFROMPOINT As Integer = (WM_USER + 16)
    Public Const TTM_TRACKACTIVATE As Integer = (WM_USER + 17)
    Public Const TTM_TRACKPOSITION As Integer = (WM_USER + 18)
    Public Const TTM_SETTIPBKCOLOR As Integer = (WM_USER + 19)
    Public Const TTM_SETTIPTEXTCOLOR As Integer = (WM_USER + 20)
    Public Const TTM_GETDELAYTIME As Integer = (WM_USER + 21)
    Public Const TTM_GETTIPBKCOLOR As Integer = (WM_USER + 22)
    Public Const TTM_GETTIPTEXTCOLOR As Integer = (WM_USER + 23)
    Public Const TTM_SETMAXTIPWIDTH As Integer = (WM_USER + 24)
    Public Const TTM_GETMAXTIPWIDTH As Integer = (WM_USER + 25)
    Public Const TTM_SETMARGIN As Integer = (WM_USER + 26)
    Public Const TTM_GETMARGIN As Integer = (WM_USER + 27)
    Public Const TTM_POP As Integer = (WM_USER + 28)
    Public Const TTM_UPDATE As Integer = (WM_USER + 29)
    Public Const TTM_ADJUSTRECT As Integer = (WM_USER + 31)
    Public Const TTM_GETBUBBLESIZE As Integer = (WM_USER + 30)
    Public Const TTM_SETTITLE As Integer = (WM_USER + 32)

    Public Structure TOOLINFO
        ''' <summary>
        ''' cbSize must be 44: seven 4-byte fields plus the 16-byte RECT.
        ''' </summary>
        Dim cbSize As Integer
        Dim uFlags As Integer
        Dim hwnd As Integer
        Dim uId As Integer
        Dim RECT As RECT
        Dim hinst As Integer
        Dim lpszText As String
        Dim lParam As Integer
    End Structure
    '// when uFlags has TTF_DI_SETITEM, if hwnd/uID has NULL/-1
    '// lpszText will either be an atom or resource id
    Public Structure TOOLINFOCALLBACK
        ''' <summary>
        ''' Here lpszText is an Integer, so it can carry LPSTR_TEXTCALLBACK (-1) or a resource id,
        ''' which a String field cannot.
        ''' </summary>
        Dim cbSize As Integer
        Dim uFlags As Integer
        Dim hwnd As Integer      '// NULL applicable only for TTF_DI_SETITEM
        Dim uId As Integer       '// -1 applicable only for TTF_DI_SETITEM
        Dim RECT As RECT
        Dim hinst As Integer
        Dim lpszText As Integer  '// -1 applicable only for TTF_DI_SETITEM
        Dim lParam As Integer    '// callback can check for TTF_DI_SETITEM
    End Structure
    '
    Public Structure NMTTDISPINFO
        ''' <summary>
        ''' Received with TTN_GETDISPINFO. The handler either points lpszText at text, fills
        ''' szText80 with up to 79 characters plus a null, or sets hinst with a resource id. Setting
        ''' TTF_DI_SETITEM in uFlags makes the tooltip keep the answer.
        ''' </summary>
        Dim hdr As NMHDR
        Dim lpszText As Integer
        ''' <summary>
        ''' ByValTStr with SizeConst 80 places the 80-byte ANSI buffer inside the structure, not
        ''' behind a pointer, which gives 108 bytes in all.
        ''' </summary>
        <VBFixedString(80), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=80)> Public szText80 As String
        Dim hinst As Integer
        Dim uFlags As Integer
        Dim lParam As Integer
    End Structure
    '
    Public Structure TTHITTESTINFO
        ''' <summary>
        ''' TTM_HITTEST fills ti and returns nonzero when pt, in hwnd's client coordinates, lies
        ''' over a tool.
        ''' </summary>
        Dim hwnd As Integer
        Dim pt As POINTAPI
        Dim ti As TOOLINFOCALLBACK
    End Structure
    '
    Public Const TTN_FIRST As Short = -520s
    ''' <summary>
    ''' Tooltip notification codes run from -520 down to -549, each an offset below TTN_FIRST; for
    ''' example, TTN_POP is -522.
    ''' </summary>
    Public Const TTN_LAST As Short = -549s
    '
    Public Const TTN_GETDISPINFO As Short = -520s
    Public Const TTN_SHOW As Short = -521s
    Public Const TTN_POP As Short = -522s

    Public Const TTN_NEEDTEXT As Short = TTN_GETDISPINFO
End Module
