' Sorts chord-in-bar entries by ascending StartTime: the comparer returns the signed difference of
' the two StartTime values.
Imports System.Collections

Public Class SortChordInBarByStartTime
    Implements IComparer(Of clsMIDIFileInfo.stucChordInBar)

    Public Function Compare(ByVal obj1 As clsMIDIFileInfo.stucChordInBar, ByVal obj2 As clsMIDIFileInfo.stucChordInBar) As Integer Implements IComparer(Of clsMIDIFileInfo.stucChordInBar).Compare
        Return obj1.StartTime - obj2.StartTime
    End Function
End Class
