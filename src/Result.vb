' Builds a MATLAB call from the finished trials in ItemList and returns the score MATLAB prints.
' Execute routes index 0 to CalculateBlockedResults with no range, so the current selection is
' scored and the score is shown in a message box. With an explicit start and end index, that range
' is walked instead and the score is returned without a message. Output must be connected
' (gblnOutputStable) first. For each item with status FinishedOK, ten columns are gathered into
' ten comma-separated strings that become MATLAB array arguments.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Module Result
	
    ''' <summary>
    ''' Only index 0 does anything; any other value is ignored, and the returned score is discarded.
    ''' </summary>
    Sub Execute(ByRef lIndex As Integer)
        '---------------------------------------------------------------------------------
        Select Case lIndex
            Case 0
                CalculateBlockedResults() 'calculate all
            Case Else
        End Select
    End Sub
    ''' <summary>
    ''' A value of -1 in either argument selects the list's selection mode. Otherwise lStart to lEnd
    ''' is an inclusive index range. If lStart is greater than lEnd, nothing is collected and the
    ''' result is "". Failures end in an empty string, except runtime errors (see the handler).
    ''' </summary>
    Function CalculateBlockedResults(Optional ByVal lStart As Integer = -1, Optional ByVal lEnd As Integer = -1) As String 'calculates remaining trial result, after ESC was pressed for instance
        '---------------------------------------------------------------------------------
        
        Dim st As String
        Dim strResultAzimuth As String
        Dim strResultElevation As String
        Dim strResultEar As String
        Dim strResultGradType As String
        Dim strResultGradWarp As String
        Dim strResultMonoDelay As String
        Dim strResultSpectralContrast As String
        Dim strAmp As String
        Dim strResultSoundFile As String
        Dim strResultResponse As String
        On Error GoTo eh
        
        ' Each accumulator starts as Nothing so the "= Nothing" tests below can tell the first
        ' appended value, which takes no ", " prefix, from later ones.
        st = Nothing
        strResultAzimuth = Nothing
        strResultElevation = Nothing
        strResultEar = Nothing
        strResultGradType = Nothing
        strResultGradWarp = Nothing
        strResultMonoDelay = Nothing
        strResultSpectralContrast = Nothing
        strAmp = Nothing
        strResultSoundFile = Nothing
        strResultResponse = Nothing
        
        ' Without a stable output connection nothing is built or sent to MATLAB. The message text
        ' in st is not shown; the caller just receives "".
        If gblnOutputStable = False Then
            st = "Not connected to Output!"
            GoTo saveExit
        End If
        
        Dim i As Integer
        
        With ItemList
            
            ' Uses Or, not OrElse, so both arguments are tested. Either one left at -1 is enough
            ' to fall back to the selection.
            If (lStart = -1 Or lEnd = -1) Then
                Dim arr() As Integer  'VB does not allow directly .SelectedItems(i)
                arr = ItemList.SelectedItems
                ' An empty selection arrives as Nothing here. An empty array would skip the loop
                ' and be caught by the azimuth check after the loops.
                If arr Is Nothing Then
                    st = "No valid/finished items."
                    GoTo saveExit
                End If
                
                For i = 0 To arr.Length - 1
                    ' Items of any other status are skipped entirely. Each accepted item appends
                    ' to all ten lists, so the Nth entry of every array refers to the same item.
                    If .ItemStatus(arr(i), "") = clsItemList.Status.FinishedOK Then
                        If strResultAzimuth = Nothing Then
                            strResultAzimuth = .Item(arr(i), "Azimuth")
                        Else
                            strResultAzimuth = strResultAzimuth & ", " & .Item(arr(i), "Azimuth")
                        End If
                        If strResultElevation = Nothing Then
                            strResultElevation = .Item(arr(i), "Elevation")
                        Else
                            strResultElevation = strResultElevation & ", " & .Item(arr(i), "Elevation")
                        End If
                        If strResultEar = Nothing Then
                            strResultEar = .Item(arr(i), "Ear")
                        Else
                            strResultEar = strResultEar & ", " & .Item(arr(i), "Ear")
                        End If
                        If strResultGradType = Nothing Then
                            strResultGradType = .Item(arr(i), "GRADIENT TYPE")
                        Else
                            strResultGradType = strResultGradType & ", " & .Item(arr(i), "GRADIENT TYPE")
                        End If
                        If strResultGradWarp = Nothing Then
                            strResultGradWarp = .Item(arr(i), "Gradient Warping")
                        Else
                            strResultGradWarp = strResultGradWarp & ", " & .Item(arr(i), "Gradient Warping")
                        End If
                        
                        If strResultMonoDelay = Nothing Then
                            strResultMonoDelay = .Item(arr(i), "MONAURAL DELAY")
                        Else
                            strResultMonoDelay = strResultMonoDelay & ", " & .Item(arr(i), "MONAURAL DELAY")
                        End If
                        
                        If strResultSpectralContrast = Nothing Then
                            strResultSpectralContrast = .Item(arr(i), "SPECTRAL CONTRAST")
                        Else
                            strResultSpectralContrast = strResultSpectralContrast & ", " & .Item(arr(i), "SPECTRAL CONTRAST")
                        End If
                        
                        If strAmp = Nothing Then
                            strAmp = .Item(arr(i), "AMP")
                        Else
                            strAmp = strAmp & ", " & .Item(arr(i), "AMP")
                        End If
                        If strResultSoundFile = Nothing Then
                            ' SOUND is turned into a MATLAB char literal. It is wrapped in single
                            ' quotes and embedded quotes are doubled, e.g. it's.wav becomes
                            ' 'it''s.wav'.
                            strResultSoundFile = "'" & Replace(.Item(arr(i), "SOUND"), "'", "''") & "'"
                        Else
                            strResultSoundFile = strResultSoundFile & ", '" & Replace(.Item(arr(i), "SOUND"), "'", "''") & "'"
                        End If
                        If strResultResponse = Nothing Then
                            strResultResponse = .Item(arr(i), "RESPONSE")
                        Else
                            strResultResponse = strResultResponse & ", " & .Item(arr(i), "RESPONSE")
                        End If
                    End If
                Next
                
            Else
                
                ' Indexes in this range are passed straight to ItemStatus and Item without any
                ' bounds check here.
                For i = lStart To lEnd
                    If .ItemStatus(i, "") = clsItemList.Status.FinishedOK Then
                        If strResultAzimuth = Nothing Then
                            strResultAzimuth = .Item(i, "Azimuth")
                        Else
                            strResultAzimuth = strResultAzimuth & ", " & .Item(i, "Azimuth")
                        End If
                        If strResultElevation = Nothing Then
                            strResultElevation = .Item(i, "Elevation")
                        Else
                            strResultElevation = strResultElevation & ", " & .Item(i, "Elevation")
                        End If
                        If strResultEar = Nothing Then
                            strResultEar = .Item(i, "Ear")
                        Else
                            strResultEar = strResultEar & ", " & .Item(i, "Ear")
                        End If
                        If strResultGradType = Nothing Then
                            strResultGradType = .Item(i, "GRADIENT TYPE")
                        Else
                            strResultGradType = strResultGradType & ", " & .Item(i, "GRADIENT TYPE")
                        End If
                        If strResultGradWarp = Nothing Then
                            strResultGradWarp = .Item(i, "Gradient Warping")
                        Else
                            strResultGradWarp = strResultGradWarp & ", " & .Item(i, "Gradient Warping")
                        End If
                        
                        If strResultMonoDelay = Nothing Then
                            strResultMonoDelay = .Item(i, "MONAURAL DELAY")
                        Else
                            strResultMonoDelay = strResultMonoDelay & ", " & .Item(i, "MONAURAL DELAY")
                        End If
                        
                        If strResultSpectralContrast = Nothing Then
                            strResultSpectralContrast = .Item(i, "SPECTRAL CONTRAST")
                        Else
                            strResultSpectralContrast = strResultSpectralContrast & ", " & .Item(i, "SPECTRAL CONTRAST")
                        End If
                        
                        If strAmp = Nothing Then
                            strAmp = .Item(i, "AMP")
                        Else
                            strAmp = strAmp & ", " & .Item(i, "AMP")
                        End If
                        If strResultSoundFile = Nothing Then
                            strResultSoundFile = "'" & Replace(.Item(i, "SOUND"), "'", "''") & "'"
                        Else
                            strResultSoundFile = strResultSoundFile & ", '" & Replace(.Item(i, "SOUND"), "'", "''") & "'"
                        End If
                        If strResultResponse = Nothing Then
                            strResultResponse = .Item(i, "RESPONSE")
                        Else
                            strResultResponse = strResultResponse & ", " & .Item(i, "RESPONSE")
                        End If
                    End If
                Next
            End If
            
        End With
        
        ' Azimuth is the only list tested. Every accepted item writes to it, so it stays Nothing
        ' exactly when no finished item was found.
        If strResultAzimuth = Nothing Then
            st = "No valid/finished items."
            GoTo saveExit
        End If
        
        ' For two finished items with azimuths 30 and 60, this yields
        ' "result=CalculateBlockedResults([30, 60],[...],...);". The trailing semicolon suppresses
        ' MATLAB's echo of the assignment.
        st = "result=CalculateBlockedResults([" & strResultAzimuth & "],[" & strResultElevation & "],[" & strResultEar & "],[" & _
            strResultGradType & "],[" & strResultGradWarp & "],[" & strResultMonoDelay & "],[" & strResultSpectralContrast & _
            "],[" & strAmp & "],[" & strResultSoundFile & "],[" & strResultResponse & "]);"
        
        ' The assignment is expected to print nothing. Any text returned here is treated as a
        ' failure and leads to an empty result.
        st = Matlab(st)
        
        If Len(st) > 0 Then
            GoTo saveExit
        End If
        
        Dim strResult As String
        ' disp prints the stored score, which is the only way its value comes back as text through
        ' Matlab.
        strResult = Matlab("disp(result);")
        
        ' st is always empty at this point, because non-empty output already jumped to saveExit.
        If Len(st) = 0 Then
            ' Only selection mode shows a message box. Range calls are assumed to handle the
            ' returned string themselves.
            If lStart = -1 Or lEnd = -1 Then
                ' Trim removes the padding that disp puts around numbers before the score is
                ' shown.
                MsgBox("Score of Selected Items: " & Trim(strResult), MsgBoxStyle.Information, "Blocked Results")
            End If
            CalculateBlockedResults = strResult
            Exit Function
        End If
        
saveExit:
        
        ' Every handled failure path ends here, so callers see "" rather than an error message.
        CalculateBlockedResults = ""
        Exit Function
        
eh:
        ' After reporting the error the function ends without assigning a result, so it returns
        ' Nothing rather than "".
        MsgError(ErrorToString, "CalculateBlockedResults")
    End Function
End Module
