Namespace App.Metadata
    Friend NotInheritable Class MetadataResolver
        ''' <summary>
        ''' Resolves a type token of this assembly's own module to its type handle.
        ''' </summary>
        Friend Shared Function ResolveTypeHandle(ByVal token As Integer) As RuntimeTypeHandle
            Return GetType(MetadataResolver).Module.ResolveType(token).TypeHandle
        End Function
    End Class
End Namespace
