Option Strict Off
Option Explicit On
''' <summary>
''' The experiment's items, loaded from an item-list file: a comma-separated text file whose first row
''' names the columns, one item a row, and whose STATUS column names each item's Status member.
''' </summary>
Class clsItemList
    
    Enum Status
        NotFinished
        FinishedOK
    End Enum
    
    ''' <summary>
    ''' The indices of the selected items, Nothing while no item is selected.
    ''' </summary>
    Public SelectedItems() As Integer
    
    Private mstrColumns() As String
    Private mstrItems()() As String
    
    Sub Load(ByVal strFile As String)
        '---------------------------------------------------------------------------------
        Dim strLines() As String = IO.File.ReadAllLines(strFile)
        Dim i As Integer
        
        ' Column names are kept in upper case, so the callers' mixed spelling finds them.
        mstrColumns = Split(UCase(strLines(0)), ",")
        ReDim mstrItems(strLines.Length - 2)
        For i = 1 To strLines.Length - 1
            mstrItems(i - 1) = Split(strLines(i), ",")
        Next
    End Sub
    
    Function Item(ByVal lIndex As Integer, ByVal strColumn As String) As String
        Return mstrItems(lIndex)(Array.IndexOf(mstrColumns, UCase(strColumn)))
    End Function
    
    Function ItemStatus(ByVal lIndex As Integer, ByVal strUnused As String) As Status
        Return [Enum].Parse(GetType(Status), Item(lIndex, "STATUS"), True)
    End Function
End Class
