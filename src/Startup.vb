Option Strict Off
Option Explicit On
''' <summary>
''' The start: ExpSuite.exe ITEMLIST [INDEX ...] loads the item list, selects the items with the given
''' 0-based indices, connects to the engine and scores the selection.
''' </summary>
Module Startup
    
    Public ItemList As clsItemList
    
    Sub Main(ByVal strArgs() As String)
        '---------------------------------------------------------------------------------
        Dim i As Integer
        
        ItemList = New clsItemList
        ItemList.Load(strArgs(0))
        If strArgs.Length > 1 Then
            ReDim ItemList.SelectedItems(strArgs.Length - 2)
            For i = 1 To strArgs.Length - 1
                ItemList.SelectedItems(i - 1) = CInt(strArgs(i))
            Next
        End If
        ConnectOutput()
        Result.Execute(0)
    End Sub
End Module
