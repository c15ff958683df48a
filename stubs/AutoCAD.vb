' Stand-in for AutoCAD, the host program that CadNet attaches to, which is not here: only the
' members that CadNet calls. A pick is read from standard input, and the drawing keeps the lines
' added to it.
Namespace AutoCAD

    <ProgId("AutoCAD.Application")>
    Public Class AcadApplication
        Public Property Visible As Boolean
        Public ReadOnly Property ActiveDocument As New AcadDocument
    End Class

    Public Class AcadDocument
        ' The drawing: each line as what it was added with.
        Public ReadOnly Lines As New List(Of Object())
        Public ReadOnly Property Utility As AcadUtility

        Public Sub New()
            Utility = New AcadUtility(Me)
        End Sub
    End Class

    Public Class AcadUtility
        Private ReadOnly Document As AcadDocument

        Friend Sub New(document As AcadDocument)
            Me.Document = document
        End Sub

        ' Shows the prompt and reads one pick as x,y,z. An empty line or the end of input is the
        ' user's cancel, which raises an error as in AutoCAD.
        Public Function GetPoint(Optional Point As Object = Nothing, Optional Prompt As Object = Nothing) As Object
            Console.Error.WriteLine(Prompt)
            Dim pick = Console.In.ReadLine()
            If String.IsNullOrEmpty(pick) Then Throw New COMException("The pick was cancelled.")
            Return pick.Split(","c).Select(Function(coordinate) Double.Parse(coordinate, CultureInfo.InvariantCulture)).ToArray()
        End Function

        Public Sub AddLine(StartPoint As Object, EndPoint As Object)
            Document.Lines.Add({StartPoint, EndPoint})
            Console.Error.WriteLine("Line added: " & CStr(StartPoint) & ", """ & CStr(EndPoint) & """")
        End Sub
    End Class

End Namespace
