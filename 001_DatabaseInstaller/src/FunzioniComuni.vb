Imports System.Management
Imports Microsoft.Win32

''' <summary>
''' Funzioni di uso comune richiamate dalle form e dagli helper del progetto, e avvio del programma.
''' </summary>
Public Module FunzioniComuni

    ''' <summary>
    ''' frmSetupServer si chiude impostando DialogResult, quindi va mostrata in modo modale.
    ''' </summary>
    Public Sub Main()
        Call New frmSetupServer().ShowDialog()
    End Sub

    Public Sub CursoreClessidra()
        Cursor.Current = Cursors.WaitCursor
    End Sub

    Public Sub CursoreDefault()
        Cursor.Current = Cursors.Default
    End Sub

    Public Function PathCombine(ByVal path1 As String, ByVal path2 As String) As String
        Return IO.Path.Combine(path1, path2)
    End Function

    ''' <summary>
    ''' Legge i nomi delle istanze che il setup di SQL Server registra sotto Instance Names\SQL.
    ''' </summary>
    Public Function ExistSqlServerInstance(ByVal instanceName As String) As Boolean
        Using key As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Microsoft SQL Server\Instance Names\SQL")
            If key Is Nothing Then Return False
            For Each nome As String In key.GetValueNames()
                If String.Equals(nome, instanceName, StringComparison.OrdinalIgnoreCase) Then Return True
            Next
        End Using
        Return False
    End Function

    Public Function getWMIInfo(ByVal wmiProperty As String, ByVal wmiClass As String) As String
        Using searcher As New ManagementObjectSearcher("SELECT " & wmiProperty & " FROM " & wmiClass)
            For Each obj As ManagementBaseObject In searcher.Get()
                Return CStr(obj(wmiProperty))
            Next
        End Using
        Return ""
    End Function

    ''' <summary>
    ''' Nome breve della versione di Windows, per esempio "WinXP" o "Win2003"; "" se non riconosciuta.
    ''' </summary>
    Public Function GetOSVersion() As String
        Dim versione As Version = Environment.OSVersion.Version
        If Environment.OSVersion.Platform <> PlatformID.Win32NT Then Return ""
        Select Case versione.Major * 10 + versione.Minor
            Case 50 : Return "Win2000"
            Case 51 : Return "WinXP"
            Case 52 : Return "Win2003"
            Case 60 : Return "WinVista"
            Case 61 : Return "Win7"
            Case 62 : Return "Win8"
            Case 63 : Return "Win81"
            Case 100 : Return "Win10"
            Case Else : Return ""
        End Select
    End Function

End Module
