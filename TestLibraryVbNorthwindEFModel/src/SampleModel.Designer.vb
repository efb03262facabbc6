Option Strict Off
Option Explicit On

Imports System.Data.EntityClient
Imports System.Data.Objects
Imports System.Data.Objects.DataClasses
Imports System.Runtime.Serialization


Public Class NorthwindEFEntities
    Inherits ObjectContext
    
    Private _Customers As ObjectQuery(Of Customers)
    
    '''<summary>
    '''Initializes a new NorthwindEFEntities object using the connection string found in the 'NorthwindEFEntities' section of the application configuration file.
    '''</summary>
    Public Sub New()
        MyBase.New("name=NorthwindEFEntities", "NorthwindEFEntities")
    End Sub
    
    '''<summary>
    '''Initialize a new NorthwindEFEntities object.
    '''</summary>
    Public Sub New(ByVal connectionString As String)
        MyBase.New(connectionString, "NorthwindEFEntities")
    End Sub
    
    '''<summary>
    '''Initialize a new NorthwindEFEntities object.
    '''</summary>
    Public Sub New(ByVal connection As EntityConnection)
        MyBase.New(connection, "NorthwindEFEntities")
    End Sub
    
    '''<summary>
    '''There are no comments for Customers in the schema.
    '''</summary>
    <System.ComponentModel.Browsable(false)>  _
    Public ReadOnly Property Customers() As ObjectQuery(Of Customers)
        Get
            If (Me._Customers Is Nothing) Then
                Me._Customers = MyBase.CreateQuery(Of Customers)("[Customers]")
            End If
            Return Me._Customers
        End Get
    End Property
    
    '''<summary>
    '''There are no comments for Customers in the schema.
    '''</summary>
    Public Sub AddToCustomers(ByVal customers As Customers)
        MyBase.AddObject("Customers", customers)
    End Sub
End Class

'''<summary>
'''"Description for Customer entity."
'''</summary>
<Serializable(),  _
 System.ComponentModel.DescriptionAttribute("""Description for Customer entity."""),  _
 System.ComponentModel.Browsable(false),  _
 System.Runtime.Serialization.DataContractAttribute(),  _
 EdmEntityTypeAttribute(NamespaceName:="NorthwindEFModel", Name:="Customers")>  _
