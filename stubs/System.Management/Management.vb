' Stand-in for System.Management (WMI, which this machine does not have and Mono's copy does not
' implement): the members GiljabiStart calls. The one class answered is Win32_OperatingSystem,
' whose windowsdirectory is the setting "windir" of this machine; other classes have no instances.
Namespace System.Management

    Public Enum ImpersonationLevel
        [Default] = 0
        Impersonate = 3
    End Enum

    Public Class ConnectionOptions
        Public Property Impersonation As ImpersonationLevel
        Public Property EnablePrivileges As Boolean
    End Class

    Public Class ManagementScope
        ''' <summary>
        ''' Path and options are ignored here; the library binds the scope to that WMI namespace.
        ''' </summary>
        Public Sub New(ByVal path As String, ByVal options As ConnectionOptions)
        End Sub
    End Class

    Public Class ManagementOperationObserver
    End Class

    Public Class ObjectQuery
        Public ReadOnly QueryString As String

        Public Sub New(ByVal query As String)
            QueryString = query
        End Sub
    End Class

    Public Class ManagementObject
        Private ReadOnly m_Properties As Dictionary(Of String, Object)

        Friend Sub New(ByVal properties As Dictionary(Of String, Object))
            m_Properties = properties
        End Sub

        Default Public ReadOnly Property Item(ByVal propertyName As String) As Object
            Get
                Return m_Properties(propertyName)
            End Get
        End Property

        ''' <summary>
        ''' This always throws, whatever the method, where the library calls that WMI method on the
        ''' object.
        ''' </summary>
        Public Function InvokeMethod(ByVal methodName As String, ByVal args As Object()) As Object
            Throw New NotSupportedException("WMI method " & methodName & " is not available on this machine")
        End Function
    End Class

    Public Class ManagementObjectCollection
        Inherits List(Of ManagementObject)
    End Class

    Public Class ManagementClass
        Private ReadOnly m_ClassName As String

        Public Sub New(ByVal path As String)
            m_ClassName = path
        End Sub

        Public Function GetInstances() As ManagementObjectCollection
            Return Instances(m_ClassName)
        End Function

        Friend Shared Function Instances(ByVal className As String) As ManagementObjectCollection
            Dim result As New ManagementObjectCollection()
            If String.Equals(className, "Win32_OperatingSystem", StringComparison.OrdinalIgnoreCase) Then
                Dim os As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                os("windowsdirectory") = Environment.GetEnvironmentVariable("windir")
                result.Add(New ManagementObject(os))
            End If
            Return result
        End Function
    End Class

    Public Class ManagementObjectSearcher
        Private ReadOnly m_Query As String

        Public Sub New(ByVal queryString As String)
            m_Query = queryString
        End Sub

        Public Sub New(ByVal scope As ManagementScope, ByVal query As ObjectQuery)
            m_Query = query.QueryString
        End Sub

        ' "SELECT ... FROM <class> [WHERE ...]": the class after FROM.
        Public Function [Get]() As ManagementObjectCollection
            Dim words As String() = m_Query.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            Dim at As Integer = Array.FindIndex(words, Function(w) w.Equals("FROM", StringComparison.OrdinalIgnoreCase))
            ' WHERE and the selected properties are ignored, unlike WMI; a query with no class
            ' after FROM gives an empty collection.
            If at < 0 Or at + 1 >= words.Length Then Return New ManagementObjectCollection()
            Return ManagementClass.Instances(words(at + 1))
        End Function
    End Class

End Namespace
