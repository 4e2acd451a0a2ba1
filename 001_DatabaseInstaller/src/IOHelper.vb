Imports System.IO
Imports System.Net

Namespace IOHelper

    Public Class PathHelper

        Public Shared Sub ForceExistsPath(ByVal path As String)
            If path <> "" AndAlso Not Directory.Exists(path) Then Directory.CreateDirectory(path)
        End Sub

        ''' <summary>
        ''' Se il file esiste già restituisce un nome libero accanto ad esso: nome(1).ext, nome(2).ext, ...
        ''' </summary>
        Public Shared Function GetFileNameVerifingIfExists(ByVal fileName As String) As String
            Dim nomeLibero As String = fileName
            Dim contatore As Integer = 0
            Do While File.Exists(nomeLibero)
                contatore += 1
                nomeLibero = Path.Combine(Path.GetDirectoryName(fileName), _
                                          String.Format("{0}({1}){2}", Path.GetFileNameWithoutExtension(fileName), contatore, Path.GetExtension(fileName)))
            Loop
            Return nomeLibero
        End Function

        ''' <summary>
        ''' True quando il server risponde con successo ad una richiesta HEAD del file remoto.
        ''' </summary>
        Public Shared Function WebFileExists(ByVal url As String) As Boolean
            Try
                Dim request As HttpWebRequest = CType(WebRequest.Create(url), HttpWebRequest)
                request.Method = "HEAD"
                Using response As HttpWebResponse = CType(request.GetResponse(), HttpWebResponse)
                    Return response.StatusCode = HttpStatusCode.OK
                End Using
            Catch ex As WebException
                Return False
            End Try
        End Function

        ''' <summary>
        ''' True quando il file esiste ed è aperto altrove, cioè non può essere aperto in modo esclusivo.
        ''' </summary>
        Public Shared Function IsFileInUse(ByVal fileName As String) As Boolean
            If Not File.Exists(fileName) Then Return False
            Try
                Using fs As New FileStream(fileName, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                End Using
                Return False
            Catch ex As IOException
                Return True
            End Try
        End Function

    End Class

End Namespace
