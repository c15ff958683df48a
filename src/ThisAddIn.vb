''' <summary>
''' The add-in as the host creates it, holding the Excel Application it is given.
''' </summary>
Public Class ThisAddIn

    Public ReadOnly Application As Microsoft.Office.Interop.Excel.Application

    Public Sub New(ByVal application As Microsoft.Office.Interop.Excel.Application)
        Me.Application = application
        AddInAccessors.AddInAccessor.ThisAddIn = Me
    End Sub

End Class

Namespace AddInAccessors

    Public Class AddInAccessor
        Public Shared ThisAddIn As ThisAddIn
    End Class

End Namespace
