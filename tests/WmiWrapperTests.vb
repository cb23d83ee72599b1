' The WMI wrapper as a caller uses it, over the WMI stand-in's state folder.
Public Class WmiWrapperTests

    ''' <summary>
    ''' A DMTF install date with a -300 offset, that is five hours behind UTC.
    ''' </summary>
    Private Const Installed As String = "HotFixID=KB3102429" & vbTab & "ServicePackInEffect=SP0" & vbTab &
        "Description=Update" & vbTab & "InstallDate=20151112103000.000000-300"
    Private Const Undated As String = "HotFixID=KB2999226" & vbTab & "ServicePackInEffect=SP0" & vbTab & "Description=Security Update"

    Private Shared Sub UseMachine(ParamArray hotfixes As String())
        Dim folder As String = ProgramRun.NewStateFolder()
        IO.File.WriteAllLines(IO.Path.Combine(folder, "Win32_QuickFixEngineering.txt"), hotfixes)
        Environment.SetEnvironmentVariable("STUBS_STATE_DIR", folder)
    End Sub

    Private Shared Function HotFixIDs(collection As QuickFixEngineering.QuickFixEngineeringCollection) As String()
        Return collection.Cast(Of QuickFixEngineering).Select(Function(q) q.HotFixID).ToArray()
    End Function

    <Fact>
    Sub GetInstancesListsQueriesAndCopies()
        UseMachine(Installed, Undated)
        Assert.Equal({"KB3102429", "KB2999226"}, HotFixIDs(QuickFixEngineering.GetInstances()))
        Assert.Equal({"KB3102429", "KB2999226"}, HotFixIDs(QuickFixEngineering.GetInstances(New Management.ManagementScope(), New Management.EnumerationOptions())))
        Assert.Equal({"KB3102429"}, HotFixIDs(QuickFixEngineering.GetInstances("HotFixID = 'KB3102429'")))

        Dim chosen As QuickFixEngineering = QuickFixEngineering.GetInstances(New String() {"Description"}).Cast(Of QuickFixEngineering).First()
        Assert.Equal("Update", chosen.Description)
        Assert.Null(chosen.InstalledBy)
        Assert.True(chosen.IsInstallDateNull)

        Dim all As QuickFixEngineering.QuickFixEngineeringCollection = QuickFixEngineering.GetInstances()
        Dim slots(2) As Object
        ' CopyTo at index 1 leaves slot 0 untouched and fills slots 1 and 2 in listing order.
        all.CopyTo(slots, 1)
        Assert.Null(slots(0))
        Assert.Equal("KB3102429", DirectCast(slots(1), QuickFixEngineering).HotFixID)
        Assert.Equal("KB2999226", DirectCast(slots(2), QuickFixEngineering).HotFixID)
    End Sub

    <Fact>
    Sub BindByKeysOrPathAndReadProperties()
        UseMachine(Installed, Undated)
        Dim hotfix As New QuickFixEngineering("KB3102429", "SP0")
        Assert.Equal("Update", hotfix.Description)
        Dim written As New Date(2015, 11, 12, 10, 30, 0)
        ' The stored -300 offset becomes local time: five hours added to reach UTC, then the local
        ' offset.
        Assert.Equal(written.AddMinutes(TimeZone.CurrentTimeZone.GetUtcOffset(written).TotalMinutes + 300), hotfix.InstallDate)
        Assert.Equal("Win32_QuickFixEngineering.HotFixID=""KB3102429"",ServicePackInEffect=""SP0""", hotfix.SystemProperties.RELPATH)
        ' A listed instance's path is built from its keys, so it binds a new wrapper to the same
        ' stored line.
        Dim listedPath As Management.ManagementPath = QuickFixEngineering.GetInstances().Cast(Of QuickFixEngineering).First().Path
        Assert.Equal("KB3102429", New QuickFixEngineering(listedPath).HotFixID)

        Dim undatedFix As New QuickFixEngineering("KB2999226", "SP0")
        ' A missing InstallDate reads as DateTime.MinValue; IsInstallDateNull tells it apart from
        ' a real date.
        Assert.Equal(DateTime.MinValue, undatedFix.InstallDate)
        Assert.True(undatedFix.IsInstallDateNull)
        Dim installDate As ComponentModel.PropertyDescriptor = ComponentModel.TypeDescriptor.GetProperties(undatedFix)("InstallDate")
        ' Through a property-grid context, the InstallDate converter shows a null date as empty
        ' text rather than the MinValue date.
        Assert.Equal("", installDate.Converter.ConvertTo(New PropertyContext(undatedFix, installDate), Nothing, undatedFix.InstallDate, GetType(String)))

        Assert.ThrowsAny(Of Exception)(Function() New QuickFixEngineering("KB404", "SP0").HotFixID)
    End Sub

    <Fact>
    Sub CreateCommitAndDelete()
        UseMachine(Undated)
        Dim created As QuickFixEngineering = QuickFixEngineering.CreateInstance()
        created.LateBoundObject("HotFixID") = "KB3102429"
        created.LateBoundObject("ServicePackInEffect") = "SP0"
        ' Setting properties stores nothing; the line is appended after the existing ones only by
        ' CommitObject.
        Assert.Equal({"KB2999226"}, HotFixIDs(QuickFixEngineering.GetInstances()))
        created.CommitObject()
        Assert.Equal({"KB2999226", "KB3102429"}, HotFixIDs(QuickFixEngineering.GetInstances()))

        ' Delete finds the stored line by its two keys, compared case-insensitively, and removes
        ' it.
        created.Delete()
        Assert.Equal({"KB2999226"}, HotFixIDs(QuickFixEngineering.GetInstances()))
        Call New QuickFixEngineering("KB2999226", "SP0").Delete()
        Assert.Empty(HotFixIDs(QuickFixEngineering.GetInstances()))
    End Sub

    ' What a property grid hands a TypeConverter: the property and the object that holds it.
    Private Class PropertyContext
        Implements ComponentModel.ITypeDescriptorContext

        ''' <summary>
        ''' Only Instance and PropertyDescriptor are set; Container stays Nothing and GetService
        ''' gives Nothing, so a converter finds no services.
        ''' </summary>
        Public ReadOnly Property Instance As Object Implements ComponentModel.ITypeDescriptorContext.Instance
        Public ReadOnly Property PropertyDescriptor As ComponentModel.PropertyDescriptor Implements ComponentModel.ITypeDescriptorContext.PropertyDescriptor
        Public ReadOnly Property Container As ComponentModel.IContainer Implements ComponentModel.ITypeDescriptorContext.Container

        Sub New(instance As Object, descriptor As ComponentModel.PropertyDescriptor)
            Me.Instance = instance
            PropertyDescriptor = descriptor
        End Sub

        Public Sub OnComponentChanged() Implements ComponentModel.ITypeDescriptorContext.OnComponentChanged
        End Sub

        Public Function OnComponentChanging() As Boolean Implements ComponentModel.ITypeDescriptorContext.OnComponentChanging
            Return True
        End Function

        Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
            Return Nothing
        End Function
    End Class

End Class
