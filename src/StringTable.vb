Namespace StringLookup

    ''' <summary>
    ''' Looks up the add-in's own texts, which are hidden and are not in this source.
    ''' </summary>
    Public Class StringTable

        Public Shared Function GetString(ByVal index As Integer) As String
            Throw New NotSupportedException("Text " & index & " of the add-in is hidden and is not in this source.")
        End Function

    End Class

End Namespace
