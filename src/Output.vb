Option Strict Off
Option Explicit On
''' <summary>
''' The program's connection to the MATLAB engine, through its automation server.
''' </summary>
Module Output
    
    ''' <summary>
    ''' True only once the program has connected to the engine.
    ''' </summary>
    Public gblnOutputStable As Boolean
    Private gobjMatlab As Object
    
    Sub ConnectOutput()
        '---------------------------------------------------------------------------------
        gobjMatlab = CreateObject("Matlab.Application")
        gblnOutputStable = True
    End Sub
    
    ''' <summary>
    ''' Sends one statement to the engine and returns what it printed, the text of an error included;
    ''' empty when it printed nothing.
    ''' </summary>
    Function Matlab(ByVal strCommand As String) As String
        Return gobjMatlab.Execute(strCommand)
    End Function
    
    Sub MsgError(ByVal strError As String, ByVal strSource As String)
        MsgBox(strError, MsgBoxStyle.Critical, strSource)
    End Sub
End Module
