Imports System.ComponentModel.DataAnnotations

' Records and an in-memory service for the grid and edit-form controllers.
Public Enum Shift
    Early
    Late_Night
End Enum

''' <summary>
''' A named record that serves only as the row source for the Helpers checked combo; its PrimaryKey
''' comes from SqlObject.
''' </summary>
Public Class Person
    Inherits SQLLib.SqlObject
    Implements CR.INameObject
    ''' <summary>
    ''' Holds the property names as string fields for SqlObject code to look up.
    ''' </summary>
    Public Class lProp
        Inherits SQLLib.PropListBase
        Public Name As String = "Name"
    End Class
    Public Property Name As String Implements CR.INameObject.Name
    Public ReadOnly Property NameProperty As String Implements CR.INameObject.NameProperty
        Get
            Return "Name"
        End Get
    End Property
    Public ReadOnly Property Caption As String Implements CR.INameObject.Caption
        Get
            Return "Person"
        End Get
    End Property
    ''' <summary>
    ''' The table and key names are fixed strings; nothing here touches a database.
    ''' </summary>
    Public Overrides ReadOnly Property GetTableName As String
        Get
            Return "People"
        End Get
    End Property
    Public Overrides ReadOnly Property PrimaryKeyName As String
        Get
            Return "PrimaryKey"
        End Get
    End Property
End Class

Public Class Job
    Inherits SQLLib.SqlObject
    Implements CR.INameObject
    Public Class lProp
        Inherits SQLLib.PropListBase
        Public Name As String = "Name"
        Public Shift As String = "Shift"
        Public Helpers As String = "Helpers"
    End Class
    ''' <summary>
    ''' Required is what makes an empty Name invalid, so edits to unnamed rows are not saved.
    ''' </summary>
    <Required> Public Property Name As String Implements CR.INameObject.Name
    Public Property Shift As Shift
    ''' <summary>
    ''' Helpers stores the chosen Person keys as one string, e.g. "1, 2" for Ann and Bob.
    ''' </summary>
    <SQLLib.Attributes.CheckComboProperty(GetType(Person))> Public Property Helpers As String
    Public ReadOnly Property NameProperty As String Implements CR.INameObject.NameProperty
        Get
            Return "Name"
        End Get
    End Property
    Public ReadOnly Property Caption As String Implements CR.INameObject.Caption
        Get
            Return "Job"
        End Get
    End Property
    Public Overrides ReadOnly Property GetTableName As String
        Get
            Return "Jobs"
        End Get
    End Property
    Public Overrides ReadOnly Property PrimaryKeyName As String
        Get
            Return "PrimaryKey"
        End Get
    End Property
End Class

''' <summary>
''' An in-memory IService that keeps its jobs in a list and records every save and delete so tests
''' can check them.
''' </summary>
Public Class JobService
    Implements CR.IService(Of Job)
    Public ReadOnly Items As New List(Of Job)
    Public ReadOnly Saved As New List(Of Job), Deleted As New List(Of Job)
    Public ReadOnly People As New List(Of Person) From {New Person With {.PrimaryKey = 1, .Name = "Ann"}, New Person With {.PrimaryKey = 2, .Name = "Bob"}}

    Public Sub New(ParamArray names As String())
        For Each n In names
            ' Keys run 1, 2, … in argument order, because Items.Count is read before each Add.
            Items.Add(New Job With {.PrimaryKey = Items.Count + 1, .Name = n})
        Next
    End Sub
    ''' <summary>
    ''' Every AllowDelete call returns this one object; tests swap it out to refuse a delete or to
    ''' ask the user first.
    ''' </summary>
    Public Answer As New CR.NMAllowDelete
    Public Function AllowDelete(obj As Job) As CR.NMAllowDelete Implements CR.IService(Of Job).AllowDelete
        Return Answer
    End Function
    ''' <summary>
    ''' Saving always succeeds and only logs the object, so the tests see exactly which instances
    ''' were saved.
    ''' </summary>
    Public Function SaveObject(obj As Job) As Boolean Implements CR.IService(Of Job).SaveObject
        Saved.Add(obj)
        Return True
    End Function
    ''' <summary>
    ''' Delete only logs the object; removing it from Items is left to the controller.
    ''' </summary>
    Public Function Delete(obj As Job) As Boolean Implements CR.IService(Of Job).Delete
        Deleted.Add(obj)
        Return True
    End Function
    Public Function GetAll() As List(Of Job) Implements CR.IService(Of Job).GetAll
        ' Returns the live list, not a copy, so controller changes land in Items.
        Return Items
    End Function
    Public Function GetAllByOrderFromObj(obj As CR.INameObject) As IList Implements CR.IGetAllerByName.GetAllByOrderFromObj
        ' Only Person lookups are served; any other type gets Nothing.
        Return If(TypeOf obj Is Person, People, Nothing)
    End Function
End Class
