' Stand-in for the Windows Update Agent's COM objects, which do not exist off Windows: the
' program's CreateObject("Microsoft.Update.Session") makes an UpdateSession by its ProgId. The
' updates that Windows Update offers this machine are the lines of WindowsUpdate.txt in the state
' folder (see StateFolder.vb): one update a line, its title, a tab and True when it is hidden.
' Only the members that the program calls late-bound are here.
Namespace WindowsUpdateAgent

    <Runtime.InteropServices.ProgId("Microsoft.Update.Session")>
    Public Class UpdateSession
        Public Function CreateUpdateSearcher() As UpdateSearcher
            Return New UpdateSearcher()
        End Function
    End Class

    Public Class UpdateSearcher
        '''<summary>The offered updates that are not hidden; only the default (empty) criteria are known.</summary>
        Public Function Search(criteria As String) As SearchResult
            Dim result As New SearchResult()
            Dim lines As String() = UpdateStore.Load()
            For index As Integer = 0 To lines.Length - 1
                Dim fields As String() = lines(index).Split(ControlChars.Tab)
                If fields(0) <> "" AndAlso Not (fields.Length > 1 AndAlso Boolean.Parse(fields(1))) Then
                    result.Updates.Add(New Update(index, fields(0)))
                End If
            Next
            Return result
        End Function
    End Class

    Public Class SearchResult
        Public ReadOnly Property Updates As New UpdateCollection()
    End Class

    Public Class UpdateCollection
        Private ReadOnly items As New List(Of Update)

        Public ReadOnly Property Count As Integer
            Get
                Return items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As Update
            Get
                Return items(index)
            End Get
        End Property

        Friend Sub Add(update As Update)
            items.Add(update)
        End Sub
    End Class

    Public Class Update
        Private ReadOnly line As Integer
        Private hidden As Boolean

        Public ReadOnly Property Title As String

        Friend Sub New(line As Integer, title As String)
            Me.line = line
            Me.Title = title
        End Sub

        '''<summary>Setting it writes the update's line, so that the next search sees it.</summary>
        Public Property IsHidden As Boolean
            Get
                Return hidden
            End Get
            Set(value As Boolean)
                hidden = value
                Dim lines As String() = UpdateStore.Load()
                lines(line) = Title & ControlChars.Tab & value.ToString()
                IO.File.WriteAllLines(UpdateStore.FilePath(), lines)
            End Set
        End Property
    End Class

    Friend Module UpdateStore
        Friend Function FilePath() As String
            Return StateFolder.FilePath("WindowsUpdate.txt")
        End Function

        Friend Function Load() As String()
            Return If(IO.File.Exists(FilePath()), IO.File.ReadAllLines(FilePath()), New String() {})
        End Function
    End Module

End Namespace
