' Stand-in for MATLAB's automation server (ProgId "Matlab.Application"), which can't be had here: it
' hands each statement to one GNU Octave process (octave-cli), kept for the object's life.
<Runtime.InteropServices.ProgId("Matlab.Application")>
Public Class MatlabApplication
    
    Private ReadOnly objOctave As Process
    
    Public Sub New()
        Dim objStart As New ProcessStartInfo("octave-cli", "--quiet --norc")
        objStart.UseShellExecute = False
        objStart.RedirectStandardInput = True
        objStart.RedirectStandardOutput = True
        ' Octave finds the engine-side functions (*.m) beside the program.
        objStart.WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory
        objOctave = Process.Start(objStart)
    End Sub
    
    ''' <summary>
    ''' Runs one statement and returns what Octave printed for it, an error's text included, or "".
    ''' </summary>
    Public Function Execute(ByVal strCommand As String) As String
        Const strDone As String = "--done--"
        Dim strReply As String = ""
        Dim strLine As String
        
        objOctave.StandardInput.WriteLine("eval('" & Replace(strCommand, "'", "''") & "', 'disp(lasterr())'); disp('" & strDone & "'); fflush(stdout);")
        strLine = objOctave.StandardOutput.ReadLine()
        Do Until strLine Is Nothing OrElse strLine = strDone
            strReply = strReply & strLine & vbLf
            strLine = objOctave.StandardOutput.ReadLine()
        Loop
        Return strReply
    End Function
End Class
