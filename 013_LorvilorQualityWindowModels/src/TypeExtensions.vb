' Maps type full names to types and types to full names, caching each direction in a module-level
' dictionary so each name or type is looked up only once.
Imports System.Runtime.CompilerServices

Module TypeExtensions
    Private typeByNameCache As New Dictionary(Of String, Type)
    Private objectTypeCache As New Dictionary(Of Type, String)

    ''' <summary>
    ''' Searches the assembly holding Integer first, then each loaded assembly, and the first match
    ''' wins. A name that is not found throws InvalidOperationException and is not cached, so later
    ''' calls search again.
    ''' </summary>
    Private Function CSharpType(ByVal cSharpTypeName As String) As Type
        If Not typeByNameCache.ContainsKey(cSharpTypeName) Then
            If Not typeByNameCache.ContainsKey(cSharpTypeName) Then
                Dim result As Type = GetType(Integer).Assembly.GetType(cSharpTypeName)

                If (result Is Nothing) Then
                    For Each item As Reflection.Assembly In AppDomain.CurrentDomain().GetAssemblies()
                        result = item.GetType(cSharpTypeName)
                        If (result IsNot Nothing) Then
                            Exit For
                        End If
                    Next
                End If

                If (result Is Nothing) Then
                    Throw New InvalidOperationException(cSharpTypeName + " wasn't found!")
                End If

                typeByNameCache(cSharpTypeName) = result
            End If
        End If

        Return typeByNameCache(cSharpTypeName)
    End Function

    ''' <summary>
    ''' result starts as Nothing, so the outcome is the type's FullName. A type whose FullName is
    ''' Nothing, such as a generic type parameter, throws InvalidOperationException.
    ''' </summary>
    Private Function CSharpTypeName(ByVal objectType As Type) As String
        If Not objectTypeCache.ContainsKey(objectType) Then
            If Not objectTypeCache.ContainsKey(objectType) Then
                Dim result As String = Nothing

                If (result Is Nothing AndAlso objectType.FullName IsNot Nothing) Then
                    result = objectType.FullName
                End If

                If (result Is Nothing) Then
                    Throw New InvalidOperationException(objectType.Name + " wasn't found!")
                End If

                objectTypeCache(objectType) = result
            End If
        End If

        Return objectTypeCache(objectType)
    End Function

    ''' <summary>
    ''' Example: GetType(Integer).GetModelType() returns "System.Int32".
    ''' </summary>
    <Extension()> _
    Friend Function GetModelType(ByVal objectType As Type) As String
        Return CSharpTypeName(objectType)
    End Function

    ''' <summary>
    ''' Example: "System.Int32".GetCLRType() returns the Integer type.
    ''' </summary>
    <Extension()> _
    Friend Function GetCLRType(ByVal objectType As String) As Type
        Return CSharpType(objectType)
    End Function
End Module
