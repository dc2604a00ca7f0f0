' Declares the entry points of a native library that return text and accessibility details for a
' point given as x and y, along with the item codes, role ids and state flags that go with them.
' The string-returning entry points all work the same way: the caller supplies a String buffer and
' its length. The five My* wrappers hide this by allocating a fixed-length buffer, calling the
' native function and cutting the text at the first Chr(0). GetAccNum, GetAccLocation and
' GetObjType return their results directly and have no wrapper here.
Imports Microsoft.VisualBasic.Compatibility

Module mdGstString

   ' MS Active Accessibility Object Information Items
   Public Const GS_ACC_INFO_NAME = 1
   Public Const GS_ACC_INFO_VALUE = 2
   Public Const GS_ACC_INFO_DESCRIPTION = 3
   Public Const GS_ACC_INFO_DEFAULTACTION = 4

    ' MS Active Accessibility Numerical Object Information Items
    ''' <summary>
    ''' Item codes for the item argument of GetAccNum. They reuse the numbers of the GetAccInfo
    ''' codes above, so pass each set only to its own function.
    ''' </summary>
    Public Const GS_ACC_NUM_ROLE = 1
    Public Const GS_ACC_NUM_STATE = 2
    Public Const GS_ACC_NUM_CHILDCOUNT = 3
    Public Const GS_ACC_NUM_LOCATION = 4
    Public Const GS_ACC_NUM_ID = 5

   '-------------------- MSAA 役割 for Visual Basic --------------------

    ' MS AA Object's Role
    ''' <summary>
    ''' These role ids use the same numbers as the MSAA ROLE_SYSTEM_* values, so keep them
    ''' unchanged.
    ''' </summary>
    Private Const ROLE_SYSTEM_TITLEBAR = &H1
    Private Const ROLE_SYSTEM_MENUBAR = &H2
    Private Const ROLE_SYSTEM_SCROLLBAR = &H3
    Private Const ROLE_SYSTEM_GRIP = &H4
    Private Const ROLE_SYSTEM_SOUND = &H5
    Private Const ROLE_SYSTEM_CURSOR = &H6
    Private Const ROLE_SYSTEM_CARET = &H7
    Private Const ROLE_SYSTEM_ALERT = &H8
    Private Const ROLE_SYSTEM_WINDOW = &H9
    Private Const ROLE_SYSTEM_CLIENT = &HA
    Private Const ROLE_SYSTEM_MENUPOPUP = &HB
    Private Const ROLE_SYSTEM_MENUITEM = &HC
    Private Const ROLE_SYSTEM_TOOLTIP = &HD
    Private Const ROLE_SYSTEM_APPLICATION = &HE
    Private Const ROLE_SYSTEM_DOCUMENT = &HF
    Private Const ROLE_SYSTEM_PANE = &H10
    Private Const ROLE_SYSTEM_CHART = &H11
    Private Const ROLE_SYSTEM_DIALOG = &H12
    Private Const ROLE_SYSTEM_BORDER = &H13
    Private Const ROLE_SYSTEM_GROUPING = &H14
    Private Const ROLE_SYSTEM_SEPARATOR = &H15
    Private Const ROLE_SYSTEM_TOOLBAR = &H16
    Private Const ROLE_SYSTEM_STATUSBAR = &H17
    Private Const ROLE_SYSTEM_TABLE = &H18
    Private Const ROLE_SYSTEM_COLUMNHEADER = &H19
    Private Const ROLE_SYSTEM_ROWHEADER = &H1A
    Private Const ROLE_SYSTEM_COLUMN = &H1B
    Private Const ROLE_SYSTEM_ROW = &H1C
    Private Const ROLE_SYSTEM_CELL = &H1D
    Private Const ROLE_SYSTEM_LINK = &H1E
    Private Const ROLE_SYSTEM_HELPBALLOON = &H1F
    Private Const ROLE_SYSTEM_CHARACTER = &H20
    Private Const ROLE_SYSTEM_LIST = &H21
    Private Const ROLE_SYSTEM_LISTITEM = &H22
    Private Const ROLE_SYSTEM_OUTLINE = &H23
    Private Const ROLE_SYSTEM_OUTLINEITEM = &H24
    Private Const ROLE_SYSTEM_PAGETAB = &H25
    Private Const ROLE_SYSTEM_PROPERTYPAGE = &H26
    Private Const ROLE_SYSTEM_INDICATOR = &H27
    Private Const ROLE_SYSTEM_GRAPHIC = &H28
    Private Const ROLE_SYSTEM_STATICTEXT = &H29
    Private Const ROLE_SYSTEM_TEXT = &H2A
    Private Const ROLE_SYSTEM_PUSHBUTTON = &H2B
    Private Const ROLE_SYSTEM_CHECKBUTTON = &H2C
    Private Const ROLE_SYSTEM_RADIOBUTTON = &H2D
    Private Const ROLE_SYSTEM_COMBOBOX = &H2E
    Private Const ROLE_SYSTEM_DROPLIST = &H2F
    Private Const ROLE_SYSTEM_PROGRESSBAR = &H30
    Private Const ROLE_SYSTEM_DIAL = &H31
    Private Const ROLE_SYSTEM_HOTKEYFIELD = &H32
    Private Const ROLE_SYSTEM_SLIDER = &H33
    Private Const ROLE_SYSTEM_SPINBUTTON = &H34
    Private Const ROLE_SYSTEM_DIAGRAM = &H35
    Private Const ROLE_SYSTEM_ANIMATION = &H36
    Private Const ROLE_SYSTEM_EQUATION = &H37
    Private Const ROLE_SYSTEM_BUTTONDROPDOWN = &H38
    Private Const ROLE_SYSTEM_BUTTONMENU = &H39
    Private Const ROLE_SYSTEM_BUTTONDROPDOWNGRID = &H3A
    Private Const ROLE_SYSTEM_WHITESPACE = &H3B
    Private Const ROLE_SYSTEM_PAGETABLIST = &H3C
    Private Const ROLE_SYSTEM_CLOCK = &H3D
    Private Const ROLE_SYSTEM_SPLITBUTTON = &H3E
    Private Const ROLE_SYSTEM_IPADDRESS = &H3F

    '-------------------- MSAA 状態 for Visual Basic --------------------

    ' MS AA Object's State
    ''' <summary>
    ''' Each state value is a single-bit flag, combined with Or and tested with And.
    ''' STATE_SYSTEM_NORMAL is zero, so an And test can never detect it.
    ''' </summary>
    Private Const STATE_SYSTEM_NORMAL = &H0
    Private Const STATE_SYSTEM_UNAVAILABLE = &H1
    Private Const STATE_SYSTEM_SELECTED = &H2
    Private Const STATE_SYSTEM_FOCUSED = &H4
    Private Const STATE_SYSTEM_PRESSED = &H8
    Private Const STATE_SYSTEM_CHECKED = &H10
    Private Const STATE_SYSTEM_MIXED = &H20
    Private Const STATE_SYSTEM_READONLY = &H40
    Private Const STATE_SYSTEM_HOTTRACKED = &H80
    ''' <summary>
    ''' The alert flags are not listed in bit order: HIGH is &amp;H10000000, above MEDIUM at
    ''' &amp;H8000000 and LOW at &amp;H4000000.
    ''' </summary>
    Private Const STATE_SYSTEM_ALERT_HIGH = &H10000000
    Private Const STATE_SYSTEM_ALERT_LOW = &H4000000
    Private Const STATE_SYSTEM_ALERT_MEDIUM = &H8000000
    Private Const STATE_SYSTEM_DEFAULT = &H100
    Private Const STATE_SYSTEM_EXPANDED = &H200
    Private Const STATE_SYSTEM_COLLAPSED = &H400
    Private Const STATE_SYSTEM_BUSY = &H800
    Private Const STATE_SYSTEM_FLOATING = &H1000
    Private Const STATE_SYSTEM_MARQUEED = &H2000
    Private Const STATE_SYSTEM_ANIMATED = &H4000
    Private Const STATE_SYSTEM_INVISIBLE = &H8000
    Private Const STATE_SYSTEM_OFFSCREEN = &H10000
    Private Const STATE_SYSTEM_SIZEABLE = &H20000
    Private Const STATE_SYSTEM_MOVEABLE = &H40000
    Private Const STATE_SYSTEM_SELFVOICING = &H80000
    Private Const STATE_SYSTEM_FOCUSABLE = &H100000
    Private Const STATE_SYSTEM_SELECTABLE = &H200000
    Private Const STATE_SYSTEM_LINKED = &H400000
    Private Const STATE_SYSTEM_TRAVERSED = &H800000
    Private Const STATE_SYSTEM_MULTISELECTABLE = &H1000000
    Private Const STATE_SYSTEM_EXTSELECTABLE = &H2000000
    Private Const STATE_SYSTEM_HASPOPUP = &H40000000
    ''' <summary>
    ''' This mask has bits 0 through 28 set. And-ing with it keeps every flag above from UNAVAILABLE
    ''' up to ALERT_HIGH (bit 28) but clears HASPOPUP, which is bit 30 (&amp;H40000000).
    ''' </summary>
    Private Const STATE_SYSTEM_VALID = &H1FFFFFFF


    ''' <summary>
    ''' In each string entry point, lpString is the buffer the native side fills and nMaxCount is
    ''' its size in characters. The wrappers below pass either 4096 or 512, matching the buffer they
    ''' allocate.
    ''' </summary>
    Public Declare Function GetText Lib "GetText.dll" (ByVal x As Integer, ByVal y As Integer, ByVal lpString As String, ByVal nMaxCount As Integer) As Integer
    Public Declare Function GetFullText Lib "GetText.dll" (ByVal x As Integer, ByVal y As Integer, ByVal lpString As String, ByVal nMaxCount As Integer) As Integer
    Public Declare Function GetStatusText Lib "GetText.dll" (ByVal x As Integer, ByVal y As Integer, ByVal lpString As String, ByVal nMaxCount As Integer) As Integer
    ''' <summary>
    ''' item picks which text to return and takes a GS_ACC_INFO_* code.
    ''' </summary>
    Public Declare Function GetAccInfo Lib "GetText.dll" (ByVal x As Integer, ByVal y As Integer, ByVal lpString As String, ByVal nMaxCount As Integer, ByVal item As Integer) As Integer
    ''' <summary>
    ''' Returns the requested value as a number rather than text; item takes a GS_ACC_NUM_* code.
    ''' </summary>
    Public Declare Function GetAccNum Lib "GetText.dll" (ByVal x As Integer, ByVal y As Integer, ByVal item As Integer) As Integer
    ''' <summary>
    ''' lpRec is passed ByRef so the native side can write the edges into the caller's ACC_RECT.
    ''' </summary>
    Public Declare Function GetAccLocation Lib "GetText.dll" (ByVal x As Integer, ByVal y As Integer, ByRef lpRec As ACC_RECT) As Integer
    ''' <summary>
    ''' This entry point takes only a role number and no point, so it maps a role id to its text.
    ''' </summary>
    Public Declare Function GetAccRoleText Lib "GetText.dll" (ByVal Role As Integer, ByVal lpString As String, ByVal nMaxCount As Integer) As Integer
    Public Declare Function GetObjType Lib "GetText.dll" (ByVal x As Integer, ByVal y As Integer) As Integer

    Public Declare Function RegistKey Lib "GetText.dll" (ByVal LicenseKey As String) As Integer

    ''' <summary>
    ''' The native side writes the fields by position in the order left, top, right, bottom.
    ''' Reordering or inserting fields would change which edge each field receives.
    ''' </summary>
    Public Structure ACC_RECT
        Dim pxLeft As Integer
        Dim pxTop As Integer
        Dim pxRight As Integer
        Dim pxBottom As Integer
    End Structure

    ''' <summary>
    ''' x and y are ByRef but are only passed on, never assigned. The buffer size comes from
    ''' STATE_SYSTEM_FLOATING (&amp;H1000), so changing that flag's value would also resize this
    ''' buffer.
    ''' </summary>
    Public Function MyGetText(ByRef x As Integer, ByRef y As Integer) As String
        Dim RetVal As Integer
        ' This uses a 4096-character buffer, as in MyGetFullText.
        Dim Caption As New VB6.FixedLengthString(STATE_SYSTEM_FLOATING)
        Const nMaxCount = STATE_SYSTEM_FLOATING

        MyGetText = ""

        RetVal = GetText(x, y, Caption.Value, nMaxCount)

        ' The result is the buffer text up to, but not including, the first Chr(0). For example,
        ' if Caption.Value begins "OK" & Chr(0), InStr returns 3 and Left takes 2 characters,
        ' giving "OK". This expects a Chr(0) to be present: with none, InStr returns 0 and Left
        ' would be given -1.
        MyGetText = Strings.Left(Caption.Value, InStr(Caption.Value, Chr(0)) - 1)
    End Function

    ''' <summary>
    ''' Works like MyGetText, with the same 4096-character buffer, but calls GetFullText.
    ''' </summary>
    Public Function MyGetFullText(ByRef x As Integer, ByRef y As Integer) As String
        Dim RetVal As Integer
        Dim Caption As New VB6.FixedLengthString(STATE_SYSTEM_FLOATING)
        Const nMaxCount = STATE_SYSTEM_FLOATING

        MyGetFullText = ""

        RetVal = GetFullText(x, y, Caption.Value, nMaxCount)

        ' Same trimming as in MyGetText: the text is cut just before the first Chr(0) in the
        ' buffer.
        MyGetFullText = Strings.Left(Caption.Value, InStr(Caption.Value, Chr(0)) - 1)
    End Function

    ''' <summary>
    ''' Unlike the other wrappers, x and y are taken ByVal as Long. The buffer holds 512 characters,
    ''' a size taken from STATE_SYSTEM_EXPANDED (&amp;H200), so this text is limited to less than a
    ''' eighth of what MyGetText can return.
    ''' </summary>
    Public Function MyGetStatusText(ByVal x As Long, ByVal y As Long) As String
        Dim RetVal As Long
        Dim Caption As New VB6.FixedLengthString(STATE_SYSTEM_EXPANDED)
        Const nMaxCount = STATE_SYSTEM_EXPANDED

        MyGetStatusText = ""

        RetVal = GetStatusText(x, y, Caption.Value, nMaxCount)

        ' Text longer than the 512-character buffer cannot be returned in full; the result stops
        ' at the first Chr(0) found.
        MyGetStatusText = Strings.Left(Caption.Value, InStr(Caption.Value, Chr(0)) - 1)
    End Function

    ''' <summary>
    ''' item is forwarded unchanged to GetAccInfo and should be one of the GS_ACC_INFO_* codes. This
    ''' also uses the 512-character buffer sized from STATE_SYSTEM_EXPANDED.
    ''' </summary>
    Public Function MyGetAccInfo(ByRef x As Integer, ByRef y As Integer, ByRef item As Integer) As String
        Dim RetVal As Integer
        Dim Caption As New VB6.FixedLengthString(STATE_SYSTEM_EXPANDED)
        Const nMaxCount = STATE_SYSTEM_EXPANDED

        MyGetAccInfo = ""

        RetVal = GetAccInfo(x, y, Caption.Value, nMaxCount, item)

        ' For GS_ACC_INFO_NAME, for example, the returned string is the name text up to the first
        ' Chr(0), or an empty string if the buffer begins with Chr(0).
        MyGetAccInfo = Strings.Left(Caption.Value, InStr(Caption.Value, Chr(0)) - 1)
    End Function

    ''' <summary>
    ''' Converts a role id into its text using a 4096-character buffer. No screen point is involved,
    ''' so the result depends only on Role.
    ''' </summary>
    Public Function MyGetAccRoleText(ByRef Role As Integer) As String
        Dim RetVal As Integer
        Dim Caption As New VB6.FixedLengthString(STATE_SYSTEM_FLOATING)
        Const nMaxCount = STATE_SYSTEM_FLOATING

        MyGetAccRoleText = ""

        RetVal = GetAccRoleText(Role, Caption.Value, nMaxCount)

        ' The trimming is the same as in the other wrappers, so the role text must end in a Chr(0)
        ' inside the 4096-character buffer.
        MyGetAccRoleText = Strings.Left(Caption.Value, InStr(Caption.Value, Chr(0)) - 1)
    End Function

End Module
