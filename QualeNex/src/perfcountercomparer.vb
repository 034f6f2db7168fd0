Imports System.Collections
Imports System.Diagnostics

' Comparer class used to sort PerformanceCounter array
Public Class PerfCounterComparer
    Implements IComparer
    ''' <summary>
    ''' Sorts by CounterName using culture-sensitive String.CompareTo. An item that is not a
    ''' PerformanceCounter throws InvalidCastException.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        'Using CompareTo method
        '
        Return DirectCast(x, PerformanceCounter).CounterName.CompareTo(DirectCast(y, PerformanceCounter).CounterName)
    End Function 'Compare
End Class 'PerfCounterComparer
