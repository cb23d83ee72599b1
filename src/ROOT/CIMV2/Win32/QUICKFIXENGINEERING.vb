' Wraps the WMI class Win32_QuickFixEngineering in root\cimv2 as a typed component, so callers
' read installed-update records through properties instead of string-indexed WMI lookups. Each
' wrapper backs all its data properties with one object, curObj. That object is either a
' ManagementObject the wrapper creates or receives, or an embedded ManagementBaseObject passed in;
' the embedded case turns Scope, Path and commits into no-ops. A class check runs before any
' object is adopted. Shared GetInstances and CreateInstance take the scope from the argument, else
' the shared StaticScope, else a new root\cimv2 scope, and hand results to a collection whose
' enumerator wraps each object on demand. Static helpers convert between DMTF datetime strings and
' Date.
Imports System.ComponentModel
Imports System.Management

Namespace ROOT.CIMV2.Win32
    
    '''<summary>Represents the WMI class "Win32_QuickFixEngineering"</summary>
    Public Class QuickFixEngineering
        Inherits System.ComponentModel.Component
        
        ''' <summary>
        ''' Wraps the same object as curObj, so SystemProperties reports the double-underscore
        ''' system values of whatever object backs this wrapper; every constructor assigns it once.
        ''' </summary>
        Private PrivateSystemProperties As ManagementSystemProperties
        
        ''' <summary>
        ''' Assigned by every constructor except the ManagementBaseObject one; Scope, Path,
        ''' CommitObject and Delete act on it rather than on curObj.
        ''' </summary>
        Private PrivateLateBoundObject As System.Management.ManagementObject
        
        ''' <summary>
        ''' Set to true by Initialize and otherwise changed only through the AutoCommit property.
        ''' </summary>
        Private AutoCommitProp As Boolean
        
        ''' <summary>
        ''' Holds the object given to the ManagementBaseObject constructor; it is the backing object
        ''' only when isEmbedded is true.
        ''' </summary>
        Private embeddedObj As System.Management.ManagementBaseObject
        
        ''' <summary>
        ''' The single source for every data property and for ManagementClassName, pointing at
        ''' either PrivateLateBoundObject or embeddedObj. Each constructor assigns it last, after
        ''' the class check has passed, so during that check it is still Nothing.
        ''' </summary>
        Private curObj As System.Management.ManagementBaseObject
        
        ''' <summary>
        ''' True only after the ManagementBaseObject constructor; when true, Scope and Path read as
        ''' Nothing, their setters do nothing and both CommitObject overloads skip Put.
        ''' </summary>
        Private isEmbedded As Boolean
        
        ''' <summary>
        ''' Namespace used when a default scope is built and for the class path in GetInstances;
        ''' ConstructPath writes the same text literally.
        ''' </summary>
        Private Shared CreatedWmiNamespace As String = "root\cimv2"
        
        ''' <summary>
        ''' Fallback for ManagementClassName and the class that the shared query and factory methods
        ''' target.
        ''' </summary>
        Private Shared CreatedClassName As String = "Win32_QuickFixEngineering"
        
        ''' <summary>
        ''' Shared by every instance and thread in the process; when set, it replaces the default
        ''' root\cimv2 scope in GetInstances and CreateInstance whenever no scope is passed. Nothing
        ''' means a fresh default scope is built per call.
        ''' </summary>
        Private Shared statMgmtScope As System.Management.ManagementScope = Nothing
        
        '''<summary>Initializes a new instance without a bound WMI object path</summary>
        Public Sub New()
            MyBase.New
            ' With a null path no class check runs, so the wrapper holds a ManagementObject
            ' without a path until Path is assigned.
            Me.InitializeObject(Nothing, Nothing, Nothing)
        End Sub
        
        '''<summary>Initializes a new instance from the key values</summary>
        Public Sub New(ByVal keyHotFixID As String, ByVal keyServicePackInEffect As String)
            MyBase.New
            ' The two keys become a full object path string; its class name equals the fixed class
            ' name, so InitializeObject's check passes on the string comparison alone.
            Me.InitializeObject(Nothing, New System.Management.ManagementPath(QuickFixEngineering.ConstructPath(keyHotFixID, keyServicePackInEffect)), Nothing)
        End Sub
        
        '''<summary>Initializes a new instance from a scope and the key values</summary>
        Public Sub New(ByVal mgmtScope As System.Management.ManagementScope, ByVal keyHotFixID As String, ByVal keyServicePackInEffect As String)
            MyBase.New
            ' Same as the key-only constructor, but the ManagementObject is created in the given
            ' scope; a null scope is passed on unchanged and is not replaced by StaticScope.
            Me.InitializeObject(mgmtScope, New System.Management.ManagementPath(QuickFixEngineering.ConstructPath(keyHotFixID, keyServicePackInEffect)), Nothing)
        End Sub
        
        '''<summary>Initializes a new instance for a management object</summary>
        Public Sub New(ByVal path As System.Management.ManagementPath, ByVal getOptions As System.Management.ObjectGetOptions)
            MyBase.New
            ' A path naming some other class sends the check down the slow branch of
            ' CheckIfProperClass, which builds and reads a ManagementObject using these options.
            Me.InitializeObject(Nothing, path, getOptions)
        End Sub
        
        '''<summary>Initializes a new instance for a management object</summary>
        Public Sub New(ByVal mgmtScope As System.Management.ManagementScope, ByVal path As System.Management.ManagementPath)
            MyBase.New
            Me.InitializeObject(mgmtScope, path, Nothing)
        End Sub
        
        '''<summary>Initializes a new instance for a management object</summary>
        Public Sub New(ByVal path As System.Management.ManagementPath)
            MyBase.New
            ' The path is validated first, then the object is created with the default scope and
            ' options of ManagementObject.
            Me.InitializeObject(Nothing, path, Nothing)
        End Sub
        
        '''<summary>Initializes a new instance for a management object</summary>
        Public Sub New(ByVal mgmtScope As System.Management.ManagementScope, ByVal path As System.Management.ManagementPath, ByVal getOptions As System.Management.ObjectGetOptions)
            MyBase.New
            ' All three arguments reach both the class check and the final ManagementObject, so
            ' the check and the bound object use the same scope and options.
            Me.InitializeObject(mgmtScope, path, getOptions)
        End Sub
        
        '''<summary>Creates a management object based on the passed ManagementObject, i.e. the current management object is a projection of the 
        '''passed ManagementObject</summary>
        Public Sub New(ByVal theObject As System.Management.ManagementObject)
            MyBase.New
            ' Initialize runs first so AutoCommit and isEmbedded hold their defaults before any
            ' object is adopted.
            Me.Initialize
            ' curObj is still Nothing here, so ManagementClassName yields the fixed class name,
            ' and theObject passes if its __CLASS or any entry of its __DERIVATION matches that
            ' name; instances of subclasses are therefore accepted.
            If (Me.CheckIfProperClass(theObject) = true) Then
                Me.PrivateLateBoundObject = theObject
                Me.PrivateSystemProperties = New ManagementSystemProperties(Me.PrivateLateBoundObject)
                Me.curObj = Me.PrivateLateBoundObject
            Else
                ' Throwing from the constructor means a mismatched object is never adopted.
                Throw New System.ArgumentException("Le nom de classe ne correspond pas.")
            End If
        End Sub
        
        '''<summary>Creates a management object based on the passed ManagementBaseObject.</summary>
        Public Sub New(ByVal theObject As System.Management.ManagementBaseObject)
            MyBase.New
            Me.Initialize
            ' Same class rule as the ManagementObject constructor, applied to an object that need
            ' not carry a path, such as one held inside another WMI object's property.
            If (Me.CheckIfProperClass(theObject) = true) Then
                Me.embeddedObj = theObject
                Me.PrivateSystemProperties = New ManagementSystemProperties(theObject)
                Me.curObj = Me.embeddedObj
                ' From here on Scope, Path and both CommitObject overloads consult this flag and
                ' stop before touching PrivateLateBoundObject.
                Me.isEmbedded = true
            Else
                Throw New System.ArgumentException("Le nom de classe ne correspond pas.")
            End If
        End Sub
        
        '''<summary>Property provides the namespace of originating class.</summary>
        <Browsable(true)  _
         ,DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
        Public ReadOnly Property OriginatingNamespace() As String
            Get
                ' Always the fixed namespace, even when the wrapper was bound through a scope
                ' pointing elsewhere.
                Return QuickFixEngineering.CreatedWmiNamespace
            End Get
        End Property
        
        '''<summary>Property returns the name of WMI class.</summary>
        <Browsable(true)  _
         ,DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
        Public ReadOnly Property ManagementClassName() As String
            Get
                Dim strRet As String = CreatedClassName
                ' Reads the class from the backing object when it has a class path, so a subclass
                ' instance reports its own class name. A null or empty __CLASS, a missing class
                ' path or a missing object all fall back to the fixed name.
                If (Not (Me.curObj) Is Nothing) Then
                    If (Not (Me.curObj.ClassPath) Is Nothing) Then
                        strRet = CType(Me.curObj("__CLASS"),String)
                        If ((strRet Is Nothing)  _
                                    OrElse (strRet Is String.Empty)) Then
                            strRet = CreatedClassName
                        End If
                    End If
                End If
                Return strRet
            End Get
        End Property
        
        '''<summary>Property returns all the system properties.</summary>
        <Browsable(true)  _
         ,DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
        Public ReadOnly Property SystemProperties() As ManagementSystemProperties
            Get
                Return Me.PrivateSystemProperties
            End Get
        End Property
        
        '''<summary>Property pointing to an embedded object to get System properties.</summary>
        <Browsable(false)  _
         ,DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
        Public ReadOnly Property LateBoundObject() As System.Management.ManagementBaseObject
            Get
                ' Exposes the backing object itself, so WMI properties that this wrapper does not
                ' map can still be read by name.
                Return Me.curObj
            End Get
        End Property
        
        '''<summary>Property returns the scope of the WMI object.</summary>
        <Browsable(true)  _
         ,DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
        Public Property Scope() As System.Management.ManagementScope
            Get
                ' Embedded objects are given no scope here, so reading yields Nothing and
                ' assigning is silently ignored.
                If (Me.isEmbedded = false) Then
                    Return Me.PrivateLateBoundObject.Scope
                Else
                    Return Nothing
                End If
            End Get
            Set
                If (Me.isEmbedded = false) Then
                    Me.PrivateLateBoundObject.Scope = value
                End If
            End Set
        End Property
        
        '''<summary>Property to show the commit behaviour.</summary>
        <Browsable(false)  _
         ,DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
        Public Property AutoCommit() As Boolean
            Get
                Return Me.AutoCommitProp
            End Get
            Set
                Me.AutoCommitProp = value
            End Set
        End Property
        
        '''<summary>Property returns the path to the WMI object.</summary>
        <Browsable(true)>  _
        Public Property Path() As System.Management.ManagementPath
            Get
                ' Embedded objects report Nothing for their path, and a path assigned to them is
                ' ignored without any check.
                If (Me.isEmbedded = false) Then
                    Return Me.PrivateLateBoundObject.Path
                Else
                    Return Nothing
                End If
            End Get
            Set
                If (Me.isEmbedded = false) Then
                    ' The new path is checked before it is assigned. A matching class name passes
                    ' on a string comparison; any other name makes CheckIfProperClass build a
                    ' ManagementObject in the default scope to read the class from WMI.
                    If (Me.CheckIfProperClass(Nothing, value, Nothing) <> true) Then
                        Throw New System.ArgumentException("Le nom de classe ne correspond pas.")
                    End If
                    Me.PrivateLateBoundObject.Path = value
                End If
            End Set
        End Property
        
        '''<summary>Static property to hold the scope information applicable to the WMI object.  This is only used or needed during
        '''instantiation.</summary>
        <Browsable(true)  _
         ,DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
        Public Shared Property StaticScope() As System.Management.ManagementScope
            Get
                Return QuickFixEngineering.statMgmtScope
            End Get
            Set
                ' Setting this changes the scope of every later GetInstances and CreateInstance
                ' call made without an explicit scope, across all code in the process.
                QuickFixEngineering.statMgmtScope = value
            End Set
        End Property
        
        '''<summary>Property CAPTION:  A short description of the object-a one-line string.</summary>
        <Description("La propriété Caption est une description courte (chaîne d’une ligne) de l’objet."),  _
         Browsable(true),  _
         DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
        Public ReadOnly Property Caption() As String
            Get
                ' Each data property reads one named value from curObj and casts it to String; a
                ' WMI null comes back as Nothing, so callers must expect Nothing and not an empty
                ' string.
                Return CType(Me.curObj("Caption"),String)
            End Get
        End Property
        
        '''<summary>Property CSNAME:  The value for this member is made available through the CIM_ComputerSystem class.</summary>
        <Browsable(true)  _
         ,Description("La propriété CSName contient le nom local de l’ordinateur. La valeur pour ce me"& _ 
            "mbre est fournie par la classe CIM_ComputerSystem."),  _
         DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
        Public ReadOnly Property CSName() As String
            Get
                Return CType(Me.curObj("CSName"),String)
            End Get
        End Property
        
        '''<summary>Property DESCRIPTION:  The Description property provides a textual description of the object.</summary>
        <Description("La propriété Description fournit une description de l’objet sous forme de texte."& _ 
            " "),  _
         Browsable(true),  _
         DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
        Public ReadOnly Property Description() As String
            Get
                Return CType(Me.curObj("Description"),String)
            End Get
        End Property
        
        '''<summary>Property FIXCOMMENTS:  The FixComments property is used for additional comments about the update.</summary>
        <Browsable(true)  _
         ,Description("La propriété FixComments contient les commentaires supplémentaires concernant l"& _ 
            "a mise à jour."),  _
         DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
        Public ReadOnly Property FixComments() As String
            Get
                Return CType(Me.curObj("FixComments"),String)
            End Get
        End Property
        
        '''<summary>Property HOTFIXID:  The HotFixID property specifies the unique identifier associated with a particular software hotfix.</summary>
        <Browsable(true)  _
         ,Description("La propriété HotFixID spécifie l’identificateur unique associé avec un correcti"& _ 
            "f logiciel particulier."),  _
         DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
        Public ReadOnly Property HotFixID() As String
            Get
                ' HotFixID and ServicePackInEffect are the two values ConstructPath puts into an
                ' object path, so together they identify one instance.
                Return CType(Me.curObj("HotFixID"),String)
            End Get
        End Property
        
        '''<summary>Property and method used by the InstallDate property</summary>
        <Browsable(false)  _
         ,DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
        Public ReadOnly Property IsInstallDateNull() As Boolean
            Get
                ' Tests the raw value before any conversion, which is the only way to tell a
                ' missing InstallDate from the DateTime.MinValue that InstallDate returns in that
                ' case.
                If (Me.curObj("InstallDate") Is Nothing) Then
                    Return true
                Else
                    Return false
                End If
            End Get
        End Property
        
        '''<summary>Property INSTALLDATE:  The InstallDate property indicates when the object was installed.  A lack of a value does not indicate that 
        '''the object is not installed.</summary>
        <Browsable(true)  _
         ,DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
        <Description("La propriété InstallDate indique la date et l’heure à laquelle l’objet a été in"& _ 
            "stallé. Si cette valeur est vide, ceci n’indique pas que l’objet n’est pas insta"& _ 
            "llé."),  _
         TypeConverter(GetType(QuickFixEngineering.WMIValueTypeConverter))>  _
        Public ReadOnly Property InstallDate() As Date
            Get
                ' A present value must be a 25-character DMTF string; ToDateTime throws
                ' ArgumentOutOfRangeException for any other length or an unparsable field, so this
                ' getter can throw. A missing value returns DateTime.MinValue.
                If (Not (Me.curObj("InstallDate")) Is Nothing) Then
                    Return QuickFixEngineering.ToDateTime(CType(Me.curObj("InstallDate"),String))
                Else
                    Return DateTime.MinValue
                End If
            End Get
        End Property
        
        '''<summary>Property INSTALLEDBY:  The InstalledBy property identifies the person who installed the update. If this value is unknown, the property will be empty.</summary>
        <Browsable(true)  _
         ,DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
        <Description("La propriété InstalledBy identifie la personne qui a installé la mise à jour. S"& _ 
            "i cette valeur est inconnue, la propriété sera vide.")>  _
        Public ReadOnly Property InstalledBy() As String
            Get
                Return CType(Me.curObj("InstalledBy"),String)
            End Get
        End Property
        
        '''<summary>Property INSTALLEDON:  The InstalledOn property provides the date and time when the update was installed. If this value is unknown the property
        '''will be empty.</summary>
        <Browsable(true)  _
         ,DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
        <Description("La propriété InstalledOn fournit la date et l’heure du moment où la mise à jour"& _ 
            " a été installée. Si cette valeur est inconnue, la propriété sera vide.")>  _
        Public ReadOnly Property InstalledOn() As String
            Get
                ' Unlike InstallDate, returned as the raw string with no date conversion, so its
                ' format is whatever WMI supplies.
                Return CType(Me.curObj("InstalledOn"),String)
            End Get
        End Property
        
        '''<summary>Property NAME:  The Name property defines the label by which the object is known. When subclassed, the Name property can be overridden to be a Key property.</summary>
        <Browsable(true)  _
         ,DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
        <Description("La propriété Name définit le nom par lequel l’objet est connu. Lorsqu’elle est"& _ 
            " mise sous forme de sous-classe, la propriété Name peut être ignorée pour être u"& _ 
            "ne propriété Key.")>  _
        Public ReadOnly Property Name() As String
            Get
                Return CType(Me.curObj("Name"),String)
            End Get
        End Property
        
        '''<summary>Property SERVICEPACKINEFFECT:  The ServicePackInEffect property specifies which service pack was in effect when the update was applied. If the update
        '''was not a service pack, this property is set to SP0. If the service pack in effect cannot be determined, this property will be null.</summary>
        <Browsable(true)  _
         ,DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
        <Description("La propriété ServicePackInEffect spécifie quel Service Pack était effectif lor"& _ 
            "sque la mise à jour a été appliquée. Si aucun Service Pack n’a été appliqué, la "& _ 
            "propriété prend la valeur SP0. Si le Service Pack effectif ne peut pas être déte"& _ 
            "rminé, cette propriété sera nulle.")>  _
        Public ReadOnly Property ServicePackInEffect() As String
            Get
                Return CType(Me.curObj("ServicePackInEffect"),String)
            End Get
        End Property
        
        '''<summary>Property STATUS:  A string that indicates the current status of the object, operational or not.</summary>
        <Browsable(true)  _
         ,DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
        <Description("La propriété Statut est une chaîne qui indique le statut actuel de l’objet. Plu"& _ 
            "sieurs statuts opérationnels ou non peuvent être définis. Les statuts opérationn"& _ 
            "els sont ""OK"", ""Détérioré"" et ""Échec prévu"". ""Échec prévu"" indique qu’un "& _ 
            "élément fonctionne correctement mais qu’une défaillance est prévue dans un futur "& _ 
            "proche. Il peut s’agir, par exemple, d’un disque dur activé pour SMART. Des stat"& _ 
            "uts non opérationnels peuvent également être spécifiés. Il s’agit de ""Erreur"", "& _ 
            """Démarrage"", ""Arrêt"" et ""Service"". Le dernier, ""Service"", peut s’appliquer"& _ 
            " lors de la recréation d’un disque en miroir, le rechargement d’une liste d’autor"& _ 
            "isations d’utilisateur, ou d’autres tâches administratives. Toutes ces tâches ne"& _ 
            " sont pas effectuées en ligne, pourtant l’élément géré n’est ni ""OK"", ni aucun "& _ 
            "des autres statuts.")>  _
        Public ReadOnly Property Status() As String
            Get
                Return CType(Me.curObj("Status"),String)
            End Get
        End Property
        
        ' Private function to check validity of object type
        Private Function CheckIfProperClass(ByVal mgmtScope As System.Management.ManagementScope, ByVal path As System.Management.ManagementPath, ByVal OptionsParam As System.Management.ObjectGetOptions) As Boolean
            ' Fast branch: a path whose class name equals ManagementClassName, ignoring case under
            ' the invariant culture, passes without building an object.
            If ((Not (path) Is Nothing)  _
                        AndAlso (String.Compare(path.ClassName, Me.ManagementClassName, true, System.Globalization.CultureInfo.InvariantCulture) = 0)) Then
                Return true
            End If
            ' Otherwise a ManagementObject is built from the same scope, path and options and
            ' judged by its own __CLASS and __DERIVATION values, which requires reading them from
            ' WMI.
            Return Me.CheckIfProperClass(New System.Management.ManagementObject(mgmtScope, path, OptionsParam))
        End Function
        
        ' Private function to check validity of object type
        Private Function CheckIfProperClass(ByVal theObj As System.Management.ManagementBaseObject) As Boolean
            ' Matches the object's own class first, then each ancestor name, so any subclass of
            ' the wrapped class is accepted; every comparison ignores case under the invariant
            ' culture.
            If ((Not (theObj) Is Nothing)  _
                        AndAlso (String.Compare(CType(theObj("__CLASS"),String), Me.ManagementClassName, true, System.Globalization.CultureInfo.InvariantCulture) = 0)) Then
                Return true
            End If
            Dim parents As System.Array = CType(theObj("__DERIVATION"),System.Array)
            If (Not (parents) Is Nothing) Then
                Dim count As Integer = 0
                ' Walks the ancestor names in order and returns at the first match; a null or
                ' empty derivation array falls through to False.
                Do While (count < parents.Length)
                    If (String.Compare(CType(parents.GetValue(count),String), Me.ManagementClassName, true, System.Globalization.CultureInfo.InvariantCulture) = 0) Then
                        Return true
                    End If
                    count = (count + 1)
                Loop
            End If
            Return false
        End Function
        
        '''<summary>Converts a given datetime in DMTF format to a System.Datetime object.</summary>
        Public Shared Function ToDateTime(ByVal dmtfDate As String) As Date
            ' Each field starts from DateTime.MinValue, so a field written as asterisks
            ' (unspecified) leaves year 1, month 1, day 1 or zero in place of a parsed value.
            Dim initializer As DateTime = DateTime.MinValue
            Dim tempString As String = String.Empty
            Dim year As Integer = initializer.Year
            Dim month As Integer = initializer.Month
            Dim day As Integer = initializer.Day
            Dim hour As Integer = initializer.Hour
            Dim minute As Integer = initializer.Minute
            Dim second As Integer = initializer.Second
            Dim subSecondTicks As Long = 0
            Dim resultDate As DateTime = DateTime.MinValue
            tempString = dmtfDate
            If (tempString Is Nothing) Then
                Throw New System.ArgumentOutOfRangeException
            End If
            If (tempString.Length = 0) Then
                Throw New System.ArgumentOutOfRangeException
            End If
            ' Null, empty and wrong-length strings are all rejected before parsing; the fixed
            ' length of 25 lets every field below be cut out by position without further bounds
            ' checks.
            If (Not (tempString.Length = 25)) Then
                Throw New System.ArgumentOutOfRangeException
            End If
            Try 
                ' Layout by index: 0-3 year, 4-5 month, 6-7 day, 8-9 hour, 10-11 minute, 12-13
                ' second, 14 a separator that is never read, 15-20 microseconds, 21 the offset
                ' sign and 22-24 the offset minutes.
                tempString = dmtfDate.Substring(0, 4)
                If (Not ("****" = tempString)) Then
                    year = Integer.Parse(tempString)
                End If
                tempString = dmtfDate.Substring(4, 2)
                If (Not ("**" = tempString)) Then
                    month = Integer.Parse(tempString)
                End If
                tempString = dmtfDate.Substring(6, 2)
                If (Not ("**" = tempString)) Then
                    day = Integer.Parse(tempString)
                End If
                tempString = dmtfDate.Substring(8, 2)
                If (Not ("**" = tempString)) Then
                    hour = Integer.Parse(tempString)
                End If
                tempString = dmtfDate.Substring(10, 2)
                If (Not ("**" = tempString)) Then
                    minute = Integer.Parse(tempString)
                End If
                tempString = dmtfDate.Substring(12, 2)
                If (Not ("**" = tempString)) Then
                    second = Integer.Parse(tempString)
                End If
                tempString = dmtfDate.Substring(15, 6)
                If (Not ("******" = tempString)) Then
                    ' Microseconds become ticks by multiplying by 10, one tick being 100
                    ' nanoseconds: a field of 123456 gives 1234560 ticks, which is 0.123456
                    ' seconds.
                    subSecondTicks = Long.Parse(tempString) * 10
                End If
                ' Integer.Parse accepts a leading minus sign, so a slot such as -1 parses without
                ' error and is rejected here instead.
                If (((((((year < 0)  _
                            OrElse (month < 0))  _
                            OrElse (day < 0))  _
                            OrElse (hour < 0))  _
                            OrElse (minute < 0))  _
                            OrElse (second < 0))  _
                            OrElse (subSecondTicks < 0)) Then
                    Throw New System.ArgumentOutOfRangeException
                End If
            Catch e As System.Exception
                ' Any parse failure or negative field inside the block is rethrown as
                ' ArgumentOutOfRangeException carrying the original message, so callers deal with
                ' one exception type.
                Throw New System.ArgumentOutOfRangeException(Nothing, e.Message)
            End Try
            ' This line is outside the try block, so an impossible combination such as month 13,
            ' or day 31 in a 30-day month, throws straight from the DateTime constructor.
            resultDate = New DateTime(year, month, day, hour, minute, second, 0)
            ' Sub-second ticks are added after construction because the constructor used here
            ' takes whole milliseconds only, and zero is passed for them.
            resultDate = resultDate.AddTicks(subSecondTicks)
            ' The local offset is taken for the parsed wall-clock time before any shift, so it
            ' follows the machine's daylight-saving rules at that moment.
            Dim tempTimeSpan As TimeSpan = TimeZone.CurrentTimeZone.GetUtcOffset(resultDate)
            Dim utcOffset As Integer = 0
            Dim utcOffsetMinutes As Integer = 0
            ' TimeSpan ticks divided by TicksPerMinute give minutes. The "/" divides as Double,
            ' and the assignment rounds to Long. A local offset of +2 hours gives 120.
            Dim localOffsetMinutes As Long = (tempTimeSpan.Ticks/TimeSpan.TicksPerMinute)
            ' Only the three offset digits are tested for asterisks; when they are given, the sign
            ' at index 21 is parsed together with them, so +060 yields 60 and -300 yields -300.
            tempString = dmtfDate.Substring(22, 3)
            If (Not (tempString = "***")) Then
                tempString = dmtfDate.Substring(21, 4)
                Try 
                    utcOffset = Integer.Parse(tempString)
                Catch e As System.Exception
                    Throw New System.ArgumentOutOfRangeException(Nothing, e.Message)
                End Try
                ' Converts from the string's offset to the machine's local time: with a local
                ' offset of 120 and a string offset of 60, 60 minutes are added, so 10:00 at +060
                ' becomes 11:00. When the offset digits are asterisks, no shift is made.
                utcOffsetMinutes = (localOffsetMinutes - utcOffset)
                resultDate = resultDate.AddMinutes(utcOffsetMinutes)
            End If
            Return resultDate
        End Function
        
        '''<summary>Converts a given System.Datetime object to DMTF datetime format.</summary>
        Public Shared Function ToDmtfDateTime(ByVal [date] As Date) As String
            Dim utcString As String = String.Empty
            ' The offset that TimeZone.CurrentTimeZone reports for this date decides the suffix,
            ' so the same Date can produce different strings on machines in different zones.
            Dim tempTimeSpan As TimeSpan = TimeZone.CurrentTimeZone.GetUtcOffset([date])
            Dim localOffsetMinutes As Long = (tempTimeSpan.Ticks/TimeSpan.TicksPerMinute)
            ' The suffix holds three digits, so an offset beyond 999 minutes is not written;
            ' instead the date is converted to UTC and the suffix becomes +000.
            If (System.Math.Abs(localOffsetMinutes) > 999) Then
                [date] = [date].ToUniversalTime
                utcString = "+000"
            Else
                If (tempTimeSpan.Ticks >= 0) Then
                    ' Zero and positive offsets are zero-padded to three digits: 60 becomes +060
                    ' and 120 stays +120.
                    utcString = String.Concat("+", localOffsetMinutes.ToString.PadLeft(3, "0"c))
                Else
                    Dim tempString As String = localOffsetMinutes.ToString
                    ' For a negative offset the minus sign is cut off the number's text and
                    ' written again in front of the padded digits: -60 gives -060 and -300 gives
                    ' -300.
                    utcString = String.Concat("-", tempString.Substring(1, (tempString.Length - 1)).PadLeft(3, "0"c))
                End If
            End If
            ' Each date part is zero-padded to its fixed width, giving the 14 leading digits that
            ' ToDateTime reads back by position.
            Dim dmtfDateTime As String = [date].Year.ToString.PadLeft(4, "0"c)
            dmtfDateTime = String.Concat(dmtfDateTime, [date].Month.ToString.PadLeft(2, "0"c))
            dmtfDateTime = String.Concat(dmtfDateTime, [date].Day.ToString.PadLeft(2, "0"c))
            dmtfDateTime = String.Concat(dmtfDateTime, [date].Hour.ToString.PadLeft(2, "0"c))
            dmtfDateTime = String.Concat(dmtfDateTime, [date].Minute.ToString.PadLeft(2, "0"c))
            dmtfDateTime = String.Concat(dmtfDateTime, [date].Second.ToString.PadLeft(2, "0"c))
            dmtfDateTime = String.Concat(dmtfDateTime, ".")
            ' A copy of the date truncated to whole seconds, so subtracting its ticks leaves only
            ' the part below one second.
            Dim initialDateTime As DateTime = New DateTime([date].Year, [date].Month, [date].Day, [date].Hour, [date].Minute, [date].Second, 0)
            ' Ticks below one second are scaled to microseconds by multiplying by 1000 and
            ' dividing by 10000 ticks per millisecond, so 1234560 ticks become 123456.
            Dim microsec As Long = (([date].Ticks - initialDateTime.Ticks)*1000/TimeSpan.TicksPerMillisecond)
            Dim microsecString As String = microsec.ToString
            ' Limits the microsecond field to six characters so the total length stays fixed.
            If (microsecString.Length > 6) Then
                microsecString = microsecString.Substring(0, 6)
            End If
            dmtfDateTime = String.Concat(dmtfDateTime, microsecString.PadLeft(6, "0"c))
            ' The result has 25 characters: 14 date digits, a dot, six microsecond digits and a
            ' four-character offset, the same layout ToDateTime requires.
            dmtfDateTime = String.Concat(dmtfDateTime, utcString)
            Return dmtfDateTime
        End Function
        
        Private Function ShouldSerializeInstallDate() As Boolean
            ' Found through the ShouldSerialize naming convention for the InstallDate property;
            ' WMIValueTypeConverter relies on it to show an empty string instead of
            ' DateTime.MinValue when InstallDate is missing.
            If (Me.IsInstallDateNull = false) Then
                Return true
            End If
            Return false
        End Function
        
        '''<summary>Commits the changes to the object.</summary>
        <Browsable(true)>  _
        Public Sub CommitObject()
            ' Writes the backing object's current values to WMI with Put; for an embedded wrapper
            ' nothing is written and no error is raised.
            If (Me.isEmbedded = false) Then
                Me.PrivateLateBoundObject.Put
            End If
        End Sub
        
        '''<summary>Commits the changes to the object with the given options.</summary>
        <Browsable(true)>  _
        Public Sub CommitObject(ByVal putOptions As System.Management.PutOptions)
            If (Me.isEmbedded = false) Then
                ' Same as the parameterless overload, with the caller's PutOptions passed to Put.
                Me.PrivateLateBoundObject.Put(putOptions)
            End If
        End Sub
        
        Private Sub Initialize()
            ' Resets the two flags the constructors depend on; every constructor reaches this
            ' before adopting an object, so isEmbedded starts false.
            Me.AutoCommitProp = true
            Me.isEmbedded = false
        End Sub
        
        ' Constructs the object path
        Private Shared Function ConstructPath(ByVal keyHotFixID As String, ByVal keyServicePackInEffect As String) As String
            Dim strPath As String
            ' Builds a full path from the namespace, the class and both keys, each key placed
            ' verbatim between double quotes: keys A and B give
            ' root\cimv2:Win32_QuickFixEngineering.HotFixID="A",ServicePackInEffect="B".
            strPath = "root\cimv2:Win32_QuickFixEngineering"
            strPath = String.Concat(strPath, String.Concat(".HotFixID=", String.Concat("""", String.Concat(keyHotFixID, """"))))
            strPath = String.Concat(strPath, String.Concat(",ServicePackInEffect=", String.Concat("""", String.Concat(keyServicePackInEffect, """"))))
            Return strPath
        End Function
        
        Private Sub InitializeObject(ByVal mgmtScope As System.Management.ManagementScope, ByVal path As System.Management.ManagementPath, ByVal getOptions As System.Management.ObjectGetOptions)
            Me.Initialize
            ' A null path skips the class check entirely, and a ManagementObject is still created
            ' below with no path.
            If (Not (path) Is Nothing) Then
                ' curObj has not been set yet, so this compares against the fixed class name, not
                ' the class of any earlier object.
                If (Me.CheckIfProperClass(mgmtScope, path, getOptions) <> true) Then
                    Throw New System.ArgumentException("Le nom de classe ne correspond pas.")
                End If
            End If
            ' PrivateLateBoundObject, SystemProperties and curObj all end up on this one object,
            ' in that order, and only after the check has passed.
            Me.PrivateLateBoundObject = New System.Management.ManagementObject(mgmtScope, path, getOptions)
            Me.PrivateSystemProperties = New ManagementSystemProperties(Me.PrivateLateBoundObject)
            Me.curObj = Me.PrivateLateBoundObject
        End Sub
        
        ' Different overloads of GetInstances() help in enumerating instances of the WMI class
        '''<summary>Return a collection of WMI objects</summary>
        Public Shared Function GetInstances() As QuickFixEngineeringCollection
            ' Resolves to the overload taking scope, condition and property list, all Nothing, so
            ' every instance is queried with all its properties.
            Return QuickFixEngineering.GetInstances(Nothing, Nothing, Nothing)
        End Function
        
        '''<summary>Return a collection of WMI objects</summary>
        Public Shared Function GetInstances(ByVal condition As String) As QuickFixEngineeringCollection
            ' The condition is the filter text of the query, passed into SelectQuery unchanged.
            Return QuickFixEngineering.GetInstances(Nothing, condition, Nothing)
        End Function
        
        '''<summary>Return a collection of WMI objects</summary>
        Public Shared Function GetInstances(ByVal selectedProperties() As String) As QuickFixEngineeringCollection
            ' Passes only a property list, so no filter applies and the query returns every
            ' instance with just the listed properties selected.
            Return QuickFixEngineering.GetInstances(Nothing, Nothing, selectedProperties)
        End Function
        
        '''<summary>Return a collection of WMI objects</summary>
        Public Shared Function GetInstances(ByVal condition As String, ByVal selectedProperties() As String) As QuickFixEngineeringCollection
            Return QuickFixEngineering.GetInstances(Nothing, condition, selectedProperties)
        End Function
        
        '''<summary>Return a collection of WMI objects based on the passed management scope, options, etc.</summary>
        Public Shared Function GetInstances(ByVal mgmtScope As System.Management.ManagementScope, ByVal enumOptions As System.Management.EnumerationOptions) As QuickFixEngineeringCollection
            ' Scope choice: the argument wins, then StaticScope, then a new scope pointed at
            ' root\cimv2.
            If (mgmtScope Is Nothing) Then
                If (QuickFixEngineering.statMgmtScope Is Nothing) Then
                    mgmtScope = New System.Management.ManagementScope
                    mgmtScope.Path.NamespacePath = QuickFixEngineering.CreatedWmiNamespace
                Else
                    mgmtScope = QuickFixEngineering.statMgmtScope
                End If
            End If
            Dim pathObj As ManagementPath = New ManagementPath
            pathObj.ClassName = QuickFixEngineering.CreatedClassName
            pathObj.NamespacePath = QuickFixEngineering.CreatedWmiNamespace
            ' Enumerates through the class object rather than a query, so this overload has no
            ' condition or property list.
            Dim clsObject As ManagementClass = New ManagementClass(mgmtScope, pathObj, Nothing)
            If (enumOptions Is Nothing) Then
                enumOptions = New EnumerationOptions
                ' EnsureLocatable is set only on the default options; options passed by the caller
                ' are used exactly as given.
                enumOptions.EnsureLocatable = true
            End If
            Return New QuickFixEngineeringCollection(clsObject.GetInstances(enumOptions))
        End Function
        
        '''<summary>Return a collection of WMI objects based on the passed query, etc.</summary>
        Public Shared Function GetInstances(ByVal mgmtScope As System.Management.ManagementScope, ByVal condition As String) As QuickFixEngineeringCollection
            Return QuickFixEngineering.GetInstances(mgmtScope, condition, Nothing)
        End Function
        
        '''<summary>Return a collection of WMI objects based on the passed query, etc.</summary>
        Public Shared Function GetInstances(ByVal mgmtScope As System.Management.ManagementScope, ByVal selectedProperties() As String) As QuickFixEngineeringCollection
            Return QuickFixEngineering.GetInstances(mgmtScope, Nothing, selectedProperties)
        End Function
        
        '''<summary>Return a collection of WMI objects based on the passed query, etc.</summary>
        Public Shared Function GetInstances(ByVal mgmtScope As System.Management.ManagementScope, ByVal condition As String, ByVal selectedProperties() As String) As QuickFixEngineeringCollection
            Dim objMgmtScope As System.Management.ManagementScope = mgmtScope
            If (objMgmtScope Is Nothing) Then
                If (QuickFixEngineering.statMgmtScope Is Nothing) Then
                    objMgmtScope = New System.Management.ManagementScope
                    objMgmtScope.Path.NamespacePath = QuickFixEngineering.CreatedWmiNamespace
                Else
                    objMgmtScope = QuickFixEngineering.statMgmtScope
                End If
            End If
            Dim objEnumOptions As System.Management.EnumerationOptions = New EnumerationOptions
            objEnumOptions.EnsureLocatable = true
            ' The query is built from the fixed class name plus the optional condition and
            ' property list; Nothing for either means no filter or all properties.
            Dim ObjectSearcher As ManagementObjectSearcher = New ManagementObjectSearcher(objMgmtScope, New SelectQuery(QuickFixEngineering.CreatedClassName, condition, selectedProperties))
            ' Searcher options are always fresh EnsureLocatable options, since this overload
            ' accepts none from the caller.
            ObjectSearcher.Options = objEnumOptions
            ' The collection wraps the raw results; no QuickFixEngineering wrapper exists until an
            ' element is enumerated or copied.
            Return New QuickFixEngineeringCollection(ObjectSearcher.Get)
        End Function
        
        '''<summary>Returns a new instance of the WMI class.</summary>
        <Browsable(true)>  _
        Public Shared Function CreateInstance() As QuickFixEngineering
            Dim pathObj As System.Management.ManagementPath
            Dim mgmtScope As System.Management.ManagementScope = Nothing
            ' Uses StaticScope when set, otherwise a new root\cimv2 scope; the method has no scope
            ' parameter.
            If (QuickFixEngineering.statMgmtScope Is Nothing) Then
                mgmtScope = New System.Management.ManagementScope
                mgmtScope.Path.NamespacePath = QuickFixEngineering.CreatedWmiNamespace
            Else
                mgmtScope = QuickFixEngineering.statMgmtScope
            End If
            pathObj = New System.Management.ManagementPath(QuickFixEngineering.CreatedClassName)
            Dim tmpMgmtClass As System.Management.ManagementClass = New System.Management.ManagementClass(mgmtScope, pathObj, Nothing)
            ' CreateInstance returns a ManagementObject, so the ManagementObject constructor is
            ' chosen and the wrapper is not embedded; the new instance exists only locally until
            ' CommitObject calls Put.
            Return New QuickFixEngineering(tmpMgmtClass.CreateInstance)
        End Function
        
        '''<summary>Deletes the WMI object from the repository.</summary>
        <Browsable(true)>  _
        Public Sub Delete()
            ' Removes the bound instance from WMI through PrivateLateBoundObject, not through
            ' curObj.
            Me.PrivateLateBoundObject.Delete
        End Sub
        
        '''<summary>The main purpose of this enumerator is to enable "foreach" semantics for the collection of QuickFixEngineering objects.</summary>
        Public Class QuickFixEngineeringCollection
            Implements System.Collections.ICollection
            
            ''' <summary>
            ''' The raw result set; Count, IsSynchronized, CopyTo and the enumerator all delegate to
            ''' it.
            ''' </summary>
            Private privColObj As System.Management.ManagementObjectCollection
            
            '''<summary>Initializes a new instance of the "QuickFixEngineeringCollection" class.</summary>
            Public Sub New(ByVal objCollection As System.Management.ManagementObjectCollection)
                MyBase.New
                Me.privColObj = objCollection
            End Sub
            
            Public Overridable ReadOnly Property Count() As Integer Implements ICollection.Count
                Get
                    Return Me.privColObj.Count
                End Get
            End Property
            
            Public Overridable ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
                Get
                    Return Me.privColObj.IsSynchronized
                End Get
            End Property
            
            Public Overridable ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
                Get
                    ' Returns the wrapper collection itself as the lock object, not anything taken
                    ' from the inner collection.
                    Return Me
                End Get
            End Property
            
            Public Overridable Sub CopyTo(ByVal [array] As Array, ByVal index As Integer) Implements ICollection.CopyTo
                ' The raw ManagementObjects are copied first, and then each slot is overwritten
                ' with a wrapper, from index on. The target array must therefore accept both
                ' types; an Object() array does.
                Me.privColObj.CopyTo([array], index)
                Dim nCtr As Integer
                ' Visits exactly Count slots starting at index: with index 2 and three items,
                ' slots 2, 3 and 4 are replaced.
                For nCtr = index To (index + Me.Count - 1)
                    ' The cast selects the ManagementObject constructor, which repeats the class
                    ' check for each copied element.
                    [array].SetValue(New QuickFixEngineering(CType([array].GetValue(nCtr),System.Management.ManagementObject)), nCtr)
                Next
            End Sub
            
            Public Overridable Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
                ' Each call wraps a new enumerator of the inner collection, so separate
                ' enumerations do not share a position.
                Return New QuickFixEngineeringEnumerator(Me.privColObj.GetEnumerator)
            End Function
            
            '''<summary>Represents the enumerator for the QuickFixEngineeringCollection.</summary>
            Public Class QuickFixEngineeringEnumerator
                Implements System.Collections.IEnumerator
                
                Private privObjEnum As System.Management.ManagementObjectCollection.ManagementObjectEnumerator
                
                '''<summary>Initializes a new instance of the "QuickFixEngineeringEnumerator" class.</summary>
                Public Sub New(ByVal objEnum As System.Management.ManagementObjectCollection.ManagementObjectEnumerator)
                    MyBase.New
                    Me.privObjEnum = objEnum
                End Sub
                
                Public Overridable ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
                    Get
                        ' Builds a new wrapper on every read of Current, so two reads at the same
                        ' position give distinct wrappers over one ManagementObject; an object of
                        ' an unrelated class makes this read throw ArgumentException.
                        Return New QuickFixEngineering(CType(Me.privObjEnum.Current,System.Management.ManagementObject))
                    End Get
                End Property
                
                Public Overridable Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
                    ' Only advances the inner enumerator; no wrapper is created until Current is
                    ' read.
                    Return Me.privObjEnum.MoveNext
                End Function
                
                Public Overridable Sub Reset() Implements System.Collections.IEnumerator.Reset
                    ' Rewinds the inner enumerator; the wrappers already handed out keep their
                    ' objects.
                    Me.privObjEnum.Reset
                End Sub
            End Class
        End Class
        
        '''<summary>Represents a WMI value type converter (for uint64, sint64, uint32, datetime types which have the Key or Mandatory qualifier).  These values are represented as strings in WMI but need to be marshalled as uints, etc.</summary>
        Public Class WMIValueTypeConverter
            Inherits System.ComponentModel.TypeConverter
            
            ''' <summary>
            ''' The converter TypeDescriptor returns for the property's declared type; every member
            ''' except ConvertTo only forwards to it.
            ''' </summary>
            Private baseConverter As System.ComponentModel.TypeConverter
            
            ''' <summary>
            ''' The declared property type, which ConvertTo uses to choose how a value that should
            ''' not be serialized is shown.
            ''' </summary>
            Private baseType As System.Type
            
            ''' <summary>
            ''' When TypeDescriptor creates a converter from the TypeConverter attribute, it passes
            ''' in the property's type, so for InstallDate this receives Date.
            ''' </summary>
            Public Sub New(ByVal inBaseType As System.Type)
                MyBase.New
                Me.baseConverter = System.ComponentModel.TypeDescriptor.GetConverter(inBaseType)
                Me.baseType = inBaseType
            End Sub
            
            Public Overrides Function CanConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal srcType As System.Type) As Boolean
                ' The forwarding members add nothing of their own, so a Date property behaves like
                ' the standard DateTimeConverter everywhere but ConvertTo.
                Return Me.baseConverter.CanConvertFrom(context, srcType)
            End Function
            
            Public Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destinationType As System.Type) As Boolean
                Return Me.baseConverter.CanConvertTo(context, destinationType)
            End Function
            
            Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
                Return Me.baseConverter.ConvertFrom(context, culture, value)
            End Function
            
            Public Overrides Function CreateInstance(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal dictionary As System.Collections.IDictionary) As Object
                Return Me.baseConverter.CreateInstance(context, dictionary)
            End Function
            
            Public Overrides Function GetCreateInstanceSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return Me.baseConverter.GetCreateInstanceSupported(context)
            End Function
            
            Public Overrides Function GetProperties(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal value As Object, ByVal attributeVar() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection
                Return Me.baseConverter.GetProperties(context, value, attributeVar)
            End Function
            
            Public Overrides Function GetPropertiesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return Me.baseConverter.GetPropertiesSupported(context)
            End Function
            
            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Return Me.baseConverter.GetStandardValues(context)
            End Function
            
            Public Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return Me.baseConverter.GetStandardValuesExclusive(context)
            End Function
            
            Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return Me.baseConverter.GetStandardValuesSupported(context)
            End Function
            
            Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
                ' Enum types: a value already of the target type is returned unchanged, and a null
                ' value whose property should not be serialized is shown as the literal
                ' NULL_ENUM_VALUE.
                If (Me.baseType.BaseType Is GetType(System.Enum)) Then
                    If (value.GetType Is destinationType) Then
                        Return value
                    End If
                    If (((value = Nothing)  _
                                AndAlso (Not (context) Is Nothing))  _
                                AndAlso (context.PropertyDescriptor.ShouldSerializeValue(context.Instance) = false)) Then
                        Return "NULL_ENUM_VALUE"
                    End If
                    Return Me.baseConverter.ConvertTo(context, culture, value, destinationType)
                End If
                ' Boolean's base type is ValueType, so this branch is taken for Boolean properties
                ' and no others.
                If ((Me.baseType Is GetType(Boolean))  _
                            AndAlso (Me.baseType.BaseType Is GetType(System.ValueType))) Then
                    If (((value = Nothing)  _
                                AndAlso (Not (context) Is Nothing))  _
                                AndAlso (context.PropertyDescriptor.ShouldSerializeValue(context.Instance) = false)) Then
                        Return ""
                    End If
                    Return Me.baseConverter.ConvertTo(context, culture, value, destinationType)
                End If
                ' Every other type, Date included: when the owning property reports that its value
                ' should not be serialized, an empty string is shown. For InstallDate that happens
                ' when IsInstallDateNull is true, so a missing date appears blank rather than as
                ' DateTime.MinValue.
                If ((Not (context) Is Nothing)  _
                            AndAlso (context.PropertyDescriptor.ShouldSerializeValue(context.Instance) = false)) Then
                    Return ""
                End If
                ' Otherwise the base converter formats the value as it normally would.
                Return Me.baseConverter.ConvertTo(context, culture, value, destinationType)
            End Function
        End Class
        
        '''<summary>Represents system properties for each management object</summary>
        <TypeConverter(GetType(ExpandableObjectConverter))>  _
        Public Class ManagementSystemProperties
            
            ''' <summary>
            ''' Each getter below reads from this object on every call, so the values follow the
            ''' object's current state instead of a copy taken at construction.
            ''' </summary>
            Private PrivateLateBoundObject As System.Management.ManagementBaseObject
            
            Public Sub New(ByVal ManagedObject As System.Management.ManagementBaseObject)
                MyBase.New
                Me.PrivateLateBoundObject = ManagedObject
            End Sub
            
            '''<summary>Property indicates if the object is a class or an instance</summary>
            <Browsable(true)>  _
            Public ReadOnly Property GENUS() As Integer
                Get
                    ' __GENUS tells a class object from an instance, cast straight to Integer.
                    Return CType(Me.PrivateLateBoundObject("__GENUS"),Integer)
                End Get
            End Property
            
            '''<summary>Property shows the name of the class or the instance</summary>
            <Browsable(true)>  _
            Public ReadOnly Property [CLASS]() As String
                Get
                    ' __CLASS is the same value ManagementClassName reads when the backing object
                    ' has a class path.
                    Return CType(Me.PrivateLateBoundObject("__CLASS"),String)
                End Get
            End Property
            
            '''<summary>Property indicates the name of the parent class</summary>
            <Browsable(true)>  _
            Public ReadOnly Property SUPERCLASS() As String
                Get
                    Return CType(Me.PrivateLateBoundObject("__SUPERCLASS"),String)
                End Get
            End Property
            
            '''<summary>Property shows the name of the top-level class</summary>
            <Browsable(true)>  _
            Public ReadOnly Property DYNASTY() As String
                Get
                    Return CType(Me.PrivateLateBoundObject("__DYNASTY"),String)
                End Get
            End Property
            
            '''<summary>Property shows the relative WMI path of the class or the instance</summary>
            <Browsable(true)>  _
            Public ReadOnly Property RELPATH() As String
                Get
                    Return CType(Me.PrivateLateBoundObject("__RELPATH"),String)
                End Get
            End Property
            
            '''<summary>Property indicates the number of properties for the class or the instance</summary>
            <Browsable(true)>  _
            Public ReadOnly Property PROPERTY_COUNT() As Integer
                Get
                    Return CType(Me.PrivateLateBoundObject("__PROPERTY_COUNT"),Integer)
                End Get
            End Property
            
            '''<summary>Property indicates the derivation array of the class or the instance</summary>
            <Browsable(true)>  _
            Public ReadOnly Property DERIVATION() As String()
                Get
                    ' __DERIVATION lists the ancestor class names, the same array
                    ' CheckIfProperClass scans when the object's own class does not match.
                    Return CType(Me.PrivateLateBoundObject("__DERIVATION"),String())
                End Get
            End Property
            
            '''<summary>Property shows the name of the server from the WMI path to the class or the instance property</summary>
            <Browsable(true)>  _
            Public ReadOnly Property [SERVER]() As String
                Get
                    Return CType(Me.PrivateLateBoundObject("__SERVER"),String)
                End Get
            End Property
            
            '''<summary>Property shows the namespace from the WMI path to the class or the instance property</summary>
            <Browsable(true)>  _
            Public ReadOnly Property [NAMESPACE]() As String
                Get
                    Return CType(Me.PrivateLateBoundObject("__NAMESPACE"),String)
                End Get
            End Property
            
            '''<summary>Property shows the WMI path of the class or the instance</summary>
            <Browsable(true)>  _
            Public ReadOnly Property [PATH]() As String
                Get
                    ' __PATH is the full object path, combining the server, namespace and relative
                    ' path reported by the members above.
                    Return CType(Me.PrivateLateBoundObject("__PATH"),String)
                End Get
            End Property
        End Class
    End Class
End Namespace
