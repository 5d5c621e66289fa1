Imports System.IO
Imports System.Reflection.Emit
Imports System.Threading
Public Class WCHelper
    Public Shared ReadOnly Property AppFolder() As String
        Get
            Return mAppFolder
        End Get
    End Property
    ''' <summary>
    ''' Set once by the shared constructor, which runs before any shared member of the class is
    ''' first used.
    ''' </summary>
    Shared mAppFolder As String = String.Empty
    Shared mExceptionFolder As String = ""
    Shared lockException As New Object
    Public Shared ReadOnly Property ExceptionFolder() As String
        Get
            ' The path is built and the folder created on the first read only, and later reads
            ' return the cached path. Directory.CreateDirectory does nothing if the folder already
            ' exists.
            If mExceptionFolder = "" Then
                mExceptionFolder = AppFolder + "\Exception"
                Directory.CreateDirectory(mExceptionFolder)
            End If
            Return mExceptionFolder
        End Get
    End Property
    ''' <summary>
    ''' Picks the first existing folder among the AppDomain base directory, the startup path and
    ''' the current directory. The current directory is used without checking that it exists.
    ''' </summary>
    Shared Sub New()
        ' The trailing backslash is trimmed so callers can append "\name", e.g. "C:\App\"
        ' becomes "C:\App".
        mAppFolder = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("\"c)
        If Not Directory.Exists(mAppFolder) Then
            mAppFolder = Application.StartupPath().TrimEnd("\"c)
            If Not Directory.Exists(mAppFolder) Then
                mAppFolder = Environment.CurrentDirectory.TrimEnd("\"c)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Holds the caller for the given seconds while pumping the message loop every 10 ms, so forms
    ''' keep repainting and handling input. A zero or negative value returns at once because endTime
    ''' is not after the current time.
    ''' </summary>
    Public Shared Sub WaitSeconds(ByVal timer As Double)
        Dim endTime As DateTime = DateTime.Now.AddSeconds(timer)
        Do While DateTime.Now < endTime
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
    End Sub
    Public Shared Sub LogException(ByVal strText As String, ByVal funcTitle As String)
        ' The lock serialises writers within this process so that appended lines do not
        ' interleave.
        SyncLock lockException
            ' Each entry is one tab-separated line: timestamp, funcTitle, then strText.
            File.AppendAllText(ExceptionFolder + "\Exception.log", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + vbTab + funcTitle + vbTab + strText + vbCrLf)
        End SyncLock
    End Sub
    Public Shared Function IsTestMode() As Boolean
        Return True
    End Function
    Public Shared Function IsDebug() As Boolean
        Return True
    End Function
    Shared lockerObj As New Object
    Public Shared Sub Log(ByVal text As String)
        ' Uses its own lock, separate from the one for Exception.log, so writes to the two logs do
        ' not wait on each other.
        SyncLock lockerObj
            File.AppendAllText(AppFolder + "\Log.txt", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + vbTab + text + vbCrLf)
        End SyncLock
    End Sub
    Shared mLstIllegalASCII As List(Of Char) = Nothing

    ''' <summary>
    ''' Built on first read: characters 0 to 31 except tab (9), line feed (10) and carriage return
    ''' (13), which gives 29 characters.
    ''' </summary>
    Public Shared ReadOnly Property LstIllegalASCII() As List(Of Char)
        Get
            If mLstIllegalASCII Is Nothing Then
                mLstIllegalASCII = New List(Of Char)
                For i As Integer = 0 To 31
                    If i <> 9 AndAlso i <> 10 AndAlso i <> 13 Then mLstIllegalASCII.Add(Chr(i))
                Next
            End If
            Return mLstIllegalASCII
        End Get
    End Property
End Class