Public Class Customers
    Inherits EntityObject
    
    Private _CustomerID As String
    
    Private _CompanyName As String
    
    Private _ContactName As String
    
    Private _ContactTitle As String
    
    Private _Address As String
    
    Private _City As String
    
    Private _Region As String
    
    Private _PostalCode As String
    
    Private _Country As String
    
    Private _Phone As String
    
    Private _Fax As String
    
    '''<summary>
    '''Create a new Customers object.
    '''</summary>
    Public Shared Function CreateCustomers(ByVal customerID As String, ByVal companyName As String) As Customers
        Dim newCustomers As Customers = New Customers
        newCustomers.CustomerID = customerID
        newCustomers.CompanyName = companyName
        Return newCustomers
    End Function
    
    '''<summary>
    '''There are no comments for CustomerID in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=true, IsNullable:=false), DataMemberAttribute()>  _
    Public Property CustomerID() As String
        Get
            Return Me._CustomerID
        End Get
        Set
            Me.ReportPropertyChanging("CustomerID")
            Me._CustomerID = StructuralObject.SetValidValue(value, false, 5)
            Me.ReportPropertyChanged("CustomerID")
        End Set
    End Property
    
    '''<summary>
    '''There are no comments for CompanyName in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(IsNullable:=false), DataMemberAttribute()>  _
    Public Property CompanyName() As String
        Get
            Return Me._CompanyName
        End Get
        Set
            Me.ReportPropertyChanging("CompanyName")
            Me._CompanyName = StructuralObject.SetValidValue(value, false, 40)
            Me.ReportPropertyChanged("CompanyName")
        End Set
    End Property
    
    '''<summary>
    '''There are no comments for ContactName in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(),  _
     DataMemberAttribute()>  _
    Public Property ContactName() As String
        Get
            Return Me._ContactName
        End Get
        Set
            Me.ReportPropertyChanging("ContactName")
            Me._ContactName = StructuralObject.SetValidValue(value, true, 30)
            Me.ReportPropertyChanged("ContactName")
        End Set
    End Property
    
    '''<summary>
    '''There are no comments for ContactTitle in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(),  _
     DataMemberAttribute()>  _
    Public Property ContactTitle() As String
        Get
            Return Me._ContactTitle
        End Get
        Set
            Me.ReportPropertyChanging("ContactTitle")
            Me._ContactTitle = StructuralObject.SetValidValue(value, true, 30)
            Me.ReportPropertyChanged("ContactTitle")
        End Set
    End Property
    
    '''<summary>
    '''There are no comments for Address in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(),  _
     DataMemberAttribute()>  _
    Public Property Address() As String
        Get
            Return Me._Address
        End Get
        Set
            Me.ReportPropertyChanging("Address")
            Me._Address = StructuralObject.SetValidValue(value, true, 60)
            Me.ReportPropertyChanged("Address")
        End Set
    End Property
    
    '''<summary>
    '''There are no comments for City in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(),  _
     DataMemberAttribute()>  _
    Public Property City() As String
        Get
            Return Me._City
        End Get
        Set
            Me.ReportPropertyChanging("City")
            Me._City = StructuralObject.SetValidValue(value, true, 15)
            Me.ReportPropertyChanged("City")
        End Set
    End Property
    
    '''<summary>
    '''There are no comments for Region in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(),  _
     DataMemberAttribute()>  _
    Public Property Region() As String
        Get
            Return Me._Region
        End Get
        Set
            Me.ReportPropertyChanging("Region")
            Me._Region = StructuralObject.SetValidValue(value, true, 15)
            Me.ReportPropertyChanged("Region")
        End Set
    End Property
    
    '''<summary>
    '''There are no comments for PostalCode in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(),  _
     DataMemberAttribute()>  _
    Public Property PostalCode() As String
        Get
            Return Me._PostalCode
        End Get
        Set
            Me.ReportPropertyChanging("PostalCode")
            Me._PostalCode = StructuralObject.SetValidValue(value, true, 10)
            Me.ReportPropertyChanged("PostalCode")
        End Set
    End Property
    
    '''<summary>
    '''There are no comments for Country in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(),  _
     DataMemberAttribute()>  _
    Public Property Country() As String
        Get
            Return Me._Country
        End Get
        Set
            Me.ReportPropertyChanging("Country")
            Me._Country = StructuralObject.SetValidValue(value, true, 15)
            Me.ReportPropertyChanged("Country")
        End Set
    End Property
    
    '''<summary>
    '''There are no comments for Phone in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute(),  _
     DataMemberAttribute()>  _
    Public Property Phone() As String
        Get
            Return Me._Phone
        End Get
        Set
            Me.ReportPropertyChanging("Phone")
            Me._Phone = StructuralObject.SetValidValue(value, true, 24)
            Me.ReportPropertyChanged("Phone")
        End Set
    End Property
    
    '''<summary>
    '''There are no comments for Fax in the schema.
    '''</summary>
    <EdmScalarPropertyAttribute()>  _
    Public Property Fax() As String
        Get
            Return Me._Fax
        End Get
        Set
            Me.ReportPropertyChanging("Fax")
            Me._Fax = StructuralObject.SetValidValue(value, true, 24)
            Me.ReportPropertyChanged("Fax")
        End Set
    End Property
End Class
Namespace My
    
    Partial Friend Class MyApplication
    End Class
    
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "9.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)
        
#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
        Private Shared addedHandler As Boolean

        Private Shared addedHandlerLockObject As New Object

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
            If My.Application.SaveMySettingsOnExit Then
                My.Settings.Save()
            End If
        End Sub
#End If
#End Region
        
        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                
#If _MyType = "WindowsForms" Then
                   If Not addedHandler Then
                        SyncLock addedHandlerLockObject
                            If Not addedHandler Then
                                AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                                addedHandler = True
                            End If
                        End SyncLock
                    End If
#End If
                Return defaultInstance
            End Get
        End Property
    End Class
End Namespace

Namespace My
    
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Module MySettingsProperty
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.TestLibraryVb.NorthwindEFModel.My.MySettings
            Get
                Return Global.TestLibraryVb.NorthwindEFModel.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
