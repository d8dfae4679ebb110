' Stand-in for the WMI classes of System.Management, which throw NotImplementedException under
' Mono. Only the query the application makes is answered: "Select * from Win32_OperatingSystem",
' whose one instance carries SerialNumber, read from this machine's /etc/machine-id.
Imports System.Collections
Imports System.IO

Namespace Global.System.Management

    Public Class ManagementObjectSearcher
        Private ReadOnly mQuery As String

        Public Sub New(ByVal queryString As String)
            mQuery = queryString
        End Sub

        Public Function [Get]() As ManagementObjectCollection
            Dim vItems As New List(Of ManagementObject)
            ' Only the query's ending is checked. Any other query gives an empty collection here,
            ' where WMI would parse and run it.
            If mQuery.Trim().EndsWith("Win32_OperatingSystem", StringComparison.OrdinalIgnoreCase) Then
                Dim vObj As New ManagementObject()
                vObj.Properties("SerialNumber") = File.ReadAllText("/etc/machine-id").Trim().ToUpperInvariant()
                vItems.Add(vObj)
            End If
            Return New ManagementObjectCollection(vItems)
        End Function
    End Class

    Public Class ManagementObjectCollection
        Implements IEnumerable

        Private ReadOnly mItems As List(Of ManagementObject)

        Friend Sub New(ByVal items As List(Of ManagementObject))
            mItems = items
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mItems.GetEnumerator()
        End Function
    End Class

    Public Class ManagementObject
        Friend ReadOnly Properties As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Default Public ReadOnly Property Item(ByVal propertyName As String) As Object
            Get
                Return Properties(propertyName)
            End Get
        End Property
    End Class

End Namespace
