' Creates a native balloon tooltip window for an owner window handle and tears it down again,
' entirely through user32 calls declared here. DisplayTooltip creates the tooltip window,
' registers one tool covering the owner's client rectangle, and installs WinHookProcFnI as the
' owner's window procedure. RemoveToolTip restores that procedure, deletes the tool and destroys
' the window. The handles, the saved procedure address and the TOOLINFO record in the fields at
' the end of the class are the state these methods share.
Option Strict On
Namespace DbSelect8
    ''' <summary>
    ''' Shows one balloon tooltip over an owner window and swaps in its own window procedure, so a
    ''' mouse click removes the tip. Each call to DisplayTooltip first removes the tip left by
    ''' the previous call.
    ''' </summary>
    Friend Class clsTooltip
        ''' <summary>
        ''' Passed for position and size when the tooltip window is created, leaving both to the
        ''' system and the control.
        ''' </summary>
        Private Const CW_USEDEFAULT As Int32 = &H80000000

        Private Const WM_USER As Int32 = &H400

        Private Const WS_POPUP As Int32 = &H80000000

        Private Const WS_EX_TOPMOST As Int32 = &H8
        Private Const SWP_NOMOVE As Int32 = &H2
        Private Const SWP_NOACTIVATE As Int32 = &H10
        Private Const SWP_NOSIZE As Int32 = &H1
        Private Const HWND_NOTOPMOST As Int32 = -2
        Private Const HWND_TOP As Int32 = 0
        Private Const HWND_TOPMOST As Int32 = -1
        Private Const HWND_BOTTOM As Int32 = 1

        Private Const GWL_WNDPROC As Int32 = (-4)

        ''' <summary>
        ''' Of these message numbers, the window procedure reads only WM_NOTIFY and the three mouse
        ''' button-down messages.
        ''' </summary>
        Private Const WM_QUIT As Int32 = &H12
        Private Const WM_SETFOCUS As Int32 = &H7
        Private Const WM_COMMAND As Int32 = &H111
        Private Const WM_ACTIVATE As Int32 = &H6
        Private Const WM_DESTROY As Int32 = &H2
        Private Const WM_INITDIALOG As Int32 = &H110
        Private Const WM_LBUTTONDBLCLK As Int32 = &H203
        Private Const WM_LBUTTONDOWN As Int32 = &H201
        Private Const WM_RBUTTONDOWN As Int32 = &H204
        Private Const WM_MBUTTONDOWN As Int32 = &H207

        Private Const WM_KEYDOWN As Int32 = &H100
        Private Const WM_KEYFIRST As Int32 = &H100
        Private Const WM_KEYLAST As Int32 = &H108
        Private Const WM_KEYUP As Int32 = &H101
        Private Const WM_SETFONT As Int32 = &H30
        Private Const WM_GETFONT As Int32 = &H31
        Private Const WM_NOTIFY As Int32 = &H4E
        Private Const WM_RESIZE As Int32 = &H802
        Private Const WM_SIZE As Int32 = &H5
        Private Const WM_ENTERSIZEMOVE As Int32 = &H231
        Private Const WM_EXITSIZEMOVE As Int32 = &H232
        Private Const WM_SETREDRAW As Int32 = &HB
        Private Const WM_MOUSELEAVE As Int32 = &H2A3

        Private Const ms_TOOLTIPS_CLASS As String = "tooltips_class"
        ''' <summary>
        ''' CreateWindowEx uses this class name; the shorter one above is not used.
        ''' </summary>
        Private Const ms_TOOLTIPS_CLASSA As String = "tooltips_class32"

        ''' <summary>
        ''' DisplayTooltip sets TTF_ABSOLUTE and TTF_SUBCLASS on every call and adds TTF_TRACK when
        ''' no timeout is given.
        ''' </summary>
        Private Enum ToolTipFlags As Int32
            TTF_ABSOLUTE = &H80
            TTF_CENTERTIP = &H2
            TTF_DI_SETITEM = &H8000
            TTF_IDISHWND = &H1
            TTF_RTLREADING = &H4
            TTF_SUBCLASS = &H10
            TTF_TRACK = &H20
            TTF_TRANSPARENT = &H100
        End Enum

        Private Enum ToolTipDelayTime As Int32
            TTDT_AUTOMATIC = 0
            TTDT_RESHOW = 1
            TTDT_AUTOPOP = 2
            TTDT_INITIAL = 3
        End Enum

        ''' <summary>
        ''' VB Declare statements without a character-set modifier marshal strings as ANSI, so the A
        ''' variants are the ones sent with string data here.
        ''' </summary>
        Private Enum ToolTipMessages As Int32
            TTM_ACTIVATE = (WM_USER + 1)
            TTM_ADDTOOLA = (WM_USER + 4)
            TTM_ADDTOOLW = (WM_USER + 50)
            TTM_ADJUSTRECT = (WM_USER + 31)
            TTM_DELTOOLA = (WM_USER + 5)
            TTM_DELTOOLW = (WM_USER + 51)
            TTM_ENUMTOOLSA = (WM_USER + 14)
            TTM_ENUMTOOLSW = (WM_USER + 58)
            TTM_GETBUBBLESIZE = (WM_USER + 30)
            TTM_GETCURRENTTOOLA = (WM_USER + 15)
            TTM_GETCURRENTTOOLW = (WM_USER + 59)
            TTM_GETDELAYTIME = (WM_USER + 21)
            TTM_GETMARGIN = (WM_USER + 27)
            TTM_GETMAXTIPWIDTH = (WM_USER + 25)
            TTM_GETTEXTA = (WM_USER + 11)
            TTM_GETTEXTW = (WM_USER + 56)
            TTM_GETTIPBKCOLOR = (WM_USER + 22)
            TTM_GETTIPTEXTCOLOR = (WM_USER + 23)
            TTM_GETTOOLCOUNT = (WM_USER + 13)
            TTM_GETTOOLINFOA = (WM_USER + 8)
            TTM_GETTOOLINFOW = (WM_USER + 53)
            TTM_HITTESTA = (WM_USER + 10)
            TTM_HITTESTW = (WM_USER + 55)
            TTM_NEWTOOLRECTA = (WM_USER + 6)
            TTM_NEWTOOLRECTW = (WM_USER + 52)
            TTM_POP = (WM_USER + 28)
            TTM_RELAYEVENT = (WM_USER + 7)
            TTM_SETDELAYTIME = (WM_USER + 3)
            TTM_SETMARGIN = (WM_USER + 26)
            TTM_SETMAXTIPWIDTH = (WM_USER + 24)
            TTM_SETTIPBKCOLOR = (WM_USER + 19)
            TTM_SETTIPTEXTCOLOR = (WM_USER + 20)
            TTM_SETTITLEA = (WM_USER + 32)
            TTM_SETTITLEW = (WM_USER + 33)
            TTM_SETTOOLINFOA = (WM_USER + 9)
            TTM_SETTOOLINFOW = (WM_USER + 54)
            TTM_TRACKACTIVATE = (WM_USER + 17)
            TTM_TRACKPOSITION = (WM_USER + 18)
            TTM_UPDATE = (WM_USER + 29)
            TTM_UPDATETIPTEXTA = (WM_USER + 12)
            TTM_UPDATETIPTEXTW = (WM_USER + 57)
            TTM_WINDOWFROMPOINT = (WM_USER + 16)
        End Enum

        ''' <summary>
        ''' Notification codes are negative. WinHookProcFnI compares them with the Code field of the
        ''' NMHDR header.
        ''' </summary>
        Private Enum ToolTipNotifications As Int32
            TTN_FIRST = (0 - 520)
            TTN_SHOW = (0 - 521)
            TTN_POP = (0 - 522)
            TTN_NEEDTEXT = (0 - 530)
            TTN_LAST = (0 - 549)
        End Enum

        ''' <summary>
        ''' TTS_ALWAYSTIP lets the tip show while the owner is inactive, TTS_NOPREFIX keeps
        ''' ampersands in the text as typed, and TTS_BALLOON gives the balloon shape.
        ''' </summary>
        Private Enum ToolTipStyles As Int32
            TTS_ALWAYSTIP = 1
            TTS_NOPREFIX = 2
            TTS_NOANIMATE = &H10
            TTS_NOFADE = &H20
            TTS_BALLOON = &H40
        End Enum

        Private Enum ToolTipTypeEnum As Int32
            Tip_None = 0
            Tip_Info = 1
            Tip_Warning = 2
            Tip_Error = 3
        End Enum


        Private Declare Function CallWindowProc Lib "user32.dll" Alias "CallWindowProc" (ByVal lpPrevWndFunc As Int32, ByVal hWnd As Int32, ByVal Msg As Int32, ByVal wParam As Int32, ByVal lParam As Int32) As Int32
        Private Declare Function CreateWindowEx Lib "user32.dll" Alias "CreateWindowEx" (ByVal dwExStyle As Int32, ByVal lpClassName As String, ByVal lpWindowName As String, ByVal dwStyle As Int32, ByVal X As Int32, ByVal Y As Int32, ByVal nWidth As Int32, ByVal nHeight As Int32, ByVal hWndParent As Int32, ByVal hMenu As Int32, ByVal hInstance As Int32, ByVal lpParam As Int32) As Int32
        Private Declare Function DestroyWindow Lib "user32.dll" Alias "DestroyWindow" (ByVal hwnd As Int32) As Boolean
        Private Declare Function GetClientRect Lib "user32.dll" Alias "GetClientRect" (ByVal hwnd As Int32, ByRef lpRect As Rect) As Int32
        ''' <summary>
        ''' The three SendMessage overloads differ only in how lParam is passed: a TOOLINFO by
        ''' reference, an ANSI string, or a plain number.
        ''' </summary>
        Private Declare Function SendMessage Lib "user32.dll" Alias "SendMessage" (ByVal hWnd As Int32, ByVal Msg As Int32, ByVal wParam As Int32, ByRef lParam As TOOLINFO) As Int32
        Private Declare Function SendMessage Lib "user32.dll" Alias "SendMessage" (ByVal hWnd As Int32, ByVal Msg As Int32, ByVal wParam As Int32, ByVal lParam As String) As Int32
        Private Declare Function SendMessage Lib "user32.dll" Alias "SendMessage" (ByVal hWnd As Int32, ByVal Msg As Int32, ByVal wParam As Int32, ByVal lParam As Int32) As Int32
        Private Declare Function SetWindowPos Lib "user32.dll" Alias "SetWindowPos" (ByVal hwnd As Int32, ByVal hWndInsertAfter As Int32, ByVal x As Int32, ByVal y As Int32, ByVal cx As Int32, ByVal cy As Int32, ByVal wFlags As Int32) As Int32
        Private Declare Function SetWindowsHookEx Lib "user32.dll" Alias "SetWindowsHookEx" (ByVal code As Int32, ByVal func As TTHookProcDelegate, ByVal hInstance As IntPtr, ByVal threadID As Int32) As IntPtr
        Private Declare Function UnhookWindowsHookEx Lib "user32.dll" Alias "UnhookWindowsHookEx" (ByVal hhook As Int32) As Int32
        ''' <summary>
        ''' The delegate overload installs the managed window procedure, and the Int32 overload
        ''' restores the saved previous address.
        ''' </summary>
        Private Declare Function SetWindowLong Lib "user32.dll" Alias "SetWindowLong" (ByVal hwnd As Int32, ByVal nIndex As Int32, ByVal dwNewLong As TTHookProcDelegate) As Int32
        Private Declare Function SetWindowLong Lib "user32.dll" Alias "SetWindowLong" (ByVal hwnd As Int32, ByVal nIndex As Int32, ByVal dwNewLong As Int32) As Int32
        ''' <summary>
        ''' Has the same signature as a window procedure, so it can be installed on the owner and
        ''' called by Windows for every message.
        ''' </summary>
        Private Delegate Function TTHookProcDelegate(ByVal hdlg As Int32, ByVal msg As Int32, ByVal wParam As Int32, ByVal lParam As Int32) As Int32
        Private Structure NMHDR
            Dim HwndFrom As Int32
            Dim IdFrom As Int32
            Dim Code As Int32
        End Structure
        Private Structure Rect
            Dim Left As Int32
            Dim Top As Int32
            Dim Right As Int32
            Dim Bottom As Int32
        End Structure
        ''' <summary>
        ''' Mirrors the native TOOLINFO record that tooltip messages read. lSize tells the control
        ''' which layout it was given.
        ''' </summary>
        Private Structure TOOLINFO
            Dim lSize As Int32 'Integer
            Dim lFlags As Int32 'Integer
            Dim lHwnd As Int32 'Integer
            Dim lID As Int32 'Integer
            Dim lpRect As Rect 'RECT
            Dim hinst As Int32 'Integer
            Dim lpStr As String
            Dim lParam As Int32 'Integer
        End Structure

        ''' <summary>
        ''' A piSeconds above zero sets how long the tip stays up. Zero or less makes it a tracking
        ''' tip shown at once, which stays until RemoveToolTip runs, for example from a click in the
        ''' owner.
        ''' </summary>
        Friend Sub DisplayTooltip(ByVal pHwnd As Int32, _
                           ByVal psTooltipText As String, _
                           ByVal psTooltipTitle As String, _
                           ByVal piSeconds As Int32)

            Dim lResult As Int32

            Dim tRect As Rect

            Try
                RemoveToolTip()
                mhWndOwner = pHwnd
                ' Creates the tooltip as a topmost popup owned by pHwnd. The returned handle is
                ' kept for every later message and also serves as the tool id.
                mhWndToolTip = CreateWindowEx(WS_EX_TOPMOST, ms_TOOLTIPS_CLASSA, vbNullString, WS_POPUP Or ToolTipStyles.TTS_NOPREFIX Or ToolTipStyles.TTS_ALWAYSTIP Or ToolTipStyles.TTS_BALLOON, CW_USEDEFAULT, CW_USEDEFAULT, CW_USEDEFAULT, CW_USEDEFAULT, pHwnd, Nothing, Nothing, 0)

                ' Only moves the window into the topmost band; the flags keep its position and
                ' size and do not activate it.
                SetWindowPos(mhWndToolTip, HWND_TOPMOST, Nothing, Nothing, Nothing, Nothing, SWP_NOACTIVATE Or SWP_NOSIZE Or SWP_NOMOVE)

                ' Client coordinates start at 0,0, so the tool covers the owner's whole client
                ' area.
                GetClientRect(pHwnd, tRect)

                With mtToolInfo
                    .lSize = Len(mtToolInfo)
                    .lFlags = ToolTipFlags.TTF_ABSOLUTE Or ToolTipFlags.TTF_SUBCLASS
                    ' Worked flags: with piSeconds 0 the value is &H80 Or &H10 Or &H20 = &HB0;
                    ' with piSeconds 5 it stays &H90.
                    If piSeconds <= 0 Then .lFlags = .lFlags Or ToolTipFlags.TTF_TRACK
                    .lHwnd = mhWndOwner
                    .hinst = Nothing
                    ' Without TTF_IDISHWND in the flags, lID is just an identifier, and the tool's
                    ' area comes from lpRect.
                    .lID = mhWndToolTip
                    .lpStr = psTooltipText
                    .lpRect.Left = tRect.Left
                    .lpRect.Top = tRect.Top
                    .lpRect.Right = tRect.Right
                    .lpRect.Bottom = tRect.Bottom
                End With

                ' Keeping the delegate in a field keeps it reachable while the owner window can
                ' still call it.
                mfnWndProc = AddressOf WinHookProcFnI

                ' SetWindowLong returns the owner's previous procedure. WinHookProcFnI forwards
                ' every message to it, and UnhookTooltip puts it back.
                miWinHookOwner = SetWindowLong(mhWndOwner, GWL_WNDPROC, mfnWndProc)

                lResult = SendMessage(mhWndToolTip, ToolTipMessages.TTM_ADDTOOLA, Nothing, mtToolInfo)

                ' Limits the tip to 180 pixels wide so longer text wraps onto more lines.
                lResult = SendMessage(mhWndToolTip, ToolTipMessages.TTM_SETMAXTIPWIDTH, 0, 180)
                lResult = SendMessage(mhWndToolTip, ToolTipMessages.TTM_SETTIPBKCOLOR, RGB(247, 252, 203), 0)
                lResult = SendMessage(mhWndToolTip, ToolTipMessages.TTM_SETTIPTEXTCOLOR, RGB(0, 0, 255), 0)

                lResult = SendMessage(mhWndToolTip, ToolTipMessages.TTM_UPDATETIPTEXTA, Nothing, mtToolInfo)


                'Title
                lResult = SendMessage(mhWndToolTip, ToolTipMessages.TTM_SETTITLEA, 0, psTooltipTitle)

                ' Delay values are in milliseconds, so the initial and reshow delays become 1 ms.
                lResult = SendMessage(mhWndToolTip, ToolTipMessages.TTM_SETDELAYTIME, ToolTipDelayTime.TTDT_INITIAL, 1) ' Set no delay
                lResult = SendMessage(mhWndToolTip, ToolTipMessages.TTM_SETDELAYTIME, ToolTipDelayTime.TTDT_RESHOW, 1)

                If piSeconds > 0 Then
                    'Start the tooltip behavior if piSeconds is > 0
                    lResult = SendMessage(mhWndToolTip, ToolTipMessages.TTM_SETDELAYTIME, ToolTipDelayTime.TTDT_AUTOPOP, (piSeconds * 1000)) ' Disappears after piSeconds


                Else
                    'Display the tooltip immediately if tooltip <start> is 0
                    lResult = SendMessage(mhWndToolTip, ToolTipMessages.TTM_TRACKACTIVATE, -1, mtToolInfo)
                End If


            Catch ex As Exception
                Throw New Exception("Error in DisplayTooltip: " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Does nothing while no tooltip exists. Because the handle is zeroed at the end, a second
        ''' call also does nothing. Errors are shown in a message box rather than thrown.
        ''' </summary>
        Friend Sub RemoveToolTip()
            Try
                If mhWndToolTip <> 0 Then
                    ' The owner's procedure is restored before the tool is deleted and the window
                    ' destroyed, so the owner stops routing messages through WinHookProcFnI.
                    UnhookTooltip()
                    SendMessage(mhWndToolTip, ToolTipMessages.TTM_DELTOOLA, 0, mtToolInfo)
                    DestroyWindow(mhWndToolTip)
                    mhWndToolTip = 0
                End If
            Catch ex As Exception
                MessageBox.Show("RemoveToolTip Error: " & ex.Message, "DbSelect", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        ''' <summary>
        ''' A zero miWinHookOwner means no procedure is installed, so nothing is restored twice.
        ''' </summary>
        Private Sub UnhookTooltip()
            Try
                If miWinHookOwner <> 0 Then
                    SetWindowLong(mhWndOwner, GWL_WNDPROC, miWinHookOwner)
                    UnhookWindowsHookEx(miWinHookOwner)
                    miWinHookOwner = 0
                End If
            Catch ex As Exception
                MessageBox.Show("UnhookTooltip Error: " & ex.Message, "DbSelect", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        Private Function WinHookProcFnI(ByVal hwnd As Int32, ByVal msg As Int32, ByVal wParam As Int32, ByVal lParam As Int32) As Int32
            Dim tNmhdr As NMHDR
            ' Captured before any handling because a button-down message calls RemoveToolTip,
            ' which zeroes miWinHookOwner. The saved copy still lets that click reach the original
            ' procedure.
            Dim iPrevProc As Int32 = miWinHookOwner

            Try
                Select Case msg
                    Case WM_NOTIFY
                        ' For WM_NOTIFY, wParam is the sender's id, which for this tooltip is the
                        ' handle stored in lID.
                        If wParam = mhWndToolTip Then
                            Dim ptr As New IntPtr(lParam)
                            tNmhdr = DirectCast(System.Runtime.InteropServices.Marshal.PtrToStructure(ptr, GetType(NMHDR)), NMHDR)
                            Select Case tNmhdr.Code
                                Case ToolTipNotifications.TTN_SHOW
                                Case ToolTipNotifications.TTN_POP
                            End Select
                        End If
                    ' Pressing any mouse button in the owner removes the tooltip, and the message
                    ' is still forwarded below.
                    Case WM_LBUTTONDOWN, WM_RBUTTONDOWN, WM_MBUTTONDOWN
                        RemoveToolTip()
                End Select

                WinHookProcFnI = CallWindowProc(iPrevProc, hwnd, msg, wParam, lParam)

            Catch ex As Exception
                ' When an error is caught, the message is not forwarded and the function returns
                ' 0.
                MessageBox.Show("UnhookTooltip Error: " & ex.Message, "DbSelect", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        End Function
        Private mhWndOwner As Int32
        ''' <summary>
        ''' Previous window procedure address of the owner; zero when nothing is installed.
        ''' </summary>
        Private miWinHookOwner As Int32
        ''' <summary>
        ''' Tooltip window handle; zero means no tooltip exists.
        ''' </summary>
        Private mhWndToolTip As Int32
        Private mfnWndProc As TTHookProcDelegate
        ''' <summary>
        ''' The one tool registered, kept so RemoveToolTip can send the same record with
        ''' TTM_DELTOOLA.
        ''' </summary>
        Private mtToolInfo As TOOLINFO
    End Class
End Namespace
