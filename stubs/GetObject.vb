' Stand-in for Visual Basic's GetObject without a path, which Mono's runtime can't serve: it
' raises error 429, as there is no running-object table. The instance of the class that
' CreateObject made on the first call stands for the running program.
Public Module RunningObjects

    Private ReadOnly Running As New Dictionary(Of String, Object)

    Public Function GetObject(Optional PathName As String = Nothing, Optional [Class] As String = Nothing) As Object
        If Not Running.ContainsKey([Class]) Then Running([Class]) = CreateObject([Class])
        Return Running([Class])
    End Function

End Module
