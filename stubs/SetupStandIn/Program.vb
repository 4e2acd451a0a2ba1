' Stand-in for the setup programs of TOAD and Express Profiler, which the installer downloads and
' runs: it records beside itself that it ran, with its arguments, and exits 0.
Imports System.IO

Module Program

    Function Main(args As String()) As Integer
        Dim self As String = Reflection.Assembly.GetExecutingAssembly().Location
        File.AppendAllText(self & ".ran.txt", DateTime.Now.ToString("s") & " " & String.Join(" ", args) & Environment.NewLine)
        Console.WriteLine("{0} ran with: {1}", Path.GetFileName(self), String.Join(" ", args))
        Return 0
    End Function

End Module
