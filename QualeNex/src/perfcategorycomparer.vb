Imports System.Collections
Imports System.Diagnostics

' Comparer class used to sort PerformanceCounterCategory array
Public Class PerfCategoryComparer
    Implements IComparer
    ''' <summary>
    ''' Sorts by CategoryName using culture-sensitive String.CompareTo. An item that is not a
    ''' PerformanceCounterCategory throws InvalidCastException.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        'Using CompareTo method
        '
        Return DirectCast(x, PerformanceCounterCategory).CategoryName.CompareTo(DirectCast(y, PerformanceCounterCategory).CategoryName)
    End Function 'Compare
End Class 'PerfCategoryComparer
