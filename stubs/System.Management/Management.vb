' Stand-in for the WMI classes of System.Management that CoreClasses calls (Mono has no WMI).
' Only the members the library uses are here; Win32Classes answers each query from this machine.
Public Class ObjectQuery
    Public ReadOnly QueryString As String

    Public Sub New(ByVal query As String)
        QueryString = query
    End Sub
End Class

Public Class ManagementObjectSearcher
    Private ReadOnly _query As ObjectQuery

    Public Sub New(ByVal query As ObjectQuery)
        _query = query
    End Sub

    ' Only "Select * From ClassName" is asked for: the class is the query's last word.
    Public Function [Get]() As ManagementObjectCollection
        Dim words() As String = _query.QueryString.Trim.Split(" "c)
        Return New ManagementClass(words(words.Length - 1)).GetInstances
    End Function
End Class

Public Class ManagementClass
    Private ReadOnly _className As String

    Public Sub New(ByVal className As String)
        _className = className
    End Sub

    Public Function GetInstances() As ManagementObjectCollection
        Return New ManagementObjectCollection(Win32Classes.Instances(_className))
    End Function
End Class

Public Class ManagementObjectCollection
    Implements IEnumerable

    Private ReadOnly _items As List(Of ManagementObject)

    Friend Sub New(ByVal items As List(Of ManagementObject))
        _items = items
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return _items.Count
        End Get
    End Property

    Public Sub CopyTo(ByVal objectCollection() As ManagementObject, ByVal index As Integer)
        _items.CopyTo(objectCollection, index)
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return _items.GetEnumerator
    End Function
End Class

Public Class ManagementObject
    Friend ReadOnly Properties As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

    Public Function GetPropertyValue(ByVal propertyName As String) As Object
        Return Properties(propertyName)
    End Function

    Default Public ReadOnly Property Item(ByVal propertyName As String) As Object
        Get
            Return Properties(propertyName)
        End Get
    End Property
End Class
