Imports System.Reflection

Public Class cls_ThisApp
    Private mAppPath As String
    Private mExeName As String
    Private mExeVersion As String
    Private mLocalPCName As String
    Private mPrgName As String


    Public ReadOnly Property LocalPCName() As String
        Get
            Return mLocalPCName
        End Get

    End Property

    Public ReadOnly Property ExeVersion() As String
        Get
            Return mExeVersion
        End Get

    End Property


    Public ReadOnly Property AppPath() As String
        Get
            Return mAppPath
        End Get

    End Property


    Public ReadOnly Property ExeName() As String
        Get
            Return mExeName
        End Get

    End Property

    Public ReadOnly Property PrgName() As String
        Get
            Return mPrgName
        End Get

    End Property

    'Close Button oben rechts ein oder ausblenden

    Const MF_BYPOSITION As Integer = &H400
    Const MF_REMOVE As Integer = &H1000
    Const MF_DISABLED As Integer = &H2

    Private Declare Function RemoveMenu Lib "user32" (ByVal hMenu As IntPtr, ByVal nPosition As Integer, ByVal wFlags As Integer) As IntPtr
    Private Declare Function GetSystemMenu Lib "user32" (ByVal hwnd As IntPtr, ByVal bRevert As Boolean) As IntPtr
    Private Declare Function GetMenuItemCount Lib "user32" (ByVal hMenu As IntPtr) As Integer
    Private Declare Function DrawMenuBar Lib "user32" (ByVal hwnd As IntPtr) As Boolean

    Friend Sub DisableCloseButton(ByVal hwnd As IntPtr)
        Dim hMenu As IntPtr
        Dim menuItemCount As Integer
        hMenu = GetSystemMenu(hwnd, False)
        menuItemCount = GetMenuItemCount(hMenu)
        ' Remove the Close menu item and the separator above it.
        RemoveMenu(hMenu, menuItemCount - 1, MF_BYPOSITION Or MF_DISABLED)
        RemoveMenu(hMenu, menuItemCount - 2, MF_BYPOSITION Or MF_DISABLED)
        ' Update the title bar to reflect the menu item removal.
        DrawMenuBar(hwnd)
    End Sub

    Friend Sub EnableCloseButton(ByVal hwnd As IntPtr)
        Dim hMenu As IntPtr
        Dim menuItemCount As Integer
        ' Passing True resets the system menu to its default state, which brings back the Close
        ' item.
        hMenu = GetSystemMenu(hwnd, True)
        menuItemCount = GetMenuItemCount(hMenu)
        ' Remove the Close menu item and the separator above it.
        RemoveMenu(hMenu, menuItemCount - 1, MF_BYPOSITION)
        ' Update the title bar to reflect the menu item removal.
        DrawMenuBar(hwnd)
    End Sub

    Sub New()

        Dim MyErr As Integer = 10

        Try

            MyErr = 20
            mAppPath = System.Reflection.Assembly.GetExecutingAssembly.Location()

            MyErr = 30
            ' Dir returns only the file name, which the next steps use to derive the program name
            ' and to cut the folder from the full path.
            mExeName = Dir(mAppPath)

            MyErr = 40
            Dim sNameParts As String() = Split(mExeName, ".")
            MyErr = 50
            ' The program name is the text before the first dot, so "Tool.Data.exe" gives "Tool".
            mPrgName = sNameParts(0)

            MyErr = 60
            ' The file name is cut from the end of the full path, so "C:\Apps\Tool.exe" gives
            ' "C:\Apps\" with its trailing separator.
            mAppPath = IO.Path.GetFullPath(Left(mAppPath, Len(mAppPath) - Len(mExeName)))

            MyErr = 70
            mLocalPCName = System.Environment.MachineName

            MyErr = 80
            Dim major As Integer = System.Reflection.Assembly.GetExecutingAssembly.GetName().Version.Major
            MyErr = 90
            Dim minor As Integer = System.Reflection.Assembly.GetExecutingAssembly.GetName().Version.Minor
            MyErr = 100
            Dim build As Integer = System.Reflection.Assembly.GetExecutingAssembly.GetName().Version.Build
            MyErr = 110
            Dim revision As Integer = System.Reflection.Assembly.GetExecutingAssembly.GetName().Version.Revision
            MyErr = 120
            mExeVersion = System.Reflection.Assembly.GetExecutingAssembly.GetName().Version.ToString()
            MyErr = 130
            MyErr = 140

        Catch ex As Exception

            ' On any failure the error is written to the event log under "YZebra" and the
            ' constructor returns, so fields not yet set stay Nothing.
            MyErr = 150

            Dim loSubName As String = "ClsThisApp.New()"

            MyErr = 160
            norviza.dy_sErrorMessage = CStr(Err.Number) & " - " & Err.Source & " - " & Err.Description

            MyErr = 170
            EventLog.WriteEntry("YZebra", String.Format("{0} - {1} - {2}", Date.Now.ToString, loSubName, norviza.dy_sErrorMessage), EventLogEntryType.Error)

            MyErr = 180

            Exit Sub

        End Try


    End Sub

End Class

Public Class PleaseWait
    Implements IDisposable

    ' Keep a reference to the splash form.
    Private waitSplash As Form
    ' Keep a reference to a location where the splash should be shown.
    Private waitLocation As Point

    ' Shows the splash on a background STA thread and returns once it is shown, all its controls
    ' created on that thread, so that WriteStatus and Dispose can reach it.
    Public Sub New(ByVal splash As Form, ByVal x As Integer, ByVal y As Integer)
        Dim shown As New Threading.ManualResetEvent(False)
        waitSplash = splash
        waitLocation = New Point(x, y)
        AddHandler waitSplash.Shown, Sub() shown.Set()
        Dim t As New Threading.Thread(AddressOf workerThread)
        t.SetApartmentState(Threading.ApartmentState.STA)
        t.IsBackground = True
        t.Start()
        shown.WaitOne(10000)
    End Sub

    ' The Dispose() method calls stopThread using Invoke(), which closes the splash after execution has returned to the main thread.
    Public Sub Dispose() Implements System.IDisposable.Dispose
        ' Invoke runs Close on the thread that owns the splash, and the caller waits until it has
        ' finished.
        waitSplash.Invoke(New MethodInvoker(AddressOf stopThread))
    End Sub

    ' stopThread uses Close() to close the splash window.
    ' It is invoked with the Invoke() call in the Dispose() method so that closing it happens after
    ' execution has returned to the main thread; otherwise, the main thread remains suspended while closing it.
    Private Sub stopThread()
        waitSplash.Close()
    End Sub

    ' Writes sText to the title of the splash form, on the thread that owns the splash.
    Public Sub WriteStatus(ByVal sText As String)
        waitSplash.Invoke(Sub() waitSplash.Text = sText)
    End Sub

    ' workerThread does all the work of creating and showing the splash form.
    Private Sub workerThread()
        With waitSplash
            ' Point(0, 0) means no location was given, so the splash cannot be placed exactly at
            ' the top-left corner.
            If waitLocation = New Point(0, 0) Then
                .StartPosition = FormStartPosition.CenterScreen
            Else
                .Location = waitLocation
            End If
            .TopMost = True
        End With
        ' Application.Run blocks this thread and runs the splash's message loop until the splash
        ' is closed.
        Application.Run(waitSplash)
    End Sub

End Class
