Imports System.Runtime.InteropServices

Partial Public Class WeChatHelperMain
    Inherits Form

    <DllImport(".\WeChat\WeChatHelper.dll", EntryPoint:="WeChatHelperMain", CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function FindWeChatDataNative(ByVal strCmdLine As String, ByVal [record] As WeChatHelperMain.WCH_record_callback_t, ByVal progress As WeChatHelperMain.WCH_progress_callback_t, ByVal err As WeChatHelperMain.WCH_err_callback_t) As Integer
    End Function
    ''' <summary>
    ''' Cdecl must match the native export, and strings go out as ANSI.
    ''' </summary>
    <DllImport("qqsqlre.dll", EntryPoint:="qqTableRecovery", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)> _
    Private Shared Function qqTableRecovery(ByVal dbDir As String, ByVal err As WeChatHelperMain.recovery_err_result_callback_t, ByVal result As WeChatHelperMain.QQrecovery_result_callback_t_b, ByVal progress As WeChatHelperMain.QQrecovery_progress_callback_t) As Integer
    End Function
    ''' <summary>
    ''' lParam is ByRef so the target window receives a pointer to the structure.
    ''' </summary>
    <DllImport("User32.dll", EntryPoint:="SendMessage")> _
    Private Shared Function SendMessage(ByVal hWnd As Integer, ByVal Msg As Integer, ByVal wParam As Integer, ByRef lParam As COPYDATASTRUCT) As Integer
    End Function

    ''' <summary>
    ''' Delegates passed to native code are kept in fields so the garbage collector cannot
    ''' reclaim them while the library may still call back.
    ''' </summary>
    Private mFindDataRecord As WeChatHelperMain.WCH_record_callback_t

    Private mFindDataProgress As WeChatHelperMain.WCH_progress_callback_t

    Private mFindDataErr As WeChatHelperMain.WCH_err_callback_t

    Private mICloverProcFormHandle As Integer

    Private ia As Integer
End Class
