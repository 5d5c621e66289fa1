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
    Private Shared Function qqTableRecovery(ByVal dbDir As String, ByVal err As WeChatHelperMain.recovery_err_result_callback_t, ByVal result As WeChatHelperMain.QQrecovery_result_callback_t, ByVal progress As WeChatHelperMain.QQrecovery_progress_callback_t) As Integer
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

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> Public Delegate Sub WCH_record_callback_t(ByVal text As String)
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> Public Delegate Sub WCH_progress_callback_t(ByVal percent As Integer)
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> Public Delegate Sub WCH_err_callback_t(ByVal text As String)
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> Public Delegate Sub recovery_err_result_callback_t(ByVal text As String)
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> Public Delegate Sub QQrecovery_result_callback_t(ByVal text As String)
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> Public Delegate Sub QQrecovery_progress_callback_t(ByVal percent As Integer)

    <StructLayout(LayoutKind.Sequential)> _
    Public Structure COPYDATASTRUCT
        Public dwData As Integer
        Public cbData As Integer
        <MarshalAs(UnmanagedType.LPStr)> Public lpData As String
    End Structure

    ''' <summary>
    ''' Arguments: the parent window's handle, then the library's command line, or "qq" and a database folder.
    ''' </summary>
    Private Sub WeChatHelperMain_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try
            Dim args = My.Application.CommandLineArgs
            mICloverProcFormHandle = CInt(args(0))
            If args(1) = "qq" Then
                WCHelper.Log("qqTableRecovery: " & qqTableRecovery(args(2), AddressOf OnErr, AddressOf OnRecord, AddressOf OnProgress))
            Else
                mFindDataRecord = AddressOf OnRecord
                mFindDataProgress = AddressOf OnProgress
                mFindDataErr = AddressOf OnErr
                WCHelper.Log("FindWeChatDataNative: " & FindWeChatDataNative(args(1), mFindDataRecord, mFindDataProgress, mFindDataErr))
            End If
        Catch ex As Exception
            WCHelper.LogException(ex.ToString(), "WeChatHelperMain_Load")
        End Try
        Me.Close()
    End Sub

    Private Sub OnRecord(ByVal text As String)
        SendToParent(1, text)
    End Sub

    Private Sub OnProgress(ByVal percent As Integer)
        SendToParent(2, percent.ToString())
    End Sub

    Private Sub OnErr(ByVal text As String)
        SendToParent(3, text)
    End Sub

    ''' <summary>
    ''' Hands a callback on to the parent window as WM_COPYDATA; cbData counts the closing zero.
    ''' </summary>
    Private Sub SendToParent(ByVal kind As Integer, ByVal text As String)
        Dim data As COPYDATASTRUCT
        data.dwData = kind
        data.cbData = System.Text.Encoding.Default.GetByteCount(text) + 1
        data.lpData = text
        SendMessage(mICloverProcFormHandle, &H4A, Me.Handle.ToInt32(), data)
    End Sub
End Class
