' Helpers of the tests: windows driven on the test's own thread, message boxes read and closed,
' and the SQL Server Express stand-in reached as the installer reaches it.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Helpers

    Public Const Server As String = ".\SQLEXPRESS"

    ''' <summary>
    ''' Runs action on this thread; a timer records the text of every message box it opens and closes
    ''' it, and calls onTick, if given, at each tick. onCallback, if given, runs on this thread just
    ''' before each callback posted to it meanwhile, such as a download's progress and completion.
    ''' After a minute every window is closed, so that no test hangs.
    ''' </summary>
    Public Function Run(action As Action, Optional onTick As Action = Nothing, Optional onCallback As Action = Nothing) As List(Of String)
        Dim messages As New List(Of String)
        Dim limit As Date = Date.Now.AddMinutes(1)
        Dim previous As Threading.SynchronizationContext = Threading.SynchronizationContext.Current
        WindowsFormsSynchronizationContext.AutoInstall = False
        Threading.SynchronizationContext.SetSynchronizationContext(New WatchingContext With {.OnCallback = onCallback})
        Using timer As New Timer() With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       If onTick IsNot Nothing Then onTick()
                                       If Date.Now > limit Then
                                           For Each window As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                               window.Close()
                                           Next
                                       End If
                                       For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                                           messages.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                                           box.Close()
                                       Next
                                   End Sub
            timer.Start()
            Try
                action()
            Finally
                Threading.SynchronizationContext.SetSynchronizationContext(previous)
                WindowsFormsSynchronizationContext.AutoInstall = True
            End Try
        End Using
        Return messages
    End Function

    Private Class WatchingContext
        Inherits Threading.SynchronizationContext
        Public OnCallback As Action
        Private ReadOnly windows As New WindowsFormsSynchronizationContext()
        Public Overrides Sub Post(callback As Threading.SendOrPostCallback, state As Object)
            windows.Post(Sub(s)
                            If OnCallback IsNot Nothing Then OnCallback()
                            callback(s)
                        End Sub, state)
        End Sub
    End Class

    ''' <summary>
    ''' Focuses the control, as a user moving to it does, and lets the window handle it.
    ''' </summary>
    Public Sub MoveTo(control As Control)
        control.Focus()
        Application.DoEvents()
    End Sub

    Public Sub WaitFor(condition As Func(Of Boolean))
        Dim limit As Date = Date.Now.AddSeconds(30)
        While Not condition() AndAlso Date.Now < limit
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
    End Sub

    Public Function Find(Of T As Control)(form As Form, name As String) As T
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>
    ''' Calls a form's private event handler, as a click on its control does.
    ''' </summary>
    Public Sub Handler(form As Object, name As String)
        form.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {Nothing, Nothing})
    End Sub

    Public Function ShownInstaller() As frmSetupServer
        Dim form As New frmSetupServer()
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    Public Function Master() As String
        Return DBHelper.GetConnectionString(Server, "master", DBHelper.autenticationTypes.windows, "", "")
    End Function

    Public Function Scalar(database As String, sql As String) As Object
        Using con As New SqlConnection(DBHelper.GetConnectionString(Server, database, DBHelper.autenticationTypes.windows, "", ""))
            con.Open()
            Return New SqlCommand(sql, con).ExecuteScalar()
        End Using
    End Function

    Public Sub DropIfExists(ParamArray databases() As String)
        For Each database As String In databases
            DBHelper.DropDatabase(Master(), database)
        Next
    End Sub

    ''' <summary>
    ''' Puts first on PATH a program of that name that records its arguments in the file returned.
    ''' </summary>
    Public Function RecordingProgram(name As String) As String
        Dim folder As String = Path.Combine(Application.StartupPath, "recorders")
        Dim record As String = Path.Combine(folder, name & ".txt")
        Directory.CreateDirectory(folder)
        File.Delete(record)
        File.WriteAllText(Path.Combine(folder, name), "#!/bin/sh" & vbLf & "echo ""$@"" >> """ & record & """" & vbLf)
        Process.Start("chmod", "+x """ & Path.Combine(folder, name) & """").WaitForExit()
        If Not Environment.GetEnvironmentVariable("PATH").StartsWith(folder) Then
            Environment.SetEnvironmentVariable("PATH", folder & ":" & Environment.GetEnvironmentVariable("PATH"))
        End If
        Return record
    End Function

End Module
