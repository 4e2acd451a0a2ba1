' The configurator's window: its start and step 1.
Imports DatabaseConfigurator
Imports Microsoft.Win32

Public Class ConfiguratorTests

    <Fact>
    Public Sub StartShowsTheWindow()
        Dim shown As frmDatabaseConfigurator = Nothing
        Dim wasVisible As Boolean = False
        ' Main is looked up as a static method whether it is public or not, so the test starts the
        ' window through the program's own entry point rather than by building the form itself.
        Dim main As Reflection.MethodInfo = GetType(frmDatabaseConfigurator).GetMethod("Main", Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Run(Sub() main.Invoke(Nothing, Nothing),
            Sub()
                ' This runs on every tick of Run's timer while Main is running; until the window
                ' exists the tick returns early and checks again on the next tick.
                shown = Application.OpenForms.OfType(Of frmDatabaseConfigurator)().FirstOrDefault()
                If shown Is Nothing Then Return
                ' Visibility is read before Close, because a closed form no longer reports itself
                ' as visible.
                wasVisible = shown.Visible
                shown.Close()
            End Sub)
        Assert.True(wasVisible)
    End Sub

    <Fact>
    Public Sub Step1FallsBackToTheRegistryThenStartsStep5()
        Const Key As String = "SOFTWARE\Microsoft\Microsoft SQL Server\MSSQL10.SQLEXPRESS\MSSQLServer"
        ' CreateSubKey opens the key or creates it, and DeleteValue with False does not fail when
        ' LoginMode is already absent, so the handler has to write the value itself.
        Registry.LocalMachine.CreateSubKey(Key).DeleteValue("LoginMode", False)
        Dim form As New frmDatabaseConfigurator()
        form.Show()
        ' The handler's message boxes are recorded in the order they open; the first is not
        ' checked.
        Dim messages As List(Of String) = Run(Sub() Handler(form, "btnCambiaModalitàAutenticazione_Click"))
        Assert.Equal("In alternativa all'operazione precedente si procederà alla modifica della modalità di login agendo sul registry", messages(1))
        Assert.Equal("Modalità di autenticazione mista impostata correttamente", messages(2))
        Assert.Equal("SQL Server verrà riavviato automaticamente per attivare le modifiche.", messages(3))
        ' Step 5 starts RiavviaSqlServer.bat, which Mono can't open: its own message comes last.
        Assert.Equal(5, messages.Count)
        ' The registry value must now be 2, which the third message reports as the mixed
        ' authentication mode.
        Assert.Equal(2, Registry.LocalMachine.OpenSubKey(Key).GetValue("LoginMode"))
        form.Close()
    End Sub

End Class
