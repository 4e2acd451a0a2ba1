' Wraps the shell's FindExecutable to find which program is registered to open a given file, and
' uses it to check that a PDF viewer is installed. FindExecutable returns either the program path
' or an "Error: (code)" string, which CheckPresenzaReaderFilePDF detects by substring.
Imports System.Runtime.InteropServices

Public Class Win32API

    <DllImport("shell32.dll", EntryPoint:="FindExecutable")>
    Public Shared Function FindExecutableA(ByVal lpFile As String,
                                           ByVal lpDirectory As String,
                                           ByVal lpResult As System.Text.StringBuilder) As IntPtr
    End Function

    Public Shared Function FindExecutable(ByVal pv_strFilename As String) As String
        Dim m_sbExecutablePath As New System.Text.StringBuilder(1024)
        Dim m_lResult As Long = 0
        Dim m_strReturnString As String

        m_lResult = FindExecutableA(pv_strFilename, _
                                    String.Empty, _
                                    m_sbExecutablePath)
        ' In the shell API, return values of 32 or less are error codes; the 1024-character buffer
        ' receives the path.
        If (m_lResult > 32) Then
            m_strReturnString = m_sbExecutablePath.ToString()
        Else
            m_strReturnString = String.Format("Error: ({0})", m_lResult)
        End If

        Return m_strReturnString
    End Function

    Public Shared Function CheckPresenzaReaderFilePDF(nomeFilePDF As String) As Boolean
        Dim pathReader As String
        pathReader = FindExecutable(nomeFilePDF)
        ' On failure the user is told and a web page opens in the default browser.
        If pathReader.Contains("Error:") Then
            Beep()
            MsgBox("Per aprire questo documento occorre installare il software ACROBAT READER", MsgBoxStyle.Information, "Metodo CheckPresenzaReaderFilePDF")
            System.Diagnostics.Process.Start("https://get.adobe.com/it/reader/enterprise/")
            Return False
        End If
        Return True
    End Function

End Class
