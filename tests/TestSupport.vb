Imports System.Reflection
Imports Microsoft.Win32

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helper: one UI thread with a message loop for frmMain's default instance (My.Forms keeps
''' one a thread), the Micromite stand-in on COM0, and a timer that records and closes message
''' boxes and answers file dialogs with NextFile, as a user would.
''' </summary>
Public Class UI
    Public Shared ReadOnly Board As New Micromite
    Public Shared ReadOnly Messages As New List(Of String)
    Public Shared ReadOnly Sample As String = Data("sample.hex")
    Public Shared NextFile As String
    Private Shared Invoker As Control
    Private Shared ReadOnly Ready As New Threading.ManualResetEvent(False)
    Private Const Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    Shared Sub New()
        ' The PE image goes beside the program, which here is the test host
        IO.File.Copy(Data("../PIC32PE.hex"), IO.Path.Combine(Application.StartupPath, "PIC32PE.hex"), True)
        Board.Open("COM0")
        Dim Loop_ As New Threading.Thread(
            Sub()
                Invoker = New Control
                Invoker.CreateControl()
                Dim Closer As New Timer With {.Interval = 50, .Enabled = True}
                AddHandler Closer.Tick, AddressOf AnswerDialogs
                Ready.Set()
                Application.Run()
            End Sub)
        Loop_.SetApartmentState(Threading.ApartmentState.STA)
        Loop_.IsBackground = True
        Loop_.Start()
    End Sub

    Public Shared Function Data(ByVal Name As String) As String
        Return IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", Name)
    End Function

    ''' <summary>
    ''' Runs Action on the UI thread, and rethrows there what it throws.
    ''' </summary>
    Public Shared Sub Run(ByVal Action As Action)
        Dim Failure As Exception = Nothing
        Ready.WaitOne()
        Invoker.Invoke(Sub()
                           Try
                               Action()
                           Catch ex As Exception
                               Failure = ex
                           End Try
                       End Sub)
        If Failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(Failure).Throw()
    End Sub

    ''' <summary>
    ''' Leaves the registry as a previous run would (Nothing: never saved) and starts the program's
    ''' main form afresh.
    ''' </summary>
    Public Shared Function Start(ByVal BurnFile As String, ByVal PortNo As Object) As frmMain
        SetKey("BurnFile", "FileName", BurnFile)
        SetKey("ComPort", "PortNo", PortNo)
        Return Show()
    End Function

    Public Shared Function Show() As frmMain
        For Each F As frmMain In Application.OpenForms.OfType(Of frmMain).ToList
            F.Close()
        Next
        Messages.Clear()
        My.Forms.frmMain.Show()
        Return My.Forms.frmMain
    End Function

    ' The key frmMain reads and writes
    Private Shared Sub SetKey(ByVal Key As String, ByVal Name As String, ByVal Value As Object)
        Dim RegPath As String = "Software\BRIBELIX\" & Application.ProductName & "\" & Key
        Registry.CurrentUser.DeleteSubKeyTree(RegPath, False)
        If Value Is Nothing Then Return
        Using K As RegistryKey = Registry.CurrentUser.CreateSubKey(RegPath)
            K.SetValue(Name, Value)
        End Using
    End Sub

    ''' <summary>
    ''' Picks the first COM port in the list, as the user picks 0, and clicks Connect.
    ''' </summary>
    Public Shared Sub Connect(ByVal F As frmMain)
        F.cboComPort.SelectedIndex = 0
        F.btnConnect.PerformClick()
    End Sub

    ''' <summary>
    ''' One of frmMain's private parts, as frmMain_Load joined them.
    ''' </summary>
    Public Shared Function Part(Of T)(ByVal F As frmMain, ByVal Name As String) As T
        Return GetType(frmMain).GetField(Name, Hidden).GetValue(F)
    End Function

    ''' <summary>
    ''' Raises one of frmMain's handlers, for the buttons that the form hides.
    ''' </summary>
    Public Shared Sub Handle(ByVal F As frmMain, ByVal Handler As String)
        GetType(frmMain).GetMethod(Handler, Hidden).Invoke(F, {F, EventArgs.Empty})
    End Sub

    Private Shared Sub AnswerDialogs(ByVal sender As Object, ByVal e As EventArgs)
        For Each F As Form In Application.OpenForms.Cast(Of Form).ToList
            Select Case F.GetType.Name
                Case "MessageBoxForm"
                    Messages.Add(F.GetType.GetField("msgbox_text", Hidden).GetValue(F))
                    F.Close()
                Case "DialogForm"
                    Dim Dialog As Object = F.GetType.GetField("owner", Hidden).GetValue(F)
                    CType(GetType(FileDialog).GetField("fileNameComboBox", Hidden).GetValue(Dialog), ComboBox).Text = NextFile
                    CType(GetType(FileDialog).GetField("openSaveButton", Hidden).GetValue(Dialog), Button).PerformClick()
            End Select
        Next
    End Sub
End Class
