Imports System
Imports System.Collections

''' <summary>
''' Strongly typed collection of <see cref="BackupLink">BackupLink</see> objects.
''' </summary>
<Serializable()> _
Public Class VelrizaSLinksCollection
    Inherits CollectionBase

    ''' <summary>
    ''' Creates a new instance of <see cref="QualeNex.VelrizaSLinksCollection">SLinksCollection</see>.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Adds a new <see cref="BackupLink">BackupLink</see> object using its URL.
    ''' </summary>
    ''' <param name="value">URL of the backup link to be created</param>
    ''' <returns>The index of the added <see cref="BackupLink">BackupLink</see> object.</returns>
    ''' <remarks>This method is introduced for the ironclad typization only. The same result can be achived with the <seealso cref="Add(BackupLink)">overload method</seealso></remarks>
    Public Function AddUrl(ByVal value As String) As Integer
        ' Only NavigateUrl is set; every other member of the new link keeps its default.
        Dim link As New BackupLink
        link.NavigateUrl = value
        Return List.Add(link)
    End Function

    ''' <summary>
    ''' Adds a <see cref="BackupLink">BackupLink</see> object to a collection of links.
    ''' </summary>
    ''' <param name="value">A backup link object.</param>
    Public Function Add(ByVal value As BackupLink) As Integer
        ' Returns the new item's position, which is the count before the add.
        Return List.Add(value)
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal value As BackupLink)
        List.Insert(index, value)
    End Sub

    Public Sub Remove(ByVal value As BackupLink)
        List.Remove(value)
    End Sub

    Public Function Contains(ByVal value As BackupLink) As Boolean
        Return (List.Contains(value))
    End Function

    Default Public Property Item(ByVal index As Integer) As BackupLink
        Get
            Return CType(List(index), BackupLink)
        End Get

        Set(ByVal Value As BackupLink)
            List(index) = Value
        End Set
    End Property

    Public Sub CopyTo(ByVal array As BackupLink(), ByVal index As Integer)
        List.CopyTo(array, index)
    End Sub

    ''' <summary>
    ''' An Integer is taken as the index itself and returned unchanged, without a check against
    ''' Count. A String is compared with each item's ToString and the first match wins, -1 when none
    ''' does. Any other type, Nothing included, throws ArgumentException.
    ''' </summary>
    Public Function IndexOf(ByVal value As Object) As Integer
        If TypeOf value Is Integer Then
            Return CType(value, Integer)
        ElseIf TypeOf value Is String Then

            Dim i As Integer
            For i = 0 To List.Count - 1
                If List(i).ToString = value.ToString Then Return i
            Next
            Return -1
        Else
            Throw New ArgumentException("Only a string or an integer is permitted for the indexer.")
        End If

    End Function

End Class
