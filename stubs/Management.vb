' Stand-in for Windows' WMI (System.Management), which does not exist off Windows. It serves the
' Win32_QuickFixEngineering instances of root\cimv2 from the file Win32_QuickFixEngineering.txt
' in the state folder (see StateFolder.vb): one instance a line, its properties as Name=Value
' fields separated by tabs; a property absent from the line reads Nothing. Only the members that
' the program's WMI wrapper calls are here.
Namespace System.Management

    '''<summary>An error of the WMI service, such as "Not found", "Invalid class" or "Invalid query".</summary>
    Public Class ManagementException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    ''' <summary>
    ''' ObjectGetOptions and PutOptions carry no settings here, and every method that takes one
    ''' ignores it, whereas in System.Management they hold settings such as a timeout that shape the
    ''' call.
    ''' </summary>
    Public Class ObjectGetOptions
    End Class

    Public Class PutOptions
    End Class

    Public Class EnumerationOptions
        ''' <summary>
        ''' EnsureLocatable is kept but never read, so enumeration behaves the same whatever it
        ''' holds.
        ''' </summary>
        Public Property EnsureLocatable As Boolean
    End Class

    Public Class ManagementScope
        Public Property Path As New ManagementPath()
    End Class

    Public Class ManagementPath
        Public Property NamespacePath As String
        Public Property ClassName As String
        Friend ReadOnly Keys As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Public Sub New()
        End Sub

        '''<summary>Takes [\\server\][namespace:]Class[.Key="value",Key="value"].</summary>
        Public Sub New(path As String)
            Dim parts As Match = Regex.Match(path, "^(?:\\\\[^\\]+\\)?(?:([^:.""]*):)?([^.]*)(?:\.(.*))?$")
            If parts.Groups(1).Success Then NamespacePath = parts.Groups(1).Value
            ClassName = parts.Groups(2).Value
            For Each key As Match In Regex.Matches(parts.Groups(3).Value, "(\w+)=(?:""([^""]*)""|([^,]*))")
                Keys(key.Groups(1).Value) = key.Groups(2).Value & key.Groups(3).Value
            Next
        End Sub
    End Class

    Public Class ManagementBaseObject
        Friend Values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Default Public Property Item(propertyName As String) As Object
            Get
                Bind()
                If propertyName.StartsWith("__") Then Return QuickFixStore.SystemProperty(propertyName, Values)
                QuickFixStore.CheckProperty(propertyName)
                Dim value As String = Nothing
                Values.TryGetValue(propertyName, value)
                Return value
            End Get
            Set(value As Object)
                Bind()
                QuickFixStore.CheckProperty(propertyName)
                If value Is Nothing Then
                    Values.Remove(propertyName)
                Else
                    Values(propertyName) = CStr(value)
                End If
            End Set
        End Property

        Public ReadOnly Property ClassPath As ManagementPath
            Get
                Return New ManagementPath("\\" & Environment.MachineName & "\" & QuickFixStore.NamespaceName & ":" & QuickFixStore.ClassName)
            End Get
        End Property

        Protected Overridable Sub Bind()
        End Sub
    End Class

    Public Class ManagementObject
        Inherits ManagementBaseObject

        Private bound As Boolean
        Private pathValue As ManagementPath

        Public Property Scope As ManagementScope

        ''' <summary>
        ''' The scope and options are ignored, so the namespace in the scope is never checked; WMI
        ''' would reject an unknown namespace instead of serving this class from it.
        ''' </summary>
        Public Sub New(scope As ManagementScope, path As ManagementPath, options As ObjectGetOptions)
            Me.Scope = scope
            pathValue = path
        End Sub

        '''<summary>An instance already read, or a new one (no keys yet, no path).</summary>
        Friend Sub New(values As Dictionary(Of String, String))
            Me.Values = values
            bound = True
            SetPathFromKeys()
        End Sub

        '''<summary>Setting a path binds the object to the instance it names at its next read.</summary>
        Public Property Path As ManagementPath
            Get
                Return pathValue
            End Get
            Set(value As ManagementPath)
                pathValue = value
                bound = False
            End Set
        End Property

        Protected Overrides Sub Bind()
            If bound Then Return
            QuickFixStore.CheckClass(If(pathValue Is Nothing, Nothing, pathValue.ClassName))
            Values = QuickFixStore.Find(pathValue.Keys)
            bound = True
        End Sub

        Public Sub Put()
            Put(Nothing)
        End Sub

        Public Sub Put(options As PutOptions)
            Bind()
            QuickFixStore.Save(Values)
            SetPathFromKeys()
        End Sub

        Public Sub Delete()
            Bind()
            QuickFixStore.Remove(Values)
        End Sub

        Private Sub SetPathFromKeys()
            Dim fullPath As String = CStr(QuickFixStore.SystemProperty("__PATH", Values))
            pathValue = If(fullPath Is Nothing, Nothing, New ManagementPath(fullPath))
        End Sub
    End Class

    Public Class ManagementClass
        Private ReadOnly className As String

        ''' <summary>
        ''' Only the class name of the path is kept; scope and options play no part, unlike WMI,
        ''' which connects to the scope's namespace.
        ''' </summary>
        Public Sub New(scope As ManagementScope, path As ManagementPath, options As ObjectGetOptions)
            className = path.ClassName
        End Sub

        Public Function GetInstances(options As EnumerationOptions) As ManagementObjectCollection
            QuickFixStore.CheckClass(className)
            Return New ManagementObjectCollection(QuickFixStore.Load())
        End Function

        '''<summary>A new instance, stored only once it is Put.</summary>
        Public Function CreateInstance() As ManagementObject
            QuickFixStore.CheckClass(className)
            Return New ManagementObject(New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase))
        End Function
    End Class

    Public Class SelectQuery
        Friend ReadOnly ClassName As String
        Friend ReadOnly Condition As String
        Friend ReadOnly SelectedProperties As String()

        Public Sub New(className As String, condition As String, selectedProperties As String())
            Me.ClassName = className
            Me.Condition = condition
            Me.SelectedProperties = selectedProperties
        End Sub
    End Class

    Public Class ManagementObjectSearcher
        Private ReadOnly query As SelectQuery

        Public Property Options As EnumerationOptions

        ''' <summary>
        ''' The scope is ignored and Options is never read, so only the query decides the result.
        ''' </summary>
        Public Sub New(scope As ManagementScope, query As SelectQuery)
            Me.query = query
        End Sub

        '''<summary>The instances that meet the condition: Property = 'value' comparisons joined by AND.</summary>
        Public Function [Get]() As ManagementObjectCollection
            QuickFixStore.CheckClass(query.ClassName)
            Dim wanted As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            If Not String.IsNullOrWhiteSpace(query.Condition) Then
                For Each comparison As String In Regex.Split(query.Condition, "\s+AND\s+", RegexOptions.IgnoreCase)
                    ' Only Property = 'value' comparisons joined by AND are understood; OR, LIKE,
                    ' other operators or double-quoted values raise Invalid query here, where WQL
                    ' accepts them.
                    Dim parts As Match = Regex.Match(comparison, "^\s*(\w+)\s*=\s*'([^']*)'\s*$")
                    If Not parts.Success OrElse Not QuickFixStore.PropertyNames.Contains(parts.Groups(1).Value, StringComparer.OrdinalIgnoreCase) Then
                        Throw New ManagementException("Invalid query")
                    End If
                    wanted(parts.Groups(1).Value) = parts.Groups(2).Value
                Next
            End If
            Dim found As New List(Of ManagementObject)
            For Each instance As ManagementObject In QuickFixStore.Load()
                If wanted.All(Function(w) String.Equals(w.Value, CStr(instance(w.Key)), StringComparison.OrdinalIgnoreCase)) Then
                    If query.SelectedProperties IsNot Nothing AndAlso query.SelectedProperties.Length > 0 Then
                        For Each name As String In QuickFixStore.PropertyNames.Except(query.SelectedProperties.Concat(QuickFixStore.KeyNames), StringComparer.OrdinalIgnoreCase)
                            instance.Values.Remove(name)
                        Next
                    End If
                    found.Add(instance)
                End If
            Next
            Return New ManagementObjectCollection(found)
        End Function
    End Class

    Public Class ManagementObjectCollection
        Private ReadOnly items As List(Of ManagementObject)

        Friend Sub New(items As List(Of ManagementObject))
            Me.items = items
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return items.Count
            End Get
        End Property

        Public ReadOnly Property IsSynchronized As Boolean
            Get
                Return False
            End Get
        End Property

        Public Sub CopyTo(array As Array, index As Integer)
            items.ToArray().CopyTo(array, index)
        End Sub

        Public Function GetEnumerator() As ManagementObjectEnumerator
            Return New ManagementObjectEnumerator(items)
        End Function

        Public Class ManagementObjectEnumerator
            Private ReadOnly items As List(Of ManagementObject)
            Private position As Integer = -1

            Friend Sub New(items As List(Of ManagementObject))
                Me.items = items
            End Sub

            Public ReadOnly Property Current As ManagementBaseObject
                Get
                    Return items(position)
                End Get
            End Property

            Public Function MoveNext() As Boolean
                position += 1
                Return position < items.Count
            End Function

            Public Sub Reset()
                position = -1
            End Sub
        End Class
    End Class

    '''<summary>The class Win32_QuickFixEngineering and its instances, kept in the state folder.</summary>
    Friend Module QuickFixStore
        Friend Const ClassName As String = "Win32_QuickFixEngineering"
        Friend Const NamespaceName As String = "root\cimv2"
        Friend ReadOnly KeyNames As String() = {"HotFixID", "ServicePackInEffect"}
        Friend ReadOnly PropertyNames As String() = {"Caption", "CSName", "Description", "FixComments", "HotFixID",
            "InstallDate", "InstalledBy", "InstalledOn", "Name", "ServicePackInEffect", "Status"}
        Private ReadOnly Derivation As String() = {"CIM_LogicalElement", "CIM_ManagedSystemElement"}

        Friend Sub CheckClass(name As String)
            If Not String.Equals(name, ClassName, StringComparison.OrdinalIgnoreCase) Then Throw New ManagementException("Invalid class")
        End Sub

        Friend Sub CheckProperty(name As String)
            If Not PropertyNames.Contains(name, StringComparer.OrdinalIgnoreCase) Then Throw New ManagementException("Not found")
        End Sub

        Friend Function SystemProperty(name As String, values As Dictionary(Of String, String)) As Object
            Dim relativePath As String = Nothing
            If KeyNames.All(Function(k) values.ContainsKey(k)) Then
                relativePath = ClassName & "." & String.Join(",", KeyNames.Select(Function(k) k & "=""" & values(k) & """"))
            End If
            Select Case name.ToUpperInvariant()
                Case "__CLASS" : Return ClassName
                Case "__SUPERCLASS" : Return Derivation(0)
                Case "__DYNASTY" : Return Derivation(Derivation.Length - 1)
                Case "__DERIVATION" : Return Derivation.Clone()
                Case "__GENUS" : Return 2
                Case "__RELPATH" : Return relativePath
                Case "__PATH" : Return If(relativePath Is Nothing, Nothing, "\\" & Environment.MachineName & "\" & NamespaceName & ":" & relativePath)
                Case "__SERVER" : Return Environment.MachineName
                Case "__NAMESPACE" : Return NamespaceName
                Case "__PROPERTY_COUNT" : Return PropertyNames.Length
            End Select
            Throw New ManagementException("Not found")
        End Function

        Private Function SameKeys(a As Dictionary(Of String, String), b As Dictionary(Of String, String)) As Boolean
            Return KeyNames.All(Function(k) String.Equals(If(a.ContainsKey(k), a(k), Nothing), If(b.ContainsKey(k), b(k), Nothing), StringComparison.OrdinalIgnoreCase))
        End Function

        Friend Function Load() As List(Of ManagementObject)
            Dim instances As New List(Of ManagementObject)
            Dim file As String = StateFolder.FilePath(ClassName & ".txt")
            If Not IO.File.Exists(file) Then Return instances
            For Each line As String In IO.File.ReadAllLines(file)
                If line.Trim() = "" Then Continue For
                Dim values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                For Each field As String In line.Split(ControlChars.Tab)
                    Dim equals As Integer = field.IndexOf("="c)
                    If equals > 0 Then values(field.Substring(0, equals).Trim()) = field.Substring(equals + 1)
                Next
                instances.Add(New ManagementObject(values))
            Next
            Return instances
        End Function

        Friend Function Find(keys As Dictionary(Of String, String)) As Dictionary(Of String, String)
            Dim instance As ManagementObject = Load().FirstOrDefault(Function(i) SameKeys(i.Values, keys))
            If instance Is Nothing Then Throw New ManagementException("Not found")
            Return instance.Values
        End Function

        '''<summary>Stores the instance, in place of the stored one with the same keys.</summary>
        Friend Sub Save(values As Dictionary(Of String, String))
            Dim instances As List(Of ManagementObject) = Load()
            Dim index As Integer = instances.FindIndex(Function(i) SameKeys(i.Values, values))
            If index < 0 Then
                instances.Add(New ManagementObject(values))
            Else
                instances(index) = New ManagementObject(values)
            End If
            Write(instances)
        End Sub

        Friend Sub Remove(values As Dictionary(Of String, String))
            Dim instances As List(Of ManagementObject) = Load()
            If instances.RemoveAll(Function(i) SameKeys(i.Values, values)) = 0 Then Throw New ManagementException("Not found")
            Write(instances)
        End Sub

        Private Sub Write(instances As List(Of ManagementObject))
            IO.File.WriteAllLines(StateFolder.FilePath(ClassName & ".txt"),
                instances.Select(Function(i) String.Join(ControlChars.Tab, i.Values.Select(Function(v) v.Key & "=" & v.Value))))
        End Sub
    End Module

End Namespace
